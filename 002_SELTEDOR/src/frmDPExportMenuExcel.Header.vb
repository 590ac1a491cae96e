' Writes a fixed header block onto a late-bound Excel worksheet for the current model. It creates
' a merged title cell, a large merged subtitle, three label/value rows naming project, experiment
' and model, and coloured background bands. The sheet is passed as Object, so every Range, Cells
' and Font call resolves at run time. The optional connection is only forwarded to the model's
' name lookups.
#Region "Imports"
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Data
Imports System.Runtime.InteropServices.Marshal
Imports System.Reflection
#End Region

Partial Friend Class frmDPExportMenuExcel
    Inherits System.Windows.Forms.Form

#Region "Read Data Functions"

    ''' <summary>
    ''' Returns False if the model field is Nothing or any sheet call throws; otherwise returns
    ''' whatever the fill calls leave in result, which each of them receives by reference.
    ''' </summary>
    Protected Function Export_Header(ByRef objXLSheet As Object, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim result As Boolean = True
        Dim message As String = ""

        Try

            ' With no model, nothing is written to the sheet.
            If Not m_Model Is Nothing Then

                Call XLFillCellSuccessive(result, "NeuroSolutions", objXLSheet, 1, 1)

                'Format ProjectName
                With objXLSheet.Range(objXLSheet.Cells(1, 1), objXLSheet.Cells(1, 2))
                    .Merge()
                    ' Alignment is applied after merging, to the merged area's top-left cell.
                    objXLSheet.Cells(1, 1).HorizontalAlignment = XlHAlign.xlHAlignRight
                End With
                With objXLSheet.Range(objXLSheet.Cells(1, 1), objXLSheet.Cells(1, 2)).Font
                    ' Scales the existing size, so a 10-point font becomes 8; running the method
                    ' again on the same sheet shrinks it further.
                    .Size() = .Size * 0.8
                End With

                'Export Information
                Call XLFillCellSuccessive(result, "Infinity", objXLSheet, 2, 1)

                'Format Exper.Name
                With objXLSheet.Range(objXLSheet.Cells(2, 1), objXLSheet.Cells(3, 2))
                    .Merge()
                End With
                With objXLSheet.Range(objXLSheet.Cells(2, 1), objXLSheet.Cells(3, 2)).Font
                    ' Also relative to the current size: 10 points becomes 22.5.
                    .Size() = .Size * 2.25
                End With

                'Fill Dataset inforamtion...
                Call XLFillCellSuccessive(result, "Project:", objXLSheet, 1, 4)
                Call XLFillCellSuccessive(result, m_Model.ProjectName(connection), objXLSheet, 1, 5)
                Call XLFillCellSuccessive(result, "Exper.:", objXLSheet, 2, 4)
                Call XLFillCellSuccessive(result, m_Model.ExperimentName(connection), objXLSheet, 2, 5)
                Call XLFillCellSuccessive(result, "Model:", objXLSheet, 3, 4)
                Call XLFillCellSuccessive(result, m_Model.DisplayName, objXLSheet, 3, 5)


                With objXLSheet.Range(objXLSheet.Cells(1, 4), objXLSheet.Cells(3, 4)).Font
                    .Bold = True
                End With
                ' This base fill covers rows 1 to 9, columns 1 to 26 and must come first, because
                ' the three fills below overwrite parts of it. Only column 3 of rows 1 to 3, and
                ' all of rows 4 and 9, keep this colour.
                With objXLSheet.Range(objXLSheet.Cells(1, 1), objXLSheet.Cells(9, 26))
                    .Interior.Color = Color.FromArgb(197, 217, 241)
                End With
                With objXLSheet.Range(objXLSheet.Cells(1, 1), objXLSheet.Cells(3, 2))
                    .Interior.Color = Color.FromArgb(252, 213, 180)
                End With
                With objXLSheet.Range(objXLSheet.Cells(1, 4), objXLSheet.Cells(3, 26))
                    .Interior.Color = Color.FromArgb(235, 241, 222)
                End With
                With objXLSheet.Range(objXLSheet.Cells(5, 1), objXLSheet.Cells(8, 26))
                    .Interior.Color = Color.FromArgb(255, 255, 204)
                End With

            Else

                result = False

                message = "Model not available."

            End If

        Catch ex As Exception

            result = False

            message = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "", "")

        End Try

        ' Runs on every path, success or failure, with whatever message was collected.
        Call General_GenerateFailMessage(result, MethodBase.GetCurrentMethod, message, "")

        Export_Header = result

    End Function

#End Region

End Class
