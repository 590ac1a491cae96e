' Stand-in for Microsoft Excel's Workbook and Sheets objects (reached late-bound by SELTEDOR's
' modNDExcelAccess): a ClosedXML workbook with Excel's active sheet, naming and saving rules, with
' only the members that SELTEDOR calls.

Imports System.Diagnostics

Namespace Excel

    Public Class Workbook

        Friend Const XL_CSV As Integer = 6

        Private ReadOnly m_App As Application
        Friend ReadOnly Book As XLWorkbook
        Private m_Name As String
        Private m_Path As String
        Private m_ShownPath As String = ""
        Private ReadOnly m_Wrappers As New Dictionary(Of IXLWorksheet, Worksheet)
        Private m_Active As IXLWorksheet

        Friend Sub New(app As Application, book As XLWorkbook, name As String, fullPath As String)
            m_App = app
            Me.Book = book
            m_Name = name
            m_Path = fullPath
            Sheets = New Sheets(Me)
            m_Active = book.Worksheets.FirstOrDefault(Function(ws) ws.TabActive)
            If m_Active Is Nothing Then m_Active = book.Worksheets.FirstOrDefault()
        End Sub

        Friend ReadOnly Property App As Application
            Get
                Return m_App
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return m_Name
            End Get
        End Property

        ''' <summary>The file's full path, or the name alone while it has no file ("Book1").</summary>
        Public ReadOnly Property FullName As String
            Get
                Return If(m_Path <> "", m_Path, m_Name)
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return If(m_Active Is Nothing, Nothing, Wrap(m_Active))
            End Get
        End Property

        Friend Sub Activate(sheet As IXLWorksheet)
            m_Active = sheet
            m_App.ActiveWorkbookInternal = Me
        End Sub

        Friend Function Wrap(sheet As IXLWorksheet) As Worksheet
            Dim wrapper As Worksheet = Nothing
            If Not m_Wrappers.TryGetValue(sheet, wrapper) Then
                wrapper = New Worksheet(Me, sheet)
                m_Wrappers.Add(sheet, wrapper)
            End If
            Return wrapper
        End Function

        ''' <summary>
        ''' Saves as .xlsx (".xlsx" added to a name without extension), or, with FileFormat 6
        ''' (xlCSV), the active sheet as CSV. The workbook then bears the file's name.
        ''' </summary>
        Public Sub SaveAs(Filename As Object, Optional FileFormat As Object = Nothing)
            Dim target As String = Path.GetFullPath(CStr(Filename))
            If FileFormat IsNot Nothing AndAlso Convert.ToInt32(FileFormat) = XL_CSV Then
                Wrap(m_Active).WriteCsv(target)
            Else
                If Path.GetExtension(target) = "" Then target &= ".xlsx"
                WriteXlsx(target)
            End If
            m_Path = target
            m_Name = Path.GetFileName(target)
        End Sub

        ''' <summary>Closes the workbook, saving it first only when SaveChanges is True and it has a file.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) AndAlso m_Path <> "" AndAlso
               Path.GetExtension(m_Path).ToLowerInvariant() = ".xlsx" Then
                WriteXlsx(m_Path)
            End If
            m_App.Workbooks.Remove(Me)
            Book.Dispose()
        End Sub

        Private Sub WriteXlsx(target As String)
            For Each ws As IXLWorksheet In Book.Worksheets
                ws.TabActive = ws Is m_Active
                ws.TabSelected = ws Is m_Active
            Next
            Book.SaveAs(target)
        End Sub

        ''' <summary>See Application.ShowWorkbooks: a workbook without a file is written where it can be seen.</summary>
        Friend Sub Show()
            If m_Path <> "" Then Return
            Dim firstShow As Boolean = m_ShownPath = ""
            If firstShow Then
                Dim folder As String = Path.Combine(Path.GetTempPath(), "Excel")
                Directory.CreateDirectory(folder)
                m_ShownPath = Path.Combine(folder, m_Name & ".xlsx")
                Dim n As Integer = 2
                While File.Exists(m_ShownPath)
                    m_ShownPath = Path.Combine(folder, m_Name & " (" & n & ").xlsx")
                    n += 1
                End While
            End If
            WriteXlsx(m_ShownPath)
            If firstShow AndAlso Environment.GetEnvironmentVariable("DISPLAY") <> "" AndAlso File.Exists("/usr/bin/xdg-open") Then
                Try
                    Process.Start("/usr/bin/xdg-open", """" & m_ShownPath & """")
                Catch ex As Exception
                    ' No handler for .xlsx on this desktop: the file stays where it was written.
                End Try
            End If
        End Sub

    End Class

    Public Class Sheets

        Private ReadOnly m_Book As Workbook

        Friend Sub New(book As Workbook)
            m_Book = book
        End Sub

        ''' <summary>By position (1-based) or by name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then Return m_Book.Wrap(m_Book.Book.Worksheet(CStr(Index)))
                Return m_Book.Wrap(m_Book.Book.Worksheet(Convert.ToInt32(Index)))
            End Get
        End Property

        ''' <summary>
        ''' A new sheet "SheetN" before Before, after After, or else before the active sheet; it
        ''' becomes the active sheet.
        ''' </summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing) As Worksheet
            Dim position As Integer
            If TypeOf Before Is Worksheet Then
                position = DirectCast(Before, Worksheet).Sheet.Position
            ElseIf TypeOf After Is Worksheet Then
                position = DirectCast(After, Worksheet).Sheet.Position + 1
            ElseIf m_Book.ActiveSheet IsNot Nothing Then
                position = m_Book.ActiveSheet.Sheet.Position
            Else
                position = m_Book.Book.Worksheets.Count + 1
            End If
            Dim number As Integer = m_Book.Book.Worksheets.Count + 1
            While m_Book.Book.Worksheets.Contains("Sheet" & number)
                number += 1
            End While
            Dim sheet As IXLWorksheet = m_Book.Book.Worksheets.Add("Sheet" & number, position)
            m_Book.Activate(sheet)
            Return m_Book.Wrap(sheet)
        End Function

    End Class

End Namespace
