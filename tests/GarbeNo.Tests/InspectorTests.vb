Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' The inspector GarbeNoInspector.exe (003_part, frmMain) on data\rowfunctions.nid, exported now
''' (NidFiles.Export). The window tests need a display (xvfb-run -a). The batch runs start the program under mono as its users do; its error messages
''' go to the parent console through kernel32 AttachConsole, which needs the native kernel32
''' stand-in, so only exit codes and output files are checked here.
''' </summary>
Public Class InspectorTests
    Implements IDisposable

    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), "GarbeNo.Tests." & Guid.NewGuid().ToString("N"))

    <DllImport("libX11")>
    Private Shared Function XOpenDisplay(ByVal displayName As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Xvfb resets whenever its last client leaves (System.Drawing's short connection at start-up,
    ''' an inspector run), and a client connecting during the reset is dropped. WinForms opens its
    ''' display once per process and fails for good then, so the tests hold one connection open
    ''' (retried until it stands) before any window or inspector run, and the server stays up.
    ''' </summary>
    Shared Sub New()
        For attempt As Integer = 1 To 50
            If XOpenDisplay(IntPtr.Zero) <> IntPtr.Zero Then Exit For
            Threading.Thread.Sleep(100)
        Next
    End Sub

    Public Sub New()
        Directory.CreateDirectory(m_Folder)
        Export(Path.Combine(DataFolder, "rowfunctions.nid"), Definition)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_Folder, True)
    End Sub

    Private ReadOnly Property Definition As String
        Get
            Return Path.Combine(m_Folder, "rowfunctions.nid")
        End Get
    End Property

    Private Function DataFile(ByVal ParamArray lines() As String) As String
        Dim fileName As String = Path.Combine(m_Folder, Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(fileName, lines)
        Return fileName
    End Function

    ''' <summary>
    ''' Runs GarbeNoInspector.exe (copied beside the tests by the project reference) under mono.
    ''' </summary>
    Private Shared Function RunInspector(ByVal ParamArray arguments() As String) As Integer
        Dim program As String = Path.Combine(TestFolder, "GarbeNoInspector.exe")
        Dim info As New ProcessStartInfo("mono", """" & program & """ " & String.Join(" ", arguments.Select(Function(a) """" & a & """")))
        info.UseShellExecute = False
        Using process As Process = Process.Start(info)
            Assert.True(process.WaitForExit(120000), "The inspector did not end.")
            Return process.ExitCode
        End Using
    End Function

    ' Row 3 divides by zero: its null ratio (and, without C, its null total) are empty fields.
    <Theory>
    <InlineData("INPUTSEL=1 OUTPUTSEL=2", "SumAB,PCA1,Ratio,Total|7,2.8,1.75,11.75|3,0,1.5,6.5|2,-1,,1")>
    <InlineData("INPUTSEL=0 OUTPUTSEL=0", "Ratio,Total|1.75,1.75|1.5,1.5|,")>
    Public Sub BatchRunWritesScoredRows(ByVal selections As String, ByVal expected As String)
        Dim output As String = Path.Combine(m_Folder, "out.csv")
        Dim data As String = DataFile("A,B,C,D", "3,4,10,x", "1,2,5,y", "2,0,1,z")
        Dim arguments() As String = {"DEF=" & Definition, "DATA=" & data, "OUTPUT=" & output}

        Assert.Equal(0, RunInspector(arguments.Concat(selections.Split(" "c)).ToArray()))
        Assert.Equal(expected.Split("|"c), File.ReadAllLines(output))
    End Sub

    ' Columns are found by name, whatever their order.
    <Fact>
    Public Sub BatchRunMatchesColumnsByName()
        Dim output As String = Path.Combine(m_Folder, "out.csv")
        Assert.Equal(0, RunInspector("DEF=" & Definition, "DATA=" & DataFile("B,A", "4,3", "2,1"), "OUTPUT=" & output))
        Assert.Equal({"Ratio,Total", "1.75,1.75", "1.5,1.5"}, File.ReadAllLines(output))
    End Sub

    ' Exit codes: 1 definition file, 2 data file, 4 parameter, 5 production error.
    <Theory>
    <InlineData("missing.nid", "3,4", "", 1)>
    <InlineData("", "", "", 2)>
    <InlineData("", "3,4", "INPUTSEL=3", 4)>
    <InlineData("", "3,4|5|1,2", "", 5)>
    Public Sub BatchRunReportsErrorsByExitCode(ByVal definitionName As String, ByVal rows As String, ByVal extra As String, ByVal exitCode As Integer)
        Dim definitionFile As String = If(definitionName = "", Definition, Path.Combine(m_Folder, definitionName))
        Dim data As String = If(rows = "", Path.Combine(m_Folder, "missing.csv"), DataFile({"A,B"}.Concat(rows.Split("|"c)).ToArray()))
        Dim output As String = Path.Combine(m_Folder, "out.csv")
        Dim arguments As New List(Of String) From {"DEF=" & definitionFile, "DATA=" & data, "OUTPUT=" & output}
        If extra <> "" Then arguments.Add(extra)

        Assert.Equal(exitCode, RunInspector(arguments.ToArray()))
        If exitCode = 5 Then
            ' The rows before the failing one are written, and the file is closed.
            Assert.Equal({"Ratio,Total", "1.75,1.75"}, File.ReadAllLines(output))
        End If
    End Sub

    ' An empty data file has no header, so no column the model needs is found.
    <Fact>
    Public Sub BatchRunReportsEmptyDataFile()
        Assert.Equal(2, RunInspector("DEF=" & Definition, "DATA=" & DataFile(), "OUTPUT=" & Path.Combine(m_Folder, "out.csv")))
    End Sub

    ''' <summary>
    ''' Opens frmMain as 002's deploy dialog starts it, with DEF= (and DATA=) given.
    ''' </summary>
    Private Shared Function OpenWindow(ByVal definitionFile As String, Optional ByVal dataFile As String = "") As frmMain
        Dim form As New frmMain()
        GetType(frmMain).GetField("m_RequestedDefinitionFilePath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, definitionFile)
        GetType(frmMain).GetField("m_RequestedDataFilePath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, dataFile)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Control(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return DirectCast(form.Controls.Find(name, True).Single(), T)
    End Function

    Private Shared Function Items(ByVal form As Form, ByVal name As String) As String()
        Return Control(Of ListBox)(form, name).Items.Cast(Of Object)().Select(Function(item) item.ToString()).ToArray()
    End Function

    Private Shared Function GridRow(ByVal form As Form, ByVal name As String) As String()
        Dim grid As DataGridView = Control(Of DataGridView)(form, name)
        Return grid.Rows(0).Cells.Cast(Of DataGridViewCell)().Select(Function(cell) Convert.ToString(cell.Value, Globalization.CultureInfo.InvariantCulture)).ToArray()
    End Function

    <Fact>
    Public Sub WindowListsInputsAndOutputsOfSelection()
        Using form As frmMain = OpenWindow(Definition)
            Assert.Equal("rowfunctions.nid", Control(Of Label)(form, "lblDefinitionFile").Text)
            Assert.Equal({"A", "B"}, Items(form, "lstInputs"))
            Assert.Equal({"Ratio", "Total"}, Items(form, "lstOutputs"))

            Control(Of ComboBox)(form, "cmbInputSelection").SelectedIndex = 2
            Control(Of ComboBox)(form, "cmbOutputSelection").SelectedIndex = 1

            Assert.Equal({"A", "B", "C", "D"}, Items(form, "lstInputs"))
            Assert.Equal({"PCA1", "Ratio", "Total"}, Items(form, "lstOutputs"))
        End Using
    End Sub

    <Fact>
    Public Sub WindowStepsThroughDataFile()
        Dim data As String = DataFile("A,B,C,D", "3,4,10,x", "1,2,5,y", "2,0,1,z", "5")
        Using form As frmMain = OpenWindow(Definition, data)
            Dim nextRow As Button = Control(Of Button)(form, "btnNextRow")
            Assert.Equal(Path.GetFileName(data), Control(Of Label)(form, "lblInputFile").Text)
            Assert.Equal({"3", "4", "10", "x"}, GridRow(form, "dgvInputData"))
            Assert.Equal({"3", "4"}, GridRow(form, "dgvInputArray"))
            Assert.Equal({"1.75", "1.75"}, GridRow(form, "dgvOutputRow"))

            nextRow.PerformClick()
            Assert.Equal({"1", "2", "5", "y"}, GridRow(form, "dgvInputData"))
            Assert.Equal({"1.5", "1.5"}, GridRow(form, "dgvOutputRow"))

            nextRow.PerformClick()
            Assert.Equal({"", ""}, GridRow(form, "dgvOutputRow"))
            Assert.False(Control(Of Label)(form, "lblLastError").Visible)

            ' The short row "5" cannot be parsed: the error label tells so.
            nextRow.PerformClick()
            Assert.True(Control(Of Label)(form, "lblLastError").Visible)
            Assert.Contains("ParseInputData", Control(Of Label)(form, "lblLastError").Text)

            Control(Of Button)(form, "btnRestartFile").PerformClick()
            Assert.Equal({"3", "4", "10", "x"}, GridRow(form, "dgvInputData"))
            Assert.Equal({"1.75", "1.75"}, GridRow(form, "dgvOutputRow"))
        End Using
    End Sub
End Class
