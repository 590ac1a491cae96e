' Stand-in for the external modelling program (a host program that cannot be had here). SELTEDOR
' finds it through the registry (the key that modNDProducts reads: CurrentRelease,
' InstallDirectory) and drives it late-bound through CreateObject with the ProgId below:
' openBreadboard(file), then Send(command) for the input, desired and weights files. There is no
' COM here: Mono's CreateObject makes the class below (its ProgId) from the program's folder; that
' object starts the program named by the registry and hands it each call as a line on its
' standard input. The program checks each file it receives and says so, on its standard output
' and in "<breadboard>.received.txt".
'   ModellingProgram.exe /register     writes the registry entry (release 7005, its own folder)
'   ModellingProgram.exe /unregister   removes it
'   ModellingProgram.exe               reads "open<TAB>file" / "send<TAB>command" lines until end of input

Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

Namespace ModellingProgram

    Public Module Program

        Public Const REGISTRY_KEY As String = "SOFTWARE\GallaVan, Inc.\NeuroSolutions"
        Public Const RELEASE As String = "7005"
        Public Const PROGRAM_FILE As String = "ModellingProgram.exe"

        Private ReadOnly s_AddFile As New Regex("^(inputFile|desiredFile)\.addFile\(""(.*)"",\s*FALSE\)$")
        Private ReadOnly s_DataSet As New Regex("^(inputFile|desiredFile)\.setDataSetForActiveFile\(""(.*)""\)$")
        Private ReadOnly s_Weights As New Regex("^control\.loadWeights\(""(.*)"",\s*FALSE\)$")

        Public Function Main(args As String()) As Integer
            If args.Length > 0 AndAlso args(0) = "/register" Then
                Using key = Registry.LocalMachine.CreateSubKey(REGISTRY_KEY)
                    key.SetValue("CurrentRelease", RELEASE)
                    key.SetValue("InstallDirectory", Path.GetDirectoryName(Path.GetFullPath(GetType(Program).Assembly.Location)))
                End Using
                Console.WriteLine("Registered " & REGISTRY_KEY)
                Return 0
            ElseIf args.Length > 0 AndAlso args(0) = "/unregister" Then
                Registry.LocalMachine.DeleteSubKeyTree(REGISTRY_KEY, False)
                Return 0
            End If

            Dim log As StreamWriter = Nothing
            Dim lastFile As String = ""
            Dim line As String = Console.ReadLine()
            Do While line IsNot Nothing
                Dim parts = line.Split(New Char() {ControlChars.Tab}, 2)
                Dim said As String = Nothing
                If parts(0) = "open" AndAlso parts.Length = 2 Then
                    If log IsNot Nothing Then log.Dispose()
                    log = New StreamWriter(parts(1) & ".received.txt", False) With {.AutoFlush = True}
                    said = "Breadboard: " & Describe(parts(1))
                ElseIf parts(0) = "send" AndAlso parts.Length = 2 Then
                    Dim m = s_AddFile.Match(parts(1))
                    If m.Success Then
                        lastFile = m.Groups(1).Value & " " & Describe(m.Groups(2).Value)
                    ElseIf s_DataSet.Match(parts(1)).Success Then
                        said = "Data set " & s_DataSet.Match(parts(1)).Groups(2).Value & ", " & lastFile
                    ElseIf s_Weights.Match(parts(1)).Success Then
                        said = "Weights: " & Describe(s_Weights.Match(parts(1)).Groups(1).Value)
                    End If
                End If
                If said IsNot Nothing Then
                    Console.WriteLine(said)
                    If log IsNot Nothing Then log.WriteLine(said)
                End If
                line = Console.ReadLine()
            Loop
            If log IsNot Nothing Then log.Dispose()
            Return 0
        End Function

        Private Function Describe(fileName As String) As String
            If Not File.Exists(fileName) Then Return fileName & " (missing)"
            Return fileName & " (" & File.ReadAllLines(fileName).Length & " lines)"
        End Function

    End Module

    ''' <summary>The automation object: starts the registered program and passes each call on.</summary>
    <ProgId("NeuroSolutions.Application")>
    Public Class Application

        Private ReadOnly m_Process As Process

        Public Sub New()
            Dim folder As String = Nothing
            Using key = Registry.LocalMachine.OpenSubKey(Program.REGISTRY_KEY)
                If key IsNot Nothing Then folder = CStr(key.GetValue("InstallDirectory"))
            End Using
            If String.IsNullOrEmpty(folder) OrElse Not File.Exists(Path.Combine(folder, Program.PROGRAM_FILE)) Then
                Throw New FileNotFoundException("The modelling program is not installed.")
            End If
            Dim start As New ProcessStartInfo(Path.Combine(folder, Program.PROGRAM_FILE)) With {
                .UseShellExecute = False, .RedirectStandardInput = True, .WorkingDirectory = folder}
            m_Process = Process.Start(start)
        End Sub

        Public Function openBreadboard(fileName As String) As Object
            If Not File.Exists(fileName) Then Return Nothing
            Pass("open", fileName)
            Return New Breadboard(Me)
        End Function

        Friend Sub Pass(kind As String, text As String)
            m_Process.StandardInput.WriteLine(kind & ControlChars.Tab & text)
            m_Process.StandardInput.Flush()
        End Sub

    End Class

    Public Class Breadboard

        Private ReadOnly m_Application As Application

        Friend Sub New(application As Application)
            m_Application = application
        End Sub

        Public Sub Send(command As String)
            m_Application.Pass("send", command)
        End Sub

    End Class

End Namespace
