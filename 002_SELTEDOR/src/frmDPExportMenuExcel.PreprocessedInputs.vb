' Adds a "Preprocessed Data" worksheet to an Excel workbook through late-bound objects and fills
' it with the rows returned by a recall query that Data builds. When tagging for training, it also
' styles the header and names ranges for the inputs, the desired outputs, and the training,
' cross-validation and testing sets. Data_Initialize must succeed before Data's query and counts
' are used. Failures after the sheet is added, other than exceptions, are written into cell A1 of
' that sheet; every outcome then goes through General_GenerateFailMessage.
Option Explicit On
Imports System.Math
Imports System.Reflection

Partial Friend Class frmDPExportMenuExcel
    Inherits System.Windows.Forms.Form

#Region "Backpropagation Neural Network Export Methods"

	''' <summary>
	''' Returns True only if no step failed and no exception was caught.
	''' </summary>
	Protected Function Export_PreprocessedInputs(ByRef objXLWorkbook As Object, Optional ByVal tagForTraining As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim blnSuccessful As Boolean = True
		Dim strMessage As String = ""

		Try

			Dim objXLSheet As Object
			Dim strNextCell As String
			Dim rstData As DataTable
			Dim lngInputColumn As Integer
			Dim lngLastRow As Integer
			Dim objRange As Object

			objXLSheet = XLAddSheet(objXLWorkbook)

			If objXLSheet IsNot Nothing Then

				objXLSheet.Name = "Preprocessed Data"

				If Data_Initialize(False, connection) = True Then

					strNextCell = Data.RecallQuery(clsDPDataAllocation.DataAllocationSetEnum.All, True, True, False, False, True, "", connection)

					If strNextCell <> "" Then

						rstData = g_DBAccess.GetDataTable(strNextCell, connection)

						If rstData IsNot Nothing Then

							' A failed fill only clears the flag, so the formatting below and the
							' autofit still run on the partly filled sheet.
							If XLFillCellsFromDataTable(objXLSheet, rstData, 1, 1, True, True, tagForTraining) = False Then

								blnSuccessful = False
								strMessage = "XLFillCellsFromDataTable failed."

							End If
							
							If tagForTraining = True Then

								'highlight inputs
								lngInputColumn = Data.NumberOfInputs + Data.NumberOfDesired
								lngLastRow = Data.NumberOfRows
								' Header row 1 spans the input columns plus the desired columns;
								' with 5 inputs and 2 desired this is columns 1 to 7.
								objRange = objXLSheet.Range(objXLSheet.Cells(1, 1), objXLSheet.Cells(1, lngInputColumn))
								With objRange
									.Interior.ColorIndex = 41
									.Font.ColorIndex = 2
									.Font.Bold = True
									.Interior.Pattern = -4162
									.Interior.PatternColorIndex = -4105 'xlAutomatic
									.HorizontalAlignment = -4108 'xlCenter
									.VerticalAlignment = -4107
									.WrapText = True
									.Orientation = -4128
								End With

								' Data rows start at row 2 under the header, so the last data row
								' is NumberOfRows + 1.
								objRange = objXLSheet.Range(objXLSheet.Cells(2, 1), objXLSheet.Cells(lngLastRow + 1, lngInputColumn))
								With objRange
									.Font.ColorIndex = 16
								End With

								' Names cover whole columns, not just the filled rows.
								objRange = objXLSheet.Range(objXLSheet.Columns(1), objXLSheet.Columns(Data.NumberOfInputs))
								objXLSheet.Names.Add("Input", objRange)

								objRange = objXLSheet.Range(objXLSheet.Columns(Data.NumberOfInputs + 1), objXLSheet.Columns(Data.NumberOfInputs + Data.NumberOfDesired))
								objXLSheet.Names.Add("Desired", objRange)

								objRange = objXLSheet.Range(objXLSheet.Cells(2, Data.NumberOfInputs + 1), objXLSheet.Cells(Data.NumberOfRows + 1, Data.NumberOfInputs + Data.NumberOfDesired))
								With objRange
									.Font.Bold = True
									.Font.Italic = True
								End With

								'training part
								objRange = objXLSheet.Range(objXLSheet.Cells(2 + Data.TrainingSetFirstRow, 1), objXLSheet.Cells(1 + Data.TrainingSetFirstRow + Data.TrainingSetRows, lngInputColumn))
								' Set first-row values are treated as zero-based offsets from the
								' first data row: a first row of 0 with 100 rows gives sheet rows
								' 2 to 101.
								With objRange
									objXLSheet.Names.Add("Training", objRange)
									.Font.ColorIndex = 1 'black
								End With
								
								' cross validation part
								objRange = objXLSheet.Range(objXLSheet.Cells(2 + Data.CrossValidationSetFirstRow, 1), objXLSheet.Cells(1 + Data.CrossValidationSetFirstRow + Data.CrossValidationSetRows, lngInputColumn))
								' Each set's font color overrides the grey applied to all data
								' rows above, so these blocks must run after that step.
								With objRange
									objXLSheet.Names.Add("CrossValidation", objRange)
									.Font.ColorIndex = 3
								End With

								' testing part
								objRange = objXLSheet.Range(objXLSheet.Cells(2 + Data.TestingSetFirstRow, 1), objXLSheet.Cells(1 + Data.TestingSetFirstRow + Data.TestingSetRows, lngInputColumn))
								With objRange
									objXLSheet.Names.Add("Testing", objRange)
									.Font.ColorIndex = 49 'very dark blue
								End With


							End If

							' Runs whenever a data table was returned, even if the fill failed.
							objXLSheet.Columns.Autofit()

						Else

							blnSuccessful = False
							strMessage = "Could not get data table for: " & strNextCell

						End If

					Else

						blnSuccessful = False
						strMessage = "Could not create recall query."

					End If

				Else

					blnSuccessful = False
					strMessage = "Data_Initialize failed."

				End If

				If blnSuccessful = False Then

					' The error text replaces whatever was in cell A1.
					XLFillCell(("Error generating 'Preprocessed Data' sheet: " & strMessage), objXLSheet, 1, 1)

				End If

			Else

				blnSuccessful = False
				strMessage = "Could not add 'Preprocessed Data' sheet."

			End If

		Catch ex As Exception
			blnSuccessful = False
			strMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "", "")
		End Try

		' Called on success as well, with the flag deciding whether a message is raised.
		General_GenerateFailMessage(blnSuccessful, MethodBase.GetCurrentMethod, strMessage, "")
		Return blnSuccessful

	End Function

#End Region

End Class
