' Builds a worksheet named "Model Overview" in an Excel workbook reached through late-bound Object
' references. The sheet holds header text, model descriptions, a statistics table comparing the
' optimization and project data sets, and per-input sensitivities, followed by two prediction
' visualizations. Export_ModelOverview reads everything from the form's m_Model and hands the
' optional connection on to the header, description and visualization calls. The fixed rows of the
' statistics block set where visualization data starts, and the second visualization is placed
' from the visualization variables as they stand after the first call, so the two calls must stay
' in this order.
Imports System.Reflection

Partial Class frmDPExportMenuExcel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only if no checked step failed; otherwise it keeps one reason string, passes it
    ''' to General_GenerateFailMessage and returns False. The workbook and sheet are typed Object,
    ''' so every Excel member used here (Name, Range, Cells, Font, NumberFormat) is resolved at run
    ''' time.
    ''' </summary>
    Protected Function Export_ModelOverview(ByRef objXLWorkbook As Object, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnResult As Boolean
        Dim strFailReason As String
        Dim objXLWorksheetOverview As Object
        Dim lngWriteStartRow As Integer
        Dim intStatisticsRow As Integer
        Dim objInput As clsDPModelInput
        Dim intLastVisualizationState As Integer
        Dim intMaxVisualizationRow As Integer 'For computation of where to start visualization sheet data.
        Dim intVizRow As Integer
        Dim intRegressionOffset As Integer

        ' Starts as success; each failing check below sets it False and records a reason.
        blnResult = True
        strFailReason = ""

        Try
            'Check for valid model.
            If (Not m_Model Is Nothing) Then

                ' XLAddSheet can yield Nothing, which is handled by the Else branch near the end
                ' rather than by an exception.
                objXLWorksheetOverview = XLAddSheet(objXLWorkbook)

                If (Not objXLWorksheetOverview Is Nothing) Then

                    objXLWorksheetOverview.Name = "Model Overview"

                    ' A header failure does not leave the method; the remaining sheet code still
                    ' runs, with blnResult already False.
                    If (Not Export_Header(objXLWorksheetOverview, connection)) Then
                        blnResult = False
                        strFailReason = "Export_Header failed."
                    End If

                    ' The title sits at row 5, column 1, and the three description lines go in
                    ' column 2 of rows 6 to 8.
                    XLFillCellSuccessive(blnResult, "Model Overview", objXLWorksheetOverview, 5, 1)
                    objXLWorksheetOverview.Range(objXLWorksheetOverview.Cells(5, 1), objXLWorksheetOverview.Cells(5, 1)).Font.bold = True

                    XLFillCellSuccessive(blnResult, m_Model.Report_ProjectDesiredDescription(connection), objXLWorksheetOverview, 6, 2)
                    XLFillCellSuccessive(blnResult, m_Model.Report_ProjectDataDescription(connection), objXLWorksheetOverview, 7, 2)

                    'Experiment Row
                    XLFillCellSuccessive(blnResult, m_Model.Report_ExperimentDescription(connection), objXLWorksheetOverview, 8, 2)

                    'Model Experiment/Project Data Allocation Row
                    XLFillCellSuccessive(blnResult, "Model Statistics", objXLWorksheetOverview, 11, 1)

                    ' Statistics table layout: labels in column 1, optimization-set values in
                    ' column 3, project-set values in column 4; row 11 holds the headings, bolded
                    ' across columns 1 to 4.
                    XLFillCellSuccessive(blnResult, "Exper.", objXLWorksheetOverview, 11, 3)
                    XLFillCellSuccessive(blnResult, "Project", objXLWorksheetOverview, 11, 4)
                    objXLWorksheetOverview.Range(objXLWorksheetOverview.Cells(11, 1), objXLWorksheetOverview.Cells(11, 4)).Font.bold = True

                    XLFillCellSuccessive(blnResult, "Data Set", objXLWorksheetOverview, 12, 1)
                    XLFillCellSuccessive(blnResult, "Optim.", objXLWorksheetOverview, 12, 3)

                    ' Only LeaveNOut gets its own label; every other allocation type is shown as
                    ' Set-Aside.
                    If (m_Model.ProjectAllocationType(connection) = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut) Then
                        XLFillCellSuccessive(blnResult, "Leave-N-Out", objXLWorksheetOverview, 12, 4)
                    Else
                        XLFillCellSuccessive(blnResult, "Set-Aside", objXLWorksheetOverview, 12, 4)
                    End If

                    XLFillCellSuccessive(blnResult, "Score", objXLWorksheetOverview, 13, 1)

                    XLFillCellSuccessive(blnResult, m_Model.ExperimentScore, objXLWorksheetOverview, 13, 3)
                    XLFillCellSuccessive(blnResult, m_Model.ProjectScore, objXLWorksheetOverview, 13, 4)
                    ' Scores show three decimals, so a value of 0.8 displays as 0.800.
                    objXLWorksheetOverview.Range(objXLWorksheetOverview.Cells(13, 3), objXLWorksheetOverview.Cells(13, 4)).NumberFormat = "0.000"

                    ' The offset pushes the shared statistic rows down by two when the
                    ' classification-only rows 14 and 15 are written; for any other project type
                    ' those shared rows start at 14.
                    intRegressionOffset = 0

                    If (m_Model.ProjectType = clsDPProject.ProjectTypeEnum.Classification) Then

                        intRegressionOffset = 2

                        XLFillCellSuccessive(blnResult, "Percent Correct", objXLWorksheetOverview, 14, 1)

                        ' Testing values go in the Exper. column and SetAside values in the
                        ' Project column, matching the headings on row 11.
                        XLFillCellSuccessive(blnResult, m_Model.Statistics_PercentCorrect(clsDPDataAllocation.DataAllocationSetEnum.Testing), objXLWorksheetOverview, 14, 3)
                        XLFillCellSuccessive(blnResult, m_Model.Statistics_PercentCorrect(clsDPDataAllocation.DataAllocationSetEnum.SetAside), objXLWorksheetOverview, 14, 4)
                        ' The percent format multiplies by 100 for display, so 0.9 shows as
                        ' 90.00%.
                        objXLWorksheetOverview.Range(objXLWorksheetOverview.Cells(14, 3), objXLWorksheetOverview.Cells(14, 4)).NumberFormat = "0.00%"

                        XLFillCellSuccessive(blnResult, "Avg. Area ROC", objXLWorksheetOverview, 15, 1)

                        XLFillCellSuccessive(blnResult, m_Model.Statistics_AverageAreaUnderROCCurve(clsDPDataAllocation.DataAllocationSetEnum.Testing), objXLWorksheetOverview, 15, 3)
                        XLFillCellSuccessive(blnResult, m_Model.Statistics_AverageAreaUnderROCCurve(clsDPDataAllocation.DataAllocationSetEnum.SetAside), objXLWorksheetOverview, 15, 4)
                        objXLWorksheetOverview.Range(objXLWorksheetOverview.Cells(15, 3), objXLWorksheetOverview.Cells(15, 4)).NumberFormat = "0.000"

                    End If

                    'Training statistics
                    '-------------------------------------------------------------------------
                    XLFillCellSuccessive(blnResult, "Avg. Correlation", objXLWorksheetOverview, 14 + intRegressionOffset, 1)
                    ' Example: for a classification project the offset is 2, so Avg. Correlation
                    ' lands on row 16 and Training Seconds on row 21; for other types they take
                    ' rows 14 and 19.
                    XLFillCellSuccessive(blnResult, m_Model.Statistics_AverageCorrelation(clsDPDataAllocation.DataAllocationSetEnum.Testing), objXLWorksheetOverview, 14 + intRegressionOffset, 3)
                    XLFillCellSuccessive(blnResult, m_Model.Statistics_AverageCorrelation(clsDPDataAllocation.DataAllocationSetEnum.SetAside), objXLWorksheetOverview, 14 + intRegressionOffset, 4)
                    objXLWorksheetOverview.Range(objXLWorksheetOverview.Cells(14 + intRegressionOffset, 3), objXLWorksheetOverview.Cells(14 + intRegressionOffset, 4)).NumberFormat = "0.000"

                    XLFillCellSuccessive(blnResult, "Avg. Norm. MSE", objXLWorksheetOverview, 15 + intRegressionOffset, 1)
                    XLFillCellSuccessive(blnResult, m_Model.Statistics_AverageNormalizedRootMeanSquaredError(clsDPDataAllocation.DataAllocationSetEnum.Testing), objXLWorksheetOverview, 15 + intRegressionOffset, 3)
                    XLFillCellSuccessive(blnResult, m_Model.Statistics_AverageNormalizedRootMeanSquaredError(clsDPDataAllocation.DataAllocationSetEnum.SetAside), objXLWorksheetOverview, 15 + intRegressionOffset, 4)
                    objXLWorksheetOverview.Range(objXLWorksheetOverview.Cells(15 + intRegressionOffset, 3), objXLWorksheetOverview.Cells(15 + intRegressionOffset, 4)).NumberFormat = "0.000"

                    XLFillCellSuccessive(blnResult, "Avg. Norm. MAE", objXLWorksheetOverview, 16 + intRegressionOffset, 1)
                    XLFillCellSuccessive(blnResult, m_Model.Statistics_AverageNormalizedMeanAbsoluteError(clsDPDataAllocation.DataAllocationSetEnum.Testing), objXLWorksheetOverview, 16 + intRegressionOffset, 3)
                    XLFillCellSuccessive(blnResult, m_Model.Statistics_AverageNormalizedMeanAbsoluteError(clsDPDataAllocation.DataAllocationSetEnum.SetAside), objXLWorksheetOverview, 16 + intRegressionOffset, 4)
                    objXLWorksheetOverview.Range(objXLWorksheetOverview.Cells(16 + intRegressionOffset, 3), objXLWorksheetOverview.Cells(16 + intRegressionOffset, 4)).NumberFormat = "0.000"

                    XLFillCellSuccessive(blnResult, "Max. Abs. Error", objXLWorksheetOverview, 17 + intRegressionOffset, 1)
                    XLFillCellSuccessive(blnResult, m_Model.Statistics_MaximumAbsoluteError(clsDPDataAllocation.DataAllocationSetEnum.Testing), objXLWorksheetOverview, 17 + intRegressionOffset, 3)
                    XLFillCellSuccessive(blnResult, m_Model.Statistics_MaximumAbsoluteError(clsDPDataAllocation.DataAllocationSetEnum.SetAside), objXLWorksheetOverview, 17 + intRegressionOffset, 4)
                    objXLWorksheetOverview.Range(objXLWorksheetOverview.Cells(17 + intRegressionOffset, 3), objXLWorksheetOverview.Cells(17 + intRegressionOffset, 4)).NumberFormat = "0.000"

                    XLFillCellSuccessive(blnResult, "Training Epochs", objXLWorksheetOverview, 18 + intRegressionOffset, 1)
                    ' Epochs and seconds are written only in the Exper. column and get no number
                    ' format.
                    XLFillCellSuccessive(blnResult, m_Model.TrainingEpochs, objXLWorksheetOverview, 18 + intRegressionOffset, 3)

                    XLFillCellSuccessive(blnResult, "Training Seconds", objXLWorksheetOverview, 19 + intRegressionOffset, 1)
                    XLFillCellSuccessive(blnResult, m_Model.TrainingSeconds, objXLWorksheetOverview, 19 + intRegressionOffset, 3)

                    'Input Statistics
                    '-------------------------------------------------------------------------

                    XLFillCellSuccessive(blnResult, "Input Statistics", objXLWorksheetOverview, 11, 8)
                    ' Input statistics start in column 8, with their heading on row 11, the same
                    ' row as the Model Statistics heading.
                    objXLWorksheetOverview.Range(objXLWorksheetOverview.Cells(11, 8), objXLWorksheetOverview.Cells(11, 8)).Font.bold = True

                    ' Starts at row 12 and advances once per input, so after the loop it points at
                    ' the first empty row; with no inputs it stays at 12.
                    intStatisticsRow = 12
                    For Each objInput In m_Model.Inputs
                        XLFillCellSuccessive(blnResult, objInput.DisplayName, objXLWorksheetOverview, intStatisticsRow, 8)
                        ' The sensitivity goes in the column given by HISTOGRAM_HEIGHT and is
                        ' shown as a percentage with one decimal.
                        XLFillCellSuccessive(blnResult, objInput.AveragePercentSensitivity, objXLWorksheetOverview, intStatisticsRow, HISTOGRAM_HEIGHT)
                        objXLWorksheetOverview.Range(objXLWorksheetOverview.Cells(intStatisticsRow, HISTOGRAM_HEIGHT), objXLWorksheetOverview.Cells(intStatisticsRow, HISTOGRAM_HEIGHT)).NumberFormat = "0.0%"
                        intStatisticsRow += 1
                    Next objInput

                    ' The visualization start row is whichever is lower on the sheet: two rows
                    ' below Training Seconds (21 + offset) or one row below the last input.
                    ' Example: a classification project with 15 inputs gives 23 from the
                    ' statistics block and 27 + 1 = 28 from the inputs, so 28 is used.
                    intMaxVisualizationRow = 21 + intRegressionOffset
                    intVizRow = 1
                    If (intStatisticsRow + 1) > intMaxVisualizationRow Then
                        intMaxVisualizationRow = intStatisticsRow + 1
                    End If

                    'Add prediction visualization
                    '-------------------------------------------------------------------------

                    'OPTIMIZATION SET VISUALIZATION
                    intLastVisualizationState = 0
                    ' Both counters begin at 0, and intVizRow at 1, before the optimization-set
                    ' call; the project-set call reuses the same variables afterwards.
                    lngWriteStartRow = 0
                    If (Not Export_ModelOverview_Visualization(objXLWorksheetOverview,
                                 clsDPDataAllocation.DataAllocationSetEnum.Testing,
                                 intMaxVisualizationRow,
                                 intVizRow,
                                 intLastVisualizationState,
                                 lngWriteStartRow,
                                 connection)) Then
                        ' Only the first failure's reason is kept, so an earlier reason is not
                        ' overwritten, and the project-set visualization is still attempted.
                        If (blnResult) Then
                            blnResult = False
                            strFailReason = "Export_ModelOverview_Visualization failed for optimization set."
                        End If
                    End If

                    'PROJECT/TEST SET VISUALIZATION
                    intMaxVisualizationRow = intMaxVisualizationRow + intLastVisualizationState
                    ' The project-set visualization is positioned after the optimization-set one
                    ' by adding intLastVisualizationState to the sheet row and lngWriteStartRow to
                    ' intVizRow, using whatever values they hold after the first call; if both
                    ' were still 0, the second call would get the same start positions as the
                    ' first.
                    intVizRow = intVizRow + lngWriteStartRow
                    If (Not Export_ModelOverview_Visualization(objXLWorksheetOverview,
                                                           clsDPDataAllocation.DataAllocationSetEnum.SetAside,
                                                           intMaxVisualizationRow,
                                                           intVizRow,
                                                           intLastVisualizationState,
                                                           lngWriteStartRow,
                                                           connection)) Then
                        If (blnResult) Then
                            blnResult = False
                            strFailReason = "Export_ModelOverview_Visualization failed for project set."
                        End If
                    End If

                Else
                    ' There is no sheet to write into, so nothing else is attempted.
                    blnResult = False
                    strFailReason = "Could not add 'Model Overview' sheet."
                End If
            Else
                ' Without m_Model, no sheet is added to the workbook.
                blnResult = False
                strFailReason = "Model not available."
            End If

        Catch ex As Exception
            ' Any exception, including a failing late-bound Excel call, replaces whatever reason
            ' was recorded with text built from the exception.
            blnResult = False
            strFailReason = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
        End Try

        ' Runs on every path, success or failure, with blnResult and the single stored reason.
        General_GenerateFailMessage(blnResult, MethodBase.GetCurrentMethod(), strFailReason, "")
        Export_ModelOverview = blnResult

    End Function
End Class
