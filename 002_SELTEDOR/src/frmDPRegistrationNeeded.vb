' Shows the license status panel at startup and lets the user continue a trial, activate or pick a
' license, register for a trial, or open web pages. The constructor keeps the caller's licensing
' object and loads registration data, Load fills the panel through UpdateDisplay, and each button
' handler drives further dialogs against that same object and then re-queries the activation
' level. A handler closes the form with m_LicensingCancelled cleared only when the product has
' become usable, so the caller shows the form modally and then reads LicensingCancelled. The
' user's actions are gathered as bit flags in m_ProspectStateFlags, which FormClosing passes to
' the licensing object's failed-prospect log unless they were reset to None.
Imports VB = Microsoft.VisualBasic
Friend Class frmDPRegistrationNeeded
    ''' <summary>
    ''' Shared by every handler and by each child dialog they open, so state changed in those
    ''' dialogs is seen when the level is re-queried here.
    ''' </summary>
    Private m_Licensing As clsNDLicensing
    ''' <summary>
    ''' Starts True so that every close which does not explicitly clear it, such as Exit, the window
    ''' close box or a failed activation, reports cancellation to the caller.
    ''' </summary>
    Private m_LicensingCancelled As Boolean = True
    Public Sub New(ByRef licensing As clsNDLicensing)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        m_Licensing = licensing
        ' Loads registration data before Load and the button handlers start asking whether
        ' registration information or a requested evaluation exists.
        Call m_Licensing.GetRegistrationInformation(False)
    End Sub
    ''' <summary>
    ''' Meaningful only after the form has closed; it is False only if a success path ran before
    ''' Close.
    ''' </summary>
    Public Function LicensingCancelled() As Boolean
        LicensingCancelled = m_LicensingCancelled
    End Function

    ''' <summary>
    ''' Bit flags combined with Or as the user acts; paths that end in a usable trial or a cleared
    ''' evaluation set it back to None so nothing is logged on close.
    ''' </summary>
    Private m_ProspectStateFlags As WelbeRa.FailedProspectStateFlags
    Private Sub frmDPRegistrationNeeded_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' For example, a user who only opens the support page closes with Launched Or
        ' AccessedExternalContent, which is non-zero, so it is logged with two empty strings.
        If m_ProspectStateFlags <> WelbeRa.FailedProspectStateFlags.None AndAlso Not m_Licensing Is Nothing Then
            m_Licensing.LogFailedProspect(clsNDLicensing_Enums.RalmeLio.Infinity, m_ProspectStateFlags, "", "")
        End If
    End Sub

    Private Sub frmDPRegistrationNeeded_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Plain assignment rather than Or, so the flags for this showing of the form start
            ' from Launched alone.
            m_ProspectStateFlags = WelbeRa.FailedProspectStateFlags.Launched
            ' The splash status is set to CheckingLicense before the panel is built and to
            ' LicensePanelDisplayed once it is filled.
            Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.CheckingLicense)
            lblVersion.Text = "Version: " & Application.ProductVersion
            If Engine_IsBetaVersion() Then lblVersion.Text &= " (Beta)"
            lblVersion.Visible = True


            Call UpdateDisplay()
            ' The clear-evaluation button stays hidden outside ND mode; its handler checks the
            ' mode again before acting.
            If (Engine_InNDMode) Then btnClearEvaluation.Visible = True
            Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.LicensePanelDisplayed)
        Catch ex As Exception
            'do nothing
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the message and the captions and enabled state of Register, Activate and Purchase
    ''' from the current activation level; it is called again after every dialog that may change
    ''' licensing.
    ''' </summary>
    Private Function UpdateDisplay() As Boolean
        Try


            Dim failString As String = "", canContinue As Boolean
            Dim level As clsNDLicensing_Enums.NDProductLevel
            ' The Invalid case below reads failString as the reason text and falls back to a
            ' generic message when it is still empty.
            level = Me.m_Licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, New Date(1900, 1, 1), "", failString, 0)


            Dim s As String = "CaldeNex Infinity: Automatic Data Modeling, Classification, and Prediction Software" & Chr(13) & Chr(10) & Chr(13) & Chr(10)
            ' Cases that leave the user nothing to pick here set this False, which drops the
            ' closing "Please select" sentence.
            canContinue = True

            Select Case level
                Case clsNDLicensing_Enums.NDProductLevel.Evaluation
                    If Engine_IsBetaVersion() Then
                        ' The threshold is greater than 1, so 1 or fewer remaining days shows the
                        ' last-day text; with 5 days the text reads "There are 5 days remaining in
                        ' your beta evaluation."
                        If Me.m_Licensing.EvaluationDaysRemaining(clsNDLicensing_Enums.RalmeLio.Infinity, "") > 1 Then
                            s &= "There are " & CStr(Me.m_Licensing.EvaluationDaysRemaining(clsNDLicensing_Enums.RalmeLio.Infinity, "")) & " days remaining in your beta evaluation."
                        Else
                            s &= "This is the last day of your beta evaluation."
                        End If
                        btnRegister.Text = "Continue Beta Evaluation"
                    Else
                        If Me.m_Licensing.EvaluationDaysRemaining(clsNDLicensing_Enums.RalmeLio.Infinity, "") > 1 Then
                            s &= "There are " & CStr(Me.m_Licensing.EvaluationDaysRemaining(clsNDLicensing_Enums.RalmeLio.Infinity, "")) & " days remaining in your free trial."
                        Else
                            s &= "This is the last day of your free trial."
                        End If
                        btnRegister.Text = "Continue Free Trial"
                    End If
                    btnActivate.Text = "Activate License"
                Case clsNDLicensing_Enums.NDProductLevel.EvaluationExpired
                    If Engine_IsBetaVersion() Then
                        s &= "Your beta evaluation has expired."
                    Else
                        s &= "Your evaluation has expired."
                    End If
                    ' Chr(13) & Chr(10) splits the caption over two lines on the button.
                    btnRegister.Text = "Free Trial" & Chr(13) & Chr(10) & "Expired"
                    btnRegister.Enabled = False

                    btnActivate.Text = "Activate License"
                ' An invalid license disables Register and turns Activate into the entry point for
                ' managing licenses.
                Case clsNDLicensing_Enums.NDProductLevel.Invalid
                    If failString = "" Then
                        s &= "Access has been corrupted."
                    Else
                        s &= "License Error: " & failString
                    End If
                    btnRegister.Enabled = False
                    btnActivate.Text = "Manage Licenses"
                    canContinue = False
                ' Both licensing buttons are disabled, but canContinue stays True, so the closing
                ' prompt is still appended.
                Case clsNDLicensing_Enums.NDProductLevel.ServerNotAvailable
                    s &= "The license server could not be reached."
                    btnRegister.Enabled = False
                    btnActivate.Enabled = False

                    btnActivate.Text = "Activate License"
                Case clsNDLicensing_Enums.NDProductLevel.OutsideOfMaintenance
                    s &= "This version was created after your maintenance expired. Contact support for assistance."
                    btnRegister.Enabled = False
                    btnActivate.Enabled = False
                    canContinue = False
                ' Unset branches three ways: beta or not, whether an activation is already
                ' available, then what registration state exists.
                Case clsNDLicensing_Enums.NDProductLevel.Unset
                    s &= "This computer is not currently registered"

                    If Engine_IsBetaVersion() Then
                        ' When a license is already available, the beta path is disabled and the
                        ' user is sent to Activate.
                        If Me.m_Licensing.HaveProductActivationAvailable(clsNDLicensing_Enums.RalmeLio.Infinity, "", False, False) Then
                            s &= ", but you have a license for this software."
                            btnRegister.Text = "Beta Evaluation" & Chr(13) & Chr(10) & "Not Available"
                            btnRegister.Enabled = False

                            btnActivate.Text = "Activate License"
                            canContinue = False
                        Else
                            btnRegister.Enabled = True
                            btnActivate.Text = "Activate License" & Chr(13) & Chr(10) & "or Enter Beta Password"
                            ' With registration information present, the text depends first on a
                            ' confirmed email address and then on whether an evaluation was
                            ' already requested.
                            If Me.m_Licensing.HaveRegistrationInformation(False) = True Then
                                If Me.m_Licensing.HaveConfirmedEmailAddress = True Then
                                    s &= ", but your email address has already been confirmed."
                                    btnRegister.Text = "Begin Beta"
                                ElseIf Me.m_Licensing.HaveRequestedEvaluation(clsNDLicensing_Enums.RalmeLio.Infinity, "") = True Then
                                    s &= " and your beta evaluation still requires activation."
                                    btnRegister.Text = "Re-request Beta Activation"
                                Else
                                    s &= " for this product."
                                    btnRegister.Text = "Register" & Chr(13) & Chr(10) & "for Beta"
                                End If
                                canContinue = False
                            Else
                                btnRegister.Enabled = True
                                s &= "."
                                btnRegister.Text = "Register" & Chr(13) & Chr(10) & "for Beta"
                            End If
                        End If
                    Else
                        ' Same decision as the beta branch above, without the confirmed-email case
                        ' and with free-trial wording.
                        If Me.m_Licensing.HaveProductActivationAvailable(clsNDLicensing_Enums.RalmeLio.Infinity, "", False, False) Then
                            s &= ", but you have a license for this software."
                            btnRegister.Text = "Free Trial" & Chr(13) & Chr(10) & "Not Available"
                            btnRegister.Enabled = False

                            btnActivate.Text = "Activate License"
                            canContinue = False
                        Else
                            btnRegister.Enabled = True
                            btnActivate.Text = "Activate License" & Chr(13) & Chr(10) & "or Free Trial"
                            If Me.m_Licensing.HaveRegistrationInformation(False) = True Then
                                If Me.m_Licensing.HaveRequestedEvaluation(clsNDLicensing_Enums.RalmeLio.Infinity, "") = True Then
                                    s &= " and your free trial still requires activation."
                                    btnRegister.Text = "Re-request Free Trial"
                                Else
                                    s &= " for this product."
                                    btnRegister.Text = "Register" & Chr(13) & Chr(10) & "for Free Trial"
                                End If
                                canContinue = False
                            Else
                                s &= "."
                                btnRegister.Text = "Register" & Chr(13) & Chr(10) & "for Free Trial"
                            End If
                        End If
                    End If

                    ' Only the Unset level changes this caption; btnPurchase_Click likewise opens
                    ' the help page rather than the order page when the level is Unset.
                    btnPurchase.Text = "View" & Chr(13) & Chr(10) & "Online Tutorials"
                ' Any level not listed above is treated as licensed.
                Case Else
                    s &= "*This program is currently licensed."
                    UpdateDisplay = False
            End Select
            If canContinue = True Then
                s &= " Please select from the following options."
            End If
            lblMainDisplay.Text = s

        Catch ex As Exception
            ' Callers in this form ignore the result; an exception leaves the message and buttons
            ' as they were.
            Return False
        End Try
    End Function
    Private Sub btnActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActivate.Click
        ' Declared outside the Try so the hand-off to Register at the end still runs after an
        ' activation error.
        Dim reRequestTrial As Boolean = False
        Try

            Dim level As clsNDLicensing_Enums.NDProductLevel
            Dim prevLevel As clsNDLicensing_Enums.NDProductLevel
            Dim targetFailString As String

            ' Snapshot of the level before any dialog, used below to tell a new trial or a lost
            ' license from an unchanged state.
            prevLevel = Me.m_Licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, New Date(1900, 1, 1), "", "", 0)
            Dim registeredFromScratch As Boolean = False

            ' With registration data and an available activation, the user picks from existing
            ' licenses; otherwise the password dialog handles activation or a beta password.
            If Me.m_Licensing.HaveRegistrationInformation(True) = True AndAlso Me.m_Licensing.HaveProductActivationAvailable(clsNDLicensing_Enums.RalmeLio.Infinity, "", False, False) = True Then
                Dim licenseSelect As New frmDPRegistrationSelect(Me.m_Licensing)
                licenseSelect.ShowDialog()
                ' If registration information is gone after the selection dialog, Activate is
                ' clicked again below, which then takes the password branch.
                If Me.m_Licensing.HaveRegistrationInformation(True) = False Then
                    registeredFromScratch = True
                End If
            Else
                Dim licensePassword As New frmDPRegistrationPassword(Me.m_Licensing, False)
                licensePassword.ShowDialog(Me)
                reRequestTrial = licensePassword.RerequestTrialNeeded
            End If

            level = Me.m_Licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, New Date(1900, 1, 1), "", "", 0)
            ' Levels of 1 or more are treated as a purchased activation and close the form as a
            ' success.
            If level >= 1 Then
                Dim s As New frmDPPromptOk("Software Activated", "Thank you for your purchase.")
                s.ShowDialog()
                m_LicensingCancelled = False
                Me.Close()
            ElseIf level = clsNDLicensing_Enums.NDProductLevel.Evaluation AndAlso prevLevel <> clsNDLicensing_Enums.NDProductLevel.Evaluation Then
                Dim s As New frmDPPromptOk("Trial Activated", "Thank you for activating." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "There are " & CStr(Me.m_Licensing.EvaluationDaysRemaining(clsNDLicensing_Enums.RalmeLio.Infinity, "")) & " days remaining in your trial.")
                s.ShowDialog()
                m_LicensingCancelled = False
                Me.Close()
            Else
                ' The message appears only when the level drops from -2 or above to below -2; the
                ' text defaults to the server case unless the level is Invalid or
                ' OutsideOfMaintenance.
                If prevLevel >= -2 AndAlso level < -2 Then
                    targetFailString = "server not available"
                    If level = clsNDLicensing_Enums.NDProductLevel.Invalid Then
                        targetFailString = "license file invalid"
                    ElseIf level = clsNDLicensing_Enums.NDProductLevel.OutsideOfMaintenance Then
                        targetFailString = "software build produced after maintenance expired"
                    End If
                    Dim s As New frmDPPromptOk("License Not Available", "The license you are trying to activate is not available: " & targetFailString)
                    s.ShowDialog()
                End If
            End If
            ' Refreshes the panel even when the form has been closed above.
            Call UpdateDisplay()

            If registeredFromScratch Then
                ' Re-enters this handler through PerformClick, so the retry gets its own prevLevel
                ' snapshot and error handling.
                btnActivate.PerformClick()
            End If
        Catch ex As Exception
            Dim s As New frmDPPromptOk("Activation Failed", "A problem occurred during activation." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & ex.Message & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Please contact technical support.")
            s.ShowDialog()
        End Try
        ' Runs after the Try, so the password dialog's re-request answer leads into the Register
        ' handler even if an error message was just shown.
        If reRequestTrial Then btnRegister.PerformClick()
    End Sub

    ''' <summary>
    ''' Acts on the level read at click time; levels with no case below do nothing, and
    ''' UpdateDisplay disables Register for most of them.
    ''' </summary>
    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        Try


            Dim failString As String = ""


            Dim level As clsNDLicensing_Enums.NDProductLevel

            level = Me.m_Licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, New Date(1900, 1, 1), "", failString, 0)

            Select Case level
                Case clsNDLicensing_Enums.NDProductLevel.Evaluation
                    ' Continuing a running trial is a success, and clearing the flags keeps
                    ' FormClosing from logging it.
                    m_LicensingCancelled = False
                    m_ProspectStateFlags = WelbeRa.FailedProspectStateFlags.None
                    Me.Close()
                    Exit Sub
                Case clsNDLicensing_Enums.NDProductLevel.EvaluationExpired
                    ' The form stays open after opening the order page; only the flag records the
                    ' visit.
                    FileSystem_DisplayURLInBrowser("http://www.vendor.example/order/", True)
                    m_ProspectStateFlags = m_ProspectStateFlags Or WelbeRa.FailedProspectStateFlags.AccessedExternalContent
                    Exit Sub
                Case clsNDLicensing_Enums.NDProductLevel.Unset
                    Dim requestingTrial As Boolean = False
                    ' An evaluation already requested leads to the re-request dialog; otherwise
                    ' the full registration request dialog runs, optionally followed by the
                    ' password dialog.
                    If Me.m_Licensing.HaveRequestedEvaluation(clsNDLicensing_Enums.RalmeLio.Infinity, "") = True Then
                        m_ProspectStateFlags = m_ProspectStateFlags Or WelbeRa.FailedProspectStateFlags.ViewedRegistrationForm
                        Dim registerBeta As New frmDPRegistrationRerequest(Me.m_Licensing)
                        registerBeta.ShowDialog()
                        requestingTrial = True
                        ' RequestedRegistration is added only if, after the dialog, an evaluation
                        ' is recorded as requested.
                        If Me.m_Licensing.HaveRequestedEvaluation(clsNDLicensing_Enums.RalmeLio.Infinity, "") = True Then
                            m_ProspectStateFlags = m_ProspectStateFlags Or WelbeRa.FailedProspectStateFlags.RequestedRegistration
                        End If
                    Else
                        m_ProspectStateFlags = m_ProspectStateFlags Or WelbeRa.FailedProspectStateFlags.ViewedRegistrationForm
                        Dim regInfo As New frmDPRegistrationRequest(Me.m_Licensing)
                        regInfo.ShowDialog(Me)
                        If regInfo.DisplayPasswordDialogOnExit Then
                            Dim passwordDlg As New frmDPRegistrationPassword(Me.m_Licensing, False)
                            passwordDlg.ShowDialog()
                        End If
                        requestingTrial = True
                        If Me.m_Licensing.HaveRequestedEvaluation(clsNDLicensing_Enums.RalmeLio.Infinity, "") = True Then
                            m_ProspectStateFlags = m_ProspectStateFlags Or WelbeRa.FailedProspectStateFlags.RequestedRegistration
                        End If
                    End If
                    ' Remaining days above zero after the dialogs mean the trial became active;
                    ' the flags are not reset here, so FormClosing logs them with
                    ' RegisteredSoftware included.
                    If Me.m_Licensing.EvaluationDaysRemaining(clsNDLicensing_Enums.RalmeLio.Infinity, "") > 0 Then
                        m_ProspectStateFlags = m_ProspectStateFlags Or WelbeRa.FailedProspectStateFlags.RegisteredSoftware
                        m_LicensingCancelled = False
                        Me.Close()
                    Else
                        Call UpdateDisplay()
                        If Not requestingTrial Then
                            Dim r As New frmDPPromptOk("Request Failed", "A problem occurred during registration." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Please contact technical support.")
                            r.ShowDialog()
                        End If
                    End If
                    Exit Sub
            End Select
        Catch ex As Exception
            Dim r As New frmDPPromptOk("Registration Failed", "A problem occurred during registration." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & ex.Message & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Please contact technical support.")
            r.ShowDialog()
        End Try
    End Sub

    Private Sub btnSupport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSupport.Click
        ' The flag is set before the page opens, so the visit is recorded even if the browser call
        ' fails.
        m_ProspectStateFlags = m_ProspectStateFlags Or WelbeRa.FailedProspectStateFlags.AccessedExternalContent

        FileSystem_DisplayURLInBrowser("http://www.vendor.example/support/", True)

    End Sub
    Private Sub btnPurchase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPurchase.Click
        m_ProspectStateFlags = m_ProspectStateFlags Or WelbeRa.FailedProspectStateFlags.AccessedExternalContent
        Dim failString As String = ""

        Dim level As clsNDLicensing_Enums.NDProductLevel
        level = Me.m_Licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, New Date(1900, 1, 1), "", failString, 0)
        ' Matches the caption UpdateDisplay gives this button: help for an unregistered computer,
        ' ordering for every other level.
        If level = clsNDLicensing_Enums.NDProductLevel.Unset Then
            FileSystem_DisplayURLInBrowser("http://vendor.example/infinity/help/", True)
        Else
            FileSystem_DisplayURLInBrowser("http://www.vendor.example/order/", True)
        End If
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' Leaves m_LicensingCancelled at its initial True, so the caller sees a cancellation.
        Me.Close()
    End Sub

    Private Sub btnClearEvaluation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearEvaluation.Click
        ' Checked again here even though Load shows the button only in ND mode.
        If Engine_InNDMode() Then
            ' The True argument opens the password dialog in its clearing mode, unlike the False
            ' used by Activate and Register.
            Dim licensePassword As New frmDPRegistrationPassword(Me.m_Licensing, True)
            licensePassword.ShowDialog(Me)
            Call UpdateDisplay()
            ' Reset after clearing so that closing the form afterwards logs no failed prospect.
            m_ProspectStateFlags = WelbeRa.FailedProspectStateFlags.None
        End If

    End Sub
End Class
