' Projects and experiments behind the licence gate, in the order the engine joins them:
' data imported through the program's import functions, a project made on the Create Project
' panel, its data cleaned by the engine, an experiment made on the Create Experiment panel, then
' the engine's heartbeat (Engine_DoProcessingOnTimer, as tmrMain_Tick calls it) routes the data,
' generates tasks, runs work units, evolves and garbage-collects. The flow runs once per test run
' (ExperimentFlow); each test checks what its job left in the database.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports SELTEDOR.DimensionReduction

''' <summary>
''' One xUnit class fixture that drives the whole program once, through its panels and engine, and
''' keeps in its properties what each step left behind for the tests to check.
''' </summary>
Public Class ExperimentFlow
    Implements IDisposable

    ''' <summary>
    ''' The main form, from BehindTheGate.OpenMainForm; every panel the flow drives is taken from
    ''' its m_Panel array.
    ''' </summary>
    Friend ReadOnly Property Form As frmDPMain
    ''' <summary>
    ''' The imported data source; both projects are made from it.
    ''' </summary>
    Friend ReadOnly Property DataSource As clsDPExternalDataSource
    Public ReadOnly Property ProjectID As Integer
    ''' <summary>
    ''' Read right after Create is clicked, before any heartbeat, so it shows what the panel alone
    ''' leaves; the test accepts Submitted or any later state.
    ''' </summary>
    Friend ReadOnly Property ProjectStateAfterCreate As clsDPProject.ProjectStateEnum
    Friend ReadOnly Property ProjectStateAfterCleaning As clsDPProject.ProjectStateEnum
    Public ReadOnly Property ExperimentID As Integer
    ''' <summary>
    ''' Read right after the experiment's Create click and before the engine's heartbeat, so the
    ''' test accepts PendingRouting or any later state.
    ''' </summary>
    Friend ReadOnly Property ExperimentStateAfterCreate As clsDPExperiment.ExperimentStateEnum
    ''' <summary>
    ''' Read back from the experiment object after the combo box is set, so it shows whether the
    ''' panel handed the chosen level on.
    ''' </summary>
    Friend ReadOnly Property PreprocessingLevel As clsDPExperiment.PreprocessingLevelEnum
    ''' <summary>Messages of earlier runs have IDs up to this.</summary>
    Public ReadOnly Property FirstMessageID As Long
    ''' <summary>
    ''' Filled by the prompt closer's Tick: each modal form's type name, then its texts joined by "
    ''' | ".
    ''' </summary>
    Public ReadOnly Property Prompts As New List(Of String)
    ''' <summary>What the database held at each step, by name.</summary>
    Public ReadOnly Property Counts As New Dictionary(Of String, Long)
    ''' <summary>
    ''' The model the experiment dashboard's model subpanel held right after the engine's first
    ''' jobs; it stays fixed while the subpanel may move on to newer models.
    ''' </summary>
    Friend ReadOnly Property ShownModel As clsDPModel
    ''' <summary>
    ''' Cell texts of the first and last rows of the model outputs grid, read column by column
    ''' through the grid's CellValueNeeded handler.
    ''' </summary>
    Public ReadOnly Property OutputValues As New List(Of String)
    ''' <summary>The Name cells of View Columns, opened from the project dashboard, then from the experiment dashboard, and any thread exception.</summary>
    Public ReadOnly Property ColumnsShown As New List(Of String)
    ''' <summary>What the experiment dashboard showed for the first experiment, the second one made from the project dashboard, then the first again, with any thread exception and "Failed in" message.</summary>
    Public ReadOnly Property SwitchSeen As New List(Of String)
    ''' <summary>What the project dashboard's Experiments grid listed for the first project, a second one, then the first again, with any "Failed in" message.</summary>
    Public ReadOnly Property ProjectSwitchSeen As New List(Of String)
    ''' <summary>
    ''' Left empty unless the halt step reaches it.
    ''' </summary>
    Public ReadOnly Property HaltedReason As String = ""
    ''' <summary>
    ''' The experiment's ActionDescription(True), read after the halt step; the test checks it lacks
    ''' "currently".
    ''' </summary>
    Public ReadOnly Property HaltConditions As String = ""
    ''' <summary>What the SMTP sink on 127.0.0.1 received while the experiment ran.</summary>
    Public ReadOnly Property Mail As String = ""
    ''' <summary>What the modelling program's stand-in received from the model subpanel, then from the main dashboard.</summary>
    Public ReadOnly Property Receipts As New List(Of String)

    ''' <summary>
    ''' Rows of generated data; the cleaning test expects the clean table to hold exactly this many
    ''' (300).
    ''' </summary>
    Private Const ROWS As Integer = 300
    ''' <summary>
    ''' The longest the first heartbeat waits for ten scored models.
    ''' </summary>
    Private Const HEARTBEAT_SECONDS As Integer = 120
    ''' <summary>
    ''' Polls four times a second for modal prompts, so that no prompt blocks a step; started in the
    ''' constructor and stopped in Dispose.
    ''' </summary>
    Private WithEvents m_PromptCloser As New System.Windows.Forms.Timer With {.Interval = 250}

    ''' <summary>
    ''' The steps must run in this order: each one reads IDs, panels or database rows that the steps
    ''' before it made.
    ''' </summary>
    Public Sub New()
        BehindTheGate.Open()
        Form = BehindTheGate.OpenMainForm()
        m_PromptCloser.Start()
        Try
            ' MAX(ID) of Messages before anything runs; Math.Max turns any negative result of
            ' Count into 0, so the "ID >" filters the tests use still cover every message of this
            ' run.
            FirstMessageID = Math.Max(0, Count("SELECT MAX(ID) FROM Messages"))
            ' Processing runs, as after the user answers "Start Processing?" with Yes.
            Engine_Resume()

            ' Now.Ticks makes each run's display name differ from earlier runs' names in the same
            ' database.
            DataSource = ImportData("Project data " & Now.Ticks)

            ' Notifications go to a sink on this machine (the settings panel's UpdateNotificationSettings);
            ' an experiment takes the default address when it is made.
            Dim sink As New SmtpSink()
            ' The settings are captured here and written back at the end of the flow.
            Dim computer As clsDPComputer = MyComputerRecord
            ' Seven values, in the order UpdateNotificationSettings takes them, so the restore at
            ' the end passes them back by index.
            Dim previous() As Object = {computer.Notification_DefaultEmail, computer.Notification_FromEmail, computer.Notification_SMTPHostName, computer.Notification_SMTPPort, computer.Notification_SMTPRequiresAuth, computer.Notification_SMTPLoginName, computer.Notification_SMTPPassword}
            ' The sink's port was chosen by the system when its listener started, so the settings
            ' point at whatever port is free on this run.
            Assert.True(computer.UpdateNotificationSettings("analyst@test.example", "selraDor@test.example", "127.0.0.1", sink.Port, False, "", ""))

            ' The Create Project panel, data selected, statistics, desired column, Create.
            ' The imported data is the current one, as the Import Data panel leaves it, so the panel's grid highlights it.
            Form.CurrentExternalDataSourceID = DataSource.ID
            ' The last argument is True here and at the second project's Create Project.
            Assert.True(Form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.CreateProject, 0, 0, 0, "", True))
            ' Panel indexes the form's panel array by the panel type's value, so this is the same
            ' panel object ChangeDisplay just showed.
            Dim projectPanel As ctlDPPanel_CreateProject = CType(Panel(ctlDPPanel.PanelTypeEnum.CreateProject), ctlDPPanel_CreateProject)
            Assert.True(projectPanel.HandleNewDataSelection(DataSource.ID))
            ' HandleTimer runs first in each check, so the panel's timer work moves on while the
            ' flow waits for m_State to reach 5, for at most 60 seconds.
            Pump(60, Function() projectPanel.HandleTimer() AndAlso CInt(Field(projectPanel, "m_State")) >= 5)
            ' The "Data Settings and Analysis" tab, in the shown window, lists the project's columns.
            BehindTheGate.WithMainFormShown(Form, Sub()
                                                      projectPanel.tctCreateProject.SelectedTab = projectPanel.tabCreateProjectData
                                                      ' Each check runs HandleTimer before it reads the
                                                      ' row count, for up to 10 seconds.
                                                      Pump(10, Function() projectPanel.HandleTimer() AndAlso projectPanel.dgvProjectColumns.RowCount > 0)
                                                      ' Five expected: X1 to X4 and Y, the columns
                                                      ' ImportData makes.
                                                      Counts("ProjectColumnsShown") = projectPanel.dgvProjectColumns.RowCount
                                                  End Sub)
            ' Y is the generated 0/1 label, so the project gets one desired column.
            projectPanel.cboDesiredColumn.SelectedItem = "Y"
            ' AndAlso False keeps the condition false, so the wait only ends when Pump's time runs
            ' out, with HandleTimer called on each check.
            Pump(1, Function() projectPanel.HandleTimer() AndAlso False)
            ' The ID is taken from the panel's project object before Create is clicked; the Create
            ' click itself is checked by the states read afterwards.
            ProjectID = CType(Field(projectPanel, "m_Project"), clsDPProject).ID
            Click(projectPanel, "btnCreateProject_Click")
            ' Read from the database, not the panel, so it shows what Create stored.
            ProjectStateAfterCreate = Database_ProjectStateForProjectID(ProjectID)

            ' The heartbeat cleans the data.
            Heartbeat(60, Function() Database_ProjectStateForProjectID(ProjectID) >= clsDPProject.ProjectStateEnum.DataCleaned)
            ' Read again after the wait, so a timed-out wait shows up as an earlier state in the
            ' cleaning test.
            ProjectStateAfterCleaning = Database_ProjectStateForProjectID(ProjectID)

            ' The panel the project hands on to, Create.
            Dim experimentPanel As ctlDPPanel_CreateExperiment = CType(Panel(ctlDPPanel.PanelTypeEnum.CreateExperiment), ctlDPPanel_CreateExperiment)
            ' Waits, for up to 30 seconds, until the panel holds an experiment object; the ID and
            ' the preprocessing level are read from that object.
            Pump(30, Function() experimentPanel.HandleTimer() AndAlso Field(experimentPanel, "m_Experiment") IsNot Nothing)
            Dim experiment As clsDPExperiment = CType(Field(experimentPanel, "m_Experiment"), clsDPExperiment)
            ExperimentID = experiment.ID
            ' Models without preprocessing first, so that a short run reaches them.
            experimentPanel.cboPreprocessingLevel.SelectedValue = clsDPExperiment.PreprocessingLevelEnum.NoPreprocessing
            ' A one-second pump so that the combo box's selection reaches the experiment before it
            ' is read back.
            Pump(1, Function() False)
            PreprocessingLevel = experiment.PreprocessingLevel
            Click(experimentPanel, "btnCreateExperiment_Click")
            ' Read before any heartbeat, so routing has not run yet.
            ExperimentStateAfterCreate = Database_ExperimentStateForExperimentID(ExperimentID)

            ' The engine's background jobs.
            Heartbeat(HEARTBEAT_SECONDS, Function() Count("SELECT COUNT(*) FROM Models WHERE ExperimentID = " & ExperimentID & " AND ExperimentScore > 0") >= 10)
            ' Shared WHERE clause: "SELECT COUNT(*) FROM Tasks" & ofExperiment gives "... FROM
            ' Tasks WHERE ExperimentID = n", and the steps below append " AND ..." to it.
            Dim ofExperiment As String = " WHERE ExperimentID = " & ExperimentID
            Counts("Tasks") = Count("SELECT COUNT(*) FROM Tasks" & ofExperiment)
            ' Work units carry no ExperimentID here, so they are counted through their task's row.
            Counts("WorkUnits") = Count("SELECT COUNT(*) FROM WorkUnits INNER JOIN Tasks ON WorkUnits.TaskID = Tasks.ID" & ofExperiment)
            Counts("CompletedTasks") = Count("SELECT COUNT(*) FROM Tasks" & ofExperiment & " AND TaskState = " & CInt(clsDPTask.TaskStateEnum.Completed))
            ' A task with SourceTaskID above 0 was made from an earlier task, which is how the
            ' evolution test tells evolved tasks apart.
            Counts("EvolvedTasks") = Count("SELECT COUNT(*) FROM Tasks" & ofExperiment & " AND SourceTaskID > 0")
            Counts("ModelWeights") = Count("SELECT COUNT(*) FROM ModelWeights INNER JOIN Models ON ModelWeights.ModelID = Models.ID" & ofExperiment)
            Counts("ScoredModels") = Count("SELECT COUNT(*) FROM Models" & ofExperiment & " AND ExperimentScore > 0")
            Counts("ModelStatistics") = Count("SELECT COUNT(*) FROM ModelStatistics INNER JOIN Models ON ModelStatistics.ModelID = Models.ID" & ofExperiment)
            ' Not filtered by experiment: any neural potentials row in the database counts.
            Counts("NeuralPotentials") = Count("SELECT COUNT(*) FROM NeuralPotentials")
            ' The state is kept as a Long in Counts, so the tests compare against CLng of the
            ' enum.
            Counts("ExperimentState") = Database_ExperimentStateForExperimentID(ExperimentID)

            ' The experiment dashboard shows the best model in its model subpanel.
            Dim dashboard As ctlDPPanel = Panel(ctlDPPanel.PanelTypeEnum.ExperimentDashboard)
            ' Kept as Object: the subpanel is reached only through Field and Click, by member
            ' name.
            Dim modelPanel As Object = Field(dashboard, "m_Subpanel_Model")
            ' Waits, for up to 30 seconds of dashboard timer work, until the subpanel holds a
            ' model.
            Pump(30, Function() dashboard.HandleTimer() AndAlso Field(modelPanel, "m_Model") IsNot Nothing)
            ShownModel = CType(Field(modelPanel, "m_Model"), clsDPModel)
            ' The confusion matrix the subpanel's grid shows for its data set, beside the model's own counts.
            If ShownModel IsNot Nothing Then
                ' Its Model Inputs list shows the model's inputs.
                Counts("ModelInputs") = ShownModel.Inputs.Count
                ' The Model Inputs ListView's item count; the test expects one item per model
                ' input.
                Counts("ModelInputsShown") = CType(Field(modelPanel, "lvInputs"), ListView).Items.Count
                ' The data set the subpanel's grid currently shows; the matrix total below is
                ' taken for this same set.
                Dim shownSet As clsDPDataAllocation.DataAllocationSetEnum = CType(Field(modelPanel, "m_DataAllocationSet"), clsDPDataAllocation.DataAllocationSetEnum)
                Dim grid As DataGridView = CType(Field(modelPanel, "dgvConfusionMatrix"), DataGridView)
                Counts("ConfusionMatrixClasses") = ShownModel.NumberOfClasses
                Counts("ConfusionMatrixColumns") = grid.ColumnCount
                ' Sums every count cell: column 0 of each row is skipped and columns 1 to
                ' ColumnCount - 1 are added. For two classes and three columns, each row gives two
                ' cells, so two rows give four counts; Math.Max keeps the range empty when the
                ' grid has no columns.
                Counts("ConfusionMatrixShown") = grid.Rows.Cast(Of DataGridViewRow).Sum(Function(r) Enumerable.Range(1, Math.Max(0, grid.ColumnCount - 1)).Sum(Function(c) CLng(r.Cells(c).Value)))
                ' Class indexes 0 to NumberOfClasses - 1, used as both the desired and the result
                ' index of the model's matrix.
                Dim classes As IEnumerable(Of Integer) = Enumerable.Range(0, ShownModel.NumberOfClasses)
                ' Adds every cell of the model's own confusion matrix for one data set: for two
                ' classes, cells (0,0), (0,1), (1,0) and (1,1).
                Dim total As Func(Of clsDPDataAllocation.DataAllocationSetEnum, Long) = Function(dataSet) classes.Sum(Function(d) classes.Sum(Function(r) CLng(ShownModel.Statistics_ConfusionMatrix(dataSet, d, r))))
                ' Compared in the test with the grid's sum, so the grid must show the same counts
                ' as the model for the set it shows.
                Counts("ConfusionMatrixTotal") = total(shownSet)
                ' Its View Data button opens the model's outputs on the Testing set; the virtual
                ' grid's cells are read through the panel's own CellValueNeeded handler.
                Counts("TestingRows") = total(clsDPDataAllocation.DataAllocationSetEnum.Testing)
                ' View Data opens the ViewOutputs panel, which is taken from the form's panel
                ' array next.
                Click(modelPanel, "btnViewData_Click")
                Dim outputs As ctlDPPanel_ViewOutputs = CType(Panel(ctlDPPanel.PanelTypeEnum.ViewOutputs), ctlDPPanel_ViewOutputs)
                ' In a virtual grid the row count is set by the panel, so it can be compared with
                ' TestingRows without reading any cell.
                Counts("OutputRows") = outputs.dgvOutputValues.RowCount
                Counts("OutputsConfusionMatrixColumns") = outputs.dgvConfusionMatrix.ColumnCount
                ' Only the first and the last rows are read, each one column by column.
                For Each row As Integer In {0, outputs.dgvOutputValues.RowCount - 1}
                    For column As Integer = 0 To outputs.dgvOutputValues.ColumnCount - 1
                        Dim cell As New DataGridViewCellValueEventArgs(column, row)
                        ' The handler is private, so it is found by name through reflection and
                        ' given the grid as the sender; it fills cell.Value, which is read right
                        ' after.
                        outputs.GetType().GetMethod("dgvOutputValues_CellValueNeeded", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(outputs, {outputs.dgvOutputValues, cell})
                        OutputValues.Add(CStr(cell.Value))
                    Next
                Next
                ' Closing the outputs view before the next step.
                Click(outputs, "btnClose_Click")
            End If

            ' View Raw Inputs of the project dashboard, Close, then of the experiment dashboard, in the shown window;
            ' an exception while it paints is kept, as frmDPMain_Load's handler would log it.
            Dim onThreadException As ThreadExceptionEventHandler = Sub(sender, e) ColumnsShown.Add("Thread exception: " & e.Exception.Message)
            AddHandler Application.ThreadException, onThreadException
            BehindTheGate.WithMainFormShown(Form, Sub()
                                                      ' The project dashboard first, then the experiment
                                                      ' dashboard, so ColumnsShown gets two entries in
                                                      ' that order.
                                                      For Each context As ctlDPPanel.PanelTypeEnum In {ctlDPPanel.PanelTypeEnum.ProjectDashboard, ctlDPPanel.PanelTypeEnum.ExperimentDashboard}
                                                          ' Only the experiment dashboard takes the experiment
                                                          ' ID; the project dashboard gets 0 in its place.
                                                          Assert.True(Form.ChangeDisplay(context, ProjectID, If(context = ctlDPPanel.PanelTypeEnum.ExperimentDashboard, ExperimentID, 0)))
                                                          Click(Panel(context), "btnViewRawInputs_Click")
                                                          Dim view As ctlDPPanel_ViewColumns = CType(Panel(ctlDPPanel.PanelTypeEnum.ViewColumns), ctlDPPanel_ViewColumns)
                                                          ' The condition is never true, so the pump lasts its
                                                          ' whole span before the Name cells are read.
                                                          Pump(1, Function() False)
                                                          ' Without a Name column an empty string is kept,
                                                          ' since reading Cells("Name") would throw; the test
                                                          ' then sees "" instead of the column list.
                                                          ColumnsShown.Add(If(view.dgvColumns.Columns.Contains("Name"), String.Join(",", view.dgvColumns.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Name").Value))), ""))
                                                          ' The view is closed before the next dashboard opens
                                                          ' its own.
                                                          Click(view, "btnClose_Click")
                                                      Next
                                                  End Sub)
            RemoveHandler Application.ThreadException, onThreadException

            ' "Search Tree" of the Models tab's menu for a model of an evolved task, in the shown window;
            ' the tree update finds its task below a base task.
            Dim locateMessageID As Long = Count("SELECT MAX(ID) FROM Messages")
            ' MIN picks the lowest model ID among models whose task has a source task, that is, a
            ' model of an evolved task.
            Counts("LocatedModel") = Count("SELECT MIN(Models.ID) FROM Models INNER JOIN Tasks ON Models.TaskID = Tasks.ID WHERE Models.ExperimentID = " & ExperimentID & " AND Tasks.SourceTaskID > 0")
            BehindTheGate.WithMainFormShown(Form, Sub()
                                                      Assert.True(Form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.ExperimentDashboard, ProjectID, ExperimentID))
                                                      ' The private m_ContextMenuID is declared on
                                                      ' ctlDPPanel_ExperimentDashboard, so its field is
                                                      ' looked up on that type; setting it stands in for
                                                      ' the right-click that would pick the model the menu
                                                      ' acts on.
                                                      GetType(ctlDPPanel_ExperimentDashboard).GetField("m_ContextMenuID", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(dashboard, CInt(Counts("LocatedModel")))
                                                      Dim tabs As TabControl = CType(Field(dashboard, "tctExperimentTabs"), TabControl)
                                                      ' The selected tab is noted so it can be put back
                                                      ' once the search is done.
                                                      Dim shownTab As Integer = tabs.SelectedIndex
                                                      Click(dashboard, "mnuModelsTab_SearchTree_Click")
                                                      ' Done once the search tree has a selected node, or
                                                      ' after 30 seconds.
                                                      Pump(30, Function() dashboard.HandleTimer() AndAlso CType(Field(dashboard, "tvSearchTree"), TreeView).SelectedNode IsNot Nothing)
                                                      ' Puts back the tab that was shown before Search
                                                      ' Tree switched tabs, so the later steps start from
                                                      ' the same tab.
                                                      tabs.SelectedIndex = shownTab
                                                  End Sub)
            ' Counts only messages logged after locateMessageID; the test expects none with
            ' "Locate ID not found".
            Counts("LocateWalkBacks") = Count("SELECT COUNT(*) FROM Messages WHERE ID > " & locateMessageID & " AND [Text] LIKE '%Locate ID not found%'")

            ' Pause and resume the experiment from its dashboard.
            Click(dashboard, "btnPausePlay_Click")
            Counts("StateAfterPause") = Database_ExperimentStateForExperimentID(ExperimentID)
            Click(dashboard, "btnPausePlay_Click")
            Counts("StateAfterResume") = Database_ExperimentStateForExperimentID(ExperimentID)

            ' The model on the production list, "Open Model in ..." of the model subpanel and of the
            ' main dashboard's production list, with the modelling program registered; its stand-in writes
            ' what it received beside each breadboard copy.
            ' The subpanel follows the best model as the timer runs, so it may show a newer one than ShownModel by now.
            Dim model As clsDPModel = CType(Field(modelPanel, "m_Model"), clsDPModel)
            If model IsNot Nothing Then
                ' True when the subpanel shows the SetAside set; the production definition is
                ' made, read and deleted for that same flag.
                Dim setAside As Boolean = CType(Field(modelPanel, "m_DataAllocationSet"), clsDPDataAllocation.DataAllocationSetEnum) = clsDPDataAllocation.DataAllocationSetEnum.SetAside
                ' The body runs while the modelling program is registered, with "7005" given to
                ' the helper.
                SettingsAdminTests.WithModellingProgramRegistered("7005",
                    Sub()
                        ' If no production definition can be made, both Open Model steps are
                        ' skipped and Receipts stays empty.
                        If Not model.CreateProductionDefinition(setAside) Then Return
                        Dim definition As clsDPProductionDefinition = model.ProductionDefinition(setAside)
                        Dim main As ctlDPPanel = Panel(ctlDPPanel.PanelTypeEnum.MainDashboard)
                        ' The main dashboard's private selection is set directly, as if the
                        ' definition's row had been picked in its production list.
                        GetType(ctlDPPanel_MainDashboard).GetField("m_SelectedProductionDefinition", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(main, definition)
                        Dim openModel As Func(Of Object, String, String, String) =
                            Function(target, handler, folder)
                                ' For the subpanel the folder is the definition's name, so the
                                ' receipt is
                                ' Folder_BreadboardTarget()\<name>\<name>.nsb.received.txt; for
                                ' the main dashboard the folder is "", and Path.Combine leaves the
                                ' receipt directly in the target folder.
                                Dim receipt As String = Path.Combine(Folder_BreadboardTarget(), folder, definition.Name & ".nsb.received.txt")
                                ' Any receipt left from an earlier run is removed first, so only a
                                ' receipt written by this click is read.
                                File.Delete(receipt)
                                Click(target, handler)
                                ' What WaitForFile gives back for the receipt becomes the receipt
                                ' text the test checks for its Breadboard, data set and Weights
                                ' lines.
                                Return SettingsAdminTests.WaitForFile(receipt, "Weights:", 20)
                            End Function
                        ' The subpanel first, then the main dashboard, so Receipts holds two
                        ' entries in that order.
                        Receipts.Add(openModel(modelPanel, "mitNeuroSolutions_Click", definition.Name))
                        Receipts.Add(openModel(main, "mitOpenInNeuroSolutions_Click", ""))
                        ' The definition made for this step is removed again.
                        model.Storage_DeleteProductionDefinition(setAside)
                    End Sub)
            End If

            ' With a Best Models row selected, a second experiment made from the project dashboard
            ' opens its own dashboard, then the first's lists its best models again, in the shown window.
            Dim lastMessageID As Long = Count("SELECT MAX(ID) FROM Messages")
            ' As with View Columns, an exception on the UI thread while the window is shown is
            ' kept in SwitchSeen.
            Dim onSwitchException As ThreadExceptionEventHandler = Sub(sender, e) SwitchSeen.Add("Thread exception: " & e.Exception.Message)
            AddHandler Application.ThreadException, onSwitchException
            BehindTheGate.WithMainFormShown(Form, Sub()
                                                      Dim bestModels As DataGridView = CType(Field(dashboard, "dgvOverviewModels"), DataGridView)
                                                      ' look pumps the dashboard for three seconds, then
                                                      ' sums up what it shows as "models N, of others M,
                                                      ' selected of others S, status T". M counts grid IDs
                                                      ' that belong to other experiments and S is 1 when
                                                      ' the subpanel's model belongs to another
                                                      ' experiment; with five rows of this experiment and
                                                      ' its own model selected, it gives "models 5, of
                                                      ' others 0, selected of others 0, status ...".
                                                      Dim look As Func(Of Integer, String) =
                                                          Function(experimentID)
                                                              Pump(3, Function() dashboard.HandleTimer() AndAlso False)
                                                              Dim shown As clsDPModel = CType(Field(modelPanel, "m_Model"), clsDPModel)
                                                              Return "models " & bestModels.RowCount & ", of others " & Count("SELECT COUNT(*) FROM Models WHERE ExperimentID <> " & experimentID & " AND ID IN (" & ShownIDs(bestModels) & ")") &
                                                                     ", selected of others " & If(shown IsNot Nothing AndAlso shown.ExperimentID <> experimentID, 1, 0) & ", status " & CType(Field(dashboard, "rtbExperimentStatus"), RichTextBox).Text
                                                          End Function
                                                      Form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.ExperimentDashboard, ProjectID, ExperimentID)
                                                      ' Waits, for up to 30 seconds, until the Best Models
                                                      ' grid lists at least one row.
                                                      Pump(30, Function() dashboard.HandleTimer() AndAlso bestModels.RowCount > 0)
                                                      ' The first Best Models row is selected through the
                                                      ' grid's wrapper, so that the switch starts with a
                                                      ' selection.
                                                      CType(Field(dashboard, "m_GridWrapper_OverviewModels"), clsDPDataGridViewWrapper).SelectRowIndex(0, True)
                                                      ' First entry: the first experiment with its
                                                      ' selection.
                                                      SwitchSeen.Add(look(ExperimentID))
                                                      Form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.ProjectDashboard, ProjectID)
                                                      ' Add Experiment on the project dashboard opens the
                                                      ' Create Experiment panel, which is taken from the
                                                      ' form's panel array.
                                                      Click(Panel(ctlDPPanel.PanelTypeEnum.ProjectDashboard), "btnAddExperiment_Click")
                                                      Dim second As ctlDPPanel_CreateExperiment = CType(Panel(ctlDPPanel.PanelTypeEnum.CreateExperiment), ctlDPPanel_CreateExperiment)
                                                      ' Waits, for up to 30 seconds, until the panel has
                                                      ' made an experiment object.
                                                      Pump(30, Function() second.HandleTimer() AndAlso Field(second, "m_Experiment") IsNot Nothing)
                                                      Dim secondID As Integer = CType(Field(second, "m_Experiment"), clsDPExperiment).ID
                                                      Click(second, "btnCreateExperiment_Click")
                                                      ' Second entry: the second experiment's own
                                                      ' dashboard.
                                                      SwitchSeen.Add(look(secondID))
                                                      ' Paused once processing, so that the first experiment's run keeps the engine.
                                                      Heartbeat(60, Function() Database_ExperimentStateForExperimentID(secondID) >= clsDPExperiment.ExperimentStateEnum.Processing)
                                                      Click(dashboard, "btnPausePlay_Click")
                                                      ' Going by way of the project dashboard makes the
                                                      ' first experiment's dashboard a fresh switch.
                                                      Form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.ProjectDashboard, ProjectID)
                                                      Form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.ExperimentDashboard, ProjectID, ExperimentID)
                                                      ' Third entry: the first experiment again.
                                                      SwitchSeen.Add(look(ExperimentID))
                                                  End Sub)
            RemoveHandler Application.ThreadException, onSwitchException
            ' Fourth entry; the test expects exactly these four, the last being "Failed in
            ' messages 0".
            SwitchSeen.Add(FailedInMessagesSince(lastMessageID))

            ' A second project made on the Create Project panel, opened from the main dashboard in the shown window
            ' while an Experiments row of the first project's dashboard is selected, then the first again.
            Form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.MainDashboard)
            Form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.CreateProject, 0, 0, 0, "", True)
            ' The same data source as the first project, so the second project has the same
            ' columns.
            Assert.True(projectPanel.HandleNewDataSelection(DataSource.ID))
            Pump(60, Function() projectPanel.HandleTimer() AndAlso CInt(Field(projectPanel, "m_State")) >= 5)
            projectPanel.cboDesiredColumn.SelectedItem = "Y"
            Pump(1, Function() projectPanel.HandleTimer() AndAlso False)
            ' The ID is read before Create is clicked, as for the first project.
            Dim otherProjectID As Integer = CType(Field(projectPanel, "m_Project"), clsDPProject).ID
            Click(projectPanel, "btnCreateProject_Click")
            ' Only messages logged after this ID are counted for the project switch.
            lastMessageID = Count("SELECT MAX(ID) FROM Messages")
            Dim onProjectSwitchException As ThreadExceptionEventHandler = Sub(sender, e) ProjectSwitchSeen.Add("Thread exception: " & e.Exception.Message)
            AddHandler Application.ThreadException, onProjectSwitchException
            BehindTheGate.WithMainFormShown(Form, Sub()
                                                      Dim projectDashboard As ctlDPPanel = Panel(ctlDPPanel.PanelTypeEnum.ProjectDashboard)
                                                      Dim experiments As DataGridView = CType(Field(projectDashboard, "dgvOverviewExperiments"), DataGridView)
                                                      ' The first project, the new one, then the first
                                                      ' again; each one is opened from the main dashboard.
                                                      For Each shownProjectID As Integer In {ProjectID, otherProjectID, ProjectID}
                                                          Form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.MainDashboard)
                                                          Form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.ProjectDashboard, shownProjectID)
                                                          ' The condition is never true, so the dashboard's
                                                          ' timer work runs for the whole three seconds before
                                                          ' its grid is read.
                                                          Pump(3, Function() projectDashboard.HandleTimer() AndAlso False)
                                                          ' ShownIDs always ends in 0, so the IN list is valid
                                                          ' even when the grid is empty; the test expects
                                                          ' "experiments 2, of others 0", then "experiments 0,
                                                          ' of others 0", then "experiments 2, of others 0".
                                                          ProjectSwitchSeen.Add("experiments " & experiments.RowCount & ", of others " & Count("SELECT COUNT(*) FROM Experiments WHERE ProjectID <> " & shownProjectID & " AND ID IN (" & ShownIDs(experiments) & ")"))
                                                          ' The first Experiments row is selected before the
                                                          ' next switch, and only if there is one, since the
                                                          ' new project lists none.
                                                          If experiments.RowCount > 0 Then CType(Field(projectDashboard, "m_GridWrapper_OverviewExperiments"), clsDPDataGridViewWrapper).SelectRowIndex(0, True)
                                                      Next
                                                  End Sub)
            RemoveHandler Application.ThreadException, onProjectSwitchException
            ProjectSwitchSeen.Add(FailedInMessagesSince(lastMessageID))

            ' With the earliest halt trigger, the engine's alert monitor (MonitorActions) halts the
            ' experiment once its best model is explored enough (a few minutes here: the input
            ' removals of the best model come last). The halt mails its reason to the experiment's address.
            Assert.True(Database_ExperimentForID(ExperimentID).SetHaltExperimentTriggerLevel(clsDPExperiment.TriggerLevelEnum.Early))
            ' Up to 480 seconds of heartbeats, ending as soon as the experiment is Halted.
            Heartbeat(480, Function() Database_ExperimentStateForExperimentID(ExperimentID) = clsDPExperiment.ExperimentStateEnum.Halted)
            Counts("StateAfterTrigger") = Database_ExperimentStateForExperimentID(ExperimentID)
            HaltConditions = Database_ExperimentForID(ExperimentID).ActionDescription(True)
            ' The test looks for "Early halt experiment level reached" in this text.
            HaltedReason = Database_ExperimentForID(ExperimentID).HaltReasonString()
            ' Waits for up to 20 seconds for a message and takes the whole SMTP dialogue, so its
            ' RCPT TO line and the reason are both in Mail.
            Mail = sink.WaitForMessages(20)

            ' Promote it from the subpanel's menu (the engine may have promoted it already); the
            ' engine then tests promoted models on the project data.
            If ShownModel IsNot Nothing AndAlso Count("SELECT PromotionState FROM Models WHERE ID = " & ShownModel.ID) = CInt(clsDPModel.PromotionStateEnum.NotPromoted) Then
                Click(modelPanel, "mitPromote_Click")
                ' 1 if the menu's click left the model ManuallyPromoted, otherwise 0.
                Counts("ManuallyPromoted") = Count("SELECT COUNT(*) FROM Models WHERE ID = " & ShownModel.ID & " AND PromotionState = " & CInt(clsDPModel.PromotionStateEnum.ManuallyPromoted))
            End If
            ' Any PromotionState numbered above NotPromoted counts as promoted, so both manual and
            ' engine promotions are included.
            Dim promoted As String = "SELECT COUNT(*) FROM Models" & ofExperiment & " AND PromotionState > " & CInt(clsDPModel.PromotionStateEnum.NotPromoted)
            ' The engine tests promoted models once the experiment has halted (or five minutes after
            ' the promotion).
            Heartbeat(120, Function() Count(promoted & " AND ProjectScore > 0") > 0)
            Counts("PromotedModels") = Count(promoted)
            ' The same count, limited to promoted models the engine has already scored on the
            ' project data.
            Counts("ProjectScoredModels") = Count(promoted & " AND ProjectScore > 0")

            ' Delete the experiment from its dashboard (both prompts answered Yes); the engine
            ' removes it row by row (about a minute here, after the run up to the halt trigger).
            Click(dashboard, "btnDeleteExperiment_Click")
            ' Read right after the click; the test expects Deleted, while the rows are still
            ' there.
            Counts("StateAfterDelete") = Database_ExperimentStateForExperimentID(ExperimentID)
            ' Up to 180 seconds of heartbeats, ending once the experiment's row is gone.
            Heartbeat(180, Function() Count("SELECT COUNT(*) FROM Experiments WHERE ID = " & ExperimentID) = 0)
            Counts("ExperimentsLeft") = Count("SELECT COUNT(*) FROM Experiments WHERE ID = " & ExperimentID)
            ' Tasks are counted after the experiment's row is gone; the test expects none left
            ' either.
            Counts("TasksLeft") = Count("SELECT COUNT(*) FROM Tasks" & ofExperiment)

            ' Stops the listener, which ends the sink's worker thread.
            sink.Dispose()
            ' Writes back the seven settings captured at the start, in the same order, CInt and
            ' CBool converting the port and the authentication flag.
            computer.UpdateNotificationSettings(CStr(previous(0)), CStr(previous(1)), CStr(previous(2)), CInt(previous(3)), CBool(previous(4)), CStr(previous(5)), CStr(previous(6)))
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Makes a data source the way the import functions do: an entry row, a table with five
    ''' non-sequential columns, the values, then a display name and the DataAvailable state.
    ''' </summary>
    Private Function ImportData(name As String) As clsDPExternalDataSource
        ' A fixed seed, so each run generates the same 300 rows.
        Dim generator As New System.Random(14)
        ' Indexes 0 to ROWS by 0 to 4; the loop below fills rows 1 to ROWS and leaves row 0 as
        ' Nothing.
        Dim values(ROWS, 4) As Object
        For row As Integer = 1 To ROWS
            Dim x1 As Double = generator.NextDouble(), x2 As Double = generator.NextDouble(), x3 As Double = generator.NextDouble(), x4 As Double = generator.NextDouble()
            values(row, 0) = x1 : values(row, 1) = x2 : values(row, 2) = x3 : values(row, 3) = x4
            ' Y is 1.0 when x1 + 0.5·x2 − 0.3·x3 plus up to 0.1 of noise is above 0.6, otherwise
            ' 0.0; for example 0.7 + 0.1 − 0.15 + 0.005 = 0.655 gives 1.0. The two values are why
            ' the tests expect two classes, and x4 plays no part in the label.
            values(row, 4) = If(x1 + 0.5 * x2 - 0.3 * x3 + 0.1 * generator.NextDouble() > 0.6, 1.0, 0.0)
        Next
        Dim entry As New clsDPExternalDataSource()
        ' The entry is given its first state before it is stored.
        entry.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.EntryCreated, Nothing)
        entry.SetImportingComputerName(FileSystem_GetComputerName(), Nothing)
        ' The entry is stored before its table is made.
        Assert.True(entry.Storage_Add(Nothing, ""))
        entry.m_ColumnList = New List(Of clsDPExternalDataSource.Import_Column)
        ' The column names match the five values of each row, in the same order, and Y is what the
        ' projects choose as their desired column.
        For Each columnName As String In {"X1", "X2", "X3", "X4", "Y"}
            entry.m_ColumnList.Add(New clsDPExternalDataSource.Import_Column With {.m_Name = columnName, .m_DataIsSequential = False})
        Next
        Dim message As String = ""
        ' The message filled in by the import call is the assertion's failure text.
        Assert.True(Database_ImportData_CreateTable(entry, False, Nothing, message), message)
        Assert.True(Database_ImportData_ImportArrayToTable(entry, values, Nothing, Nothing, 0, message), message)
        ' AndAlso stops at the first setter that fails, and that failure fails the assertion.
        Assert.True(entry.SetDisplayName(name) AndAlso entry.SetDataIsSequential(False) AndAlso
                    entry.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.DataAvailable))
        Return entry
    End Function

    Private Function Panel(type As ctlDPPanel.PanelTypeEnum) As ctlDPPanel
        ' Indexed by the panel type's value, so each type has one panel object, which stays the
        ' same across every ChangeDisplay.
        Return CType(Field(Form, "m_Panel"), ctlDPPanel())(type)
    End Function

    ''' <summary>What tmrMain_Tick does every second.</summary>
    Private Shared Sub Heartbeat(seconds As Integer, done As Func(Of Boolean))
        ' The deadline is fixed at the start, so a slow engine pass shortens the number of passes
        ' rather than lengthening the wait.
        Dim until As Date = Now.AddSeconds(seconds)
        ' done is checked before each pass, so no pass runs once the condition already holds; with
        ' 60 seconds, at most about 60 passes run, one per second.
        Do While Now < until AndAlso Not done()
            Engine_DoProcessingOnTimer()
            ' The condition is never true, so each pass is followed by a whole second of Pump.
            Pump(1, Function() False)
        Loop
    End Sub

    ' The prompt closer and the processing started here would act on the test classes after this one.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopped before it is disposed, so no Tick runs on a disposed timer.
        m_PromptCloser.Stop()
        m_PromptCloser.Dispose()
        ' Pausing the engine here undoes the processing started at the beginning of the flow.
        Engine_Pause()
    End Sub

    ' A prompt would wait for a user: its text is kept and it is answered Yes / OK.
    Private Sub m_PromptCloser_Tick(sender As Object, e As EventArgs) Handles m_PromptCloser.Tick
        ' ToList takes a snapshot, since setting DialogResult closes a modal form and changes
        ' Application.OpenForms while it is walked.
        For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
            If open.Modal Then
                ' Texts gathers the form's own text first, then its controls' texts.
                Prompts.Add(open.GetType().Name & ": " & String.Join(" | ", Texts(open)))
                ' A Yes/No prompt gets Yes and any other modal form gets OK; setting DialogResult
                ' closes the modal form.
                open.DialogResult = If(TypeOf open Is frmDPPromptYesNo, DialogResult.Yes, DialogResult.OK)
            End If
        Next
    End Sub

    Private Shared Function Texts(control As Control) As IEnumerable(Of String)
        ' Walks the control tree depth first, parent before children, and drops empty texts, so a
        ' label inside a panel inside the form follows the form's title.
        Return {control.Text}.Concat(control.Controls.Cast(Of Control).SelectMany(Function(c) Texts(c))).Where(Function(t) t <> "")
    End Function

    Friend Shared Function Count(sql As String) As Long
        ' The first value of the query as a Long, with -1 passed as the third argument; used both
        ' for COUNT(*) and for single column values.
        Return g_DBAccess.GetSingleValueAsLong(sql, Nothing, -1)
    End Function

    ''' <summary>The ID cells of a grid's rows and 0, for an IN list; only 0 while the grid has no ID column.</summary>
    Private Shared Function ShownIDs(grid As DataGridView) As String
        ' The Where tests the grid's columns, not the row, so either every row's ID is taken or
        ' none is; rows with IDs 7 and 9 give "7,9,0".
        Return String.Join(",", grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) grid.Columns.Contains("ID")).Select(Function(r) CStr(r.Cells("ID").Value)).Concat({"0"}))
    End Function

    Private Shared Function FailedInMessagesSince(messageID As Long) As String
        ' Counts every message logged after messageID whose text contains "Failed in".
        Return "Failed in messages " & Count("SELECT COUNT(*) FROM Messages WHERE ID > " & messageID & " AND [Text] LIKE '%Failed in%'")
    End Function

    ''' <summary>An SMTP sink on 127.0.0.1 that keeps the dialogue of every message it takes.</summary>
    Friend NotInheritable Class SmtpSink
        Implements IDisposable

        ''' <summary>
        ''' Port 0 lets the system pick a free loopback port, which Port reads back from the local
        ''' endpoint.
        ''' </summary>
        Private ReadOnly m_Listener As New TcpListener(IPAddress.Loopback, 0)
        Private ReadOnly m_Text As New Text.StringBuilder()
        ''' <summary>
        ''' Incremented by the worker thread with Interlocked and read by WaitForMessages on the
        ''' test's thread.
        ''' </summary>
        Private m_Messages As Integer

        Public Sub New()
            m_Listener.Start()
            ' A background thread, so a sink left open does not keep the test process alive.
            Dim worker As New Thread(AddressOf Serve) With {.IsBackground = True}
            worker.Start()
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return CType(m_Listener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Private Sub Serve()
            Try
                Do
                    ' One client at a time: a connection is served until it ends, then the next
                    ' one is accepted.
                    Using client As TcpClient = m_Listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream(),
                          reader As New StreamReader(stream), writer As New StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
                        ' The greeting an SMTP client waits for before its first command.
                        writer.WriteLine("220 sink")
                        Dim inData As Boolean = False
                        Do
                            Dim line As String = reader.ReadLine()
                            If line Is Nothing Then Exit Do
                            ' The lock guards the text against WaitForMessages reading it from the
                            ' other thread; every line, commands and message body alike, is kept.
                            SyncLock m_Text
                                m_Text.AppendLine(line)
                            End SyncLock
                            If inData Then
                                ' A line holding only "." ends a message's data: it is counted and
                                ' acknowledged.
                                If line = "." Then inData = False : Interlocked.Increment(m_Messages) : writer.WriteLine("250 queued")
                            ElseIf line.StartsWith("DATA") Then
                                ' After DATA every line is body until the lone "." line.
                                inData = True : writer.WriteLine("354 go on")
                            ElseIf line.StartsWith("QUIT") Then
                                ' QUIT ends this connection; the outer loop then waits for the
                                ' next client.
                                writer.WriteLine("221 bye") : Exit Do
                            Else
                                ' Any other command, such as HELO, MAIL FROM or RCPT TO, gets a
                                ' plain 250.
                                writer.WriteLine("250 ok")
                            End If
                        Loop
                    End Using
                Loop
            Catch ex As Exception
            End Try
        End Sub

        Public Function WaitForMessages(seconds As Integer) As String
            Dim until As Date = Now.AddSeconds(seconds)
            ' Ends as soon as one message has been counted or the time is up; DoEvents keeps the
            ' UI thread's messages moving while it waits.
            Do While m_Messages = 0 AndAlso Now < until
                Application.DoEvents()
                Thread.Sleep(50)
            Loop
            SyncLock m_Text
                ' The whole dialogue is returned, including the RCPT TO lines the halt test looks
                ' for.
                Return m_Text.ToString()
            End SyncLock
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Listener.Stop()
        End Sub
    End Class

End Class

''' <summary>
''' IClassFixture gives every test in the class the same ExperimentFlow, so the whole flow runs once
''' and each test only reads what it kept.
''' </summary>
Public Class ProjectExperimentTests
    Implements IClassFixture(Of ExperimentFlow)

    Private ReadOnly m_Flow As ExperimentFlow

    Public Sub New(flow As ExperimentFlow)
        m_Flow = flow
    End Sub

    <Fact>
    Public Sub ProjectIsCreatedFromImportedDataWithItsDesiredColumn()
        Assert.True(m_Flow.ProjectID > 0)
        Assert.True(m_Flow.ProjectStateAfterCreate >= clsDPProject.ProjectStateEnum.Submitted, m_Flow.ProjectStateAfterCreate.ToString())
        ' Exactly one column of the project's raw data table must be named Y and have the Desired
        ' usage.
        Assert.Equal(1L, ExperimentFlow.Count("SELECT COUNT(*) FROM ProjectColumns INNER JOIN ProjectDataTables ON ProjectColumns.ProjectDataTableID = ProjectDataTables.ID WHERE ProjectDataTables.ProjectID = " & m_Flow.ProjectID & " AND ProjectDataTables.Usage = " & CInt(clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw) & " AND ProjectColumns.Name = 'Y' AND ProjectColumns.Usage = " & CInt(clsDPProjectColumn.UsageTypeEnum.Desired)))
        ' A "Cannot Create" prompt would mean the panel refused the project.
        Assert.DoesNotContain(m_Flow.Prompts, Function(p) p.Contains("Cannot Create"))
        Assert.Equal(5L, m_Flow.Counts("ProjectColumnsShown"))
    End Sub

    <Fact>
    Public Sub EngineCleansTheProjectData()
        Assert.Equal(clsDPProject.ProjectStateEnum.DataCleaned, m_Flow.ProjectStateAfterCleaning)
        Dim clean As clsDPProjectDataTable = Database_ProjectDataTableForProjectID(m_Flow.ProjectID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Clean)
        Assert.NotNull(clean)
        ' 300 is ROWS: cleaning is expected to keep every generated row.
        Assert.Equal(300L, ExperimentFlow.Count("SELECT COUNT(*) FROM [" & clean.TableName & "]"))
    End Sub

    <Fact>
    Public Sub ExperimentIsCreatedAndItsDataRouted()
        Assert.True(m_Flow.ExperimentID > 0)
        Assert.True(m_Flow.ExperimentStateAfterCreate >= clsDPExperiment.ExperimentStateEnum.PendingRouting, m_Flow.ExperimentStateAfterCreate.ToString())
        ' Taken after the first heartbeat, by which point routing has run and the experiment is
        ' processing.
        Assert.Equal(CLng(clsDPExperiment.ExperimentStateEnum.Processing), m_Flow.Counts("ExperimentState"))
    End Sub

    <Fact>
    Public Sub PartialModelIndexReachesTheLastDesiredColumn()
        ' The project's second experiment stays; partial model indexes count its desired columns from 1.
        Dim experiment As clsDPExperiment = Database_ExperimentForID(CInt(ExperimentFlow.Count("SELECT MAX(ID) FROM Experiments WHERE ProjectID = " & m_Flow.ProjectID)))
        Dim desired As List(Of clsDPExperimentColumn) = experiment.Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.Desired)
        Assert.Equal(1, desired.Count)
        ' Index 1 stands for the one desired column; index 2 is past it, so 0 is expected.
        Assert.Equal(CInt(desired(0).ID), experiment.DesiredColumnIDForPartialModelIndex(1))
        Assert.Equal(0, experiment.DesiredColumnIDForPartialModelIndex(2))
    End Sub

    <Fact>
    Public Sub LeaveNOutRoutingPutsEachTestingBlockInOneSegment()
        ' The project's allocation is leave-N-out: one segment per testing-sized block of target rows in the
        ' project's routing table (made at cleaning, before the experiments' own).
        Dim allocation As clsDPDataAllocation = Database_ProjectForID(m_Flow.ProjectID).DataAllocation()
        Assert.Equal(clsDPDataAllocation.AllocationTypeEnum.LeaveNOut, allocation.AllocationType)
        Dim routing As clsDPProjectDataTable = Database_ProjectDataTableForProjectID(m_Flow.ProjectID, clsDPProjectDataTable.UsageTypeEnum.RoutingTable)
        ' Each distinct Segment value of the routing table is one segment, so there must be as
        ' many distinct values as the allocation's LeaveNOutSegments.
        Assert.Equal(CLng(allocation.LeaveNOutSegments), ExperimentFlow.Count("SELECT COUNT(DISTINCT Segment) FROM [" & routing.TableName & "]"))
    End Sub

    <Fact>
    Public Sub EngineGeneratesTasksWithWorkUnits()
        Assert.True(m_Flow.Counts("Tasks") > 0)
        Assert.True(m_Flow.Counts("WorkUnits") > 0)
    End Sub

    <Fact>
    Public Sub AutoInitializedParametersAreKnown()
        ' Target values, offsets, projection outputs and PNN smoothing are set from the data.
        Assert.Equal(0L, ExperimentFlow.Count("SELECT COUNT(*) FROM Messages WHERE ID > " & m_Flow.FirstMessageID & " AND [Text] LIKE '%Unknown auto-initialize parameter%'"))
    End Sub

    <Fact>
    Public Sub WorkUnitsTrainNeuralModelsThroughTheNetworkLibrary()
        Assert.Equal(clsDPExperiment.PreprocessingLevelEnum.NoPreprocessing, m_Flow.PreprocessingLevel)
        Assert.True(m_Flow.Counts("CompletedTasks") > 0)
        Assert.True(m_Flow.Counts("ModelWeights") > 0)
        ' No "parameter not found" message may have been logged during the run.
        Assert.Equal(0L, ExperimentFlow.Count("SELECT COUNT(*) FROM Messages WHERE ID > " & m_Flow.FirstMessageID & " AND [Text] LIKE '%parameter not found%'"))
    End Sub

    ' An input projection as a work unit fills it: sizes, then one training row per exemplar.
    Private Shared Function NewProjection(algorithm As ProjectionAlgorithmType, rows As Double()()) As clsJALDATIXInputProjection
        Dim projection As New clsJALDATIXInputProjection()
        projection.SetAlgorithmType(algorithm)
        projection.SetNumberOfInputs(rows(0).Length)
        projection.SetNumberOfExemplars(rows.Length)
        projection.SetNumberOfTransformedInputs(1)
        ' A one-element output array passed to each training call.
        Dim unused(0) As Double
        For i As Integer = 0 To rows.Length - 1
            Assert.Equal(ProjectionRC.Success, projection.FeedExemplar(rows(i), unused, i, True))
        Next
        Return projection
    End Function

    ''' <summary>
    ''' A controller that can be made already stopped, so Train sees a stop request before it
    ''' starts.
    ''' </summary>
    Private Class TestThreadController
        Inherits clsDPThreadController
        Public Sub New(stopped As Boolean)
            ' ThreadTypeEnum.Unknown, as this controller belongs to no engine thread.
            MyBase.New(ThreadTypeEnum.Unknown)
            If stopped Then RequestStop()
        End Sub
    End Class

    <Fact>
    Public Sub PrincipalComponentsTrainWithoutAProgressDelegate()
        ' Correlated inputs, so the eigenvectors take rotations: the first component lies along (1, 1).
        Dim projection As clsJALDATIXInputProjection = NewProjection(ProjectionAlgorithmType.PCA, {({1.0, 1.0}), ({-1.0, -1.0}), ({2.0, 2.0}), ({-2.0, -2.0}), ({0.1, -0.1}), ({-0.1, 0.1})})
        ' Nothing in place of the progress delegate.
        Assert.Equal(ProjectionRC.Success, projection.Train(New TestThreadController(False), Nothing))
        Dim output(0) As Double
        Assert.Equal(ProjectionRC.Success, projection.FeedExemplar({3.0, 3.0}, output, 0, False))
        Assert.Equal(3.0 * Math.Sqrt(2.0), Math.Abs(output(0)), 6)
    End Sub

    <Fact>
    Public Sub AProjectionWhoseRetrainingIsStoppedIsNoLongerTrained()
        Dim projection As clsJALDATIXInputProjection = NewProjection(ProjectionAlgorithmType.SOM, {({1.0, 0.0}), ({-1.0, 0.0}), ({0.0, 2.0}), ({0.0, -2.0})})
        ' A progress delegate that ignores the percentage and returns Nothing.
        Dim progress As clsDPWorkUnit.Delegate_UpdateSubProgress = Function(percent As Double) Nothing
        Dim output(0) As Double
        Assert.Equal(ProjectionRC.Success, projection.Train(New TestThreadController(False), progress))
        Assert.Equal(ProjectionRC.Success, projection.FeedExemplar({1.0, 0.0}, output, 0, False))

        ' The second controller is already stopped, so the retraining returns ThreadStopped.
        Assert.Equal(ProjectionRC.ThreadStopped, projection.Train(New TestThreadController(True), progress))
        Assert.False(projection.GetTrainedState())
        ' After the stopped retraining the projection is untrained, so feeding an exemplar for
        ' output returns IncorrectState, though the same call succeeded before.
        Assert.Equal(ProjectionRC.IncorrectState, projection.FeedExemplar({1.0, 0.0}, output, 0, False))
    End Sub

    <Fact>
    Public Sub ModelsGetScoresAndInputsGetPotentials()
        Assert.True(m_Flow.Counts("ScoredModels") > 0)
        Assert.True(m_Flow.Counts("ModelStatistics") > 0)
        ' Not limited to this experiment, since the flow counts every row of NeuralPotentials.
        Assert.True(m_Flow.Counts("NeuralPotentials") > 0)
    End Sub

    <Fact>
    Public Sub EngineEvolvesTasksFromFinishedOnes()
        ' Counted at the first heartbeat's end, so evolution must have begun within it.
        Assert.True(m_Flow.Counts("EvolvedTasks") > 0)
    End Sub

    <Fact>
    Public Sub HaltTriggerHaltsTheExperimentAndMailsTheReason()
        Assert.Equal(CLng(clsDPExperiment.ExperimentStateEnum.Halted), m_Flow.Counts("StateAfterTrigger"))
        Assert.Contains("Early halt experiment level reached", m_Flow.HaltedReason)
        ' The halt conditions are checked for the word "currently".
        Assert.DoesNotContain("currently", m_Flow.HaltConditions)
        Assert.Contains("RCPT TO:<analyst@test.example>", m_Flow.Mail)
        ' The reason must be in the mailed text, in lowercase here, apart from the RCPT TO line.
        Assert.Contains("halt experiment level reached", m_Flow.Mail)
    End Sub

    <Fact>
    Public Sub ExperimentIsPausedAndResumedFromItsDashboard()
        Assert.Equal(CLng(clsDPExperiment.ExperimentStateEnum.Paused), m_Flow.Counts("StateAfterPause"))
        ' A second click on the same button after the pause.
        Assert.Equal(CLng(clsDPExperiment.ExperimentStateEnum.Processing), m_Flow.Counts("StateAfterResume"))
    End Sub

    <Fact>
    Public Sub ExperimentDashboardShowsTheBestModel()
        Assert.NotNull(m_Flow.ShownModel)
        ' ShownModel was taken before any other experiment existed, so it must belong to the first
        ' experiment.
        Assert.Equal(m_Flow.ExperimentID, m_Flow.ShownModel.ExperimentID)
        Assert.True(m_Flow.Counts("ModelInputs") > 0)
        Assert.Equal(m_Flow.Counts("ModelInputs"), m_Flow.Counts("ModelInputsShown"))
        Assert.Equal(2L, m_Flow.Counts("ConfusionMatrixClasses"))
        ' Three grid columns for two classes: column 0 plus one column per class, which is why the
        ' flow's sum skips column 0.
        Assert.Equal(3L, m_Flow.Counts("ConfusionMatrixColumns"))
        Assert.True(m_Flow.Counts("ConfusionMatrixTotal") > 0)
        ' The grid's counts must add up to the model's own matrix total for the set the grid
        ' shows.
        Assert.Equal(m_Flow.Counts("ConfusionMatrixTotal"), m_Flow.Counts("ConfusionMatrixShown"))
    End Sub

    <Fact>
    Public Sub ModelOutputsViewShowsItsTestingRows()
        Assert.True(m_Flow.Counts("TestingRows") > 0)
        ' The virtual grid's row count must equal the Testing matrix total, one row per Testing
        ' row.
        Assert.Equal(m_Flow.Counts("TestingRows"), m_Flow.Counts("OutputRows"))
        Assert.Equal(3L, m_Flow.Counts("OutputsConfusionMatrixColumns"))
        Assert.NotEmpty(m_Flow.OutputValues)
        ' Every cell read through the handler must have text.
        Assert.All(m_Flow.OutputValues, Sub(v) Assert.False(String.IsNullOrEmpty(v)))
    End Sub

    <Fact>
    Public Sub ViewColumnsListsTheColumnsOfTheProjectThenOfTheExperiment()
        ' The same five columns, first from the project dashboard, then from the experiment
        ' dashboard; a thread exception entry would make the list longer.
        Assert.Equal({"X1,X2,X3,X4,Y", "X1,X2,X3,X4,Y"}, m_Flow.ColumnsShown)
    End Sub

    <Fact>
    Public Sub SearchTreeLocatesTheTaskOfAnEvolvedModel()
        Assert.True(m_Flow.Counts("LocatedModel") > 0)
        ' Finding the evolved model's task must log no "Locate ID not found" message.
        Assert.Equal(0L, m_Flow.Counts("LocateWalkBacks"))
    End Sub

    <Fact>
    Public Sub SecondExperimentsDashboardShowsItsOwnThenTheFirstsAgain()
        Dim seen As String = String.Join(" | ", m_Flow.SwitchSeen)
        ' Three looks and the Failed-in entry; the joined entries are the failure text.
        Assert.True(m_Flow.SwitchSeen.Count = 4, seen)
        Assert.DoesNotContain("models 0,", m_Flow.SwitchSeen(0))
        Assert.Contains(", of others 0, selected of others 0, status ", m_Flow.SwitchSeen(1))
        ' Everything from ", status " on, so two entries can be compared by their status text
        ' alone.
        Dim status As Func(Of Integer, String) = Function(i) m_Flow.SwitchSeen(i).Substring(m_Flow.SwitchSeen(i).IndexOf(", status "))
        ' The first and the second experiment must show different status text.
        Assert.NotEqual(status(0), status(1))
        Assert.DoesNotContain("models 0,", m_Flow.SwitchSeen(2))
        Assert.Contains(", of others 0, selected of others 0, status ", m_Flow.SwitchSeen(2))
        Assert.Equal("Failed in messages 0", m_Flow.SwitchSeen(3))
    End Sub

    <Fact>
    Public Sub AnotherProjectsDashboardListsItsOwnExperimentsThenTheFirstsAgain()
        ' The first project lists both its experiments, the new project none, and neither ever
        ' shows another project's rows.
        Assert.Equal({"experiments 2, of others 0", "experiments 0, of others 0", "experiments 2, of others 0", "Failed in messages 0"}, m_Flow.ProjectSwitchSeen)
    End Sub

    <Fact>
    Public Sub PromotedModelIsTestedOnProjectData()
        ' On failure every count the flow kept is shown, as "name=value" pairs.
        Dim report As String = String.Join(", ", m_Flow.Counts.Select(Function(c) c.Key & "=" & c.Value))
        Assert.True(m_Flow.Counts("PromotedModels") > 0, report)
        Assert.True(m_Flow.Counts("ProjectScoredModels") > 0, report)
    End Sub

    <Fact>
    Public Sub DeletedExperimentIsRemovedByTheEngine()
        Assert.Equal(CLng(clsDPExperiment.ExperimentStateEnum.Deleted), m_Flow.Counts("StateAfterDelete"))
        Assert.Equal(0L, m_Flow.Counts("ExperimentsLeft"))
        ' The engine must have removed the experiment's tasks along with its row.
        Assert.Equal(0L, m_Flow.Counts("TasksLeft"))
    End Sub

    <Fact>
    Public Sub OpenModelHandsBreadboardDataAndWeightsToTheModellingProgram()
        ' One receipt from the model subpanel and one from the main dashboard.
        Assert.Equal(2, m_Flow.Receipts.Count)
        For Each receipt As String In m_Flow.Receipts
            Assert.Contains("Breadboard: ", receipt)
            Assert.Contains("Data set Training, inputFile ", receipt)
            Assert.Contains("Data set Testing, desiredFile ", receipt)
            Assert.Contains("Weights: ", receipt)
            ' Each receipt is checked for the text "(missing)".
            Assert.DoesNotContain("(missing)", receipt)
        Next
    End Sub

End Class
