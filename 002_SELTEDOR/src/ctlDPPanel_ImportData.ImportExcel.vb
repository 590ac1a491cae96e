' Loads the active worksheet of an Excel workbook into a two-dimensional object array, prescans it
' to infer the header row, the data row range and a type, width and sequential flag for each
' column, and can also save the sheet as CSV. Import_Excel_PrescanFile drives the prescan: it
' calls Import_Excel_LoadSheetToObjectArray, passes the detected layout to the shared external
' data source, sets the wizard state, and then hands the loaded array to the table import. Both
' workbook routines open either the current workbook or the file named in the location box, and
' close the workbook only when they opened it from that path. The column list on
' m_ExternalDataSource and the progress fields m_ImportProgress and m_ImportStatus are shared
' state written during the scan.
Imports System.Globalization

Partial Friend Class ctlDPPanel_ImportData
  Inherits ctlDPPanel

  '******************************************************************************************************************
  'Wizard Panel Import Data - Import
  '******************************************************************************************************************


#Region "Class Member Variables"

#End Region

  '************************************************************************************************
  Private Function Import_Excel_LoadSheetToObjectArray(ByRef sheetData(,) As Object, Optional ByVal prescanData As Boolean = False, Optional autodetectFormat As Boolean = False, Optional ByRef firstRowHeaders As Boolean = False, Optional ByRef firstRowIncludingHeader As Integer = 0, Optional ByRef lastRow As Integer = 0, Optional ByRef partialLoad As Boolean = False, Optional ByVal threadController As clsDPThreadController = Nothing, Optional ByRef errorMessage As String = "") As Boolean

    ' Returns True on success with sheetData holding the sheet's values; when prescanData is set
    ' it also rebuilds m_ExternalDataSource.m_ColumnList and reports the header flag, the header
    ' row and the last matching data row through the ByRef arguments. Every ByRef output is reset
    ' first, so callers see zeros and False on any early failure.
    Dim returnCode As Boolean

    returnCode = True : errorMessage = "" : firstRowHeaders = False : firstRowIncludingHeader = 0 : lastRow = 0 : partialLoad = False
    m_ImportProgress = 0.0# : m_ImportStatus = ""

    Try

      ' The column list is rebuilt from scratch on each prescan, so types found in an earlier pass
      ' never carry over into this one.
      If prescanData Then
        If m_ExternalDataSource.m_ColumnList Is Nothing Then
          m_ExternalDataSource.m_ColumnList = New List(Of clsDPExternalDataSource.Import_Column)
        Else
          m_ExternalDataSource.m_ColumnList.Clear()
        End If
      End If

      ' With autodetection the header flag starts False and is decided later from the first data
      ' row; otherwise the flag already stored on the data source is used.
      If autodetectFormat Then
        firstRowHeaders = False
        firstRowIncludingHeader = 0 : lastRow = 0
      Else
        firstRowHeaders = m_ExternalDataSource.NonDatabase_FirstRowHeaders
      End If

      Try

        Dim excelApplication As Object
        Dim wbThis As Object

        excelApplication = Nothing : wbThis = Nothing

        Dim targetFullName As String
        Dim openedByException As Boolean

        targetFullName = ""
        openedByException = False

        ' An unchecked box means a file path is used and the workbook is opened here, so
        ' openedByException tells the Finally block to close it again; with the box checked the
        ' target stays empty and the workbook is not closed afterwards.
        If chkFileLocationCurrent.Checked = False Then

          targetFullName = txtFileLocation.Text

          ' An empty path fails the load without setting errorMessage.
          If targetFullName = "" Then
            returnCode = False
          End If

          openedByException = True

        End If

        If returnCode = True Then

          ' A progress of -1 is set while the workbook is being opened, before any row can be
          ' counted.
          m_ImportProgress = -1.0#
          m_ImportStatus = ""

          If XLOpenWorkbook(excelApplication, wbThis, errorMessage, targetFullName, False, True) = True Then

            Dim row As Integer
            Dim finishedFirstRow As Boolean
            Dim firstRowData As Boolean
            Dim lastCol As Integer

            row = 0 : finishedFirstRow = False : firstRowData = False : lastCol = 0

            Try

              Dim ws As Object
              ws = Nothing

              If XLGetActiveSheet(wbThis, ws) = True Then

                'Select all cells, and do it that way.
                Dim lastCell As Object

                ' The row and column of the cell returned by SpecialCells(11) set the bottom-right
                ' corner of the range that is read.
                lastCell = ws.Cells.SpecialCells(11)

                ' lastRowA and lastColA hold the sheet's extent; lastRowD is the row where the
                ' scan stops, and it is lowered after a partial load.
                Dim lastRowA, lastColA, lastRowD As Integer
                lastRowA = 0 : lastColA = 0 : lastRowD = 0

                If Not lastCell Is Nothing Then
                  lastRowA = lastCell.Row : lastColA = lastCell.Column
                  lastRowD = lastRowA
                Else
                  returnCode = False
                End If

                If returnCode = True Then

                  Try
                    Dim sheetRange As Object

                    ' Reading Range.Value from A1 to the last cell yields a 1-based (row, column)
                    ' array, which is why every index below starts at 1.
                    sheetRange = ws.Range("A1", lastCell)
                    sheetData = sheetRange.Value

                  Catch ex As Exception
                    returnCode = False
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "full load", "")
                  End Try

                  ' If the full read throws, the first NON_DATABASE_ROWS_TO_CONFIRM_FORMAT rows
                  ' across all lastColA columns are read instead, so format detection can still
                  ' run.
                  If returnCode = False Then
                    'Return at least the first NON_DATABASE_ROWS_TO_CONFIRM_FORMAT rows for autodetection.
                    returnCode = True
                    Try
                      Dim sheetRange As Object

                      sheetRange = ws.Range("A1", ws.Cells(NON_DATABASE_ROWS_TO_CONFIRM_FORMAT, lastColA))
                      sheetData = sheetRange.Value

                      partialLoad = True

                      ' The scan is limited to the rows actually loaded, and partialLoad tells the
                      ' caller that sheetData does not hold the whole sheet.
                      lastRowD = NON_DATABASE_ROWS_TO_CONFIRM_FORMAT

                    Catch ex As Exception
                      returnCode = False
                      errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "partial load", "")
                    End Try

                  End If

                  If returnCode = True Then

                    If prescanData Then

                      ' One cell-format entry per column, indexed from 0; the entries are filled
                      ' from the first analyzed row only and reused for every later row.
                      Dim excelCellTypes(lastColA) As ExcelCellType

                      Dim analyzedFormat As Boolean

                      analyzedFormat = False

                      ' The loop stops at lastRowD, on the first failure, or when the controller
                      ' asks to stop; returnCode failing inside a date conversion also ends it.
                      While (row < lastRowD) AndAlso (returnCode = True) AndAlso Not threadController.StopRequested()

                        row += 1
                        ' Progress is the fraction of scanned rows, e.g. row 25 of 100 gives 0.25.
                        m_ImportProgress = row / lastRowD

                        Dim emptyRow As Boolean

                        emptyRow = True

                        Dim maxColForRowD As Integer

                        maxColForRowD = 0

                        If Not (sheetData Is Nothing) Then
                          ' Scanning right to left finds the rightmost non-blank cell, so
                          ' maxColForRowD is the row's used width; a row with only blank strings
                          ' counts as empty.
                          For col As Integer = lastColA To 1 Step -1
                            If Not (sheetData(row, col) Is Nothing) Then
                              If sheetData(row, col).ToString <> "" Then
                                maxColForRowD = col
                                emptyRow = False
                                Exit For
                              End If
                            End If
                          Next col
                        Else
                          emptyRow = True
                        End If

                        If emptyRow = False Then

                          firstRowData = True

                          ' Once the first data row fixes the width in lastCol, any row of a
                          ' different width is skipped entirely, and lastRow only moves on rows
                          ' whose width matches. For example, with a first row 4 columns wide, a
                          ' later 3-column row is neither typed nor counted.
                          If (lastCol <> 0) AndAlso (maxColForRowD <> lastCol) Then
                            'If this is not the same number of columns that we read the first row with,
                            '   then skip down to the next row,
                            '   Because we can't read this row properly.
                            firstRowData = False
                          Else
                            lastCol = maxColForRowD
                            lastRow = row

                            Dim firstDataRowIsHeaders As Boolean
                            firstDataRowIsHeaders = False

                            'This entire block of code analyzes the first row of data for column headers
                            If finishedFirstRow = False Then

                              'Analyze First Row for Headers
                              If autodetectFormat Then
                                ' Under autodetection the first row is assumed to be headers until
                                ' one of its cells turns out numeric.
                                firstDataRowIsHeaders = True
                              Else
                                firstDataRowIsHeaders = firstRowHeaders
                              End If

                              For col As Integer = 1 To maxColForRowD
                                Dim cellValue As Object
                                cellValue = sheetData(row, col)

                                'Verify Header Cell Value Entries
                                If IsNumeric(cellValue) Then
                                  If autodetectFormat Then firstDataRowIsHeaders = False
                                End If

                                ' One column entry is created per cell of the first row, named
                                ' from the cleaned cell text, or Column_N when the cell is blank,
                                ' with its type left unknown and width 0.
                                Dim excelCol As New clsDPExternalDataSource.Import_Column
                                If cellValue Is Nothing OrElse cellValue.ToString.Trim = "" Then
                                  excelCol.m_Name = "Column_" & m_ExternalDataSource.m_ColumnList.Count + 1
                                Else
                                  excelCol.m_Name = clsDPDatabaseAccess.CleanObjectName(cellValue.ToString.Trim, False)
                                End If
                                excelCol.m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown
                                excelCol.m_MaxWidth = 0
                                m_ExternalDataSource.m_ColumnList.Add(excelCol)
                              Next col

                              ' The detected header flag and header row are returned through the
                              ' ByRef outputs.
                              firstRowHeaders = firstDataRowIsHeaders

                              firstRowIncludingHeader = row

                              finishedFirstRow = True

                              ' When the first row is data rather than headers, the names taken
                              ' from its values are replaced with Column_1, Column_2 and so on.
                              If firstDataRowIsHeaders = False Then
                                Dim colIndex As Integer
                                colIndex = 1
                                For Each linkCol As clsDPExternalDataSource.Import_Column In m_ExternalDataSource.m_ColumnList
                                  linkCol.m_Name = "Column_" & colIndex
                                  colIndex += 1
                                Next
                              End If
                            End If

                            ' firstDataRowIsHeaders is declared anew for each row, so only a
                            ' header row is kept out of type analysis; a first row that holds data
                            ' is typed like every later row.
                            If (row - firstRowIncludingHeader < lastRowD) AndAlso (firstDataRowIsHeaders = False) Then
                              'Analyze Every Row of Data for its Column Types
                              Dim rowContainsData As Boolean

                              rowContainsData = False

                              For col As Integer = 1 To maxColForRowD
                                Dim colIndex As Integer
                                colIndex = col - 1

                                ' Cell formats are read from the worksheet only on the first
                                ' analyzed row; later rows reuse excelCellTypes.
                                If analyzedFormat = False Then

                                  excelCellTypes(colIndex) = XLCellType(ws.Cells(row, col))

                                End If

                                Dim xlType As ExcelCellType

                                xlType = excelCellTypes(colIndex)

                                Dim cellData As Object
                                cellData = sheetData(row, col)

                                ' If a row is wider than the column list, a placeholder column is
                                ' appended so that colIndex always has an entry to update.
                                If col > m_ExternalDataSource.m_ColumnList.Count Then

                                  'This new part mimics the behavior of a database import.  For more information see modDPDatabase and the clsDPDatabaseImportThread.
                                  'So now we'll support changing file fields every row.
                                  Dim additionalColumn As clsDPExternalDataSource.Import_Column

                                  additionalColumn = New clsDPExternalDataSource.Import_Column()

                                  additionalColumn.m_Name = "Column_" & m_ExternalDataSource.m_ColumnList.Count + 1
                                  additionalColumn.m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown
                                  additionalColumn.m_MaxWidth = 0
                                  m_ExternalDataSource.m_ColumnList.Add(additionalColumn)

                                End If

                                ' Type inference skips empty cells and columns already set to a
                                ' string type, so once a column becomes varchar or nvarchar it
                                ' stays that way.
                                If (cellData IsNot Nothing) AndAlso (m_ExternalDataSource.m_ColumnList(colIndex).m_Type <> clsDPDatabaseAccess.ColumnDataTypeEnum.type_varchar) AndAlso (m_ExternalDataSource.m_ColumnList(colIndex).m_Type <> clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar) Then
                                  Try
                                    Dim testValueDecimal As Double
                                    testValueDecimal = 0

                                    'If a field is all blank, this should trap that
                                    If Double.TryParse(cellData, NumberStyles.Any, m_ExternalDataSource.DecimalProvider, testValueDecimal) = True Then

                                      'If it's a time, return that.
                                      If xlType = ExcelCellType.TimeValue Then
                                        m_ExternalDataSource.m_ColumnList(colIndex).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime
                                      ElseIf testValueDecimal <> Math.Floor(testValueDecimal) Then
                                        m_ExternalDataSource.m_ColumnList(colIndex).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
                                      Else
                                        If m_ExternalDataSource.m_ColumnList(colIndex).m_Type <> clsDPDatabaseAccess.ColumnDataTypeEnum.type_float Then
                                          m_ExternalDataSource.m_ColumnList(colIndex).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_int
                                        End If
                                      End If

                                      'Roll inside for efficiency
                                      If m_ExternalDataSource.m_ColumnList(colIndex).m_DataIsSequential Then
                                        ' Numeric sequence detection needs strictly increasing
                                        ' values; 1, 2, 2 clears the flag at the second 2 and it
                                        ' is never set again in this scan.
                                        If testValueDecimal > m_ExternalDataSource.m_ColumnList(colIndex).m_LastNumericalValue Then
                                          m_ExternalDataSource.m_ColumnList(colIndex).m_LastNumericalValue = testValueDecimal
                                        Else
                                          m_ExternalDataSource.m_ColumnList(colIndex).m_DataIsSequential = False
                                        End If
                                      End If

                                    Else
                                      'If it's not numerical or if it was not configured as nvarchar during a previous pass
                                      'Check if it's a DateTime
                                      If (m_ExternalDataSource.m_ColumnList(colIndex).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown OrElse m_ExternalDataSource.m_ColumnList(colIndex).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_bit) AndAlso (Not cellData Is Nothing) AndAlso Database_ImportData_ValueIsBoolean(cellData.ToString) Then
                                        m_ExternalDataSource.m_ColumnList(colIndex).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_bit
                                        m_ExternalDataSource.m_ColumnList(colIndex).m_DataIsSequential = False
                                      Else
                                        ' The format read from the first analyzed row decides
                                        ' whether non-numeric text is treated as a date.
                                        Select Case xlType
                                          Case ExcelCellType.DateValue, ExcelCellType.DateTimeValue
                                            m_ExternalDataSource.m_ColumnList(colIndex).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime
                                            'Roll inside for efficiency
                                            If m_ExternalDataSource.m_ColumnList(colIndex).m_DataIsSequential Then
                                              'Check if the data is sequential
                                              Try
                                                Dim valueAsDate As DateTime
                                                ' Sequence detection for dates uses the same
                                                ' strictly increasing rule, based on the converted
                                                ' DateTime.
                                                valueAsDate = Convert.ToDateTime(cellData)
                                                If valueAsDate > m_ExternalDataSource.m_ColumnList(colIndex).m_LastDateValue Then
                                                  m_ExternalDataSource.m_ColumnList(colIndex).m_LastDateValue = valueAsDate
                                                Else
                                                  m_ExternalDataSource.m_ColumnList(colIndex).m_DataIsSequential = False
                                                End If
                                              Catch ex As Exception
                                                ' A failed date conversion fails the whole load and
                                                ' ends the row loop.
                                                returnCode = False
                                                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "date convert", "")
                                              End Try
                                            End If
                                          Case Else
                                            ' A DateTime value is typed as datetime even when the
                                            ' cell format was not recorded as a date.
                                            If TypeOf (cellData) Is DateTime Then
                                              m_ExternalDataSource.m_ColumnList(colIndex).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime
                                              'Roll inside for efficiency
                                              If m_ExternalDataSource.m_ColumnList(colIndex).m_DataIsSequential Then
                                                'Check if the data is sequential
                                                Try
                                                  Dim valueAsDate As DateTime
                                                  valueAsDate = Convert.ToDateTime(cellData)
                                                  If valueAsDate > m_ExternalDataSource.m_ColumnList(colIndex).m_LastDateValue Then
                                                    m_ExternalDataSource.m_ColumnList(colIndex).m_LastDateValue = valueAsDate
                                                  Else
                                                    m_ExternalDataSource.m_ColumnList(colIndex).m_DataIsSequential = False
                                                  End If
                                                Catch ex As Exception
                                                  returnCode = False
                                                  errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "date convert", "")
                                                End Try
                                              End If
                                            Else
                                              ' Any other non-blank text that is not the
                                              ' HARDCODED_NULL marker makes the column nvarchar
                                              ' and not sequential.
                                              If (cellData <> "") AndAlso (cellData <> HARDCODED_NULL) Then
                                                m_ExternalDataSource.m_ColumnList(colIndex).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar
                                                m_ExternalDataSource.m_ColumnList(colIndex).m_DataIsSequential = False
                                              Else
                                                'The case of a blank value.
                                                rowContainsData = True
                                              End If
                                            End If
                                        End Select
                                      End If
                                    End If

                                  Catch ex As Exception
                                    returnCode = False
                                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "inner", "")
                                  End Try

                                End If

                                ' The widest value seen is kept for each column, capped at 255
                                ' characters, so a 300-character cell records 255.
                                If cellData IsNot Nothing Then

                                  'Find Maximal Column Widths
                                  Dim rawCellValue = cellData.ToString()

                                  Dim xlCharLen As Integer

                                  xlCharLen = Math.Min(rawCellValue.Length, 255)
                                  If xlCharLen > m_ExternalDataSource.m_ColumnList(colIndex).m_MaxWidth Then m_ExternalDataSource.m_ColumnList(colIndex).m_MaxWidth = xlCharLen
                                End If

                              Next col

                              ' After the first analyzed row, cell formats are no longer read from
                              ' the worksheet.
                              analyzedFormat = True

                              ' rowContainsData is set only for blank or "null" cells. lastRowD
                              ' starts below lastRowA only after a partial load, and then each
                              ' such row extends the scan by one row, never past lastRowA or the
                              ' last loaded row.
                              If rowContainsData AndAlso (lastRowD < lastRowA) AndAlso (lastRowD < sheetData.GetUpperBound(0)) Then
                                lastRowD += 1
                              End If

                            End If

                          End If

                        Else
                          'If the last row was the end of a table
                          If firstRowData = True Then
                            ' An empty row after data clears firstRowData, marking the end of a
                            ' block of table rows.
                            firstRowData = False
                          End If
                        End If

                      End While

                      m_ImportProgress = 0.0#
                      m_ImportStatus = ""

                      'Columns without a detected type become nvarchar.
                      For colIndex As Integer = 1 To m_ExternalDataSource.m_ColumnList.Count

                        Dim col As Integer
                        col = colIndex - 1

                        If m_ExternalDataSource.m_ColumnList(col).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown Then
                          m_ExternalDataSource.m_ColumnList(col).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar
                          m_ExternalDataSource.m_ColumnList(col).m_DataIsSequential = False
                        End If
                      Next colIndex

                      ' After a partial load, lastRow reports the sheet's full last row rather
                      ' than the last row scanned.
                      If partialLoad Then
                        lastRow = lastRowA
                      End If

                    End If

                  End If

                End If

              Else
                returnCode = False
              End If

            Catch ex As Exception
              returnCode = False
              errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
            Finally
              ' The workbook is closed only when it was opened from the path box, and a failed
              ' close fails the load even if the scan itself succeeded.
              If (openedByException = True) AndAlso (XLCloseWorkbook(wbThis, errorMessage) = False) Then
                returnCode = False
                If errorMessage = "" Then
                  errorMessage = "Could not close temporary workbook."
                End If
              End If
            End Try

          Else
            returnCode = False

            If errorMessage = "" Then
              errorMessage = "Could not open Excel."
            End If
          End If

        End If

      Catch ex As Exception
        returnCode = False
        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "out of file", "")
      End Try

    Catch ex As Exception
      returnCode = False
      errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
    End Try

    ' The first argument is False only when the load failed without a stop request, so a cancelled
    ' run is passed the same flag as a successful one.
    General_GenerateFailMessage(Not ((returnCode = False) AndAlso (threadController.StopRequested() = False)), System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")
    Return returnCode
  End Function
  '************************************************************************************************
  Private Function Import_Excel_PrescanFile(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    ' Runs the prescan, writes the detected layout and the sequential flag to the data source,
    ' moves the wizard to LoadingData or File_FormatNotValid, and imports the loaded array into
    ' the table when the full sheet was read.
    Dim returnCode As Boolean
    Dim errorMessage As String
    Dim autodetectFormat As Boolean

    returnCode = True : errorMessage = ""
    ' Autodetection applies only in the File_AutodetectingFormat state; in File_UpdatingFormat the
    ' stored header setting is used instead.
    autodetectFormat = (m_State = ImportStateEnum.File_AutodetectingFormat)

    Try

      Dim sheetData(,) As Object
      Dim firstRowHeaders As Boolean
      Dim firstRowIncludingHeader, lastRow As Integer
      Dim partialLoad As Boolean

      sheetData = Nothing
      firstRowIncludingHeader = 0 : lastRow = 0 : partialLoad = False

      ' The load runs before the state check, so the column list is cleared and rebuilt even when
      ' the state later proves wrong.
      If Import_Excel_LoadSheetToObjectArray(sheetData, True, autodetectFormat, firstRowHeaders, firstRowIncludingHeader, lastRow, partialLoad, threadController, errorMessage) = False Then
        returnCode = False
        errorMessage = "Could not load/prescan data: " & errorMessage
      End If

      If (m_State = ImportStateEnum.File_AutodetectingFormat) OrElse (m_State = ImportStateEnum.File_UpdatingFormat) Then

        ' A stop request moves to InternalError and skips every state change below.
        If threadController.StopRequested() Then
          SetState(ImportStateEnum.InternalError, "Stop Requested")
        Else

          ' The parsing settings are applied only after a successful load.
          If (returnCode = True) AndAlso (m_ExternalDataSource.SetExcelFileParsing(firstRowHeaders, firstRowIncludingHeader, lastRow) = False) Then
            returnCode = False
            errorMessage = "SetExcelFileParsing failed."
          End If

          Dim dataIsSequential As Boolean
          dataIsSequential = False

          ' The data source is marked sequential if any single column kept its sequential flag;
          ' this runs even when the load failed.
          For Each importColumn As clsDPExternalDataSource.Import_Column In m_ExternalDataSource.m_ColumnList
            If importColumn.m_DataIsSequential Then
              dataIsSequential = True
              Exit For
            End If
          Next

          m_ExternalDataSource.SetDataIsSequential(dataIsSequential, connection)

          If returnCode = True Then
            ' The span from the header row to the last matching row must exceed
            ' NON_DATABASE_ROWS_TO_CONFIRM_DELIMITER for the data to count as analyzable; for
            ' example, header row 1 and last row 3 give a span of 2.
            If lastRow - firstRowIncludingHeader > NON_DATABASE_ROWS_TO_CONFIRM_DELIMITER Then
              returnCode = SetState(ImportStateEnum.LoadingData, "")
            Else
              Dim sheetName As String
              ' The message names the sheet as "current" when the current workbook is used, and
              ' "first" otherwise.
              sheetName = "first"
              If chkFileLocationCurrent.Checked Then
                sheetName = "current"
              End If
              returnCode = SetState(ImportStateEnum.File_FormatNotValid, "Import of " & sheetName & " worksheet identified the first row as " & firstRowIncludingHeader & " and the last row as " & lastRow & ". " & (lastRow - firstRowIncludingHeader) & " is too few rows to analyze the data for import.")
            End If
          Else
            SetState(ImportStateEnum.InternalError, errorMessage)
          End If

          ' The table import runs only in LoadingData and only after a full load, since a partial
          ' array holds just the first rows.
          If (returnCode = True) AndAlso (m_State = ImportStateEnum.LoadingData) AndAlso (partialLoad = False) AndAlso (Import_Excel_ImportDataToTable(threadController, connection, sheetData) = False) Then
            returnCode = False
            errorMessage = "Could not load data into table."
          End If

        End If

      Else
        returnCode = False
        errorMessage = "Not in prescanning state."
      End If

    Catch ex As Exception
      returnCode = False
      errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
    End Try

    ' The flag is raised on every exit, successful or not, so the data controls are refreshed
    ' after the prescan.
    m_PendingDataControlUpdate = True

    ' As with the load, a failure caused by a stop request is passed the same flag as a success.
    General_GenerateFailMessage(Not ((returnCode = False) AndAlso (threadController.StopRequested() = False)), System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    Return returnCode

  End Function
  '************************************************************************************************
  Private Function Import_Excel_SaveSheetToCSV(ByVal saveAsFileName As String) As Boolean

    ' Opens the same workbook as the loader and saves its active sheet as a CSV file at
    ' saveAsFileName, returning False with a message on any failure.
    Dim returnCode As Boolean
    Dim errorMessage As String

    returnCode = True : errorMessage = ""

    Try

      Try

        Dim wbSource As Object
        Dim appExcel As Object

        appExcel = Nothing : wbSource = Nothing

        Dim targetFullName As String
        Dim openedByException As Boolean

        targetFullName = ""
        openedByException = False

        ' The workbook is chosen as in the loader; a checked box leaves the target empty and the
        ' workbook is not closed afterwards.
        If chkFileLocationCurrent.Checked = False Then

          targetFullName = txtFileLocation.Text

          ' An empty path fails the save with no error text, and the fail message below is then
          ' raised with an empty message.
          If targetFullName = "" Then
            returnCode = False
          End If

          openedByException = True

        End If

        If returnCode = True Then

          If XLOpenWorkbook(appExcel, wbSource, errorMessage, targetFullName, False, True) = True Then

            Try

              Dim xlWS As Object
              xlWS = Nothing

              If XLGetActiveSheet(wbSource, xlWS) = True Then

                ' The actual CSV write is done by XLSaveSheetAsCSV on the active sheet, using the
                ' open Excel application.
                If XLSaveSheetAsCSV(xlWS, appExcel, saveAsFileName, "") = False Then
                  returnCode = False
                  errorMessage = "Could not save sheet to temp file: " & saveAsFileName
                End If

              Else
                returnCode = False
                errorMessage = "Could not get active sheet."
              End If

            Catch ex As Exception
              returnCode = False
              errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
            Finally
              ' Only a workbook opened from the path is closed, and a failed close fails the save
              ' even after a successful write.
              If (openedByException = True) AndAlso (XLCloseWorkbook(wbSource, errorMessage) = False) Then
                returnCode = False
                If errorMessage = "" Then
                  errorMessage = "Could not close temporary workbook."
                End If
              End If
            End Try

          Else
            returnCode = False

            If errorMessage = "" Then
              errorMessage = "Could not open Excel."
            End If
          End If

        End If

      Catch ex As Exception
        returnCode = False
        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "out of file", "")
      End Try

    Catch ex As Exception
      returnCode = False
      errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
    End Try

    ' Unlike the loader, the fail message here is passed returnCode directly, because no thread
    ' controller or stop request is involved.
    modDPGlobals.General_GenerateFailMessage(returnCode, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    Return returnCode

  End Function
End Class
