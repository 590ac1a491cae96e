Imports System.Windows.Forms.DataVisualization.Charting

' Charts and Excel reports behind the licence gate: dashboards with charts opened by
' the main form show the series the program computed (project dashboard, raw input
' columns), and the model report exported to Excel is a workbook with the model's values.
Public Class ChartsExcelTests

    ' ---- the project dashboard's data allocation chart -----------------------------------------------

    <Fact>
    Public Sub ProjectDashboardShowsTheLeaveNOutBars()
        Dim main As frmDPMain = BehindTheGate.OpenMainForm()
        ' The regular project allocation (default) is leave-N-out: one 100 percent bar per segment,
        ' training/validation/testing split into the parts above (series 0-2) and below (3-5) the wrap.
        Dim allocation As clsDPDataAllocation = Database_DataAllocationForDefaults(clsDPDataAllocation.UsageTypeEnum.ProjectAllocation, clsDPDataAllocation.DefaultQualityEnum.Regular, False)
        Assert.Equal(clsDPDataAllocation.AllocationTypeEnum.LeaveNOut, allocation.AllocationType)
        Dim project As New clsDPProject("H17 chart " & DateTime.Now.Ticks, CInt(allocation.ID))
        ' The tests share one main form: a pie that an earlier test drew on its project dashboard goes first.
        CType(PanelOf(main, ctlDPPanel.PanelTypeEnum.ProjectDashboard), ctlDPPanel_ProjectDashboard).chtSegmentationPieChart.Series(0).Points.Clear()
        Dim message As String = ""
        Assert.True(main.ChangeDisplay(ctlDPPanel.PanelTypeEnum.ProjectDashboard, project.ID, , , message), message)
        Dim panel As ctlDPPanel_ProjectDashboard = CType(PanelOf(main, ctlDPPanel.PanelTypeEnum.ProjectDashboard), ctlDPPanel_ProjectDashboard)
        Dim series As SeriesCollection = panel.chtLeaveNOutBarChart.Series
        For segment As Integer = 0 To allocation.LeaveNOutSegments - 1
            Dim y As Double() = Enumerable.Range(0, 6).Select(Function(s) series(s).Points(segment).YValues(0)).ToArray()
            Assert.Equal(100.0, y.Sum(), 9)
            Assert.Equal(allocation.TrainingSetPercent, y(0) + y(3), 9)
            Assert.Equal(allocation.CrossValidationSetPercent, y(1) + y(4), 9)
            Assert.Equal(allocation.TestingSetPercent, y(2) + y(5), 9)
        Next
        Assert.Equal(allocation.LeaveNOutSegments, series(0).Points.Count)
        Assert.Equal(0, panel.chtSegmentationPieChart.Series(0).Points.Count)
    End Sub

    <Fact>
    Public Sub ProjectDashboardShowsTheSetAsidePie()
        Dim main As frmDPMain = BehindTheGate.OpenMainForm()
        ' The fast project allocation is a set-aside split (75/0/25): one pie of three slices.
        Dim allocation As clsDPDataAllocation = Database_DataAllocationForDefaults(clsDPDataAllocation.UsageTypeEnum.ProjectAllocation, clsDPDataAllocation.DefaultQualityEnum.Fast, False)
        Assert.Equal(clsDPDataAllocation.AllocationTypeEnum.Standard, allocation.AllocationType)
        Dim project As New clsDPProject("H17 pie " & DateTime.Now.Ticks, CInt(allocation.ID))
        Dim message As String = ""
        Assert.True(main.ChangeDisplay(ctlDPPanel.PanelTypeEnum.ProjectDashboard, project.ID, , , message), message)
        Dim panel As ctlDPPanel_ProjectDashboard = CType(PanelOf(main, ctlDPPanel.PanelTypeEnum.ProjectDashboard), ctlDPPanel_ProjectDashboard)
        Assert.Equal({75.0, 0.0, 25.0}, panel.chtSegmentationPieChart.Series(0).Points.Select(Function(p) p.YValues(0)).ToArray())
    End Sub

    ' ---- the project's raw inputs (View Columns) with the distribution chart --------------------------

    <Fact>
    Public Sub ViewColumnsChartsTheDistributionOfTheSelectedColumn()
        Dim main As frmDPMain = BehindTheGate.OpenMainForm()
        ' A project on imported data A, B whose raw columns got their statistics as Create Project
        ' gives them (values and distributions).
        Dim data As clsDPExternalDataSource = ProductionTests.ImportRows("H17 columns data")
        Dim project As New clsDPProject("H17 columns " & DateTime.Now.Ticks, Database_DataAllocationIDForDefaults(clsDPDataAllocation.UsageTypeEnum.ProjectAllocation, clsDPDataAllocation.DefaultQualityEnum.Regular, False))
        Dim raw As New clsDPProjectDataTable(project.ID, 0, 0, data.ID, data.LocalDataTableName, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw)
        Dim columns As New List(Of clsDPProjectColumn)
        For Each columnName As String In {"A", "B"}
            columns.Add(New clsDPProjectColumn(raw.ID, columnName, clsDPProjectColumn.ValueTypeEnum.DoubleValues, clsDPProjectColumn.UsageTypeEnum.Input))
            Assert.True(columns.Last().UpdateStatistics(columns.Count, 0, Nothing, clsDPDataAllocation.DataAllocationSetEnum.All, 1, 0, Nothing, 3))
        Next

        ' The project dashboard's "View Raw Inputs", then column B picked in the grid.
        Dim message As String = ""
        Assert.True(main.ChangeDisplay(ctlDPPanel.PanelTypeEnum.ProjectDashboard, project.ID, , , message), message)
        Click(PanelOf(main, ctlDPPanel.PanelTypeEnum.ProjectDashboard), "btnViewRawInputs_Click")
        Dim panel As ctlDPPanel_ViewColumns = CType(PanelOf(main, ctlDPPanel.PanelTypeEnum.ViewColumns), ctlDPPanel_ViewColumns)
        Dim handle As IntPtr = panel.dgvColumns.Handle
        Dim row As DataGridViewRow = panel.dgvColumns.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ID").Value) = columns(1).ID)
        panel.dgvColumns.CurrentCell = row.Cells.Cast(Of DataGridViewCell)().First(Function(c) c.Visible)
        Assert.Equal("Distribution of Values for B", panel.grpDistribution.Text)
        Dim stored As DataTable = g_DBAccess.GetDataTable(clsDPProjectColumnDistribution.QueryStringForDisplay(columns(1).ID), Nothing)
        Dim counts As Double() = stored.Rows.Cast(Of DataRow)().Select(Function(r) CDbl(r(clsDPProjectColumnDistribution.s_RowCount))).ToArray()
        Dim points As DataPointCollection = panel.chtDistribution.Series(0).Points
        Assert.Equal(3.0, points.Sum(Function(p) p.YValues(0)))
        Assert.Equal(counts.SkipWhile(Function(c) c = 0).Reverse().SkipWhile(Function(c) c = 0).Reverse().ToArray(), points.Select(Function(p) p.YValues(0)).ToArray())
    End Sub

    Private Shared Function PanelOf(main As frmDPMain, type As ctlDPPanel.PanelTypeEnum) As ctlDPPanel
        Return CType(Field(main, "m_Panel"), ctlDPPanel())(type)
    End Function

    ' ---- the model report to Excel ---------------------------------------------------------------------

    <Fact>
    Public Sub ModelReportWritesTheModelOverviewAndRawDataSheets()
        BehindTheGate.Open()
        ' A model of a project with the regular (leave-N-out) allocation, with the training
        ' statistics its work unit stores.
        Dim model As clsDPModel = ProductionTests.MakeSumModel("H17 report", Database_DataAllocationIDForDefaults(clsDPDataAllocation.UsageTypeEnum.ProjectAllocation, clsDPDataAllocation.DefaultQualityEnum.Regular, False))
        Assert.True(model.SetTrainingStatistics(37, 30, 12))
        Dim shown As String = Path.Combine(Path.GetTempPath(), "Excel")
        Dim before As New HashSet(Of String)(If(Directory.Exists(shown), Directory.GetFiles(shown), New String() {}))
        Dim export As New frmDPExportMenuExcel(model)
        Click(export, "frmDPExportMenuExcel_Load")
        export.chkModelOverview.Checked = True
        export.chkDesiredActual.Checked = False
        export.chkExperimentOverview.Checked = False
        export.chkPreprocessedValues.Checked = False
        export.chkCleanedData.Checked = False
        export.chkRawData.Checked = True
        Dim prompts As List(Of String) = ProductionTests.ClickClosingPrompts(export, "btnExport_Click")
        Assert.Empty(prompts)
        Dim written As String = Directory.GetFiles(shown, "*.xlsx").Where(Function(f) Not before.Contains(f)).Single()
        Using book As New ClosedXML.Excel.XLWorkbook(written)
            Dim sheet As ClosedXML.Excel.IXLWorksheet = book.Worksheet("Model Overview")
            Assert.Equal(model.ProjectName, sheet.Cell(1, 5).GetString())
            Assert.Equal(model.DisplayName, sheet.Cell(3, 5).GetString())
            Assert.Equal("Leave-N-Out", sheet.Cell(12, 4).GetString())
            Assert.Equal("Score", sheet.Cell(13, 1).GetString())
            Assert.Equal(model.ExperimentScore, sheet.Cell(13, 3).GetDouble(), 9)
            Assert.Equal("Training Epochs", sheet.Cell(18, 1).GetString())
            Assert.Equal(37.0, sheet.Cell(18, 3).GetDouble())
            Assert.Equal(12.0, sheet.Cell(19, 3).GetDouble())
            ' The project's raw data, as imported (ProductionTests' rows A, B).
            Dim rawSheet As ClosedXML.Excel.IXLWorksheet = book.Worksheet("Raw Data")
            Assert.Equal({"A", "B"}, {rawSheet.Cell(1, 1).GetString(), rawSheet.Cell(1, 2).GetString()})
            Assert.Equal({1.5, 2.0, -3.0, 4.25, 10.0, 0.5}, Enumerable.Range(2, 3).SelectMany(Function(r) {rawSheet.Cell(r, 1).GetDouble(), rawSheet.Cell(r, 2).GetDouble()}).ToArray())
        End Using
    End Sub

End Class
