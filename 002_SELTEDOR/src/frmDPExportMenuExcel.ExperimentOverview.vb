' Builds the "Experiment Overview" worksheet of an Excel export from the form's current model,
' driving Excel through late-bound objects. A header and three project/experiment descriptions go
' at the top. Two query results, best inputs and best models, are placed side by side from row 11.
' A scores-over-time table goes at column 20 from row 34, and a chart is drawn from it when it has
' rows. Each step's failure clears one shared success flag instead of stopping the export, and a
' single fail-message call at the end reports the outcome.
Imports System.Reflection
Imports GARTEZAControls
Imports GARTEZAOleDbConnect
Imports GARTEZAProteomics.Data.Providers
Imports GARTEZAProteomics.DMS
Imports System.Runtime.InteropServices
Imports PNNLDPParamEdit

Partial Class frmDPExportMenuExcel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only if the sheet was added and no fill, header or query step cleared the flag.
    ''' The optional connection is passed unchanged to the header, the report descriptions and every
    ''' data-table query, and exceptions are caught and turned into the failure message.
    ''' </summary>
    Protected Function Export_ExperimentOverview(ByRef objXLWorkbook As Object, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""

        Try

            ' Without a model there is no experiment ID or descriptions, so no sheet is added at
            ' all.
            If Not m_Model Is Nothing Then

                Dim objSheet As Object = XLAddSheet(objXLWorkbook)

                If Not objSheet Is Nothing Then

                    ' Rename the sheet
                    objSheet.Name = "Experiment Overview"

                    ' A header failure only records its message; the rest of the sheet is still
                    ' written.
                    If Not Export_Header(objSheet, connection) Then
                        blnSuccess = False
                        strMessage = "Export_Header failed."
                    End If

                    ' Add a title
                    XLFillCellSuccessive(blnSuccess, "Experiment Overview", objSheet, 5, 1)
                    objSheet.Range(objSheet.Cells(5, 1), objSheet.Cells(5, 1)).Font.Bold = True

                    ' The three descriptions fill rows 6 to 8 in column 2, indented one column
                    ' from the title in column 1.
                    XLFillCellSuccessive(blnSuccess, m_Model.Report_ProjectDesiredDescription(connection), objSheet, 6, 2)
                    XLFillCellSuccessive(blnSuccess, m_Model.Report_ProjectDataDescription(connection), objSheet, 7, 2)
                    XLFillCellSuccessive(blnSuccess, m_Model.Report_ExperimentDescription(connection), objSheet, 8, 2)

                    Dim objDataTable As DataTable = Nothing
                    Dim strQuery As String = ""

                    XLFillCellSuccessive(blnSuccess, "Best Inputs", objSheet, 11, 1)
                    objSheet.Range(objSheet.Cells(11, 1), objSheet.Cells(11, 1)).Font.bold = True
                    ' An empty query string means no query could be built; a placeholder is then
                    ' written where the table would start.
                    strQuery = clsDPExperimentColumn.QueryStringForExperimentBriefInputDisplay(m_Model.ExperimentID, False, False)
                    If strQuery <> "" Then
                        objDataTable = g_DBAccess.GetDataTable(strQuery, connection)
                        If Not objDataTable Is Nothing Then
                            If Not XLFillCellsFromDataTable(objSheet, objDataTable, 12, 1, True, True, False) Then
                                blnSuccess = False
                            End If
                            ' The formatting covers the fixed rows 13 to 32 of column 1, whatever
                            ' the returned row count, so longer tables keep default formatting
                            ' past row 32.
                            objSheet.Range(objSheet.Cells(13, 1), objSheet.Cells(32, 1)).NumberFormat = "0.0"
                            objSheet.Range(objSheet.Cells(13, 1), objSheet.Cells(32, 1)).HorizontalAlignment = -4131
                        Else
                            XLFillCellSuccessive(blnSuccess, "Not Available", objSheet, 12, 1)
                        End If
                    Else
                        XLFillCellSuccessive(blnSuccess, "Not Available", objSheet, 12, 1)
                    End If

                    XLFillCellSuccessive(blnSuccess, "Best Models", objSheet, 11, 7)
                    objSheet.Range(objSheet.Cells(11, 7), objSheet.Cells(11, 7)).Font.bold = True
                    ' Same flow as the inputs block, in column 7. The fallback texts here include
                    ' the query string or say it could not be generated.
                    strQuery = clsDPModel.QueryStringForExperimentDisplay_Brief(m_Model.ExperimentID, False, False)
                    If strQuery <> "" Then
                        objDataTable = g_DBAccess.GetDataTable(strQuery, connection)
                        If Not objDataTable Is Nothing Then
                            If Not XLFillCellsFromDataTable(objSheet, objDataTable, 12, 7, True, True, False) Then
                                blnSuccess = False
                            End If
                            objSheet.Range(objSheet.Cells(13, 7), objSheet.Cells(32, 7)).NumberFormat = "0.0"
                            objSheet.Range(objSheet.Cells(13, 7), objSheet.Cells(32, 7)).HorizontalAlignment = -4131
                        Else
                            XLFillCellSuccessive(blnSuccess, "Query Not Available: " & strQuery, objSheet, 12, 7)
                        End If
                    Else
                        XLFillCellSuccessive(blnSuccess, "Could Not Generate Query", objSheet, 12, 7)
                    End If


                    XLFillCellSuccessive(blnSuccess, "Model Scores Over Time", objSheet, 34, 20)
                    objSheet.Range(objSheet.Cells(34, 20), objSheet.Cells(34, 20)).Font.bold = True

                    Dim nReportDataCount As Integer = 0
                    ' Scores are queried for the Testing data allocation set.
                    strQuery = clsDPModel.QueryStringForExperimentReport_BestOverTime(m_Model.ExperimentID, clsDPDataAllocation.DataAllocationSetEnum.Testing, True)
                    If strQuery <> "" Then
                        objDataTable = g_DBAccess.GetDataTable(strQuery, connection)
                        If Not objDataTable Is Nothing Then
                            ' The count stays 0 when the query or table is missing, which later
                            ' suppresses the chart.
                            nReportDataCount = objDataTable.Rows.Count
                            If Not XLFillCellsFromDataTable(objSheet, objDataTable, 35, 20, True, True, False) Then
                                blnSuccess = False
                            End If
                        Else
                            XLFillCellSuccessive(blnSuccess, "Query Not Available: " & strQuery, objSheet, 35, 20)
                        End If
                    Else
                        XLFillCellSuccessive(blnSuccess, "Could Not Generate Query", objSheet, 35, 20)
                    End If

                    If nReportDataCount > 0 Then

                        XLFillCellSuccessive(blnSuccess, "Model Scores Over Time", objSheet, 34, 1)
                        objSheet.Range(objSheet.Cells(34, 1), objSheet.Cells(34, 1)).Font.bold = True

                        ' ChartObjects.Add takes left, top, width and height in points, placing
                        ' the chart under the rows-34 label, clear of the table at column 20.
                        Dim objCharts As Object = objSheet.ChartObjects.Add(1, 510, 720, 225)
                        Dim objChart As Object = objCharts.Chart
                        ' The table starts at row 35 and the source starts at row 36, so the code
                        ' treats row 35 as column headings. With 5 data rows the source is rows 36
                        ' to 40, columns 20 and 21.
                        Dim objSource As Object = objSheet.Range(objSheet.Cells(36, 20), objSheet.Cells(36 + nReportDataCount - 1, 21))
                        objChart.SetSourceData(objSource)
                        objChart.Plotby = 2
                        objChart.ChartType = -4169
                        objChart.SetSourceData(objSource)
                        objChart.HasTitle = False
                        objChart.HasLegend = False

                    End If
                Else
                    blnSuccess = False
                    strMessage = "Could not add 'Experiment Overview' sheet."
                End If

            Else
                blnSuccess = False
                strMessage = "Model not available."
            End If

        Catch ex As Exception
            blnSuccess = False
            strMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
        End Try

        ' Called on success and on failure alike, and passed the flag and any collected message.
        General_GenerateFailMessage(blnSuccess, MethodBase.GetCurrentMethod(), strMessage, "")

        Return blnSuccess
    End Function

End Class
