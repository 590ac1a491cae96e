' Paints a GroupBox entirely by hand. It has an ivory caption strip with bold Text on the left and
' an optional Text2 on the right, plus a border and a separator line. A transparent BackColor is
' resolved from the nearest non-transparent ancestor. Every paint recomputes the caption height
' from DisplayRectangle and Padding, and OnPaint records where Text2 starts. The click handler
' reads both values to decide whether a click landed on Text2. If it did, the handler invokes the
' callbacks registered through NotifyOnText2Clicked.
#Region "DP Groupbox Class"

Friend Class ctlDPGroupBox
    Inherits GroupBox

    Public Delegate Sub Delegate_Text2Clicked()

    ' Local vars.
    Protected m_Delegate_Text2Clicked As Delegate_Text2Clicked = Nothing
    Private m_Text2 As String = ""
    ''' <summary>
    ''' The default, empty Color means no Text2 colour override, and OnPaint then uses ForeColor.
    ''' </summary>
    Private m_ForeColor2 As Color = New Color
    ''' <summary>
    ''' Caption strip height, set at each paint. It stays 0 until the first paint, so no click can
    ''' fall inside the caption before then.
    ''' </summary>
    Private m_LabelHeight As Integer
    ''' <summary>
    ''' X position where Text2 was last drawn, used as the left edge of the Text2 click area.
    ''' </summary>
    Private m_Text2Offset As Integer = 0

    Public Sub New()
        MyBase.New()

        ' Necessary for custom-drawn controls.
        Me.SetStyle(ControlStyles.UserPaint, True)
        m_LabelHeight = 0
    End Sub

    Public Sub ClearText2()
        ' Goes through SetText2 with the default colour, so the override colour is reset together
        ' with the text.
        SetText2("")
    End Sub

    Public Property ForeColor2() As Color
        Get
            Return m_ForeColor2
        End Get
        Set(ByVal value As Color)
            If m_ForeColor2 <> value Then
                m_ForeColor2 = value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Sub NotifyOnText2Clicked(ByVal value As Delegate_Text2Clicked,
    Optional ByVal removeNotification As Boolean = False)

        If (removeNotification) Then

            ' Delegate.Remove drops the last matching entry and yields Nothing once the list is
            ' empty, which is what the click handler checks for.
            Me.m_Delegate_Text2Clicked = CType([Delegate].Remove(Me.m_Delegate_Text2Clicked, value), Delegate_Text2Clicked)
        Else

            If (Me.m_Delegate_Text2Clicked Is Nothing) Then

                Me.m_Delegate_Text2Clicked = value
            Else

                ' Registering the same callback twice adds it twice, so it then runs twice per
                ' click.
                Me.m_Delegate_Text2Clicked = CType([Delegate].Combine(Me.m_Delegate_Text2Clicked, value), Delegate_Text2Clicked)
            End If
        End If
    End Sub

    Public Property Text2() As String
        Get
            Return m_Text2
        End Get
        Set(ByVal value As String)
            If m_Text2 <> value Then
                m_Text2 = value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Sub SetText2(ByVal value As String,
    Optional textColor As Color = Nothing)
        ' Omitting textColor passes an empty Color, so a plain SetText2(value) also clears any
        ' ForeColor2. A repaint happens only if the text or the colour changed.
        If m_Text2 <> value OrElse m_ForeColor2 <> textColor Then
            m_Text2 = value
            m_ForeColor2 = textColor
            Me.Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        ' DisplayRectangle.Y minus Padding.Top is the space the GroupBox reserves above its client
        ' area, and it is used as the caption strip height.
        m_LabelHeight =
        Me.DisplayRectangle.Y - Me.Padding.Top
        ' Locals.
        Dim parentControl As Control
        Dim backColor As Color

        backColor = Me.BackColor
        If backColor = Color.Transparent Then

            ' User wants to blend with parent control.
            parentControl = Me.Parent
            Do While parentControl.BackColor = Color.Transparent
                parentControl = parentControl.Parent
            Loop

            backColor = parentControl.BackColor
        End If

        ' Draw the background.
        If (Me.Enabled AndAlso (Text <> "" OrElse m_Text2 <> "")) Then
            Dim gradientBrush As New System.Drawing.SolidBrush(Color.Ivory)

            ' Perform the fill.
            e.Graphics.FillRectangle(gradientBrush,
             New Rectangle(0, 0, Me.Width - 1, m_LabelHeight))
            ' Commit changes
            gradientBrush.Dispose()

            ' Draw the remainder of the background
            gradientBrush = New SolidBrush(backColor)
            ' Height - 1 is passed as the rectangle's height from y = m_LabelHeight + 1, so the
            ' fill runs past the bottom edge and is clipped to the control.
            e.Graphics.FillRectangle(gradientBrush,
             New Rectangle(0, m_LabelHeight + 1, Me.Width - 1, Me.Height - 1))
            ' Commit changes
            gradientBrush.Dispose()
        Else
            Dim gradientBrush As SolidBrush
            gradientBrush = New SolidBrush(backColor)
            e.Graphics.FillRectangle(gradientBrush,
             New Rectangle(0, 0, Me.Width - 1, Me.Height - 1))
            ' Commit changes
            gradientBrush.Dispose()
        End If
    End Sub

    ' Handle the paint event; draw the label.
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        m_LabelHeight =
         Me.DisplayRectangle.Y - Me.Padding.Top
        Dim borderColor As Color
        Dim borderPen As Pen

        borderColor = Color.DarkSlateGray
        If Not Me.Enabled Then
            borderColor = Color.LightSlateGray
        End If
        borderPen = New Pen(borderColor, 1)

        e.Graphics.DrawRectangle(borderPen,
         New Rectangle(0, 0, Me.Width - 1, Me.Height - 1))

        Dim transparentColor = New Color()
        ' The separator is drawn whenever either text is set, even on a disabled box that gets no
        ' ivory strip.
        If (Text <> "" OrElse m_Text2 <> "") Then

            ' Draw a line below the label
            e.Graphics.DrawLine(borderPen,
             New Point(0, m_LabelHeight),
             New Point(Me.Width - 1, m_LabelHeight))
        End If

        borderPen.Dispose()

        ' Improve the drawing of the graphics and text.
        e.Graphics.TextRenderingHint =
        System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
        e.Graphics.SmoothingMode =
        System.Drawing.Drawing2D.SmoothingMode.HighQuality
        e.Graphics.CompositingQuality =
        System.Drawing.Drawing2D.CompositingQuality.HighQuality
        Dim rightMargin As Integer = Me.Width - 5
        Dim text2Color As Color
        text2Color = Me.ForeColor
        If Not Me.Enabled Then
            text2Color = SystemColors.GrayText
        End If
        If (m_Text2 <> "") Then
            Dim text2Brush As SolidBrush
            Dim text2Width As SizeF
            Dim text2Font As Font
            Dim text2FontSize As Integer
            ' user may use bigger font for label
            ' have text2 follow and be legible regardless
            text2FontSize = CInt(Me.Font.Size)
            Dim yOffset As Integer = 1
            ' A 10-point font gives Text2 at 8 points drawn at y = 2. Fonts of 8 points or less
            ' keep their rounded size at y = 1.
            If (text2FontSize > 8) Then
                text2FontSize = text2FontSize - 2
                yOffset = yOffset + 1
            End If

            text2Font = New Font(Me.Font.FontFamily, text2FontSize,
            FontStyle.Regular)
            Dim fontColor As Color
            fontColor = text2Color
            If Me.Enabled Then
                If (m_ForeColor2 <> transparentColor) Then
                    fontColor = m_ForeColor2
                End If
            End If
            text2Brush = New SolidBrush(fontColor)
            text2Width = e.Graphics.MeasureString(m_Text2, text2Font)
            ' Text2 is right-aligned 5 pixels in from the right edge. For example, width 200 and a
            ' measured width of 40.4 give CInt(154.6) = 155.
            m_Text2Offset = CInt(Me.Width - text2Width.Width - 5)
            e.Graphics.DrawString(m_Text2, text2Font,
            text2Brush,
            CSng(m_Text2Offset), CSng(yOffset))
            text2Font.Dispose()
            text2Brush.Dispose()
            ' With the same numbers, rightMargin becomes CInt(195 - 40.4) = 155, limiting the bold
            ' caption's width.
            rightMargin = CInt(rightMargin - text2Width.Width)
        End If

        If (Text <> "") Then

            Dim labelBrush As SolidBrush
            Dim labelFont As Font
            Dim labelRect As Rectangle

            labelBrush = New SolidBrush(text2Color)
            labelFont = New Font(Me.Font, FontStyle.Bold)

            ' The bold caption box starts at x = 2 with width rightMargin, and DrawString wraps or
            ' clips the text inside it.
            labelRect = New Rectangle(2, 1, rightMargin, m_LabelHeight)
            e.Graphics.DrawString(Text,
             labelFont,
             labelBrush, labelRect)
            labelFont.Dispose()
            labelBrush.Dispose()
        End If
    End Sub

    Private Sub ctlDPGroupBox_MouseClick(ByVal sender As Object,
    ByVal e As MouseEventArgs) Handles MyBase.MouseClick
        ' The callbacks fire only if Text2 is shown, at least one callback is registered, and the
        ' click lies in the caption strip to the right of Text2's last offset. With a 16-pixel
        ' strip and offset 155, a click at (160, 4) fires and one at (150, 4) does not.
        If (m_Text2 <> "") Then
            If (Not m_Delegate_Text2Clicked Is Nothing) Then
                If (e.Y < m_LabelHeight AndAlso
                e.X > m_Text2Offset) Then
                    m_Delegate_Text2Clicked.Invoke()
                End If
            End If
        End If
    End Sub

End Class

#End Region
