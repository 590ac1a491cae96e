' Stand-in for Microsoft Excel's Range, Font and Interior objects, reached late-bound by
' SELTEDOR's reports and imports: values in and out as Excel hands them to automation (numbers as
' Double, text, dates, Nothing for empty cells, 1-based arrays for blocks) and the formatting calls
' SELTEDOR makes, kept in a ClosedXML worksheet. Only the members that SELTEDOR calls are here.

Imports System.Globalization

Namespace Excel

    Friend Enum RangeKind
        Cells
        Rows
        Columns
    End Enum

    Public Class Range

        Friend Const MAX_ROWS As Integer = 1048576
        Friend Const MAX_COLUMNS As Integer = 16384

        ' Excel's constants for the values SELTEDOR sets.
        Private Const XL_CENTER As Integer = -4108
        Private Const XL_LEFT As Integer = -4131
        Private Const XL_RIGHT As Integer = -4152
        Private Const XL_BOTTOM As Integer = -4107
        Private Const XL_HORIZONTAL As Integer = -4128
        Private Const XL_CELL_TYPE_LAST_CELL As Integer = 11

        ' Excel's number formats behind the built-in format numbers of a file.
        Private Shared ReadOnly s_BuiltInFormats As New Dictionary(Of Integer, String) From {
            {0, "General"}, {1, "0"}, {2, "0.00"}, {3, "#,##0"}, {4, "#,##0.00"}, {9, "0%"}, {10, "0.00%"},
            {11, "0.00E+00"}, {12, "# ?/?"}, {13, "# ??/??"}, {14, "m/d/yyyy"}, {15, "d-mmm-yy"}, {16, "d-mmm"},
            {17, "mmm-yy"}, {18, "h:mm AM/PM"}, {19, "h:mm:ss AM/PM"}, {20, "h:mm"}, {21, "h:mm:ss"},
            {22, "m/d/yyyy h:mm"}, {37, "#,##0 ;(#,##0)"}, {38, "#,##0 ;[Red](#,##0)"}, {39, "#,##0.00;(#,##0.00)"},
            {40, "#,##0.00;[Red](#,##0.00)"}, {45, "mm:ss"}, {46, "[h]:mm:ss"}, {47, "mmss.0"}, {48, "##0.0E+0"}, {49, "@"}}

        Private ReadOnly m_Sheet As Worksheet
        Private ReadOnly m_Kind As RangeKind
        Private ReadOnly m_R1, m_C1, m_R2, m_C2 As Integer

        Friend Sub New(sheet As Worksheet, kind As RangeKind, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            m_Sheet = sheet
            m_Kind = kind
            m_R1 = r1 : m_C1 = c1 : m_R2 = r2 : m_C2 = c2
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return m_R1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return m_C1
            End Get
        End Property

        Friend ReadOnly Property LastRow As Integer
            Get
                Return m_R2
            End Get
        End Property

        Friend ReadOnly Property LastColumn As Integer
            Get
                Return m_C2
            End Get
        End Property

        ''' <summary>The block from this range's corner to the other's; whole columns stay columns.</summary>
        Friend Function Spanning(other As Range) As Range
            Return New Range(m_Sheet, If(m_Kind = other.m_Kind, m_Kind, RangeKind.Cells),
                             Math.Min(m_R1, other.m_R1), Math.Min(m_C1, other.m_C1),
                             Math.Max(m_R2, other.m_R2), Math.Max(m_C2, other.m_C2))
        End Function

        Private ReadOnly Property IsWholeSheet As Boolean
            Get
                Return m_R1 = 1 AndAlso m_C1 = 1 AndAlso m_R2 = MAX_ROWS AndAlso m_C2 = MAX_COLUMNS
            End Get
        End Property

        ''' <summary>The style of the whole range (columns and rows keep theirs for cells added later).</summary>
        Friend ReadOnly Property Style As IXLStyle
            Get
                Dim ws As IXLWorksheet = m_Sheet.Sheet
                If IsWholeSheet Then Return ws.Style
                Select Case m_Kind
                    Case RangeKind.Columns : Return ws.Columns(m_C1, m_C2).Style
                    Case RangeKind.Rows : Return ws.Rows(m_R1, m_R2).Style
                    Case Else : Return ws.Range(m_R1, m_C1, m_R2, m_C2).Style
                End Select
            End Get
        End Property

        Friend ReadOnly Property FirstStyle As IXLStyle
            Get
                Return m_Sheet.Sheet.Cell(m_R1, m_C1).Style
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        ''' <summary>
        ''' One cell: its value (Double, String, Boolean, Date, or Nothing when empty). A block: an
        ''' array indexed from 1 by row and column within the block. Setting takes a value for every
        ''' cell or a two-dimensional array laid over the block from its first cell.
        ''' </summary>
        Public Property Value As Object
            Get
                Dim ws As IXLWorksheet = m_Sheet.Sheet
                If m_R1 = m_R2 AndAlso m_C1 = m_C2 Then Return FromCell(ws.Cell(m_R1, m_C1))
                Dim block As Array = Array.CreateInstance(GetType(Object), {m_R2 - m_R1 + 1, m_C2 - m_C1 + 1}, {1, 1})
                For Each cell As IXLCell In ws.Range(m_R1, m_C1, m_R2, m_C2).CellsUsed()
                    Dim address As IXLAddress = cell.Address
                    block.SetValue(FromCell(cell), address.RowNumber - m_R1 + 1, address.ColumnNumber - m_C1 + 1)
                Next
                Return block
            End Get
            Set(value As Object)
                Dim ws As IXLWorksheet = m_Sheet.Sheet
                Dim values As Array = TryCast(value, Array)
                ' A one-dimensional array falls through to the else branch, so every cell gets the
                ' array's ToString text, where Excel lays the array along the row. A
                ' two-dimensional array smaller than the range leaves the remaining cells
                ' untouched, where Excel fills them with #N/A.
                If values IsNot Nothing AndAlso values.Rank = 2 Then
                    Dim rows As Integer = Math.Min(values.GetLength(0), m_R2 - m_R1 + 1)
                    Dim columns As Integer = Math.Min(values.GetLength(1), m_C2 - m_C1 + 1)
                    For i As Integer = 0 To rows - 1
                        For j As Integer = 0 To columns - 1
                            SetCell(ws.Cell(m_R1 + i, m_C1 + j), values.GetValue(values.GetLowerBound(0) + i, values.GetLowerBound(1) + j))
                        Next
                    Next
                Else
                    For r As Integer = m_R1 To m_R2
                        For c As Integer = m_C1 To m_C2
                            SetCell(ws.Cell(r, c), value)
                        Next
                    Next
                End If
            End Set
        End Property

        Private Shared Function FromCell(cell As IXLCell) As Object
            Dim v As XLCellValue = cell.Value
            Select Case v.Type
                Case XLDataType.Blank : Return Nothing
                Case XLDataType.Boolean : Return v.GetBoolean()
                Case XLDataType.Number : Return v.GetNumber()
                Case XLDataType.Text : Return v.GetText()
                Case XLDataType.DateTime : Return v.GetDateTime()
                Case XLDataType.TimeSpan : Return Date.FromOADate(v.GetTimeSpan().TotalDays)
                ' An error cell comes back as its text here, where Excel hands automation an
                ' Integer error code.
                Case Else : Return cell.GetFormattedString(CultureInfo.InvariantCulture)
            End Select
        End Function

        ''' <summary>
        ''' As Excel takes a value from automation: text that reads as a number becomes a number
        ''' unless the cell is formatted as text ("@"); numbers of any type become Double.
        ''' </summary>
        Private Shared Sub SetCell(cell As IXLCell, value As Object)
            If value Is Nothing OrElse Convert.IsDBNull(value) Then
                cell.Value = Blank.Value
            ElseIf TypeOf value Is String Then
                Dim text As String = CStr(value)
                Dim number As Double
                Dim format As IXLNumberFormat = cell.Style.NumberFormat
                ' Only numbers are recognised here. Excel would also turn "TRUE" into a Boolean, a
                ' date string into a date and text beginning with "=" into a formula, but all of
                ' these stay text here.
                If format.Format <> "@" AndAlso format.NumberFormatId <> 49 AndAlso text.Trim() <> "" AndAlso
                   Double.TryParse(text, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, number) AndAlso
                   Not Double.IsNaN(number) AndAlso Not Double.IsInfinity(number) Then
                    cell.Value = number
                Else
                    cell.Value = text
                End If
            ElseIf TypeOf value Is Boolean Then
                cell.Value = CBool(value)
            ElseIf TypeOf value Is Date Then
                cell.Value = CDate(value)
            ElseIf TypeOf value Is TimeSpan Then
                cell.Value = DirectCast(value, TimeSpan)
            Else
                Select Case Type.GetTypeCode(value.GetType())
                    Case TypeCode.Double, TypeCode.Single
                        Dim number As Double = Convert.ToDouble(value, CultureInfo.InvariantCulture)
                        If Double.IsNaN(number) OrElse Double.IsInfinity(number) Then
                            cell.Value = XLError.NumberInvalid
                        Else
                            cell.Value = number
                        End If
                    Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                         TypeCode.Int64, TypeCode.UInt64, TypeCode.Decimal
                        cell.Value = Convert.ToDouble(value, CultureInfo.InvariantCulture)
                    Case Else
                        cell.Value = value.ToString()
                End Select
            End If
        End Sub

        ''' <summary>The first cell's format code ("General" when none is set).</summary>
        Public Property NumberFormat As Object
            Get
                ' Only the first cell is read, as in Font's getters, where Excel gives Null when
                ' the cells of the range differ.
                Dim format As IXLNumberFormat = FirstStyle.NumberFormat
                If format.Format <> "" Then Return format.Format
                Dim code As String = Nothing
                If s_BuiltInFormats.TryGetValue(format.NumberFormatId, code) Then Return code
                Return "General"
            End Get
            Set(value As Object)
                Style.NumberFormat.Format = CStr(value)
            End Set
        End Property

        Public WriteOnly Property HorizontalAlignment As Object
            Set(value As Object)
                Select Case Convert.ToInt32(value)
                    Case XL_LEFT : Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Left
                    Case XL_CENTER : Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center
                    Case XL_RIGHT : Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Right
                    ' Excel also accepts xlGeneral, xlJustify, xlFill and xlDistributed, but any
                    ' value other than the three above throws here.
                    Case Else : Throw New ArgumentOutOfRangeException(NameOf(HorizontalAlignment))
                End Select
            End Set
        End Property

        Public WriteOnly Property VerticalAlignment As Object
            Set(value As Object)
                Select Case Convert.ToInt32(value)
                    Case XL_BOTTOM : Style.Alignment.Vertical = XLAlignmentVerticalValues.Bottom
                    Case XL_CENTER : Style.Alignment.Vertical = XLAlignmentVerticalValues.Center
                    ' xlTop, xlJustify and xlDistributed are valid in Excel but throw here.
                    Case Else : Throw New ArgumentOutOfRangeException(NameOf(VerticalAlignment))
                End Select
            End Set
        End Property

        Public WriteOnly Property WrapText As Object
            Set(value As Object)
                Style.Alignment.WrapText = CBool(value)
            End Set
        End Property

        ''' <summary>xlHorizontal (-4128) or an angle in degrees.</summary>
        Public WriteOnly Property Orientation As Object
            Set(value As Object)
                Dim angle As Integer = Convert.ToInt32(value)
                ' Only xlHorizontal is translated here. xlUpward, xlDownward and xlVertical, which
                ' Excel also takes, pass through as if they were angles.
                Style.Alignment.TextRotation = If(angle = XL_HORIZONTAL, 0, angle)
            End Set
        End Property

        Public Sub Merge()
            m_Sheet.Sheet.Range(m_R1, m_C1, m_R2, m_C2).Merge()
        End Sub

        ''' <summary>xlCellTypeLastCell (11): the cell at the last used row and last used column (A1 on an empty sheet).</summary>
        Public Function SpecialCells(Type As Integer, Optional Value As Object = Nothing) As Range
            If Type <> XL_CELL_TYPE_LAST_CELL Then Throw New NotSupportedException("SpecialCells(" & Type & ")")
            Dim ws As IXLWorksheet = m_Sheet.Sheet
            Dim lastRow As Integer = If(ws.LastRowUsed()?.RowNumber(), 1)
            Dim lastColumn As Integer = If(ws.LastColumnUsed()?.ColumnNumber(), 1)
            Return New Range(m_Sheet, RangeKind.Cells, lastRow, lastColumn, lastRow, lastColumn)
        End Function

        ''' <summary>Widens columns (or heightens rows) to their contents; all columns means the used ones.</summary>
        Public Sub AutoFit()
            Dim ws As IXLWorksheet = m_Sheet.Sheet
            If m_Kind = RangeKind.Rows Then
                If IsWholeSheet Then ws.RowsUsed().AdjustToContents() Else ws.Rows(m_R1, m_R2).AdjustToContents()
            ElseIf IsWholeSheet Then
                ws.ColumnsUsed().AdjustToContents()
            Else
                ' A plain block of cells widens its columns here, where Excel's AutoFit fails
                ' unless the range is made of whole rows or columns.
                ws.Columns(m_C1, m_C2).AdjustToContents()
            End If
        End Sub

        ''' <summary>Excel's colour number n (1 to 56) is entry n + 7 of the file's indexed colours.</summary>
        Friend Shared Function PaletteColor(colorIndex As Integer) As XLColor
            Return XLColor.FromIndex(colorIndex + 7)
        End Function

    End Class

    Public Class Font

        Private ReadOnly m_Range As Range

        Friend Sub New(range As Range)
            m_Range = range
        End Sub

        Public Property Bold As Boolean
            Get
                Return m_Range.FirstStyle.Font.Bold
            End Get
            Set(value As Boolean)
                m_Range.Style.Font.Bold = value
            End Set
        End Property

        Public Property Italic As Boolean
            Get
                Return m_Range.FirstStyle.Font.Italic
            End Get
            Set(value As Boolean)
                m_Range.Style.Font.Italic = value
            End Set
        End Property

        Public Property Size As Double
            Get
                Return m_Range.FirstStyle.Font.FontSize
            End Get
            Set(value As Double)
                m_Range.Style.Font.FontSize = value
            End Set
        End Property

        Public WriteOnly Property ColorIndex As Integer
            Set(value As Integer)
                m_Range.Style.Font.FontColor = Range.PaletteColor(value)
            End Set
        End Property

    End Class

    Public Class Interior

        Private Const XL_PATTERN_UP As Integer = -4162
        Private Const XL_COLOR_INDEX_AUTOMATIC As Integer = -4105

        Private ReadOnly m_Range As Range

        Friend Sub New(range As Range)
            m_Range = range
        End Sub

        ''' <summary>A System.Drawing.Color, or Excel's colour number (red + 256 * green + 65536 * blue).</summary>
        Public WriteOnly Property Color As Object
            Set(value As Object)
                If TypeOf value Is System.Drawing.Color Then
                    m_Range.Style.Fill.BackgroundColor = XLColor.FromColor(DirectCast(value, System.Drawing.Color))
                Else
                    Dim rgb As Integer = Convert.ToInt32(value)
                    m_Range.Style.Fill.BackgroundColor = XLColor.FromArgb(rgb And &HFF, (rgb >> 8) And &HFF, (rgb >> 16) And &HFF)
                End If
            End Set
        End Property

        Public WriteOnly Property ColorIndex As Integer
            Set(value As Integer)
                ' Every value goes through the palette offset here, negative ones included. Excel
                ' also accepts xlColorIndexNone at this point to clear the fill.
                m_Range.Style.Fill.BackgroundColor = Range.PaletteColor(value)
            End Set
        End Property

        ''' <summary>xlPatternUp (-4162, dark upward diagonals); any other value fills solid.</summary>
        Public WriteOnly Property Pattern As Integer
            Set(value As Integer)
                ' xlPatternNone, which in Excel removes the fill, gives a solid fill here.
                m_Range.Style.Fill.PatternType = If(value = XL_PATTERN_UP, XLFillPatternValues.DarkUp, XLFillPatternValues.Solid)
            End Set
        End Property

        Public WriteOnly Property PatternColorIndex As Integer
            Set(value As Integer)
                m_Range.Style.Fill.PatternColor = If(value = XL_COLOR_INDEX_AUTOMATIC, XLColor.Black, Range.PaletteColor(value))
            End Set
        End Property

    End Class

End Namespace
