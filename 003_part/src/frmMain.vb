' Loads a definition file into a ProductionModel and a comma-separated data file, matches the data
' columns to the model's input names, and shows each row's raw values, matched inputs and computed
' outputs in grids. When the command line names an output file, Load runs headless instead: it
' loads both files, writes one result line per data row, sets the process exit code and closes.
' One shared StreamReader serves the form. The first line read after opening it becomes the
' header, and each later line becomes the current row. Every step reports through a
' first-error-wins message that is shown in a label or written to the parent console.
Imports System.IO
Imports System.Globalization
Imports GarbeNo

Public Class frmMain
    'Constants
    Private Const PROGRAM_NAME As String = "SelraDorTest"
    ''' <summary>
    ''' Section name passed with PROGRAM_NAME to Visual Basic's GetSetting/SaveSetting, so both
    ''' remembered folders live under one per-user settings key.
    ''' </summary>
    Private Const REGISTRY_SETTINGS As String = "Settings"
    Private Const REGISTRYSETTING_LASTDATAFOLDER As String = "Last Data Folder"
    Private Const REGISTRYSETTING_LASTDEFFOLDER As String = "Last Definition Folder"
    ''' <summary>
    ''' Command-line prefixes. Each argument is upper-cased before the ordinal StartsWith test, so
    ''' "def=model.nid" matches too. The value is the remainder of the argument.
    ''' </summary>
    Private Const COMMANDLINE_DEFINITION As String = "DEF="
    Private Const COMMANDLINE_DATAFILE As String = "DATA="
    Private Const COMMANDLINE_OUTPUTFILE As String = "OUTPUT="
    Private Const COMMANDLINE_INPUTSELECTION As String = "INPUTSEL="
    Private Const COMMANDLINE_OUTPUTSELECTION As String = "OUTPUTSEL="

    'Exit codes when output file is requested
    Enum CommandLineReturnCode
        ''' <summary>
        ''' In headless mode the chosen member is assigned to Environment.ExitCode, so these
        ''' integers are what a calling script sees.
        ''' </summary>
        Success = 0
        DefinitionFileError = 1
        DataFileError = 2
        OutputFileError = 3
        ParameterError = 4
        ProductionError = 5
    End Enum

    'Import kernel32 to display console output
    Public Declare Function AttachConsole Lib "kernel32.dll" (ByVal dwProcessId As Integer) As Boolean
    Public Declare Function FreeConsole Lib "kernel32.dll" () As Boolean

    'Members
    Private m_ProductionModel As ProductionModel = Nothing
    Private m_DefinitionFilePath As String = ""
    Private m_InputFilePath As String = ""
    ''' <summary>
    ''' Shared by the row buttons, the file-open code and FormClosing. It stays Nothing until a data
    ''' file is opened, and UpdateControls keys the row buttons on that.
    ''' </summary>
    Private m_InputFileReader As StreamReader = Nothing
    ''' <summary>
    ''' Raw header text, split on commas by ParseInputData and UpdateInputDataDisplay.
    ''' </summary>
    Private m_FirstInputLine As String = ""
    ''' <summary>
    ''' Raw text of the current data row. At end of file it keeps the last row read, and it is ""
    ''' when no row has been read.
    ''' </summary>
    Private m_InputLine As String = ""
    ''' <summary>
    ''' Set when Peek finds no more characters. It ends the row loop in WriteOutputFile.
    ''' </summary>
    Private m_EndOfFileReached As Boolean = False
    ''' <summary>
    ''' Holds the first error since the last clear. Outer callers add generic messages through
    ''' SetLastLocalError, but those never replace the specific inner cause.
    ''' </summary>
    Private m_LastLocalError As String = ""
    ''' <summary>
    ''' Parallel arrays with one slot per model input, in the model's input order. ParseInputData
    ''' fills them and GetResponse consumes m_InputArray. The values are the unconverted text fields
    ''' of the row.
    ''' </summary>
    Private m_HeaderArray() As String
    Private m_InputArray() As Object

    Private m_RequestedDefinitionFilePath As String = ""
    Private m_RequestedDataFilePath As String = ""
    Private m_RequestedOutputFilePath As String = ""
    ''' <summary>
    ''' Set by GetCommandLine within 0..2 and 0..4. They default to 0 and also serve directly as the
    ''' combobox indexes.
    ''' </summary>
    Private m_RequestedInputSelection As InputColumnGroupType = 0
    Private m_RequestedOutputSelection As OutputColumnGroupType = 0
    ''' <summary>
    ''' Each failing step in Load overwrites this, so the exit code comes from the last failure
    ''' while the message stays the first one recorded.
    ''' </summary>
    Private m_PendingExitCode As CommandLineReturnCode = CommandLineReturnCode.Success

    ''' <summary>
    ''' While True, ClearLastLocalError does nothing. Errors raised during Load therefore survive
    ''' the nested calls (LoadNextInputLine, combobox events) that would otherwise wipe them before
    ''' they are printed or shown.
    ''' </summary>
    Private m_Initializing As Boolean = True

    ''' <summary>
    ''' Runs the command line, the definition load, the data load and then either headless output or
    ''' the UI setup, always in that order. A failure does not stop the later steps; it only records
    ''' an exit code and a message.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim success As Boolean = True

        'Get command line
        If Not GetCommandLine() Then
            success = False
            SetLastLocalError("Unexpected command line values.")
            m_PendingExitCode = CommandLineReturnCode.ParameterError
        End If

        'If command line asks to load definition file...
        If m_RequestedDefinitionFilePath <> "" Then
            ' A relative path is checked against the current directory.
            If File.Exists(m_RequestedDefinitionFilePath) Then
                m_DefinitionFilePath = m_RequestedDefinitionFilePath

                'Save current selection as default next time
                SetComputerSetting(REGISTRYSETTING_LASTDEFFOLDER, Path.GetDirectoryName(m_DefinitionFilePath))

                'Create new deployment model
                If m_ProductionModel Is Nothing Then
                    m_ProductionModel = New ProductionModel()
                End If

                'Load definition file into production model
                If m_ProductionModel.LoadDefinitionFile(m_DefinitionFilePath) Then
                    ' The requested groups are pushed only after a successful load, so a model
                    ' that fails to load keeps its previous groups.
                    m_ProductionModel.InputColumnGroup = m_RequestedInputSelection
                    m_ProductionModel.OutputColumnGroup = m_RequestedOutputSelection

                Else
                    success = False
                    SetLastLocalError("Load definition file on load failed: " & m_ProductionModel.GetLastErrorMessage())
                    m_PendingExitCode = CommandLineReturnCode.DefinitionFileError
                End If

            Else
                'File name specified but not found
                success = False
                Dim errStr As String = "Could not find definition '" & m_RequestedDefinitionFilePath & "'"
                ' A path without a backslash is treated as a bare name, and the message appends
                ' the folder that was searched.
                If Not m_RequestedDefinitionFilePath.Contains("\") Then
                    errStr &= " (in " & Directory.GetCurrentDirectory() & ")"
                End If
                SetLastLocalError(errStr & ".")
                m_PendingExitCode = CommandLineReturnCode.DefinitionFileError
            End If
        End If

        'If command line asks to load data file...
        If m_RequestedDataFilePath <> "" Then
            'If the request is a simple file name, look in current directory 
            If Not File.Exists(m_RequestedDataFilePath) AndAlso Not m_RequestedDataFilePath.Contains("\") Then
                ' Example: DATA=rows.csv, when not found as given, becomes the current directory
                ' joined with rows.csv.
                m_RequestedDataFilePath = Path.Combine(Directory.GetCurrentDirectory(), m_RequestedDataFilePath)
            End If

            If System.IO.File.Exists(m_RequestedDataFilePath) Then
                m_InputFilePath = m_RequestedDataFilePath
                'Save current selection as default next time
                SetComputerSetting(REGISTRYSETTING_LASTDATAFOLDER, Path.GetDirectoryName(m_InputFilePath))
                m_FirstInputLine = ""
                m_InputFileReader = New StreamReader(m_InputFilePath)
                ' Passing False reads the header and the first row without refreshing the grids,
                ' which have not been set up yet and are never used in headless mode.
                If Not LoadNextInputLine(False) Then
                    success = False
                    SetLastLocalError("Load next input line on load failed.")
                    m_PendingExitCode = CommandLineReturnCode.DataFileError
                End If

            Else
                'File name specified but not found
                success = False
                Dim errStr As String = "Could not data definition '" & m_RequestedDataFilePath & "'"
                If Not m_RequestedDataFilePath.Contains("\") Then
                    errStr &= " (in " & Directory.GetCurrentDirectory() & ")"
                End If
                SetLastLocalError(errStr & ".")
                m_PendingExitCode = CommandLineReturnCode.DataFileError
            End If
        End If

        'If command line asks for output file...
        If m_RequestedOutputFilePath <> "" Then
            'Write output file
            If m_PendingExitCode = CommandLineReturnCode.Success Then
                If m_DefinitionFilePath = "" Then
                    m_PendingExitCode = CommandLineReturnCode.DefinitionFileError
                    SetLastLocalError("Command line output requires definition file.")
                ElseIf m_InputFilePath = "" Then
                    m_PendingExitCode = CommandLineReturnCode.DataFileError
                    SetLastLocalError("Command line output requires data file.")
                ElseIf Not ParseInputData() Then
                    m_PendingExitCode = CommandLineReturnCode.DataFileError
                    SetLastLocalError("Could not parse input data.")
                ElseIf Not WriteOutputFile() Then
                    m_PendingExitCode = CommandLineReturnCode.ProductionError
                    SetLastLocalError("Could not process files.")
                End If
            End If

            'Display error if any
            If m_PendingExitCode <> CommandLineReturnCode.Success Then
                If m_LastLocalError <> "" Then
                    Try
                        ' Errors are silently dropped if attaching or writing fails, so the exit
                        ' code is the only guaranteed signal.
                        AttachConsole(-1)
                        System.Console.WriteLine(vbCrLf & vbCrLf & m_LastLocalError & vbCrLf)
                        FreeConsole()
                    Catch ex As Exception
                    End Try
                End If
            End If

            'Exit without GUI
            Environment.ExitCode = m_PendingExitCode
            Close()


            'User interface settings
        Else
            Text = "NeuroSolutions Infinity QuickDeploy Inspector (64-Bit)"

            'Add input columns selection to combobox
            cmbInputSelection.Items.Clear()
            cmbInputSelection.Items.Add("Required Inputs Only")
            cmbInputSelection.Items.Add("Project Inputs Only")
            cmbInputSelection.Items.Add("Original File Columns")
            ' The item order must match the enum numbering because SelectedIndex is assigned
            ' straight to InputColumnGroup. Setting it here raises SelectedIndexChanged, which
            ' pushes the value to the model and refreshes the displays if a model is loaded.
            cmbInputSelection.SelectedIndex = m_RequestedInputSelection

            'Add output columns selection to combobox
            cmbOutputSelection.Items.Clear()
            cmbOutputSelection.Items.Add("Final Outputs Only")
            cmbOutputSelection.Items.Add("Model Outputs And Final Outputs")
            cmbOutputSelection.Items.Add("All Calculated Values")
            cmbOutputSelection.Items.Add("Adjusted Inputs And Calculated Values")
            cmbOutputSelection.Items.Add("All Input And Output Values")
            ' As with inputs, the five items map to output group values 0 through 4 by position.
            cmbOutputSelection.SelectedIndex = m_RequestedOutputSelection

            'Display current model
            lblDefinitionFile.Text = Path.GetFileName(m_DefinitionFilePath)

            'Display current input file
            lblInputFile.Text = Path.GetFileName(m_InputFilePath)

            'Enable row selection button
            UpdateControls()
            UpdateErrorDisplay(success)
        End If
        ' Cleared only at the very end, so errors raised by events fired during setup remain in
        ' the label.
        m_Initializing = False
    End Sub

    ''' <summary>
    ''' Releases the data file held open by the shared reader.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If m_InputFileReader IsNot Nothing Then
            m_InputFileReader.Close()
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lets the user pick a definition file, loads it into the shared model and rebuilds all
    ''' displays with the current data row.
    ''' </summary>
    Private Sub btnLoadDefinition_Click(sender As Object, e As EventArgs) Handles btnLoadDefinition.Click
        Dim success As Boolean = True

        ClearLastLocalError()
        'Display file selection dialogue
        Dim dialogueInterface As New OpenFileDialog()
        dialogueInterface.CheckFileExists = True
        dialogueInterface.CheckPathExists = True
        dialogueInterface.Filter = "Infinity Production Definition files (*.nid)|*.nid|All files (*.*)|*.*"
        dialogueInterface.FilterIndex = 1
        ' Starts in the last definition folder, falling back to My Documents when nothing is saved
        ' or reading the setting fails.
        dialogueInterface.InitialDirectory = GetComputerSetting(REGISTRYSETTING_LASTDEFFOLDER, FileIO.SpecialDirectories.MyDocuments)
        dialogueInterface.Multiselect = False
        dialogueInterface.Title = "Select File To Import"
        If dialogueInterface.ShowDialog() = Windows.Forms.DialogResult.OK Then
            'Save current selection as default next time
            SetComputerSetting(REGISTRYSETTING_LASTDEFFOLDER, Path.GetDirectoryName(dialogueInterface.FileName))

            'Create deployment model
            If m_ProductionModel Is Nothing Then
                m_ProductionModel = New ProductionModel()
            End If

            'Load definition file into deployment model
            If m_ProductionModel.LoadDefinitionFile(dialogueInterface.FileName) Then
                ' The path and label change only after a successful load, so a failed load leaves
                ' them showing the previous definition.
                m_DefinitionFilePath = dialogueInterface.FileName

                'Display file name
                lblDefinitionFile.Text = Path.GetFileName(m_DefinitionFilePath)
                ' The input group is re-applied from the combobox before the displays are rebuilt
                ' against the new input names.
                m_ProductionModel.InputColumnGroup = cmbInputSelection.SelectedIndex
                If Not UpdateDisplays() Then
                    success = False
                    SetLastLocalError("Update displays failed.")
                End If

            Else
                success = False
                SetLastLocalError("Load definition file failed: " & m_ProductionModel.GetLastErrorMessage())
            End If
        End If

        UpdateErrorDisplay(success)
    End Sub

    ''' <summary>
    ''' Opens a chosen data file on a fresh reader and shows its first data row against the current
    ''' model.
    ''' </summary>
    Private Sub btnLoadInputFile_Click(sender As Object, e As EventArgs) Handles btnLoadInputFile.Click
        Dim success As Boolean = True

        ClearLastLocalError()
        'Display input file for data selection
        Dim dialogueInterface As New OpenFileDialog()
        dialogueInterface.CheckFileExists = True
        dialogueInterface.CheckPathExists = True
        dialogueInterface.Filter = "Text files (*.csv;*.txt)|*.csv;*.txt;*.data|All files (*.*)|*.*"
        dialogueInterface.FilterIndex = 1
        dialogueInterface.InitialDirectory = GetComputerSetting(REGISTRYSETTING_LASTDATAFOLDER, FileIO.SpecialDirectories.MyDocuments)
        dialogueInterface.Multiselect = False
        dialogueInterface.Title = "Select File To Import"
        If dialogueInterface.ShowDialog() = Windows.Forms.DialogResult.OK Then
            m_InputFilePath = dialogueInterface.FileName

            'Display file name
            lblInputFile.Text = Path.GetFileName(m_InputFilePath)

            'Save current selection as default next time
            SetComputerSetting(REGISTRYSETTING_LASTDATAFOLDER, Path.GetDirectoryName(m_InputFilePath))

            'Open to read and read first two lines
            m_FirstInputLine = ""
            ' m_FirstInputLine was reset just above, which LoadNextInputLine needs in order to
            ' treat the next line as the header.
            m_InputFileReader = New StreamReader(m_InputFilePath)
            ' With the default updateDisplay of True, this reads the header, reads the first row
            ' and refreshes every display.
            If Not LoadNextInputLine() Then
                success = False
                SetLastLocalError("LoadNextInputLine failed.")
            End If
        End If

        ' Enables the row buttons now that a reader exists.
        UpdateControls()
        UpdateErrorDisplay(success)
    End Sub

    ''' <summary>
    ''' Reopens the current data file from the start so browsing begins again at the first data row.
    ''' The button is enabled only after a file has been opened.
    ''' </summary>
    Private Sub btnRestartFile_Click(sender As Object, e As EventArgs) Handles btnRestartFile.Click
        Dim success As Boolean = True

        'Open to read and read first two lines again
        If m_InputFileReader IsNot Nothing Then
            m_InputFileReader.Close()
        End If
        m_FirstInputLine = ""
        m_InputFileReader = New StreamReader(m_InputFilePath)
        If Not LoadNextInputLine() Then
            success = False
            SetLastLocalError("LoadNextInputLine failed.")
        End If

        UpdateErrorDisplay(success)
    End Sub

    ''' <summary>
    ''' Advances one data row and refreshes the displays. At end of file the last row stays current
    ''' and is simply displayed again.
    ''' </summary>
    Private Sub btnNextRow_Click(sender As Object, e As EventArgs) Handles btnNextRow.Click
        Dim success As Boolean = True

        ClearLastLocalError()

        'Load next row of data
        If m_InputFileReader IsNot Nothing Then
            If Not LoadNextInputLine() Then
                success = False
                SetLastLocalError("LoadNextInputLine failed.")
            End If

        Else
            success = False
            SetLastLocalError("m_InputFileReader unset.")
        End If

        UpdateErrorDisplay(success)
    End Sub

    ''' <summary>
    ''' The selected index doubles as the InputColumnGroupType value. Changing it re-matches columns
    ''' and recomputes outputs for the current row.
    ''' </summary>
    Private Sub cmbInputSelection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbInputSelection.SelectedIndexChanged
        Dim success As Boolean = True

        'Update production model with selection if any
        ClearLastLocalError()
        If m_ProductionModel IsNot Nothing Then
            m_ProductionModel.InputColumnGroup = cmbInputSelection.SelectedIndex
            If Not UpdateDisplays() Then
                success = False
                SetLastLocalError("UpdateDisplays failed.")
            End If
        End If

        UpdateErrorDisplay(success)
    End Sub

    ''' <summary>
    ''' The selected index doubles as the OutputColumnGroupType value.
    ''' </summary>
    Private Sub cmbOutputSelection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOutputSelection.SelectedIndexChanged
        Dim success As Boolean = True

        'Update production model with selection if any
        ClearLastLocalError()
        If m_ProductionModel IsNot Nothing Then
            m_ProductionModel.OutputColumnGroup = cmbOutputSelection.SelectedIndex
            If Not UpdateDisplays() Then
                success = False
                SetLastLocalError("UpdateDisplays failed.")
            End If
        End If

        UpdateErrorDisplay(success)
    End Sub

    'Clear last local error
    Public Sub ClearLastLocalError()
        ' Makes the call a no-op during Load.
        If m_Initializing Then
            Return
        End If
        m_LastLocalError = ""
    End Sub

    'Read command line
    Private Function GetCommandLine() As Boolean
        ' Element 0 of GetCommandLineArgs is the program path, so scanning starts at 1. Each
        ' argument is tested against all five prefixes, and a repeated prefix overwrites the
        ' earlier value. A value starting with a quote loses its first and last characters, so
        ' DEF="C:\m x.nid" yields C:\m x.nid.
        Dim ret As Boolean = True
        Dim arr() As String = Environment.GetCommandLineArgs()
        If arr.Length > 1 Then
            For argIdx = 1 To arr.Length - 1
                If arr(argIdx).ToUpper().StartsWith(COMMANDLINE_DEFINITION, StringComparison.Ordinal) Then
                    m_RequestedDefinitionFilePath = arr(argIdx).Substring(COMMANDLINE_DEFINITION.Length)
                    If m_RequestedDefinitionFilePath.Substring(0, 1) = """" Then m_RequestedDefinitionFilePath = m_RequestedDefinitionFilePath.Substring(1, m_RequestedDefinitionFilePath.Length - 2)
                End If

                If arr(argIdx).ToUpper().StartsWith(COMMANDLINE_DATAFILE, StringComparison.Ordinal) Then
                    m_RequestedDataFilePath = arr(argIdx).Substring(COMMANDLINE_DATAFILE.Length)
                    If m_RequestedDataFilePath.Substring(0, 1) = """" Then m_RequestedDataFilePath = m_RequestedDataFilePath.Substring(1, m_RequestedDataFilePath.Length - 2)
                End If

                If arr(argIdx).ToUpper().StartsWith(COMMANDLINE_OUTPUTFILE, StringComparison.Ordinal) Then
                    m_RequestedOutputFilePath = arr(argIdx).Substring(COMMANDLINE_OUTPUTFILE.Length)
                    If m_RequestedOutputFilePath.Substring(0, 1) = """" Then m_RequestedOutputFilePath = m_RequestedOutputFilePath.Substring(1, m_RequestedOutputFilePath.Length - 2)
                End If

                If arr(argIdx).ToUpper().StartsWith(COMMANDLINE_INPUTSELECTION, StringComparison.Ordinal) Then
                    Dim tmpSelStr As String = arr(argIdx).Substring(COMMANDLINE_INPUTSELECTION.Length)
                    If tmpSelStr.Substring(0, 1) = """" Then tmpSelStr = tmpSelStr.Substring(1, tmpSelStr.Length - 2)
                    ' Example: INPUTSEL=2 is accepted, INPUTSEL=7 is reported as unknown, and
                    ' INPUTSEL=x is reported as not valid. A rejected value leaves the default 0
                    ' in place.
                    If IsNumeric(tmpSelStr) Then
                        Dim tmpSel As Integer = Convert.ToInt32(tmpSelStr)
                        ' 0..2 covers the three input combobox entries.
                        If tmpSel >= 0 AndAlso tmpSel <= 2 Then
                            m_RequestedInputSelection = tmpSel
                        Else
                            ret = False
                            SetLastLocalError("Input selection " & tmpSel & " unknown.")
                        End If
                    Else
                        ret = False
                        SetLastLocalError("Input selection " & tmpSelStr & " not valid.")
                    End If
                End If

                If arr(argIdx).ToUpper().StartsWith(COMMANDLINE_OUTPUTSELECTION, StringComparison.Ordinal) Then
                    Dim tmpSelStr As String = arr(argIdx).Substring(COMMANDLINE_OUTPUTSELECTION.Length)
                    If tmpSelStr.Substring(0, 1) = """" Then tmpSelStr = tmpSelStr.Substring(1, tmpSelStr.Length - 2)
                    If IsNumeric(tmpSelStr) Then
                        Dim tmpSel As Integer = Convert.ToInt32(tmpSelStr)
                        ' 0..4 covers the five output combobox entries.
                        If tmpSel >= 0 AndAlso tmpSel <= 4 Then
                            m_RequestedOutputSelection = tmpSel
                        Else
                            ret = False
                            SetLastLocalError("Output selection " & tmpSel & " unknown.")
                        End If
                    Else
                        ret = False
                        SetLastLocalError("Output selection " & tmpSelStr & " not valid.")
                    End If
                End If
            Next
        End If
        ' False only for a bad selection value. Paths are not checked here; Load checks them
        ' afterwards.
        Return ret
    End Function

    'Read next line of data
    Public Function LoadNextInputLine(Optional updateDisplay As Boolean = True) As Boolean
        Dim success As Boolean = True

        ClearLastLocalError()
        Try
            ' Peek returns -1 when no characters remain. In that case m_InputLine keeps its
            ' previous value.
            If m_InputFileReader.Peek <> -1 Then
                m_InputLine = m_InputFileReader.ReadLine()
                m_EndOfFileReached = False
            Else
                m_EndOfFileReached = True
            End If

            ' An empty m_FirstInputLine means the reader was just opened. The line just read is
            ' kept as the header, and a recursive call reads the first data row. At end of file
            ' nothing is left to read and the header stays empty. Callers must reset
            ' m_FirstInputLine to "" before opening a new reader.
            If m_FirstInputLine = "" AndAlso Not m_EndOfFileReached Then
                m_FirstInputLine = m_InputLine
                If Not LoadNextInputLine(updateDisplay) Then
                    success = False
                    SetLastLocalError("LoadNextInputLine recursion failed.")
                End If
            Else
                ' Only the call that ends on a data row (or at end of file) refreshes the
                ' displays, so opening a file refreshes them once, not twice.
                If updateDisplay Then
                    If Not UpdateDisplays() Then
                        success = False
                        SetLastLocalError("UpdateDisplays failed.")
                    End If
                End If
            End If

        Catch ex As Exception
            success = False
            SetLastLocalError("LoadNextInputLine exception: " & ex.Message)
        End Try
        ' Runs on every call, including the nested header call and headless calls.
        UpdateErrorDisplay(success)
        Return success
    End Function

    'Parse major- and minor-headings
    Public Function ParseInputData() As Boolean
        Dim success As Boolean = True
        Try
            Dim header() As String = Split(m_FirstInputLine, ",")
            For headerIdx = 0 To header.Count - 1
                ' Example: "Age" with its quotes becomes Age. A field of just two quote characters
                ' is left as it is because its length is not above 2.
                If header(headerIdx).Length > 2 AndAlso header(headerIdx).First() = """" AndAlso header(headerIdx).Last() = """" Then
                    header(headerIdx) = header(headerIdx).Substring(1, header(headerIdx).Length - 2)
                End If
            Next

            Dim input() As String = Split(m_InputLine, ",")
            Dim inputNames() As String = m_ProductionModel.GetInputNameList()
            ' Re-sized on every call to the model's current input count, discarding the previous
            ' row's values.
            ReDim m_HeaderArray(inputNames.Count - 1)
            ReDim m_InputArray(inputNames.Count - 1)
            'If we requested original input columns...
            If m_ProductionModel.InputColumnGroup = InputColumnGroupType.OriginalFileColumns Then
                'If original file has different numbers of inputs than what we are expecting...
                If header.Count <> inputNames.Count Then
                    success = False
                    SetLastLocalError("Expecting " & inputNames.Count & " inputs, have " & header.Count & " headers.")

                ElseIf input.Count <> inputNames.Count Then
                    success = False
                    SetLastLocalError("Expecting " & inputNames.Count & " inputs, have " & input.Count & " values.")

                Else
                    'Import values in order
                    For inputIdx = 0 To inputNames.Count - 1
                        m_HeaderArray(inputIdx) = header(inputIdx)
                        m_InputArray(inputIdx) = input(inputIdx)
                    Next
                End If

            Else
                'If datafile headers same as production inputs...
                If header.SequenceEqual(inputNames) Then
                    'Import values in order
                    For inputIdx = 0 To inputNames.Count - 1
                        m_HeaderArray(inputIdx) = header(inputIdx)
                        m_InputArray(inputIdx) = input(inputIdx)
                    Next

                Else
                    'Find needed input columns in data by matching header names case-insensitively
                    For inputIdx = 0 To inputNames.Count - 1
                        Dim foundInput As Boolean = False
                        For headerIdx = 0 To header.Count - 1
                            If inputNames(inputIdx).ToUpper() = header(headerIdx).ToUpper() Then
                                foundInput = True

                                'Save found input columns from datafile and invoke production with them
                                m_HeaderArray(inputIdx) = header(headerIdx)
                                ' If the row has fewer fields than the header, this index throws,
                                ' and the Catch below reports the exception message.
                                m_InputArray(inputIdx) = input(headerIdx)
                                Exit For
                            End If
                        Next

                        If Not foundInput Then
                            SetLastLocalError("Could not find column named '" & inputNames(inputIdx) & "'.")
                            success = False
                            Exit For
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            success = False
            SetLastLocalError("ParseInputData exception: " & ex.Message)
        End Try
        UpdateErrorDisplay(success)
        Return success
    End Function

    'Set last local error if not already set
    Public Sub SetLastLocalError(newError As String)
        If m_LastLocalError = "" Then
            m_LastLocalError = newError
        End If
    End Sub

    'Fill lists and dgg and run first row
    Public Function UpdateDisplays() As Boolean
        Dim success As Boolean = True
        If Not UpdateInputOutputLists() Then
            success = False
            SetLastLocalError("UpdateInputOutputLists failed.")

        ElseIf m_InputLine = "" Then
            success = True

        ElseIf Not UpdateInputDataDisplay() Then
            success = False
            SetLastLocalError("UpdateInputDataDisplay failed.")

        ElseIf Not ParseInputData() Then
            success = False
            SetLastLocalError("ParseInputData failed.")

        ElseIf Not UpdateInputArrayDisplay() Then
            success = False
            SetLastLocalError("UpdateInputArrayDisplay failed.")

        ElseIf Not UpdateOutputDisplay() Then
            success = False
            SetLastLocalError("UpdateOutputDisplay failed.")

        End If

        Return success
    End Function

    'Display input values in a single-row data grid view
    Public Function UpdateInputArrayDisplay() As Boolean
        Dim success As Boolean = True
        Try
            dgvInputArray.Columns.Clear()
            For i = 0 To m_InputArray.Count - 1
                dgvInputArray.Columns.Add(m_HeaderArray(i), m_HeaderArray(i))
            Next
            ' The object array supplies one cell value per column, in the same order as
            ' m_HeaderArray.
            dgvInputArray.Rows.Add(m_InputArray)

        Catch ex As Exception
            success = False
            SetLastLocalError("UpdateInputArrayDisplay exception: " & ex.Message)
        End Try
        Return success
    End Function

    'Display input values in a single-row data grid view
    Public Function UpdateInputDataDisplay() As Boolean
        Dim success As Boolean = True
        Try
            Dim header() As String = Split(m_FirstInputLine, ",")
            Dim input() As String = Split(m_InputLine, ",")
            dgvInputData.Columns.Clear()
            For Each name As String In header
                If name.Length > 2 AndAlso name.First() = """" AndAlso name.Last() = """" Then
                    name = name.Substring(1, name.Length - 2)
                End If
                dgvInputData.Columns.Add(name, name)
            Next
            dgvInputData.Rows.Add(input)

        Catch ex As Exception
            success = False
            SetLastLocalError("UpdateInputDataDisplay exception: " & ex.Message)
        End Try
        Return success
    End Function

    'Copy Input and Output names to corresponding list boxes
    Public Function UpdateInputOutputLists() As Boolean
        Dim success As Boolean = True
        If m_ProductionModel IsNot Nothing Then
            Try
                Dim names() As String
                names = m_ProductionModel.GetInputNameList()
                If names IsNot Nothing Then
                    lstInputs.Items.Clear()
                    For Each name As String In names
                        lstInputs.Items.Add(name)
                    Next

                Else
                    success = False
                    SetLastLocalError("GetInputNameList failed: " & m_ProductionModel.GetLastErrorMessage())
                End If

                names = m_ProductionModel.GetOutputNameList()
                If names IsNot Nothing Then
                    lstOutputs.Items.Clear()
                    For Each name As String In names
                        lstOutputs.Items.Add(name)
                    Next

                Else
                    success = False
                    SetLastLocalError("GetOutputNameList failed: " & m_ProductionModel.GetLastErrorMessage())
                End If

            Catch ex As Exception
                success = False
                SetLastLocalError("UpdateInputOutputLists exception: " & ex.Message)
            End Try

        Else
            success = False
            SetLastLocalError("m_ProductionModel unset.")
        End If
        Return success
    End Function

    'Enable or disable buttons
    Public Sub UpdateControls()
        ' The row buttons work only on an open reader.
        btnNextRow.Enabled = (m_InputFileReader IsNot Nothing)
        btnRestartFile.Enabled = (m_InputFileReader IsNot Nothing)
    End Sub

    'Show or hide errors
    Public Sub UpdateErrorDisplay(success As Boolean)
        ' The label shows the stored message, or "Internal error." when a step failed without
        ' recording one.
        If success Then
            lblLastError.Visible = False
        Else
            lblLastError.Visible = True
            If m_LastLocalError <> "" Then
                lblLastError.Text = m_LastLocalError
            Else
                lblLastError.Text = "Internal error."
            End If
        End If
    End Sub

    'Compute and display outputs for the current row
    Public Function UpdateOutputDisplay() As Boolean
        ' Sizes a result array to the output name count, passes it with m_InputArray to
        ' GetResponse and, on True, shows the array's contents under the output names. It needs
        ' ParseInputData to have filled m_InputArray for the current row.
        Dim success As Boolean = True
        Try
            'Compute current row
            Dim outputNames() As String = m_ProductionModel.GetOutputNameList()
            If success Then
                Dim outputArray(outputNames.Count - 1) As Object
                If m_ProductionModel.GetResponse(m_InputArray, outputArray) Then
                    dgvOutputRow.Columns.Clear()
                    For Each name As String In outputNames
                        dgvOutputRow.Columns.Add(name, name)
                    Next
                    dgvOutputRow.Rows.Add(outputArray)

                Else
                    success = False
                    SetLastLocalError("GetResponse failed: " & m_ProductionModel.GetLastErrorMessage())
                End If
            End If

        Catch ex As Exception
            success = False
            SetLastLocalError("RunInputRow exception: " & ex.Message)
        End Try
        UpdateErrorDisplay(success)
        Return success
    End Function

    'Process file specified from command line
    Public Function WriteOutputFile() As Boolean
        ' Writes a header line of output names, then one line per data row, starting with the row
        ' already loaded and advancing through LoadNextInputLine until end of file or the first
        ' failure. Example: a data file with a header and three rows yields four lines.
        Dim success As Boolean = True
        Try
            If m_ProductionModel Is Nothing OrElse m_InputArray Is Nothing OrElse m_RequestedOutputFilePath = "" Then
                success = False

            Else
                Dim output As New StreamWriter(m_RequestedOutputFilePath)
                Dim outputNames() As String = m_ProductionModel.GetOutputNameList()
                Dim lineToWrite As String = ""

                'Write Output names
                For Each name As String In outputNames
                    If lineToWrite <> "" Then
                        lineToWrite &= ","
                    End If
                    ' A name containing a comma is quoted, so a,b is written as "a,b" and stays
                    ' one CSV field. Values are never quoted.
                    If name.Contains(",") Then
                        lineToWrite &= """" & name & """"
                    Else
                        lineToWrite &= name
                    End If
                Next
                output.WriteLine(lineToWrite)

                'Compute each row
                Dim rowCount As Integer = 0
                ' One result array is reused for every row.
                Dim outputArray(outputNames.Count - 1) As Object
                While Not m_EndOfFileReached AndAlso success
                    lineToWrite = ""
                    rowCount += 1

                    If Not ParseInputData() Then
                        success = False
                        SetLastLocalError("Could not parse input data row " & rowCount)

                    Else
                        If m_ProductionModel.GetResponse(m_InputArray, outputArray) Then
                            'Write result
                            For outputIdx = 0 To outputNames.Count - 1
                                If outputIdx > 0 Then
                                    lineToWrite &= ","
                                End If
                                ' Numbers and other IFormattable values use the invariant culture,
                                ' so 1.5 is never written as 1,5, which would break the comma
                                ' separation.
                                If TypeOf outputArray(outputIdx) Is IFormattable Then
                                    Dim numberToWrite As IFormattable = outputArray(outputIdx)
                                    lineToWrite &= numberToWrite.ToString(Nothing, CultureInfo.InvariantCulture)
                                Else
                                    lineToWrite &= Convert.ToString(outputArray(outputIdx))
                                End If
                            Next
                            output.WriteLine(lineToWrite)

                        Else
                            success = False
                            SetLastLocalError("GetResponse failed: " & m_ProductionModel.GetLastErrorMessage())
                        End If
                    End If
                    ' AndAlso stops reading once a row has failed. At end of file
                    ' LoadNextInputLine still returns True but sets m_EndOfFileReached, which ends
                    ' the loop.
                    success = success AndAlso LoadNextInputLine(False)
                End While

                'Close
                output.Close()
            End If

        Catch ex As Exception
            success = False
            SetLastLocalError("Exception writing output: " & ex.Message)
        End Try
        Return success
    End Function


    'COMPUTER-SPECIFIC GUI SETTINGS WRITE
    'Retrieve a string saved setting from registry by name (never causes exception)
    Public Function GetComputerSetting(name As String, Optional defaultValue As String = "") As String
        Try
            Return GetSetting(PROGRAM_NAME, REGISTRY_SETTINGS, name, defaultValue)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    'Retrieve an integer saved setting from registry by name (never causes exception)
    Public Function GetComputerSetting(name As String, defaultValue As Integer) As Integer
        Try
            Return Convert.ToInt32(GetComputerSetting(name, defaultValue.ToString()))
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    'Save a string setting to registry (returns True if successful)
    Public Function SetComputerSetting(name As String, value As String) As Boolean
        Dim ret As Boolean = True
        Try
            SaveSetting(PROGRAM_NAME, REGISTRY_SETTINGS, name, value)
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function

    'Save a boolean setting to registry (returns True if successful)
    Public Function SetComputerSetting(name As String, value As Boolean) As Boolean
        Dim ret As Boolean = True
        Try
            ret = SetComputerSetting(name, IIf(value, 1, 0))
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function

    'Save an integer setting to registry (returns True if successful)
    Public Function SetComputerSetting(name As String, value As Integer) As Boolean
        Dim ret As Boolean = True
        Try
            ret = SetComputerSetting(name, value.ToString())
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function

End Class
