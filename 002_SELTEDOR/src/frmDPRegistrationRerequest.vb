''' <summary>
''' Offers a registration resubmission: on load it fills the email box from the licensing object's
''' registration data, and on OK it either saves the edited email and opens the request dialog, or
''' opens a web registration page.
''' </summary>
Friend Class frmDPRegistrationRerequest
    Dim m_Licensing As clsNDLicensing
    Dim m_RegistrationInformation As clsNDLicensing_Registration

    Public Sub New(ByRef licensing As clsNDLicensing)
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ' store the licensing object to the member variable.
        m_Licensing = licensing
        'Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub frmDPRegistrationRequest_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_RegistrationInformation = m_Licensing.GetRegistrationInformation(True)

        txtEmail.Text = m_RegistrationInformation.Email

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If rdoResubmit.Checked() Then
            ' The email is saved first because the request dialog is built from this same
            ' licensing object.
            m_Licensing.SetEmailAddress(Me.txtEmail.Text, "")

            Dim rp As New frmDPRegistrationRequest(m_Licensing)
            rp.ShowDialog()
        ElseIf rdoWebForm.Checked() Then
            FileSystem_DisplayURLInBrowser("http://registration.example/CustomerServer/Register.aspx", True)
        End If

        ' The form closes even when neither option is checked.
        Me.Close()

    End Sub

End Class
