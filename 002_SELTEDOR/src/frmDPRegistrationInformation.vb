Friend Class frmDPRegistrationInformation
    Inherits System.Windows.Forms.Form

#Region "Member Variables"
    Private m_Licensing As clsNDLicensing
    Private m_RegistrationInformation As clsNDLicensing_Registration
    Private m_ErrorMessage As String
#End Region

#Region "Constructor"

    Public Sub New(ByRef licensing As clsNDLicensing)
        'This call is required by the designer.
        InitializeComponent()

        'Member variables
        m_Licensing = licensing
        ' Registration details are read once here and are not refreshed after licenses are
        ' activated.
        m_RegistrationInformation = licensing.GetRegistrationInformation(True)

    End Sub


#End Region

#Region "Form Event Handlers"

    Private Sub frmDPRegistrationInformation_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Registration information labels
        lblCompany.Text = m_RegistrationInformation.Company
        lblEmail.Text = m_RegistrationInformation.Email
        ' With both name parts empty the label shows a single space.
        lblName.Text = m_RegistrationInformation.FirstName + " " + m_RegistrationInformation.LastName

        'Update the list
        UpdateProductList()
    End Sub

#End Region

#Region "Helper Methods"

    Private Function UpdateProductList() As Boolean
        'Setup
        Me.Cursor = Cursors.WaitCursor
        Dim success As Boolean = True
        ' Cleared first because this runs again after activation, and items would otherwise be
        ' listed twice.
        lstLicenses.Items.Clear()

        'Get the list of licensed products
        Dim canLoad = False
        Dim licensedProductList = m_Licensing.GetComputerProductNameList(canLoad, m_ErrorMessage, clsNDLicensing_Enums.RalmeLio.Infinity)
        ' success is true exactly when canLoad comes back False, so the flag reads opposite to its
        ' name.
        success = (canLoad = False)
        If licensedProductList IsNot Nothing Then
            'Add products to the list
            For Each productString In licensedProductList
                lstLicenses.Items.Add(productString)
            Next
        ElseIf success Then
            'Can be 'success' true but licensedProductList is nothing if there are no licensed products
            success = False

            'Fill the error message if not yet set
            If m_ErrorMessage = "" Then
                m_ErrorMessage = "License list not available."
            End If
        End If

        'Update the UI to show if the list came out ok
        lblIssuesEncountered.Visible = (success = False)

        'Set tooltip for error message link
        If (success = False) Then
            'Fill the error message if not yet set
            If m_ErrorMessage = "" Then
                m_ErrorMessage = "Error message not set."
            End If

            'Set tooltip
            Dim tooltip As New ToolTip()
            tooltip.SetToolTip(lblIssuesEncountered, m_ErrorMessage)
        End If

        'Cleanup
        Me.Cursor = Cursors.Default
        Return success
    End Function

#End Region

#Region "Control Event Handlers"

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        'Just close with a DialogResult Cancel
        Me.Close()
    End Sub

    Private Sub btnManageRegistration_Click(sender As Object, e As EventArgs) Handles btnManageRegistration.Click
        'Show the customer registration management webpage
        FileSystem_DisplayURLInBrowser("https://www.softwarevendor.example/solo/customers/Default.aspx", True)
    End Sub

    Private Sub btnActivateLicenses_Click(sender As Object, e As System.EventArgs) Handles btnActivateLicenses.Click
        Try
            'Show the license activation dialog
            Dim newSelect As New frmDPRegistrationSelect(m_Licensing)
            ' Modal, so the list refreshes only after the activation dialog closes; an exception
            ' skips the refresh.
            newSelect.ShowDialog()

            'Update the list of active licenses
            UpdateProductList()

        Catch ex As Exception
            'Ignore unhandled exceptions
        End Try

    End Sub

    Private Sub btnPurchase_Click(sender As Object, e As EventArgs) Handles btnPurchase.Click
        'Opens the general purchase page, this page has helper logic to avoid crossing country borders when purchasing
        FileSystem_DisplayURLInBrowser("http://www.softwarevendor.example/order/", True)
    End Sub

    Private Sub lblIssuesEncountered_Click(sender As Object, e As EventArgs) Handles lblIssuesEncountered.Click
        Try
            'Copy the message to the clipboard
            Clipboard.Clear()
            ' The label is visible, and so clickable, only after a failure has set m_ErrorMessage.
            Clipboard.SetText(m_ErrorMessage)

            Dim messageForm As New frmDPPromptOk("Error Message Copied", "The following message was copied to the clipboard:" + vbCrLf + vbCrLf + m_ErrorMessage)
            messageForm.ShowDialog()
        Catch ex As Exception
            'Ignore unhandled exceptions
        End Try
    End Sub

#End Region

End Class
