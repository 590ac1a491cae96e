''' <summary>
''' Dialog that returns a processor count: the maximum, a reduced count of at least two, or zero.
''' </summary>
Public Class frmDPRegistrationMulti

	' Variables
	Protected m_MaximumLicenses As Integer
	Protected m_SelectedLicenses As Integer

	''' <summary>
	''' Constructor
	''' </summary>
	''' <param name="currentLicenses">The number of currently registered licenses in HW</param>
	''' <param name="maxLicenses">The maximum number of licenses available</param>
	Public Sub New(currentLicenses As Integer, maxLicenses As Integer)
		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		m_SelectedLicenses = currentLicenses
		m_MaximumLicenses = maxLicenses
	End Sub

	''' <summary>
	''' Called when the form loads. Initialize the selection controls.
	''' </summary>
	''' <param name="sender">Calling object.</param>
	''' <param name="e">Event argument.</param>
	Private Sub frmDPRegistrationMulti_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		' Adjust label font
		modNDInterface.Interface_AdjustLabelFont(lblTitle, 0)

		If m_MaximumLicenses < 2 Then
			nudSelectVariableNumber.Maximum = m_MaximumLicenses
			nudSelectVariableNumber.Minimum = 0
			nudSelectVariableNumber.Value = m_SelectedLicenses
			rdoSelectMaximum.Enabled = False
			rdoSelectVariable.Enabled = False
			rdoSelectZero.Checked = True
			lblMinimumNotAvailable.Visible = True
		Else
			nudSelectVariableNumber.Maximum = m_MaximumLicenses
			nudSelectVariableNumber.Minimum = 2
			' Clamps the stored count into the allowed range, e.g. 1 with a maximum of 4 shows 2,
			' and 6 shows 4.
			nudSelectVariableNumber.Value = Math.Min(Math.Max(m_SelectedLicenses, 2), m_MaximumLicenses)
			rdoSelectMaximum.Text = "Use maximum number of processors available (" & m_MaximumLicenses & ")."
			If m_SelectedLicenses = 0 Then
				rdoSelectMaximum.Checked = True
			ElseIf m_SelectedLicenses >= m_MaximumLicenses Then
				rdoSelectZero.Checked = True
			Else
				rdoSelectVariable.Checked = True
			End If
		End If
		' Needed because rdoSelectMaximum starts checked, so checking it again raises no
		' CheckedChanged.
		UpdateDisplay()
	End Sub

	''' <summary>
	''' Called when OK button is clicked. Close this form.
	''' </summary>
	''' <param name="sender">Calling object.</param>
	''' <param name="e">Event argument.</param>
	Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
		If rdoSelectMaximum.Checked Then
			m_SelectedLicenses = m_MaximumLicenses
		ElseIf rdoSelectZero.Checked Then
			m_SelectedLicenses = 0
		Else
			' The control limits this to 2 through m_MaximumLicenses.
			m_SelectedLicenses = CInt(nudSelectVariableNumber.Value)
		End If
		Me.DialogResult = Windows.Forms.DialogResult.OK
		Me.Close()
	End Sub

	Private Sub rdoSelectMaximum_CheckedChanged(sender As Object, e As EventArgs) Handles rdoSelectMaximum.CheckedChanged
		UpdateDisplay()
	End Sub

	Private Sub rdoSelectVariable_CheckedChanged(sender As Object, e As EventArgs) Handles rdoSelectVariable.CheckedChanged
		UpdateDisplay()
	End Sub

	Private Sub rdoSelectZero_CheckedChanged(sender As Object, e As EventArgs) Handles rdoSelectZero.CheckedChanged
		UpdateDisplay()
	End Sub

	''' <summary>
	''' Query the number of requested licenses.
	''' </summary>
	''' <returns>The number of requested licenses.</returns>
	Public Function SelectedLicenses() As Integer
		' After Cancel this is still the currentLicenses value passed to the constructor.
		Return m_SelectedLicenses
	End Function

	Private Sub UpdateDisplay()
		' The number only applies to the reduced option, so it is editable only then.
		nudSelectVariableNumber.Enabled = rdoSelectVariable.Checked
	End Sub
End Class
