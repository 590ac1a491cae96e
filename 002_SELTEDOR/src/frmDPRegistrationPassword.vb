''' <summary>
''' Activation dialog. Every path through Activate closes it, so a caller decides what to do next
''' from its own checks and from RerequestTrialNeeded.
''' </summary>
Friend Class frmDPRegistrationPassword

    '-----------------------------------------------------------------------------------------
    ' Class Variables
    '-----------------------------------------------------------------------------------------
    Private m_Licensing As clsNDLicensing
    Private m_RegistrationInformation As clsNDLicensing_Registration
    Private m_RerequestTrialNeeded As Boolean
    Private m_ForReset As Boolean

    '-----------------------------------------------------------------------------------------
    ' Name:     New
    ' Purpose:  New a frmDPRegistrationPassword class
    '-----------------------------------------------------------------------------------------
    Public Sub New(ByRef licensing As clsNDLicensing, Optional ByVal forReset As Boolean = False)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_Licensing = licensing
        m_RerequestTrialNeeded = False
        m_ForReset = forReset

    End Sub

    '-----------------------------------------------------------------------------------------
    ' Name:     frmDPRegistrationPassword_Load
    ' Purpose:  Do loading task for the frmDPRegistrationPassword class
    '-----------------------------------------------------------------------------------------
    Private Sub frmDPRegistrationPassword_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' This resets the flag so a reused instance does not report a choice from an earlier
        ' showing.
        m_RerequestTrialNeeded = False
        ' Registration data is reloaded on every load so the fields show the currently stored
        ' email and password.
        m_RegistrationInformation = m_Licensing.GetRegistrationInformation(True)
        txtEmail.Text = m_RegistrationInformation.Email
        txtAccessCode.Text = m_RegistrationInformation.ServerPassword

        ' Focus goes to the email box when it is empty, otherwise to the password.
        If txtEmail.Text = "" Then
            ActiveControl = txtEmail
        Else
            ActiveControl = txtAccessCode
        End If

        ' Assigning the same text, such as empty over empty, raises no TextChanged, so the buttons
        ' are set explicitly here.
        UpdateButtons()

    End Sub

    '-----------------------------------------------------------------------------------------
    ' Name:     RerequestTrialNeeded
    '-----------------------------------------------------------------------------------------
    Public Property RerequestTrialNeeded() As System.Boolean
        Get
            ' Callers read this after the dialog has closed.
            RerequestTrialNeeded = m_RerequestTrialNeeded
        End Get
        Set(ByVal Value As System.Boolean)
            m_RerequestTrialNeeded = Value
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    ' Name:     UpdateButtons
    ' Purpose:  Update all the buttons
    '-----------------------------------------------------------------------------------------
    Private Sub UpdateButtons()

        ' Activate is also the AcceptButton, so Enter does nothing while either field is empty or
        ' the email is invalid.
        btnActivate.Enabled = _
            txtEmail.Text <> "" AndAlso _
            txtAccessCode.Text <> "" AndAlso _
            IsValidEmailAddress(txtEmail.Text)
        ' Forgot Password stays disabled in reset mode, whatever is typed.
        btnForgotPassword.Enabled = txtEmail.Text <> "" AndAlso IsValidEmailAddress(txtEmail.Text) AndAlso Not (m_ForReset)

        ' This is re-evaluated on every keystroke and is enabled only when the evaluation start
        ' time equals this literal.
        btnReregister.Enabled = m_Licensing.GetEvaluationStartTime(clsNDLicensing_Enums.RalmeLio.Infinity, "", False) = #1/1/1900#

    End Sub

    '-----------------------------------------------------------------------------------------
    ' Name:     btnCancel_Click
    ' Purpose:  Cancel change
    '-----------------------------------------------------------------------------------------
    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click

        ' Exit form
        Me.Close()

    End Sub

    '-----------------------------------------------------------------------------------------
    ' Name:     btnActivate_Click
    ' Purpose:  Save data of changes in frmDPRegistrationPassword
    '-----------------------------------------------------------------------------------------
    Private Sub btnActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActivate.Click

        ' This is read in the no-products branch. It stays False unless
        ' HaveProductActivationAvailable changes it through its argument.
        Dim overridden As Boolean

        overridden = False

        Try
            If m_ForReset Then
                ' When launched from evaluation restricted, the Next Steps button needs to clear trial status.
                ' This ensures the user entered this form with the right password
                If m_Licensing.IsValidEvaluationAccessCode(txtAccessCode.Text, clsNDLicensing_Enums.RalmeLio.Infinity, "", "987654321", False, "") Then
                    Dim res = MsgBox("Clearing evaluation status." & vbCrLf & vbCrLf & _
                                     "Would you like to clear user registration information, as well?", MsgBoxStyle.YesNoCancel, "Clear Registration?")
                    ' Cancel leaves evaluation and registration state unchanged, though the form
                    ' still closes. Yes also clears registration and No clears only the
                    ' evaluation.
                    If (res <> MsgBoxResult.Cancel) Then
                        ' Manually clear trial so user is not forced off into a different activation process
                        Engine_ClearEvaluationMode(res = MsgBoxResult.Yes)
                        ' The stored last database is blanked whenever evaluation mode is cleared
                        ' here.
                        SetComputerSetting("Last Database", "", False)
                    End If
                    Close()
                    ' Exit Try skips the activation checks below and goes to the Close after End
                    ' Try.
                    Exit Try
                End If
            End If
            ' A reset launch with a password that fails the check above falls through to this
            ' normal activation sequence instead of closing.
            If m_Licensing.IsValidEvaluationAccessCode(txtAccessCode.Text, clsNDLicensing_Enums.RalmeLio.Infinity, "", "", True, "") AndAlso _
               m_Licensing.HaveConfirmedEmailAddress AndAlso m_Licensing.EvaluationDaysRemaining(clsNDLicensing_Enums.RalmeLio.Infinity, "") > 0 Then
                ' Evaluation was already started. Just halt activation

                System.Windows.Forms.Cursor.Current = Cursors.Default

                ' If calling this during reset, the user purposely backed out of the Grace Period
                Dim promptOk As New frmDPPromptOk("Free Trial Already Started", _
                                                  "The free trial has already been started on this machine.")
                promptOk.ShowDialog()
            ElseIf Not m_Licensing.SetLoginInformation(txtEmail.Text, txtAccessCode.Text, clsNDLicensing_Enums.RalmeLio.Infinity, "", "") Then
                ' either submitted the wrong password or was evaluating and had not yet confirmed their email address
                Dim promptOk As New frmDPPromptOk("Activation Failed", _
                                                  "The licensing system could not process the access code. Please verify you entered it correctly.")
                promptOk.ShowDialog()
            ElseIf m_Licensing.HaveProductActivationAvailable(clsNDLicensing_Enums.RalmeLio.Infinity, overridden, False, False) Then
                Dim frmDPRegistrationSelect As New frmDPRegistrationSelect(m_Licensing)
                ' When the selection dialog returns, this form closes as well.
                frmDPRegistrationSelect.ShowDialog()
            ElseIf m_Licensing.EvaluationDaysRemaining(clsNDLicensing_Enums.RalmeLio.Infinity, "") < 1 Then
                ' Check remaining days for evaluation. Evaluation is not available. Give it up
                ' Otherwise, the user is probably activating a non-evaluation satellite product

                Dim message As String
                message = "There are no products associated with this registration."

                If overridden Then
                    message += ControlChars.CrLf + "However, there were some issues processing your entry."
                End If

                message += ControlChars.CrLf + ControlChars.CrLf + "Please contact support for assistance."

                Dim promptOk As New frmDPPromptOk("No Products Licensed", _
                                                  message)
                promptOk.ShowDialog()
            Else
                Dim temp As String = ""
                ' The level is concatenated into the message below as its numeric value, followed
                ' by the text returned in temp.
                Dim level As clsNDLicensing_Enums.NDProductLevel = m_Licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, #1/1/1900#, "", temp, 0)
                ' Under a weird case, a user could be in the middle of a satellite purchase and not have a product to evaluate 
                ' This will show the official error message
                If level <> clsNDLicensing_Enums.NDProductLevel.Evaluation Then
                    ' An Evaluation level shows no prompt and the form simply closes.
                    Dim promptOk As New frmDPPromptOk("Activation Failed", _
                                                        "The licensing system is returning " & level & ": " & temp & ControlChars.CrLf & ControlChars.CrLf & _
                                                        "Please contact technical support.")
                    promptOk.ShowDialog()
                End If
            End If

        Catch ex As Exception
            ' Any exception from the licensing calls is shown with its message, then the form
            ' closes.
            Dim promptOk As New frmDPPromptOk("Activation Failed", _
                                              "A problem occurred during activation." & ControlChars.CrLf & ControlChars.CrLf & _
                                              ex.Message() & ControlChars.CrLf & ControlChars.CrLf & _
                                              "Please contact technical support.")
            promptOk.ShowDialog()
        End Try

        'Exit form
        Me.Close()

    End Sub

    '-----------------------------------------------------------------------------------------
    ' Name:     txtEmail_TextChanged
    '-----------------------------------------------------------------------------------------
    Private Sub txtEmail_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmail.TextChanged
        UpdateButtons()
    End Sub

    '-----------------------------------------------------------------------------------------
    ' Name:     txtAccessCode_TextChanged
    '-----------------------------------------------------------------------------------------
    Private Sub txtAccessCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccessCode.TextChanged
        UpdateButtons()
    End Sub

    '-----------------------------------------------------------------------------------------
    ' Name:     btnForgotPassword_Click
    ' Purpose:  Attempts to send a login to the user via email
    '-----------------------------------------------------------------------------------------
    Private Sub btnForgotPassword_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnForgotPassword.Click
        ' If this user purchased, request the password. Otherwise, they are asking for the beta password

        Dim confirmOthers As New frmDPPromptYesNo("Have You Purchased?", _
                                                  "There are separate passwords for starting your trial and activating your purchase." + vbCrLf + vbCrLf + _
                                                  "If you have purchased the software, press 'Yes' to retrieve your licensing password from the server." + vbCrLf + vbCrLf + _
                                                  "If you are trying to access the beta, press 'No' so you can resubmit your beta request.")
        ' Yes keeps the dialog open after the email request. No sets the flag and closes so the
        ' caller can start a trial re-request.
        If confirmOthers.ShowDialog() = Windows.Forms.DialogResult.Yes Then
            ' register the user's email address with the confirmation server
            m_Licensing.SetEmailAddress(txtEmail.Text, "")

            ' Ask the server to send an email
            If m_Licensing.RequestPasswordEmail Then
                Dim promptOk As New frmDPPromptOk("Password Requested", _
                                                  "An email with your password has been sent. Please check your inbox.")
                promptOk.ShowDialog()
            Else
                Dim promptOk As New frmDPPromptOk("Password Request Failed", _
                                                  "The password associated with purchases for this email address could not be located or sent. " + _
                                                  "Please check the email address. If it appears correct, contact GallaVan support.")
                promptOk.ShowDialog()
            End If
        Else
            ' This flag is set only here and through the property setter.
            m_RerequestTrialNeeded = True
            Close()
        End If
    End Sub

    '-----------------------------------------------------------------------------------------
    ' Name:     btnReregister_Click
    ' Purpose:  Bring up the evaluation rerequest form
    '-----------------------------------------------------------------------------------------
    Private Sub btnReregister_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReregister.Click
        Dim rerequester As New frmDPRegistrationRerequest(m_Licensing)
        rerequester.ShowDialog()

        ' Refresh email address
        m_RegistrationInformation = m_Licensing.GetRegistrationInformation(True)
        ' Setting the text raises TextChanged, which refreshes the buttons. The password box is
        ' left as typed.
        txtEmail.Text = m_RegistrationInformation.Email

    End Sub

End Class
