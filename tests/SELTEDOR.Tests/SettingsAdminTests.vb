Imports System.Reflection
Imports System.Threading

' Settings and administration behind the licence gate, driven through the panels' own handlers:
' data allocation schemes, processing lists, computer settings, maintenance and the
' error log, the release check for the external modelling program (its stand-in in
' stubs/ModellingProgram, found through the registry).
Public Class SettingsAdminTests

    ' ---- data allocation schemes ------------------------------------------------------------------

    <Fact>
    Public Sub CopyEditAddSaveAndDeleteAllocations()
        Dim panel As ctlDPPanel_ManageDataAllocations = ShowPanel(Of ctlDPPanel_ManageDataAllocations)(ctlDPPanel.PanelTypeEnum.ManageDataAllocations)
        ' The panel's controls are private fields reached by name through Field, so renaming a
        ' designer control breaks this test only at run time, when the cast or lookup fails.
        Dim grid As DataGridView = CType(Field(panel, "dgvDataAllocations"), DataGridView)
        Assert.True(grid.Rows.Count > 0)
        ' Loading the first row's ID makes it the panel's selection, which the copy handler works
        ' from; HandleNewAllocationSelection returns False when the selection cannot be loaded.
        Assert.True(panel.HandleNewAllocationSelection(CInt(grid.Rows(0).Cells("ID").Value)))

        ' The copy is held in memory only, which shows as an ID of 0 on the selected allocation
        ' until the save below gives it a database ID.
        Click(panel, "btnCopySelection_Click")
        Dim copy As clsDPDataAllocation = CType(Field(panel, "m_SelectedAllocation"), clsDPDataAllocation)
        Assert.Equal(0L, CLng(copy.ID))
        ' The eight hexadecimal characters from a new GUID make the name unique per run, so the
        ' name checks below cannot match a row left by an earlier run.
        Dim name As String = "H15 allocation " & Guid.NewGuid().ToString("N").Substring(0, 8)
        CType(Field(panel, "txtName"), TextBox).Text = name
        CType(Field(panel, "nudRandomSeed"), NumericUpDown).Value = 17
        ' SelectedValue is given the enum's Integer value because the combos hold integer values;
        ' a boxed enum would not equal them and the selection would not change.
        CType(Field(panel, "cboUsage"), ComboBox).SelectedValue = CInt(clsDPDataAllocation.UsageTypeEnum.ExperimentAllocation)
        CType(Field(panel, "cboAllocationType"), ComboBox).SelectedValue = CInt(clsDPDataAllocation.AllocationTypeEnum.LeaveNOut)
        CType(Field(panel, "nudSegments"), NumericUpDown).Value = 5
        CType(Field(panel, "cboSequence"), ComboBox).SelectedValue = CInt(clsDPDataAllocation.DataSequenceEnum.Stratified)
        ' The save handler takes the edited controls into the selected allocation and writes it,
        ' so the ID read next is the one the database assigned.
        Click(panel, "btnSave_Click")

        Dim savedID As Integer = CInt(CType(Field(panel, "m_SelectedAllocation"), clsDPDataAllocation).ID)
        Assert.NotEqual(0, savedID)
        ' Reading back through Database_DataAllocationForID checks what reached the database, not
        ' what the panel still holds in memory.
        Dim stored As clsDPDataAllocation = Database_DataAllocationForID(savedID, Nothing)
        Assert.Equal(name, stored.Name)
        Assert.Equal(17, CInt(stored.RandomizationSeed))
        Assert.Equal(clsDPDataAllocation.UsageTypeEnum.ExperimentAllocation, stored.UsageType)
        Assert.Equal(clsDPDataAllocation.AllocationTypeEnum.LeaveNOut, stored.AllocationType)
        Assert.Equal(5, CInt(stored.LeaveNOutSegments))
        ' The test never sets a testing percentage, yet expects 20, which is 100 divided by the 5
        ' leave-N-out segments set above.
        Assert.Equal(20.0, CDbl(stored.TestingSetPercent))
        Assert.Equal(clsDPDataAllocation.DataSequenceEnum.Stratified, stored.DataSequence)

        ' Add a new one from the selected one.
        Click(panel, "btnAdd_Click")
        ' Add starts from the current selection but with ID 0, so the next save inserts a new row
        ' instead of updating savedID.
        Assert.Equal(0L, CLng(CType(Field(panel, "m_SelectedAllocation"), clsDPDataAllocation).ID))
        CType(Field(panel, "txtName"), TextBox).Text = name & " added"
        Click(panel, "btnSave_Click")
        Dim addedID As Integer = CInt(CType(Field(panel, "m_SelectedAllocation"), clsDPDataAllocation).ID)
        Assert.NotEqual(savedID, addedID)
        Assert.Equal(name & " added", Database_DataAllocationForID(addedID, Nothing).Name)
        ' The first allocation keeps its name, which shows the add inserted rather than overwrote.
        Assert.Equal(name, Database_DataAllocationForID(savedID, Nothing).Name)

        ' Both rows made here are removed, the added one first; each must be selected before the
        ' delete handler, because the handler acts on the current selection.
        For Each id As Integer In {addedID, savedID}
            Assert.True(panel.HandleNewAllocationSelection(id))
            ' The delete handler blocks in a modal yes/no prompt; Answering presses Yes from a
            ' timer tick, otherwise the call would never return.
            Answering(Of frmDPPromptYesNo)(Sub(f) f.DialogResult = DialogResult.Yes, Sub() Click(panel, "btnDeleteSelection_Click"))
            Assert.Null(Database_DataAllocationForID(id, Nothing))
        Next
    End Sub

    ' ---- processing lists -------------------------------------------------------------------------

    <Fact>
    Public Sub AddRenameCopyListsModifyAndDeleteItems()
        Dim panel As ctlDPPanel_ManageProcessingLists = ShowPanel(Of ctlDPPanel_ManageProcessingLists)(ctlDPPanel.PanelTypeEnum.ManageProcessingLists)
        Dim grid As DataGridView = CType(Field(panel, "dgvProcessingLists"), DataGridView)
        Assert.True(grid.Rows.Count > 0)
        Assert.True(panel.HandleNewProcessingListSelection(CInt(grid.Rows(0).Cells("ID").Value)))

        ' Unlike allocations, adding a processing list stores it at once: the selection already
        ' has a non-zero ID before any name is typed.
        Click(panel, "btnAdd_Click")
        Dim listID As Integer = CInt(CType(Field(panel, "m_SelectedProcessingList"), clsDPProcessingList).ID)
        Assert.NotEqual(0, listID)
        Dim name As String = "H15 list " & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' No save click follows, so the name reaches the database from the text change alone.
        CType(Field(panel, "txtName"), TextBox).Text = name
        Assert.Equal(name, Database_ProcessingListForID(listID, Nothing).Name)

        ' Add an item through frmDPAddProcessing: the first network definition in its tree.
        Answering(Of frmDPAddProcessing)(
            Sub(f)
                Dim tree As TreeView = CType(Field(f, "tvListTree"), TreeView)
                ' Node names hold IDs as text, so CInt throws on any non-numeric name met before
                ' the match; the search is depth-first, so the first qualifying node in tree order
                ' is taken.
                tree.SelectedNode = FirstNode(tree.Nodes, Function(n) CInt(n.Name) > 0 AndAlso n.ImageIndex >= 4)
                CType(Field(f, "btnOK"), Button).PerformClick()
            End Sub,
            Sub() Click(panel, "btnTreeAdd_Click"))
        ' The list is read again after the dialog closes; one item shows the add handler stored
        ' exactly the chosen node.
        Dim stored As clsDPProcessingList = Database_ProcessingListForID(listID, Nothing)
        Assert.Equal(1, stored.Items.Count)
        Dim itemID As Integer = CInt(stored.Items()(0).ID)

        ' Its parameters through frmDPModifyParameters, then delete it.
        Dim listTree As TreeView = CType(Field(panel, "tvListTree"), TreeView)
        ' Tree node names are item IDs as text, so the item's node is found by CStr(itemID); the
        ' modify handler acts on the selected node.
        listTree.SelectedNode = FirstNode(listTree.Nodes, Function(n) n.Name = CStr(itemID))
        ' Change one parameter's vary priority in the grid (a combo: saved on the value change).
        Dim parameterID As Integer = 0
        Dim priority As clsDPProcessingListItemParameter.VaryParameterPriorityEnum
        Answering(Of frmDPModifyParameters)(
            Sub(f)
                Dim parameters As DataGridView = CType(Field(f, "dgvParameters"), DataGridView)
                ' One row per initial, optimizable or modifiable parameter, each with its cells in
                ' the grid's column order.
                Dim shown As IEnumerable(Of Integer) = CType(Field(f, "m_ListItem"), clsDPProcessingListItem).Parameters.
                    Where(Function(p) {clsDPProcessingDefinitionParameter.OptimizationTypeEnum.InitializationValue, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.ModifiableStaticValue}.Contains(p.OptimizableType)).
                    Select(Function(p) CInt(p.ID))
                ' Assert.Equal compares the two sequences element by element, so the grid must
                ' show the filtered parameters in the item's own order and with the same count.
                Assert.Equal(shown, parameters.Rows.Cast(Of DataGridViewRow).Select(Function(r) CInt(r.Cells(0).Value)))
                ' Each row has as many cells as the grid has columns, so the indexes used below
                ' exist in every row.
                Assert.All(parameters.Rows.Cast(Of DataGridViewRow), Sub(r) Assert.Equal(parameters.Columns.Count, r.Cells.Count))
                ' Column 3 holds the vary priority; the first row where that cell is editable is
                ' used, and First throws if no row has it editable.
                Dim row As DataGridViewRow = parameters.Rows.Cast(Of DataGridViewRow).First(Function(r) Not r.Cells(3).ReadOnly)
                parameterID = CInt(row.Cells(0).Value)
                ' The new priority always differs from the current one: high priority becomes low,
                ' any other value becomes high, so the stored value must change.
                priority = If(CInt(row.Cells(3).Value) = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_HighPriority,
                              clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_LowPriority,
                              clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_HighPriority)
                ' The cell takes the Integer form of the enum, matching the integer values the
                ' combo column holds.
                row.Cells(3).Value = CInt(priority)
                CType(Field(f, "btnOK"), Button).PerformClick()
            End Sub,
            Sub() Click(panel, "btnTreeModify_Click"))
        Dim item As clsDPProcessingListItem = Database_ProcessingListForID(listID, Nothing).ProcessingListItemForID(itemID)
        ' The new priority is checked on the stored item, found through the list, then the item by
        ' ID, then the parameter by ID.
        Assert.Equal(priority, item.ParameterForID(parameterID).VaryParameter)

        ' A copy of the list holds a copy of its item.
        Click(panel, "btnCopySelection_Click")
        Dim copyID As Integer = CInt(CType(Field(panel, "m_SelectedProcessingList"), clsDPProcessingList).ID)
        Assert.NotEqual(listID, copyID)
        ' The copied list carries its own single item, so copying duplicates items as well as the
        ' list row.
        Assert.Equal(1, Database_ProcessingListForID(copyID, Nothing).Items().Count)
        Answering(Of frmDPPromptYesNo)(Sub(f) f.DialogResult = DialogResult.Yes, Sub() Click(panel, "btnDeleteSelection_Click"))
        Assert.Null(Database_ProcessingListForID(copyID, Nothing))
        ' Once the copy is deleted, the original list has to be selected again and its item's node
        ' found again before the tree delete can act on it.
        Assert.True(panel.HandleNewProcessingListSelection(listID))
        listTree.SelectedNode = FirstNode(listTree.Nodes, Function(n) n.Name = CStr(itemID))

        ' Deleting the item through the tree empties the list, which is then deleted with its own
        ' prompt.
        Answering(Of frmDPPromptYesNo)(Sub(f) f.DialogResult = DialogResult.Yes, Sub() Click(panel, "btnTreeDelete_Click"))
        Assert.Equal(0, Database_ProcessingListForID(listID, Nothing).Items.Count)

        Answering(Of frmDPPromptYesNo)(Sub(f) f.DialogResult = DialogResult.Yes, Sub() Click(panel, "btnDeleteSelection_Click"))
        Assert.Null(Database_ProcessingListForID(listID, Nothing))
    End Sub

    ' Once a list chosen from the grid is deleted, the panel offers no edits of it.
    <Fact>
    Public Sub DeletedListIsNoLongerEditable()
        Dim panel As ctlDPPanel_ManageProcessingLists = ShowPanel(Of ctlDPPanel_ManageProcessingLists)(ctlDPPanel.PanelTypeEnum.ManageProcessingLists)
        Dim grid As DataGridView = CType(Field(panel, "dgvProcessingLists"), DataGridView)
        Dim firstID As Integer = CInt(grid.Rows(0).Cells("ID").Value)
        Assert.True(panel.HandleNewProcessingListSelection(firstID))
        ' Working on a copy lets the test delete a list without touching the grid's first row.
        Click(panel, "btnCopySelection_Click")
        Dim copyID As Integer = CInt(CType(Field(panel, "m_SelectedProcessingList"), clsDPProcessingList).ID)
        ' Selecting the first list and then the copy makes the copy a selection reached from the
        ' grid; with it selected, the tree add button is enabled.
        Assert.True(panel.HandleNewProcessingListSelection(firstID))
        Assert.True(panel.HandleNewProcessingListSelection(copyID))
        Assert.True(CType(Field(panel, "btnTreeAdd"), Button).Enabled)

        Answering(Of frmDPPromptYesNo)(Sub(f) f.DialogResult = DialogResult.Yes, Sub() Click(panel, "btnDeleteSelection_Click"))
        Assert.Null(Database_ProcessingListForID(copyID, Nothing))
        ' After the delete, the modify group and both buttons are disabled, so no handler is left
        ' that could act on the deleted list's ID.
        Assert.False(CType(Field(panel, "grpModifyList"), Control).Enabled)
        Assert.False(CType(Field(panel, "btnDeleteSelection"), Button).Enabled)
        Assert.False(CType(Field(panel, "btnTreeAdd"), Button).Enabled)
    End Sub

    ' ---- computer settings ------------------------------------------------------------------------

    <Fact>
    Public Sub SettingsPanelStoresSettingsAndSendsTheTestMail()
        Dim panel As ctlDPPanel_ManageSettings = ShowPanel(Of ctlDPPanel_ManageSettings)(ctlDPPanel.PanelTypeEnum.ManageSettings)

        ' Processor count.
        Dim before As Integer = Engine_NumberOfProcessors_ForNormalProcessing(True, False)
        Click(panel, If(before > 0, "btnLiveProcMinus_Click", "btnLiveProcPlus_Click"))
        Assert.Equal(If(before > 0, before - 1, before + 1), Engine_NumberOfProcessors_ForNormalProcessing(True, False))
        Click(panel, If(before > 0, "btnLiveProcPlus_Click", "btnLiveProcMinus_Click"))
        ' Restoring the count matters because later tests process with this setting.
        Assert.Equal(before, Engine_NumberOfProcessors_ForNormalProcessing(True, False))

        ' Start with the system (the Run key of the current user).
        Dim startWith As CheckBox = CType(Field(panel, "chkStartWithWindows"), CheckBox)
        ' The check box writes at once; AutostartWithWindows reads the stored state back, and
        ' unchecking leaves it as the test expects afterwards.
        startWith.Checked = True
        Assert.True(AutostartWithWindows)
        startWith.Checked = False
        Assert.False(AutostartWithWindows)

        ' Shared import folder (put back afterwards: the imports of the other tests use it).
        Dim importFolder As TextBox = CType(Field(panel, "txtImportFolder"), TextBox)
        Dim previousFolder As String = importFolder.Text
        ' Only the stored setting is checked, so the folder does not have to exist.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "SELTEDOR.Tests.ImportShare")
        importFolder.Text = folder
        Assert.Equal(folder, g_DBAccess.ImportSharedDirectory(Nothing))
        importFolder.Text = previousFolder
        Assert.Equal(previousFolder, g_DBAccess.ImportSharedDirectory(Nothing))

        ' Database memory: a limit in GB (stored in MB), then none; release memory on shutdown.
        Dim limit As CheckBox = CType(Field(panel, "chkDatabaseMaxMemory"), CheckBox)
        limit.Checked = True
        ' The limit is entered in GB and stored in MB: 2.5 × 1024 = 2560.
        CType(Field(panel, "nudDatabaseMaxMemory"), NumericUpDown).Value = 2.5D
        Assert.Equal(2560, g_DBAccess.MaxMemory(Nothing))
        limit.Checked = False
        ' Arguments are evaluated left to right, so MaxMemory fills minimum and maximum by
        ' reference before maximum is read; with no limit, the stored value equals the top of that
        ' range.
        Dim minimum, maximum As Integer
        Assert.Equal(g_DBAccess.MaxMemory(Nothing, minimum, maximum), maximum)
        Dim release As CheckBox = CType(Field(panel, "chkDatabaseReleaseMemory"), CheckBox)
        ' The release setting is toggled, checked, and toggled back, leaving it as found.
        release.Checked = Not release.Checked
        Assert.Equal(release.Checked, g_DBAccess.GlobalStateAsBoolean("Release Database Memory", Nothing))
        release.Checked = Not release.Checked

        ' SMTP settings and the test e-mail, to a sink on this machine.
        Using sink As New ExperimentFlow.SmtpSink()
            ' Authentication is turned off so the test mail is sent without credentials to the
            ' local sink.
            CType(Field(panel, "chkServerRequiresAuth"), CheckBox).Checked = False
            CType(Field(panel, "txtHostName"), TextBox).Text = "127.0.0.1"
            CType(Field(panel, "nudPort"), NumericUpDown).Value = sink.Port
            CType(Field(panel, "txtFromEmail"), TextBox).Text = "selraDor@test.example"
            CType(Field(panel, "txtDefaultEmail"), TextBox).Text = "admin@test.example"
            ' The host and port read back from MyComputerRecord show the text changes were stored
            ' before the test mail uses them.
            Assert.Equal("127.0.0.1", MyComputerRecord.Notification_SMTPHostName)
            Assert.Equal(sink.Port, MyComputerRecord.Notification_SMTPPort)
            ' The test-mail handler ends with an OK prompt, answered here so the handler returns.
            Answering(Of frmDPPromptOk)(Sub(f) f.DialogResult = DialogResult.OK, Sub() Click(panel, "btnTestEmail_Click"))
            ' The sink returns the SMTP conversation it captured; the RCPT TO line shows the
            ' default address received the mail.
            Dim message As String = sink.WaitForMessages(20)
            Assert.Contains("RCPT TO:<admin@test.example>", message)
            Assert.Contains("Test E-mail", message)
        End Using

        ' Processing pause and resume from the processing subpanel.
        Dim state As clsDPComputer.ComputerStateEnum = Engine_Status_LocalState()
        ' Waiting is the state the pause button turns into paused; the second click must turn it
        ' back.
        BehindTheGate.Engine("SetEngineState", clsDPComputer.ComputerStateEnum.Connected_Waiting, False)
        ' The subpanel is never shown: its pause handler changes the engine's local state, which
        ' is what gets read back.
        Dim processing As New ctlDPSubpanel_Processing()
        Click(processing, "btnPausePlay_Click")
        Assert.Equal(clsDPComputer.ComputerStateEnum.Connected_Paused, Engine_Status_LocalState())
        Click(processing, "btnPausePlay_Click")
        Assert.Equal(clsDPComputer.ComputerStateEnum.Connected_Waiting, Engine_Status_LocalState())
        BehindTheGate.Engine("SetEngineState", state, False)
    End Sub

    ' ---- error log, closing, maintenance --------------------------------------------------------

    <Fact>
    Public Sub ErrorLogClearsAndCopiesMaintenanceRunsAndCloseDefers()
        Dim panel As ctlDPPanel_ErrorLog = ShowPanel(Of ctlDPPanel_ErrorLog)(ctlDPPanel.PanelTypeEnum.ErrorLog)
        ' A message is logged before the clear, so its absence afterwards shows the clear removed
        ' it.
        General_GenerateMessage("H15 test message", clsDPMessage.MessageSeverity.Severity_Info, Nothing)
        Answering(Of frmDPPromptYesNo)(Sub(f) f.DialogResult = DialogResult.Yes, Sub() Click(panel, "btnClearLog_Click"))
        ' HandleTimer reloads the grid from the log, which the grid read below depends on.
        Assert.True(panel.HandleTimer(Nothing))
        Dim grid As DataGridView = CType(Field(panel, "dgvErrorLog"), DataGridView)
        Dim shown As List(Of String) = grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Message").Value)).ToList()
        Assert.DoesNotContain("H15 test message", shown)
        ' Clearing leaves one entry that records who cleared the log.
        Assert.Contains(shown, Function(m) m.StartsWith("Log Cleared By:"))
        Click(panel, "btnCopyLog_Click")
        ' The copy handler puts the log text on the clipboard; Windows Forms clipboard access
        ' needs an STA thread.
        Assert.Contains("Log Cleared By:", Clipboard.GetText())

        ' Maintenance from the settings panel; the main timer's engine step closes its status
        ' dialog once the maintenance thread is done, and the log tells what it did.
        Dim settings As ctlDPPanel_ManageSettings = ShowPanel(Of ctlDPPanel_ManageSettings)(ctlDPPanel.PanelTypeEnum.ManageSettings)
        ' Answering Yes starts maintenance on its own thread and shows a status dialog, so the
        ' dialog is expected to be visible right away.
        Answering(Of frmDPPromptYesNo)(Sub(f) f.DialogResult = DialogResult.Yes, Sub() Click(settings, "btnRunMaintenance_Click"))
        Assert.True(Engine_IsMaintenanceDialogVisible())
        ' The main timer's engine step is called by hand, and DoEvents lets pending window
        ' messages run; after 60 seconds the loop gives up and the next assertion fails.
        Dim deadline As Date = Date.UtcNow.AddSeconds(60)
        Do While Engine_IsMaintenanceDialogVisible() AndAlso Date.UtcNow < deadline
            Engine_DoProcessingOnTimer()
            Application.DoEvents()
            Thread.Sleep(100)
        Loop
        Assert.False(Engine_IsMaintenanceDialogVisible())
        ' The grid variable is the same control instance as before, refreshed by the HandleTimer
        ' call inside ShowPanel.
        panel = ShowPanel(Of ctlDPPanel_ErrorLog)(ctlDPPanel.PanelTypeEnum.ErrorLog)
        Assert.Contains(grid.Rows.Cast(Of DataGridViewRow), Function(r) CStr(r.Cells("Message").Value).StartsWith("Performing Maintenance: Shrinking database complete"))

        ' Closing the main window: the close menu's "defer until idle" keeps the program in the
        ' tray with processing paused until the computer is idle.
        Dim state As clsDPComputer.ComputerStateEnum = Engine_Status_LocalState()
        BehindTheGate.Engine("SetEngineState", clsDPComputer.ComputerStateEnum.Connected_Waiting, False)
        Dim form As frmDPMain = s_Form
        ' m_ClientInitialized is set so the closing handler shows the close menu, and it is reset
        ' right after the call so the shared form is left as it was.
        Dim initialized As FieldInfo = GetType(frmDPMain).GetField("m_ClientInitialized", BindingFlags.Instance Or BindingFlags.NonPublic)
        initialized.SetValue(form, True)
        ' UserClosing with Cancel False; keeping the program running shows as the handler setting
        ' Cancel to True.
        Dim closing As New FormClosingEventArgs(CloseReason.UserClosing, False)
        Answering(Of frmDPCloseMenu)(
            Sub(f)
                CType(Field(f, "rdoDeferUntilIdle"), RadioButton).Checked = True
                CType(Field(f, "btnOK"), Button).PerformClick()
            End Sub,
            Sub() GetType(frmDPMain).GetMethod("frmDPMain_FormClosing", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {form, closing}))
        initialized.SetValue(form, False)
        Assert.True(closing.Cancel)
        Assert.Equal(FormWindowState.Minimized, form.WindowState)
        ' Deferring until idle minimizes the form and leaves the engine paused until idle.
        Assert.Equal(clsDPComputer.ComputerStateEnum.Connected_PausedUntilIdle, Engine_Status_LocalState())
        BehindTheGate.Engine("SetEngineState", state, False)
        form.WindowState = FormWindowState.Normal

        ' "Stop processing" offers maintenance on the way out: this computer is the one processing
        ' (an earlier test class may have left its record processing).
        BehindTheGate.Engine("SetEngineState", clsDPComputer.ComputerStateEnum.Connected_Processing, False)
        ' A separate close menu is shown modally here; its choice is read from CloseAction and
        ' MaintenanceRequested after ShowDialog returns.
        Dim menu As New frmDPCloseMenu
        Answering(Of frmDPCloseMenu)(
            Sub(f)
                CType(Field(f, "rdoStopProcessing"), RadioButton).Checked = True
                Dim maintenance As CheckBox = CType(Field(f, "chkPerformMaintenance"), CheckBox)
                Assert.True(maintenance.Enabled)
                maintenance.Checked = True
                CType(Field(f, "btnOK"), Button).PerformClick()
            End Sub,
            Sub() menu.ShowDialog())
        Assert.Equal(frmDPCloseMenu.CloseActionEnum.StopProcessing, menu.CloseAction)
        Assert.True(menu.MaintenanceRequested)
        BehindTheGate.Engine("SetEngineState", state, False)
    End Sub

    ' ---- open a model in the external modelling program -------------------------------------------
    ' The program is found through the registry (release and folder); the files it receives are
    ' checked in the experiment flow (ProjectExperimentTests), where a trained model is at hand.

    <Fact>
    Public Sub ReleaseBelow7005IsRefused()
        ' checkTimer is False, so the dashboard's HandleTimer result is not asserted.
        Dim dashboard As ctlDPPanel_MainDashboard = ShowPanel(Of ctlDPPanel_MainDashboard)(ctlDPPanel.PanelTypeEnum.MainDashboard, False)
        Dim title As String = ""
        ' The registered release is one the program refuses, so the menu handler is expected to
        ' show an OK prompt instead of opening anything.
        WithModellingProgramRegistered("7004",
            Sub() Answering(Of frmDPPromptOk)(Sub(prompt)
                                                  title = prompt.lblTitle.Text
                                                  prompt.DialogResult = DialogResult.OK
                                              End Sub,
                                              Sub() Click(dashboard, "mitOpenInNeuroSolutions_Click")))
        ' Only the end of the title is checked; the start of the title is not part of the
        ' assertion.
        Assert.EndsWith(" 7.0.0.5 Or Later Required", title)
    End Sub

    ' The registry entry an installation makes (Mono's file registry) for the release given, naming
    ' the tests' folder, where the stand-in is; an entry already there is put back afterwards.
    Friend Shared Sub WithModellingProgramRegistered(release As String, action As Action)
        Const KEY As String = ModellingProgram.Program.REGISTRY_KEY
        ' OpenSubKey opens the key read-only and returns Nothing when no entry exists.
        Dim before As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(KEY)
        ' The values are copied into a dictionary before the key is closed, since they cannot be
        ' read from a closed key.
        Dim previous As Dictionary(Of String, Object) = If(before Is Nothing, Nothing, before.GetValueNames().ToDictionary(Function(n) n, Function(n) before.GetValue(n)))
        If before IsNot Nothing Then before.Close()
        Using entry = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(KEY)
            entry.SetValue("CurrentRelease", release)
            ' BaseDirectory is the folder the test assembly runs from, which becomes the install
            ' folder the registry names.
            entry.SetValue("InstallDirectory", AppDomain.CurrentDomain.BaseDirectory)
        End Using
        Try
            action()
        Finally
            ' DeleteSubKeyTree with False does not throw when the key is gone; it removes the
            ' entry made here before any earlier values are written back.
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(KEY, False)
            If previous IsNot Nothing Then
                Using entry = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(KEY)
                    For Each pair In previous
                        entry.SetValue(pair.Key, pair.Value)
                    Next
                End Using
            End If
        End Try
    End Sub

