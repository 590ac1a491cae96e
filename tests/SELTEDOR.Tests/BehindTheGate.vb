' Starts the main program BEHIND the licence gate, for the tests: it does what Engine_Initialize
' (modDPEngine.Startup.vb) and frmDPMain_Load do after the licence check, through the program's own
' functions, and never asks for or makes a licence. Steps: engine state and application path,
' the licensing object the settings read (the refusing one, as Engine_Initialize makes it),
' computer settings, the login that the command line's "login" option would give (SQL
' authentication on the SQL Server stand-in 127.0.0.1, sa), the program's access object for the
' test database (env SELTEDOR_TEST_DB, default SelraDorTest), deleted at a run's first Open and created as
' frmDPServerSelect's create does, InitializeServer_AccessDatabase (tables, indexes, keys,
' computer registration, version, processing lists, default data allocations), the accelerator
' check and the test CSW DLL. OpenMainForm adds frmDPMain's panels, menu and main dashboard.
' Private members of the engine are reached by reflection. Open is idempotent within a process.
Imports System.Reflection

Friend Module BehindTheGate

    ' SELTEDOR_TEST_SERVER may name another stand-in port on this machine ("127.0.0.1,1434").
    Public ReadOnly SERVER As String = If(Environment.GetEnvironmentVariable("SELTEDOR_TEST_SERVER"), "127.0.0.1")
    Public Const LOGIN As String = "sa"
    Public Const PASSWORD As String = "Stand-in.1433"

    Private s_Opened As Boolean = False
    Private s_Fresh As Boolean = False
    Private s_MainForm As frmDPMain = Nothing
    Private ReadOnly s_Lock As New Object

    Public ReadOnly Property DatabaseName As String
        Get
            Dim name As String = Environment.GetEnvironmentVariable("SELTEDOR_TEST_DB")
            Return If(String.IsNullOrEmpty(name), "SelraDorTest", name)
        End Get
    End Property

    Friend Function Engine(name As String, ParamArray args() As Object) As Object
        Dim m As MethodInfo = GetType(modDPEngine).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static)
        Dim result As Object = m.Invoke(Nothing, args)
        Return result
    End Function

    Friend Sub SetEngineField(name As String, value As Object)
        GetType(modDPEngine).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, value)
    End Sub

    Friend Function GetEngineField(name As String) As Object
        Return GetType(modDPEngine).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    Public Sub Open()
        SyncLock s_Lock
            If s_Opened Then Return

            Engine("SetEngineState", clsDPComputer.ComputerStateEnum.PendingStartup, False)
            Engine("InitializeEngine_StoreApplicationPath")
            SetEngineField("l_Licensing", New clsNDLicensing(False))
            If Not CBool(Engine("GetComputerSettings")) Then Throw New Exception("GetComputerSettings failed.")

            ' What the command line's login option sets (InitializeEngine_GetCommandLine).
            SetEngineField("l_Startup_DB_Server", SERVER)
            SetEngineField("l_Startup_DB_AuthenticationType", clsDPDatabaseAccess.AuthenticationTypeEnum.SQLServerAuthentication)
            SetEngineField("l_Startup_DB_Username", LOGIN)
            SetEngineField("l_Startup_DB_Password", PASSWORD)
            SetEngineField("l_HaveLoginInformation", True)

            ' The access object InitializeServer_CreateDBAccess makes, for the test database.
            If g_DBAccess Is Nothing Then
                g_DBAccess = New clsDPDatabaseAccess_SQLServer(SERVER, clsDPDatabaseAccess.AuthenticationTypeEnum.SQLServerAuthentication, LOGIN, PASSWORD, DatabaseName)
                Dim handler As clsDPDatabaseAccess.Delegate_MessageGenerated = CType([Delegate].CreateDelegate(GetType(clsDPDatabaseAccess.Delegate_MessageGenerated),
                    GetType(modDPEngine).GetMethod("HandleMessageGenerated", BindingFlags.NonPublic Or BindingFlags.Static)), clsDPDatabaseAccess.Delegate_MessageGenerated)
                SetEngineField("l_DB_MessageGenerated_Delegate", handler)
                g_DBAccess.NotifyOnMessageGenerated(handler)
                ' A run starts its test database afresh: nothing an earlier run left (locks held by ended processes, data) is read.
                If Not s_Fresh AndAlso Not g_DBAccess.DeleteDatabaseOnServer() Then Throw New Exception("Could not delete the test database of an earlier run.")
                s_Fresh = True
            End If

            ' frmDPServerSelect: the database exists, or the user agrees to create it.
            Dim reached As Boolean = True
            Dim errorMessage As String = ""
            Dim isNewDB As Boolean = False
            If Not g_DBAccess.DatabaseExistsOnServer(False, reached, errorMessage) Then
                If Not reached Then Throw New Exception("Could not access the server: " & errorMessage)
                If Not Database_CreateDatabaseOnServer(SERVER, clsDPDatabaseAccess.AuthenticationTypeEnum.SQLServerAuthentication, LOGIN, PASSWORD, errorMessage) Then
                    Throw New Exception("Could not create database: " & errorMessage)
                End If
                isNewDB = True
            End If

            Dim args() As Object = {isNewDB, ""}
            If Not CBool(Engine("InitializeServer_AccessDatabase", args)) Then
                Throw New Exception("InitializeServer_AccessDatabase failed: " & CStr(args(1)))
            End If

            If Not Engine_EnableAcceleratorIfNew(errorMessage) Then Throw New Exception("Engine_EnableAcceleratorIfNew failed: " & errorMessage)
            Dim testCSW As clsNDCSWNetwork_Double = Engine_GetTestCSWDLL(clsDPProcessingDefinition.InternalNeuralNetworkEnum.MLP_1, errorMessage)
            If testCSW Is Nothing Then Throw New Exception("Could not load test CSW DLL: " & errorMessage)
            testCSW.ReleaseResources()

            s_Opened = True
        End SyncLock
    End Sub

    ''' <summary>Back to the test database after a test changed it (Change Database).</summary>
    Public Sub Reopen()
        SyncLock s_Lock
            If g_DBAccess IsNot Nothing Then g_DBAccess.ReleaseResources()
            g_DBAccess = Nothing
            s_Opened = False
        End SyncLock
        Open()
    End Sub

    ''' <summary>Open, then what frmDPMain_Load does after Engine_Initialize: panels, main menu,
    ''' main dashboard. The form is made once and not shown.</summary>
    Public Function OpenMainForm() As frmDPMain
        Open()
        SyncLock s_Lock
            If s_MainForm Is Nothing Then
                Dim form As New frmDPMain
                g_MainForm = form
                ' The start names it the application's main form (OnCreateMainForm), by which IsMainThread knows the main thread.
                Dim app As Object = GetType(frmDPMain).Assembly.GetType("My.MyProject").GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
                CType(app, ApplicationServices.WindowsFormsApplicationBase).ApplicationContext.MainForm = form
                Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
                For Each stepName As String In {"InitializePanels", "InitializeMainMenu"}
                    Dim args() As Object = {""}
                    If Not CBool(GetType(frmDPMain).GetMethod(stepName, flags).Invoke(form, args)) Then
                        Throw New Exception(stepName & " failed: " & CStr(args(0)))
                    End If
                Next
                Dim message As String = ""
                If Not form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.MainDashboard, , , , message, True) Then
                    Throw New Exception("Could not display main dashboard: " & message)
                End If
                s_MainForm = form
            End If
            Return s_MainForm
        End SyncLock
    End Function

    ''' <summary>Runs look with the main form shown as a user sees it, then leaves the form as OpenMainForm made it (never
    ''' shown: no window). Its Load (Engine_Initialize, the licence gate) is not raised: OpenMainForm did what follows the gate.</summary>
    Public Sub WithMainFormShown(form As frmDPMain, look As Action)
        Dim events As ComponentModel.EventHandlerList = CType(GetType(ComponentModel.Component).GetProperty("Events", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), ComponentModel.EventHandlerList)
        Dim load As Object = GetType(Form).GetField("LoadEvent", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        events.RemoveHandler(load, events(load))
        form.Show()
        look()
        form.Hide()
        GetType(Control).GetMethod("DestroyHandle", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, Nothing)
    End Sub

    ''' <summary>modDPGlobals.g_MainThreadID, the thread IsMainThread takes for the main thread.</summary>
    Friend ReadOnly Property MainThreadField As FieldInfo = GetType(modDPGlobals).GetField("g_MainThreadID", BindingFlags.NonPublic Or BindingFlags.Static)

    ''' <summary>A field (or, failing that, a property) of target's class or its base classes.</summary>
    Friend Function Field(target As Object, name As String) As Object
        Dim t As Type = target.GetType()
        Do
            Dim f As FieldInfo = t.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If f IsNot Nothing Then Return f.GetValue(target)
            Dim p As PropertyInfo = t.GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return p.GetValue(target)
            t = t.BaseType
        Loop While t IsNot Nothing
        Throw New MissingMemberException(name)
    End Function

    ''' <summary>Calls target's event handler as its control would.</summary>
    Friend Sub Click(target As Object, handler As String)
        target.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, {target, EventArgs.Empty})
    End Sub

    ''' <summary>Lets the window messages through for up to seconds, until done.</summary>
    Friend Sub Pump(seconds As Double, done As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(seconds)
        Do While Now < until
            Application.DoEvents()
            If done() Then Exit Do
            Threading.Thread.Sleep(50)
        Loop
    End Sub
End Module
