''' <summary>
''' Wraps late-bound Excel automation so callers can find or start Excel, open or create workbooks,
''' write values and tables into sheets, add charts, and save, export or close the result. Every
''' Excel object is typed as Object, so calls resolve at run time and failures surface as
''' exceptions, which many functions catch and turn into a False return or an error message.
''' XLLaunch is the hub: it prefers a running instance, then a helper executable, then new instances
''' tried by descending version, and it records the major version in l_LaunchedExcelVersion. That
''' recorded version drives XLMaximumRows and XLMaximumColumns, which bound every array write.
''' Report output runs XLReportStart, then fill and chart calls, then XLReportFinish, which turns
''' screen updating back on.
''' </summary>
Module modNDExcelAccess

    ''' <summary>
    ''' Category returned by XLCellType. It is first guessed from the cell's number format and then
    ''' corrected by the cell's actual value.
    ''' </summary>
    Public Enum ExcelCellType
        Unknown
        Blank
        Number
        Text
        DateValue
        TimeValue
        DateTimeValue
    End Enum

    ' Chart Constants
    Private Const EXCEL_CHART_HEIGHT As Integer = 250        ' Height of charts or minicharts
    ''' <summary>
    ''' Charts are added at the sheet's top-left with this width and EXCEL_CHART_HEIGHT, after row 1
    ''' has been made that much taller to leave room for them.
    ''' </summary>
    Private Const EXCEL_CHART_WIDTH As Integer = 750

    ' Size Constants
    Public Const EXCEL_DEFAULT_CELLWIDTH As Integer = 48
    Public Const EXCEL_DEFAULT_CELLHEIGHT As Integer = 15

    Public Const EXCEL_SHEETNAME_MAXIMUM_LENGTH As Integer = 31

    ''' <summary>
    ''' XLMaximumRows and XLMaximumColumns return this pair when the major version is below 14,
    ''' which includes the value 0 held before any launch. The pair below applies from 14 up.
    ''' </summary>
    Private Const EXCEL_ROW_LIMIT_PRE2010 As Integer = 65536
    Private Const EXCEL_COL_LIMIT_PRE2010 As Integer = 256

    Private Const EXCEL_ROW_LIMIT_2010 As Integer = 1048576
    Private Const EXCEL_COL_LIMIT_2010 As Integer = 16384


    ' Excel Enumerations
    Public Const EXCEL_XLVALIGN_XLVALIGNCENTER = -4108
    Public Const EXCEL_XLVALIGN_XLVALIGNBOTTOM = -4107

    Public Const EXCEL_XLHALIGN_XLHALIGNLEFT = -4131
    Public Const EXCEL_XLHALIGN_XLHALIGNRIGHT = -4152
    Public Const EXCEL_XLHALIGN_XLHALIGNCENTER = -4108

    ''' <summary>
    ''' Only XLLINE is used in this module, by XLChart_Line. The candlestick chart sets its type
    ''' with the bare literal 89 instead.
    ''' </summary>
    Public Const EXCEL_XLCHARTTYPE_XLLINE As Integer = 4
    Public Const EXCEL_XLCHARTTYPE_XLBARSTACKED As Integer = 58
    Public Const EXCEL_XLCHARTTYPE_XLCOLUMNSTACKED As Integer = 52
    Public Const EXCEL_XLCHARTTYPE_XLXYSCATTER = -4169

    ''' <summary>
    ''' Both chart functions assign XLCOLUMNS to Plotby, so each source column becomes one series.
    ''' </summary>
    Public Const EXCEL_XLROWCOL_XLROWS As Integer = 1
    Public Const EXCEL_XLROWCOL_XLCOLUMNS As Integer = 2

    Public Const EXCEL_XLAXISTYPE_XLCATEGORY As Integer = 1

    Public Const EXCEL_XLPATTERN_XLPATTERNUP = -4162
    Public Const EXCEL_XLCOLORINDEX_XLCOLORINDEXAUTOMATIC = -4105

    Public Const EXCEL_XLORIENTATION_XLHORIZONTAL = -4128

    Public Const EXCEL_XLCELLTYPE_XLCELLTYPELASTCELL As Integer = 11

    ''' <summary>
    ''' XLSaveSheetAsCSV passes the literal 6 rather than this name.
    ''' </summary>
    Public Const EXCEL_XLFILEFORMAT_XLCSV As Integer = 6

    ''' <summary>
    ''' Holds the major version recorded by the last XLLaunch that obtained an instance. It stays 0
    ''' until then, so XLMaximumRows and XLMaximumColumns fall back to the smaller pre-2010 limits.
    ''' </summary>
    Private l_LaunchedExcelVersion As Integer = 0

    Public Function XLAddSheet(ByRef workbook As Object) As Object

        'See http://support.microsoft.com/kb/210662
        'Add a sheet to the current workbook after the active sheet

        Dim aSheet As Object = Nothing
        Dim newSheet As Object
        ' The active sheet is read inside a swallowed Try, so a workbook without one still gets a
        ' new sheet.
        Try
            aSheet = workbook.ActiveSheet
        Catch ex As Exception
        End Try

        ' When the active sheet exists and is not named "Sheet1", it is passed as the After
        ' argument, so the new sheet lands to its right. Otherwise aSheet, possibly Nothing, is
        ' passed as Before.
        If aSheet IsNot Nothing AndAlso aSheet.Name <> "Sheet1" Then
            newSheet = workbook.Sheets.Add(, aSheet)
        Else
            newSheet = workbook.Sheets.Add(aSheet)
        End If
        XLAddSheet = newSheet

    End Function

    Public Function XLCellType(cell As Object) As ExcelCellType
        Dim cellType As ExcelCellType = ExcelCellType.Unknown
        Dim formatString As String = cell.NumberFormat

        ' The format tests are case-sensitive Contains checks. "mmm" means a date, or a date-time
        ' if "h" is present. "mm" with "d" or "y" means date-time, so "mm/dd/yyyy" gives
        ' DateTimeValue, while "h:mm" gives TimeValue. A lone "m" means a date. "#" or "0" without
        ' "m" means Number, and "General" stays Unknown.
        If formatString.Contains("m") Then
            If formatString.Contains("mmm") Then
                If formatString.Contains("h") Then
                    cellType = ExcelCellType.DateTimeValue
                Else
                    cellType = ExcelCellType.DateValue
                End If
            ElseIf formatString.Contains("mm") Then
                If formatString.Contains("d") OrElse formatString.Contains("y") Then
                    cellType = ExcelCellType.DateTimeValue
                Else
                    cellType = ExcelCellType.TimeValue
                End If
            Else
                cellType = ExcelCellType.DateValue
            End If
        ElseIf formatString.Contains("#") OrElse formatString.Contains("0") Then
            cellType = ExcelCellType.Number
        End If

        ' The value pass overrides the format. An empty value is Blank whatever the format. A
        ' numeric value keeps a date or time type (stored as a serial number) and only promotes
        ' Unknown to Number. A non-numeric value under a date format stays a date type only if
        ' IsDate accepts it. Anything else, including text under a number format, becomes Text.
        Dim cellValue As Object = cell.value

        If cellValue Is Nothing OrElse cellValue.ToString = "" Then
            cellType = ExcelCellType.Blank
        ElseIf IsNumeric(cellValue) Then
            If cellType = ExcelCellType.Unknown Then
                cellType = ExcelCellType.Number
            End If
        ElseIf cellType = ExcelCellType.DateTimeValue OrElse
                cellType = ExcelCellType.DateValue OrElse
                cellType = ExcelCellType.TimeValue Then
            If Not IsDate(cellValue) Then
                cellType = ExcelCellType.Text
            End If
        Else
            cellType = ExcelCellType.Text
        End If

        Return cellType

    End Function

    ''' <summary>
    ''' Draws an open-high-low-close stock chart from four 1-based columns whose header is in row 1.
    ''' It returns True without drawing anything when XLLastRowWithValue reports 1 or less, i.e. no
    ''' data below the header.
    ''' </summary>
    Public Function XLChart_Candlestick(ByRef workSheet As Object, ByVal dateColumn As Integer, ByVal openColumn As Integer, ByVal highColumn As Integer, ByVal lowColumn As Integer, ByVal closeColumn As Integer, Optional ByVal disableDateScaling As Boolean = True) As Boolean

        Dim success As Boolean = True
        Dim Chart As Object
        Dim cChartObj As Object
        Dim lastRow As Integer
        Dim sourceRange As Object
        Try
            If XLLastRowWithValue(workSheet) > 1 Then
                ' Make room for the chart above the data
                workSheet.Rows(1).RowHeight = workSheet.Rows(1).RowHeight + EXCEL_CHART_HEIGHT

                ' When openColumn is 0, a "Zero" column is appended after the last contiguous
                ' header in row 1 and filled from row 2 down, so the chart still gets four series.
                ' A failed fill only clears success; the chart is still built.
                If openColumn = 0 Then
                    ' Without an open column, add a column of zeros after the last column
                    openColumn = XLLastColumnWithValue(workSheet) + 1
                    workSheet.Cells(1, openColumn).Value = "Zero"
                    Dim zeroRange(XLLastRowWithValue(workSheet) - 2) As Double
                    For i As Integer = 0 To XLLastRowWithValue(workSheet) - 4
                        zeroRange(i) = 0
                    Next i
                    If Not XLFillCellsFromArray(zeroRange, workSheet, 2, openColumn) Then
                        success = False
                    End If
                End If

                ' The chart is placed at 0,0, over the row 1 that was just enlarged.
                cChartObj = workSheet.ChartObjects.Add(0, 0, EXCEL_CHART_WIDTH, EXCEL_CHART_HEIGHT)
                Chart = cChartObj.Chart

                lastRow = XLLastRowWithValue(workSheet)
                ' The address is four comma-separated column blocks in open, high, low, close
                ' order, which the stock chart type reads by position. For example, columns 2 to 5
                ' with lastRow 100 give "B1:B100,C1:C100,D1:D100,E1:E100".
                sourceRange = workSheet.Range(XLColumnLetter(openColumn) _
                                                    & "1:" & XLColumnLetter(openColumn) _
                                                    & lastRow _
                                                    & "," & XLColumnLetter(highColumn) _
                                                    & "1:" & XLColumnLetter(highColumn) _
                                                    & lastRow _
                                                    & "," & XLColumnLetter(lowColumn) _
                                                    & "1:" & XLColumnLetter(lowColumn) _
                                                    & lastRow _
                                                    & "," & XLColumnLetter(closeColumn) _
                                                    & "1:" & XLColumnLetter(closeColumn) _
                                                    & lastRow)

                Chart.SetSourceData(sourceRange)
                Chart.Plotby = EXCEL_XLROWCOL_XLCOLUMNS
                Chart.ChartType = 89 ' xlStockOHLC
                Chart.HasTitle = False
                Chart.HasLegend = False
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    ''' <summary>
    ''' Draws a line chart from the entire dateColumn and valueColumn. The object whose Union method
    ''' combines them comes from XLGetRunningReference, so the chart is built only when a running
    ''' Excel of a valid version can be attached; otherwise the result is False.
    ''' </summary>
    Public Function XLChart_Line(ByRef workSheet As Object, ByVal dateColumn As Integer, ByVal valueColumn As Integer) As Boolean
        Dim success As Boolean = True
        Dim Chart As Object
        Dim cChartObj As Object
        Dim unionRange As Object
        Dim sourceRange As Object

        Try
            ' Every call adds the chart height to row 1 again, while each chart is still placed at
            ' 0,0.
            workSheet.Rows(1).RowHeight = workSheet.Rows(1).RowHeight + EXCEL_CHART_HEIGHT
            cChartObj = workSheet.ChartObjects.Add(0, 0, EXCEL_CHART_WIDTH, EXCEL_CHART_HEIGHT)
            Chart = cChartObj.Chart
            unionRange = Nothing
            If Not XLGetRunningReference(unionRange) Then
                success = False
            End If

            If unionRange IsNot Nothing Then
                ' The source is the union of two whole columns, not a bounded block, so no
                ' last-row search is needed here.
                sourceRange = unionRange.Union(workSheet.Range(workSheet.Columns(dateColumn), workSheet.Columns(dateColumn)), workSheet.Range(workSheet.Columns(valueColumn), workSheet.Columns(valueColumn)))
                Chart.SetSourceData(sourceRange)
                Chart.Plotby = EXCEL_XLROWCOL_XLCOLUMNS
                Chart.ChartType = EXCEL_XLCHARTTYPE_XLLINE
                Chart.HasTitle = False
                Chart.HasLegend = False
            Else
                success = False
            End If

        Catch ex As Exception
            success = False
        End Try
        Return success

    End Function

    Public Function XLCheckIfAddInIsAdded(objXLApp As Object, addInName As String) As Boolean

        ' Checks if an XLAddIn is loaded. Flagged as disabled will still be
        ' included in the check.

        Dim JustTheName As String
        Dim success As Boolean = True

        Try
            ' Success means only that AddIns could be indexed by this name. Any exception,
            ' including an unknown name, gives False.
            JustTheName = objXLApp.AddIns(addInName).Name
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    Public Function XLCheckIfAddInIsOpen(objXLApp As Object, addInName As String) As Boolean

        ' Checks if an XLAddIn is loaded and enabled.
        ' Returns false both if the check fails or if
        ' the add-in is installed but not enabled.

        Dim CheckIf As Object
        Dim success As Boolean = True

        Try
            ' Relies on a loaded add-in being reachable through Workbooks under its AddIns name.
            ' If either lookup throws, the result is False.
            CheckIf = objXLApp.Workbooks(objXLApp.AddIns(addInName).Name)
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    Public Function XLCheckIfExcelIsOpen() As Boolean

        ' Checks if excel is open. Attempts to access the ActiveWorkbook
        ' with this instance, the highest risk is that it may prompt the
        ' user for promotion of permissions.

        Dim success As Boolean = False
        Dim XLObject As Object
        Dim activeWorkbook As Object

        Try
            ' The checks escalate from the cheapest. First the process list, then attaching plus
            ' the version check, then XLOpenWorkbook, which goes through XLLaunch again and reads
            ' ActiveWorkbook.
            If modNDPerformance.Performance_CheckIfAppIsRunning("Excel") Then
                XLObject = Nothing
                If XLGetRunningReference(XLObject) AndAlso XLCheckIfValidVersion(XLObject) Then
                    ' XL is running with a valid reference, test that we can work with it (to access the active workbook, requiring permissions)
                    activeWorkbook = Nothing
                    ' XLOpenWorkbook returns True even when ActiveWorkbook is Nothing. True here
                    ' therefore means the instance could be reached, not that a workbook is open.
                    If XLOpenWorkbook(XLObject, activeWorkbook) Then
                        success = True
                    End If
                End If
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    Public Function XLCheckIfValidVersion(ByRef objXLApp As Object) As Boolean

        'Returns true if the XL version is valid, false otherwise

        Dim iMajorVersion As Integer

        iMajorVersion = XLVersion(objXLApp)

        ' Accepts major versions 9 through 15 inclusive. XLVersion yields 0 for Nothing or an
        ' unparsable version string, which fails this test, and "16.0" gives 16, which also fails.
        If iMajorVersion >= 9 AndAlso iMajorVersion <= 15 Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function XLCheckIfWorkbookContainsWorksheet(objXLWorkbook As Object, strName As String) As Boolean

        'Purpose: Checks if a given worksheet name
        '  is incorporated in a given Excel Workbook

        If objXLWorkbook IsNot Nothing Then
            ' Worksheets is a 1-based COM collection, hence the loop from 1 to Count. A Nothing
            ' workbook falls through to False.
            For i As Integer = 1 To objXLWorkbook.Worksheets.Count
                If objXLWorkbook.Worksheets(i).name = strName Then
                    Return True
                End If
            Next
        End If

        Return False

    End Function

    Public Function XLCloseWorkbook(ByRef objXLWorkbook As Object, Optional ByRef errorMessage As String = "") As Boolean

        ' Closes the specified workbook
        ' Returns true if the workbook is properly closed, false otherwise
        Dim success As Boolean = True

        Try
            If objXLWorkbook IsNot Nothing Then
                ' Close(False) discards unsaved changes instead of saving or prompting.
                objXLWorkbook.Close(False)
            Else
                success = False
                errorMessage = "Missing workbook reference."
            End If
        Catch ex As Exception
            success = False
            errorMessage = "Exception launching Excel: " & ex.Message
        End Try

        Return success

    End Function

    Public Function XLColumnLetter(ByRef colNumber As Integer) As String

        'Converts a column number to its corresponding column letter
        If colNumber <= 26 Then
            ' For 1 to 26, Chr(n + 64) maps 1 to "A" and 26 to "Z".
            XLColumnLetter = Chr(colNumber + 64)
        Else
            ' Base 26 with no zero digit: the prefix is the letters for (n-1) \ 26 and the final
            ' letter is ((n-1) Mod 26)+1. So 28 gives "A" & "B" = "AB". 703 gives
            ' XLColumnLetter(27) = "AA" followed by "A", which is "AAA".
            XLColumnLetter = XLColumnLetter(Math.Floor((colNumber - 1) / 26)) & XLColumnLetter(((colNumber - 1) Mod 26) + 1)
        End If

    End Function

    ''' <summary>
    ''' Returns the folder that holds Excel's executable, or "" when any registry read fails or the
    ''' stored command lacks EXCEL.EXE.
    ''' </summary>
    Public Function XLDirectory_Application() As String

        Dim LocationOfExcel As String = ""
        Dim cRegistry As New clsNDRegistry
        Dim excelCLSID As String = ""
        Dim iResult As Boolean
        Dim sReg As String
        Dim iPos As Integer

        ' Get the XL directory

        ' The location of Excel can be found in the LocalServer32 value of its CLSID,
        ' [HKEY_LOCAL_MACHINE\SOFTWARE\Classes\CLSID\{...}\LocalServer32]

        ' The CLSID moves around, so it is resolved first with this key,
        ' [HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Excel.Application\CLSID]

        iResult = cRegistry.ReadValue(clsNDRegistry.HKeyFromEnum(clsNDRegistry.RegistryKeyEnum.LocalMachine), "SOFTWARE\\Classes\\Excel.Application\\CLSID", "", excelCLSID, "", "")
        If iResult Then
            ' Modern Office Installation
            sReg = ""
            iResult = cRegistry.ReadValue(clsNDRegistry.HKeyFromEnum(clsNDRegistry.RegistryKeyEnum.LocalMachine), "SOFTWARE\\Classes\\CLSID\\" & excelCLSID & "\\LocalServer32", "", sReg, "", "")
            ' A missing or empty LocalServer32 under the native Classes key falls back to the same
            ' CLSID under Wow6432Node.
            If Not iResult OrElse sReg = "" Then
                ' Legacy Office Installation
                iResult = cRegistry.ReadValue(clsNDRegistry.HKeyFromEnum(clsNDRegistry.RegistryKeyEnum.LocalMachine), "SOFTWARE\\Wow6432Node\\Classes\\CLSID\\" & excelCLSID & "\\LocalServer32", "", sReg, "", "")
            End If
            If iResult AndAlso sReg <> "" Then
                ' The search is upper-cased so the stored casing does not matter. The substring
                ' also drops the separator before the file name. For example, "C:\Office\EXCEL.EXE
                ' /automation" gives iPos 10 and returns "C:\Office".
                iPos = sReg.ToUpper().IndexOf("EXCEL.EXE")
                If iPos > -1 Then
                    LocationOfExcel = sReg.Substring(0, iPos - 1)
                End If
            End If
        End If

        Return LocationOfExcel

    End Function

    Public Function XLDirectory_XLStart() As String

        'Retrieves the full pathname of the XLStart folder in the installation directory of Excel
        Dim LocationOfExcel As String = ""

        ' Get the XL directory
        LocationOfExcel = XLDirectory_Application()

        ' The XLStart path is built only when the application folder was found; otherwise "" is
        ' returned so callers can test for emptiness.
        If LocationOfExcel <> "" Then
            ' Return the XLStart folder
            XLDirectory_XLStart = modNDFileSystem.FileSystem_PathNameOfFileInFolder(LocationOfExcel, "XLStart")
        Else
            XLDirectory_XLStart = ""
        End If

    End Function

    Public Function XLFillCell(ByRef contents As Object, ByRef aSheet As Object, ByVal row As Integer, ByVal col As Integer) As Boolean

        'Places the text into a specific cell of a given worksheet
        Dim success As Boolean = True

        Try
            ' Contents go in through Value, so they become cell data, not formatting. Any COM
            ' error, such as an out-of-range row or column, gives False.
            aSheet.Cells(row, col).Value = contents
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    Public Sub XLFillCellSuccessive(ByRef success As Boolean, ByRef contents As Object, ByRef aSheet As Object, ByVal row As Integer, ByVal col As Integer)
        ' success is only ever cleared, never set back to True. A caller can therefore run many
        ' fills against one flag and check it once at the end.
        If Not XLFillCell(contents, aSheet, row, col) Then
            success = False
        End If
    End Sub

    Public Function XLFillCellsFromArray(ByRef anArrayOfDouble() As Double, ByRef aSheet As Object, ByVal startingRow As Integer, ByVal startingCol As Integer) As Boolean
        Dim success As Boolean = True
        Dim a2DArray(,) As Double

        Try
            ' The 1D array becomes an n-by-1 block, so values run down startingCol. For example, 3
            ' elements with startingRow 2 fill rows 2 to 4.
            ReDim a2DArray(UBound(anArrayOfDouble), 0)
            For i As Integer = LBound(anArrayOfDouble) To UBound(anArrayOfDouble)
                a2DArray(i, 0) = anArrayOfDouble(i)

            Next i
            ' The 2D overload has no Try of its own, so the Catch here is what turns a COM failure
            ' into False.
            success = XLFillCellsFromArray(a2DArray, aSheet, startingRow, startingCol)
        Catch ex As Exception
            success = False
        End Try
        Return success

    End Function

    Public Function XLFillCellsFromArray(ByRef a2DArrayOfDouble(,) As Double, ByRef aSheet As Object, ByVal startingRow As Integer, ByVal startingCol As Integer) As Boolean

        ' Fills cells starting at startingRow and startingCol with the data (values only, no formatting)
        ' in a2DArrayOfDouble. Returns true if successful, false otherwise
        ' Please note that this function does not trigger a range recalculation.

        Dim success As Boolean = True

        ' The last target cell is the start plus the span of each dimension. For example,
        ' startingRow 2 with bounds 0..99 ends at row 101, which must not exceed XLMaximumRows()
        ' for the recorded launch version. Out-of-range input returns False without touching the
        ' sheet.
        If startingRow + UBound(a2DArrayOfDouble, 1) - LBound(a2DArrayOfDouble, 1) <= XLMaximumRows() And
            startingCol + UBound(a2DArrayOfDouble, 2) - LBound(a2DArrayOfDouble, 2) <= XLMaximumColumns() Then
            With aSheet
                ' Find range in sheet
                Dim aRange As Object = .Range(.Cells(startingRow, startingCol),
                                .Cells(startingRow + UBound(a2DArrayOfDouble, 1) - LBound(a2DArrayOfDouble, 1),
                                       startingCol + UBound(a2DArrayOfDouble, 2) - LBound(a2DArrayOfDouble, 2)))
                ' Fill range with values
                aRange.Value = a2DArrayOfDouble
            End With
        Else
            success = False
        End If
        Return success

    End Function

    Public Function XLFillCellsFromArray(ByRef anArrayOfDate() As Date, ByRef aSheet As Object, ByVal startingRow As Integer, ByVal startingCol As Integer) As Boolean
        Dim success As Boolean = True
        Dim a2DArray(,) As Date

        Try
            ' Same reshaping as the Double overload: each date goes to row i of a single column.
            ReDim a2DArray(UBound(anArrayOfDate), 0)
            For i As Integer = LBound(anArrayOfDate) To UBound(anArrayOfDate)
                a2DArray(i, 0) = anArrayOfDate(i)

            Next i
            success = XLFillCellsFromArray(a2DArray, aSheet, startingRow, startingCol)
        Catch ex As Exception
            success = False
        End Try
        Return success

    End Function

    Public Function XLFillCellsFromArray(ByRef a2DArrayOfDate(,) As Date, ByRef aSheet As Object, ByVal startingRow As Integer, ByVal startingCol As Integer) As Boolean

        ' Fills cells starting at startingRow and startingCol with the data (values only, no formatting)
        ' in a2DArrayOfDate. Returns true if successful, false otherwise
        ' Please note that this function does not trigger a range recalculation.

        Dim success As Boolean = True

        ' Same bounds rule as the Double overload. There is no Try here, so a COM error propagates
        ' to the caller.
        If startingRow + UBound(a2DArrayOfDate, 1) - LBound(a2DArrayOfDate, 1) <= XLMaximumRows() And
            startingCol + UBound(a2DArrayOfDate, 2) - LBound(a2DArrayOfDate, 2) <= XLMaximumColumns() Then
            With aSheet
                ' Find range in sheet
                Dim aRange As Object = .Range(.Cells(startingRow, startingCol),
                                .Cells(startingRow + UBound(a2DArrayOfDate, 1) - LBound(a2DArrayOfDate, 1),
                                       startingCol + UBound(a2DArrayOfDate, 2) - LBound(a2DArrayOfDate, 2)))
                ' Fill range with values
                aRange.Value = a2DArrayOfDate
            End With
        Else
            success = False
        End If
        Return success

    End Function

    Public Function XLFillCellsFromArray(ByRef anArrayOfObject() As Object, ByRef aSheet As Object, ByVal startingRow As Integer, ByVal startingCol As Integer) As Boolean

        Dim success As Boolean = True
        Dim a2DArrayOfObject(,) As Object

        Try
            ' Object elements may mix types. Each is written as whatever value Excel makes of it.
            ReDim a2DArrayOfObject(UBound(anArrayOfObject), 0)

            For i As Integer = LBound(anArrayOfObject) To UBound(anArrayOfObject)
                a2DArrayOfObject(i, 0) = anArrayOfObject(i)
            Next i

            success = XLFillCellsFromArray(a2DArrayOfObject, aSheet, startingRow, startingCol)
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    Public Function XLFillCellsFromArray(ByRef a2DArrayOfObject(,) As Object, ByRef aSheet As Object, ByVal startingRow As Integer, ByVal startingCol As Integer) As Boolean

        'Fills cells starting with startingRow and startingCol from
        'the two-dimensional array of objects

        Dim success As Boolean = True

        ' Used by XLFillCellsFromDataTable for whole tables. The bounds check is the same, and
        ' exceptions propagate to the caller.
        If startingRow + UBound(a2DArrayOfObject, 1) - LBound(a2DArrayOfObject, 1) <= XLMaximumRows() And
            startingCol + UBound(a2DArrayOfObject, 2) - LBound(a2DArrayOfObject, 2) <= XLMaximumColumns() Then
            With aSheet
                ' Find range in sheet
                Dim aRange As Object = .Range(.Cells(startingRow, startingCol),
                                .Cells(startingRow + UBound(a2DArrayOfObject, 1) - LBound(a2DArrayOfObject, 1),
                                       startingCol + UBound(a2DArrayOfObject, 2) - LBound(a2DArrayOfObject, 2)))
                ' Fill range with objects
                aRange.Value = a2DArrayOfObject
            End With
        Else
            success = False
        End If
        Return success

    End Function

    Public Function XLFillCellsFromDataTable(ByRef objXLWorksheet As Object, dt As DataTable, Optional ByVal startingRow As Integer = 1, Optional ByVal startingCol As Integer = 1, Optional bHeader As Boolean = True, Optional bFormat As Boolean = True, Optional ByVal convertBooleanToInteger As Boolean = False) As Boolean

        Dim success As Boolean = True
        Dim varData(,) As Object
        Dim i As Integer
        Dim j As Integer
        Try

            'Grab the headers
            If bHeader Then
                ' Header names go across startingRow, one column per DataTable column in table
                ' order, beginning at startingCol.
                For i = 0 To dt.Columns.Count - 1
                    objXLWorksheet.Cells(startingRow, startingCol + i).Value = dt.Columns(i).ColumnName
                    If bFormat Then
                        ' The order of the tests matters. A "%" in the name wins over the data
                        ' type, and "$" is checked only after the type tests, so an Int32 column
                        ' named "Cost $" gets "0", not currency. Formats apply to whole sheet
                        ' columns, including the header cell.
                        If dt.Columns(i).ColumnName.Contains("%") Then
                            objXLWorksheet.Columns(startingCol + i).NumberFormat = "#.00%;[Red]#.00%"
                        ElseIf dt.Columns(i).DataType.Name = "DateTime" Then
                            objXLWorksheet.Columns(startingCol + i).NumberFormat = "mm/dd/yyyy"
                        ElseIf dt.Columns(i).DataType.Name = "String" Then
                            objXLWorksheet.Columns(startingCol + i).NumberFormat = "@"
                        ElseIf dt.Columns(i).DataType.Name = "Int32" Then
                            objXLWorksheet.Columns(startingCol + i).NumberFormat = "0"
                        ElseIf dt.Columns(i).ColumnName.Contains("$") Then
                            objXLWorksheet.Columns(startingCol + i).NumberFormat = "$#,##0.00;[Red]$#,##0.00"
                        End If
                    End If
                Next i
                objXLWorksheet.Rows(startingRow).Font.Bold = True
                ' With a header written, the data block starts one row lower.
                startingRow = startingRow + 1
            End If

            ' The table is copied into one 2D array so it can be written with a single range
            ' assignment.
            ReDim varData(dt.Rows.Count - 1, dt.Columns.Count - 1)
            For i = 0 To dt.Rows.Count - 1
                For j = 0 To dt.Columns.Count - 1
                    If convertBooleanToInteger AndAlso dt.Columns(j).DataType.Name = "Boolean" Then
                        ' With convertBooleanToInteger, a Boolean False compares equal to 0 and is
                        ' written as 0, and True is written as 1.
                        If dt.Rows(i).Item(j) = 0 Then
                            varData(i, j) = 0
                        Else
                            varData(i, j) = 1
                        End If
                    Else
                        varData(i, j) = dt.Rows(i).Item(j)
                    End If
                Next j
            Next i
            ' An exception from the 2D write, which has no Try of its own, is caught just below
            ' and reported as False.
            success = XLFillCellsFromArray(varData, objXLWorksheet, startingRow, startingCol)
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    Public Function XLGetActiveSheet(objXLWorkbook As Object, ByRef objXLSheet As Object) As Boolean

        'The following code extracts the active worksheet and return a reference to it

        Dim success As Boolean = True
        ' Cleared before the attempt, so objXLSheet is Nothing whenever False is returned.
        objXLSheet = Nothing

        Try
            objXLSheet = objXLWorkbook.ActiveSheet
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    Public Function XLGetActiveSheetInformation(ByRef activeWorkbookPath As String, ByRef activeSheetName As String, Optional ByVal dereferenceSheetName As Boolean = False) As Boolean

        '  Gets the path of the active workbook and the name of the active sheet in Excel

        Dim success As Boolean = True

        Dim XLObject As Object
        Dim Workbook As Object
        Dim activeSheet As Object

        ' Both outputs start empty, so on any failure the caller sees "" rather than stale values.
        activeWorkbookPath = ""
        activeSheetName = ""

        XLObject = Nothing
        Workbook = Nothing

        ' With no file name, XLOpenWorkbook yields the active workbook. If there is none, Workbook
        ' is Nothing, FullName throws, and the Catch below turns that into False.
        If XLOpenWorkbook(XLObject, Workbook) Then
            Try
                ' Get the active workbook's path
                activeWorkbookPath = Workbook.FullName
                ' Get the active sheet's name
                activeSheet = Nothing
                If XLGetActiveSheet(Workbook, activeSheet) Then
                    activeSheetName = activeSheet.Name
                    If dereferenceSheetName Then
                        ' The dereferenced form is the file name taken from the workbook path, a
                        ' colon, then the sheet name.
                        activeSheetName = modNDFileSystem.FileSystem_ExtractFileNameFromFilePath(activeWorkbookPath, True) & ":" & activeSheetName
                    End If
                Else
                    success = False
                End If
                activeSheet = Nothing
            Catch ex As Exception
                success = False
            Finally
                Workbook = Nothing
            End Try
        Else
            success = False
        End If

        XLObject = Nothing

        Return success

    End Function

    Public Function XLGetNewReference(ByRef objXLApp As Object, XLClass As String, Optional ByVal forceAddInLoad As Boolean = True) As Boolean

        'Retrieves a new instance of Excel

        Dim success As Boolean = True
        Try
            ' CreateObject with an empty server name creates a local instance of the given
            ' versioned ProgID. If creation throws, objXLApp is not assigned.
            objXLApp = CreateObject(XLClass, "")
        Catch ex As Exception
            success = False
        End Try
        Return success

    End Function

    Public Function XLGetRunningReference(ByRef objXLApp As Object) As Boolean

        'Retrieves the reference to an existing instance of Excel, returns true if the
        ' retrieval is successful

        Dim success As Boolean = True
        Try
            ' GetObject with no path attaches to the running instance and throws when none exists.
            ' objXLApp is assigned before the version check, so it can hold a reference even when
            ' False is returned.
            objXLApp = GetObject(, "Excel.Application")
            success = XLCheckIfValidVersion(objXLApp)
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    Public Function XLLastColumnWithValue(ByVal worksheet As Object) As Integer

        Dim col As Integer = 0

        ' Counts consecutive filled cells in row 1 from column A and stops at the first empty one.
        ' It gives the last header column only when the headers have no gaps, and 0 when A1 is
        ' empty.
        Do While worksheet.Cells(1, col + 1).Value IsNot Nothing
            col = col + 1
        Loop

        XLLastColumnWithValue = col

    End Function

    Public Function XLLastRowWithValue(ByVal worksheet As Object) As Integer

        ' Searches column 1 for the last row with a value, in steps
        ' that are halved as the search closes in on that row
        Dim [continue] As Boolean = True
        Dim row As Integer = 1
        ' The step starts at 1024. While filled cells are found the row jumps ahead; an empty cell
        ' halves the step and moves back. Once the step is below 1024, it also halves after each
        ' filled hit. For values in rows 1 to 5: 1, then 1025 (empty), then 513, 257 and so on
        ' down to 9 (empty), then 5, which is filled with 6 empty, so the result is 5.
        Dim doublingIndex As Integer = 1024

        Do While [continue]
            If worksheet.Cells(row, 1).Value Is Nothing Then
                If row > 1 Then
                    If doublingIndex > 1 Then doublingIndex = CInt(doublingIndex / 2)
                    row = row - doublingIndex
                Else
                    ' An empty A1 returns 1, the same as a single filled row, which is why
                    ' XLChart_Candlestick requires more than 1.
                    [continue] = False
                End If
            Else
                If row >= 1 Then
                    ' A filled cell followed by an empty one ends the search. This assumes column
                    ' 1 has no gaps, because the first filled/empty boundary the jumps land on is
                    ' returned.
                    If worksheet.Cells(row + 1, 1).Value Is Nothing Then
                        [continue] = False
                        Continue Do
                    End If
                End If
                If doublingIndex > 1 And doublingIndex < 1024 Then doublingIndex = CInt(doublingIndex / 2)
                row = row + doublingIndex
            End If
        Loop

        Return row

    End Function

    Public Function XLLaunch(ByRef objXLApp As Object, ByRef errMsg As String, Optional ByRef gotRunningReference As Boolean = False, Optional ByVal forceAddInLoad As Boolean = True) As Boolean

        ' Gets a reference to Excel, either to a running instance or to a new one.

        Dim launchSucceeded As Boolean = True
        Dim sysIsRunning As Boolean

        ' 1) Check to see if Excel is already running; if so, try to get the running reference,
        ' so that we don't end up with extra instances.

        sysIsRunning = modNDPerformance.Performance_CheckIfAppIsRunning("Excel")

        ' Attaching is tried only if an Excel process already exists, which avoids starting extra
        ' instances.
        If sysIsRunning Then
            gotRunningReference = XLGetRunningReference(objXLApp)
        Else
            gotRunningReference = False
        End If

        ' 2) If we didn't retrieve an existing reference, launch Excel through NSForExcel.exe
        ' and wait for it to come up.

        If Not gotRunningReference Then
            If XLLaunchNSForExcel() Then
                'Use a timeout here because NSForExcel.exe isn't necessarily fast
                Dim tiStartTime As Date = Now
                sysIsRunning = modNDPerformance.Performance_CheckIfAppIsRunning("Excel")
                While Not sysIsRunning AndAlso Now.Subtract(tiStartTime).TotalSeconds < 5
                    sysIsRunning = modNDPerformance.Performance_CheckIfAppIsRunning("Excel")
                End While
                If sysIsRunning Then
                    gotRunningReference = XLGetRunningReference(objXLApp)
                    While Not gotRunningReference AndAlso Now.Subtract(tiStartTime).TotalSeconds < 5
                        gotRunningReference = XLGetRunningReference(objXLApp)
                    End While
                End If
            End If
        End If

        If Not gotRunningReference Then
            ' 3) Otherwise create a new XL reference, beginning with the most recent version and working down.
            If Not XLGetNewReference(objXLApp, "Excel.Application.15", forceAddInLoad) Then
                If Not XLGetNewReference(objXLApp, "Excel.Application.14", forceAddInLoad) Then
                    If Not XLGetNewReference(objXLApp, "Excel.Application.12", forceAddInLoad) Then
                        If Not XLGetNewReference(objXLApp, "Excel.Application.11", forceAddInLoad) Then
                            If Not XLGetNewReference(objXLApp, "Excel.Application.10", forceAddInLoad) Then
                                If Not XLGetNewReference(objXLApp, "Excel.Application.9", forceAddInLoad) Then
                                    launchSucceeded = False
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' The version check runs on whichever instance was obtained. Its major version is stored
        ' for XLMaximumRows and XLMaximumColumns even when it falls outside the accepted range.
        If launchSucceeded Then
            launchSucceeded = XLCheckIfValidVersion(objXLApp)
            l_LaunchedExcelVersion = XLVersion(objXLApp)
        End If
        Return launchSucceeded

    End Function

    Private Function XLLaunchNSForExcel() As Boolean
        'Launches NSForExcel.exe, a console application in the NeuroSolutions
        'installation directory, which starts Excel.

        Dim sNSInstallDirectory As String = ""
        Dim cRegistry As New clsNDRegistry
        Dim sNSForExcelLocation As String
        Dim iResult As Boolean
        Dim LaunchedNSForExcel As Boolean = True

        ' Step 1. Find the NS Installation Directory.

        iResult = cRegistry.ReadValue(clsNDRegistry.HKeyFromEnum(clsNDRegistry.RegistryKeyEnum.LocalMachine),
                                      "SOFTWARE\\Wow6432Node\\GallaVan, Inc.\\NeuroSolutions",
                                      "InstallDirectory", sNSInstallDirectory, "", "")
        ' The install directory is read from the Wow6432Node key first, then from the native key.
        ' If both are missing or empty, the helper is not run.
        If Not iResult OrElse sNSInstallDirectory = "" Then
            ' Try this one as well,
            iResult = cRegistry.ReadValue(clsNDRegistry.HKeyFromEnum(clsNDRegistry.RegistryKeyEnum.LocalMachine),
                                          "SOFTWARE\\GallaVan, Inc.\\NeuroSolutions",
                                          "InstallDirectory", sNSInstallDirectory, "", "")
            If Not iResult OrElse sNSInstallDirectory = "" Then
                LaunchedNSForExcel = False
            End If
        End If
        If LaunchedNSForExcel Then
            'Shell out NSForExcel.exe
            sNSForExcelLocation = sNSInstallDirectory & "\\Excel\\NSForExcel.exe"

            'Start NSForExcel.exe
            If modNDFileSystem.FileSystem_FileExists(sNSForExcelLocation, False, 10, 1.0F, True) Then
                LaunchedNSForExcel = modNDFileSystem.FileSystem_ExecuteCommand(sNSForExcelLocation, "", "", False, False)
            Else
                LaunchedNSForExcel = False
            End If
        End If

        Return LaunchedNSForExcel

    End Function

    Public Function XLMaximumColumns(Optional ByRef objXLApp As Object = Nothing) As Integer
        ' Returns the maximum number of columns of the launched version of Excel,
        ' or of the version associated with objXLApp if it is given
        Dim iVersion As Integer = l_LaunchedExcelVersion
        ' An explicit objXLApp overrides the recorded version. For example, version 12 gives 256
        ' columns and version 15 gives 16384.
        If objXLApp IsNot Nothing Then
            iVersion = XLVersion(objXLApp)
        End If
        If iVersion < 14 Then
            Return EXCEL_COL_LIMIT_PRE2010
        Else
            Return EXCEL_COL_LIMIT_2010
        End If

    End Function

    Public Function XLMaximumRows(Optional ByRef objXLApp As Object = Nothing) As Integer
        ' Returns the maximum number of rows of the launched version of Excel,
        ' or of the version associated with objXLApp if it is given
        Dim iVersion As Integer = l_LaunchedExcelVersion
        ' Same rule as XLMaximumColumns: version 12 gives 65536 rows and version 15 gives 1048576.
        If objXLApp IsNot Nothing Then
            iVersion = XLVersion(objXLApp)
        End If
        If iVersion < 14 Then
            Return EXCEL_ROW_LIMIT_PRE2010
        Else
            Return EXCEL_ROW_LIMIT_2010
        End If

    End Function

    Public Function XLOpenWorkbook(ByRef objXLApp As Object, ByRef objXLWorkbook As Object, Optional ByRef errorMessage As String = "", Optional ByVal fileName As String = "", Optional ByVal makeVisible As Boolean = False, Optional ByVal openReadOnly As Boolean = True) As Boolean

        'Purpose: opens a specified workbook if fileName is specified and gets the active one otherwise
        'Returns true if Excel has been launched and the specified workbook opened, false otherwise

        Dim success As Boolean = True
        Dim retStr As String

        Try
            retStr = ""
            ' XLLaunch runs unconditionally and replaces objXLApp, even when the caller passed one
            ' in.
            success = XLLaunch(objXLApp, retStr, False, True)
            If success Then
                If makeVisible Then
                    objXLApp.visible = True
                End If
                If fileName = "" Then
                    'Get the active workbook
                    objXLWorkbook = objXLApp.ActiveWorkbook
                    ' A missing active workbook sets only errorMessage; success stays True, so
                    ' callers must also check objXLWorkbook.
                    If objXLWorkbook Is Nothing Then
                        errorMessage = "No current workbook available. Editting may need to be enabled to access visible workbook."
                    End If
                Else
                    'Open the specified workbook outright
                    Try
                        ' The UpdateLinks argument is left out. The file opens read-only unless
                        ' openReadOnly is False.
                        objXLWorkbook = objXLApp.Workbooks.Open(fileName, , openReadOnly)
                    Catch ex As Exception
                        success = False
                        errorMessage = "Exception opening file: " & ex.Message
                    End Try
                End If
            Else
                errorMessage = "Could not launch Excel. Verify it is installed on this computer."
            End If
        Catch ex As Exception
            success = False
            errorMessage = "Exception launching Excel: " & ex.Message
        End Try

        Return success

    End Function

    Public Function XLReportStart(ByRef objXLApp As Object, ByRef objXLWorkbook As Object, ByRef errorMessage As String, Optional ByVal makeVisible As Boolean = True) As Boolean

        Dim success As Boolean = True
        Dim gotRunningReference As Boolean = False
        Dim retStr As String

        Try
            retStr = ""
            success = XLLaunch(objXLApp, retStr, gotRunningReference, True)
            If success Then
                If makeVisible Then
                    objXLApp.visible = True
                End If
                'Add a new workbook
                objXLWorkbook = objXLApp.Workbooks.Add
                ' Screen updating stays off after this returns. XLReportFinish is what turns it
                ' back on, so the two calls belong together.
                objXLApp.ScreenUpdating = False
            Else
                errorMessage = "Could not launch Excel. Verify it is installed on this computer."
            End If
        Catch ex As Exception
            success = False
            errorMessage = "Exception launching Excel: " & ex.Message
        End Try

        Return success

    End Function

    Public Function XLReportFinish(ByRef objXLApp As Object, ByRef objXLWorkbook As Object, Optional ByVal saveAsFileName As String = "", Optional ByVal closeOnSave As Boolean = True) As Boolean

        Dim success As Boolean = True
        Dim ErrorObject As Boolean

        Try

            ' Saving happens only when both a file name and a workbook are present. Without a file
            ' name, the workbook stays open for the user.
            If saveAsFileName <> "" And Not objXLWorkbook Is Nothing Then
                ErrorObject = False
                If System.IO.File.Exists(saveAsFileName) Then
                    Try
                        ' An existing file is deleted first, so SaveAs is not asked to overwrite
                        ' it. If the delete fails, the save is skipped, but closing still
                        ' proceeds.
                        System.IO.File.Delete(saveAsFileName)
                    Catch
                        ErrorObject = True
                    End Try
                End If
                If Not ErrorObject Then
                    objXLWorkbook.SaveAs(saveAsFileName)
                End If
                If closeOnSave Then
                    ' Close(False) does not save again. With alerts off, Quit does not prompt, and
                    ' both references are set to Nothing.
                    objXLWorkbook.Close(False)
                    objXLWorkbook = Nothing
                    'Quit the app after the workbook is closed
                    If Not objXLApp Is Nothing Then
                        objXLApp.ScreenUpdating = True
                        objXLApp.DisplayAlerts = False
                        objXLApp.Quit()
                        'Make generic object variables Nothing
                        'to make sure any method/property calls won't be executed
                        objXLApp = Nothing
                    End If
                End If
            End If
            Try
                ' After a close, objXLWorkbook is Nothing, so this throws and is swallowed.
                ' Otherwise sheet 1 of the open report is left active.
                objXLWorkbook.Sheets(1).Activate()
            Catch ex As Exception
            End Try
            If Not objXLApp Is Nothing Then
                objXLApp.ScreenUpdating = True
            End If

        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    Public Function XLSaveSheetAsCSV(ByRef objXLSheet As Object, ByRef objXLApp As Object, saveAsFileName As String, Optional ByRef errorMessage As String = "") As Boolean

        Dim success As Boolean = True
        Dim displayAlerts As Boolean
        Dim newSheet As Object

        ' Set these to be code friendly
        errorMessage = ""

        If objXLApp IsNot Nothing AndAlso objXLSheet IsNot Nothing AndAlso saveAsFileName <> "" Then
            Try
                ' The current alert setting is saved and alerts are turned off so the save does
                ' not stop for prompts. The outer Finally restores the setting.
                displayAlerts = objXLApp.DisplayAlerts
                objXLApp.DisplayAlerts = False
                Try
                    ' Copy with no arguments puts the sheet into a new workbook that becomes
                    ' active. ActiveSheet is then the copy, and the CSV save never touches the
                    ' original workbook.
                    objXLSheet.Copy()
                    newSheet = objXLApp.ActiveSheet
                    Try
                        ' The six arguments after the file format are left out
                        ' XlFileFormat.xlCSV = 6
                        newSheet.SaveAs(saveAsFileName, 6, , , , , , , False)
                    Catch ex As Exception
                        success = False
                        errorMessage = "Exception (1): " & ex.Message
                    Finally
                        ' The temporary workbook is closed without saving, even after a failed
                        ' save.
                        newSheet.Parent.Close(False)
                    End Try
                Catch ex As Exception
                    success = False
                    ' The numbered messages show the level that failed: (1) the CSV save, (2) the
                    ' copy or the temporary close, (3) reading or restoring the alert setting.
                    errorMessage = "Exception (2): " & ex.Message
                Finally
                    'Restore previous alerts status
                    objXLApp.DisplayAlerts = displayAlerts
                End Try
            Catch ex As Exception
                success = False
                errorMessage = "Exception (3): " & ex.Message
            End Try
        Else
            success = False
            errorMessage = "Excel app or sheet not available."
        End If

        Return success

    End Function

    Public Function XLVersion(ByRef objXLApp As Object) As Integer

        'Returns the Excel version if the Excel app has been launched, 0 otherwise
        Dim iIndex As Integer
        Dim sVer As String

        Dim iReturnVal As Integer = 0

        If objXLApp IsNot Nothing Then
            ' The major version is the text before the first dot, parsed with the invariant
            ' culture. For example, "14.0" gives 14, while Nothing, a string without a dot, or a
            ' non-numeric prefix gives 0.
            sVer = objXLApp.Version.ToString
            iIndex = sVer.IndexOf(".")
            If iIndex > 0 Then
                sVer = sVer.Substring(0, iIndex)
                Integer.TryParse(sVer, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, iReturnVal)
            End If
        End If

        Return iReturnVal

    End Function

End Module
