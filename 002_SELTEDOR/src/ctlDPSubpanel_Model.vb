''' <summary>
''' Shows one model's results and the actions that can be taken on it. UpdateContext loads a model
''' whenever the current model ID changes, then UpdateDisplay fills in the statistics list and the
''' input sensitivities. For classification projects it also draws a confusion matrix with a
''' correct/incorrect chart; for other projects it draws an error distribution and an
''' actual-versus-desired scatter plot. The selected allocation set and allocation type decide which
''' statistics are read, and pending flags pass deferred work to HandleTimer. HandleTimer refreshes
''' storage while set-aside statistics are pending, finishes scatter plots and grid updates, and
''' refreshes the variations row every few seconds. The menu under the Use Model button is rebuilt
''' from the model's state each time it opens.
''' </summary>
Friend Class ctlDPSubpanel_Model
    Inherits ctlDPSubpanel
    '
    Private Const LISTVIEW_MARGIN As Integer = 22 ' adjust as needed
    Private Const SCATTERPLOT_SEGMENT As Integer = 1000
    ''' <summary>
    ''' HandleTimer calls UpdateDisplay_VariationsTried only when strictly more than this many
    ''' seconds have passed since m_VariationsTried_LastUpdateUTCTime was last set.
    ''' </summary>
    Private Const REFRESH_VARIATIONS_IN_SECONDS As Integer = 5
    '
    Private m_Model As clsDPModel = Nothing
    ''' <summary>
    ''' Created once and kept for the life of the control. UpdateDisplay_ConfusionMatrix clears its
    ''' rows and columns and rebuilds them; it never replaces the object.
    ''' </summary>
    Private m_ConfusionTable As New DataTable
    ''' <summary>
    ''' Holds the recall-query result bound to the scatter chart. Each call to
    ''' UpdateDisplay_ScatterPlot replaces it with a new table.
    ''' </summary>
    Private m_ScatterTable As DataTable = Nothing
    ''' <summary>
    ''' Testing shows optimization and experiment statistics, which are never pending. SetAside
    ''' shows project statistics, which may still be pending. Many calls also pass "is SetAside" as
    ''' a Boolean, so this field also selects which of the model's two production definitions is
    ''' created, checked or deleted.
    ''' </summary>
    Private m_DataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Testing
    ''' <summary>
    ''' Only takes effect when the allocation set is not Testing. LeaveNOut changes the statistics
    ''' title and makes UpdateDisplay_Inputs read its inputs from the model of the project task
    ''' derived from this model's task.
    ''' </summary>
    Private m_AllocationType As clsDPDataAllocation.AllocationTypeEnum = clsDPDataAllocation.AllocationTypeEnum.Standard
    ''' <summary>
    ''' Set when the confusion matrix was rebuilt while the grid reported itself not visible.
    ''' HandleTimer then runs a full UpdateDisplay once the grid is visible, and clears the flag
    ''' afterwards whether or not that update succeeded.
    ''' </summary>
    Private m_PendingUpdateWhenVisible As Boolean = False
    ''' <summary>
    ''' Set by UpdateDisplay when it is called from UpdateContext, so the database query for the
    ''' scatter plot runs on the next timer tick instead. UpdateDisplay_ScatterPlot clears it on
    ''' every path except an exception.
    ''' </summary>
    Private m_PendingScatterPlotUpdate As Boolean = False
    ''' <summary>
    ''' The sentinel initial value means the statistics have never been drawn, and HandleTimer skips
    ''' the variations refresh while the field still holds it. UpdateDisplay,
    ''' UpdateDisplay_Statistics and UpdateDisplay_VariationsTried each stamp the current UTC time
    ''' here.
    ''' </summary>
    Private m_VariationsTried_LastUpdateUTCTime As DateTime = #1/1/1900#
    ''' <summary>
    ''' Row index of the "Variations Tried" item in lvStatistics. Zero means there is no such row;
    ''' row 0 always holds the score row, so a real value of zero cannot occur.
    ''' </summary>
    Private m_VariationsTried_Index As Integer = 0
    ''' <summary>
    ''' Set after the scatter chart is data-bound. HandleTimer calls FormatChartLabels on every tick
    ''' until it returns True, and then clears the flag.
    ''' </summary>
    Private m_ScatterPlotFormatPending As Boolean = False
    '
    Private Declare Function ShowScrollBar Lib "user32" (ByVal hwnd As Long, ByVal wBar As Long, ByVal bShow As Long) As Long
    '
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' Display will be updated when Timer fires for the first time

    End Sub
    '
    Private Sub ctlDPSubpanel_Processing_Load(sender As Object, e As EventArgs) Handles Me.Load
    End Sub
    '
    Public Overrides Function InitializeResources(container As ctlDPPanel, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' The base result is kept, so a base failure still returns False even when the grid setup
        ' below succeeds. Only an exception in the grid setup overwrites errorMessage.
        Dim success As Boolean = MyBase.InitializeResources(container, errorMessage, connection)
        '
        Try
            ' The grid is bound to m_ConfusionTable. Later updates rebuild the table's rows and
            ' columns in place and bind it again.
            dgvConfusionMatrix.DataSource = m_ConfusionTable
            ' The same font is applied to the headers and the cells so that AutoResizeColumns in
            ' UpdateDisplay_ConfusionMatrix measures both consistently.
            dgvConfusionMatrix.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 8.25!)
            dgvConfusionMatrix.DefaultCellStyle.Font = New Font("Segoe UI", 8.25!)
        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
        '
        Return success
    End Function
    '
    Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean
        '
        success = MyBase.HandleTimer(Nothing)
        '
        Try
            ' Label formatting is retried on every tick, because the flag stays set until
            ' FormatChartLabels reports success.
            If m_ScatterPlotFormatPending Then
                m_ScatterPlotFormatPending = Not modDPGlobals.FormatChartLabels(chtScatterPlot)
            End If
            '
            If ModelStatisticsPending() Then
                If Not m_Model.Storage_Refresh() Then
                    success = False
                End If
                If Not ModelStatisticsPending() Then
                    ' Passing False means the scatter plot, if needed, is queried immediately
                    ' instead of being deferred again.
                    If Not UpdateDisplay(False, connection) Then
                        success = False
                    End If
                End If
            ElseIf m_PendingUpdateWhenVisible AndAlso dgvConfusionMatrix.Visible Then
                If Not UpdateDisplay(False, connection) Then
                    success = False
                End If
                m_PendingUpdateWhenVisible = False
            End If
            '
            If success AndAlso m_PendingScatterPlotUpdate Then
                success = UpdateDisplay_ScatterPlot(connection)
            End If
            '
            If success AndAlso (m_VariationsTried_LastUpdateUTCTime <> #1/1/1900#) Then
                If DateTime.UtcNow.Subtract(m_VariationsTried_LastUpdateUTCTime).TotalSeconds > REFRESH_VARIATIONS_IN_SECONDS Then
                    success = UpdateDisplay_VariationsTried(connection)
                End If
            End If
        Catch ex As Exception
            ' No message text is built here; General_GenerateFailMessage reports the failure using
            ' only the method name.
            success = False
        End Try
        '
        General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod())
        Return success
    End Function
    '
    Public Function ModelStatisticsPending() As Boolean
        ' True only when the set-aside view is selected, a model is loaded, and the model has not
        ' reached ProjectProcessingCompleted. The Testing view and an empty panel are never
        ' pending.
        Return ((m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside) AndAlso _
                               (Not m_Model Is Nothing) AndAlso (m_Model.State <> clsDPModel.ModelStateEnum.ProjectProcessingCompleted))
    End Function
    '
    Public Function SetAllocationType(allocType As clsDPDataAllocation.AllocationTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        '
        If (m_AllocationType <> allocType) Then
            m_AllocationType = allocType
            success = UpdateDisplay_Statistics(connection)
        End If
        Return success
    End Function
    '
    Public Function SetDataAllocationSet(allocSet As clsDPDataAllocation.DataAllocationSetEnum) As Boolean
        ' Only stores the new set. Nothing is redrawn here, so the caller must trigger a display
        ' update for the change to appear.
        m_DataAllocationSet = allocSet
        Return True
    End Function
    '
    Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' The base call runs first; the code below compares its CurrentModelID against the loaded
        ' model.
        Dim success As Boolean = MyBase.UpdateContext(connection)
        '
        If (CurrentModelID <> 0) Then
            grpModel.Enabled = True
            ' The model is loaded from the database only when it is missing or its ID has changed.
            ' Passing True to UpdateDisplay defers the scatter-plot query to HandleTimer.
            If (m_Model Is Nothing) OrElse (CurrentModelID <> m_Model.ID) Then
                m_Model = modDPDatabase.Database_ModelForModelID(CurrentModelID, connection)
                success = UpdateDisplay(True, connection)
            Else
                ' For the same model, the only check is whether its experiment still exists. If
                ' the experiment is missing or marked deleted, CurrentModelID is reset to 0, and
                ' the panel is cleared on a later UpdateContext call, which takes the branch
                ' below.
                If (m_Model.ExperimentID > 0) Then
                    Dim experiment As clsDPExperiment = modDPDatabase.Database_ExperimentForID(m_Model.ExperimentID, connection)
                    If (experiment Is Nothing) OrElse (experiment.State = clsDPExperiment.ExperimentStateEnum.Deleted) Then
                        CurrentModelID = 0 ' experiment deleted
                    End If
                End If
            End If
        Else
            grpModel.Enabled = False
            ' Clearing happens once: after m_Model is set to Nothing, later calls with ID 0 skip
            ' the redraw.
            If Not (m_Model Is Nothing) Then
                m_Model = Nothing
                success = UpdateDisplay(True, connection)
            End If
        End If
        General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod())
        Return success
    End Function
    '
    Public Property AutoselectBest As Boolean
        Get
            ' Passes straight through to the checkbox. mitViewOtherLevel_Click clears it before
            ' moving to another dashboard.
            AutoselectBest = chkAutoselectBest.Checked
        End Get
        Set(value As Boolean)
            chkAutoselectBest.Checked = value
        End Set
    End Property
    Private Sub chkAutoselectBest_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoselectBest.CheckedChanged
    End Sub
    '
    Private Sub btnUseModel_Click(sender As Object, e As EventArgs) Handles btnUseModel.Click
        ' Every item's enabled state and text are recomputed on each click, because promotion,
        ' production-definition and processing state can change between clicks.
        Try
            If Not m_Model Is Nothing Then
                mitNeuroSolutions.Enabled = True
                mitNSExcel.Enabled = True
                ' Partial-output models can be opened and exported but cannot be promoted or added
                ' to the production list.
                If (m_Model.ModelScope = clsDPModel.ModelScopeEnum.PartialOutputs) Then
                    ' can't promote/demote or export
                    mitPromote.Enabled = False
                    mitProductionList.Enabled = False
                Else
                    '
                    mitProductionList.Enabled = True
                    '
                    Select Case m_Model.PromotionState
                        ' Auto-promoted models show their promotion as a disabled item. A manually
                        ' promoted model offers demotion, and a model that is not promoted offers
                        ' promotion; this matches the toggle in mitPromote_Click.
                        Case clsDPModel.PromotionStateEnum.AutoPromoted
                            mitPromote.Enabled = False
                            mitPromote.Text = "Promote Model... (Automatically Promoted)"
                        Case clsDPModel.PromotionStateEnum.ManuallyPromoted
                            mitPromote.Enabled = True
                            mitPromote.Text = "Demote Model From Project"
                        Case clsDPModel.PromotionStateEnum.NotPromoted
                            mitPromote.Enabled = True
                            mitPromote.Text = "Promote Model To Project For Testing"
                    End Select
                    '
                    If CBool(m_Model.HasProductionDefinition((m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside))) Then
                        ' An experiment-level model in a Leave-N-Out project gets the "Experiment
                        ' Model" wording for the same add or remove action.
                        If (m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Testing) AndAlso _
                           (m_Model.ProjectAllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut) Then
                            mitProductionList.Text = "Remove Experiment Model from Production Model List"
                            mitProductionList.Enabled = True
                        Else
                            mitProductionList.Text = "Remove from Production Model List"
                            mitProductionList.Enabled = True
                        End If
                    Else
                        If (m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Testing) AndAlso _
                           (m_Model.ProjectAllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut) Then
                            mitProductionList.Text = "Add Experiment Model to Production Model List"
                            ' This path requires only that the weights still exist. Testing
                            ' statistics are never pending, so there is nothing else to check.
                            mitProductionList.Enabled = m_Model.State <> clsDPModel.ModelStateEnum.GarbageCollected
                        Else
                            mitProductionList.Text = "Add to Production Model List"
                            ' For set-aside models, adding also waits until project statistics are
                            ' complete.
                            mitProductionList.Enabled = Not ModelStatisticsPending() AndAlso _
                                                                   m_Model.State <> clsDPModel.ModelStateEnum.GarbageCollected
                        End If
                    End If
                End If
            Else
                mitPromote.Enabled = False
                mitPromote.Text = "Promote Model To Project For Testing"
                mitProductionList.Enabled = False
                mitProductionList.Text = "Add to Production Model List"
                mitNeuroSolutions.Enabled = False
                mitNSExcel.Enabled = False
            End If
            '
            If (m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Testing) Then
                mitViewOtherLevel.Text = "View Promoted Models for Project..."
                mitViewOtherLevel.Enabled = (CurrentProjectID > 0)
                mitExcel.Enabled = True
            Else
                mitViewOtherLevel.Text = "View Experiment for Model..."
                mitViewOtherLevel.Enabled = Not (m_Model Is Nothing) AndAlso (m_Model.ExperimentID > 0)
                mitExcel.Enabled = Not ModelStatisticsPending()
            End If
            '
            mnuUseModel.Show(btnUseModel, btnUseModel.Width - mnuUseModel.Width, -mnuUseModel.Height)
        Catch ex As Exception
            '
            Dim msg As New frmDPPromptOk("Internal Error", "An exception occurred while preparing the menu: " & vbCrLf & vbCrLf & ex.Message)

            msg.ShowDialog()
        End Try
        '
    End Sub
    '
    Private Sub btnViewData_Click(sender As Object, e As EventArgs) Handles btnViewData.Click
        ChangeDisplay(ctlDPPanel.PanelTypeEnum.ViewOutputs, 0, 0, 0)
    End Sub
    '
    Private Sub mitPromote_Click(sender As Object, e As EventArgs) Handles mitPromote.Click
        ' Toggles promotion. A manually promoted model is always demoted, even if its weights were
        ' released. An auto-promoted model with weights is left unchanged.
        If Not (m_Model Is Nothing) Then
            If (m_Model.PromotionState = clsDPModel.PromotionStateEnum.ManuallyPromoted) Then
                m_Model.SetPromotionState(clsDPModel.PromotionStateEnum.NotPromoted)
            Else
                If m_Model.State = clsDPModel.ModelStateEnum.GarbageCollected Then
                    Dim msg As New frmDPPromptOk("Model Not Available", "The model weights have been released to reduce the size of the database.")
                    '
                    msg.ShowDialog()
                ElseIf (m_Model.PromotionState = clsDPModel.PromotionStateEnum.NotPromoted) Then
                    m_Model.SetPromotionState(clsDPModel.PromotionStateEnum.ManuallyPromoted)
                End If
            End If
        End If
    End Sub
    '
    Private Sub mitViewOtherLevel_Click(sender As Object, e As EventArgs) Handles mitViewOtherLevel.Click
        ' Autoselect is turned off before leaving, so the panel does not jump to another model on
        ' its own. Nothing happens when there is no project or experiment to show.
        If (m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Testing) Then
            If (CurrentProjectID > 0) Then
                chkAutoselectBest.Checked = False
                ChangeDisplay(ctlDPPanel.PanelTypeEnum.ProjectDashboard, CurrentProjectID, 0, 0)
            End If
        Else
            If Not (m_Model Is Nothing) AndAlso (m_Model.ExperimentID > 0) Then
                chkAutoselectBest.Checked = False
                ChangeDisplay(ctlDPPanel.PanelTypeEnum.ExperimentDashboard, CurrentProjectID, m_Model.ExperimentID, 0)
            End If
        End If
    End Sub
    '
    Private Sub mitExcel_Click(sender As Object, e As EventArgs) Handles mitExcel.Click
        HandleWriteModelReportToExcel()
    End Sub
    '
    Private Sub mitNeuroSolutions_Click(sender As Object, e As EventArgs) Handles mitNeuroSolutions.Click
        HandleOpenModelInNeuroSolutions()
    End Sub

    Private Sub mitNSExcel_Click(sender As Object, e As EventArgs) Handles mitNSExcel.Click
        HandleOpenModelInNSExcel()
    End Sub

    Private Sub mitProductionList_Click(sender As Object, e As EventArgs) Handles mitProductionList.Click
        HandleModelProductionListCommand()
    End Sub
    '
    Public Function HandleWriteModelReportToExcel() As Boolean
        Dim success As Boolean = True
        '
        Try
            ' With no model, or with statistics still pending, nothing is shown and the function
            ' still returns True.
            If (Not m_Model Is Nothing) AndAlso (Not ModelStatisticsPending()) Then
                Dim dialog As New frmDPExportMenuExcel(m_Model, False)
                '
                dialog.ShowDialog()
            End If
        Catch ex As Exception
            success = False
        End Try
        '
        Return success
    End Function
    '
    Public Function HandleOpenModelInNeuroSolutions() As Boolean
        Dim success As Boolean = True
        '
        Try
            ' The installed release is checked before anything is created, so a too-old
            ' installation leaves no temporary definition behind.
            If (NDProduct_NeuroSolutions_CurrentRelease() < 7005) Then
                Dim msg As New frmDPPromptOk("NeuroSolutions 7.0.0.5 Or Later Required", "NeuroSolutions version 7.0.0.5 or later is required to open NeuroSolutions Infinity models.")
                msg.ShowDialog()
            ElseIf (Not m_Model Is Nothing) AndAlso (Not ModelStatisticsPending()) Then
                ' Released weights cannot be exported, so the definition step is never reached for
                ' such a model.
                If (m_Model.State = clsDPModel.ModelStateEnum.GarbageCollected) Then
                    Dim msg As New frmDPPromptOk("Model Not Available", "The model weights have been released to reduce the size of the database.")
                    '
                    msg.ShowDialog()
                Else
                    Dim createdProductionDefinition As Boolean = False
                    Dim productionDefinition As clsDPProductionDefinition
                    '
                    If Not m_Model.CreateProductionDefinition(m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside, , createdProductionDefinition) Then
                        Dim msg As New frmDPPromptOk("Could Not Create Definition", "A production definition for export could not be created for the selected model.")
                        '
                        msg.ShowDialog()
                    Else
                        productionDefinition = m_Model.ProductionDefinition(m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside)
                        '
                        If (productionDefinition.NumberOfModels > 0) Then
                            Dim productionName As String = productionDefinition.Name
                            ' Files are written into a folder named after the production
                            ' definition, inside the breadboard target folder.
                            Dim targetFolder As String = IO.Path.Combine(Folder_BreadboardTarget(True), productionName)
                            '
                            If FileSystem_FolderExists(targetFolder) Then
                                Dim breadboardFilePath As String
                                Dim definitionFilePath As String
                                '
                                ' Copy breadboard file to target folder
                                breadboardFilePath = IO.Path.Combine(targetFolder, productionName & ".nsb")
                                Dim originalBreadboardFilePath As String
                                ' Only the first model's breadboard is used. A non-empty name is
                                ' treated as relative to CSWBreadboardPath, while an empty name
                                ' stays empty and is reported by the next check.
                                originalBreadboardFilePath = productionDefinition.ModelBreadboardFileName(0)
                                If (originalBreadboardFilePath <> "") Then
                                    originalBreadboardFilePath = IO.Path.Combine(CSWBreadboardPath, originalBreadboardFilePath)
                                End If
                                ' The checks run in order, and the first failure shows its message
                                ' and stops. The name must be known, the source must exist, the
                                ' copy must succeed, and the copy must become writable.
                                If (originalBreadboardFilePath = "") Then
                                    Dim msg As New frmDPPromptOk("Breadboard Name Not Available", "The name of the breadboard associated with the model could not be determined.")
                                    '
                                    msg.ShowDialog()
                                ElseIf Not FileSystem_FileExists(originalBreadboardFilePath) Then
                                    Dim msg As New frmDPPromptOk("Breadboard Not Available", "The file containing the breadboard associated with the model could not be located:" & vbCrLf & vbCrLf & originalBreadboardFilePath)
                                    '
                                    msg.ShowDialog()
                                ElseIf Not FileSystem_CopyFile(originalBreadboardFilePath, breadboardFilePath) Then
                                    Dim msg As New frmDPPromptOk("Breadboard Not Available", "Could not copy original breadboard file to work area:" & vbCrLf & vbCrLf & breadboardFilePath)
                                    '
                                    msg.ShowDialog()
                                ElseIf Not FileSystem_SetFileReadOnlyAttribute(breadboardFilePath, False) Then
                                    Dim msg As New frmDPPromptOk("Breadboard File Locked", "Could not set file breadboard file to read/write.:" & vbCrLf & vbCrLf & breadboardFilePath)
                                    '
                                    msg.ShowDialog()
                                Else
                                    ' Export model definition to target folder
                                    Dim errorMessage As String = ""
                                    '
                                    definitionFilePath = IO.Path.Combine(targetFolder, productionName & ".nid")
                                    '
                                    If Not productionDefinition.ExportDefinitionToFile(definitionFilePath, True, errorMessage) Then
                                        Dim msg As New frmDPPromptOk("Could Not Create Temporary Definition File", "The temporary export file could not be created." & vbCrLf & vbCrLf & definitionFilePath & vbCrLf & vbCrLf & errorMessage)
                                        '
                                        msg.ShowDialog()
                                    Else
                                        Dim trainingFilePath As String = ""
                                        Dim trainingResponseFilePath As String = ""
                                        Dim trainingTruthFilePath As String = ""
                                        Dim predictFilePath As String = ""
                                        Dim testingFilePath As String = ""
                                        Dim testingTruthFilePath As String = ""

                                        ' Writes the training, response, truth, prediction and
                                        ' testing files into the target folder and returns their
                                        ' paths through the ByRef arguments. Those paths are then
                                        ' handed to the external application together with the
                                        ' breadboard and the definition.
                                        If Not m_Model.ExportTrainingDataFiles(targetFolder, productionName, trainingFilePath, trainingResponseFilePath, trainingTruthFilePath, predictFilePath, testingFilePath, testingTruthFilePath, , True) Then
                                            Dim msg As New frmDPPromptOk("Could Not Create Input Data Files", "The data files associated with the training could not be exported.")
                                            '
                                            msg.ShowDialog()
                                        ElseIf Not NDProduct_NeuroSolutions_LoadBreadboardAndFiles(breadboardFilePath, definitionFilePath, trainingFilePath, trainingResponseFilePath, trainingTruthFilePath, predictFilePath, testingFilePath, testingTruthFilePath, errorMessage) Then
                                            Dim msg As New frmDPPromptOk("Could Not Open NeuroSolutions", "NeuroSolutions could not be opened for the selected model." & vbCrLf & vbCrLf & errorMessage)
                                            '
                                            msg.ShowDialog()
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The definition was only needed for the export, so one created by this
                        ' call is deleted whether the export succeeded or not. An exception thrown
                        ' before this line skips the deletion.
                        If createdProductionDefinition Then
                            m_Model.Storage_DeleteProductionDefinition(m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions are reported to the user, and the method returns False. The deletion
            ' above is not retried here.
            Dim msg As New frmDPPromptOk("Could Not Export Definition", "An exception occurred while trying to create and export the definition: " & vbCrLf & vbCrLf & ex.Message)

            msg.ShowDialog()
            success = False
        End Try
        Return success
    End Function
    '
    Public Function HandleOpenModelInNSExcel() As Boolean
        Dim success As Boolean = True
        '
        Try
            ' The flow matches HandleOpenModelInNeuroSolutions up to loading, but no data files
            ' are exported. The breadboard and the definition are loaded with empty data paths,
            ' and the export dialog is opened afterwards.
            If (NDProduct_NeuroSolutions_CurrentRelease() < 7005) Then
                Dim msg As New frmDPPromptOk("NeuroSolutions 7.0.0.5 Or Later Required", "NeuroSolutions version 7.0.0.5 or later is required to open NeuroSolutions Infinity models.")
                msg.ShowDialog()
            ElseIf (Not m_Model Is Nothing) AndAlso (Not ModelStatisticsPending()) Then
                If (m_Model.State = clsDPModel.ModelStateEnum.GarbageCollected) Then
                    Dim msg As New frmDPPromptOk("Model Not Available", "The model weights have been released to reduce the size of the database.")
                    '
                    msg.ShowDialog()
                Else
                    Dim createdProductionDefinition As Boolean = False
                    Dim productionDefinition As clsDPProductionDefinition
                    '
                    If Not m_Model.CreateProductionDefinition(m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside, , createdProductionDefinition) Then
                        Dim msg As New frmDPPromptOk("Could Not Create Definition", "A production definition for export could not be created for the selected model.")
                        '
                        msg.ShowDialog()
                    Else
                        productionDefinition = m_Model.ProductionDefinition(m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside)
                        '
                        If (productionDefinition.NumberOfModels > 0) Then
                            Dim productionName As String = productionDefinition.Name
                            Dim targetFolder As String = IO.Path.Combine(Folder_BreadboardTarget(True), productionName)
                            '
                            If FileSystem_FolderExists(targetFolder) Then
                                Dim breadboardFilePath As String
                                Dim definitionFilePath As String
                                '
                                ' Copy breadboard file to target folder
                                breadboardFilePath = IO.Path.Combine(targetFolder, productionName & ".nsb")
                                Dim originalBreadboardFilePath As String
                                originalBreadboardFilePath = productionDefinition.ModelBreadboardFileName(0)
                                If (originalBreadboardFilePath <> "") Then
                                    originalBreadboardFilePath = IO.Path.Combine(CSWBreadboardPath, originalBreadboardFilePath)
                                End If
                                If (originalBreadboardFilePath = "") Then
                                    Dim msg As New frmDPPromptOk("Breadboard Name Not Available", "The name of the breadboard associated with the model could not be determined.")
                                    '
                                    msg.ShowDialog()
                                ElseIf Not FileSystem_FileExists(originalBreadboardFilePath) Then
                                    Dim msg As New frmDPPromptOk("Breadboard Not Available", "The file containing the breadboard associated with the model could not be located:" & vbCrLf & vbCrLf & originalBreadboardFilePath)
                                    '
                                    msg.ShowDialog()
                                ElseIf Not FileSystem_CopyFile(originalBreadboardFilePath, breadboardFilePath) Then
                                    Dim msg As New frmDPPromptOk("Breadboard Not Available", "Could not copy original breadboard file to work area:" & vbCrLf & vbCrLf & breadboardFilePath)
                                    '
                                    msg.ShowDialog()
                                ElseIf Not FileSystem_SetFileReadOnlyAttribute(breadboardFilePath, False) Then
                                    Dim msg As New frmDPPromptOk("Breadboard File Locked", "Could not set file breadboard file to read/write.:" & vbCrLf & vbCrLf & breadboardFilePath)
                                    '
                                    msg.ShowDialog()
                                Else
                                    ' Export model definition to target folder
                                    Dim errorMessage As String = ""
                                    '
                                    definitionFilePath = IO.Path.Combine(targetFolder, productionName & ".nid")
                                    '
                                    If Not productionDefinition.ExportDefinitionToFile(definitionFilePath, True, errorMessage) Then
                                        Dim msg As New frmDPPromptOk("Could Not Create Temporary Definition File", "The temporary export file could not be created." & vbCrLf & vbCrLf & definitionFilePath & vbCrLf & vbCrLf & errorMessage)
                                        '
                                        msg.ShowDialog()

                                    ElseIf Not NDProduct_NeuroSolutions_LoadBreadboardAndFiles(breadboardFilePath, definitionFilePath, "", "", "", "", "", "", errorMessage) Then
                                        Dim msg As New frmDPPromptOk("Could Not Open NeuroSolutions", "NeuroSolutions could not be opened for the selected model." & vbCrLf & vbCrLf & errorMessage)
                                        '
                                        msg.ShowDialog()
                                    Else
                                        Dim msg2 As frmDPExportMenuExcel

                                        ' The export dialog opens with True only after loading
                                        ' succeeded. HandleWriteModelReportToExcel opens the same
                                        ' dialog with False.
                                        msg2 = New frmDPExportMenuExcel(m_Model, True)
                                        msg2.ShowDialog()
                                    End If
                                End If
                            End If
                        End If

                        ' The temporary definition is deleted only after the modal dialog above
                        ' has closed, so the dialog can still use it.
                        If createdProductionDefinition Then
                            m_Model.Storage_DeleteProductionDefinition(m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Dim msg As New frmDPPromptOk("Could Not Export Definition", "An exception occurred while trying to create and export the definition: " & vbCrLf & vbCrLf & ex.Message)

            msg.ShowDialog()
            success = False
        End Try
        Return success
    End Function
    '
    Public Function HandleModelProductionListCommand() As Boolean
        Dim success As Boolean = True
        '
        Try
            ' Toggles membership of the production list for the selected set, matching the menu
            ' text set in btnUseModel_Click. Unlike the export methods, a definition created here
            ' is kept.
            If (Not m_Model Is Nothing) Then
                If (CBool(m_Model.HasProductionDefinition((m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside)))) Then
                    ' Deletion is always allowed, even when the weights have already been
                    ' released.
                    m_Model.Storage_DeleteProductionDefinition((m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside))
                Else
                    If m_Model.State = clsDPModel.ModelStateEnum.GarbageCollected Then
                        Dim msg As New frmDPPromptOk("Model Not Available", "The model weights have been released to reduce the size of the database.")
                        '
                        msg.ShowDialog()
                    ElseIf Not m_Model.CreateProductionDefinition((m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside)) Then
                        Dim msg As New frmDPPromptOk("Production Model Failed", "The model definition could not be created.")
                        '
                        msg.ShowDialog()

                    Else
                        Dim msg As New frmDPPromptYesNo("Run Production Data Now", "This model has been added to the Production Model list on the Home screen." & vbCrLf & vbCrLf & "Would you like to run production data now?")
                        '
                        If (msg.ShowDialog() = Windows.Forms.DialogResult.Yes) Then
                            ' Yes selects the new definition as the current production definition
                            ' before moving to the run-production panel, which reads that ID.
                            CurrentProductionDefinitionID = m_Model.ProductionDefinitionID(m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside)
                            ChangeDisplay(ctlDPPanel.PanelTypeEnum.RunProduction, 0, 0, 0)
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            '
            Dim msg As New frmDPPromptOk("Internal Error", "An exception occurred while trying to generate the production model: " & vbCrLf & vbCrLf & ex.Message)
            '
            msg.ShowDialog()
            success = False

        End Try
        Return success
    End Function
    '
    Private Function UpdateDisplay(Optional onUpdateContext As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim message As String = ""
        '
        Try
            ' With no model, every control is disabled or emptied. The pending panel stays visible
            ' with an empty label as a blank placeholder.
            If (m_Model Is Nothing) Then
                grpModel.Text = "Selected Model"
                grpModel.ClearText2()
                chtCorrect.Enabled = False
                chtCorrect.Series(0).Points.Clear()
                chtDistribution.Visible = False
                dgvConfusionMatrix.Visible = False
                chtScatterPlot.Visible = False
                lvInputs.Enabled = False
                lvInputs.Items.Clear()
                lvStatistics.Enabled = False
                lvStatistics.Items.Clear()
                lvStatistics.Visible = False
                btnUseModel.Enabled = False
                btnViewData.Enabled = False
                pnlStatisticsPending.Visible = True
                lblStatisticsPending.Text = ""
            Else
                '
                If m_Model.PartialIndex > 0 Then
                    grpModel.Text = "Partial Model: " & m_Model.DisplayName
                Else
                    grpModel.Text = "Selected Model: " & m_Model.DisplayName
                End If
                '
                If ModelStatisticsPending() Then
                    grpModel.SetText2("Statistics Pending", Color.OrangeRed)
                    pnlStatisticsPending.Visible = True
                    lblStatisticsPending.Text = "Calculation of project statistics for a model is deferred until the experiment is paused or the model has been promoted for several minutes."
                    ' The sentinel value means the model was never promoted, so no promotion note
                    ' is added.
                    If (m_Model.PromotionTime <> #1/1/1900#) Then
                        ' TotalHours is the whole elapsed time of the TimeSpan, so a gap of 25
                        ' hours gives 25. The comparison uses database time,
                        ' not the local clock.
                        If (m_Model.PromotionTime.Date = g_DBAccess.GetDatabaseTime(connection).Date) OrElse _
                           (g_DBAccess.GetDatabaseTime(connection).Subtract(m_Model.PromotionTime).TotalHours < 2) Then
                            ' Example: promoted at 23:30 and viewed at 00:45 database time. The
                            ' dates differ, but the gap is 1.25 hours, which is under 2, so the
                            ' note is still shown.
                            lblStatisticsPending.Text &= vbCrLf & vbCrLf & "Model promoted at " & m_Model.PromotionTime.ToLongTimeString & "."
                            If (m_Model.State = clsDPModel.ModelStateEnum.ProjectProcessingPending) Then
                                lblStatisticsPending.Text &= vbCrLf & "Project statistics tasks started."
                            End If
                        End If
                    End If
                    lvStatistics.Visible = False
                Else
                    grpModel.ClearText2()
                    pnlStatisticsPending.Visible = False
                    lvStatistics.Visible = True
                End If
                '
                If Not UpdateDisplay_Statistics(connection) Then
                    success = False
                    message = "UpdateDisplay_Statistics failed."
                ElseIf Not UpdateDisplay_Inputs(connection) Then
                    success = False
                    message = "UpdateDisplay_Inputs failed."
                ElseIf ModelStatisticsPending() Then
                    dgvConfusionMatrix.Visible = False
                    chtDistribution.Visible = False
                    chtScatterPlot.Visible = False
                ElseIf (m_Model.ProjectType = clsDPProject.ProjectTypeEnum.Classification) Then
                    If Not UpdateDisplay_ConfusionMatrix(connection) Then
                        success = False
                        message = "UpdateDisplay_ConfusionMatrix failed."
                    End If
                Else
                    If Not UpdateDisplay_DistibutionChart(connection) Then
                        success = False
                        message = "UpdateDisplay_DistibutionChart failed."
                    End If
                    ' During UpdateContext the scatter chart is made visible, but its data query
                    ' waits for HandleTimer. Until then it keeps whatever data it had bound
                    ' before.
                    If onUpdateContext Then
                        ' do not update scatterplot during update context
                        m_PendingScatterPlotUpdate = True
                        chtCorrect.Visible = False
                        chtScatterPlot.Visible = True
                    Else
                        If Not UpdateDisplay_ScatterPlot(connection) Then
                            success = False
                            message = "UpdateDisplay_ScatterPlot failed."
                        End If
                    End If
                End If
                '
                btnUseModel.Enabled = True
                ' Viewing data requires finished statistics and weights that have not been
                ' released. The Use Model menu stays available in both cases, because its items
                ' check these conditions themselves.
                btnViewData.Enabled = Not ModelStatisticsPending() AndAlso (m_Model.State <> clsDPModel.ModelStateEnum.GarbageCollected)
            End If
            '
            m_VariationsTried_LastUpdateUTCTime = DateTime.UtcNow
        Catch ex As Exception
            success = False
            message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
        '
        General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), message)
        Return success
    End Function
    '
    Private Function UpdateDisplay_ConfusionMatrix(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim message As String = ""
        '
        Try
            ' The grid is made visible before it is rebuilt. The later Visible check can still
            ' read False if a parent container is hidden, and in that case the redraw is retried
            ' by HandleTimer.
            dgvConfusionMatrix.Visible = True
            dgvConfusionMatrix.SuspendLayout()
            '
            chtDistribution.Visible = False
            grpAnalysisBottom.Text = "Confusion Matrix"
            grpAnalysisBottom.Text2 = "Columns=Desired"
            ' The table is emptied in place and bound again once its columns are rebuilt: Mono's
            ' grid makes no columns for columns added to a table it is already bound to.
            dgvConfusionMatrix.DataSource = Nothing
            m_ConfusionTable.Clear()
            m_ConfusionTable.Columns.Clear()
            dgvConfusionMatrix.DefaultCellStyle.ForeColor = SystemColors.ControlText
            dgvConfusionMatrix.DefaultCellStyle.SelectionForeColor = dgvConfusionMatrix.DefaultCellStyle.ForeColor
            dgvConfusionMatrix.DefaultCellStyle.SelectionBackColor = dgvConfusionMatrix.DefaultCellStyle.BackColor
            '
            Dim column As DataColumn
            '
            column = New DataColumn
            column.DataType = Type.GetType("System.String")
            ' The first column holds the row labels as text. Every later column is numeric and
            ' stands for one desired class, labelled by ConfusionMatrixLabel with True.
            column.ColumnName = " "
            m_ConfusionTable.Columns.Add(column)
            For classIndex As Integer = 0 To m_Model.NumberOfClasses - 1
                column = New DataColumn
                column.DataType = Type.GetType("System.Double")
                column.ColumnName = m_Model.ConfusionMatrixLabel(classIndex, True, connection)
                m_ConfusionTable.Columns.Add(column)
            Next
            dgvConfusionMatrix.DataSource = m_ConfusionTable
            ' Sorting is disabled because the coloring loops below address cells by row and column
            ' index. A sorted grid would put the colors on the wrong cells.
            For Each col As DataGridViewColumn In dgvConfusionMatrix.Columns
                col.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            '
            Dim resultCorrectCount As Long = 0
            Dim resultTotalCount As Long = 0
            Dim desiredCounts(m_Model.NumberOfClasses - 1) As Long
            Dim row As DataRow
            '
            For desIndex As Integer = 0 To m_Model.NumberOfClasses - 1
                desiredCounts(desIndex) = 0
            Next
            ' One row per resulting (output) class and one column per desired class. Each cell
            ' holds the count for a desired/result pair; the loop also builds the column totals,
            ' the grand total and the diagonal (correct) total.
            For resIndex As Integer = 0 To m_Model.NumberOfClasses - 1
                row = m_ConfusionTable.NewRow
                row.Item(0) = m_Model.ConfusionMatrixLabel(resIndex, False, connection)
                For desIndex As Integer = 0 To m_Model.NumberOfClasses - 1
                    row.Item(desIndex + 1) = m_Model.Statistics_ConfusionMatrix(m_DataAllocationSet, desIndex, resIndex)
                    desiredCounts(desIndex) += m_Model.Statistics_ConfusionMatrix(m_DataAllocationSet, desIndex, resIndex)
                    resultTotalCount += m_Model.Statistics_ConfusionMatrix(m_DataAllocationSet, desIndex, resIndex)
                    If (resIndex = desIndex) Then
                        resultCorrectCount += m_Model.Statistics_ConfusionMatrix(m_DataAllocationSet, desIndex, resIndex)
                    End If
                Next
                m_ConfusionTable.Rows.Add(row)
            Next
            dgvConfusionMatrix.AutoResizeColumns()
            '
            Dim addColor As Color = Color.White
            Dim value As Double
            For desIndex As Integer = 0 To m_Model.NumberOfClasses - 1
                For resIndex As Integer = 0 To m_Model.NumberOfClasses - 1
                    If desiredCounts(desIndex) > 0 Then
                        ' Each cell's share of its desired column, in percent. The diagonal gets a
                        ' green tint and off-diagonal cells a red tint. For example, 80 on the
                        ' diagonal gives RGB(175, 235, 175), and 20 off the diagonal gives
                        ' RGB(250, 235, 235).
                        value = m_Model.Statistics_ConfusionMatrix(m_DataAllocationSet, desIndex, resIndex, connection) / desiredCounts(desIndex) * 100
                        If (resIndex = desIndex) Then
                            addColor = Color.FromArgb(CInt(255 - value), CInt(255 - value / 4), CInt(255 - value))
                        Else
                            addColor = Color.FromArgb(CInt(255 - value / 4), CInt(255 - value), CInt(255 - value))
                        End If
                        dgvConfusionMatrix.Item(desIndex + 1, resIndex).Style.BackColor = addColor
                    Else
                        ' A desired class with no samples has no percentage to compute, so its
                        ' whole column is shown in gray.
                        dgvConfusionMatrix.Item(desIndex + 1, resIndex).Style.BackColor = System.Drawing.Color.LightGray
                    End If
                    ' The selection colors are copied from the cell colors, so selecting a cell
                    ' does not hide its shading.
                    dgvConfusionMatrix.Item(desIndex + 1, resIndex).Style.SelectionBackColor = dgvConfusionMatrix.Item(desIndex + 1, resIndex).Style.BackColor
                    dgvConfusionMatrix.Item(desIndex + 1, resIndex).Style.SelectionForeColor = dgvConfusionMatrix.Item(desIndex + 1, resIndex).Style.ForeColor
                Next
            Next
            If Not dgvConfusionMatrix.Visible Then
                m_PendingUpdateWhenVisible = True
            End If
            '
            For col As Integer = 0 To m_Model.NumberOfClasses - 1
                dgvConfusionMatrix.Item(0, col).Style.SelectionBackColor = dgvConfusionMatrix.Item(0, col).Style.BackColor
                dgvConfusionMatrix.Item(0, col).Style.SelectionForeColor = dgvConfusionMatrix.Item(0, col).Style.ForeColor
            Next
            '
            chtScatterPlot.Visible = False
            chtCorrect.Visible = True
            grpAnalysisTop.Text = "Distribution of Outputs"
            grpAnalysisTop.ClearText2()
            chtCorrect.Series(0).Points.Clear()
            ' Plots the fraction of all samples predicted correctly, then, for each output class,
            ' the fraction wrongly predicted as that class. For example, with 100 samples, 85
            ' correct and 10 wrongly called class 2, the chart shows "Correct" at 0.85 and "Out
            ' #2" at 0.10. Classes with no wrong predictions are left out.
            If resultTotalCount > 0 Then
                chtCorrect.Series(0).Points.AddXY("Correct", resultCorrectCount / resultTotalCount)
                For resultIndex As Integer = 0 To m_Model.NumberOfClasses - 1
                    Dim countIncorrect As Long = 0
                    For desiredIndex As Integer = 0 To m_Model.NumberOfClasses - 1
                        If (resultIndex <> desiredIndex) Then
                            countIncorrect += m_Model.Statistics_ConfusionMatrix(m_DataAllocationSet, desiredIndex, resultIndex, connection)
                        End If
                    Next
                    If (countIncorrect > 0) Then
                        chtCorrect.Series(0).Points.AddXY("Out #" & resultIndex + 1, countIncorrect / resultTotalCount)
                    End If
                Next
            End If
            dgvConfusionMatrix.ResumeLayout()
        Catch ex As Exception
            success = False
            message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
        '
        General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), message)
        Return success
    End Function
    '
    Private Function UpdateDisplay_DistibutionChart(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim countMajor As Long = 0
        Dim countTotal As Long = 0
        '
        chtDistribution.Visible = True
        dgvConfusionMatrix.Visible = False
        grpAnalysisBottom.Text = "Error Distribution (Standard Dev.)"
        grpAnalysisBottom.Text2 = ""
        chtDistribution.Series(0).Points.Clear()
        ' 19 bins, indexed 0 to 18, are mapped to x = (index - 9) * 0.5, which covers -4.5 to +4.5
        ' standard deviations in half steps. Bin 9 is x = 0 and bin 3 is x = -3.0. This method has
        ' no Try, so an exception reaches UpdateDisplay's handler.
        For index As Double = 0 To 18
            chtDistribution.Series(0).Points.AddXY((index - 9) * 0.5, m_Model.Statistics_ErrorDistribution(m_DataAllocationSet, CInt(index)))
            countTotal += m_Model.Statistics_ErrorDistribution(m_DataAllocationSet, CInt(index), connection)
            If index = 9 Then
                countMajor += m_Model.Statistics_ErrorDistribution(m_DataAllocationSet, CInt(index), connection)
            End If
        Next
        '
        Return success
    End Function
    '
    Private Function UpdateDisplay_Inputs(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim theModel As clsDPModel
        Dim hasData As Boolean
        Dim modelPrefix As String
        Dim fields() As String
        Dim modelInput As clsDPModelInput
        '
        lvInputs.Enabled = True
        lvInputs.SuspendLayout()
        lvInputs.Items.Clear()
        ' One two-element array is refilled for each row: the display name, then the sensitivity.
        ReDim fields(1)
        modelPrefix = ""
        theModel = m_Model
        hasData = False
        '
        If (m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Testing) Then
            If Not theModel Is Nothing Then
                ' This depends on the enum order: every state from ExperimentProcessingCompleted
                ' upward counts as having data, except GarbageCollected.
                hasData = (theModel.State >= clsDPModel.ModelStateEnum.ExperimentProcessingCompleted) AndAlso (theModel.State <> clsDPModel.ModelStateEnum.GarbageCollected)
            End If
        Else
            ' For Leave-N-Out, the inputs shown belong to the model of the project task whose
            ' source is this model's task. If there is no such task, the list reads "Not
            ' Available".
            If (m_AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut) Then
                Dim task As clsDPTask = modDPDatabase.Database_ProjectTaskWithSourceTaskID(m_Model.TaskID, connection)
                If Not task Is Nothing Then
                    theModel = modDPDatabase.Database_ModelForTaskID(task.ID, , connection)
                    ' The task is needed only to look up its model, so its resources are released
                    ' right away.
                    task.ReleaseResources()
                Else
                    theModel = Nothing
                End If
                modelPrefix = "Leave-N-Out "
            End If
            If Not theModel Is Nothing Then
                ' Outside the Testing view, inputs count as available only after project
                ' processing has completed for whichever model was chosen above.
                hasData = (theModel.State = clsDPModel.ModelStateEnum.ProjectProcessingCompleted)
            End If
        End If
        '
        If Not theModel Is Nothing AndAlso hasData Then
            For Each modelInput In theModel.Inputs(connection)
                fields(0) = modelInput.DisplayName
                ' The sensitivity is formatted as a percentage with one decimal place, so 0.1234
                ' is shown as about 12.3 percent, using the current culture's format.
                fields(1) = modelInput.AveragePercentSensitivity.ToString("P1")
                '
                lvInputs.Items.Add(New ListViewItem(fields))
            Next
            grpInputs.Text = modelPrefix & "Model Inputs (" & theModel.Inputs.Count & ")"
            grpInputs.Text2 = ""
        Else
            grpInputs.Text = modelPrefix & "Model Inputs"
            grpInputs.Text2 = "Not Available"
        End If
        '
        lvInputs.ResumeLayout()
        '
        UpdateDisplay_Inputs = success
    End Function
    '
    Private Function UpdateDisplay_ScatterPlot(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim message As String = ""
        Dim filter As String
        '
        Try
            chtCorrect.Visible = False
            chtScatterPlot.Visible = True
            grpAnalysisTop.Text = "Actual vs. Desired"
            grpAnalysisTop.Text2 = "X-Axis=Desired"
            If Not m_Model Is Nothing Then
                ' The recall query needs the model's data access to be initialized first. If that
                ' fails, the method fails and the chart keeps its previous data.
                If (m_Model.Storage_InitializeDataAccess(False, connection)) Then
                    filter = m_Model.Data.RecallQuery(m_DataAllocationSet, , True, True, , , , connection)
                    m_ScatterTable = g_DBAccess.GetDataTable(filter, connection)
                    If Not m_ScatterTable Is Nothing Then
                        ' Only the first desired column (X) and the first output column (Y) are
                        ' plotted, even for models with several outputs.
                        chtScatterPlot.Series(0).XValueMember = m_Model.Data.DesiredColumns(0).ColumnName
                        chtScatterPlot.Series(0).YValueMembers = m_Model.Data.OutputColumns(0).ColumnName
                        chtScatterPlot.DataSource = m_ScatterTable
                        chtScatterPlot.DataBind()
                        m_ScatterPlotFormatPending = True
                    Else
                        success = False
                        message = "Failed to access data with query: " & filter
                    End If
                Else
                    success = False
                    message = "InitializeDataAccess failed."
                End If
            Else
                ' With no model, the method still returns True, so HandleTimer does not keep
                ' retrying.
                message = "Model not available."
            End If
            ' The flag is cleared on success and on both reported failures, so a failed query is
            ' not repeated on every tick. Only an exception leaves it set.
            m_PendingScatterPlotUpdate = False
        Catch ex As Exception
            success = False
            message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
        '
        modDPGlobals.General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), message)
        Return success
    End Function
    '
    Private Function UpdateDisplay_Statistics(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim title As String
        Dim fields() As String
        '
        lvStatistics.Enabled = True
        lvStatistics.Items.Clear()
        ' The index is reset before the list is rebuilt. It stays 0 unless the Testing view adds
        ' the Variations Tried row below.
        m_VariationsTried_Index = 0
        ReDim fields(1)
        title = ""
        '
        If (m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Testing) Then
            title = "Optimization"
        ElseIf (m_AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut) Then
            title = "Leave-N-Out Processing"
        Else
            title = "Set-Aside Data"
        End If
        grpStatistics.Text = title & " Statistics"
        '
        If Not (ModelStatisticsPending()) AndAlso Not (m_Model Is Nothing) Then
            Dim multipleOutputs As Boolean
            '
            multipleOutputs = (m_Model.NumberOfOutputs > 1)
            '
            If (m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Testing) Then
                fields(0) = "Experiment Score"
                fields(1) = m_Model.ExperimentScore.ToString("F3")
            Else
                fields(0) = "Project Score"
                fields(1) = m_Model.ProjectScore.ToString("F3")
            End If
            lvStatistics.Items.Add(New ListViewItem(fields))
            '
            fields(0) = "Topology"
            fields(1) = m_Model.TopologyName(True, connection)
            lvStatistics.Items.Add(New ListViewItem(fields))
            '
            For Each param As clsDPTaskParameter In m_Model.TopologyParameters(connection)
                If (m_Model.ParameterCanBeEvolved(param, connection)) Then
                    fields(0) = param.FullName(connection)
                    fields(1) = param.DisplayValue
                    '
                    lvStatistics.Items.Add(New ListViewItem(fields))
                End If
            Next
            '
            If (m_Model.ProjectType = clsDPProject.ProjectTypeEnum.Classification) Then
                '
                fields(0) = "Percent Correct"
                fields(1) = m_Model.Statistics_PercentCorrect(m_DataAllocationSet).ToString("P3")
                lvStatistics.Items.Add(New ListViewItem(fields))
                If multipleOutputs Then
                    fields(0) = "Avg. Class Correct"
                Else
                    fields(0) = "Percent Class Correct"
                End If
                fields(1) = m_Model.Statistics_AverageClassPercentCorrect(m_DataAllocationSet).ToString("P3")
                lvStatistics.Items.Add(New ListViewItem(fields))
                If multipleOutputs Then
                    fields(0) = "Avg. Area ROC"
                Else
                    fields(0) = "Area Under ROC"
                End If
                fields(1) = m_Model.Statistics_AverageAreaUnderROCCurve(m_DataAllocationSet).ToString("F3")
                lvStatistics.Items.Add(New ListViewItem(fields))
            End If
            If multipleOutputs Then
                fields(0) = "Avg. Correlation"
            Else
                fields(0) = "Correlation"
            End If
            fields(1) = m_Model.Statistics_AverageCorrelation(m_DataAllocationSet).ToString("F3")
            lvStatistics.Items.Add(New ListViewItem(fields))

            fields(0) = "Max. Abs. Error"
            fields(1) = m_Model.Statistics_MaximumAbsoluteError(m_DataAllocationSet).ToString("F3")
            lvStatistics.Items.Add(New ListViewItem(fields))
            If multipleOutputs Then
                fields(0) = "Avg. MAE"
            Else
                fields(0) = "Mean Abs. Error"
            End If
            fields(1) = m_Model.Statistics_AverageMeanAbsoluteError(m_DataAllocationSet).ToString("F3")
            lvStatistics.Items.Add(New ListViewItem(fields))
            If multipleOutputs Then
                fields(0) = "Avg. RMSE"
            Else
                fields(0) = "Root Mean Sq. Error"
            End If
            fields(1) = m_Model.Statistics_AverageRootMeanSquaredError(m_DataAllocationSet).ToString("F3")
            lvStatistics.Items.Add(New ListViewItem(fields))
            If multipleOutputs Then
                fields(0) = "Avg. Norm. MAE"
            Else
                fields(0) = "Normalized MAE"
            End If
            fields(1) = m_Model.Statistics_AverageNormalizedMeanAbsoluteError(m_DataAllocationSet).ToString("F3")
            lvStatistics.Items.Add(New ListViewItem(fields))
            If multipleOutputs Then
                fields(0) = "Avg. Norm. RMSE"
            Else
                fields(0) = "Normalized RMSE"
            End If
            fields(1) = m_Model.Statistics_AverageNormalizedRootMeanSquaredError(m_DataAllocationSet).ToString("F3")
            lvStatistics.Items.Add(New ListViewItem(fields))
            '
            fields(0) = "Weights"
            fields(1) = CStr(m_Model.NumberOfWeights(connection))
            lvStatistics.Items.Add(New ListViewItem(fields))
            If (m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Testing) Then
                fields(0) = "Samples/Weights"
                fields(1) = m_Model.SamplesToWeightsRatio(connection).ToString("F3")
                lvStatistics.Items.Add(New ListViewItem(fields))
                fields(0) = "Training Epochs"
                fields(1) = CStr(m_Model.TrainingEpochs)
                lvStatistics.Items.Add(New ListViewItem(fields))
                fields(0) = "Epoch of Best"
                fields(1) = CStr(m_Model.TrainingEpochOfBest)
                lvStatistics.Items.Add(New ListViewItem(fields))
                fields(0) = "Training Time"
                fields(1) = FormatTimeInSeconds(m_Model.TrainingSeconds)
                lvStatistics.Items.Add(New ListViewItem(fields))
                '
                Dim improvement As Double
                Dim isImprovement As Boolean
                '
                fields(0) = "Evolution From Parent"
                isImprovement = False
                improvement = m_Model.ImprovementFromParentModel(isImprovement, connection)
                If (isImprovement) Then
                    fields(1) = improvement.ToString("F3")
                    ' Zero and positive values get an explicit plus sign, so 0.25 is shown as
                    ' "+0.250" and -0.2 as "-0.200". If the model reports no measurable
                    ' improvement, "n/a" is shown instead.
                    If (improvement >= 0) Then
                        fields(1) = "+" & fields(1)
                    End If
                Else
                    fields(1) = "n/a"
                End If
                lvStatistics.Items.Add(New ListViewItem(fields))
                '
                m_VariationsTried_Index = lvStatistics.Items.Count
                fields(0) = "Variations Tried"
                fields(1) = m_Model.VariationsTriedString(connection)
                lvStatistics.Items.Add(New ListViewItem(fields))
                m_VariationsTried_LastUpdateUTCTime = DateTime.UtcNow
            Else
                ' In the set-aside view there is no variations row, so the timer refresh has
                ' nothing to update.
                m_VariationsTried_Index = 0
            End If
        End If
        '
        UpdateDisplay_Statistics = success
    End Function
    '
    Private Function UpdateDisplay_VariationsTried(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        '
        If Not (m_Model Is Nothing) AndAlso (m_VariationsTried_Index > 0) Then
            ' Only the value text of the stored row is replaced, without rebuilding the list. This
            ' relies on lvStatistics keeping its layout from the last UpdateDisplay_Statistics
            ' call.
            lvStatistics.Items(m_VariationsTried_Index).SubItems(1).Text = m_Model.VariationsTriedString(connection)
            m_VariationsTried_LastUpdateUTCTime = DateTime.UtcNow

        End If
        '
        Return success
    End Function
    '
    Private Sub lvInputs_Resize(sender As Object, e As EventArgs) Handles lvInputs.Resize
        ' The static flag lasts across calls, so a Resize raised again while the widths are being
        ' set returns at once instead of recursing.
        Static resizing As Boolean = False
        '
        Try
            If Not resizing Then
                If Not lvInputs Is Nothing Then
                    If Not lvInputs.Columns Is Nothing Then
                        If (lvInputs.Columns.Count > 1) Then
                            Try
                                resizing = True
                                ' The second column is fixed at 75 pixels and the first takes the
                                ' rest. For example, a 300-pixel list gives 300 - 22 - 75 = 203.
                                lvInputs.Columns(1).Width = 75
                                lvInputs.Columns(0).Width = lvInputs.Width - LISTVIEW_MARGIN - lvInputs.Columns(1).Width
                            Catch exInner As Exception
                            Finally
                                ' The flag is reset in Finally, so a failed width assignment,
                                ' which is ignored, cannot block later resizes.
                                resizing = False
                            End Try
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    '
    Private Sub lvStatistics_Resize(sender As Object, e As EventArgs) Handles lvStatistics.Resize
        ' Same re-entry guard as lvInputs_Resize, kept separately for this list.
        Static resizing As Boolean = False
        '
        Try
            If Not resizing Then
                If Not lvStatistics Is Nothing Then
                    If Not lvStatistics.Columns Is Nothing Then
                        If (lvStatistics.Columns.Count > 1) Then
                            Try
                                resizing = True
                                ' The value column is 100 pixels wide to fit the formatted
                                ' statistics. For example, a 300-pixel list gives a first column
                                ' of 300 - 22 - 100 = 178.
                                lvStatistics.Columns(1).Width = 100
                                lvStatistics.Columns(0).Width = lvStatistics.Width - LISTVIEW_MARGIN - lvStatistics.Columns(1).Width
                            Catch exInner As Exception
                            Finally
                                resizing = False
                            End Try
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    '
End Class
