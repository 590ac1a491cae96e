Imports System.Globalization
Imports System.Text

''' <summary>
''' File and folder helpers shared by SELTEDOR and GarbeNo. Functions that can fail return False
''' and put the reason in errorMessage; displayErrors also shows it in a message box. An action
''' that meets an I/O error is tried again up to retryCount times, retryDelaySeconds apart.
''' Paths may use \ or / as separator.
''' </summary>
Module modNDFileSystem

    Private ReadOnly PathSeparators As Char() = {"\"c, "/"c}

    ''' <summary>
    ''' The folder of the program, without a trailing separator when removeTrailingSeparator is
    ''' True (callers append "\sub\folder").
    ''' </summary>
    Public Function FileSystem_LocalPath(Optional ByVal removeTrailingSeparator As Boolean = True) As String
        Dim path As String = AppDomain.CurrentDomain.BaseDirectory
        If removeTrailingSeparator Then
            path = path.TrimEnd(PathSeparators)
        ElseIf Not path.EndsWith(IO.Path.DirectorySeparatorChar) Then
            path &= IO.Path.DirectorySeparatorChar
        End If
        Return path
    End Function

    ''' <summary>
    ''' The file name of the running program.
    ''' </summary>
    Public Function FileSystem_ExecutableName() As String
        Dim entry As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
        If entry Is Nothing Then Return ""
        Return IO.Path.GetFileName(entry.Location)
    End Function

    ''' <summary>
    ''' The per-user application data folder companyName\programName, created when missing.
    ''' </summary>
    Public Function FileSystem_GetUserAppDataPath(ByVal companyName As String, ByVal programName As String) As String
        Dim path As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        Try
            Dim combined As String = IO.Path.Combine(IO.Path.Combine(path, companyName), programName)
            If Not IO.Directory.Exists(combined) Then IO.Directory.CreateDirectory(combined)
            path = combined
        Catch ex As Exception
        End Try
        Return path
    End Function

    Public Function FileSystem_GetComputerName() As String
        Return Environment.MachineName
    End Function

    ''' <summary>
    ''' The computer a path lies on: the server of a \\server\share path, otherwise this computer.
    ''' </summary>
    Public Function FileSystem_ComputerNameOfPath(ByVal path As String) As String
        If path IsNot Nothing AndAlso (path.StartsWith("\\") OrElse path.StartsWith("//")) Then
            Dim rest As String = path.Substring(2)
            Dim index As Integer = rest.IndexOfAny(PathSeparators)
            If index >= 0 Then rest = rest.Substring(0, index)
            Return rest
        End If
        Return FileSystem_GetComputerName()
    End Function

    ''' <summary>
    ''' The network (UNC) name of a path, or "" when the path is not on a network share.
    ''' </summary>
    Public Function FileSystem_NetworkNameOfPath(ByVal path As String) As String
        If path IsNot Nothing AndAlso (path.StartsWith("\\") OrElse path.StartsWith("//")) Then
            Return path
        End If
        Return ""
    End Function

    Public Function FileSystem_PathNameOfFileInFolder(ByVal folder As String, ByVal fileName As String) As String
        If String.IsNullOrEmpty(folder) Then Return fileName
        If folder.EndsWith("\") OrElse folder.EndsWith("/") Then Return folder & fileName
        Return folder & IO.Path.DirectorySeparatorChar & fileName
    End Function

    ''' <summary>
    ''' The folder part of a file path, without a trailing separator.
    ''' </summary>
    Public Function FileSystem_ExtractFilePathFromFileName(ByVal fileName As String) As String
        If fileName Is Nothing Then Return ""
        Dim index As Integer = fileName.LastIndexOfAny(PathSeparators)
        If index < 0 Then Return ""
        Return fileName.Substring(0, index)
    End Function

    ''' <summary>
    ''' The file name part of a path; removeExtension also drops its extension.
    ''' </summary>
    Public Function FileSystem_ExtractFileNameFromFilePath(ByVal filePath As String, Optional ByVal removeExtension As Boolean = False) As String
        If filePath Is Nothing Then Return ""
        Dim name As String = filePath.Substring(filePath.LastIndexOfAny(PathSeparators) + 1)
        If removeExtension Then
            Dim index As Integer = name.LastIndexOf("."c)
            If index > 0 Then name = name.Substring(0, index)
        End If
        Return name
    End Function

    ''' <summary>
    ''' The folder that holds path (a file or a folder).
    ''' </summary>
    Public Function FileSystem_ParentPathOfPath(ByVal path As String) As String
        If path Is Nothing Then Return ""
        Return FileSystem_ExtractFilePathFromFileName(path.TrimEnd(PathSeparators))
    End Function

    Public Function FileSystem_FileExists(ByVal filePath As String, _
                                          Optional ByVal displayErrors As Boolean = False, _
                                          Optional ByVal retryCount As Integer = 0, _
                                          Optional ByVal retryDelaySeconds As Single = 0, _
                                          Optional ByVal quiet As Boolean = True) As Boolean
        If String.IsNullOrEmpty(filePath) Then Return False
        Return IO.File.Exists(filePath)
    End Function

    ''' <summary>
    ''' Whether the folder exists; createIfMissing makes it first when it does not.
    ''' </summary>
    Public Function FileSystem_FolderExists(ByVal folder As String, _
                                            Optional ByVal createIfMissing As Boolean = True, _
                                            Optional ByVal displayErrors As Boolean = False, _
                                            Optional ByVal retryCount As Integer = 0, _
                                            Optional ByVal retryDelaySeconds As Single = 0, _
                                            Optional ByVal quiet As Boolean = True) As Boolean
        If String.IsNullOrEmpty(folder) Then Return False
        If IO.Directory.Exists(folder) Then Return True
        If Not createIfMissing Then Return False

        Dim errorMessage As String = ""
        Return Attempt(Sub() IO.Directory.CreateDirectory(folder), errorMessage, displayErrors, retryCount, retryDelaySeconds) _
            AndAlso IO.Directory.Exists(folder)
    End Function

    ''' <summary>
    ''' Copies source over destination, unless failIfExists and destination exists.
    ''' clearReadOnly clears the read-only attribute of the copy.
    ''' </summary>
    Public Function FileSystem_CopyFile(ByVal source As String, ByVal destination As String, _
                                        Optional ByRef errorMessage As String = "", _
                                        Optional ByVal displayErrors As Boolean = False, _
                                        Optional ByVal retryCount As Integer = 0, _
                                        Optional ByVal retryDelaySeconds As Single = 0, _
                                        Optional ByVal failIfExists As Boolean = False, _
                                        Optional ByVal clearReadOnly As Boolean = False) As Boolean
        Return Attempt(Sub()
                           IO.File.Copy(source, destination, Not failIfExists)
                           If clearReadOnly Then IO.File.SetAttributes(destination, IO.File.GetAttributes(destination) And Not IO.FileAttributes.ReadOnly)
                       End Sub, errorMessage, displayErrors, retryCount, retryDelaySeconds)
    End Function

    ''' <summary>
    ''' Deletes the file; a file that is not there counts as removed.
    ''' </summary>
    Public Function FileSystem_RemoveFile(ByVal filePath As String, _
                                          Optional ByRef errorMessage As String = "", _
                                          Optional ByVal displayErrors As Boolean = False, _
                                          Optional ByVal retryCount As Integer = 0, _
                                          Optional ByVal retryDelaySeconds As Single = 0) As Boolean
        If Not IO.File.Exists(filePath) Then Return True
        Return Attempt(Sub() IO.File.Delete(filePath), errorMessage, displayErrors, retryCount, retryDelaySeconds)
    End Function

    Public Function FileSystem_RenameFile(ByVal source As String, ByVal destination As String, _
                                          Optional ByRef errorMessage As String = "", _
                                          Optional ByVal displayErrors As Boolean = False, _
                                          Optional ByVal retryCount As Integer = 0, _
                                          Optional ByVal retryDelaySeconds As Single = 0) As Boolean
        Return Attempt(Sub() IO.File.Move(source, destination), errorMessage, displayErrors, retryCount, retryDelaySeconds)
    End Function

    Public Function FileSystem_SetFileReadOnlyAttribute(ByVal filePath As String, ByVal readOnlyValue As Boolean) As Boolean
        Dim errorMessage As String = ""
        Return Attempt(Sub()
                           Dim attributes As IO.FileAttributes = IO.File.GetAttributes(filePath)
                           If readOnlyValue Then
                               attributes = attributes Or IO.FileAttributes.ReadOnly
                           Else
                               attributes = attributes And Not IO.FileAttributes.ReadOnly
                           End If
                           IO.File.SetAttributes(filePath, attributes)
                       End Sub, errorMessage, False, 0, 0)
    End Function

    ''' <summary>
    ''' Starts command with arguments; waitForExit waits for it to end and then asks for exit
    ''' code 0.
    ''' </summary>
    Public Function FileSystem_ExecuteCommand(ByVal command As String, ByVal arguments As String, _
                                              Optional ByRef errorMessage As String = "", _
                                              Optional ByVal waitForExit As Boolean = True, _
                                              Optional ByVal displayErrors As Boolean = False) As Boolean
        Return Attempt(Sub()
                           Dim info As New ProcessStartInfo(command, arguments)
                           info.UseShellExecute = False
                           Using process As Process = System.Diagnostics.Process.Start(info)
                               If waitForExit Then
                                   process.WaitForExit()
                                   If process.ExitCode <> 0 Then
                                       Throw New InvalidOperationException(command & " ended with exit code " & process.ExitCode.ToString(CultureInfo.InvariantCulture) & ".")
                                   End If
                               End If
                           End Using
                       End Sub, errorMessage, displayErrors, 0, 0)
    End Function

    ''' <summary>
    ''' Opens the address in the default browser.
    ''' </summary>
    Public Function FileSystem_DisplayURLInBrowser(ByVal url As String, Optional ByVal displayErrors As Boolean = False) As Boolean
        Dim errorMessage As String = ""
        Return Attempt(Sub() System.Diagnostics.Process.Start(url), errorMessage, displayErrors, 0, 0)
    End Function

    ''' <summary>
    ''' Writes a Windows shortcut (.lnk, MS-SHLLINK) to shortcutPath that starts targetPath with
    ''' arguments in workingDirectory.
    ''' </summary>
    Public Function FileSystem_CreateShortcut(ByVal shortcutPath As String, ByVal targetPath As String, _
                                              ByVal arguments As String, ByVal workingDirectory As String, _
                                              ByVal description As String, ByVal iconPath As String) As Boolean
        Dim errorMessage As String = ""
        Return Attempt(Sub()
                           Using stream As New IO.FileStream(shortcutPath, IO.FileMode.Create), writer As New IO.BinaryWriter(stream)
                               ' HasName, HasRelativePath, HasWorkingDir, HasArguments, IsUnicode,
                               ' and HasIconLocation when there is an icon.
                               Dim flags As Integer = &H4 Or &H8 Or &H10 Or &H20 Or &H80
                               If iconPath <> "" Then flags = flags Or &H40
                               writer.Write(&H4C)
                               writer.Write(New Guid("00021401-0000-0000-C000-000000000046").ToByteArray())
                               writer.Write(flags)
                               writer.Write(0)                 ' file attributes
                               writer.Write(New Byte(23) {})   ' creation, access and write times
                               writer.Write(0)                 ' file size
                               writer.Write(0)                 ' icon index
                               writer.Write(1)                 ' SW_SHOWNORMAL
                               writer.Write(CShort(0))         ' hot key
                               writer.Write(New Byte(9) {})    ' reserved
                               For Each text As String In New String() {description, targetPath, workingDirectory, arguments}
                                   WriteShortcutString(writer, text)
                               Next
                               If iconPath <> "" Then WriteShortcutString(writer, iconPath)
                               writer.Write(0)                 ' terminal block
                           End Using
                       End Sub, errorMessage, False, 0, 0)
    End Function

    Private Sub WriteShortcutString(ByVal writer As IO.BinaryWriter, ByVal text As String)
        text = If(text, "")
        writer.Write(CShort(text.Length))
        writer.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    ''' <summary>
    ''' Writes the table as CSV: a header line of column names when includeColumnNames, then one
    ''' line per row. Numbers and dates are written invariantly, nulls as empty fields, Booleans as
    ''' 1/0 when convertBooleansToNumbers. Fields with commas, quotes or line breaks are quoted.
    ''' </summary>
    Public Function FileSystem_WriteDataTableToCSVFile(ByVal table As DataTable, ByVal filePath As String, _
                                                       Optional ByRef errorMessage As String = "", _
                                                       Optional ByVal convertBooleansToNumbers As Boolean = False, _
                                                       Optional ByVal includeColumnNames As Boolean = True) As Boolean
        Return Attempt(Sub()
                           Using writer As New IO.StreamWriter(filePath, False, Encoding.UTF8)
                               Dim fields As New List(Of String)
                               If includeColumnNames Then
                                   For Each column As DataColumn In table.Columns
                                       fields.Add(CSVField(column.ColumnName))
                                   Next
                                   writer.WriteLine(String.Join(",", fields))
                               End If
                               For Each row As DataRow In table.Rows
                                   fields.Clear()
                                   For Each value As Object In row.ItemArray
                                       Dim text As String
                                       If value Is Nothing OrElse TypeOf value Is DBNull Then
                                           text = ""
                                       ElseIf TypeOf value Is Boolean AndAlso convertBooleansToNumbers Then
                                           text = If(CBool(value), "1", "0")
                                       Else
                                           text = Convert.ToString(value, CultureInfo.InvariantCulture)
                                       End If
                                       fields.Add(CSVField(text))
                                   Next
                                   writer.WriteLine(String.Join(",", fields))
                               Next
                           End Using
                       End Sub, errorMessage, False, 0, 0)
    End Function

    Private Function CSVField(ByVal text As String) As String
        If text.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            Return """" & text.Replace("""", """""") & """"
        End If
        Return text
    End Function

    ''' <summary>
    ''' Runs action; on an exception it tries again up to retryCount times, retryDelaySeconds
    ''' apart, and at last puts the reason in errorMessage and returns False.
    ''' </summary>
    Private Function Attempt(ByVal action As Action, ByRef errorMessage As String, ByVal displayErrors As Boolean, _
                             ByVal retryCount As Integer, ByVal retryDelaySeconds As Single) As Boolean
        For attemptNumber As Integer = 0 To Math.Max(retryCount, 0)
            Try
                action()
                Return True
            Catch ex As Exception
                errorMessage = ex.Message
                If attemptNumber < retryCount Then Threading.Thread.Sleep(CInt(retryDelaySeconds * 1000))
            End Try
        Next
        If displayErrors Then MsgBox(errorMessage, MsgBoxStyle.Exclamation)
        Return False
    End Function

End Module
