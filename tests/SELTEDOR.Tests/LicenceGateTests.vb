' The licence gate: with the refusing licence server nothing is activated, so the
' engine's start stops at the registration dialog, every registration dialog's action shows the
' refusal, and the level rules the other jobs rest on see an unlicensed computer. No test makes a
' key or passes a check. Modal dialogs are driven by ModalScript; no browser is started for a link
' (TestBrowser), so no outside address is reached.
Imports System.Reflection
Imports System.Xml.Linq

Public Class LicenceGateTests
    Implements IDisposable

    Friend Const TEST_EMAIL As String = "test.user@example.com"

    Private ReadOnly m_Engine As New EngineSnapshot("l_Licensing", "l_Status_LocalState", "l_EvaluateAsAgent")
    Private ReadOnly m_Registry As New RegistrySnapshot(clsNDLicensing_Enums.RalmeLio.Infinity)

    Public Sub New()
        TestBrowser.Install()
        m_Registry.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Registry.Restore()
        m_Engine.Restore()
    End Sub

    <Fact>
    Public Sub StartShowsRegistrationDialogAndExitCancelsTheStart()
        Dim display As String = ""
        Dim script As New ModalScript()
        script.On(Of frmDPRegistrationNeeded)(Sub(f)
                                                  display = f.lblMainDisplay.Text
                                                  ExitDialog(f)
                                              End Sub)
        Dim haveNetworkError As Boolean, loginCancelled As Boolean, errorMessage As String = ""
        Dim started As Boolean = True
        script.Run(Sub() started = Engine_Initialize(haveNetworkError, loginCancelled, errorMessage))

        script.AssertDone()
        Assert.False(started)
        Assert.True(loginCancelled)
        Assert.Equal("Licensing cancelled.", errorMessage)
        Assert.Contains("This computer is not currently registered.", display)
        Assert.Equal(clsDPComputer.ComputerStateEnum.StartupFailed, Engine_Status_LocalState())
    End Sub

    <Fact>
    Public Sub RegisterForTrialShowsTheServersRefusal()
        Dim licensing As New clsNDLicensing(False)
        Dim displayAfter As String = ""
        Dim script As New ModalScript()
        script.On(Of frmDPRegistrationNeeded)(Sub(f) f.btnRegister.PerformClick())
        script.On(Of frmDPRegistrationRequest)(Sub(f) FillRequest(f))
        script.On(Of frmDPPromptYesNo)(Sub(f) f.btnNo.PerformClick())
        script.On(Of frmDPRegistrationNeeded)(Sub(f)
                                                  displayAfter = f.lblMainDisplay.Text
                                                  ExitDialog(f)
                                              End Sub)
        Dim dialog As New frmDPRegistrationNeeded(licensing)
        script.Run(Sub() dialog.ShowDialog())

        script.AssertDone()
        Assert.True(dialog.LicensingCancelled())
        Dim refusal As String = script.SeenOf(Of frmDPPromptYesNo)()
        Assert.Contains("Cannot Access Server", refusal)
        Assert.Contains("Error:", refusal)
        ' The details were kept, the server granted nothing.
        Assert.True(licensing.HaveRegistrationInformation(False))
        Assert.False(licensing.HaveRequestedEvaluation(clsNDLicensing_Enums.RalmeLio.Infinity, ""))
        Assert.Equal(0, licensing.EvaluationDaysRemaining(clsNDLicensing_Enums.RalmeLio.Infinity, ""))
        Assert.Contains("not currently registered for this product", displayAfter)
    End Sub

    <Fact>
    Public Sub ActivateWithAnAccessCodeShowsActivationFailed()
        Dim licensing As New clsNDLicensing(False)
        Dim script As New ModalScript()
        script.On(Of frmDPRegistrationNeeded)(Sub(f) f.btnActivate.PerformClick())
        script.On(Of frmDPRegistrationPassword)(Sub(f)
                                                    f.txtEmail.Text = TEST_EMAIL
                                                    f.txtAccessCode.Text = "refused-code"
                                                    f.btnActivate.PerformClick()
                                                End Sub)
        script.On(Of frmDPPromptOk)(Sub(f) f.btnOK.PerformClick())
        script.On(Of frmDPRegistrationNeeded)(Sub(f) ExitDialog(f))
        Dim dialog As New frmDPRegistrationNeeded(licensing)
        script.Run(Sub() dialog.ShowDialog())

        script.AssertDone()
        Assert.True(dialog.LicensingCancelled())
        Assert.Contains("Activation Failed", script.SeenOf(Of frmDPPromptOk)())
        Assert.False(licensing.HaveConfirmedEmailAddress())
        Assert.Equal(clsNDLicensing_Enums.NDProductLevel.Unset, licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, #1/1/1900#, "", "", 0))
    End Sub

    <Fact>
    Public Sub RerequestFromThePasswordDialogResubmitsAndIsRefused()
        Dim licensing As New clsNDLicensing(False)
        Dim reregisterEnabled As Boolean = False
        Dim script As New ModalScript()
        script.On(Of frmDPRegistrationNeeded)(Sub(f) f.btnActivate.PerformClick())
        script.On(Of frmDPRegistrationPassword)(Sub(f)
                                                    reregisterEnabled = f.btnReregister.Enabled
                                                    f.btnReregister.PerformClick()
                                                End Sub)
        script.On(Of frmDPRegistrationRerequest)(Sub(f)
                                                     f.txtEmail.Text = TEST_EMAIL
                                                     f.rdoResubmit.Checked = True
                                                     f.btnOK.PerformClick()
                                                 End Sub)
        script.On(Of frmDPRegistrationRequest)(Sub(f) FillRequest(f))
        script.On(Of frmDPPromptYesNo)(Sub(f) f.btnNo.PerformClick())
        script.On(Of frmDPRegistrationPassword)(Sub(f) f.btnCancel.PerformClick())
        script.On(Of frmDPRegistrationNeeded)(Sub(f) ExitDialog(f))
        Dim dialog As New frmDPRegistrationNeeded(licensing)
        script.Run(Sub() dialog.ShowDialog())

        script.AssertDone()
        Assert.True(reregisterEnabled)
        Assert.Contains("Cannot Access Server", script.SeenOf(Of frmDPPromptYesNo)())
        Assert.False(licensing.HaveRequestedEvaluation(clsNDLicensing_Enums.RalmeLio.Infinity, ""))
        Assert.True(dialog.LicensingCancelled())
    End Sub

    <Fact>
    Public Sub LicenceInformationAndSelectionShowNoLicenceList()
        BehindTheGate.SetEngineField("l_Licensing", New clsNDLicensing(False))
        Dim informationIssue As Boolean = False, licences As Integer = -1
        Dim selectIssue As Boolean = False, products As Integer = -1, selectMessage As String = ""
        Dim script As New ModalScript()
        script.On(Of frmDPRegistrationInformation)(Sub(f)
                                                       informationIssue = f.lblIssuesEncountered.Visible
                                                       licences = f.lstLicenses.Items.Count
                                                       f.btnActivateLicenses.PerformClick()
                                                   End Sub)
        script.On(Of frmDPRegistrationSelect)(Sub(f)
                                                  selectIssue = f.lblIssuesEncountered.Visible
                                                  products = f.clbProducts.Items.Count
                                                  selectMessage = CStr(GetType(frmDPRegistrationSelect).GetField("m_ErrorMessage", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                                                  f.btnOK.PerformClick()
                                              End Sub)
        script.On(Of frmDPRegistrationInformation)(Sub(f) f.btnCancel.PerformClick())
        script.Run(Sub() Engine_DisplayLicensingDialog())

        script.AssertDone()
        Assert.True(informationIssue)
        Assert.Equal(0, licences)
        Assert.True(selectIssue)
        Assert.Equal(0, products)
        Assert.Contains("has not confirmed a login", selectMessage)
    End Sub

    <Fact>
    Public Sub MultiActivationDialogOffersOnlyZeroBelowTwoActivations()
        Dim zeroOnly As Boolean = False
        Dim script As New ModalScript()
        script.On(Of frmDPRegistrationMulti)(Sub(f)
                                                 zeroOnly = f.rdoSelectZero.Checked AndAlso Not f.rdoSelectMaximum.Enabled AndAlso Not f.rdoSelectVariable.Enabled
                                                 f.btnOK.PerformClick()
                                             End Sub)
        Dim dialog As New frmDPRegistrationMulti(1, 1)
        script.Run(Sub() dialog.ShowDialog())
        script.AssertDone()
        Assert.True(zeroOnly)
        Assert.Equal(0, dialog.SelectedLicenses())

        ' Three held of four: the reduced count is offered with the held number.
        script = New ModalScript()
        script.On(Of frmDPRegistrationMulti)(Sub(f) f.btnOK.PerformClick())
        dialog = New frmDPRegistrationMulti(3, 4)
        script.Run(Sub() dialog.ShowDialog())
        script.AssertDone()
        Assert.Equal(3, dialog.SelectedLicenses())
    End Sub

    <Fact>
    Public Sub ClaimingALicenceIsRefusedAndNothingIsHeld()
        Dim licensing As New clsNDLicensing(False)
        Dim licence As New clsNDLicensing.NDProductListElement(New XElement("License",
            New XElement("ProductID", CInt(clsNDLicensing_Enums.RalmeLio.Infinity)),
            New XElement("LicenseID", "LIC-TEST"), New XElement("Activations", 1), New XElement("ActivationsAvailable", 1)))
        Dim message As String = ""

        Assert.False(licensing.ClaimLicenseIDForProduct(licence, message))
        Assert.False(licence.HeldLocally())
        Assert.Equal(clsNDLicensing_Enums.NDProductLevel.Unset, licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, #1/1/1900#, "", "", 0))
    End Sub

    <Fact>
    Public Sub AStoredInstallationIsCheckedWithTheServerAndRefused()
        ' An installation ID left in the settings is no licence: the server is asked and refuses.
        SaveSetting(PROGRAM_NAME, "Licensing", "Installations " & CInt(clsNDLicensing_Enums.RalmeLio.Infinity), "LIC-TEST:INST-TEST")
        Dim licensing As New clsNDLicensing(False)
        Dim failString As String = ""
        Assert.Equal(clsNDLicensing_Enums.NDProductLevel.Invalid, licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, #1/1/1900#, "", failString, 0))
        Assert.NotEmpty(failString)

        BehindTheGate.SetEngineField("l_Licensing", licensing)
        Assert.False(Engine_IsActivatedOrInEvaluationMode())

        Dim display As String = "", registerEnabled As Boolean = True
        Dim script As New ModalScript()
        script.On(Of frmDPRegistrationNeeded)(Sub(f)
                                                  display = f.lblMainDisplay.Text
                                                  registerEnabled = f.btnRegister.Enabled
                                                  ExitDialog(f)
                                              End Sub)
        Dim dialog As New frmDPRegistrationNeeded(licensing)
        script.Run(Sub() dialog.ShowDialog())
        script.AssertDone()
        Assert.Contains("License Error: " & failString, display)
        Assert.False(registerEnabled)
        Assert.True(dialog.LicensingCancelled())
    End Sub

    <Fact>
    Public Sub LevelRulesSeeAnUnlicensedComputer()
        BehindTheGate.SetEngineField("l_Licensing", New clsNDLicensing(False))
        BehindTheGate.SetEngineField("l_EvaluateAsAgent", False)

        Assert.Equal(clsNDLicensing_Enums.NDProductLevel.Unset, Engine_ProductLevel())
        Assert.False(Engine_IsActivated())
        Assert.False(Engine_IsInEvaluationMode())
        Assert.False(Engine_IsActivatedOrInEvaluationMode())
        Assert.False(Engine_IsActivatedClientInterface())
        Assert.False(Engine_IsDeploymentLicensed())
        Assert.False(Engine_IsAcceleratorActivated())
        Assert.False(Engine_IsAgentOnly())
        Assert.Equal(clsDPComputer.ComputerTypeEnum.Unset, MyComputerType())
        Assert.True(Engine_ReacquireComputerSettings())
        Assert.Equal(Engine_NumberOfProcessors_Maximum(), Engine_NumberOfProcessors_Available())

        ' Evaluation limits apply only in evaluation mode: other computers and licences change
        ' nothing here.
        Dim state As clsDPComputer.ComputerStateEnum = Engine_Status_LocalState()
        Assert.True(Engine_HandleActiveComputerCounts(5, 1, 0))
        Assert.Equal(state, Engine_Status_LocalState())
        Assert.False(Engine_IsAgentOnly())
        Assert.False(IsExceedingComputerLimit())

        ' Agent-only, once forced, holds without any licence and gives no client interface.
        BehindTheGate.SetEngineField("l_EvaluateAsAgent", True)
        Assert.True(Engine_IsAgentOnly())
        Assert.False(Engine_IsActivatedClientInterface())
        Assert.Equal(clsDPComputer.ComputerTypeEnum.Unset, MyComputerType())
    End Sub

    ''' <summary>The options through the program's own parser (InitializeEngine_GetCommandLine).</summary>
    <Fact>
    Public Sub CommandLineOptionsAreRead()
        Dim saved As New EngineSnapshot("l_InNDMode", "l_InitTraceActive", "l_StartupMode", "l_HaveLoginInformation",
                                        "l_Startup_DB_Server", "l_Startup_DB_Username", "l_Startup_DB_Password")
        Try
            BehindTheGate.SetEngineField("l_InNDMode", False)
            BehindTheGate.SetEngineField("l_InitTraceActive", False)
            BehindTheGate.SetEngineField("l_HaveLoginInformation", False)
            Assert.True(CommandLine.Parse("NDMode", "inittrace", "login(server=127.0.0.1,user=sa,pwd=Stand-in.1433)", "auto"))
            Assert.True(Engine_InNDMode())
            Assert.True(Engine_InitTraceActive())
            Assert.Equal(StartupModeType.Startup_Auto, CType(BehindTheGate.GetEngineField("l_StartupMode"), StartupModeType))
            Assert.True(CBool(BehindTheGate.GetEngineField("l_HaveLoginInformation")))
            Assert.Equal("127.0.0.1", CStr(BehindTheGate.GetEngineField("l_Startup_DB_Server")))
            Assert.Equal("sa", CStr(BehindTheGate.GetEngineField("l_Startup_DB_Username")))
            Assert.Equal("Stand-in.1433", CStr(BehindTheGate.GetEngineField("l_Startup_DB_Password")))
            ' a password that holds the word "server" is still the password
            Assert.True(CommandLine.Parse("login(server=127.0.0.1,user=sa,pwd=Myserver.1)"))
            Assert.Equal("127.0.0.1", CStr(BehindTheGate.GetEngineField("l_Startup_DB_Server")))
            Assert.Equal("Myserver.1", CStr(BehindTheGate.GetEngineField("l_Startup_DB_Password")))

            Assert.True(CommandLine.Parse("restart"))
            Assert.Equal(StartupModeType.Startup_Restart, CType(BehindTheGate.GetEngineField("l_StartupMode"), StartupModeType))
        Finally
            saved.Restore()
        End Try
    End Sub

    ''' <summary>The dialog's Exit (its button is hidden; the title bar's close box does the same).</summary>
    Friend Shared Sub ExitDialog(ByVal f As frmDPRegistrationNeeded)
        GetType(frmDPRegistrationNeeded).GetMethod("btnExit_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f.btnExit, EventArgs.Empty})
    End Sub

    Private Shared Sub FillRequest(ByVal f As frmDPRegistrationRequest)
        f.txtFirstName.Text = "Test"
        f.txtLastName.Text = "User"
        f.txtEmail.Text = TEST_EMAIL
        f.btnRegister.PerformClick()
    End Sub

End Class

''' <summary>The licence rules that need the database, behind the gate (BehindTheGate).</summary>
Public Class LicenceLevelBehindTheGateTests

    <Fact>
    Public Sub DeploymentEvaluationsAllowTheNonEvaluationTen()
        BehindTheGate.Open()
        Assert.False(Engine_IsInEvaluationMode())
        Dim used As Integer = Engine_DeploymentEvaluationsCount()
        Assert.Equal(Math.Max(10 - used, 0), Engine_DeploymentEvaluationsRemaining())
        Assert.False(IsExceedingComputerLimit())
    End Sub

End Class

''' <summary>
''' Feeds arguments to the program's own command-line parser: Mono's runtime takes new main
''' arguments (mono_runtime_set_main_args), Environment.GetCommandLineArgs returns them, and the
''' process's own arguments are put back afterwards.
''' </summary>
Friend Module CommandLine
    <Runtime.InteropServices.DllImport("__Internal", CharSet:=Runtime.InteropServices.CharSet.Ansi)>
    Private Function mono_runtime_set_main_args(ByVal argc As Integer, ByVal argv() As String) As Integer
    End Function

    Public Function Parse(ParamArray options() As String) As Boolean
        Dim original() As String = Environment.GetCommandLineArgs()
        Dim args As New List(Of String) From {original(0)}
        args.AddRange(options)
        mono_runtime_set_main_args(args.Count, args.ToArray())
        Try
            Return CBool(BehindTheGate.Engine("InitializeEngine_GetCommandLine"))
        Finally
            mono_runtime_set_main_args(original.Length, original)
        End Try
    End Function
End Module

''' <summary>
''' Saves private engine fields and puts them back, so a test's engine state does not reach the
''' tests that follow.
''' </summary>
Friend Class EngineSnapshot
    Private ReadOnly m_Values As New Dictionary(Of String, Object)
    Public Sub New(ParamArray names() As String)
        For Each name As String In names
            m_Values(name) = BehindTheGate.GetEngineField(name)
        Next
    End Sub
    Public Sub Restore()
        For Each pair As KeyValuePair(Of String, Object) In m_Values
            BehindTheGate.SetEngineField(pair.Key, pair.Value)
        Next
    End Sub
End Class

''' <summary>
''' Saves the registration section of the program's per-user settings and puts it back; starts
''' each test unregistered. The product's installations and evaluation request are only ever
''' stored when the licence server accepts, which the refusing server never does, so any found
''' were left by a test (this or another test process: the settings are per user) and are cleared.
''' </summary>
Friend Class RegistrySnapshot
    Private ReadOnly m_Registration(,) As String
    Private ReadOnly m_LicensingKeys() As String

    Public Sub New(ByVal product As clsNDLicensing_Enums.RalmeLio)
        m_Registration = CType(GetAllSettings(PROGRAM_NAME, "Registration"), String(,))
        ' Details a test typed (a concurrent or interrupted run) are not kept.
        If m_Registration IsNot Nothing AndAlso GetSetting(PROGRAM_NAME, "Registration", "Email", "") = LicenceGateTests.TEST_EMAIL Then m_Registration = Nothing
        m_LicensingKeys = {"Installations " & CInt(product), "Evaluation Requested " & CInt(product)}
    End Sub

    Public Sub Clear()
        Try
            DeleteSetting(PROGRAM_NAME, "Registration")
        Catch ex As Exception
            ' Nothing was stored.
        End Try
        For Each key As String In m_LicensingKeys
            SaveSetting(PROGRAM_NAME, "Licensing", key, "")
        Next
    End Sub

    Public Sub Restore()
        Clear()
        If m_Registration IsNot Nothing Then
            For row As Integer = 0 To m_Registration.GetUpperBound(0)
                SaveSetting(PROGRAM_NAME, "Registration", m_Registration(row, 0), m_Registration(row, 1))
            Next
        End If
    End Sub
End Class

''' <summary>
''' No browser for the tests: this machine has none, and BROWSER=true makes a generic xdg-open that
''' might be installed later open nothing, so a link (FileSystem_DisplayURLInBrowser) reaches no
''' outside address; the program then shows its failure message, which the tests close.
''' </summary>
Friend Module TestBrowser
    Public Sub Install()
        Environment.SetEnvironmentVariable("BROWSER", "true")
    End Sub
End Module

''' <summary>
''' Drives modal dialogs from a timer on the thread that shows them: each step waits until a
''' dialog of its type is the top open form, then runs once on it, posted to the form's message
''' queue so that a dialog it opens in turn is driven as well. Every top form seen is recorded
''' with its texts. After the time limit every open form is closed so that the test ends.
''' </summary>
Friend Class ModalScript
    Private ReadOnly m_Steps As New Queue(Of KeyValuePair(Of Type, Action(Of Form)))
    Private m_Posted As Boolean = False
    Private m_TimedOut As Boolean = False
    Private m_LastTop As Form = Nothing
    Public ReadOnly Seen As New List(Of KeyValuePair(Of Type, String))

    Private ReadOnly m_Dismissed As New List(Of String)

    ''' <summary>Closes any form of this type name whenever it is on top (e.g. Mono's MessageBoxForm).</summary>
    Public Sub Dismiss(ByVal typeName As String)
        m_Dismissed.Add(typeName)
    End Sub

    Public Sub [On](Of T As Form)(ByVal action As Action(Of T))
        m_Steps.Enqueue(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) action(CType(f, T))))
    End Sub

    Public Sub Run(ByVal showModal As Action, Optional ByVal limitSeconds As Integer = 40)
        Dim deadline As Date = Now.AddSeconds(limitSeconds)
        Dim timer As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub() Tick(deadline)
        timer.Start()
        Try
            showModal()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
    End Sub

    Private Sub Tick(ByVal deadline As Date)
        Dim top As Form = Nothing
        For Each form As Form In Application.OpenForms
            If form.Visible Then top = form
        Next
        If top Is Nothing Then Return
        If top IsNot m_LastTop Then
            m_LastTop = top
            Seen.Add(New KeyValuePair(Of Type, String)(top.GetType(), Describe(top)))
        End If
        If Now > deadline Then
            m_TimedOut = True
            For Each form As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                form.Close()
            Next
            Return
        End If
        If m_Dismissed.Contains(top.GetType().Name) Then
            top.BeginInvoke(New MethodInvoker(Sub() top.Close()))
            Return
        End If
        If m_Posted OrElse m_Steps.Count = 0 OrElse Not m_Steps.Peek().Key.IsInstanceOfType(top) Then Return
        Dim [step] As KeyValuePair(Of Type, Action(Of Form)) = m_Steps.Dequeue()
        m_Posted = True
        top.BeginInvoke(New MethodInvoker(Sub()
                                              m_Posted = False
                                              [step].Value.Invoke(top)
                                          End Sub))
    End Sub

    Private Shared Function Describe(ByVal control As Control) As String
        Dim text As String = ""
        If TypeOf control Is Label OrElse TypeOf control Is RichTextBox OrElse TypeOf control Is Form Then text = control.Text & " | "
        For Each child As Control In control.Controls
            text &= Describe(child)
        Next
        Return text
    End Function

    ''' <summary>All texts seen on dialogs of type T, one dialog a line.</summary>
    Public Function SeenOf(Of T As Form)() As String
        Return String.Join(vbLf, Seen.Where(Function(entry) entry.Key Is GetType(T)).Select(Function(entry) entry.Value))
    End Function

    Public Sub AssertDone()
        Assert.False(m_TimedOut, "Dialogs still open at the time limit: " & String.Join(" / ", Seen.Select(Function(entry) entry.Key.Name & ": " & entry.Value)))
        Assert.True(m_Steps.Count = 0, "Steps not reached: " & String.Join(", ", m_Steps.Select(Function(entry) entry.Key.Name)) & "; seen " & String.Join(" / ", Seen.Select(Function(entry) entry.Key.Name)))
    End Sub
End Class
