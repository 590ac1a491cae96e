' Stand-in for Microsoft Excel's Application object, which SELTEDOR reaches late-bound through
' CreateObject("Excel.Application.15" ... ".9") in modNDExcelAccess. There is no COM here: Mono's
' Interaction.CreateObject looks through the program's folder for a class whose ProgId attribute
' (or, lacking one, full name) is the requested name, so each ProgId the code asks for is a class
' below. Workbooks are real .xlsx files, written and read through ClosedXML. Only the members that
' SELTEDOR's reports and imports call are here.

Imports System.Runtime.InteropServices

Namespace Excel

    <ProgId("Excel.Application")>
    Public Class Application

        Private ReadOnly m_Version As String
        Private m_Visible As Boolean = False
        Private m_ScreenUpdating As Boolean = True

        Public Sub New()
            Me.New("15.0")
        End Sub

        Protected Sub New(version As String)
            m_Version = version
            Workbooks = New Workbooks(Me)
        End Sub

        Public ReadOnly Property Version As String
            Get
                Return m_Version
            End Get
        End Property

        Public ReadOnly Property Workbooks As Workbooks

        Public Property DisplayAlerts As Boolean = True

        Friend Property ActiveWorkbookInternal As Workbook

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return ActiveWorkbookInternal
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return ActiveWorkbookInternal?.ActiveSheet
            End Get
        End Property

        ''' <summary>A visible Excel shows its workbooks: see ShowWorkbooks.</summary>
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                If m_Visible AndAlso m_ScreenUpdating Then ShowWorkbooks()
            End Set
        End Property

        Public Property ScreenUpdating As Boolean
            Get
                Return m_ScreenUpdating
            End Get
            Set(value As Boolean)
                m_ScreenUpdating = value
                If m_Visible AndAlso m_ScreenUpdating Then ShowWorkbooks()
            End Set
        End Property

        ''' <summary>Closes every workbook without saving.</summary>
        Public Sub Quit()
            For Each book As Workbook In Workbooks.Items.ToList()
                book.Close(False)
            Next
            m_Visible = False
        End Sub

        ''' <summary>
        ''' What a visible Excel puts on screen: each workbook that has no file of its own yet
        ''' ("Book1", ...) is written to the folder "Excel" under the temporary folder and, where the
        ''' desktop has a handler (xdg-open), opened there. Called when the screen is updated.
        ''' </summary>
        Private Sub ShowWorkbooks()
            For Each book As Workbook In Workbooks.Items
                book.Show()
            Next
        End Sub

    End Class

    <ProgId("Excel.Application.15")>
    Public Class Application15
        Inherits Application
        Public Sub New()
            MyBase.New("15.0")
        End Sub
    End Class

    <ProgId("Excel.Application.14")>
    Public Class Application14
        Inherits Application
        Public Sub New()
            MyBase.New("14.0")
        End Sub
    End Class

    <ProgId("Excel.Application.12")>
    Public Class Application12
        Inherits Application
        Public Sub New()
            MyBase.New("12.0")
        End Sub
    End Class

    <ProgId("Excel.Application.11")>
    Public Class Application11
        Inherits Application
        Public Sub New()
            MyBase.New("11.0")
        End Sub
    End Class

    <ProgId("Excel.Application.10")>
    Public Class Application10
        Inherits Application
        Public Sub New()
            MyBase.New("10.0")
        End Sub
    End Class

    <ProgId("Excel.Application.9")>
    Public Class Application9
        Inherits Application
        Public Sub New()
            MyBase.New("9.0")
        End Sub
    End Class

    Public Class Workbooks

        Private ReadOnly m_App As Application
        Friend ReadOnly Items As New List(Of Workbook)
        Private m_Added As Integer = 0

        Friend Sub New(app As Application)
            m_App = app
        End Sub

        ''' <summary>A new workbook "BookN" with one sheet, "Sheet1", which becomes active.</summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            m_Added += 1
            Dim xl As New XLWorkbook()
            xl.Worksheets.Add("Sheet1")
            Return Register(New Workbook(m_App, xl, "Book" & m_Added, ""))
        End Function

        ''' <summary>Opens an .xlsx file (read fully, so a file another program holds open can be read).</summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Workbook
            Dim fullPath As String = Path.GetFullPath(Filename)
            Dim copy As New MemoryStream()
            Using file As New FileStream(fullPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                file.CopyTo(copy)
            End Using
            copy.Position = 0
            Return Register(New Workbook(m_App, New XLWorkbook(copy), Path.GetFileName(fullPath), fullPath))
        End Function

        Friend Function Register(book As Workbook) As Workbook
            Items.Add(book)
            m_App.ActiveWorkbookInternal = book
            Return book
        End Function

        Friend Sub Remove(book As Workbook)
            Items.Remove(book)
            If m_App.ActiveWorkbookInternal Is book Then
                m_App.ActiveWorkbookInternal = Items.LastOrDefault()
            End If
        End Sub

    End Class

End Namespace
