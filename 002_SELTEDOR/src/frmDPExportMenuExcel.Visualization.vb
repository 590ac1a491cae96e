' Writes a model overview block into an Excel worksheet through late-bound object calls, which
' Option Strict Off permits. Classification models get a confusion matrix with per-cell fill
' colors; other project types get a 19-bin error distribution table and a column chart drawn from
' it. Each failing step records its reason in one message string rather than throwing. The reason
' goes to General_GenerateFailMessage at the end, and the ByRef offsets tell the caller where the
' next block can go.
Option Strict Off
Option Explicit On

Imports System.Reflection

Partial Friend Class frmDPExportMenuExcel
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only if no step failed. offsetRows and offsetColumns are set only on the model
    ''' branches, so they keep the caller's values when the model is missing or an exception occurs
    ''' before they are assigned.
    ''' </summary>
    Protected Function Export_ModelOverview_Visualization( _
            ByRef objXLSheet As Object, _
            ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, _
            ByVal startRow As Integer, _
            ByVal startColumn As Integer, _
            ByRef offsetRows As Integer, _
            ByRef offsetColumns As Integer, _
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing _
            ) As Boolean

        Const METHOD_NAME As String = "Export_ModelOverview_Visualization"

        ' Collects the text of the most recent failure so that one message can be reported after
        ' the Try block.
        Dim Step5Line As String
        Dim blnOK As Boolean

        Dim dtmTemp As DataTable

        Dim dataAllocationSetLabel As String

        Dim i As Integer
        Dim j As Integer

        Dim colColor(,) As System.Drawing.Color

        Dim objChart As Object
        Dim objChartObj As Object

        Dim objXLRangeOverview As Object
        Dim objXLRangeCharts As Object

        Dim sLabels() As String

        Dim dblTemp As Double

        blnOK = True
        Step5Line = ""

        Try

            If (Not m_Model Is Nothing) Then

                ' Only Testing and SetAside get a suffix for the headings; any other set leaves
                ' the headings plain.
                dataAllocationSetLabel = ""
                If (dataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Testing) Then
                    dataAllocationSetLabel = " (Experiment)"
                ElseIf (dataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside) Then
                    dataAllocationSetLabel = " (Project)"
                End If

                dtmTemp = Nothing

                If (m_Model.ProjectType = clsDPProject.ProjectTypeEnum.Classification) Then

                    XLFillCellSuccessive(blnOK, _
                                        "Confusion Matrix" & dataAllocationSetLabel, _
                                        objXLSheet, _
                                        startRow, startColumn)


                    objXLSheet.Range(objXLSheet.Cells(startRow, startColumn), _
                                    objXLSheet.Cells(startRow, startColumn)).Font.bold = True

                    ' generate the data
                    ReDim colColor(-1, -1)

                    ' A released model is checked first so that statistics are never requested
                    ' from it.
                    If m_Model.State = clsDPModel.ModelStateEnum.GarbageCollected Then
                        blnOK = False
                        Step5Line = "Model has been released."
                    ElseIf Not m_Model.Statistics_ConfusionMatrixTable(dataAllocationSet, dtmTemp, colColor, connection) Then
                        blnOK = False
                        Step5Line = "Statistics_ConfusionMatrixTable failed."
                    Else
                        If Not dtmTemp Is Nothing Then
                            ' The table starts one row below the heading, so the heading stays at
                            ' startRow.
                            If Not XLFillCellsFromDataTable( _
                                                            objXLSheet, _
                                                            dtmTemp, _
                                                            startRow + 1, startColumn, _
                                                            True, _
                                                            True, _
                                                            False) Then
                                blnOK = False
                                Step5Line = "XLFillCellsFromDataTable failed."
                            End If
                        End If
                    End If

                    ' The failure text goes where the table would have been, one row below the
                    ' heading.
                    If Not blnOK Then
                        XLFillCellSuccessive(blnOK, _
                                            "Confusion matrix not available: " & Step5Line, _
                                            objXLSheet, _
                                            startRow + 1, startColumn)
                    End If

                    ' fill color
                    If colColor.Length > 0 Then
                    ' Each class pair is colored one row below the table's header row and one
                    ' column right of the label column. With startRow 1 and startColumn 1, pair
                    ' (0,0) lands at row 3, column 2. This expects colColor to be at least
                    ' NumberOfClasses square.
                    For i = 0 To m_Model.NumberOfClasses - 1
                        For j = 0 To m_Model.NumberOfClasses - 1
                            objXLSheet.Range( _
                                        objXLSheet.Cells(startRow + 2 + i, startColumn + 1 + j), _
                                        objXLSheet.Cells(startRow + 2 + i, startColumn + 1 + j)).Interior.Color = colColor(i, j)
                        Next j
                    Next i
                    End If


                    ' format the first column to bold
                    objXLSheet.Range(objXLSheet.Cells(startRow + 2, startColumn), _
                                     objXLSheet.Cells(startRow + 1 + m_Model.NumberOfClasses, startColumn)).Font.bold = True

                    ' Small matrices sit beside the next block; larger ones push it down. With 4
                    ' classes the caller moves 7 columns right. With 8 classes it moves 8 + 3 = 11
                    ' rows down.
                    If m_Model.NumberOfClasses <= 5 Then
                        offsetColumns = 7
                        offsetRows = 0
                    Else
                        offsetRows = m_Model.NumberOfClasses + 3
                        offsetColumns = 0
                    End If

                Else

                    ' The distribution table is placed 20 columns to the right so the chart drawn
                    ' at startColumn does not cover it.
                    XLFillCellSuccessive(blnOK, _
                                        "Error Distribution" & dataAllocationSetLabel, _
                                        objXLSheet, _
                                        startRow, startColumn + 20)
                    ' format a heading cell
                    objXLSheet.Range(objXLSheet.Cells(startRow, startColumn + 20), _
                                    objXLSheet.Cells(startRow, startColumn + 20)).Font.bold = True

                    ' Builds 19 bins whose centres run from -4.5 to +4.5 in steps of 0.5. dblTemp
                    ' 0 gives (0 - 9) * 0.5 = -4.5, 9 gives 0, and 18 gives 4.5.
                    For dblTemp = 0 To 18
                        XLFillCellSuccessive(blnOK, _
                                            (dblTemp - 9) * 0.5, _
                                            objXLSheet, _
                                            CInt(startRow + 1 + dblTemp), _
                                            startColumn + 20)

                        ' The bin index 0 to 18 is passed as an integer, and the value written
                        ' beside each centre is the one the model returns for that index.
                        XLFillCellSuccessive(blnOK, _
                                            m_Model.Statistics_ErrorDistribution(dataAllocationSet, CInt(dblTemp), Nothing), _
                                            objXLSheet, _
                                            CInt(startRow + 1 + dblTemp), _
                                            startColumn + 21)
                    Next dblTemp


                    XLFillCellSuccessive(blnOK, _
                                        "Error Histogram" & dataAllocationSetLabel, _
                                        objXLSheet, _
                                        startRow, startColumn)
                    ' format a heading cell
                    objXLSheet.Range(objXLSheet.Cells(startRow, startColumn), _
                                    objXLSheet.Cells(startRow, startColumn)).Font.bold = True

                    ' Converts the cell position to points at 48 points per column and 15 per row,
                    ' with a 288 by 150 point size. For example, startColumn 1 and startRow 1 give
                    ' left 0 and top 15.
                    objChartObj = objXLSheet.ChartObjects.Add( _
                                                    (startColumn - 1) * 48, _
                                                    startRow * 15, _
                                                    288, _
                                                    150)
                    objChart = objChartObj.Chart

                    objXLRangeOverview = objXLSheet.Range( _
                                        objXLSheet.Cells(startRow + 1, startColumn + 20), _
                                        objXLSheet.Cells(startRow + 19.0, startColumn + 20) _
                                        )

                    ' Holds one label per bin, with only whole-number centres labelled. Index 1 is
                    ' bin (1 - 9) * 0.5 = -4, and index 9 is bin 0; half-step bins stay blank.
                    sLabels = New String() {"", "-4", "", "-3", "", "-2", "", "-1", "", "0", _
                                            "", "+1", "", "+2", "", "+3", "", "+4", ""}

                    ' The chart plots only the value column, the 19 cells beside the bin centres.
                    objXLRangeCharts = objXLSheet.Range( _
                                        objXLSheet.Cells(startRow + 1, startColumn + 21), _
                                        objXLSheet.Cells(startRow + 19.0, startColumn + 21) _
                                        )

                    objChart.SetSourceData(objXLRangeCharts)

                    ' In Excel's constants these are xlColumns and xlColumnClustered, giving a
                    ' clustered column chart with one series.
                    objChart.Plotby = 2
                    objChart.ChartType = 52

                    objChart.SetSourceData(objXLRangeCharts)

                    ' Axis 1 is Excel's category axis; the text labels replace the default 1 to 19
                    ' numbering.
                    objChart.Axes(1).CategoryNames = sLabels

                    objChart.HasTitle = False
                    objChart.HasLegend = False

                    ' The histogram always sends the next block 7 columns to the right, whatever
                    ' the bin values.
                    offsetColumns = 7
                    offsetRows = 0

                End If

            Else
                ' Without a model nothing is written to the sheet.
                blnOK = False
                Step5Line = "Model not available."
            End If

        Catch ex As Exception
            blnOK = False
            ' Builds the reason from the exception and this method, so one message covers any
            ' late-bound Excel error.
            Step5Line = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "", "")
        End Try

        ' Called on success as well as failure, so it receives the flag and decides whether to
        ' report.
        General_GenerateFailMessage(blnOK, MethodBase.GetCurrentMethod(), Step5Line, "")

        Return blnOK

    End Function

End Class
