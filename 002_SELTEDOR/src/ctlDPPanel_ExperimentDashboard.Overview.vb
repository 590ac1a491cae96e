' Drives the Overview tab of the experiment dashboard. It reloads the experiment, sets the status
' label and the Play/Pause button, and builds the halt panel, whose rich-text message holds
' clickable phrases. UpdateHaltPanel picks a status line and progress bar from the experiment
' state, then writes guidance that depends on whether a best model exists. Clicks on that text go
' through ActionForPoint to HandleRichTextAction. The grid SelectionChanged handlers pass the
' user's choice outward, while the UpdateOverview*Selection functions push the current IDs back
' into the grids. m_Experiment is shared state: UpdateExperimentControls loads it and
' UpdateHaltPanel does nothing useful until it is set.
Imports System.Data.SqlClient
Imports System.Windows.Forms.DataVisualization.Charting

Partial Friend Class ctlDPPanel_ExperimentDashboard
    Inherits ctlDPPanel

#Region "Experiment Fields and Functions"

    ''' <summary>
    ''' Returns False when there is no experiment, or when the state falls to Case Else and a best
    ''' model already exists. Every other path returns True. In the Case Else path the guidance text
    ''' is still written below. The optional connection is passed through to each database call.
    ''' </summary>
    Private Function UpdateHaltPanel(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim result As Boolean = True

        If m_Experiment IsNot Nothing Then

            ' Set to "halted" or "paused" only for those two states and left empty otherwise. The
            ' no-model branch near the end uses it to choose between the "no models were created"
            ' text and the "still building" text.
            Dim state As String = ""

            Select Case m_Experiment.State

                Case clsDPExperiment.ExperimentStateEnum.Created, clsDPExperiment.ExperimentStateEnum.PendingRouting

                    If Engine_HaveActiveProcessing() Then
                        'the engine is going - is the data a problem?

                        Dim percentComplete As Double = Database_ProjectDataCleaningPercentComplete(m_Experiment.ProjectID, connection)
                        ' percentComplete is a fraction. The bar shows only strictly between 0 and
                        ' 1, so 0.42 gives a value of 42. At 0 or below the bar hides and the
                        ' label still says cleaning; at 1 or above it says finalizing.
                        If (percentComplete > 0) AndAlso (percentComplete < 1) Then
                            lblHaltStatus.Text = "The data is being cleaned."
                            prgBigCleaningStatus.Value = CInt(percentComplete * 100)
                            prgBigCleaningStatus.Visible = True
                        Else
                            prgBigCleaningStatus.Visible = False
                            If percentComplete <= 0 Then
                                lblHaltStatus.Text = "The data is being cleaned."
                            Else
                                lblHaltStatus.Text = "The data is being finalized."
                            End If
                        End If

                    Else
                        ' With no active processing, the label tells shutdown apart from a plain
                        ' pause.
                        If Engine_IsShuttingDown() Then
                            lblHaltStatus.Text = "Engine is shutting down."
                            prgBigCleaningStatus.Visible = False
                        Else
                            lblHaltStatus.Text = "All processing is paused."
                            prgBigCleaningStatus.Visible = False
                        End If
                    End If

                Case clsDPExperiment.ExperimentStateEnum.CreatingRouting
                    lblHaltStatus.Text = "The data is being allocated."
                    prgBigCleaningStatus.Visible = False

                ' Same two labels as the idle-engine case above, chosen by whether the engine is
                ' shutting down.
                Case clsDPExperiment.ExperimentStateEnum.PendingProcessor
                    'waiting for the pausing or shutting down processor to become available
                    If Engine_IsShuttingDown() Then
                        lblHaltStatus.Text = "Engine is shutting down."
                        prgBigCleaningStatus.Visible = False
                    Else
                        lblHaltStatus.Text = "All processing is paused."
                        prgBigCleaningStatus.Visible = False
                    End If

                Case clsDPExperiment.ExperimentStateEnum.Halted
                    lblHaltStatus.Text = "The experiment has halted."
                    state = "halted"
                    prgBigCleaningStatus.Visible = False
                Case clsDPExperiment.ExperimentStateEnum.Paused
                    lblHaltStatus.Text = "The experiment is paused."
                    state = "paused"
                    prgBigCleaningStatus.Visible = False
                Case Else
                    ' Case Else covers every state not listed above, such as Processing. Until a
                    ' best model exists, the bar tracks the highest neural work unit completion.
                    ' For example, 0.25 shows 25, while 0 or 1 and above hide the bar.
                    If BestModelID() = 0 Then
                        lblHaltStatus.Text = "The first model is being generated."

                        Dim completed As Double = Database_ExperimentHighestNeuralWorkUnitCompletionPercentage(CInt(m_Experiment.ID), True, connection)
                        If completed = 0 Then
                            prgBigCleaningStatus.Visible = False
                        ElseIf completed < 1 Then
                            prgBigCleaningStatus.Value = CInt(completed * 100)
                            prgBigCleaningStatus.Visible = True
                        Else
                            prgBigCleaningStatus.Visible = False
                        End If
                    Else
                        result = False
                        prgBigCleaningStatus.Visible = False
                    End If

            End Select

            ' Passes the message box width, so the status label's font is fitted against the same
            ' width as the text below it.
            Interface_AdjustLabelFont(lblHaltStatus, rtbHaltMessage.Width)

            ' Every branch below only appends text between StartUpdate and the single EndUpdate at
            ' the end, so no path can return with the update left open.
            rtbHaltMessage.StartUpdate()

            ' Relies on the enum order: every state up to and including CreatingRouting counts as
            ' setup, before any model can exist.
            If m_Experiment.State <= clsDPExperiment.ExperimentStateEnum.CreatingRouting Then

                'still in basic setup - no models at all
                rtbHaltMessage.AddText("NeuroSolutions Infinity is currently cleaning and allocating your data.", 0, 0)
                rtbHaltMessage.AddText("As soon as this process has completed, your experiment will begin examining the inputs, " &
                                       "testing preprocessing, and building a base model to use as a starting point in the search " &
                                       "for the best model.", 0, 2)

            ElseIf m_Experiment.State = clsDPExperiment.ExperimentStateEnum.PendingProcessor Then

                'no processors available - pending processing
                rtbHaltMessage.AddText("The processing of all of the NeuroSolutions Infinity processors attached to this database is currently paused.", 0, 0)
                rtbHaltMessage.AddText("To restart processing on this computer, press the Play button in " &
                                           "the Current Processing section.", 0, 2)

            ElseIf BestModelID() > 0 Then

                ' The model is loaded only to read its testing statistics and is released straight
                ' after.
                Dim bestModel As clsDPModel = Database_ModelForModelID(BestModelID)
                If bestModel IsNot Nothing Then

                    ' Classification shows the testing-set percent correct with P1 formatting, so
                    ' 0.873 renders as about 87.3%. Other project types show the testing average
                    ' correlation with F3, so 0.91234 renders as 0.912.
                    If bestModel.ProjectType = clsDPProject.ProjectTypeEnum.Classification Then
                        rtbHaltMessage.AddText("The best model classifies correctly " & bestModel.Statistics_PercentCorrect(clsDPDataAllocation.DataAllocationSetEnum.Testing).ToString("P1") & " of the time.", 0, 0)
                    Else
                        rtbHaltMessage.AddText("The best model has a correlation of " & bestModel.Statistics_AverageCorrelation(clsDPDataAllocation.DataAllocationSetEnum.Testing).ToString("F3") & " to the desired data.", 0, 0)
                    End If

                    ' Resources are released before the reference is dropped, because nothing else
                    ' here holds the model.
                    bestModel.ReleaseResources()

                    bestModel = Nothing

                    If (m_Experiment.State = clsDPExperiment.ExperimentStateEnum.Halted) OrElse
                        (m_Experiment.State = clsDPExperiment.ExperimentStateEnum.Paused) Then

                        ' The stopping-criteria text is shown only for halted or paused
                        ' experiments. An empty description skips the heading as well, so no
                        ' orphan bold line appears.
                        Dim stoppingCriteria As String = m_Experiment.ActionDescription(True, connection)
                        If stoppingCriteria <> "" Then
                            If m_Experiment.State = clsDPExperiment.ExperimentStateEnum.Halted Then
                                rtbHaltMessage.AddText("The model was halted on the following criteria:", 0, 2, FontStyle.Bold)
                            Else
                                rtbHaltMessage.AddText("If resumed, this model will halt on the following criteria:", 0, 2, FontStyle.Bold)
                            End If
                            rtbHaltMessage.AddText(stoppingCriteria, 0, 1)
                        End If

                    End If

                Else
                    rtbHaltMessage.AddText("The best model could not be accessed.", 0, 0)
                End If

                ' Each suggested action below is preceded by this padded bullet string on its own
                ' new line.
                Dim bulletPoint As String = "   " & Chr(149) & "   "

                rtbHaltMessage.AddText("If the performance of the ", 0, 2, FontStyle.Bold)
                ' The phrase is clickable only while auto-select is off. Its action,
                ' ShowBestModel, just turns AutoselectBest on, so a link would do nothing once it
                ' is already set.
                rtbHaltMessage.AddText("best model", If(m_Subpanel_Model.AutoselectBest, RichTextActionEnum.None, RichTextActionEnum.ShowBestModel), Nothing, FontStyle.Bold)
                rtbHaltMessage.AddText(" is acceptable:", 0, 0, FontStyle.Bold)
                rtbHaltMessage.AddText(bulletPoint, 0, 1)

                ' Leave-N-out allocation has a project verification model and a refined model.
                ' Other allocation types point to the set-aside data instead.
                If m_Experiment.ProjectDataAllocationType(connection) = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut Then
                    rtbHaltMessage.AddText("View the performance of the project verification model.", RichTextActionEnum.ViewProjectDashboard)
                    rtbHaltMessage.AddText(bulletPoint, 0, 1)
                    rtbHaltMessage.AddText("Add the refined model to the Production List to apply to other data.", RichTextActionEnum.AddBestToProduction)
                Else
                    rtbHaltMessage.AddText("View the performance on the project set-aside data.", RichTextActionEnum.ViewProjectDashboard)
                    rtbHaltMessage.AddText(bulletPoint, 0, 1)
                    rtbHaltMessage.AddText("Add the model to the Production List to apply to other data.", RichTextActionEnum.AddBestToProduction)
                End If

                rtbHaltMessage.AddText("If the performance is not acceptable:", 0, 2, FontStyle.Bold)
                rtbHaltMessage.AddText(bulletPoint, 0, 1)
                rtbHaltMessage.AddText("Resume processing to allow this Experiment to try more things.", RichTextActionEnum.ResumeProcessing)
                rtbHaltMessage.AddText(bulletPoint, 0, 1)
                rtbHaltMessage.AddText("Create a new Experiment to modify the data selection or processing.", RichTextActionEnum.CreateNewExperiment)
                rtbHaltMessage.AddText(bulletPoint, 0, 1)
                rtbHaltMessage.AddText("Consider alternate ways to express underused inputs.", RichTextActionEnum.ViewInputs)
                rtbHaltMessage.AddText(bulletPoint, 0, 1)
                rtbHaltMessage.AddText("Contact support for assistance improving these results.", RichTextActionEnum.ContactSupport)

            Else

                ' state is non-empty only for halted or paused experiments. The settings and
                ' support links are offered only when halted.
                If state <> "" Then
                    'halted - no models available
                    rtbHaltMessage.AddText("No models were created before this experiment was " & state & ".", 0, 0)
                    If m_Experiment.State = clsDPExperiment.ExperimentStateEnum.Halted Then
                        rtbHaltMessage.AddText("Review the settings to adjust when the experiment is halted.", RichTextActionEnum.ViewSettings, 2)
                        rtbHaltMessage.AddText("If this appears to be due to an error, contact support.", RichTextActionEnum.ContactSupport, 2)
                    End If
                Else
                    rtbHaltMessage.AddText("NeuroSolutions Infinity is currently examining the inputs, testing preprocessing, and building a base " &
                                                 "model to use as a starting point in the search for the best model.", 0, 0)
                End If

            End If

            rtbHaltMessage.EndUpdate()

        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Maps the click position to the action stored for that stretch of text. A click that hits no
    ''' linked text falls through the Select Case in HandleRichTextAction with no effect.
    ''' </summary>
    Private Sub rtbHaltMessage_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rtbHaltMessage.MouseClick

        HandleRichTextAction(rtbHaltMessage.ActionForPoint(e.X, e.Y, 0, 0, ""))

    End Sub


    ''' <summary>
    ''' Dispatches the actions that the halt-panel links carry. Navigation actions switch panels or
    ''' request a tab. AddBestToProduction and ResumeProcessing act on the best model or on the
    ''' experiment.
    ''' </summary>
    Private Sub HandleRichTextAction(ByVal action As RichTextActionEnum)

        Select Case action

            Case RichTextActionEnum.AddBestToProduction
                If BestModelID() > 0 Then

                    Dim bestModel As clsDPModel
                    bestModel = Database_ModelForModelID(BestModelID)

                    If bestModel IsNot Nothing Then

                        ' AddBestToProduction works as a toggle. If the best model already has a
                        ' production definition, that definition is deleted and no prompt is
                        ' shown; otherwise one is created.
                        If bestModel.HasProductionDefinition Then
                            bestModel.Storage_DeleteProductionDefinition(False, "", Nothing, Nothing)
                        Else

                            ' A garbage-collected model has had its weights released, so a
                            ' production definition cannot be made from it and only a warning is
                            ' shown.
                            If bestModel.State = clsDPModel.ModelStateEnum.GarbageCollected Then
                                Dim garbageWarning As New frmDPPromptOk("Model Not Available",
                                                                        "The model weights have been released to reduce the size of the database.")
                                garbageWarning.ShowDialog()
                            Else
                                If bestModel.CreateProductionDefinition Then
                                    Dim promptOk As New frmDPPromptYesNo("Run Production Data Now",
                                                                         "This model has been added to the Production Model list on the Home screen." & ControlChars.NewLine & ControlChars.NewLine & "Would you like to run production data now?")
                                    If promptOk.ShowDialog() = Windows.Forms.DialogResult.Yes Then
                                        ' The definition ID is stored before the panel switch, so
                                        ' it is already set when the RunProduction display opens.
                                        CurrentProductionDefinitionID = bestModel.ProductionDefinitionID(True)
                                        ChangeDisplay(PanelTypeEnum.RunProduction)
                                    End If
                                Else
                                    Dim promptOk As New frmDPPromptOk("Production Model Failed",
                                                                      "The model definition could not be created.")
                                    promptOk.ShowDialog()
                                End If
                            End If
                        End If

                        ' Reached on every path once the model has loaded, including the delete,
                        ' warning and failure paths.
                        bestModel.ReleaseResources()
                    End If

                End If
            Case RichTextActionEnum.ContactSupport
                FileSystem_DisplayURLInBrowser("http://www.support.example/support/", True)
            Case RichTextActionEnum.CreateNewExperiment
                ChangeDisplay(PanelTypeEnum.CreateExperiment, CurrentProjectID)
            Case RichTextActionEnum.ResumeProcessing
                ' Reuses the Play/Pause button's own click path. PerformClick does nothing while
                ' the button is disabled, which UpdateExperimentControls does for states below
                ' Processing.
                btnPausePlay.PerformClick()
            Case RichTextActionEnum.ShowBestModel
                m_Subpanel_Model.AutoselectBest = True
            Case RichTextActionEnum.ViewInputs
                RequestTab(2)
            Case RichTextActionEnum.ViewProjectDashboard
                ChangeDisplay(PanelTypeEnum.ProjectDashboard, CurrentProjectID)
            Case RichTextActionEnum.ViewSettings
                RequestTab(6)
            Case RichTextActionEnum.ViewWorkQueue
                RequestTab(3)
        End Select

    End Sub

    ''' <summary>
    ''' Brings the overview inputs grid in line with CurrentInputExperimentColumnID. An ID of 0 or
    ''' less is a no-op that returns True. The grid is touched only while visible. When SelectID
    ''' cannot select the row, Refresh reloads the grid around that ID. Any exception returns False.
    ''' </summary>
    Private Function UpdateOverviewInputSelection() As Boolean

        Dim result As Boolean = True

        If CurrentInputExperimentColumnID > 0 Then

            Try
                If m_GridWrapper_OverviewInputs.GridIsVisible AndAlso
                    Not (m_GridWrapper_OverviewInputs.SelectID(CurrentInputExperimentColumnID)) Then

                    result = m_GridWrapper_OverviewInputs.Refresh(CurrentInputExperimentColumnID, False, False, False, Nothing)

                End If
            Catch ex As Exception
                result = False
            End Try

        End If

        Return result

    End Function

    ''' <summary>
    ''' Same syncing as for inputs, except that it also runs while the grid is hidden if auto-select
    ''' best is on, so the selection keeps following the best model. Its Refresh call differs from
    ''' the inputs version only in the fourth argument.
    ''' </summary>
    Private Function UpdateOverviewModelSelection() As Boolean

        Dim result As Boolean = True

        If CurrentModelID > 0 Then
            Try

                If m_GridWrapper_OverviewModels.GridIsVisible OrElse
                    ((m_Subpanel_Model IsNot Nothing) AndAlso (m_Subpanel_Model.AutoselectBest)) Then

                    If Not (m_GridWrapper_OverviewModels.SelectID(CurrentModelID)) Then

                        result = m_GridWrapper_OverviewModels.Refresh(CurrentModelID, False, False, True, Nothing)

                    End If
                End If
            Catch ex As Exception
                result = False
            End Try

        End If

        Return result

    End Function


    ''' <summary>
    ''' Reloads m_Experiment only when the last-load time still holds its initial sentinel or is
    ''' more than one second old; otherwise the cached object is used. With no experiment the
    ''' controls are left as they are. The function always returns True.
    ''' </summary>
    Private Function UpdateExperimentControls(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim result As Boolean = True

        If (m_ExperimentLastLoadUTCTime = #1/1/1900#) OrElse
            (DateTime.UtcNow.Subtract(m_ExperimentLastLoadUTCTime).TotalSeconds > 1.0) Then

            m_Experiment = Database_ExperimentForID(CurrentExperimentID, connection)

        End If

        If m_Experiment IsNot Nothing Then
            ' This relies on the enum order. Every state below Processing is treated as initializing,
            ' and Play stays disabled for it.
            If m_Experiment.State < clsDPExperiment.ExperimentStateEnum.Processing Then
                lblExperimentStatus.Text = "Experiment Initializing"
                btnPausePlay.Enabled = False
                btnPausePlay.Image = My.Resources.grayPause
                lblExperimentStatus.ForeColor = Color.DarkOrange
            Else
                btnPausePlay.Enabled = True
                ' Paused and Halted both show the Play image, because pressing the button resumes
                ' from either state.
                If m_Experiment.State = clsDPExperiment.ExperimentStateEnum.Paused Then
                    lblExperimentStatus.Text = "Experiment Paused (Press Play to Resume)"
                    lblExperimentStatus.ForeColor = Color.DarkOrange
                    btnPausePlay.Image = My.Resources.grayPlay
                ElseIf m_Experiment.State = clsDPExperiment.ExperimentStateEnum.Halted Then
                    lblExperimentStatus.Text = "Experiment Halted (Press Play to Resume)"
                    lblExperimentStatus.ForeColor = Color.DarkOrange
                    btnPausePlay.Image = My.Resources.grayPlay
                Else
                    btnPausePlay.Enabled = True
                    btnPausePlay.Image = My.Resources.grayPause
                    ' PendingProcessor keeps the button enabled with the Pause image but shows the
                    ' orange waiting text instead of the green processing text.
                    If m_Experiment.State = clsDPExperiment.ExperimentStateEnum.PendingProcessor Then
                        lblExperimentStatus.Text = "Experiment Waiting (Pending Processing Restart)"
                        lblExperimentStatus.ForeColor = Color.DarkOrange
                    Else
                        lblExperimentStatus.Text = "Experiment Processing"
                        lblExperimentStatus.ForeColor = Color.DarkGreen
                    End If
                End If
            End If
        End If

        Return result

    End Function
    ''' <summary>
    ''' Guarded because the resize event can arrive while the grid wrapper is still Nothing.
    ''' </summary>
    Private Sub dgvOverviewModels_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvOverviewModels.Resize
        If m_GridWrapper_OverviewModels IsNot Nothing Then
            m_GridWrapper_OverviewModels.HandleResize()
        End If
    End Sub

    Private Sub dgvOverviewInputs_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvOverviewInputs.Resize
        If m_GridWrapper_OverviewInputs IsNot Nothing Then
            m_GridWrapper_OverviewInputs.HandleResize()
        End If
    End Sub

    ''' <summary>
    ''' Forwards a user's row choice only when a current row exists, the wrapper's
    ''' IgnoreSelectionChanges flag is clear and the row has an ID cell. An ID of 0 is dropped.
    ''' </summary>
    Private Sub dgvOverviewInputs_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvOverviewInputs.SelectionChanged
        If (dgvOverviewInputs.CurrentRow IsNot Nothing) AndAlso
            Not (m_GridWrapper_OverviewInputs.IgnoreSelectionChanges) AndAlso
            (dgvOverviewInputs.CurrentRow.Cells("ID") IsNot Nothing) Then

            Dim inputExperimentColumnID As Integer = CInt(dgvOverviewInputs.CurrentRow.Cells("ID").Value)

            'smart to make sure we get good data....
            If inputExperimentColumnID <> 0 Then
                HandleNewInputSelection(inputExperimentColumnID, ItemSelectionSourceEnum.OverviewGrid, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as the inputs handler, but it also ignores changes while the Models tab is selected, so
    ''' this grid passes no selection while that tab is showing.
    ''' </summary>
    Private Sub dgvOverviewModels_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvOverviewModels.SelectionChanged
        If (dgvOverviewModels.CurrentRow IsNot Nothing) AndAlso
            Not (m_GridWrapper_OverviewModels.IgnoreSelectionChanges) AndAlso
            (dgvOverviewModels.CurrentRow.Cells("ID") IsNot Nothing) AndAlso tctExperimentTabs.SelectedTab IsNot tabModels Then

            Dim modelID As Integer = CInt(dgvOverviewModels.CurrentRow.Cells("ID").Value)

            'smart to make sure we get good data....
            If modelID <> 0 Then
                HandleNewModelSelection(modelID, ItemSelectionSourceEnum.OverviewGrid)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the best-over-time state and all six charts. It always returns True. Each chart is
    ''' seeded with a starting point at x = 0 that matches the running-best start values, so a later
    ''' best has a line to extend from.
    ''' </summary>
    Private Function InitializeBestOverTime(Optional ByVal alternateScale As BestOverTimeScaleEnum = BestOverTimeScaleEnum.Seconds) As Boolean

        Dim result As Boolean = True

        ' Resets the elapsed-seconds marker to zero before the charts are rebuilt.
        m_BestOverTime_LastSeconds = 0

        m_BestOverTime_Scale = alternateScale

        ' This assumes the enum values from Score to NMAE are contiguous, and that
        ' m_BestOverTime_BestValue is sized to hold NMAE. NMAE and NRMSE are errors where lower
        ' is better, so their running best starts at 1. All the others start at 0.
        For tempChartType As BestOverTimeChartEnum = BestOverTimeChartEnum.Score To BestOverTimeChartEnum.NMAE
            If tempChartType = BestOverTimeChartEnum.NMAE OrElse tempChartType = BestOverTimeChartEnum.NRMSE Then
                m_BestOverTime_BestValue(tempChartType) = 1.0
            Else
                m_BestOverTime_BestValue(tempChartType) = 0.0
            End If
        Next

        ' Series 0 and 1 exist on all six charts. Only the ranking chart has a series 2, which is
        ' cleared separately below.
        For tempIndex As Integer = 0 To 1
            chtRanking.Series.Item(tempIndex).Points.Clear()
            chtPercentCorrect.Series.Item(tempIndex).Points.Clear()
            chtAreaUnderROC.Series.Item(tempIndex).Points.Clear()
            chtCorrelation.Series.Item(tempIndex).Points.Clear()
            chtNRMSE.Series.Item(tempIndex).Points.Clear()
            chtNMAE.Series.Item(tempIndex).Points.Clear()
        Next

        chtRanking.Series.Item(2).Points.Clear()

        chtRanking.Series.Item(0).Points.AddXY(0, 0)
        chtPercentCorrect.Series.Item(0).Points.AddXY(0, 0)
        chtAreaUnderROC.Series.Item(0).Points.AddXY(0, 0)
        chtCorrelation.Series.Item(0).Points.AddXY(0, 0)
        ' The error charts start at y = 1, matching the running best of 1.0 set above, while the
        ' others start at 0.
        chtNRMSE.Series.Item(0).Points.AddXY(0, 1)
        chtNMAE.Series.Item(0).Points.AddXY(0, 1)

        chtRanking.ChartAreas.Item(0).AxisX.Minimum = 0
        chtPercentCorrect.ChartAreas.Item(0).AxisX.Minimum = 0
        chtAreaUnderROC.ChartAreas.Item(0).AxisX.Minimum = 0
        chtCorrelation.ChartAreas.Item(0).AxisX.Minimum = 0
        chtNRMSE.ChartAreas.Item(0).AxisX.Minimum = 0
        chtNMAE.ChartAreas.Item(0).AxisX.Minimum = 0


        chtRanking.ChartAreas.Item(0).AxisY.Minimum = 0
        chtPercentCorrect.ChartAreas.Item(0).AxisY.Minimum = 0
        chtAreaUnderROC.ChartAreas.Item(0).AxisY.Minimum = 0
        chtCorrelation.ChartAreas.Item(0).AxisY.Minimum = 0
        chtNRMSE.ChartAreas.Item(0).AxisY.Minimum = 0
        chtNMAE.ChartAreas.Item(0).AxisY.Minimum = 0

        ' Each X-axis title is "Processing " followed by the name of the chosen scale, so the
        ' default Seconds scale labels every chart the same way.
        chtRanking.ChartAreas.Item(0).AxisX.Title = "Processing " & BestOverTimeScaleEnumString(CInt(m_BestOverTime_Scale))
        chtPercentCorrect.ChartAreas.Item(0).AxisX.Title = "Processing " & BestOverTimeScaleEnumString(CInt(m_BestOverTime_Scale))
        chtAreaUnderROC.ChartAreas.Item(0).AxisX.Title = "Processing " & BestOverTimeScaleEnumString(CInt(m_BestOverTime_Scale))
        chtCorrelation.ChartAreas.Item(0).AxisX.Title = "Processing " & BestOverTimeScaleEnumString(CInt(m_BestOverTime_Scale))

        chtNRMSE.ChartAreas.Item(0).AxisX.Title = "Processing " & BestOverTimeScaleEnumString(CInt(m_BestOverTime_Scale))
        chtNMAE.ChartAreas.Item(0).AxisX.Title = "Processing " & BestOverTimeScaleEnumString(CInt(m_BestOverTime_Scale))

        Return result

    End Function

#End Region

End Class
