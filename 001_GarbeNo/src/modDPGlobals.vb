' Holds the application-wide constants and helper routines: per-user setting names, default folder
' suffixes, number format patterns and URLs. It also provides functions that read and write
' settings, resolve folders, report messages and format counts, dates and durations. Settings pass
' through GetComputerSetting and SetComputerSetting, whose typed overloads convert to and from
' text and call the string versions, which use the Visual Basic GetSetting/SaveSetting store under
' PROGRAM_NAME and the REGISTRY_SETTINGS section. The folder functions combine those settings with
' the user's Documents folder and the checks in modNDFileSystem, while g_DefinitionPath is shared
' mutable state read by CSWDLLPath. The formatting functions call one another, and
' FormatTimeSpan(TimeSpan) chooses the final wording.
Option Explicit On

Imports NeuralNetworkDLL
Imports System.Security.AccessControl
Imports Microsoft.Win32

Module modDPGlobals
  Public Const PROGRAM_NAME As String = "SelraDor"
  Public Const COMPANY_NAME As String = "GallaVan"

#Region "Registry Settings"
  'This registry value is the root-level entry used by the Visual Basic SaveSettings and GetSettings functions. Forget the GetAllSettings/DeleteSetting functions
  ' because they don't work correctly
  Private Const REGISTRY_SETTINGS As String = "Settings"
  ''' <summary>
  ''' Value names stored under the REGISTRY_SETTINGS section through GetComputerSetting and
  ''' SetComputerSetting; changing one of these strings means values already saved under the old
  ''' name are no longer found.
  ''' </summary>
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
#End Region

  Public Const DEPLOYLIMIT_INFINITYEVAL As Integer = 3
  Public Const DEPLOYLIMIT_NODEPLOY As Integer = 10
  ''' <summary>
  ''' Passed to Encrypt in SetComputerSetting and to Decrypt in GetComputerSetting whenever
  ''' encryption is requested.
  ''' </summary>
  Public Const g_DecryptionKey As String = "PASSWORD"
  ''' <summary>
  ''' Shared, writable path returned unchanged by CSWDLLPath; it stays empty until some caller
  ''' assigns it.
  ''' </summary>
  Public g_DefinitionPath As String = ""

  Private Const REGISTRY_PRODUCT_SUBKEY As String = "SOFTWARE\GallaVan, Inc.\SelraDor\"
  Private Const REGISTRY_GETUNIQUEID_VALUENAME As String = "LastUniqueID"

  'Default values for paths
  Public Const DEFAULT_DOCUMENT_FOLDER As String = "\GallaVan\SelraDor"
  Public Const DEFAULT_BREADBOARD_FOLDER As String = "\GallaVan\SelraDor"
  Public Const DEFAULT_DEFINITIONS_FOLDER As String = "\GallaVan\SelraDor"
  Public Const DEFAULT_DEPLOYMENT_FOLDER As String = "\GallaVan\SelraDor"

  'Formatting Strings
  Public Const FORMAT_DOLLARVALUE_DEFAULT As String = "#,##0.00"
  ''' <summary>
  ''' With the '#' custom pattern a value of zero formats as an empty string, and other whole
  ''' numbers show without group separators.
  ''' </summary>
  Public Const FORMAT_ID As String = "#"
  ''' <summary>
  ''' The percent pattern multiplies by 100, so 0.1234 becomes 12.34% in the current culture's
  ''' notation.
  ''' </summary>
  Public Const FORMAT_PERCENT As String = "#,##0.00%"
  ''' <summary>
  ''' Always shows at least two and at most five decimals: 12.5 becomes 12.50 and 1.234567 becomes
  ''' 1.23457.
  ''' </summary>
  Public Const FORMAT_PRICE_DEFAULT As String = "#,##0.00###"
  Public Const FORMAT_DEBUG_MATH As String = "#,##0.00000000"
  Public Const FORMAT_SIZE As String = "#,##0.###"

  Public Const g_ApplicationRegistryPath As String = "SOFTWARE\GallaVan, Inc.\ND Distributed"

  'INTERNAL_CSWDLL_EXTENSION should be ".dll" for real CSW libraries or
  'should be ".dllmulti" for libraries with multiple structures requiring password before loading
  Private Const INTERNAL_CSWDLL_PATH_64BIT As String = "\CSW DLLs\64-Bit\"
  Private Const INTERNAL_CSWDLL_PATH_32BIT As String = "\CSW DLLs\32-Bit\"
  Private Const INTERNAL_CSWDLL_PATH_BREADBOARDS As String = "\CSW DLLs\Breadboards\"
  Public Const INTERNAL_CSWDLL_EXTENSION As String = ".dll"
  Public Const INTERNAL_CSWDLL_PASSWORD As String = "<csw-library-password>"

  Private Const DEPLOYMENT_SOURCE_PATH_64BIT As String = "\Deployment\64-Bit\"
  Private Const DEPLOYMENT_SOURCE_PATH_32BIT As String = "\Deployment\32-Bit\"

  Public Const URL_ACCELERATOR_SETUP As String = "http://www.product-site.example/products/cuda/how-to-cuda-opencl.html"
  Public Const URL_CONTACT_SUPPORT_GENERAL As String = "http://www.product-site.example/support/"
  Public Const URL_CONTACT_SUPPORT_IMPROVERESULTS As String = "http://www.product-site.example/support/"
  Public Const URL_CONTACT_SUPPORT_REGISTRATION As String = "http://www.product-site.example/support/"
  Public Const URL_CONTACT_SUPPORT_ACCELERATOR As String = "http://www.product-site.example/support/"
  Public Const URL_HELP_GENERAL As String = "http://product-site.example/infinity/help/"
  Public Const URL_HELP_SQLSERVER As String = "http://www.product-site.example/infinity/help/index.html?SelectingaDatabaseOption.html"
  Public Const URL_MANAGE_SOLOSERVER As String = "https://www.vendor-portal.example/solo/customers/Default.aspx"
  Public Const URL_PURCHASE_ACCELERATOR As String = "http://www.product-site.example/products/cuda/"
  Public Const URL_PURCHASE_INFINITY As String = "http://www.product-site.example/order/"
  Public Const URL_REGISTERTRIALONWEB As String = "http://vendor.example/WelbeRa/Register.aspx"
  Public Const URL_TUTORIALS As String = "http://product-site.example/infinity/help/"

  Public Const UTILITIES_SUBDIRECTORY As String = "\Utilities"

  Public Const MAX_TEXT_LENGTH As Integer = 255

  'Time Delay Functions
  Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)


  'Retrieves the setting value from the registry
  ' On failure, return defaultValue
  Public Function GetComputerSetting(ByVal name As String, Optional ByVal defaultValue As String = "", _
                                     Optional ByVal decryptValue As Boolean = False, _
                                     Optional ByVal returnDefaultOnEmpty As Boolean = True) As String
    ' Reads name with an empty fallback, so a missing value and an empty one look the same. It
    ' optionally decrypts, then replaces an empty result with defaultValue unless
    ' returnDefaultOnEmpty is False. Any exception, including one from Decrypt, returns
    ' defaultValue.
    Dim retVal As String

    Try

      retVal = GetSetting(modDPGlobals.PROGRAM_NAME, modDPGlobals.REGISTRY_SETTINGS, name, "")
      ' Decryption runs before the empty check, so the default also applies when decryption yields
      ' an empty string.
      If decryptValue = True Then retVal = Decrypt(retVal, g_DecryptionKey)

      If returnDefaultOnEmpty = True Then
        If retVal = "" Then retVal = defaultValue
      End If

    Catch ex As Exception
      retVal = defaultValue
    End Try

    GetComputerSetting = retVal
  End Function

  ''' <summary>
  ''' Passes the default as text so a missing value converts back to defaultValue. Stored text that
  ''' ToInt32 rejects, such as "abc" or "12.5", throws and also returns defaultValue; stored "8"
  ''' returns 8.
  ''' </summary>
  Public Function GetComputerSetting(ByVal name As String, ByVal defaultValue As Integer) As Integer
    Dim retVal As Integer
    Try
      retVal = System.Convert.ToInt32(modDPGlobals.GetComputerSetting(name, defaultValue.ToString))
    Catch ex As Exception
      retVal = defaultValue
    End Try

    Return retVal
  End Function

  Public Function SetComputerSetting(ByVal name As String, ByVal value As String, _
                                     Optional ByVal encryptValue As Boolean = False) As Boolean
    ' Returns False only if Encrypt or SaveSetting throws; otherwise the value is written as
    ' given, or encrypted when encryptValue is True.
    Dim success As Boolean = True

    Try
      If encryptValue = True Then value = Encrypt(value, g_DecryptionKey)
      SaveSetting(PROGRAM_NAME, REGISTRY_SETTINGS, name, value)
    Catch ex As Exception
      success = False
    End Try

    SetComputerSetting = success
  End Function

  ''' <summary>
  ''' Stores True as 1 and False as 0 in text form, which the Integer GetComputerSetting overload
  ''' reads back; the String overload returns "1" or "0", not "True" or "False".
  ''' </summary>
  Public Function SetComputerSetting(ByVal name As String, ByVal value As Boolean) As Boolean
    Dim success As Boolean = True

    Try
      success = modDPGlobals.SetComputerSetting(name, IIf(value = True, 1, 0))
    Catch ex As Exception
      success = False
    End Try

    Return success
  End Function

  Public Function SetComputerSetting(ByVal name As String, ByVal value As Integer) As Boolean
    Dim success As Boolean = True

    Try
      ' Written unencrypted as decimal text, the form the Integer GetComputerSetting overload
      ' parses.
      success = modDPGlobals.SetComputerSetting(name, value.ToString, False)
    Catch ex As Exception
      success = False
    End Try

    Return success
  End Function

  Public Function CSWBreadboardPath() As String
    Dim path As String

    ' The result ends with a backslash because the subfolder constant does.
    path = modNDFileSystem.FileSystem_LocalPath(True) & INTERNAL_CSWDLL_PATH_BREADBOARDS

    Return path
  End Function

  Public Function CSWDLLPath(Optional ByVal force32Bit As Boolean = False) As String
    Dim path As String

    path = g_DefinitionPath

    Return path
  End Function

  Public Function DeploymentSourcePath(Optional ByVal force32Bit As Boolean = False) As String
    Dim path As String = ""

    Return path
  End Function


  Public Function Folder_BreadboardTarget(Optional ByVal createDefaultIfDoesNotExist As Boolean = True) As String
    'We just use the same folder that Infinity uses for documents
    Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & DEFAULT_DOCUMENT_FOLDER
    ' Starts from Documents plus DEFAULT_DOCUMENT_FOLDER.
    Dim retVal As String = folder

    ' Falls back to Documents itself when createDefaultIfDoesNotExist is False or the
    ' modNDFileSystem check on the default folder returns False; otherwise the default subfolder
    ' is returned.
    If createDefaultIfDoesNotExist = False OrElse _
      modNDFileSystem.FileSystem_FolderExists(folder, True, False, 10, 1.0F, True) = False Then
      retVal = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    End If

    Return retVal
  End Function

  Public Function Folder_DefinitionsTarget(Optional ByVal createDefaultIfDoesNotExist As Boolean = True) As String
    Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & DEFAULT_DEFINITIONS_FOLDER
    ' Reads the last chosen folder; when none is stored or the stored value is empty, the default
    ' Documents subfolder comes back.
    Dim lastSelection As String = GetComputerSetting(REGISTRYSETTING_LASTDEFINITIONFOLDER, folder)

    ' Only the default path goes through the existence check; a stored custom folder is returned
    ' as is. When the default fails the check, plain Documents is returned.
    If lastSelection = folder AndAlso createDefaultIfDoesNotExist = True AndAlso _
       modNDFileSystem.FileSystem_FolderExists(folder, True, False, 10, 1.0F, True) = False Then
      lastSelection = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    End If

    Return lastSelection
  End Function

  Public Function Folder_DefinitionsTarget_Update(ByVal lastValue As String) As Boolean
    Dim success As Boolean = True

    ' Stored unencrypted; Folder_DefinitionsTarget returns it on its next call, and an empty value
    ' makes that function fall back to the default.
    success = SetComputerSetting(REGISTRYSETTING_LASTDEFINITIONFOLDER, lastValue)

    Return success
  End Function

  Public Function Folder_DeploymentTarget(Optional ByVal createDefaultIfDoesNotExist As Boolean = True) As String
    Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & DEFAULT_DEPLOYMENT_FOLDER
    Dim lastSelection As String = GetComputerSetting(REGISTRYSETTING_LASTDEPLOYROOTFOLDER, folder)

    ' Same rule as Folder_DefinitionsTarget: only the default folder is checked, and on failure
    ' plain Documents is returned.
    If lastSelection = folder AndAlso createDefaultIfDoesNotExist = True AndAlso _
       modNDFileSystem.FileSystem_FolderExists(folder, True, False, 10, 1.0F, True) = False Then
      lastSelection = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    End If

    Return lastSelection
  End Function

  Public Function Folder_DeploymentTarget_Update(ByVal lastValue As String) As Boolean
    Dim success As Boolean = True

    ' Read back by Folder_DeploymentTarget; an empty value makes it use the default folder.
    success = SetComputerSetting(REGISTRYSETTING_LASTDEPLOYROOTFOLDER, lastValue)

    Return success
  End Function

  Public Sub General_GenerateMessage(ByVal text As String, _
                                     Optional ByVal severity As clsDPMessage.MessageSeverity = clsDPMessage.MessageSeverity.Severity_Error, _
                                     Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
  End Sub

  Public Sub General_GenerateExceptionMessage(ByVal ex As Exception, _
                                              Optional ByVal methodBase As System.Reflection.MethodBase = Nothing, _
                                              Optional ByVal duringAction As String = "", _
                                              Optional ByVal subclassName As String = "")
    ' Builds the text through clsDPMessage and reports it at error severity, without passing a
    ' connection.
    Dim message As String

    message = clsDPMessage.GenerateExceptionMessageText(ex, methodBase, duringAction, subclassName)
    Call General_GenerateMessage(message, clsDPMessage.MessageSeverity.Severity_Error)
  End Sub

  Public Sub General_GenerateFailMessage(ByVal success As Boolean, _
                                         ByVal methodBase As System.Reflection.MethodBase, _
                                         Optional ByVal note As String = "", _
                                         Optional ByVal subclassName As String = "")
    Dim message As String

    ' Nothing is reported when success is True, so an operation's result can be passed in
    ' directly.
    If success = False Then
      message = clsDPMessage.GenerateFailMessageText(methodBase, note, subclassName)
      Call General_GenerateMessage(message, clsDPMessage.MessageSeverity.Severity_Error)
    End If
  End Sub

  Public Sub General_GenerateFailMessage(ByVal success As Boolean, _
                                         ByVal methodName As String, _
                                         Optional ByVal note As String = "", _
                                         Optional ByVal subclassName As String = "")
    Dim message As String

    ' Same rule as the MethodBase overload, but the method is identified by a name string.
    If success = False Then
      message = clsDPMessage.GenerateFailMessageText(methodName, note, subclassName)
      Call General_GenerateMessage(message, clsDPMessage.MessageSeverity.Severity_Error)
    End If
  End Sub

  Public Function GetAppPath() As String
    Dim path As String

    ' Directory of the executing assembly's first module file; a trailing separator is appended so
    ' file names can be concatenated directly.
    path = System.IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().GetModules()(0).FullyQualifiedName)
    If path.EndsWith(System.IO.Path.DirectorySeparatorChar) = False Then
      path &= System.IO.Path.DirectorySeparatorChar
    End If

    Return path
  End Function

  Public Function GetTempDataPath() As String
    Dim path As String

    ' Delegates to modNDFileSystem with COMPANY_NAME and PROGRAM_NAME; that helper decides the
    ' folder layout, unlike GetUserAppDataPath below.
    path = modNDFileSystem.FileSystem_GetUserAppDataPath(modDPGlobals.COMPANY_NAME, modDPGlobals.PROGRAM_NAME)

    Return path
  End Function


  Public Function GetUserAppDataPath() As String
    Dim path As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)

    ' Builds LocalApplicationData\COMPANY_NAME\PROGRAM_NAME and creates it if missing. If
    ' combining or creating throws, the exception is swallowed and the bare LocalApplicationData
    ' path is returned.
    Try
      Dim combined As String = System.IO.Path.Combine(path, COMPANY_NAME)
      combined = System.IO.Path.Combine(combined, PROGRAM_NAME)
      If System.IO.Directory.Exists(combined) = False Then System.IO.Directory.CreateDirectory(combined)
      path = combined
    Catch ex As Exception

    End Try

    Return path
  End Function

  Public Function UtilitiesPath() As String
    Dim path As String

    ' Unlike CSWBreadboardPath, the result has no trailing backslash.
    path = modNDFileSystem.FileSystem_LocalPath(True) & UTILITIES_SUBDIRECTORY

    Return path
  End Function

    Public Function FormatCountPerTime(ByVal count As Integer, _
                              ByVal seconds As Integer, _
                              Optional ByVal includeParenthesesIfSet As Boolean = True) As String

        ' Picks the first unit in which the rate passes its threshold, scaling by 60, 60, 24 and 7
        ' in turn. For 3 items in 120 seconds, 0.025/sec times 60 gives 1.5, returned as
        ' "1.5/min". Zero or negative seconds, a zero count, or a rate too small even per week
        ' yields an empty string.
        Dim retVal As String = ""
        Dim countPerSecond As Double

        If seconds > 0 Then
            countPerSecond = CDbl(count) / CDbl(seconds)
            ' Per second the cutoff is 1 or more, while larger units need more than 0.1. For 1
            ' item in 100000 seconds the rate goes through 0.0006/min and 0.036/hr to 0.864, shown
            ' as "0.9/day".
            If countPerSecond >= 1 Then
                retVal = countPerSecond.ToString("F1") & "/sec"
            Else
                countPerSecond = countPerSecond * 60 'If count/sec = 0.5, then count/min = 30
                If countPerSecond > 0.1 Then
                    retVal = countPerSecond.ToString("F1") & "/min"
                Else
                    countPerSecond = countPerSecond * 60
                    If countPerSecond > 0.1 Then
                        retVal = countPerSecond.ToString("F1") & "/hr"
                    Else
                        countPerSecond = countPerSecond * 24
                        If countPerSecond > 0.1 Then
                            retVal = countPerSecond.ToString("F1") & "/day"
                        Else
                            countPerSecond = countPerSecond * 7
                            If countPerSecond > 0.1 Then
                                retVal = countPerSecond.ToString("F1") & "/wk"
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Three leading spaces and parentheses are added only to a non-empty result, so an empty
        ' rate adds nothing when appended to other text.
        If includeParenthesesIfSet = True AndAlso retVal <> "" Then
            retVal = "   (" & retVal & ")"
        End If

        Return retVal
    End Function

    Public Function FormatDateTime(ByVal displayDateTime As Date, _
                                 Optional ByVal dateOnly As Boolean = False, _
                                 Optional ByVal timeOnly As Boolean = False) As String

        ' The OLE Automation zero date marks an unset value. dateOnly takes precedence when both
        ' flags are set, and the output follows the current culture's patterns.
        If displayDateTime = Date.FromOADate(0) Then
            Return "unset date"
        Else
            If dateOnly Then
                Return displayDateTime.ToString("d") 'g=General, d=short...
            ElseIf timeOnly Then
                ' Whole-minute times use the short pattern without seconds; otherwise the long
                ' pattern shows them.
                If displayDateTime.Second = 0 Then
                    Return displayDateTime.ToString("t")
                Else
                    Return displayDateTime.ToString("T")
                End If
            Else
                If displayDateTime.Second = 0 Then
                    Return displayDateTime.ToString("g") 'g=General, G= including time
                Else
                    Return displayDateTime.ToString("G") 'g=General, G= including time
                End If
            End If
        End If
    End Function

    Public Function FormatTimeInSeconds(ByVal timeInSeconds As Integer) As String
        ' First create the span where the only value used is seconds
        Dim tsSeconds As New TimeSpan(0, 0, timeInSeconds)

        ' Milliseconds are turned off, so short spans still read in seconds: 1 gives "1 second",
        ' 90 gives "90 seconds", and 200 gives "3 minutes".
        Return FormatTimeSpan(tsSeconds, False)
    End Function

    Public Function FormatTimeSpan(ByVal startTime As Date, ByVal endTime As Date, _
                                    Optional ByVal includeSinceStart As Boolean = False) As String

        Dim message As String

        ' If either end is the OLE zero date the text is "a long time"; with includeSinceStart and
        ' an unset start, the suffix reads "(since unset date)".
        If startTime = Date.FromOADate(0) OrElse endTime = Date.FromOADate(0) Then
            message = "a long time"
        Else
            message = FormatTimeSpan(endTime.Subtract(startTime))
        End If
        If includeSinceStart = True Then
            message &= " (since " & modDPGlobals.FormatDateTime(startTime) & ")"
        End If

        Return message
    End Function

    Public Function FormatTimeSpan(ByVal span As TimeSpan, Optional ByVal allowMilliseconds As Boolean = True) As String
        ' Thresholds are tested in order on absolute values, so a negative span gets the same unit
        ' with a negative number. With allowMilliseconds True, anything under two seconds,
        ' including exactly one, is given in milliseconds. The "1 second" text is reached only
        ' when milliseconds are off and the span is exactly one second.
        If allowMilliseconds = True AndAlso Math.Abs(span.TotalMilliseconds) < 2000 Then
            Return Math.Round(span.TotalMilliseconds) & " milliseconds"  'round if values are tenths of a second
        ElseIf Math.Abs(span.TotalSeconds) = 1 Then
            Return "1 second"
        ElseIf Math.Abs(span.TotalSeconds) < 150 Then
            Return Math.Round(span.TotalSeconds) & " seconds"  'round if values are tenths of a second
        ElseIf Math.Abs(span.TotalMinutes) < 150 Then
            Return Math.Round(span.TotalMinutes) & " minutes"  'round if values are tenths of a minute
        ElseIf Math.Abs(span.TotalHours) < 48 Then
            Return Math.Round(span.TotalHours) & " hours"  'round if values are tenths of an hour (6 minutes)
        ElseIf Math.Abs(span.TotalDays) < 731 Then
            Return Math.Round(span.TotalDays) & " days"  'round if values are tenths of a day (2.4 hours)
        Else
            ' Uses 365-day years: 800 days gives 2.19, shown as "2 years".
            Return Math.Round(span.TotalDays / 365) & " years"  'round if values are tenths of a year (1.2 months)
        End If
    End Function

  Public Function SplitWithQuotes(ByVal fromString As String, ByVal separator As String) As String()
    Dim usedPlaceholder As String
    Dim adjusted As String
    Dim output As String()
    Dim insideQuotes As Boolean
    Dim adjust As String
    Dim i As Integer

    ' Splits on separator but keeps separators that lie between double quotes, and the quote
    ' characters stay in the pieces. For example, a,"b,c",d split on a comma gives a, "b,c" and d.
    If fromString.Contains(Chr(34)) = True Then 'Find Quotes which are ASCII value 34
      'Need to protect all strings that have the separator character between quotes
      'to do this, we simply change the separator to the substitution character ~ (in all values between quotes
      usedPlaceholder = "~"
      ' The placeholder is expected not to occur in the text already, since every placeholder is
      ' turned back into separator afterwards; '^' replaces '~' when the text contains '~'.
      If fromString.Contains(usedPlaceholder) = True Then
        usedPlaceholder = "^"
      End If

      insideQuotes = False
      adjusted = ""
      For i = 0 To fromString.Length - 1
        adjust = fromString.Chars(i)
        ' An unmatched quote keeps protection on until the end of the string.
        If adjust = Chr(34) Then
          'We have found a quote; set the toggle boolean to control whether separator should be substituted.
          insideQuotes = Not insideQuotes
        Else
          ' Each single character is compared with separator, so only a one-character separator is
          ' protected.
          If insideQuotes = True AndAlso fromString.Chars(i) = separator Then
            adjust = usedPlaceholder
          End If
        End If
        adjusted = adjusted & adjust
      Next i

      ' The protected separators survive the split as placeholders and are restored in each piece
      ' below.
      output = adjusted.Split(separator)
      'Now undo the substitution of the separator for the substitution character
      For i = 0 To output.Count - 1
        output(i) = output(i).Replace(usedPlaceholder, separator)
      Next i

      Return output
    Else
      'No Quotes used
      Return fromString.Split(separator)
    End If
  End Function

End Module
