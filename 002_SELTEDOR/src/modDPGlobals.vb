' Application-wide constants and helpers: the names of registry settings and typed wrappers to
' read and write them, builders for install and document folders, logging shortcuts, main-thread
' detection, display formatting for numbers, times and chart axes, a quote-aware string split, and
' a per-object-class table of write semaphores that are created on first use. The Boolean and
' Integer setting overloads convert their values and delegate to the String overloads, which hold
' the only registry calls and the optional encryption. The folder helpers read a last-used setting
' and fall back to the Documents folder. The main thread's ID is cached in g_MainThreadID after
' the first positive detection. A class's semaphore slot is created by WaitOne or
' HeldByReportString, and Release needs one of them to have run first.
Imports System.Math
Imports System.IO
Imports System.Reflection
Imports NDCommon.clsNDDialog
Imports PLUSCommon.PLUSConnection
Imports System.Runtime.InteropServices
Imports System.Threading

Module modDPGlobals

    Public Const PROGRAM_NAME As String = "SelraDor"
    Public Const COMPANY_NAME As String = "GallaVan"
    ''' <summary>
    ''' The section passed to GetSetting and SaveSetting by every setting helper in this module, so
    ''' all values they read and write sit side by side in it.
    ''' </summary>
    Private Const REGISTRY_SETTINGS As String = "Settings"
    Public Const REGISTRYSETTING_LASTDATABASE As String = "Last Database"
    Public Const REGISTRYSETTING_LASTAUTHTYPEINDEX As String = "Last AuthType"
    Public Const REGISTRYSETTING_LASTLOGIN As String = "Last Login"
    Public Const REGISTRYSETTING_LASTPASSWORD As String = "Last Settings"

    Public Const REGISTRYSETTING_AUTOSTARTWITHWINDOWS As String = "Autostart With Windows"
    Public Const REGISTRYSETTING_MAXTHREADSIDLE As String = "Max Threads Idle"
    Public Const REGISTRYSETTING_MAXTHREADSNOTIDLE As String = "Max Threads Active"
    Public Const REGISTRYSETTING_LASTDEFINITIONFOLDER As String = "Last Definition Folder"
    Public Const REGISTRYSETTING_LASTDEPLOYROOTFOLDER As String = "Last Deploy Root"
    Public Const REGISTRYSETTING_LASTIMPORTFOLDER As String = "Last Import Folder"
    Public Const REGISTRYSETTING_LASTCUSTOMPROJECTDATAALLOCID As String = "Last Custom Project Data Alloc ID"
    Public Const REGISTRYSETTING_LASTCUSTOMEXPRDATAALLOCID As String = "Last Custom Expr Data Alloc ID"
    Public Const REGISTRYSETTING_LASTIMPORTSOURCE As String = "Last Import Source"
    Public Const REGISTRYSETTING_INFOBOXSTATEPREFIX As String = "Info Box State #"
    Public Const REGISTRYSETTING_LASTWINDOWWIDTH As String = "Last Window Width"
    Public Const REGISTRYSETTING_LASTWINDOWHEIGHT As String = "Last Window Height"
    Public Const REGISTRYSETTING_LASTWINDOWSTATE As String = "Last Window State"
    Public Const REGISTRYSETTING_LASTPROCESSINGSTATE As String = "Last Processing State"
    Public Const REGISTRYSETTING_UPSELLDISMISSEDPREFIX As String = "Reminder Dismissed #"

    Public Const REGISTRYSETTING_ACCELERATOR_ENABLED As String = "Accelerator Enabled"
    Public Const REGISTRYSETTING_ACCELERATOR_DOUBLEPRECISION As String = "Accelerator Double"
    Public Const REGISTRYSETTING_ACCELERATOR_DEVICESENABLED As String = "Accelerator Devices Enabled"
    Public Const REGISTRYSETTING_ACCELERATOR_DEVICEMAP1 As String = "Accelerator Device1"
    Public Const REGISTRYSETTING_ACCELERATOR_DEVICEMAP2 As String = "Accelerator Device2"
    Public Const REGISTRYSETTING_ACCELERATOR_DEVICEMAP3 As String = "Accelerator Device3"
    Public Const REGISTRYSETTING_ACCELERATOR_DEVICEMAP4 As String = "Accelerator Device4"

    Public Const REGISTRYSETTING_APPLICATION_PATH As String = "Application Path"
    Public Const REGISTRYSETTING_DEPLOYMENT_COUNT As String = "Connection Error Count"

    Public Const DEPLOYLIMIT_INFINITYEVAL As Integer = 3
    Public Const DEPLOYLIMIT_NODEPLOY As Integer = 10
    ''' <summary>
    ''' The key passed to Encrypt when writing and to Decrypt when reading with the encryption flags
    ''' set. A value only round-trips if both sides use this same key.
    ''' </summary>
    Public Const g_DecryptionKey As String = "PASSWORD"

    Private Const REGISTRY_PRODUCT_SUBKEY As String = "SOFTWARE\GallaVan, Inc.\SelraDor\"
    Private Const REGISTRY_GETUNIQUEID_VALUENAME As String = "LastUniqueID"

    ''' <summary>
    ''' All four default suffixes are the same, so breadboards, definitions and deployments share
    ''' one default folder. Each suffix is appended directly to the Documents path, which is why it
    ''' starts with a backslash.
    ''' </summary>
    Public Const DEFAULT_DOCUMENT_FOLDER As String = "\GallaVan\SelraDor"
    Public Const DEFAULT_BREADBOARD_FOLDER As String = "\GallaVan\SelraDor"
    Public Const DEFAULT_DEFINITIONS_FOLDER As String = "\GallaVan\SelraDor"
    Public Const DEFAULT_DEPLOYMENT_FOLDER As String = "\GallaVan\SelraDor"

    ''' <summary>
    ''' These are .NET custom numeric formats and are culture dependent. For example,
    ''' FORMAT_PRICE_DEFAULT shows at least two and at most five decimals: 1234.5 gives "1,234.50"
    ''' and 1.234567 gives "1.23457".
    ''' </summary>
    Public Const FORMAT_DOLLARVALUE_DEFAULT As String = "#,##0.00"
    Public Const FORMAT_ID As String = "#"
    Public Const FORMAT_PERCENT As String = "#,##0.00%"
    Public Const FORMAT_PRICE_DEFAULT As String = "#,##0.00###"
    Public Const FORMAT_DEBUG_MATH As String = "#,##0.00000000"
    ''' <summary>
    ''' No decimals are forced here: 2.5 gives "2.5", 3 gives "3" and 1.23456 gives "1.235".
    ''' </summary>
    Public Const FORMAT_SIZE As String = "#,##0.###"

    ''' <summary>
    ''' Shared database access object. General_GenerateFailMessage stays silent while it is Nothing.
    ''' </summary>
    Public g_DBAccess As clsDPDatabaseAccess

    ''' <summary>
    ''' Win32 Sleep. It blocks the calling thread for the given number of milliseconds.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    Public g_MainForm As frmDPMain = Nothing
    ''' <summary>
    ''' Zero means the main thread is not known yet. IsMainThread sets it the first time it is
    ''' called without an argument on the UI thread.
    ''' </summary>
    Private g_MainThreadID As Integer = 0
    ''' <summary>
    ''' An upper bound of 46 gives 47 slots, indexed directly by the ObjectClassIDEnum value, so
    ''' class IDs must fall between 0 and 46. Each slot stays Nothing until its class first needs a
    ''' semaphore.
    ''' </summary>
    Private m_StorageWriteSemaphore(46) As clsDPSemaphore
    ''' <summary>
    ''' The first and last object class IDs, the range of the slots above that a class can use.
    ''' </summary>
    Private Const lowestObjectClassID As Integer = clsDPObject.ObjectClassIDEnum.Client
    Private Const highestObjectClassID As Integer = clsDPObject.ObjectClassIDEnum.OnePastEnd - 1

    Public Const g_ApplicationRegistryPath As String = "SOFTWARE\GallaVan, Inc.\ND Distributed"

    ''' <summary>
    ''' Appended to FileSystem_LocalPath(True), so each folder constant begins and ends with a
    ''' separator.
    ''' </summary>
    Private Const INTERNAL_CSWDLL_PATH_64BIT As String = "\CSW DLLs\64-Bit\"
    Private Const INTERNAL_CSWDLL_PATH_32BIT As String = "\CSW DLLs\32-Bit\"
    Private Const INTERNAL_CSWDLL_PATH_BREADBOARDS As String = "\CSW DLLs\Breadboards\"
    Public Const INTERNAL_CSWDLL_EXTENSION As String = ".dll"
    Public Const INTERNAL_CSWDLL_PASSWORD As String = "<CSW_DLL_PASSWORD>"

    ' Forward slashes: the deploy dialog starts the inspector from this folder, and a program
    ' started under Mono from a path with backslashes does not find its GarbeNo.dll beside it.
    Private Const DEPLOYMENT_SOURCE_PATH_64BIT As String = "/Deployment/64-Bit/"
    Private Const DEPLOYMENT_SOURCE_PATH_32BIT As String = "/Deployment/32-Bit/"

    Public Const URL_ACCELERATOR_SETUP As String = "http://www.vendor.example/products/cuda/how-to-cuda-opencl.html"
    Public Const URL_CONTACT_SUPPORT_GENERAL As String = "http://www.vendor.example/support/"
    Public Const URL_CONTACT_SUPPORT_IMPROVERESULTS As String = "http://www.vendor.example/support/"
    Public Const URL_CONTACT_SUPPORT_REGISTRATION As String = "http://www.vendor.example/support/"
    Public Const URL_CONTACT_SUPPORT_ACCELERATOR As String = "http://www.vendor.example/support/"
    Public Const URL_HELP_GENERAL As String = "http://vendor.example/infinity/help/"
    Public Const URL_HELP_SQLSERVER As String = "http://www.vendor.example/infinity/help/index.html?SelectingaDatabaseOption.html"
    Public Const URL_MANAGE_SOLOSERVER As String = "https://www.company.example/solo/customers/Default.aspx"
    Public Const URL_PURCHASE_ACCELERATOR As String = "http://www.vendor.example/products/cuda/"
    Public Const URL_PURCHASE_INFINITY As String = "http://www.vendor.example/order/"
    Public Const URL_REGISTERTRIALONWEB As String = "http://company.example/WelbeRa/Register.aspx"
    Public Const URL_TUTORIALS As String = "http://vendor.example/infinity/help/"

    Public Const UTILITIES_SUBDIRECTORY As String = "\Utilities"

    Public Const MAX_TEXT_LENGTH As Integer = 255

    ''' <summary>
    ''' GetSetting reads from the per-user VB and VBA Program Settings area of HKEY_CURRENT_USER,
    ''' under SelraDor\Settings.
    ''' </summary>
    Public Function GetComputerSetting(ByVal name As String,
                                       Optional ByVal defaultValue As String = "",
                                       Optional ByVal decryptValue As Boolean = False,
                                       Optional ByVal returnDefaultOnEmpty As Boolean = True) As String
        ' The name parameter is reused to hold the value. GetSetting gets an empty default, which
        ' keeps a missing value distinguishable from a stored one. Decryption runs before the
        ' default is applied, so defaultValue itself is never decrypted. Any exception, from the
        ' registry read or from Decrypt, returns defaultValue.
        Try
            name = GetSetting(PROGRAM_NAME, REGISTRY_SETTINGS, name, "")
            If decryptValue Then name = Decrypt(name, g_DecryptionKey)
            ' When returnDefaultOnEmpty is False, a missing or empty value comes back as "" even
            ' if a default was supplied.
            If returnDefaultOnEmpty AndAlso (name = "") Then name = defaultValue
            GetComputerSetting = name
        Catch ex As Exception
            GetComputerSetting = defaultValue
        End Try
    End Function
    Public Function GetComputerSetting(ByVal name As String, ByVal defaultValue As Boolean) As Boolean
        Dim valueAsString As String
        Try
            ' Read without a default, so "" here means nothing is stored (or decryption is not
            ' involved and the stored text is empty). Only then is defaultValue used.
            valueAsString = GetComputerSetting(name)
            If valueAsString = "" Then
                GetComputerSetting = defaultValue
            Else
                ' Non-empty text is interpreted by Database_ImportData_ValueIsBooleanTrue. The
                ' Boolean SetComputerSetting stores the text 1 or 0.
                GetComputerSetting = (Database_ImportData_ValueIsBooleanTrue(valueAsString, True))
            End If

        Catch ex As Exception
            GetComputerSetting = defaultValue
        End Try
    End Function
    Public Function GetComputerSetting(ByVal name As String, ByVal defaultValue As Integer) As Integer
        Try
            ' The default is passed as text, so a missing value converts back to it. For example,
            ' with default 4 and nothing stored, "4" becomes 4. Text that is not an Int32, such as
            ' "abc" or "2147483648", makes Convert throw, and the catch then returns defaultValue.
            GetComputerSetting = Convert.ToInt32(GetComputerSetting(name, defaultValue.ToString))
        Catch ex As Exception
            GetComputerSetting = defaultValue
        End Try
    End Function
    ''' <summary>
    ''' Returns False only if Encrypt or SaveSetting throws; otherwise the True set before the Try
    ''' stands.
    ''' </summary>
    Public Function SetComputerSetting(ByVal name As String, ByVal value As String, Optional ByVal encryptValue As Boolean = False) As Boolean
        SetComputerSetting = True
        Try
            If encryptValue Then value = Encrypt(value, g_DecryptionKey)
            SaveSetting(PROGRAM_NAME, REGISTRY_SETTINGS, name, value)
        Catch ex As Exception
            SetComputerSetting = False
        End Try
    End Function
    Public Function SetComputerSetting(ByVal name As String, ByVal value As Boolean) As Boolean
        SetComputerSetting = True
        Try
            ' IIf returns a boxed 1 or 0, so the call is resolved at run time to the Integer
            ' overload. That overload then writes the text "1" or "0" through the String overload.
            SetComputerSetting = SetComputerSetting(name, IIf(value, 1, 0))
        Catch ex As Exception

            SetComputerSetting = False
        End Try
    End Function
    Public Function SetComputerSetting(ByVal name As String, ByVal value As Integer) As Boolean
        SetComputerSetting = True
        Try
            SetComputerSetting = SetComputerSetting(name, value.ToString)
        Catch ex As Exception
            SetComputerSetting = False
        End Try
    End Function

    ''' <summary>
    ''' Nothing is cached. Each get and set creates a new clsNDRegistry and passes the program name
    ''' with the path from AutostartWithWindows_DesiredValue, so the getter checks against the same
    ''' path the setter installs or removes.
    ''' </summary>
    Public Property AutostartWithWindows As Boolean
        Get
            Dim registry As New clsNDRegistry

            AutostartWithWindows = registry.IsInstalledAsStartupItem(PROGRAM_NAME, AutostartWithWindows_DesiredValue)
        End Get
        Set(ByVal value As Boolean)
            Dim registry As New clsNDRegistry

            If value Then
                registry.InstallStartupProgram(PROGRAM_NAME, AutostartWithWindows_DesiredValue)
            Else
                registry.RemoveStartupProgram(PROGRAM_NAME, AutostartWithWindows_DesiredValue)
            End If
        End Set
    End Property
    Private Function AutostartWithWindows_DesiredValue() As String
        ' The full path of the running executable inside the application's directory. If the
        ' program is moved, this value changes and no longer matches an entry made from the old
        ' location.
        Return FileSystem_PathNameOfFileInFolder(My.Application.Info.DirectoryPath, FileSystem_ExecutableName)
    End Function

    Public Function CSWBreadboardPath() As String
        CSWBreadboardPath = FileSystem_LocalPath(True) & INTERNAL_CSWDLL_PATH_BREADBOARDS
    End Function

    ''' <summary>
    ''' A 64-bit process gets the 64-bit folder unless force32Bit is set. A 32-bit process always
    ''' gets the 32-bit folder.
    ''' </summary>
    Public Function CSWDLLPath(Optional ByVal force32Bit As Boolean = False) As String
        If Environment.Is64BitProcess AndAlso Not force32Bit Then
            CSWDLLPath = FileSystem_LocalPath(True) & INTERNAL_CSWDLL_PATH_64BIT
        Else
            CSWDLLPath = FileSystem_LocalPath(True) & INTERNAL_CSWDLL_PATH_32BIT
        End If
    End Function

    ''' <summary>
    ''' Chooses the folder by the same bitness rule as CSWDLLPath. The result joins the local path
    ''' with a forward-slash suffix, so it can contain mixed separators.
    ''' </summary>
    Public Function DeploymentSourcePath(Optional ByVal force32Bit As Boolean = False) As String
        If Environment.Is64BitProcess AndAlso Not force32Bit Then
            DeploymentSourcePath = FileSystem_LocalPath(True) & DEPLOYMENT_SOURCE_PATH_64BIT
        Else
            DeploymentSourcePath = FileSystem_LocalPath(True) & DEPLOYMENT_SOURCE_PATH_32BIT
        End If
    End Function

    ''' <summary>
    ''' A managed thread ID, not an operating-system thread ID. It is the value stored in
    ''' g_MainThreadID and compared by IsMainThread.
    ''' </summary>
    Public Function CurrentThreadID() As Integer
        CurrentThreadID = Thread.CurrentThread.ManagedThreadId
    End Function

    ''' <summary>
    ''' No setting is consulted here. With createDefaultIfDoesNotExist False, the Documents root is
    ''' returned unchecked. With True, the subfolder is kept only when FileSystem_FolderExists
    ''' returns True for it; otherwise the root is returned.
    ''' </summary>
    Public Function Folder_BreadboardTarget(Optional ByVal createDefaultIfDoesNotExist As Boolean = True) As String
        Dim suggested As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & DEFAULT_BREADBOARD_FOLDER
        Folder_BreadboardTarget = suggested

        If Not createDefaultIfDoesNotExist OrElse Not FileSystem_FolderExists(suggested, True, False, 10, 1.0F, True) Then
            Folder_BreadboardTarget = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If
    End Function

    Public Function Folder_DefinitionsTarget(Optional ByVal createDefaultIfDoesNotExist As Boolean = True) As String
        Dim suggested As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & DEFAULT_DEFINITIONS_FOLDER
        Dim saved As String

        ' The suggested folder is the default, so a missing setting yields the suggested path.
        saved = GetComputerSetting(REGISTRYSETTING_LASTDEFINITIONFOLDER, suggested)

        Folder_DefinitionsTarget = saved

        ' Only the default path is checked. A saved custom folder is returned as stored, whether
        ' or not it still exists. Unlike Folder_BreadboardTarget, passing False returns the
        ' suggested folder without any check.
        If saved = suggested Then
            If createDefaultIfDoesNotExist AndAlso Not FileSystem_FolderExists(saved, True, False, 10, 1.0F, True) Then
                Folder_DefinitionsTarget = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            End If
        End If
    End Function
    Public Function Folder_DefinitionsTarget_Update(ByVal lastValue As String) As Boolean
        Folder_DefinitionsTarget_Update = True

        ' The result is whatever SetComputerSetting returns, so it is False only when saving
        ' throws.
        Folder_DefinitionsTarget_Update = SetComputerSetting(REGISTRYSETTING_LASTDEFINITIONFOLDER, lastValue)
    End Function


    ''' <summary>
    ''' Same rules as Folder_DefinitionsTarget, applied to the last deployment root setting.
    ''' </summary>
    Public Function Folder_DeploymentTarget(Optional ByVal createDefaultIfDoesNotExist As Boolean = True) As String
        Dim suggested As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & DEFAULT_DEPLOYMENT_FOLDER
        Dim saved As String

        saved = GetComputerSetting(REGISTRYSETTING_LASTDEPLOYROOTFOLDER, suggested)

        Folder_DeploymentTarget = saved

        If saved = suggested Then
            If createDefaultIfDoesNotExist AndAlso Not FileSystem_FolderExists(saved, True, False, 10, 1.0F, True) Then
                Folder_DeploymentTarget = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            End If
        End If
    End Function
    Public Function Folder_DeploymentTarget_Update(ByVal lastValue As String) As Boolean
        Folder_DeploymentTarget_Update = True

        ' Returns False only when saving the last deployment root throws.
        Folder_DeploymentTarget_Update = SetComputerSetting(REGISTRYSETTING_LASTDEPLOYROOTFOLDER, lastValue)
    End Function


    Public Function General_Status_Sleep(ByVal seconds As Double,
                                         Optional ByVal text As String = "",
                                         Optional ByVal ignoreStop As Boolean = False,
                                         Optional ByVal inSleepLoop As Boolean = False,
                                         Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Forwards all arguments unchanged to Status_Sleep and returns its result.
        General_Status_Sleep = Status_Sleep(seconds, text, ignoreStop, inSleepLoop, connection)
    End Function
    Public Sub General_GenerateMessage(ByVal text As String,
                                       Optional ByVal severity As clsDPMessage.MessageSeverity = clsDPMessage.MessageSeverity.Severity_Error,
                                       Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        ' The severity defaults to Severity_Error when the caller gives none.
        GenerateMessage_Common(text, severity, connection, 0)
    End Sub
    Public Sub General_GenerateExceptionMessage(ByVal ex As Exception,
                                                Optional ByVal methodBase As MethodBase = Nothing,
                                                Optional ByVal duringAction As String = "",
                                                Optional ByVal subclassName As String = "")
        ' Exception text is always logged at Severity_Debug_Error and without a connection.
        General_GenerateMessage(clsDPMessage.GenerateExceptionMessageText(ex, methodBase, duringAction, subclassName), clsDPMessage.MessageSeverity.Severity_Debug_Error)
    End Sub
    Public Sub General_GenerateFailMessage(ByVal success As Boolean,
                                           ByVal methodBase As MethodBase,
                                           Optional ByVal note As String = "",
                                           Optional ByVal subclassName As String = "")
        ' Logs only when success is False and database access exists, so failures reported before
        ' g_DBAccess is assigned produce no message.
        If Not success AndAlso Not g_DBAccess Is Nothing Then General_GenerateMessage(clsDPMessage.GenerateFailMessageText(methodBase, note, subclassName), clsDPMessage.MessageSeverity.Severity_Debug_Error)
    End Sub
    Public Sub General_GenerateFailMessage(ByVal success As Boolean,
                                           ByVal methodName As String,
                                           Optional ByVal note As String = "",
                                           Optional ByVal subclassName As String = "")
        If Not success AndAlso Not g_DBAccess Is Nothing Then General_GenerateMessage(clsDPMessage.GenerateFailMessageText(methodName, note, subclassName), clsDPMessage.MessageSeverity.Severity_Debug_Error)
    End Sub

    Public Function GetAppPath() As String
        ' The folder of the first module of the executing assembly. A trailing separator is added
        ' so callers can append a file name directly; for example, C:\App becomes C:\App\.
        GetAppPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.GetModules()(0).FullyQualifiedName)
        If Not GetAppPath.EndsWith(System.IO.Path.DirectorySeparatorChar) Then GetAppPath &= System.IO.Path.DirectorySeparatorChar
    End Function

    Public Function GetTempDataPath() As String
        ' Delegates to FileSystem_GetUserAppDataPath with the company and program names.
        GetTempDataPath = FileSystem_GetUserAppDataPath(COMPANY_NAME, PROGRAM_NAME)
    End Function

    Public Function GetUserAppDataPath() As String
        ' Starts as the LocalApplicationData root, so the fallback is already in place if Combine
        ' or CreateDirectory throws.
        Dim appDataPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)

        Try
            Dim fullPath As String = System.IO.Path.Combine(appDataPath, COMPANY_NAME)
            fullPath = System.IO.Path.Combine(fullPath, PROGRAM_NAME)
            ' The folder is created under LocalApplicationData as GallaVan\SelraDor. If that
            ' fails, the LocalApplicationData root itself is returned.
            If Not System.IO.Directory.Exists(fullPath) Then System.IO.Directory.CreateDirectory(fullPath)
            appDataPath = fullPath
        Catch ex As Exception
            ' Ignore it
        End Try

        GetUserAppDataPath = appDataPath
    End Function


    ''' <summary>
    ''' An omitted threadID is 0, and 0 counts as "current thread". Once g_MainThreadID is known,
    ''' the given or current ID is compared with it; for example, with main ID 1 cached,
    ''' IsMainThread(5) is False. Before that, only a call without an ID can decide, using the main
    ''' form's InvokeRequired; a positive answer caches the ID. With an explicit ID, or before the
    ''' main form exists, the result is False, and the Static form stays Nothing so later calls try
    ''' again.
    ''' </summary>
    Public Function IsMainThread(Optional ByVal threadID As Integer = Nothing) As Boolean
        If g_MainThreadID Then
            If threadID Then
                IsMainThread = (threadID = g_MainThreadID)
            Else
                IsMainThread = (CurrentThreadID() = g_MainThreadID)
            End If
        Else
            Static mainForm As Form = Nothing
            If mainForm Is Nothing Then mainForm = My.Application.ApplicationContext.MainForm
            If threadID = Nothing AndAlso Not mainForm Is Nothing Then
                IsMainThread = Not mainForm.InvokeRequired
                If IsMainThread Then g_MainThreadID = CurrentThreadID()
            Else
                IsMainThread = False
            End If
        End If
    End Function
    Public Function ThreadName(Optional ByVal threadID As Integer = Nothing) As String
        ' The current thread's Name is only readable for itself, so a name is returned only when
        ' the ID is the caller's own.
        If threadID = Nothing Then threadID = CurrentThreadID()
        If threadID = CurrentThreadID() AndAlso Thread.CurrentThread.Name IsNot Nothing Then
            ThreadName = Thread.CurrentThread.Name
        ElseIf IsMainThread(threadID) Then
            ThreadName = "Main Thread"
        Else
            ThreadName = "Thread #" & threadID
        End If
    End Function

    Public Function UtilitiesPath() As String
        ' The Utilities folder under the local path, with no trailing separator.
        UtilitiesPath = FileSystem_LocalPath(True) & UTILITIES_SUBDIRECTORY
    End Function

    ''' <summary>
    ''' For each axis: if both ends are whole numbers, the default format is used. Otherwise one "#"
    ''' is added for each factor of ten by which a hundredth of the range falls below 1. For 0 to
    ''' 0.5, delta goes 0.005, 0.05, 0.5, 5, giving "0.####". For 0.5 to 200, delta is 1.995, giving
    ''' "0.#".
    ''' </summary>
    Public Function FormatChartLabels(ByRef chartControl As System.Windows.Forms.DataVisualization.Charting.Chart) As Boolean
        FormatChartLabels = True

        For Each areaItem As System.Windows.Forms.DataVisualization.Charting.ChartArea In chartControl.ChartAreas
            For Each axis As System.Windows.Forms.DataVisualization.Charting.Axis In areaItem.Axes
                Dim min As Double = axis.Minimum
                Dim max As Double = axis.Maximum

                If min < max Then
                    If min = Math.Floor(min) AndAlso max = Math.Floor(max) Then
                        axis.LabelStyle.Format = ""
                    Else
                        Dim delta As Double = (max - min) / 100
                        Dim formatString As String = "0.#"
                        While delta < 1
                            formatString &= "#"
                            delta *= 10
                        End While
                        axis.LabelStyle.Format = formatString
                    End If
                Else
                    axis.LabelStyle.Format = ""
                    FormatChartLabels = False
                End If
            Next
        Next
    End Function
    Public Function FormatCountPerTime(ByVal count As Integer, ByVal seconds As Integer, Optional ByVal includeParenthesesIfSet As Boolean = True) As String
        FormatCountPerTime = ""
        ' Tries units in order and keeps the first that passes: per second needs at least 1, the
        ' others need more than 0.1. For 3 in 600 seconds, 0.005/sec becomes 0.3/min, giving "
        ' (0.3/min)". Zero or negative seconds, a zero count, or a rate at or below 0.1 per week
        ' leaves "".
        If seconds > 0 Then
            Dim countPerSec As Double = CDbl(count) / CDbl(seconds)
            If countPerSec >= 1.0# Then
                FormatCountPerTime = countPerSec.ToString("F1") & "/sec"
            Else
                Dim countPerMin As Double = countPerSec * 60.0#
                If countPerMin > 0.1# Then
                    FormatCountPerTime = countPerMin.ToString("F1") & "/min"
                Else
                    Dim countPerHour As Double = countPerMin * 60.0#
                    If countPerHour > 0.1# Then
                        FormatCountPerTime = countPerHour.ToString("F1") & "/hr"
                    Else
                        Dim countPerDay As Double = countPerHour * 24.0#
                        If countPerDay > 0.1# Then
                            FormatCountPerTime = countPerDay.ToString("F1") & "/day"
                        Else
                            Dim countPerWeek As Double = countPerDay * 7.0#
                            If countPerWeek > 0.1# Then
                                FormatCountPerTime = countPerWeek.ToString("F1") & "/wk"
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Parentheses and three leading spaces are added only when a rate was produced.
        If includeParenthesesIfSet AndAlso FormatCountPerTime <> "" Then FormatCountPerTime = "   (" & FormatCountPerTime & ")"
    End Function
    Public Function FormatDateTime(ByVal displayDateTime As DateTime, Optional ByVal dateOnly As Boolean = False, Optional ByVal timeOnly As Boolean = False) As String
        ' OLE Automation date zero serves as the unset marker. dateOnly takes priority over
        ' timeOnly. The standard patterns d, t, T, g and G follow the current culture.
        If displayDateTime = DateTime.FromOADate(0) Then
            FormatDateTime = "unset date"
        ElseIf dateOnly Then
            FormatDateTime = displayDateTime.ToString("d")
        ElseIf timeOnly Then
            ' Including the seconds on a time is a waste of space most of the time
            ' in a log file. So for whole minute times, we omit the seconds.
            If displayDateTime.Second = 0 Then
                FormatDateTime = displayDateTime.ToString("t")
            Else
                FormatDateTime = displayDateTime.ToString("T")
            End If
        ElseIf displayDateTime.Second = 0 Then
            FormatDateTime = displayDateTime.ToString("g")
        Else
            FormatDateTime = displayDateTime.ToString("G")
        End If
    End Function
    Public Function FormatTimeInSeconds(ByVal timeInSeconds As Integer) As String
        ' Uses no millisecond form, so 1 gives "1 second", 90 gives "90 seconds" and 3600 gives
        ' "60 minutes".
        Dim toTimeSpan As TimeSpan = New TimeSpan(0, 0, timeInSeconds)
        FormatTimeInSeconds = FormatTimeSpan(toTimeSpan, False)
    End Function
    Public Function FormatTimeSpan(ByVal startTime As DateTime, ByVal endTime As DateTime, Optional ByVal includeSinceStart As Boolean = False) As String
        ' If either end is unset, the span is reported as "a long time". A start after the end
        ' gives a negative span.
        If startTime = DateTime.FromOADate(0) OrElse endTime = DateTime.FromOADate(0) Then
            FormatTimeSpan = "a long time"
        Else
            FormatTimeSpan = FormatTimeSpan(endTime.Subtract(startTime))
        End If
        ' The start is appended even when it is the unset value, which shows as "(since unset
        ' date)".
        If includeSinceStart Then FormatTimeSpan &= " (since " & FormatDateTime(startTime) & ")"
    End Function
    ''' <summary>
    ''' Thresholds use the absolute value, but the sign is kept, so -90 seconds gives "-90 seconds".
    ''' With milliseconds allowed, 1500 ms gives "1500 milliseconds" and exactly one second gives
    ''' "1000 milliseconds". Three hours is 180 minutes, which reaches hours: "3 hours". 800 days
    ''' reaches years: 800/365 rounds to "2 years". Math.Round rounds halves to even.
    ''' </summary>
    Public Function FormatTimeSpan(ByVal span As TimeSpan, Optional ByVal allowMilliseconds As Boolean = True) As String
        If allowMilliseconds AndAlso Abs(span.TotalMilliseconds) < 2000 Then
            FormatTimeSpan = Math.Round(span.TotalMilliseconds) & " milliseconds"
        ElseIf Abs(span.TotalSeconds) = 1 Then
            FormatTimeSpan = "1 second"
        ElseIf Abs(span.TotalSeconds) < 150 Then
            FormatTimeSpan = Math.Round(span.TotalSeconds) & " seconds"
        ElseIf Abs(span.TotalMinutes) < 150 Then
            FormatTimeSpan = Math.Round(span.TotalMinutes) & " minutes"
        ElseIf Abs(span.TotalHours) < 48 Then
            FormatTimeSpan = Math.Round(span.TotalHours) & " hours"
        ElseIf Abs(span.TotalDays) < 731 Then
            FormatTimeSpan = Math.Round(span.TotalDays) & " days"
        Else
            FormatTimeSpan = Math.Round(span.TotalDays / 365) & " years"
        End If
    End Function

    ''' <summary>
    ''' Separators inside double quotes are swapped for a placeholder, the string is split, and the
    ''' placeholder is turned back into the separator. The quote characters stay in the pieces. With
    ''' a comma separator, a,"b,c",d becomes a | "b,c" | d. Only the first character of separator is
    ''' used for splitting.
    ''' </summary>
    Public Function SplitWithQuotes(ByVal fromString As String, ByVal separator As String) As String()
        Dim inQuotes As Boolean
        Dim newString As String
        Dim pattern As String
        Dim result() As String

        If fromString.Contains(Chr(34)) Then
            ' The placeholder is "~", or "^" when the input already contains "~".
            pattern = "~"
            If fromString.Contains(pattern) Then
                pattern = "^"
            End If
            inQuotes = False
            newString = ""

            For i As Integer = 0 To fromString.Length - 1
                Dim newChar As String = fromString(i)
                If newChar = Chr(34) Then
                    inQuotes = Not inQuotes
                ElseIf inQuotes AndAlso fromString(i) = separator Then
                    newChar = pattern
                End If
                newString &= newChar
            Next
            result = newString.Split(CChar(separator))
            For i As Integer = 0 To result.Count - 1
                result(i) = result(i).Replace(pattern, separator)
            Next
            SplitWithQuotes = result
        Else
            SplitWithQuotes = fromString.Split(CChar(separator))
        End If

    End Function

    Public Function StorageWriteForClass_Count(ByVal objectClassID As clsDPObject.ObjectClassIDEnum) As Integer
        ' Returns 0 for a class whose semaphore has never been created, without creating it.
        If m_StorageWriteSemaphore(objectClassID) Is Nothing Then
            StorageWriteForClass_Count = 0
        Else
            StorageWriteForClass_Count = m_StorageWriteSemaphore(objectClassID).Count
        End If

    End Function
    Public Function StorageWriteForClass_HeldByReportString(ByVal objectClassID As clsDPObject.ObjectClassIDEnum) As String
        ' Created on first use with a different name prefix and second argument than in
        ' StorageWriteForClass_WaitOne. Whichever of the two runs first for a class fixes that
        ' class's semaphore.
        If m_StorageWriteSemaphore(objectClassID) Is Nothing Then m_StorageWriteSemaphore(objectClassID) = New clsDPSemaphore("DPGlobalsStorageWrite_" & objectClassID.ToString, 60)

        StorageWriteForClass_HeldByReportString = m_StorageWriteSemaphore(objectClassID).HeldByReportString
    End Function
    Public Function StorageWriteForClass_Release(ByVal objectClassID As clsDPObject.ObjectClassIDEnum) As Boolean
        ' Reads the slot without creating it, so a WaitOne (or HeldByReportString) for the same
        ' class must already have run.
        StorageWriteForClass_Release = m_StorageWriteSemaphore(objectClassID).Release
    End Function
    Public Function StorageWriteForClass_ReportUsage() As String
        StorageWriteForClass_ReportUsage = ""

        ' Walks only the enum's range and joins the reports of the slots that exist. The result is
        ' "" when none has been created.
        For i As Integer = lowestObjectClassID To highestObjectClassID
            If Not m_StorageWriteSemaphore(i) Is Nothing Then StorageWriteForClass_ReportUsage &= m_StorageWriteSemaphore(i).ReportUsage()
        Next
    End Function
    Public Function StorageWriteForClass_WaitOne(ByVal objectClassID As clsDPObject.ObjectClassIDEnum) As Boolean
        ' Creates the class's semaphore on first wait. Each successful wait is expected to be
        ' matched by StorageWriteForClass_Release for the same class.
        If m_StorageWriteSemaphore(objectClassID) Is Nothing Then m_StorageWriteSemaphore(objectClassID) = New clsDPSemaphore("RTGlobalsStorageWrite_" & objectClassID.ToString, 300)

        StorageWriteForClass_WaitOne = m_StorageWriteSemaphore(objectClassID).WaitOne(System.Reflection.MethodBase.GetCurrentMethod, "", False)
    End Function

End Module
