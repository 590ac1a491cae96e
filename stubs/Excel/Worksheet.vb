' Stand-in for Microsoft Excel's Worksheet object and what hangs from it (Names, ChartObjects),
' reached late-bound by SELTEDOR's reports and imports: a ClosedXML worksheet, with only the
' members that SELTEDOR calls. Charts keep their settings but are not written to the file
' (ClosedXML writes no charts); their source data is in the sheet.

Imports System.Globalization
Imports System.Text

Namespace Excel

    Public Class Worksheet

        Private ReadOnly m_Book As Workbook
        Friend ReadOnly Sheet As IXLWorksheet

        Friend Sub New(book As Workbook, sheet As IXLWorksheet)
            m_Book = book
            Me.Sheet = sheet
            Names = New Names(Me)
            ChartObjects = New ChartObjects()
        End Sub

        ''' <summary>Renaming to a name another sheet has, or of more than 31 characters, fails as in Excel.</summary>
        Public Property Name As String
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property

        Public ReadOnly Property Parent As Workbook
            Get
                Return m_Book
            End Get
        End Property

        Public ReadOnly Property Names As Names

        Public ReadOnly Property ChartObjects As ChartObjects

        ''' <summary>Cells(row, column) is one cell; Cells alone is every cell of the sheet.</summary>
        Public ReadOnly Property Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
            Get
                If RowIndex Is Nothing Then Return New Range(Me, RangeKind.Cells, 1, 1, Global.Excel.Range.MAX_ROWS, Global.Excel.Range.MAX_COLUMNS)
                ' Cells(n) with no column gives column 0 here, since Convert.ToInt32 turns Nothing
                ' into 0, unlike Excel, which counts the nth cell across the rows.
                Dim r As Integer = Convert.ToInt32(RowIndex), c As Integer = Convert.ToInt32(ColumnIndex)
                Return New Range(Me, RangeKind.Cells, r, c, r, c)
            End Get
        End Property

        ''' <summary>Range("A1"), Range("A1:C3"), Range("A1", cell) or Range(cell or column, cell or column).</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim first As Range = ToRange(Cell1)
                If Cell2 Is Nothing Then Return first
                Return first.Spanning(ToRange(Cell2))
            End Get
        End Property

        Public ReadOnly Property Rows(Optional RowIndex As Object = Nothing) As Range
            Get
                If RowIndex Is Nothing Then Return New Range(Me, RangeKind.Rows, 1, 1, Global.Excel.Range.MAX_ROWS, Global.Excel.Range.MAX_COLUMNS)
                Dim r As Integer = Convert.ToInt32(RowIndex)
                Return New Range(Me, RangeKind.Rows, r, 1, r, Global.Excel.Range.MAX_COLUMNS)
            End Get
        End Property

        Public ReadOnly Property Columns(Optional ColumnIndex As Object = Nothing) As Range
            Get
                If ColumnIndex Is Nothing Then Return New Range(Me, RangeKind.Columns, 1, 1, Global.Excel.Range.MAX_ROWS, Global.Excel.Range.MAX_COLUMNS)
                Dim c As Integer = Convert.ToInt32(ColumnIndex)
                Return New Range(Me, RangeKind.Columns, 1, c, Global.Excel.Range.MAX_ROWS, c)
            End Get
        End Property

        Private Function ToRange(cell As Object) As Range
            If TypeOf cell Is Range Then Return DirectCast(cell, Range)
            Dim parts() As String = CStr(cell).Replace("$", "").Split(":"c)
            Dim first As Range = ParseCell(parts(0))
            If parts.Length = 1 Then Return first
            Return first.Spanning(ParseCell(parts(1)))
        End Function

        Private Function ParseCell(address As String) As Range
            Dim letters As Integer = 0
            While letters < address.Length AndAlso Char.IsLetter(address(letters))
                letters += 1
            End While
            Dim column As Integer = 0
            For Each ch As Char In address.Substring(0, letters).ToUpperInvariant()
                column = column * 26 + (AscW(ch) - AscW("A"c) + 1)
            Next
            ' A column-only or row-only address such as "A:C" or "2:5" throws here, unlike Excel,
            ' which accepts it as whole columns or rows.
            Dim row As Integer = Integer.Parse(address.Substring(letters), CultureInfo.InvariantCulture)
            If column = 0 Then Throw New ArgumentException("Not a cell address: " & address)
            Return New Range(Me, RangeKind.Cells, row, column, row, column)
        End Function

        Public Sub Activate()
            m_Book.Activate(Sheet)
        End Sub

        ''' <summary>Copy with no arguments: a new workbook holding a copy of this sheet, made active.</summary>
        Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            ' Before and After are ignored: a new workbook is made in every case, unlike Excel,
            ' which copies into this workbook when either is given.
            Dim xl As New XLWorkbook()
            Sheet.CopyTo(xl, Sheet.Name)
            m_Book.App.Workbooks.Register(New Workbook(m_Book.App, xl, "Book" & (m_Book.App.Workbooks.Items.Count + 1), ""))
        End Sub

        ''' <summary>As Workbook.SaveAs; with FileFormat 6 (xlCSV) this sheet is written as CSV.</summary>
        Public Sub SaveAs(Filename As Object, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing,
                          Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing,
                          Optional CreateBackup As Object = Nothing, Optional AddToMru As Object = Nothing,
                          Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing)
            m_Book.Activate(Sheet)
            m_Book.SaveAs(Filename, FileFormat)
        End Sub

        ''' <summary>
        ''' Excel's CSV: rows 1 to the last used row, columns 1 to the last used column, each cell
        ''' as displayed (US-English formats), comma separated, quoted where needed, CRLF lines.
        ''' </summary>
        Friend Sub WriteCsv(target As String)
            Dim usEnglish As CultureInfo = CultureInfo.GetCultureInfo("en-US")
            Dim lastRow As Integer = If(Sheet.LastRowUsed()?.RowNumber(), 0)
            Dim lastColumn As Integer = If(Sheet.LastColumnUsed()?.ColumnNumber(), 0)
            ' The CSV is written as UTF-8, unlike Excel's xlCSV, which uses the system ANSI code
            ' page.
            Using writer As New StreamWriter(target, False, New UTF8Encoding(False))
                For r As Integer = 1 To lastRow
                    Dim line As New StringBuilder()
                    For c As Integer = 1 To lastColumn
                        If c > 1 Then line.Append(","c)
                        Dim text As String = Sheet.Cell(r, c).GetFormattedString(usEnglish)
                        If text.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
                            text = """" & text.Replace("""", """""") & """"
                        End If
                        line.Append(text)
                    Next
                    writer.Write(line.ToString())
                    writer.Write(ControlChars.CrLf)
                Next
            End Using
        End Sub

    End Class

    Public Class Names

        Private ReadOnly m_Sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            m_Sheet = sheet
        End Sub

        ''' <summary>A name of this sheet for a range of it.</summary>
        Public Sub Add(Name As String, RefersTo As Object)
            ' RefersTo must be a Range here, unlike Excel, which also takes a formula string such
            ' as "=Sheet1!$A$1".
            Dim target As Range = DirectCast(RefersTo, Range)
            m_Sheet.Sheet.DefinedNames.Add(Name, m_Sheet.Sheet.Range(target.Row, target.Column, target.LastRow, target.LastColumn))
        End Sub

    End Class

    Public Class ChartObjects

        Private ReadOnly m_Items As New List(Of ChartObject)

        ''' <summary>
        ''' Left, Top, Width and Height are ignored, unlike Excel, which places and sizes the chart
        ''' by them.
        ''' </summary>
        Public Function Add(Left As Double, Top As Double, Width As Double, Height As Double) As ChartObject
            Dim item As New ChartObject()
            m_Items.Add(item)
            Return item
        End Function

    End Class

    Public Class ChartObject
        Public ReadOnly Property Chart As New Chart
    End Class

    Public Class Chart

        Private ReadOnly m_Axes As New Dictionary(Of Integer, Axis)
        Private m_Source As Range

        Public Property PlotBy As Object
        Public Property ChartType As Object
        Public Property HasTitle As Boolean
        Public Property HasLegend As Boolean

        Public Sub SetSourceData(Source As Object, Optional PlotBy As Object = Nothing)
            m_Source = DirectCast(Source, Range)
            If PlotBy IsNot Nothing Then Me.PlotBy = PlotBy
        End Sub

        Public Function Axes(Type As Integer, Optional AxisGroup As Object = Nothing) As Axis
            If Not m_Axes.ContainsKey(Type) Then m_Axes.Add(Type, New Axis())
            Return m_Axes(Type)
        End Function

    End Class

    Public Class Axis
        Public Property CategoryNames As Object
    End Class

End Namespace
