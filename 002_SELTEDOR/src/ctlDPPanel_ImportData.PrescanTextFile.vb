' Scans a delimited text file in two passes to work out how it should be imported. The first pass
' reads single characters until it can tell whether rows end in CR LF, LF or CR. The second pass
' reads whole lines to find the column delimiter, the first and last data rows, whether the first
' row holds headers, the decimal character, and each column's type and maximum width. In
' autodetect state the delimiter and decimal character are guessed from the data; otherwise the
' settings already stored on m_ExternalDataSource are used. Results go into m_ExternalDataSource's
' column list and through SetTextFileParsing and SetDataIsSequential, and the panel state then
' moves to LoadingData, File_FormatNotValid or InternalError. Both passes open and close file
' number 1 in turn, so a second pass cannot start until the first has closed it.
Imports System.Globalization
Partial Class ctlDPPanel_ImportData
	Inherits ctlDPPanel

#Region "Data Prescanning"

	''' <summary>
	''' Returns blnWithoutError. It is False after any read error, a SetTextFileParsing failure, a
	''' call outside the two format states or a failed SetState; a stop request sets InternalError
	''' but can still return True.
	''' </summary>
	Private Function Import_TextFile_PrescanFile(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim blnWithoutError As Boolean = True
		Dim strFailureMessage As String = ""
		' True only in File_AutodetectingFormat. File_UpdatingFormat reuses the stored parsing
		' settings and keeps the delimiter fixed, and any other state is rejected only after both
		' scans have run.
		Dim blnPrescanningDuringImport As Boolean = (m_State = ImportStateEnum.File_AutodetectingFormat)

		Try
			' en-US is used only for the exact date parse that checks whether a date column keeps
			' increasing.
			Dim u_culture_en As New CultureInfo("en-US")
			' The installed UI culture is read-only, so it is cloned before its decimal separator
			' is changed. The two clones differ only in that separator, so a cell counts as
			' numeric if it parses under either convention; "3,5" and "3.5" both pass.
			Dim u_culture_local As CultureInfo = DirectCast(CultureInfo.InstalledUICulture.Clone(), CultureInfo)
			u_culture_local.NumberFormat.NumberDecimalSeparator = "."
			Dim e_culture_local As CultureInfo = DirectCast(CultureInfo.InstalledUICulture.Clone(), CultureInfo)
			e_culture_local.NumberFormat.NumberDecimalSeparator = ","
			Dim blnCommaDelimitedOK As Boolean = True

			Dim blnDecimalPointOK As Boolean = False
			Dim intDataStartOK As Integer = 0
			Dim intDataEndOK As Integer = 0
			Dim eBestDelimiter As StandardColumnDelimitersEnum = StandardColumnDelimitersEnum.Comma
			' Field counts per candidate delimiter, indexed by the delimiter values from Comma up
			' to 3; the header copy holds the counts from the row that fixed the data start.
			Dim intRowsToDetectDelimiter(3) As Integer
			Dim intRowsHeadersToDetectDelimiter(3) As Integer
			For eColumnDelimiter As StandardColumnDelimitersEnum = StandardColumnDelimitersEnum.Comma To 3
				intRowsHeadersToDetectDelimiter(eColumnDelimiter) = 0
				intRowsToDetectDelimiter(eColumnDelimiter) = 0
			Next eColumnDelimiter

			' The column list is rebuilt on every scan, so columns from an earlier scan never mix
			' with new ones.
			If (m_ExternalDataSource.m_ColumnList Is Nothing) Then
				m_ExternalDataSource.m_ColumnList = New System.Collections.Generic.List(Of clsDPExternalDataSource.Import_Column)
			Else
				m_ExternalDataSource.m_ColumnList.Clear()
			End If

			Dim strColumnSeparator As String
			Dim strDecimalCharacter As String
			Dim strDateFormat As String
			Dim strTimeFormat As String
			Dim blnDateTimeCombined As Boolean
			Dim blnFirstRowHeaders As Boolean
			Dim strRowTerminator As String

			' Autodetection starts from comma, period and no date format; the row terminator
			' starts empty, which is also the value kept for CR LF files.
			If (blnPrescanningDuringImport = True) Then
				strColumnSeparator = ","
				strDecimalCharacter = "."
				strDateFormat = ""
				strTimeFormat = ""
				blnDateTimeCombined = False
				blnFirstRowHeaders = False
				intDataStartOK = 0
				intDataEndOK = 0
				strRowTerminator = ""
			Else
				strColumnSeparator = m_ExternalDataSource.TextFile_ColumnSeparator
				strDecimalCharacter = m_ExternalDataSource.TextFile_DecimalCharacter
				strDateFormat = m_ExternalDataSource.TextFile_DateFormat
				strTimeFormat = m_ExternalDataSource.TextFile_TimeFormat
				blnDateTimeCombined = m_ExternalDataSource.TextFile_DateTimeCombined
				blnFirstRowHeaders = m_ExternalDataSource.NonDatabase_FirstRowHeaders
				strRowTerminator = m_ExternalDataSource.TextFile_RowTerminator
			End If

			Try
				' First pass: reads one character at a time until the character after the first
				' line break. CR then LF gives an empty terminator, LF then another character
				' gives "0x0a", and CR then another character gives "0x0d"; for example "a\nb"
				' stops at b with "0x0a". A file with no line break keeps the starting terminator.
				FileSystem.FileOpen(1, m_ExternalDataSource.NonDatabase_SourceFilePath, OpenMode.Input)
				Try
					Dim blnReturnFoundOK As Boolean = False
					Dim blnNewlineFoundOK As Boolean = False
					Dim blnKeepChecking As Boolean = True
					While ((blnWithoutError) = True) AndAlso (FileSystem.EOF(1) = False) AndAlso (blnKeepChecking = True)
						Dim strNext As String = FileSystem.InputString(1, 1)
						If (strNext = vbLf) Then
							blnNewlineFoundOK = True
							If (blnReturnFoundOK = True) Then
								strRowTerminator = ""
								blnKeepChecking = False
							End If
						ElseIf (strNext = vbCr) Then
							blnReturnFoundOK = True
							' LF followed by CR ends the scan and clears blnWithoutError, so the
							' second pass and SetTextFileParsing are skipped and the state becomes
							' InternalError.
							If (blnNewlineFoundOK = True) Then
								strRowTerminator = ""
								blnKeepChecking = False
								blnWithoutError = False
							End If
						Else
							If (blnNewlineFoundOK = True) Then
								strRowTerminator = "0x0a"
								blnKeepChecking = False
							ElseIf (blnReturnFoundOK = True) Then
								strRowTerminator = "0x0d"
								blnKeepChecking = False
							End If
						End If
					End While
				Catch excep As Exception
					blnWithoutError = False
					strFailureMessage = clsDPMessage.GenerateExceptionMessageText(excep, System.Reflection.MethodInfo.GetCurrentMethod, "in file", "")
				Finally
					' Closing here is needed because the second pass reopens the same file number.
					FileSystem.FileClose(1)
				End Try
			Catch excep As Exception
				' Reached when FileOpen itself fails, for example on a missing path.
				blnWithoutError = False
				strFailureMessage = clsDPMessage.GenerateExceptionMessageText(excep, System.Reflection.MethodInfo.GetCurrentMethod, "out of file", "")
			End Try


			Try
				Dim intLineNumber As Integer = 0
				Dim blnHasDataBeenFound As Boolean = False
				Dim blnFirstRowWithDataHasBeenFound As Boolean = False
				Dim intLastRowColumnCount As Integer = 0
				Dim intLastRowNumberWithDateTime As Integer = -1
				FileSystem.FileOpen(1, m_ExternalDataSource.NonDatabase_SourceFilePath, OpenMode.Input)
				Dim strRowData As String = ""
				Try
					' Second pass: stops at end of file, on the first error, or when the thread
					' controller asks to stop; a stop is turned into an InternalError state below.
					Do While ((blnWithoutError) = True) AndAlso (FileSystem.EOF(1) = False) AndAlso (threadController.StopRequested = False)
						strRowData = FileSystem.LineInput(1)
						intLineNumber += 1
						' A blank line closes the current block of data rows. In autodetect mode
						' the next non-empty line starts detection again, so a later block
						' replaces an earlier one.
						If (strRowData = "") Then
							If (blnFirstRowWithDataHasBeenFound = True) Then
								blnFirstRowWithDataHasBeenFound = False
							End If
						Else
							If (blnPrescanningDuringImport = True) Then
								' In autodetect mode each line is split on every candidate
								' delimiter, both until a data row is found and for
								' NON_DATABASE_ROWS_TO_CONFIRM_DELIMITER lines after it. The
								' delimiter giving the most fields wins, and on a tie the earlier
								' one is kept because the test is strictly greater.
								If (blnFirstRowWithDataHasBeenFound = False) OrElse (intLineNumber - intDataStartOK < NON_DATABASE_ROWS_TO_CONFIRM_DELIMITER) Then
									Dim intBestCount As Integer = -1
									Dim eBestCountDelimiter As StandardColumnDelimitersEnum = StandardColumnDelimitersEnum.Comma
									For eColumnDelimiter As StandardColumnDelimitersEnum = StandardColumnDelimitersEnum.Comma To 3
										Dim strSplit() As String = SplitWithQuotes(strRowData, StandardColumnDelimitersEnumCharacterString(eColumnDelimiter))
										intRowsToDetectDelimiter(eColumnDelimiter) = strSplit.Count
										If (strSplit.Count > intBestCount) Then
											intBestCount = strSplit.Count
											eBestCountDelimiter = eColumnDelimiter
										End If
									Next eColumnDelimiter
									If (blnFirstRowWithDataHasBeenFound = False) Then
										blnFirstRowWithDataHasBeenFound = False
										If (intBestCount > 1) Then
											blnFirstRowWithDataHasBeenFound = True
											intDataStartOK = intLineNumber
											blnHasDataBeenFound = False
											blnFirstRowHeaders = False
											m_ExternalDataSource.m_ColumnList.Clear()
											eBestDelimiter = eBestCountDelimiter
											strColumnSeparator = StandardColumnDelimitersEnumCharacterString(eBestDelimiter)
											For eColumnDelimiter As StandardColumnDelimitersEnum = StandardColumnDelimitersEnum.Comma To 3
												intRowsHeadersToDetectDelimiter(eColumnDelimiter) = intRowsToDetectDelimiter(eColumnDelimiter)
											Next eColumnDelimiter
										End If
									End If
								End If
							Else
								' With fixed settings, a row opens the data block if it has two or
								' more fields, or any field once the header row has been read;
								' intDataStartOK is set only before that header row.
								Dim strSplit() As String = SplitWithQuotes(strRowData, strColumnSeparator)
								If (strSplit.Count > 1) OrElse ((strSplit.Count > 0) AndAlso (blnHasDataBeenFound = True)) Then
									If (blnHasDataBeenFound = False) Then
										intDataStartOK = intLineNumber
									End If
									blnFirstRowWithDataHasBeenFound = True
								End If
							End If
							If (blnFirstRowWithDataHasBeenFound = True) Then
								Dim strSplit() As String
								' Rows near the start use the quote-aware split. Later rows try a
								' plain split on the separator's first character and fall back to
								' the quote-aware split only when the field count differs from the
								' previous row.
								If (intLineNumber - intDataStartOK < NON_DATABASE_ROWS_TO_CONFIRM_DELIMITER) Then
									strSplit = SplitWithQuotes(strRowData, strColumnSeparator)
								Else
									strSplit = strRowData.Split(CType(strColumnSeparator, Char))
									If (strSplit.Count <> intLastRowColumnCount) Then
										strSplit = SplitWithQuotes(strRowData, strColumnSeparator)
									End If
								End If
								intLastRowColumnCount = strSplit.Count
								' intDataEndOK ends up on the last line of the last data block
								' read.
								intDataEndOK = intLineNumber
								Dim blnRowIsFirstTitleHeaderRow As Boolean = False
								' The first row of a block defines the columns. In autodetect mode
								' it is a header unless any cell parses as a number; with fixed
								' settings the stored first-row-headers flag decides.
								If (blnHasDataBeenFound = False) Then
									If (blnPrescanningDuringImport = True) Then
										blnRowIsFirstTitleHeaderRow = True
									Else
										blnRowIsFirstTitleHeaderRow = blnFirstRowHeaders
									End If
									For intColumn As Integer = LBound(strSplit) To UBound(strSplit)
										Dim dblLastBaseValue As Double = 0

										If (blnPrescanningDuringImport = True) Then
											If (Double.TryParse(strSplit(intColumn), System.Globalization.NumberStyles.Any, u_culture_local, dblLastBaseValue) = True) OrElse (Double.TryParse(strSplit(intColumn), System.Globalization.NumberStyles.Any, e_culture_local, dblLastBaseValue) = True) Then
												blnRowIsFirstTitleHeaderRow = False
											End If
										End If
										Dim objColumn As New clsDPExternalDataSource.Import_Column
										' Blank header cells are named by position: a third cell
										' becomes Column_3 because two columns are already in the
										' list.
										If (strSplit(intColumn).Trim = "") Then
											objColumn.m_Name = "Column_" & (m_ExternalDataSource.m_ColumnList.Count + 1)
										Else
											objColumn.m_Name = clsDPDatabaseAccess.CleanObjectName(strSplit(intColumn).Trim, False)
										End If
										objColumn.m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown
										objColumn.m_MaxWidth = 0
										If (blnPrescanningDuringImport = False) Then
											' With fixed settings, each column gets the stored
											' date and time formats, joined by a space when
											' combined. If either format is Nothing or the column
											' has no format list, the flag switches to autodetect
											' for the rest of the scan, so later rows also guess
											' the decimal character.
											If (strDateFormat IsNot Nothing) AndAlso (strTimeFormat IsNot Nothing) AndAlso (objColumn.m_ValidDateTimeFormats IsNot Nothing) Then
												If (blnDateTimeCombined = True) Then
													objColumn.m_ValidDateTimeFormats.Add(strDateFormat & " " & strTimeFormat)
												Else
													objColumn.m_ValidDateTimeFormats.Add(strDateFormat)
													objColumn.m_ValidDateTimeFormats.Add(strTimeFormat)
												End If
											Else
												blnPrescanningDuringImport = True
											End If
										End If
										m_ExternalDataSource.m_ColumnList.Add(objColumn)
									Next intColumn
									' When the first row holds data rather than headers, its cells
									' still create the columns, but every name is replaced by
									' Column_1, Column_2 and so on.
									blnFirstRowHeaders = blnRowIsFirstTitleHeaderRow
									blnHasDataBeenFound = True
									If (blnRowIsFirstTitleHeaderRow = False) Then
										Dim intHeaderColumnNumber As Integer = 1
										For Each objColumn As clsDPExternalDataSource.Import_Column In m_ExternalDataSource.m_ColumnList
											objColumn.m_Name = "Column_" & intHeaderColumnNumber
											intHeaderColumnNumber += 1
										Next objColumn
									End If
								End If
								Dim blnImportFormatEditorOK As Boolean = False
								' Types are inferred only from data rows within
								' NON_DATABASE_ROWS_TO_CONFIRM_FORMAT lines of the data start, and
								' never from the header row; widths below are still measured on
								' every row.
								If (((intLineNumber - intDataStartOK) < NON_DATABASE_ROWS_TO_CONFIRM_FORMAT) AndAlso (blnRowIsFirstTitleHeaderRow = False)) Then
									blnImportFormatEditorOK = True
								End If
								For intColumn As Integer = LBound(strSplit) To UBound(strSplit)
									Dim intColumnNumber As Integer = intColumn - LBound(strSplit)
									If (blnImportFormatEditorOK = True) Then
										' A row wider than the header adds placeholder columns
										' until its last cell has a column.
										Do While (intColumnNumber >= m_ExternalDataSource.m_ColumnList.Count)
											Dim objColumn As New clsDPExternalDataSource.Import_Column
											objColumn.m_Name = "Column_" & (m_ExternalDataSource.m_ColumnList.Count + 1)
											objColumn.m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown
											objColumn.m_MaxWidth = 0
											m_ExternalDataSource.m_ColumnList.Add(objColumn)
										Loop
										' Once a column is varchar or nvarchar its type never
										' changes again. Numeric cells move a column towards float
										' or int; other cells may make it bit, datetime or
										' nvarchar.
										If (m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type <> clsDPDatabaseAccess.ColumnDataTypeEnum.type_varchar) AndAlso (m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type <> clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar) Then
											Dim dblColumnData As Double = 0
											If (Double.TryParse(strSplit(intColumn), System.Globalization.NumberStyles.Any, u_culture_local, dblColumnData) = True) OrElse (Double.TryParse(strSplit(intColumn), System.Globalization.NumberStyles.Any, e_culture_local, dblColumnData) = True) Then
												' A number containing the decimal character makes
												' the column float. In autodetect mode, the first
												' number containing "." or "," instead fixes the
												' decimal character for the whole file: if "12,5" is
												' seen first, a later "7.25" in an unknown column
												' does not become float through this test.
												If (strSplit(intColumn).Contains(strDecimalCharacter) = True) Then
													m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
													blnDecimalPointOK = True
												ElseIf (blnPrescanningDuringImport = True) AndAlso (blnDecimalPointOK = False) AndAlso (strSplit(intColumn).Contains(".") = True) Then
													m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
													strDecimalCharacter = "."
													blnDecimalPointOK = True
												ElseIf (blnPrescanningDuringImport = True) AndAlso (blnDecimalPointOK = False) AndAlso (strSplit(intColumn).Contains(",") = True) Then
													m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
													strDecimalCharacter = ","
													blnDecimalPointOK = True
												ElseIf (m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float) Then
													'do nothing
												ElseIf (m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown) OrElse (m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime) Then
													' A whole number of six or more characters can still
													' become datetime when
													' Database_ImportData_ValueIsDateOrTime accepts it
													' with the column's format list; otherwise the
													' column becomes int.
													If (strSplit(intColumn).Length >= 6) AndAlso (Database_ImportData_ValueIsDateOrTime(strSplit(intColumn), m_ExternalDataSource.m_ColumnList(intColumnNumber).m_ValidDateTimeFormats) = True) Then
														m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime
														' SampleDateString collects date cells from only one
														' row, the first row where any date is seen. Further
														' date cells on that same row are appended,
														' separated by the stored column separator.
														If (intLastRowNumberWithDateTime = -1) OrElse (intLastRowNumberWithDateTime = intLineNumber) Then
															If (m_ExternalDataSource.SampleDateString <> "") Then
																m_ExternalDataSource.SampleDateString &= m_ExternalDataSource.TextFile_ColumnSeparator
															End If
															m_ExternalDataSource.SampleDateString &= strSplit(intColumn)
															intLastRowNumberWithDateTime = intLineNumber
														End If
													Else
														m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_int
													End If
												Else
													' A bit or int column that meets a number becomes
													' int.
													m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_int
												End If
												' A column stays sequential only while each value is
												' strictly greater than the last: 1, 2, 2 clears the
												' flag at the third value.
												If (m_ExternalDataSource.m_ColumnList(intColumnNumber).m_DataIsSequential = True) Then
													Try
														If (dblColumnData > m_ExternalDataSource.m_ColumnList(intColumnNumber).m_LastNumericalValue) Then
															m_ExternalDataSource.m_ColumnList(intColumnNumber).m_LastNumericalValue = dblColumnData
														Else
															m_ExternalDataSource.m_ColumnList(intColumnNumber).m_DataIsSequential = False
														End If
													Catch excep As Exception
														m_ExternalDataSource.m_ColumnList(intColumnNumber).m_DataIsSequential = False
													End Try
												End If
											Else
												' For non-numeric cells, a recognised boolean makes
												' an unknown or bit column bit. A bit column meeting
												' other non-null text falls through to nvarchar.
												If ((m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown) OrElse (m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_bit)) AndAlso (Database_ImportData_ValueIsBoolean(strSplit(intColumn)) = True) Then
													m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_bit
													m_ExternalDataSource.m_ColumnList(intColumnNumber).m_DataIsSequential = False
													'else check if date or time
												ElseIf ((m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown) OrElse (m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime)) AndAlso (Database_ImportData_ValueIsDateOrTime(strSplit(intColumn), m_ExternalDataSource.m_ColumnList(intColumnNumber).m_ValidDateTimeFormats) = True) Then
													m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime
													If (intLastRowNumberWithDateTime = -1) OrElse (intLastRowNumberWithDateTime = intLineNumber) Then
														If (m_ExternalDataSource.SampleDateString <> "") Then
															m_ExternalDataSource.SampleDateString &= m_ExternalDataSource.TextFile_ColumnSeparator
														End If
														m_ExternalDataSource.SampleDateString &= strSplit(intColumn)
														intLastRowNumberWithDateTime = intLineNumber
													End If
													' Date order is checked by parsing with the column's
													' first valid format under en-US; a value that fails
													' this exact parse leaves the sequential flag as it
													' was.
													If (m_ExternalDataSource.m_ColumnList(intColumnNumber).m_DataIsSequential = True) AndAlso (m_ExternalDataSource.m_ColumnList(intColumnNumber).m_ValidDateTimeFormats.Count > 0) Then
														Dim strFormat As String = m_ExternalDataSource.m_ColumnList(intColumnNumber).m_ValidDateTimeFormats.First()
														Dim dtmData As Date = Date.FromOADate(0)
														If (Date.TryParseExact(strSplit(intColumn), strFormat, u_culture_en, DateTimeStyles.None, dtmData) = True) Then
															If (dtmData > m_ExternalDataSource.m_ColumnList(intColumnNumber).m_LastDateValue) Then
																m_ExternalDataSource.m_ColumnList(intColumnNumber).m_LastDateValue = dtmData
															Else
																m_ExternalDataSource.m_ColumnList(intColumnNumber).m_DataIsSequential = False
															End If
														End If
													End If
												ElseIf (Database_ImportData_ValueIsNull(strSplit(intColumn)) = False) Then
													m_ExternalDataSource.m_ColumnList(intColumnNumber).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar
													m_ExternalDataSource.m_ColumnList(intColumnNumber).m_DataIsSequential = False
												End If
											End If
										End If
									End If
									If (intColumnNumber < m_ExternalDataSource.m_ColumnList.Count) Then
										' Widths are capped at 255 characters and kept as the
										' maximum over all rows, the header row included; cells
										' beyond the column list are not measured.
										Dim intColumnLength As Integer = Math.Min(strSplit(intColumn).Length, 255)
										If (intColumnLength > m_ExternalDataSource.m_ColumnList(intColumnNumber).m_MaxWidth) Then
											m_ExternalDataSource.m_ColumnList(intColumnNumber).m_MaxWidth = intColumnLength
										End If
									End If
								Next intColumn
							End If
						End If
					Loop
				Catch excep As Exception
					blnWithoutError = False
					strFailureMessage = clsDPMessage.GenerateExceptionMessageText(excep, System.Reflection.MethodInfo.GetCurrentMethod, "in file", "")
				Finally
					FileSystem.FileClose(1)
				End Try
			Catch excep As Exception
				blnWithoutError = False
				strFailureMessage = clsDPMessage.GenerateExceptionMessageText(excep, System.Reflection.MethodInfo.GetCurrentMethod, "out of file", "")
			End Try

			Dim blnHasDataColumn As Boolean = False
			Dim intRemoveNumberOfColumns As Integer = 0
			' Walking from the last column back, trailing columns that never got a type are
			' dropped, and untyped columns before a typed one become int. With unknown columns at
			' 4 and 5 after an nvarchar at 3, columns 4 and 5 are removed, while an unknown at 2
			' becomes int.
			For intColumnNumber As Integer = m_ExternalDataSource.m_ColumnList.Count - 1 To 0 Step -1
				Dim objColumn As clsDPExternalDataSource.Import_Column = m_ExternalDataSource.m_ColumnList.Item(intColumnNumber)
				If (objColumn.m_Type <> clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown) Then
					blnHasDataColumn = True
				Else
					If (blnHasDataColumn = True) Then
						objColumn.m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_int
					Else
						intRemoveNumberOfColumns += 1
					End If
				End If
			Next intColumnNumber
			Do While (intRemoveNumberOfColumns > 0)
				m_ExternalDataSource.m_ColumnList.RemoveAt(m_ExternalDataSource.m_ColumnList.Count - 1)
				intRemoveNumberOfColumns -= 1
			Loop

			' The date and time settings are rebuilt from the datetime columns in list order, so a
			' later datetime column overwrites what an earlier one set.
			strDateFormat = ""
			strTimeFormat = ""
			blnDateTimeCombined = False
			For Each objColumn As clsDPExternalDataSource.Import_Column In m_ExternalDataSource.m_ColumnList
				If (objColumn.m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime) Then
					If (objColumn.m_ValidDateTimeFormats.Count >= 1) Then
						' A format whose colon comes after a space is split at the first space:
						' "dd/MM/yyyy HH:mm" gives date "dd/MM/yyyy" and time "HH:mm" with the
						' combined flag set. A colon without such a space gives a time-only
						' format, and no colon gives a date-only one.
						Dim strFormat As String = objColumn.m_ValidDateTimeFormats.First()
						'assume that a valid date time will only have one time
						'assume time colon is within time AFTER the space, so check that the time colon is after the space
						If (strFormat.Contains(":") = True) Then
							If (strFormat.Contains(" ") = True) AndAlso (strFormat.IndexOf(":") > strFormat.IndexOf(" ")) Then
								blnDateTimeCombined = True
								strDateFormat = strFormat.Substring(0, strFormat.IndexOf(" ")).Trim
								strTimeFormat = strFormat.Substring(strFormat.IndexOf(" ")).Trim
							Else
								strTimeFormat = strFormat
							End If
						Else
							strDateFormat = strFormat
						End If
					Else
						' A datetime column with no valid formats is downgraded to nvarchar.
						objColumn.m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar
					End If
				End If
			Next objColumn

			' Results are applied only in the two format states. In any other state the rebuilt
			' column list stays, but the method fails.
			If (m_State = ImportStateEnum.File_AutodetectingFormat) OrElse (m_State = ImportStateEnum.File_UpdatingFormat) Then
				If (threadController.StopRequested = True) Then
					SetState(ImportStateEnum.InternalError, "Stop Requested")
				Else
					' SetTextFileParsing is skipped once an error has occurred.
					' SetDataIsSequential below is still called, and it receives True if any
					' column stayed sequential.
					If (blnWithoutError = True) AndAlso (m_ExternalDataSource.SetTextFileParsing(strColumnSeparator, strRowTerminator, strDecimalCharacter, strDateFormat, strTimeFormat, blnDateTimeCombined, blnFirstRowHeaders, intDataStartOK, intDataEndOK) = False) Then
						blnWithoutError = False
						strFailureMessage = "SetTextFileParsing failed."
					End If
					Dim blnDataIsSequential As Boolean = False
					For Each objColumn As clsDPExternalDataSource.Import_Column In m_ExternalDataSource.m_ColumnList
						If (objColumn.m_DataIsSequential = True) Then
							blnDataIsSequential = True
						End If
					Next objColumn
					m_ExternalDataSource.SetDataIsSequential(blnDataIsSequential, connection)
					If (blnWithoutError = True) Then
						If (intDataEndOK - intDataStartOK > NON_DATABASE_ROWS_TO_CONFIRM_DELIMITER) Then
							blnWithoutError = SetState(ImportStateEnum.LoadingData, "")
						Else
							blnWithoutError = SetState(ImportStateEnum.File_FormatNotValid, "Import identified the first row as " & intDataStartOK & " and the last row as " & intDataEndOK & ". " & intDataEndOK - intDataStartOK & " is too few rows to analyze the data for import.")
						End If
					Else
						SetState(ImportStateEnum.InternalError, strFailureMessage)
					End If
				End If
			Else
				blnWithoutError = False
				strFailureMessage = "Not in prescanning state."
			End If
		Catch excep As Exception
			blnWithoutError = False
			strFailureMessage = clsDPMessage.GenerateExceptionMessageText(excep, System.Reflection.MethodInfo.GetCurrentMethod, "", "")
		End Try

		' The control is flagged for refresh on every outcome. A failure message is produced only
		' when the scan failed and no stop was requested.
		m_PendingDataControlUpdate = True
		General_GenerateFailMessage(blnWithoutError OrElse threadController.StopRequested, System.Reflection.MethodInfo.GetCurrentMethod, strFailureMessage, "")

		Import_TextFile_PrescanFile = blnWithoutError

	End Function


#End Region

	Private Enum ImportSourceEnum
		Unset
		TextFile
		ExcelFile
		SQLServerDatabase
	End Enum

	''' <summary>
	''' This scan runs only in File_AutodetectingFormat or File_UpdatingFormat, and it moves the
	''' panel to LoadingData, File_FormatNotValid or InternalError.
	''' </summary>
	Private Enum ImportStateEnum
		File_NoDataSelected
		File_DataNotFound
		File_AutodetectingFormatPendingStop
		File_AutodetectingFormat
		File_UpdatingFormatPendingStop
		File_UpdatingFormat
		File_FormatNotValid
		Database_SettingsNeeded
		Database_LocatingServers
		Database_AutotestingConnectionPendingStop
		Database_AutotestingConnection
		Database_ConnectionTested
		Database_ConnectionFailed
		Database_DataAccessNotEnabled
		LoadingDataPendingStop
		LoadingData
		LoadingRestart
		ConvertingData
		LoadingData_Slow
		LoadingDisplay
		DataReady
		DataImported
		InternalError
	End Enum

	Private Enum LinkedServerLoginStateEnum
		None
		Created
		DataAccessDenied
		Tested
	End Enum

	Private Enum LinkedServerStateEnum
		None
		Created
		AlreadyExisted
	End Enum

End Class
