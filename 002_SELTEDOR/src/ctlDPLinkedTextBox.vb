' Shows read-only rich text built from appended runs; some runs carry an integer action code or a
' tooltip, stored as character ranges in m_ActionList. Mouse moves map the pointer to a character
' and find its run, which sets the cursor, link colour and tooltip. ActionForPoint exposes the
' same lookup. Content is rebuilt by calling StartUpdate, then AddText repeatedly, then EndUpdate.
' StartUpdate saves the vertical scroll position and clears everything, and EndUpdate restores
' that position. A vertical scroll within the last second turns the whole cycle into a no-op.
#Region "DP Linked Textbox Class"
Imports System.Runtime.InteropServices

Friend Class ctlDPLinkedTextBox
    Inherits RichTextBox

    ''' <summary>
    ''' Layout of the Win32 SCROLLINFO record filled by GetScrollInfo. It has seven 32-bit fields,
    ''' so Len gives a cbSize of 28.
    ''' </summary>
    Public Structure SCROLLINFO
        Public cbSize As Integer
        Public fMask As Integer
        Public nMin As Integer
        Public nMax As Integer
        Public nPage As Integer
        Public nPos As Integer
        Public nTrackPos As Integer
    End Structure
    Const SIF_RANGE As Integer = &H1
    Const SIF_PAGE As Integer = &H2
    Const SIF_POS As Integer = &H4
    Const SIF_DISABLENOSCROLL As Integer = &H8
    Const SIF_TRACKPOS As Integer = &H10
    ''' <summary>
    ''' Requests range, page, position and track position, giving &amp;H17 without
    ''' SIF_DISABLENOSCROLL.
    ''' </summary>
    Const SIF_ALL As Integer = (SIF_RANGE Or SIF_PAGE Or SIF_POS Or
    SIF_TRACKPOS)
    Const SB_VERT As Integer = &H1

    Const WM_USER As Integer = &H400
    ''' <summary>
    ''' EM_SETSCROLLPOS takes a pointer to a POINT in lParam, which is why SendScrollPosMessage
    ''' passes its Point ByRef.
    ''' </summary>
    Const EM_SETSCROLLPOS As Integer = WM_USER + 222

    <DllImport("user32.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Public Shared Function HideCaret(ByVal hWnd As Integer) As Integer
    End Function
    <DllImport("user32.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Shared Function GetScrollInfo(ByVal hWnd As System.IntPtr,
  ByVal nBar As Integer, ByRef lpScrollInfo As SCROLLINFO) As Integer
    End Function
    <DllImport("user32.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Shared Function SetScrollInfo(ByVal hWnd As System.IntPtr,
        ByVal nBar As Long, ByVal lpScrollInfo As SCROLLINFO,
     ByVal fRedraw As Boolean) As Integer
    End Function
    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function SendScrollPosMessage(ByVal hWnd As System.IntPtr,
ByVal Msg As Integer, ByVal wParam As System.IntPtr,
ByRef lParam As Point) As Integer
    End Function

    ''' <summary>
    ''' One annotated run covering characters from m_StartIndex up to but not including m_EndIndex.
    ''' m_Action is 0 for runs that carry only a tooltip.
    ''' </summary>
    Public Class RichTextLink
        Public m_StartIndex As Integer
        Public m_EndIndex As Integer
        Public m_Action As Integer
        Public m_ToolTip As String
        Public Sub New(ByVal action As Integer,
        ByVal startIndex As Integer, ByVal endIndex As Integer,
        Optional ByVal tooltip As String = "")
            Me.m_Action = action
            Me.m_StartIndex = startIndex
            Me.m_EndIndex = endIndex
            Me.m_ToolTip = tooltip
        End Sub
    End Class

    Private m_ActionList As List(Of RichTextLink)
    ''' <summary>
    ''' Range of the link currently drawn blue in hide-until-mouseover mode; -1 when no link is
    ''' highlighted.
    ''' </summary>
    Private m_Highlight_StartIndex As Integer
    Private m_Highlight_EndIndex As Integer
    ''' <summary>
    ''' Tooltip text currently shown, compared on each mouse move so that Show runs only when the
    ''' text changes; empty when none is shown.
    ''' </summary>
    Private m_Highlight_Tooltip As String
    Private m_HideLinksUntilMouseover As Boolean

    Private m_LastScrollInfo As SCROLLINFO

    ''' <summary>
    ''' Time of the last vertical scroll. The sentinel assigned in the constructor means no scroll
    ''' is pending, and StartUpdate compares this time with the current time to decide whether to
    ''' defer.
    ''' </summary>
    Private m_DeferStartUTCTime As DateTime
    ''' <summary>
    ''' True while a rebuild cycle is being skipped. During that time AddText drops its text and
    ''' EndUpdate does nothing.
    ''' </summary>
    Private m_DeferUpdates As Boolean
    Private m_Updating As Boolean

    Private m_ToolTipControl As ToolTip
    ''' <summary>
    ''' One cached Font per non-regular style, created on first use by AddText and disposed in
    ''' Dispose.
    ''' </summary>
    Private m_StyledFonts As New Dictionary(Of FontStyle, Font)

    Public Sub New()
        MyBase.New()

        ' Locals.
        m_ActionList = New List(Of RichTextLink)

        ' Set configurations.
        Me.ReadOnly = True
        ' Together with ReadOnly and the hidden caret, turning off Selectable and turning on
        ' UserMouse makes the box act as a display rather than an editor.
        Me.SetStyle(ControlStyles.Selectable, False)
        Me.SetStyle(ControlStyles.UserMouse, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        ' operation above requires setting BackColor to transparent
        HideCaret(Me.Handle)
        m_Highlight_StartIndex = -1
        m_Highlight_EndIndex = -1
        m_Highlight_Tooltip = ""
        m_DeferUpdates = False
        m_Updating = False
        m_DeferStartUTCTime = #12/30/1899#
        m_ToolTipControl = Nothing
    End Sub

    Public Function ActionForPoint(ByVal x As Integer, ByVal y As Integer,
    Optional ByRef startIndex As Integer = 0,
    Optional ByRef endIndex As Integer = 0,
    Optional ByRef tooltip As String = "") As Integer

        Dim action As Integer = 0
        ' The ByRef outputs start at -1, so a miss leaves the caller with no range. tooltip is
        ' written only on a hit.
        startIndex = -1
        endIndex = -1

        ' Locals.
        Dim charIndex As Integer = Me.GetCharIndexFromPosition(New Point(x, y))

        For Each link As RichTextLink In m_ActionList
            ' Only the first run whose range contains the character is considered. Exit For ends
            ' the search even when the point then fails the proximity test.
            If charIndex >= link.m_StartIndex AndAlso charIndex < link.m_EndIndex Then
                ' Found a link at the given stream location; get its position.
                Dim link_rect As Point = Me.GetPositionFromCharIndex(charIndex)

                ' Now check to see if the given point is "on" the link.
                If x >= link_rect.X - 5 AndAlso x <= link_rect.X + 15 AndAlso y >= link_rect.Y - 5 AndAlso y <= link_rect.Y + 15 Then
                    ' Got him!
                    action = link.m_Action
                    startIndex = link.m_StartIndex
                    endIndex = link.m_EndIndex
                    tooltip = link.m_ToolTip
                End If
                Exit For
            End If
        Next

        Return (action)
    End Function

    Public Function AddText(ByVal newText As String, Optional ByVal action As Integer = 0, Optional ByVal preceedingNewLines As Integer = 0, Optional ByVal style As FontStyle = Drawing.FontStyle.Regular, Optional ByVal tooltip As String = "") As Boolean

        ' Locals.
        Dim success As Boolean = True

        Try

            ' While updates are deferred, or after disposal, the text is dropped and True is still
            ' returned. False comes only from an exception.
            If Not m_DeferUpdates AndAlso Not Me.IsDisposed Then
                ' At most two line breaks are added: any value above 1 gives exactly two.
                If (preceedingNewLines > 0) Then
                    ' add new line(s)
                    Me.AppendText(vbCrLf)
                    If (preceedingNewLines > 1) Then
                        Me.AppendText(vbCrLf)
                    End If
                End If
                ' Moving the caret to the end makes the SelectionFont and SelectionColor set below
                ' apply to the text appended next.
                Me.SelectionStart = Me.Text.Length

                If (Not style = Drawing.FontStyle.Regular) Then

                    ' Set font.
                    If Not m_StyledFonts.ContainsKey(style) Then m_StyledFonts(style) = New Font(Me.Font, style)
                    Me.SelectionFont = m_StyledFonts(style)
                Else

                    ' Set regular font.
                    Me.SelectionFont = Me.Font
                End If

                If (Not action = 0) Then

                    ' Add action to list and color it.
                    m_ActionList.Add(New RichTextLink(action, Me.Text.Length, Me.Text.Length + newText.Length, tooltip))
                    If (m_HideLinksUntilMouseover) Then
                        ' In hide mode a new link is coloured only when the highlighted link
                        ' starts exactly here. This keeps a link under the pointer blue when the
                        ' content is rebuilt in the same order.
                        If (m_Highlight_StartIndex = Text.Length) Then
                            ' link is currently highlighted
                            Me.SelectionColor = Color.Blue
                        End If
                    Else
                        Me.SelectionColor = Color.Blue
                    End If
                Else

                    ' Not a link.
                    Me.SelectionColor = Me.ForeColor

                    If (tooltip <> "") Then

                        ' Tooltip assigned.
                        m_ActionList.Add(New RichTextLink(action, Me.Text.Length, Me.Text.Length + newText.Length, tooltip))
                    End If
                End If

                ' Add text.
                Me.AppendText(newText)
            End If
        Catch ex As Exception
            success = False
        End Try
        ' Return results.
        Return (success)
    End Function

    Public Function ClearText() As Boolean

        ' Locals.
        Dim success As Boolean = True
        ' The run list is cleared together with the text so stored ranges never refer to old
        ' content; the highlight indices are left unchanged.
        Me.Clear()
        m_ActionList.Clear()

        ' Return results.
        Return (success)

    End Function

    Private Sub ctlDPLinkedTextBox_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.MouseEnter
        HideCaret(Me.Handle)
    End Sub

    Private Sub ctlDPLinkedTextBox_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.MouseLeave
        ' Leaving the control un-highlights any link and hides any tooltip that is shown.
        HideLink()
        HideTooltip()
    End Sub

    Private Sub ctlDPLinkedTextBox_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseMove
        ' Locals.
        Dim action As Integer
        Dim tooltip As String
        Dim startIndex As Integer = -1
        Dim endIndex As Integer = -1

        tooltip = ""
        ' Get action, if any.
        action = ActionForPoint(e.X, e.Y, startIndex, endIndex, tooltip)

        ' Set cursor shape.
        If action <> 0 Then

            ' Hand cursor indicates clickable link.
            If (m_HideLinksUntilMouseover) Then

                ' Highlight link.
                ' did highlighting change?
                If startIndex <> m_Highlight_StartIndex Then
                    HideLink()
                    Me.Cursor = System.Windows.Forms.Cursors.Hand
                    m_Highlight_StartIndex = startIndex
                    m_Highlight_EndIndex = endIndex

                    ' show hide link
                    UpdateLink(m_Highlight_StartIndex, m_Highlight_EndIndex, True)
                End If
            Else
                Me.Cursor = System.Windows.Forms.Cursors.Hand
            End If
        Else

            ' Arrow cursor.
            HideLink()
            Me.Cursor = System.Windows.Forms.Cursors.Arrow
        End If

        ' Manage tooltip.
        ' Did this change?
        If tooltip <> m_Highlight_Tooltip AndAlso m_ToolTipControl IsNot Nothing Then
            If tooltip <> "" Then

                ' Show tooltip at the mouse cursor.
                m_ToolTipControl.Show(tooltip, Me, e.X, e.Y)
                m_Highlight_Tooltip = tooltip
            Else

                ' Hide tooltip.
                HideTooltip()
            End If
        End If
    End Sub

    Private Sub ctlDPLinkedTextBox_VScroll(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VScroll
        ' scroll bar was moved, set last updated to trigger state change
        m_DeferStartUTCTime = DateTime.UtcNow
    End Sub

    Private Function HideLink() As Boolean
        Dim success As Boolean = True
        ' Locals.
        If m_Highlight_StartIndex > -1 Then
            If (m_HideLinksUntilMouseover) Then
                ' remove link special appearance
                If Not UpdateLink(m_Highlight_StartIndex, m_Highlight_EndIndex, False) Then
                    success = False
                End If
                m_Highlight_StartIndex = -1
                m_Highlight_EndIndex = -1
            End If
        End If
        ' Return results.
        Return (success)
    End Function

    Public Property HideLinksUntilMouseover() As Boolean
        Get
            Return m_HideLinksUntilMouseover
        End Get
        Set(ByVal value As Boolean)
            m_HideLinksUntilMouseover = value
        End Set
    End Property

    Private Function HideTooltip() As Boolean

        ' Locals.
        Dim success As Boolean = True

        ' Any tooltip displayed?
        If (m_Highlight_Tooltip <> "") Then

            ' Was a tooltip control specified?
            If m_ToolTipControl IsNot Nothing Then

                ' Yes; hide tooltip.
                m_ToolTipControl.Hide(Me)
                m_Highlight_Tooltip = ""
            End If
        End If

        ' Return results.
        Return (success)
    End Function

    Public Sub SetToolTipControl(ByVal control As ToolTip)
        m_ToolTipControl = control
    End Sub

    Private Function UpdateLink(ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal highlight As Boolean) As Boolean
        ' Locals.
        Dim success As Boolean = True

        Try
            If (m_HideLinksUntilMouseover) Then
                ' Selecting the range is how the text gets recoloured. The selection is left on
                ' that range afterwards.
                Me.Select(startIndex, endIndex - startIndex)

                If (highlight) Then
                    Me.SelectionColor = Color.Blue
                Else
                    Me.SelectionColor = Me.ForeColor
                End If
            End If
        Catch ex As Exception

            ' Not fatal.
            success = False
        End Try

        ' Return results.
        Return (success)
    End Function

    Public Function StartUpdate() As Boolean

        ' Locals.
        Dim success As Boolean = True

        Try

            ' want to defer updates for a period of time after last update?
            If m_DeferStartUTCTime <> #12/30/1899# AndAlso
            DateTime.UtcNow.Subtract(m_DeferStartUTCTime).TotalMilliseconds < 1000 Then
                ' last start update <= 1 second call
                m_DeferUpdates = True
            Else
                m_DeferUpdates = False
                m_DeferStartUTCTime = #12/30/1899#
            End If
            If Not m_DeferUpdates Then
                m_Updating = True
                ' GetScrollInfo needs cbSize set to the record size before the call, and the
                ' SIF_ALL mask fills in the position and the range.
                m_LastScrollInfo.cbSize =
                Len(m_LastScrollInfo)
                m_LastScrollInfo.fMask = SIF_ALL
                GetScrollInfo(Me.Handle, SB_VERT,
                m_LastScrollInfo)

                ' Prevent the window from refreshing.
                modNDInterface.Interface_SetWindowRedraw(Me.Handle, False)
                ' The position is captured before clearing so that EndUpdate can return to it once
                ' the content has been rebuilt.
                ClearText()
            End If
        Catch ex As Exception
            success = False
        End Try

        Return (success)
    End Function

    Public Function EndUpdate() As Boolean

        ' Locals.
        Dim success As Boolean = True

        Try
            ' Skipped exactly when StartUpdate deferred, matching the skipped clear, so a deferred
            ' cycle leaves the content and scroll position untouched.
            If Not m_DeferUpdates Then
                ' Return scroll bar to previously selected position.
                HideCaret(Me.Handle)
                ' Only the vertical position nPos is restored; the horizontal position is set to
                ' 0.
                SendScrollPosMessage(Me.Handle, EM_SETSCROLLPOS, New IntPtr(0), New Point(0, m_LastScrollInfo.nPos))
                ' Redraw is turned back on and the control refreshed once, after all AddText
                ' calls, so the rebuilt content appears in a single step.
                modNDInterface.Interface_SetWindowRedraw(Me.Handle, True)
                Me.Refresh()
                m_Updating = False
            End If
        Catch ex As Exception
            success = False
        End Try

        Return (success)
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only the cached styled fonts are disposed here. Me.Font, used for regular text, is never
        ' placed in the cache.
        MyBase.Dispose(disposing)
        If disposing Then
            For Each styledFont As Font In m_StyledFonts.Values
                styledFont.Dispose()
            Next
            m_StyledFonts.Clear()
        End If
    End Sub

End Class

#End Region
