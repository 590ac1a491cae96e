Imports Microsoft.Win32

''' <summary>
''' Reads registry values and keeps the program's autostart entry (the current user's Run key).
''' Paths may be written with doubled separators ("SOFTWARE\\Classes"); they are read as single
''' ones, as the Windows registry itself reads them.
''' </summary>
Public Class clsNDRegistry

    ''' <summary>
    ''' The key under which Windows starts programs when the current user logs on. Each value is
    ''' named after a program and holds the command line that starts it.
    ''' </summary>
    Private Const STARTUP_KEY As String = "Software\Microsoft\Windows\CurrentVersion\Run"

    Public Enum RegistryKeyEnum
        LocalMachine
    End Enum

    Public Shared Function HKeyFromEnum(ByVal key As RegistryKeyEnum) As RegistryKey
        Select Case key
            Case RegistryKeyEnum.LocalMachine
                Return Registry.LocalMachine
        End Select
        Return Nothing
    End Function

    Public ReadOnly Property HKeyCurrentUser() As RegistryKey
        Get
            Return Registry.CurrentUser
        End Get
    End Property

    ''' <summary>
    ''' Reads valueName ("" is the key's default value) under keyPath of hKey. Returns True when
    ''' the value exists; value then holds it and valueAsString its text. Otherwise value gets
    ''' defaultValue, valueAsString its text, and False is returned.
    ''' </summary>
    Public Function ReadValue(ByVal hKey As RegistryKey, ByVal keyPath As String, ByVal valueName As String, ByRef value As Object, ByVal defaultValue As Object, ByRef valueAsString As String) As Boolean
        Dim found As Boolean = False
        Dim storedValue As Object = Nothing

        Try
            If hKey IsNot Nothing Then
                Using key As RegistryKey = hKey.OpenSubKey(SinglePathSeparators(keyPath), False)
                    If key IsNot Nothing Then
                        storedValue = key.GetValue(valueName, Nothing)
                        found = (storedValue IsNot Nothing)
                    End If
                End Using
            End If
        Catch ex As Exception
            found = False
        End Try

        If found Then
            value = storedValue
        Else
            value = defaultValue
        End If
        If value Is Nothing Then
            valueAsString = ""
        Else
            valueAsString = value.ToString
        End If

        Return found
    End Function

    ''' <summary>
    ''' True when the Run key holds a value named programName that starts programPath.
    ''' </summary>
    Public Function IsInstalledAsStartupItem(ByVal programName As String, ByVal programPath As String) As Boolean
        Dim command As Object = Nothing
        Dim commandText As String = ""

        If ReadValue(Registry.CurrentUser, STARTUP_KEY, programName, command, Nothing, commandText) Then
            Return String.Equals(commandText.Trim.Trim(""""c), programPath, StringComparison.OrdinalIgnoreCase)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes the Run value programName with the quoted programPath. Returns False when the key
    ''' cannot be written.
    ''' </summary>
    Public Function InstallStartupProgram(ByVal programName As String, ByVal programPath As String) As Boolean
        Try
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(STARTUP_KEY)
                key.SetValue(programName, """" & programPath & """", RegistryValueKind.String)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the Run value programName when it starts programPath, so an entry of another copy
    ''' of the program stays. Returns True when no such entry remains.
    ''' </summary>
    Public Function RemoveStartupProgram(ByVal programName As String, ByVal programPath As String) As Boolean
        Try
            If IsInstalledAsStartupItem(programName, programPath) Then
                Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(STARTUP_KEY, True)
                    key.DeleteValue(programName, False)
                End Using
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Function SinglePathSeparators(ByVal keyPath As String) As String
        Do While keyPath.Contains("\\")
            keyPath = keyPath.Replace("\\", "\")
        Loop
        Return keyPath.Trim("\"c)
    End Function

End Class