#Region " Helpers "

    ''' <summary>
    ''' One main form is kept for the whole class and made only on the first ShowPanel call.
    ''' </summary>
    Private Shared s_Form As frmDPMain = Nothing

    ' The main form with its panels as frmDPMain_Load makes them, then the panel shown through
    ' ChangeDisplay. When the main dashboard fails to start (OpenMainForm throws), the form is
    ' made here the same way: InitializePanels initializes every panel even when one fails.
    Private Shared Function ShowPanel(Of T As ctlDPPanel)(panelType As ctlDPPanel.PanelTypeEnum, Optional checkTimer As Boolean = True) As T
        ' The gate is opened on every call; only the form's creation is done once.
        BehindTheGate.Open()
        If s_Form Is Nothing Then
            Try
                s_Form = BehindTheGate.OpenMainForm()
            Catch ex As Exception
                ' When OpenMainForm throws, the form is built directly and set as g_MainForm
                ' before the steps run.
                s_Form = New frmDPMain
                g_MainForm = s_Form
                For Each stepName As String In {"InitializePanels", "InitializeMainMenu"}
                    ' Each step is private and takes a single String argument, given as an empty
                    ' string here.
                    GetType(frmDPMain).GetMethod(stepName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(s_Form, {""})
                Next
            End Try
            ' The thread of the main form is the main thread (IsMainThread keeps the first thread that
            ' asks while the main form has no window, which may be another test's).
            BehindTheGate.MainThreadField.SetValue(Nothing, CurrentThreadID())
        End If
        Dim form As frmDPMain = s_Form
        Dim message As String = ""
        ' ChangeDisplay fills message when it fails, and that text becomes the assertion's failure
        ' message.
        Assert.True(form.ChangeDisplay(panelType, , , , message, True), message)
        ' m_Panel is indexed by the enum's integer value, so each panel sits at the position of
        ' its PanelTypeEnum value.
        Dim panels As Array = CType(Field(form, "m_Panel"), Array)
        Dim panel As T = CType(panels.GetValue(CInt(panelType)), T)
        ' What the main form's timer does for the panel shown (grids are loaded there).
        Assert.True(panel.HandleTimer(Nothing) OrElse Not checkTimer)
        Return panel
    End Function

    ''' <summary>Runs action; when a modal form of type F opens meanwhile, answer acts on it.</summary>
    Friend Shared Sub Answering(Of F As Form)(answer As Action(Of F), action As Action)
        Dim answered As Boolean = False
        ' A Windows Forms timer ticks on the UI thread only while messages are pumped, which a
        ' modal ShowDialog inside action does; it polls every 200 ms.
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                ' ToList takes a snapshot because answer may close forms and change OpenForms
                ' while it is being enumerated.
                For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
                    ' The Visible check skips forms of type F that have been created but not yet
                    ' shown.
                    If TypeOf open Is F AndAlso open.Visible Then
                        ' The timer is stopped before answer runs, so only one form is answered,
                        ' even if answer opens another form of the same type.
                        timer.Stop()
                        answered = True
                        answer(CType(open, F))
                        Return
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            ' The timer is stopped even when action throws, so its handler cannot answer a dialog
            ' in a later test.
            timer.Stop()
            timer.Dispose()
        End Try
        Assert.True(answered, "No " & GetType(F).Name & " was shown.")
    End Sub

    ''' <summary>
    ''' The search is depth-first: each node is tested before its children, the first match in that
    ''' order is returned, and Nothing is returned when no node matches.
    ''' </summary>
    Private Shared Function FirstNode(nodes As TreeNodeCollection, match As Func(Of TreeNode, Boolean)) As TreeNode
        For Each node As TreeNode In nodes
            If match(node) Then Return node
            Dim found As TreeNode = FirstNode(node.Nodes, match)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The file is polled every 100 ms until its text contains mark; an IOException, for example
    ''' while another process still has the file open, is ignored and the read is tried again.
    ''' </summary>
    Friend Shared Function WaitForFile(fileName As String, mark As String, seconds As Integer) As String
        Dim deadline As Date = Date.UtcNow.AddSeconds(seconds)
        Do
            Try
                If File.Exists(fileName) Then
                    Dim text As String = File.ReadAllText(fileName)
                    ' Once the deadline has passed, an existing file's text is returned even
                    ' without mark, so the caller can see what was written.
                    If text.Contains(mark) OrElse Date.UtcNow > deadline Then Return text
                End If
            Catch ex As IOException
            End Try
            ' An empty string after the deadline means the file never became readable.
            If Date.UtcNow > deadline Then Return ""
            Thread.Sleep(100)
        Loop
    End Function

#End Region

End Class
