''' <summary>
''' Registration form that loads the licensing object's stored registration details into its fields,
''' lets the user edit them, and on Register writes them back, stores them locally and then asks the
''' server for an evaluation. The Register button stays enabled only while first name, last name and
''' a valid email are entered, and every text, checkbox and country handler re-checks this. A
''' successful server request sets a flag that callers read through DisplayPasswordDialogOnExit. A
''' failed request offers a web form in the browser instead. Every path through Register ends by
''' closing the form.
''' </summary>
Friend Class frmDPRegistrationRequest
    Dim m_Licensing As clsNDLicensing
    ''' <summary>
    ''' Fetched in Load and then edited in place by btnRegister_Click, so Register depends on Load
    ''' having run first.
    ''' </summary>
    Dim m_RegistrationInformation As clsNDLicensing_Registration
    ''' <summary>
    ''' Becomes True only after the server request succeeds, and stays False after Cancel or any
    ''' failure.
    ''' </summary>
    Dim m_DisplayPasswordDialogOnExit As Boolean

    Public Sub New(ByRef licensing As clsNDLicensing)
        ' This call is required by the designer.
        Me.InitializeComponent()
        m_Licensing = licensing
        m_DisplayPasswordDialogOnExit = False
    End Sub

    Private Sub frmDPRegistrationRequest_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        m_RegistrationInformation = m_Licensing.GetRegistrationInformation(True)

        txtCompany.Text = m_RegistrationInformation.Company
        txtFirstName.Text = m_RegistrationInformation.FirstName
        txtLastName.Text = m_RegistrationInformation.LastName
        txtEmail.Text = m_RegistrationInformation.Email
        txtPhone.Text = m_RegistrationInformation.Telephone
        chkOptInEmail.Checked = m_RegistrationInformation.Allow_Emails
        ' Setting Text selects the matching list item if there is one. A stored country that is
        ' not in the list leaves SelectedIndex at -1, so the first entry is used instead. The list
        ' must hold at least one item, because setting index 0 on an empty list throws.
        If (m_RegistrationInformation.Country <> "") Then
            cboCountry.Text = m_RegistrationInformation.Country
            If (cboCountry.SelectedIndex = -1) Then
                cboCountry.SelectedIndex = 0
            End If
        Else
            cboCountry.SelectedIndex = 0
        End If

        ' Sets the button state even when the loaded values raised no change events.
        UpdateButtons()
    End Sub

    Private Sub UpdateButtons()
        ' Company, phone, country and the opt-in box do not affect the result, even though their
        ' handlers also call this method.
        btnRegister.Enabled = txtEmail.Text <> "" AndAlso _
                              txtFirstName.Text <> "" AndAlso _
                              txtLastName.Text <> "" AndAlso _
                              IsValidEmailAddress(txtEmail.Text)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnRegister_Click(sender As Object, e As System.EventArgs) Handles btnRegister.Click
        'Set the registration info and register the product.
        m_RegistrationInformation.Company = txtCompany.Text
        m_RegistrationInformation.FirstName = txtFirstName.Text
        m_RegistrationInformation.LastName = txtLastName.Text
        m_RegistrationInformation.Email = txtEmail.Text
        m_RegistrationInformation.Telephone = txtPhone.Text
        m_RegistrationInformation.Country = cboCountry.Text
        m_RegistrationInformation.Allow_Emails = chkOptInEmail.Checked

        'Set the registration information locally
        Dim registryError As String = ""
        ' If the local store fails, the server is never contacted, and registryError is filled but
        ' not shown.
        If (Not m_Licensing.SetRegistrationInformation(m_RegistrationInformation, registryError)) Then
            Dim dialog As New frmDPPromptOk("Cannot Access Registry", "The licensing system requires access to the registry.")
            Call dialog.ShowDialog()
        Else

            Dim success As Boolean = True
            Dim errorMessage As String = ""

            ' A wait cursor is shown during the blocking server call, and Finally restores it even
            ' if the call throws.
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Try

                'Notify of registration info change and request evaluation on the server.
                success = m_Licensing.RequestEvaluation(clsNDLicensing_Enums.RalmeLio.Infinity, "", errorMessage)

            Catch ex As Exception
                success = False
                ' The exception becomes message text, which is appended to the failure prompt
                ' below.
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "", "")
            Finally
                Cursor.Current = System.Windows.Forms.Cursors.Default
            End Try

            If (success = True) Then
                Dim dialog As New frmDPPromptOk("Request Submitted", "Please check your email for the access code to your trial.")
                Call dialog.ShowDialog()
                m_DisplayPasswordDialogOnExit = True
            Else

                Dim dialog As New frmDPPromptYesNo("Cannot Access Server", "A problem occurred while processing your request. This may be due to a firewall or other Internet setting." & vbCrLf & vbCrLf & "Would you like to register via a webform instead?" & vbCrLf & vbCrLf & "Error: " & errorMessage)
                ' Answering Yes opens the registration web form in the browser. Any other answer
                ' just falls through to Close.
                If (dialog.ShowDialog() = Windows.Forms.DialogResult.Yes) Then
                    FileSystem_DisplayURLInBrowser("http://customer-server.example/CustomerServer/Register.aspx", True)
                End If
            End If
        End If

        ' The form closes on every outcome, including the registry failure above.
        Me.Close()
    End Sub

    Private Sub chkOptInEmail_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkOptInEmail.CheckedChanged
        UpdateButtons()
    End Sub

    Private Sub cmbCountry_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboCountry.SelectedIndexChanged
        UpdateButtons()
    End Sub

    Private Sub txtCompany_TextChanged(sender As Object, e As System.EventArgs) Handles txtCompany.TextChanged
        UpdateButtons()
    End Sub

    Private Sub txtEmail_TextChanged(sender As Object, e As System.EventArgs) Handles txtEmail.TextChanged
        UpdateButtons()
    End Sub

    Private Sub txtFirstName_TextChanged(sender As Object, e As System.EventArgs) Handles txtFirstName.TextChanged
        UpdateButtons()
    End Sub

    Private Sub txtLastName_TextChanged(sender As Object, e As System.EventArgs) Handles txtLastName.TextChanged
        UpdateButtons()
    End Sub

    Private Sub txtPhone_TextChanged(sender As Object, e As System.EventArgs) Handles txtPhone.TextChanged
        UpdateButtons()
    End Sub

    ''' <summary>
    ''' Lets the caller learn, after the form closes, whether the evaluation request was submitted
    ''' successfully.
    ''' </summary>
    Public Function DisplayPasswordDialogOnExit() As Boolean
        Return m_DisplayPasswordDialogOnExit
    End Function
End Class
