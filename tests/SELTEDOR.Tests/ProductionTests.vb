Imports System.Reflection
Imports System.Threading
Imports System.Xml

' Production jobs behind the licence gate: the production list, a production run, the
' export of its results, the .nid definition file (into GarbeNo and the inspector) and deployment.
Public Class ProductionTests

    Private Shared ReadOnly s_Work As String = Path.Combine(Path.GetTempPath(), "SELTEDOR.Tests.Production")

    ' Rows of the production data: A, B. The definition's output is A + B.
    Private Shared ReadOnly s_Rows As Double(,) = {{1.5, 2.0}, {-3.0, 4.25}, {10.0, 0.5}}

    ''' <summary>
    ''' The shared constructor runs before any shared member of the class is used, so s_Work exists
    ''' before a helper writes a .nid or .csv into it; CreateDirectory does nothing when the folder
    ''' is already there.
    ''' </summary>
    Shared Sub New()
        Directory.CreateDirectory(s_Work)
    End Sub

    ' ---- add a model to / remove it from the production list -------------------------------------------

    <Fact>
    Public Sub ModelProductionListCommandAddsTheModelThenRemovesIt()
        BehindTheGate.Open()
        ' The model's task sums A and B; the name is reused for the imported data ("J25 add data")
        ' and the project.
        Dim model As clsDPModel = MakeSumModel("J25 add")
        ' The model view's "Production List" command (a model shown for its testing data uses the
        ' experiment weights); "Run production data now?" answered No.
        Dim view As New ctlDPSubpanel_Model()
        ' The private m_Model is written by reflection, so the view has its model without being
        ' opened through a panel.
        SetField(view, "m_Model", model)
        ' Passing False answers the Yes/No prompt with No, so the definition is created but no run
        ' starts; a Yes/No prompt is recorded by its title alone, which is why the title is
        ' compared exactly.
        Dim prompts As List(Of String) = ClickClosingPrompts(view, "mitProductionList_Click", False)
        Assert.Equal("Run Production Data Now", prompts.Single())
        ' The same False weight choice is passed to HasProductionDefinition,
        ' ProductionDefinitionID and CreateProductionDefinition, so all three refer to the one
        ' definition the command made.
        Assert.True(CBool(model.HasProductionDefinition(False)))
        ' Reading the definition back from the database by ID shows that the command stored it
        ' rather than only flagging the model.
        Dim definition As clsDPProductionDefinition = Database_ProductionDefinitionForID(model.ProductionDefinitionID(False), Nothing)
        Assert.Equal(model.ID, definition.SourceModelID)
        Assert.False(definition.UsesProjectWeights)
        ' The raw project columns, then the model's own column reading A and B.
        Dim columns As List(Of clsDPProductionColumn) = definition.Columns(Nothing)
        ' The raw project columns come first and in order; a count of exactly 3 means the command
        ' added only the model's internal-function column after them.
        Assert.Equal({"A", "B"}, columns.Take(2).Select(Function(c) c.Name).ToArray())
        Assert.Equal(3, columns.Count)
        Assert.Equal(clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal, columns(2).ProcessingType)
        ' Adding it again finds the definition already on the list.
        Dim created As Boolean = True
        ' A second create reports success but not creation, and the ID stays the same; removing
        ' therefore happens only through the view's command, shown next.
        Assert.True(model.CreateProductionDefinition(False, Nothing, created))
        Assert.False(created)
        Assert.Equal(definition.ID, model.ProductionDefinitionID(False))

        ' The same command again takes it off the list.
        Assert.Empty(ClickClosingPrompts(view, "mitProductionList_Click"))
        ' The second click showed no prompt at all (empty list), and the definition row is gone
        ' from the database.
        Assert.Null(Database_ProductionDefinitionForID(definition.ID, Nothing))
        Assert.False(CBool(model.HasProductionDefinition(False)))
    End Sub

    ''' <summary>
    ''' Removing through the home screen must delete the definition row, its column rows and the
    ''' output table that a run created.
    ''' </summary>
    <Fact>
    Public Sub RemoveFromProductionListDeletesTheDefinitionWithItsColumnsAndOutputs()
        BehindTheGate.Open()
        Dim definition As clsDPProductionDefinition = ImportSumDefinition("J25 remove")
        Dim data As clsDPExternalDataSource = ImportRows("J25 data")
        ' The run is what creates the per-data output table, so its name can be read only after
        ' the run and checked to exist before removal.
        RunThroughPanel(definition, data)
        Dim outputTable As String = definition.OutputTableForExternalDataSource(data.ID, False, Nothing).OutputTableName
        Assert.True(g_DBAccess.TableExists(outputTable, Nothing))

        ' The home screen's "Remove" of the selected production model, answered Yes.
        Dim dashboard As New ctlDPPanel_MainDashboard()
        ' Setting the private selection directly stands for the user picking the row on the
        ' production list.
        SetField(dashboard, "m_SelectedProductionDefinition", definition)
        ' With the default answer, "Remove Production Model?" is answered Yes, so the removal goes
        ' ahead.
        Dim prompts As List(Of String) = ClickClosingPrompts(dashboard, "btnRemoveProductionDefinition_Click")
        Assert.Equal("Remove Production Model?", prompts.Single())
        Assert.Null(Database_ProductionDefinitionForID(definition.ID, Nothing))
        ' The columns are counted with the class's own query for this definition ID, so any column
        ' row left behind would give a count above zero.
        Dim columns As DataTable = g_DBAccess.GetDataTable(clsDPProductionColumn.QueryStringForProductionDefinitionID(definition.ID), Nothing)
        Assert.Equal(0, columns.Rows.Count)
        Assert.False(g_DBAccess.TableExists(outputTable, Nothing))
    End Sub

    ' ---- export a definition to a .nid file and import it back ------------------------------------

    <Fact>
    Public Sub ExportedDefinitionImportsBackWithTheSameColumns()
        BehindTheGate.Open()
        Dim definition As clsDPProductionDefinition = ImportSumDefinition("J28")
        Dim fileName As String = Path.Combine(s_Work, "J28-export.nid")
        Dim errorMessage As String = ""
        ' errorMessage is also the assertion's message, so a failed export shows whatever text the
        ' method left in it.
        Assert.True(definition.ExportDefinitionToFile(fileName, True, errorMessage, Nothing), errorMessage)

        ' Loading a file builds and stores a new definition, which is why its ID must differ from
        ' the exported one while its column names match in the same order.
        Dim reloaded As New clsDPProductionDefinition(fileName, Nothing, errorMessage)
        Assert.True(reloaded.IsValid, errorMessage)
        Assert.NotEqual(definition.ID, reloaded.ID)
        Assert.Equal(definition.Columns(Nothing).Select(Function(c) c.Name).ToArray(), reloaded.Columns(Nothing).Select(Function(c) c.Name).ToArray())
        ' A definition written by a fresh export must not count as expired when it is loaded
        ' again.
        Assert.False(reloaded.HasExpired())
    End Sub

    <Fact>
    Public Sub AlteredDefinitionFileIsRefusedAndLeavesNothingStored()
        BehindTheGate.Open()
        ' A network column, so that the file brings inputs, parameters and weights as well.
        Dim mlp As clsDPProcessingDefinition = Database_ProcessingDefinitionForInternalID(clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL, clsDPProcessingDefinition.InternalNeuralNetworkEnum.MLP_1, Nothing)
        Dim fileName As String = WriteSumNid(Path.Combine(s_Work, "J28-altered.nid"), "Altered", mlp, "0.5 0.25")
        ' The column name is changed after the file is written, so the text of the definition node
        ' no longer gives the checksum held in the version key (see WriteSumNid).
        File.WriteAllText(fileName, File.ReadAllText(fileName).Replace("<Name>A</Name>", "<Name>C</Name>"))
        Dim tables As String() = {clsDPProductionDefinition.Storage_TableNameConst, clsDPProductionColumn.Storage_TableNameConst, clsDPProductionColumnInput.Storage_TableNameConst,
                                  clsDPProductionColumnParameter.Storage_TableNameConst, clsDPProductionColumnWeights.Storage_TableNameConst}
        ' Each call recounts all five tables in the same order, with -1 for a table whose count
        ' cannot be read, so the before and after arrays are compared element by element.
        Dim rows As Func(Of Long()) = Function() tables.Select(Function(t) g_DBAccess.GetSingleValueAsLong("SELECT COUNT(*) FROM " & t, Nothing, -1)).ToArray()
        Dim before As Long() = rows()
        Dim errorMessage As String = ""
        Dim definition As New clsDPProductionDefinition(fileName, Nothing, errorMessage)
        Assert.False(definition.IsValid)
        Assert.Equal("Definition file altered.", errorMessage)
        ' It was stored while it loaded; nothing of it stays on the production list or in the database.
        Assert.True(definition.ID > 0)
        ' Equal counts in all five tables mean that the rows stored during the load were removed
        ' again when the check refused the file.
        Assert.Equal(before, rows())
    End Sub

    <Fact>
    Public Sub NeuralDefinitionScoresInTheInspectorAsInTheProductionRun()
        ' The network is trained here only to get real weights; the test compares the inspector's
        ' scores with the production run's scores, not with the exact sums.
        BehindTheGate.Open()
        ' An MLP_1 network (the program's registered network library) trained on the rows to give
        ' A + B, its weights in the definition file.
        Dim mlp As clsDPProcessingDefinition = Database_ProcessingDefinitionForInternalID(clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL, clsDPProcessingDefinition.InternalNeuralNetworkEnum.MLP_1, Nothing)
        ' The network is opened from the library file in the CSW DLL folder, named by the MLP_1
        ' processing definition and opened with its password.
        Dim network As New clsNDCSWNetwork_Double(FileSystem_PathNameOfFileInFolder(CSWDLLPath(False), mlp.ProcessingFileName), mlp.ProcessingFilePassword)
        ' Each setter returns 0 on success; weights as a string are needed so that
        ' GetBestWeightsString gives text that can go into the .nid.
        Assert.Equal(0, network.SetUseStringForWeights(True))
        Assert.Equal(0, network.SetNumberOfInputs(2))
        Assert.Equal(0, network.SetNumberOfOutputs(1))
        ' One hidden layer (layer 1) of 3 elements, matching the parameters WriteSumNid writes: a
        ' layer count of 1 and the prefix-plus-"1" entry set to 3.
        Assert.Equal(0, network.SetNumberOfHiddenLayerPEs(1, 3))
        Dim inputs As New List(Of Double), desired As New List(Of Double)
        For r As Integer = 0 To s_Rows.GetUpperBound(0)
            ' The inputs are flattened row by row as 1.5, 2, -3, 4.25, 10, 0.5, and the desired
            ' values are the row sums 3.5, 1.25, 10.5.
            inputs.Add(s_Rows(r, 0)) : inputs.Add(s_Rows(r, 1)) : desired.Add(s_Rows(r, 0) + s_Rows(r, 1))
        Next
        ' The row count comes from the array's first dimension (3), matching the two inputs per
        ' row and one desired value per row in the flattened arrays; 0 means training succeeded.
        Assert.Equal(0, network.Train_Double(50, s_Rows.GetLength(0), inputs.ToArray(), desired.ToArray()))
        Dim weights As String = network.GetBestWeightsString()
        ' The resources are released once the weight string is taken; only the string is needed
        ' from here on.
        network.ReleaseResources()
        Assert.NotEqual("", weights)

        ' Import, run in the program, export; then the exported file with the network
        ' library it needs (what deployment copies) in the inspector.
        Dim definition As clsDPProductionDefinition = ImportSumDefinition("J28 neural", mlp, weights)
        Dim outputs As List(Of Double) = RunThroughPanel(definition, ImportRows("J28 neural data"))
        ' Ticks give each run a new folder, because File.Copy below refuses to overwrite a file
        ' left by an earlier run.
        Dim folder As String = Path.Combine(s_Work, "J28 neural " & DateTime.Now.Ticks)
        Directory.CreateDirectory(folder)
        Dim definitionFile As String = Path.Combine(folder, "neural.nid")
        Dim errorMessage As String = ""
        Assert.True(definition.ExportDefinitionToFile(definitionFile, True, errorMessage, Nothing), errorMessage)
        For Each supportFile As String In definition.RequiredSupportFileList(False, Nothing)
            ' Backslashes are turned into '/' before GetFileName, so a Windows-style path in the
            ' support list still gives just the file name on a system that separates paths with
            ' '/'.
            File.Copy(supportFile, Path.Combine(folder, Path.GetFileName(supportFile.Replace("\"c, "/"c))))
        Next
        Dim dataFile As String = Path.Combine(folder, "data.csv")
        ' A header A,B and then one line per row, formatted with the invariant culture so that the
        ' decimal separator is '.': 1.5,2 then -3,4.25 then 10,0.5.
        File.WriteAllLines(dataFile, {"A,B"}.Concat(Enumerable.Range(0, s_Rows.GetLength(0)).Select(Function(r) s_Rows(r, 0).ToString(Globalization.CultureInfo.InvariantCulture) & "," & s_Rows(r, 1).ToString(Globalization.CultureInfo.InvariantCulture))))
        Dim outputFile As String = Path.Combine(folder, "scored.csv")
        ' Each path is wrapped in quotes because the folder name contains spaces ("J28 neural
        ' ...").
        Assert.Equal(0, RunInspector("DEF=""" & definitionFile & """ DATA=""" & dataFile & """ OUTPUT=""" & outputFile & """"))
        Dim scored As List(Of Double) = Column(ReadCsv(outputFile), "Model")
        Assert.Equal(outputs.Count, scored.Count)
        For r As Integer = 0 To outputs.Count - 1
            ' The values are compared to 9 decimal places: the program's run and the inspector
            ' must agree with each other, whatever the trained network gives.
            Assert.Equal(outputs(r), scored(r), 9)
        Next
    End Sub

    ' ---- run production data through a definition --------------------------------------------------

    <Fact>
    Public Sub RunProductionWritesOneOutputRowPerInputRow()
        BehindTheGate.Open()
        ' A model put on the production list: the data last run with its definition is the
        ' model's project data.
        Dim model As clsDPModel = MakeSumModel("J26")
        ' The created flag is left out; only success matters here, and the definition is read back
        ' by the model's ID.
        Assert.True(model.CreateProductionDefinition(False, Nothing))
        Dim definition As clsDPProductionDefinition = Database_ProductionDefinitionForID(model.ProductionDefinitionID(False), Nothing)
        Dim data As clsDPExternalDataSource = Database_GetExternalDataSourceEntryForID(definition.LastExternalDataSourceID, Nothing)
        ' The run panel as frmDPMain.InitializePanels makes it at the program's start, so that this is
        ' its first opening, in the shown window: that data is highlighted, loaded and runs.
        Dim main As frmDPMain = BehindTheGate.OpenMainForm()
        ' m_Panel holds the form's panels, indexed by panel type; RunThroughPanel finds the run
        ' panel through this array.
        Dim panels() As ctlDPPanel = CType(Field(main, "m_Panel"), ctlDPPanel())
        Dim fresh As New ctlDPPanel_RunProduction With {.Dock = DockStyle.Fill, .Visible = False}
        ' The old run panel leaves pnlFrame before the new one is added, so the frame holds one
        ' run panel, and the array slot is pointed at the new one so that later lookups find it.
        main.pnlFrame.Controls.Remove(panels(ctlDPPanel.PanelTypeEnum.RunProduction))
        main.pnlFrame.Controls.Add(fresh)
        Assert.True(fresh.InitializeResources(main))
        panels(ctlDPPanel.PanelTypeEnum.RunProduction) = fresh
        ' A model's output column carries the name MakeSumModel gave it ("Sum_" and the task ID),
        ' not "Model", so it is found by its processing type.
        Dim sum As String = definition.Columns(Nothing).Single(Function(c) c.ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal).Name
        Dim outputs As List(Of Double) = Nothing
        ' The outputs are captured through the closure while the main form is shown.
        BehindTheGate.WithMainFormShown(main, Sub() outputs = RunThroughPanel(definition, data, sum))
        Assert.Equal(ExpectedSums(), outputs)
    End Sub

    ' ---- export production results -----------------------------------------------------------------

    <Fact>
    Public Sub ExportToCsvWritesInputsAndOutputs()
        ' RunOnce shares a single run among the export tests, so each test only sets the export
        ' options.
        Dim run As ProductionRun = RunOnce()
        Dim fileName As String = Path.Combine(s_Work, "J27-export.csv")
        ' File.Delete does not throw when the file is missing, and it removes an earlier export so
        ' ReadCsv reads this one.
        File.Delete(fileName)
        Dim export As New frmDPExportProduction(run.Definition, run.Data.ID)
        ' The Load handler is invoked by name because the form is never shown; it fills the form's
        ' controls as opening it would.
        Click(export, "frmDPExportProduction_Load")
        export.rdoCSVFile.Checked = True
        export.chkIncludeInputs.Checked = True
        export.txtExportName.Text = fileName
        Click(export, "btnExport_Click")
        Dim table As List(Of String()) = ReadCsv(fileName)
        Assert.Contains("A", table(0))
        Assert.Contains("B", table(0))
        ' With inputs included, the header also holds A and B, and the Model column must still
        ' read 3.5, 1.25, 10.5.
        Assert.Equal(ExpectedSums(), Column(table, "Model"))
    End Sub

    <Fact>
    Public Sub ExportToDatabaseTableCopiesTheOutputRows()
        Dim run As ProductionRun = RunOnce()
        ' Ticks give a new table name each run, so the export never writes into an existing table.
        Dim tableName As String = "ProductionExport_" & DateTime.Now.Ticks
        Dim export As New frmDPExportProduction(run.Definition, run.Data.ID)
        Click(export, "frmDPExportProduction_Load")
        export.rdoDatabase.Checked = True
        export.chkIncludeInputs.Checked = False
        export.cboDatabaseName.Text = BehindTheGate.DatabaseName
        export.txtExportName.Text = tableName
        Click(export, "btnExport_Click")
        ' The name is bracketed as an identifier in the query.
        Dim table As DataTable = g_DBAccess.GetDataTable("SELECT * FROM [" & tableName & "]", Nothing)
        Assert.NotNull(table)
        Assert.Equal(ExpectedSums(), table.Rows.Cast(Of DataRow)().Select(Function(r) CDbl(r("Model"))).ToList())
    End Sub

    <Fact>
    Public Sub ExportToExcelFillsASheetNamedAfterTheDefinition()
        Dim run As ProductionRun = RunOnce()
        Dim shown As String = Path.Combine(Path.GetTempPath(), "Excel")
        ' A snapshot of the files already in the folder, so that the new workbook is found as the
        ' one file not in it; Single fails if none or more than one appeared.
        Dim before As New HashSet(Of String)(If(Directory.Exists(shown), Directory.GetFiles(shown), New String() {}))
        Dim export As New frmDPExportProduction(run.Definition, run.Data.ID)
        Click(export, "frmDPExportProduction_Load")
        export.rdoExcel.Checked = True
        export.chkIncludeInputs.Checked = False
        Click(export, "btnExport_Click")
        ' The export leaves the workbook open in (visible) Excel: the Excel stand-in shows it as a
        ' file in the temporary folder "Excel".
        Dim written As String = Directory.GetFiles(shown, "*.xlsx").Where(Function(f) Not before.Contains(f)).Single()
        ' The workbook is opened by late binding through Object, so its sheets and cells are
        ' reached by name and by index at run time.
        Dim excel As Object = CreateObject("Excel.Application")
        Dim book As Object = excel.Workbooks.Open(written)
        ' The sheet is found by the definition's name; with inputs left out, Model is the first
        ' column, with its header in row 1.
        Dim sheet As Object = book.Worksheets(run.Definition.Name)
        Assert.Equal("Model", CStr(sheet.Cells(1, 1).Value))
        Dim values As New List(Of Double)
        ' The data rows are 2 to UpperBound + 2, that is rows 2, 3 and 4 for the three rows.
        For row As Integer = 2 To s_Rows.GetUpperBound(0) + 2
            values.Add(CDbl(sheet.Cells(row, 1).Value))
        Next
        ' The workbook is closed unsaved and the application quit before the comparison, so a
        ' failing assertion does not leave them open.
        book.Close(False)
        excel.Quit()
        Assert.Equal(ExpectedSums(), values)
    End Sub

    ' ---- deploy --------------------------------------------------------------------------------------

    <Fact>
    Public Sub DeployedModelScoresInTheLaunchedInspectorAsInTheProductionRun()
        BehindTheGate.Open()
        ' A model the program made, put on the production list and run. Its project
        ' also holds a desired column Y, unary encoded as a classification's: the definition keeps
        ' it as an ignored source column with the support function UnaryEncoding and no inputs.
        Dim model As clsDPModel = MakeSumModel("J29 model")
        ' Y is added as a string desired column on the project's raw table; the assertion checks
        ' that it comes out unary encoded.
        Assert.True(New clsDPProjectColumn(Database_ProjectDataTableForProjectID(model.ProjectID).ID, "Y", clsDPProjectColumn.ValueTypeEnum.StringValues, clsDPProjectColumn.UsageTypeEnum.Desired, Nothing).UnaryEncoded)
        Assert.True(model.CreateProductionDefinition(False, Nothing))
        Dim run As New ProductionRun()
        run.Definition = Database_ProductionDefinitionForID(model.ProductionDefinitionID(False), Nothing)
        Dim desired As clsDPProductionColumn = run.Definition.Columns(Nothing).Single(Function(c) c.Name = "Y")
        ' Y stays in the definition only as an ignored source column, so scoring does not need it
        ' in the deployed data.
        Assert.Equal(clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Ignored, desired.Usage)
        Assert.Equal(clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support, desired.ProcessingType)
        Dim sum As String = run.Definition.Columns(Nothing).Single(Function(c) c.ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal).Name
        run.Data = ImportRows("J29 data")
        run.Outputs = RunThroughPanel(run.Definition, run.Data, sum)
        Assert.Equal(ExpectedSums(), run.Outputs)
        Dim target As String = Path.Combine(s_Work, "Deploy " & DateTime.Now.Ticks)
        ' Unlicensed, the dialog allows a few time-limited deployments (counted in the computer's
        ' settings and the database); each successful one here uses one up.
        Dim remaining As Integer = Engine_DeploymentEvaluationsRemaining()
        Dim deploy As New frmDPDeployProduction(run.Definition)
        deploy.Show()
        ' With none left, the test only checks the disabled button and the ": 0" label, then
        ' closes the dialog without deploying.
        If remaining = 0 Then
            Assert.False(deploy.btnDeploy.Enabled)
            Assert.EndsWith(": 0", deploy.lblEvaluationCount.Text)
            deploy.Close()
            Return
        End If
        Assert.True(deploy.btnDeploy.Enabled)
        deploy.txtTargetFolder.Text = target
        deploy.chkIncludeData.Checked = True
        ' The user picks the data in the combo box.
        deploy.cboExternalData.SelectedIndex = deploy.cboExternalData.Items.Cast(Of clsNDComboValue)().ToList().FindIndex(Function(v) v.Value_Integer = run.Data.ID)
        ' Launching the inspector is already checked when the dialog opens.
        Assert.True(deploy.chkLaunchTestProgram.Checked)
        ' Inspectors already running are recorded so that only the ones this deployment starts are
        ' counted and killed.
        Dim inspectorsBefore As HashSet(Of Integer) = InspectorProcessIDs()
        Dim prompts As List(Of String) = ClickClosingPrompts(deploy, "btnDeploy_Click")
        Try
            Assert.StartsWith("Model Deployed:", prompts.Single())
            Assert.Equal(remaining - 1, Engine_DeploymentEvaluationsRemaining())
            ' The definition file is named after the definition and the data file after the data's
            ' display name, both in the target folder.
            Dim definitionFile As String = Path.Combine(target, run.Definition.Name & ".nid")
            Assert.True(File.Exists(definitionFile))
            Assert.True(File.Exists(Path.Combine(target, "GarbeNo.dll")))
            Assert.True(File.Exists(Path.Combine(target, "gpuapi.dll")))
            Assert.True(File.Exists(Path.Combine(target, "QuickDeploy Inspector.lnk")))
            Dim dataFile As String = Path.Combine(target, run.Data.DisplayName & ".csv")
            Assert.True(File.Exists(dataFile))
            ' The inspector was started with DEF= and DATA= of the deployment.
            Dim deadline As Date = Now.AddSeconds(20)
            Dim launched As List(Of Integer)
            ' The loop checks every 200 ms for a new inspector whose command line names the
            ' target, for up to 20 seconds.
            Do
                launched = InspectorProcessIDs(target).Where(Function(id) Not inspectorsBefore.Contains(id)).ToList()
                If launched.Count > 0 OrElse Now > deadline Then Exit Do
                Thread.Sleep(200)
            Loop
            Assert.Single(launched)
            ' After three seconds the inspector must still be running, which catches one that
            ' exits right after it starts.
            Thread.Sleep(3000)
            Assert.False(Process.GetProcessById(launched(0)).HasExited, "The inspector ended at its start.")
            ' /proc/<id>/cmdline separates the arguments with NUL characters; turning them into
            ' spaces gives a string in which each whole argument, such as DEF= followed by the
            ' path, can be found.
            Dim commandLine As String = File.ReadAllText("/proc/" & launched(0) & "/cmdline").Replace(ChrW(0), " ")
            Assert.Contains("DEF=" & definitionFile, commandLine)
            Assert.Contains("DATA=" & dataFile, commandLine)
            ' The deployed definition scores the deployed data as the production run did (OUTPUTSEL=2:
            ' all calculated values, the model's Sum column among them).
            Dim outputFile As String = Path.Combine(target, "scored.csv")
            Assert.Equal(0, RunInspector("DEF=""" & definitionFile & """ DATA=""" & dataFile & """ OUTPUT=""" & outputFile & """ OUTPUTSEL=2"))
            ' The column named for the model's Sum output must hold exactly the values of the
            ' production run.
            Assert.Equal(run.Outputs, Column(ReadCsv(outputFile), sum))
        Finally
            ' Only the inspector this deployment launched (its command line names the target folder).
            For Each id As Integer In InspectorProcessIDs(target).Where(Function(i) Not inspectorsBefore.Contains(i))
                Try
                    Process.GetProcessById(id).Kill()
                Catch
                End Try
            Next
        End Try
    End Sub

    <Fact>
    Public Sub DeployWithoutTheTypeLibraryStopsAfterTheDefinitionFile()
        Dim run As ProductionRun = RunOnce()
        ' The deployment library is checked first, so that a missing source folder fails with this
        ' message rather than at the move.
        Assert.True(File.Exists(Path.Combine(DeploymentSourcePath(False), frmDPDeployProduction.DEPLOY_DLLNAME)), "No deployment source folder beside the tests.")
        ' The build's placeholder for the type library set aside.
        Dim typeLibrary As String = Path.Combine(DeploymentSourcePath(False), frmDPDeployProduction.DEPLOY_TLBNAME)
        ' The type library is moved aside and moved back in Finally, so the source folder is
        ' restored even if the click throws; the assertions run only after it is back.
        File.Move(typeLibrary, typeLibrary & ".aside")
        Dim target As String = Path.Combine(s_Work, "Deploy without TLB " & DateTime.Now.Ticks)
        Dim deploy As New frmDPDeployProduction(run.Definition)
        deploy.Show()
        deploy.txtTargetFolder.Text = target
        Dim prompts As List(Of String)
        Try
            prompts = ClickClosingPrompts(deploy, "btnDeploy_Click")
        Finally
            File.Move(typeLibrary & ".aside", typeLibrary)
        End Try
        ' The deployment stops with this message, after the .nid and GarbeNo.dll were already
        ' written but before the inspector shortcut.
        Assert.Contains("The deployment support TLB could not be found.", prompts.Single())
        Assert.True(File.Exists(Path.Combine(target, run.Definition.Name & ".nid")))
        Assert.True(File.Exists(Path.Combine(target, "GarbeNo.dll")))
        Assert.False(File.Exists(Path.Combine(target, "QuickDeploy Inspector.lnk")))
    End Sub

#Region " Helpers "

    ''' <summary>
    ''' The definition, the data and the values one run produced, passed between the helpers and
    ''' kept by RunOnce.
    ''' </summary>
    Private Class ProductionRun
        Public Definition As clsDPProductionDefinition
        Public Data As clsDPExternalDataSource
        Public Outputs As List(Of Double)
    End Class

    ''' <summary>
    ''' Shared, so the run outlives each test's own instance of the class and is built at most once
    ''' per process.
    ''' </summary>
    Private Shared s_Run As ProductionRun = Nothing

    ' One completed production run that the export and deployment tests start from.
    Private Shared Function RunOnce() As ProductionRun
        ' The first caller builds the run; later callers get the same definition, data and
        ' outputs.
        If s_Run Is Nothing Then
            BehindTheGate.Open()
            Dim run As New ProductionRun()
            run.Definition = ImportSumDefinition("Export")
            run.Data = ImportRows("Export data")
            run.Outputs = RunThroughPanel(run.Definition, run.Data)
            s_Run = run
        End If
        Return s_Run
    End Function

    ' A model made through the program's storage classes as project creation and the experiment
    ' pipeline make it: a project on the imported data A, B (raw table and columns, cleaned
    ' table), an experiment (its columns from the cleaned table), a Sum task over A and B with its
    ' output column, and the task's model.
    Friend Shared Function MakeSumModel(name As String, Optional allocationID As Integer = 0) As clsDPModel
        Dim data As clsDPExternalDataSource = ImportRows(name & " data")
        ' Ticks keep each project name distinct between runs that reuse the same test name.
        Dim project As New clsDPProject(name & " " & DateTime.Now.Ticks, allocationID, Nothing)
        Assert.True(project.SetProjectType(clsDPProject.ProjectTypeEnum.FunctionApproximation, Nothing))
        ' The raw table refers to the imported data's local table, and A and B become its input
        ' columns.
        Dim raw As New clsDPProjectDataTable(project.ID, 0, 0, data.ID, data.LocalDataTableName, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw, Nothing)
        For Each columnName As String In {"A", "B"}
            Assert.True(New clsDPProjectColumn(raw.ID, columnName, clsDPProjectColumn.ValueTypeEnum.DoubleValues, clsDPProjectColumn.UsageTypeEnum.Input, Nothing).ID > 0)
        Next
        Assert.True(New clsDPProjectDataTable(raw, Nothing).IsValid)
        Dim experiment As New clsDPExperiment(project.ID, 0, 0, Nothing)
        Assert.True(experiment.IsValid AndAlso experiment.ID > 0)
        Dim inputs As List(Of clsDPExperimentColumn) = g_DBAccess.GetDataTable(clsDPExperimentColumn.QueryStringForExperimentID(experiment.ID), Nothing).Rows.Cast(Of DataRow)() _
            .Select(Function(r) Database_ExperimentColumnForID(CInt(r("ID")), Nothing)).OrderBy(Function(c) c.ColumnName).ToList()
        Assert.Equal({"A", "B"}, inputs.Select(Function(c) c.ColumnName).ToArray())
        Dim sum As clsDPProcessingDefinition = Database_ProcessingDefinitionForInternalID(clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal, clsDPProcessingDefinition.InternalProcessingEnum.Sum, Nothing)
        ' A Sum task over the two inputs, with no other columns.
        Dim task As New clsDPTask(experiment, project.ID, sum, Nothing, inputs, New List(Of clsDPExperimentColumn), Nothing, 0, clsDPTask.SpecialCaseTypeEnum.None, True, Nothing)
        ' Stored as the experiment's task expansion stores it: task, columns, parameters, work units.
        Dim added As Integer = 0
        ' added reports how many variations were stored; exactly 1 means this task was new and
        ' stored once.
        Assert.True(task.Storage_AddIfUniqueVariation(added, Nothing))
        Assert.Equal(1, added)
        Dim outputTable As New clsDPProjectDataTable(project.ID, experiment.ID, task.ID, 0, "Generated_" & task.ID, clsDPProjectDataTable.UsageTypeEnum.GeneratedData, Nothing)
        ' The output column is named "Sum_" and the task ID, sits in the generated table, and
        ' takes the IDs of A and B as its inputs.
        Dim output As New clsDPExperimentColumn(experiment.ID, outputTable.ID, "Sum_" & task.ID, "Sum", 1, task.ID, 0, inputs.Select(Function(c) CLng(c.ID)).ToList(), False, 0, Nothing)
        Assert.True(New clsDPTaskColumn(task.ID, output, clsDPTaskColumn.UsageTypeEnum.Output, 1, 0, False, Nothing).ID > 0)
        ' The model is built from the task as read back from the database, not from the object in
        ' memory.
        Dim model As New clsDPModel(Database_TaskForID(task.ID, Nothing), clsDPModel.ModelTypeEnum.Unset, 0, Nothing)
        Assert.True(model.IsValid AndAlso model.ID > 0)
        Return model
    End Function

    ''' <summary>
    ''' Returns every line as trimmed fields, with the header as the first entry; quoted fields are
    ''' unquoted by the parser.
    ''' </summary>
    Private Shared Function ReadCsv(fileName As String) As List(Of String())
        Dim rows As New List(Of String())
        Using parser As New FileIO.TextFieldParser(fileName)
            parser.SetDelimiters(",")
            parser.HasFieldsEnclosedInQuotes = True
            Do Until parser.EndOfData
                rows.Add(parser.ReadFields().Select(Function(v) v.Trim()).ToArray())
            Loop
        End Using
        Return rows
    End Function

    Private Shared Function Column(table As List(Of String()), name As String) As List(Of Double)
        ' Looks the name up in the header; if it is missing, the failure lists the header, and
        ' each data row's field is parsed with the invariant culture.
        Dim index As Integer = Array.IndexOf(table(0), name)
        Assert.True(index >= 0, "No column " & name & " in " & String.Join(",", table(0)))
        Return table.Skip(1).Select(Function(r) Double.Parse(r(index), Globalization.CultureInfo.InvariantCulture)).ToList()
    End Function

    ' The inspector that deployment copies (the program's deployment source folder), in its batch
    ' mode; returns its exit code.
    Private Shared Function RunInspector(arguments As String) As Integer
        ' The inspector from the deployment source folder is run under mono, its path quoted and
        ' the arguments added as given.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(DeploymentSourcePath(False), frmDPDeployProduction.DEPLOY_TESTPROGRAM) & """ " & arguments)
        info.UseShellExecute = False
        Using inspector As Process = Process.Start(info)
            ' The process gets two minutes to exit before the test fails.
            Assert.True(inspector.WaitForExit(120000), "Inspector did not finish.")
            Return inspector.ExitCode
        End Using
    End Function

    ' Inspectors running now; given a deployment folder, only those whose command line names it.
    Private Shared Function InspectorProcessIDs(Optional deploymentFolder As String = "") As HashSet(Of Integer)
        Dim result As New HashSet(Of Integer)
        ' Each numeric entry under /proc is a process ID; its cmdline names the program it runs.
        For Each folder As String In Directory.GetDirectories("/proc")
            Dim id As Integer
            If Integer.TryParse(Path.GetFileName(folder), id) Then
                Try
                    Dim commandLine As String = File.ReadAllText(Path.Combine(folder, "cmdline"))
                    ' With the default empty folder, Contains("") is always true, so every running
                    ' inspector is counted; a process that ends during the scan throws on the read
                    ' and is skipped.
                    If commandLine.Contains(frmDPDeployProduction.DEPLOY_TESTPROGRAM) AndAlso commandLine.Contains(deploymentFolder) Then result.Add(id)
                Catch
                End Try
            End If
        Next
        Return result
    End Function

    ' Invokes a handler that shows prompts, answering each (OK; Yes or No); returns their titles.
    Friend Shared Function ClickClosingPrompts(target As Object, handler As String, Optional answerYes As Boolean = True) As List(Of String)
        ' A Windows Forms timer ticks on the UI thread, and it does so while a modal prompt runs
        ' its own message loop, so it can answer the prompts the handler opens while the handler
        ' is still blocked.
        Dim titles As New List(Of String)
        Dim timer As New System.Windows.Forms.Timer()
        timer.Interval = 200
        AddHandler timer.Tick, Sub()
                                   ' The open forms are copied into a list first because closing a
                                   ' form changes Application.OpenForms while it is being
                                   ' iterated.
                                   For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If TypeOf form Is frmDPPromptOk Then
                                           ' An OK prompt is recorded as "title: message", which
                                           ' is why the deployment's result is checked with
                                           ' StartsWith.
                                           titles.Add(CType(form, frmDPPromptOk).lblTitle.Text & ": " & CType(form, frmDPPromptOk).rtbMessage.Text)
                                           form.Close()
                                       ElseIf TypeOf form Is frmDPPromptYesNo Then
                                           titles.Add(CType(form, frmDPPromptYesNo).lblTitle.Text)
                                           If answerYes Then CType(form, frmDPPromptYesNo).btnYes.PerformClick() Else CType(form, frmDPPromptYesNo).btnNo.PerformClick()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            Click(target, handler)
        Finally
            ' Stopped and disposed in Finally, so that a handler that throws does not leave the
            ' timer answering later prompts.
            timer.Stop()
            timer.Dispose()
        End Try
        Return titles
    End Function

    ''' <summary>
    ''' For s_Rows these are 3.5, 1.25 and 10.5.
    ''' </summary>
    Private Shared Function ExpectedSums() As List(Of Double)
        Dim result As New List(Of Double)
        For r As Integer = 0 To s_Rows.GetUpperBound(0)
            result.Add(s_Rows(r, 0) + s_Rows(r, 1))
        Next
        Return result
    End Function

    ' A .nid with two required inputs A and B and an output column "Model" = Sum(A, B), or, given
    ' a network (MLP_1) and its weight string, the network on A and B; written in the definition
    ' file format (checksum of the definition node, encrypted version key).
    Private Shared Function WriteSumNid(fileName As String, name As String, Optional network As clsDPProcessingDefinition = Nothing, Optional weights As String = "") As String
        Dim doc As New XmlDocument()
        Dim root As XmlNode = doc.CreateElement(clsDPProductionDefinition.XML_ROOTNODENAME)
        Dim model As XmlNode = XML_CreateNewNode(doc, clsDPProductionDefinition.XML_MODELNODENAME)
        XML_SetValue(doc, model, "DefinitionVersion", 1L)
        XML_SetValue(doc, model, "Name", name)
        XML_SetValue(doc, model, "TemporalBufferSize", 0L)
        XML_SetValue(doc, model, "CreationDate", Now)
        XML_SetValue(doc, model, "WeightType", CLng(clsDPProductionDefinition.WeightTypeEnum.ProjectWeights))
        For index As Integer = 1 To 3
            Dim column As XmlNode = XML_CreateNewNode(doc, "Column")
            ' For the indexes 1 and 2 this gives "A" and "B" (the code of A plus 0 or 1); index 3
            ' is the output "Model".
            XML_SetValue(doc, column, "Name", If(index = 3, "Model", ChrW(AscW("A"c) + index - 1)))
            XML_SetValue(doc, column, "ValueType", "Double")
            XML_SetValue(doc, column, "ColumnIndex", CLng(index))
            If index = 3 AndAlso network IsNot Nothing Then
                XML_SetValue(doc, column, "ProcessingType", "Internal CSWDLL")
                XML_SetValue(doc, column, "InternalNetwork", "MLP_1")
                ' The library's file name and its encrypted password, joined by "|".
                XML_SetValue(doc, column, "DLLName", network.ProcessingFileName & "|" & Encrypt(network.ProcessingFilePassword, "PASSWORD"))
            ElseIf index = 3 Then
                XML_SetValue(doc, column, "ProcessingType", "Internal Function")
                XML_SetValue(doc, column, "InternalFunction", clsDPProcessingDefinition.InternalProcessingEnumString_BriefName(clsDPProcessingDefinition.InternalProcessingEnum.Sum))
            Else
                XML_SetValue(doc, column, "ProcessingType", "Unset")
            End If
            XML_SetValue(doc, column, "OutputNumber", 1L)
            XML_SetValue(doc, column, "NumberOfOutputs", 1L)
            XML_SetValue(doc, column, "TemporalLag", 0L)
            ' A and B are required source columns, so the data must supply them; the third column
            ' is the output.
            XML_SetValue(doc, column, "Usage", If(index = 3, "Output", "SourceColumn_Required"))
            If index = 3 Then
                ' The two inputs, 0 and 1, read the columns at indexes 1 and 2, that is A and B.
                For inputIndex As Integer = 0 To 1
                    Dim input As XmlNode = XML_CreateNewNode(doc, "Input")
                    XML_SetValue(doc, input, "InputIndex", CLng(inputIndex))
                    XML_SetValue(doc, input, "ColumnIndex", CLng(inputIndex + 1))
                    XML_AppendNode(column, input)
                Next
                If network IsNot Nothing Then
                    ' The network's parameters as a task gives them: one hidden layer of 3, no
                    ' memory layers, bias output, batch momentum.
                    For Each parameter As KeyValuePair(Of String, Double) In {
                            New KeyValuePair(Of String, Double)(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Count), 1),
                            New KeyValuePair(Of String, Double)(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Prefix) & "1", 3),
                            New KeyValuePair(Of String, Double)(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfTaps_Count), 0),
                            New KeyValuePair(Of String, Double)(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.OutputFunction), clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnum.Bias),
                            New KeyValuePair(Of String, Double)(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.LearningRule), clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Batch)}
                        Dim parameterNode As XmlNode = XML_CreateNewNode(doc, "Parameter")
                        XML_SetValue(doc, parameterNode, "Name", parameter.Key)
                        XML_SetValue(doc, parameterNode, "Value", parameter.Value)
                        XML_AppendNode(column, parameterNode)
                    Next
                    ' The weight string is written only for a network column.
                    XML_SetValue(doc, column, "WeightString", weights)
                End If
            End If
            XML_AppendNode(model, column)
        Next
        ' The checksum is taken over the definition node's text once all the columns are in it and
        ' before the key node is added, so any later change to that text (as in the altered-file
        ' test) no longer matches it.
        Dim checkSum As Integer = ChecksumForString(model.InnerText)
        XML_AppendNode(root, model)
        Dim key As XmlNode = XML_CreateNewNode(doc, clsDPProductionDefinition.XML_VERSIONKEYNODENAME)
        ' The key holds the checksum, the deployment level and the current time in the
        ' definition's date format, encrypted with a key string that begins with the same
        ' checksum.
        XML_SetValue(doc, key, clsDPProductionDefinition.XML_VERSIONKEYNODENAME,
                     Encrypt(checkSum & "|" & CInt(clsDPProductionDefinition.DeploymentLevelEnum.InfinityExport) & "|" & Now.ToString(clsDPProductionDefinition.XML_DATEFORMAT, Globalization.CultureInfo.InvariantCulture),
                             checkSum.ToString() & "VERSION-KEY-MASK-PLACEHOLDER"))
        XML_AppendNode(root, key)
        doc.AppendChild(root)
        doc.Save(fileName)
        Return fileName
    End Function

    ' The definition import (ctlDPPanel_MainDashboard.ImportProductionDefinition): the definition file
    ' becomes a production definition in the database.
    Private Shared Function ImportSumDefinition(name As String, Optional network As clsDPProcessingDefinition = Nothing, Optional weights As String = "") As clsDPProductionDefinition
        Dim errorMessage As String = ""
        ' The file goes into s_Work under the given name and is overwritten if it is already
        ' there; the loader stores it as a definition.
        Dim definition As New clsDPProductionDefinition(WriteSumNid(Path.Combine(s_Work, name & ".nid"), name, network, weights), Nothing, errorMessage)
        Assert.True(definition.IsValid, errorMessage)
        Return definition
    End Function

    ' Imported data with the columns A and B (the table import).
    Friend Shared Function ImportRows(name As String) As clsDPExternalDataSource
        ' The source's file path is recorded but never written by this helper; the rows come from
        ' the array below.
        Dim data As New clsDPExternalDataSource(name, clsDPExternalDataSource.ExternalDataSourceTypeEnum.LocalFile, Path.Combine(s_Work, name & ".csv"), Environment.MachineName, Nothing)
        ' The column list is set directly: two float columns, A and B.
        data.m_ColumnList = New List(Of clsDPExternalDataSource.Import_Column)
        For Each columnName As String In {"A", "B"}
            Dim column As New clsDPExternalDataSource.Import_Column()
            column.m_Name = columnName
            column.m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
            data.m_ColumnList.Add(column)
        Next
        data.SetExcelFileParsing(False, 0, 0)
        ' A 3-by-2 array of objects, shaped by the bounds of s_Rows, holding the same values.
        Dim values(s_Rows.GetUpperBound(0), 1) As Object
        For r As Integer = 0 To s_Rows.GetUpperBound(0)
            values(r, 0) = s_Rows(r, 0) : values(r, 1) = s_Rows(r, 1)
        Next
        Dim errorMessage As String = ""
        Assert.True(Database_ImportData_CreateTable(data, False, Nothing, errorMessage), errorMessage)
        Assert.True(Database_ImportData_ImportArrayToTable(data, values, Nothing, Nothing, 0.0, errorMessage), errorMessage)
        ' The state is set to DataAvailable only after the table has been created and filled.
        Assert.True(data.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.DataAvailable, Nothing))
        Return data
    End Function

    Private Shared Sub SetField(target As Object, name As String, value As Object)
        ' The field must be declared on the object's own runtime type: for a private field of a
        ' base class, GetField returns Nothing and SetValue throws.
        target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(target, value)
    End Sub

    ' A run as the user does it: the run panel opened for the definition (Run on the home screen's
    ' production list) after the data's import, which leaves the data selected; the highlighted row
    ' is the data loaded; the data's row clicked unless it is highlighted already, "Run Data"
    ' pressed; after the production thread the panel's timer shows the output grid. Returns the
    ' output column "Model" (or the one named) of the output table in row order.
    Private Shared Function RunThroughPanel(definition As clsDPProductionDefinition, data As clsDPExternalDataSource, Optional outputColumn As String = "Model") As List(Of Double)
        Dim main As frmDPMain = BehindTheGate.OpenMainForm()
        ' Both IDs are set before ChangeDisplay, so the run panel opens for this definition and
        ' this data.
        main.CurrentProductionDefinitionID = definition.ID
        main.CurrentExternalDataSourceID = data.ID
        Dim message As String = ""
        Assert.True(main.ChangeDisplay(ctlDPPanel.PanelTypeEnum.RunProduction, 0, 0, 0, message), message)
        Dim panel As ctlDPPanel_RunProduction = CType(CType(Field(main, "m_Panel"), ctlDPPanel())(ctlDPPanel.PanelTypeEnum.RunProduction), ctlDPPanel_RunProduction)
        ' On opening, the group's caption names whichever data row is highlighted.
        Assert.Equal("Selected Data: " & CStr(panel.dgvExternalData.SelectedRows(0).Cells("Name").Value), panel.grpProductionData.Text)
        Dim row As DataGridViewRow = panel.dgvExternalData.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ID").Value) = data.ID)
        ' Moving the current cell onto the data's row stands for the click that selects it.
        If Not row.Selected Then panel.dgvExternalData.CurrentCell = row.Cells(1)
        Assert.Equal("Selected Data: " & data.DisplayName, panel.grpProductionData.Text)
        ' The run button acts only once the panel's state shows valid data selected.
        Assert.Equal("ValidDataSelected", Field(panel, "m_ProductionState").ToString())
        Click(panel, "btnProductionAction_Click")
        Dim controller As clsDPThreadController = CType(Field(panel, "m_ThreadController_RunProduction"), clsDPThreadController)
        Dim deadline As Date = Now.AddSeconds(60)
        ' Waits up to 60 seconds, checking every 100 ms, for the production thread's controller to
        ' be free; the state must then be RunCompleted.
        Do While controller.IsInUse AndAlso Now < deadline
            Thread.Sleep(100)
        Loop
        Assert.Equal("RunCompleted", Field(panel, "m_ProductionState").ToString())
        ' HandleTimer is called directly twice instead of waiting for the panel's timer;
        ' afterwards the action button must read "Export Data" and the grid must show three rows
        ' besides the new-row line.
        panel.HandleTimer(Nothing)
        panel.HandleTimer(Nothing)
        Assert.Equal("Export Data", panel.btnProductionAction.Text)
        Assert.Equal(s_Rows.GetLength(0), panel.dgvOutputData.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow))
        Return OutputValues(definition, data, outputColumn)
    End Function

    Private Shared Function OutputValues(definition As clsDPProductionDefinition, data As clsDPExternalDataSource, outputColumn As String) As List(Of Double)
        Dim result As New List(Of Double)
        ' The output query for this data source is read through a read-only, no-lock wrapper.
        Dim wrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(definition.OutputQuery(data.ID, True, False, Nothing), Nothing, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
        Assert.NotNull(wrapper)
        Do Until wrapper.EOF
            ' Values are read in the query's row order, which the tests compare position by
            ' position.
            result.Add(CDbl(wrapper(outputColumn)))
            wrapper.MoveNext()
        Loop
        wrapper.Close()
        Return result
    End Function

#End Region

End Class
