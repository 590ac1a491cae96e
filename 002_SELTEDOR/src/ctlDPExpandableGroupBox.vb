' Adds a collapse/expand toggle to ctlDPGroupBox. A click in the caption strip flips the state,
' which either shrinks the box to the caption alone or restores a remembered height. That height
' is first taken from the control's size on its first paint. It is taken again each time the box
' collapses. Both the ExpansionState property and the click handler change state through
' ToggleExpansionState. The paint overrides replace the base painting entirely: they draw a plus
' or minus icon, a caption and the right-aligned Text2.
#Region "DP Expandable GroupBox Class"
Friend Class ctlDPExpandableGroupBox
    Inherits ctlDPGroupBox

    Public Enum ExpansionStateEnum
        Collapsed
        Expanded
    End Enum

    ''' <summary>
    ''' Starts at Collapsed, the enum's zero value, even though the control keeps its designer
    ''' height until the first toggle. That first toggle therefore expands to the same height.
    ''' </summary>
    Private m_ExpansionState As ctlDPExpandableGroupBox.ExpansionStateEnum
    ''' <summary>
    ''' Zero means not yet known. OnPaint replaces zero with the current Height, and each collapse
    ''' overwrites it with the height just before collapsing.
    ''' </summary>
    Private m_ExpansionHeight As Integer

    Public Sub New()
        MyBase.New()
    End Sub

    ' The full height of the box when it is in its expanded state.
    Public Property ExpansionHeight() As Integer
        Get
            Return m_ExpansionHeight
        End Get
        Set(ByVal value As Integer)
            m_ExpansionHeight = value
        End Set
    End Property

    Public Property ExpansionState() As ExpansionStateEnum
        Get
            Return m_ExpansionState
        End Get
        Set(ByVal value As ExpansionStateEnum)
            ' Assigning the current state does nothing. Otherwise the toggle can still refuse to
            ' expand, so reading the property back may give Collapsed after setting Expanded.
            If m_ExpansionState <> value Then
                ToggleExpansionState()
            End If
        End Set
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Dim labelHeight As Integer =
        Me.DisplayRectangle.Y - Me.Padding.Top
        ' Locals.
        Dim parentControl As Control
        Dim backColor As Color

        backColor = Me.BackColor
        ' A transparent box takes the colour of the nearest ancestor whose BackColor is not
        ' Transparent, because the whole area is then filled with one opaque colour.
        If backColor = Color.Transparent Then

            ' User wants to blend with parent control.
            parentControl = Me.Parent
            Do While parentControl.BackColor = Color.Transparent
                parentControl = parentControl.Parent
            Loop

            backColor = parentControl.BackColor
        End If

        Dim gradientBrush As SolidBrush
        gradientBrush = New SolidBrush(backColor)
        e.Graphics.FillRectangle(gradientBrush,
        New Rectangle(0, 0, Me.Width - 1, Me.Height - 1))
        ' Commit changes
        gradientBrush.Dispose()
    End Sub

    ' Handle the paint event; draw the label.
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' The first paint records the height the control was given, which becomes the target
        ' height for expanding.
        If (m_ExpansionHeight = 0) Then
            ' set when control is put on form
            m_ExpansionHeight = Me.Height
        End If

        Dim labelHeight As Integer =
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
        ' The separator is drawn only while expanded. When collapsed, the height is labelHeight +
        ' 1, so the border's bottom edge already falls at y = labelHeight.
        If (m_ExpansionState = ExpansionStateEnum.Expanded) Then

            ' Draw a line below the label
            e.Graphics.DrawLine(borderPen,
            New Point(0, labelHeight),
            New Point(Me.Width - 1, labelHeight))
        End If

        borderPen.Dispose()

        ' Setup Icon
        If (m_ExpansionState = ExpansionStateEnum.Collapsed) Then
            Using iconImage As Image = My.Resources.checkPlus
                e.Graphics.DrawImage(iconImage,
                                     1, 1, 13, 13)
            End Using
        Else
            Using iconImage As Image = My.Resources.checkMinus
                e.Graphics.DrawImage(iconImage,
                                     1, 1, 13, 13)
            End Using
        End If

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
        If (Text2 <> "") Then
            Dim text2Brush As SolidBrush
            Dim text2Width As SizeF
            Dim text2Font As Font
            Dim text2FontSize As Integer
            ' user may use bigger font for label
            ' have text2 follow and be legible regardless
            text2FontSize = CInt(Me.Font.Size)
            Dim yOffset As Integer = 1
            ' Font.Size is first rounded to a whole number. A 10-point font gives Text2 at 8
            ' points with yOffset 2, while an 8-point font stays at 8 with yOffset 1.
            If (text2FontSize > 8) Then
                text2FontSize = text2FontSize - 2
                yOffset = yOffset + 1
            End If

            text2Font = New Font(Me.Font.FontFamily,
                                 text2FontSize, FontStyle.Regular)
            Dim fontColor As Color
            fontColor = text2Color
            If Me.Enabled Then
                ' An empty ForeColor2, the default Color value, means no override. Text2 then uses
                ' ForeColor, or GrayText when disabled.
                If (ForeColor2 <> transparentColor) Then
                    fontColor = CType(ForeColor2, Global.System.Drawing.Color)
                End If
            End If
            text2Brush = New SolidBrush(fontColor)
            text2Width = e.Graphics.MeasureString(Text2, text2Font)
            e.Graphics.DrawString(Text2, text2Font,
            text2Brush,
            Me.Width - text2Width.Width - 5, yOffset)
            text2Font.Dispose()
            text2Brush.Dispose()
            ' Text2's width is taken off the caption space. On a 200-pixel box with Text2
            ' measuring 40, rightMargin drops from 195 to 155.
            rightMargin = rightMargin - text2Width.Width
        End If

        If (Text <> "") Then

            Dim labelBrush As SolidBrush
            Dim labelFont As Font
            Dim labelRect As Rectangle

            labelBrush = New SolidBrush(text2Color)
            labelFont = New Font(Me.Font, FontStyle.Regular)

            ' The label box starts at x = 18 to clear the 13-pixel icon and ends at rightMargin,
            ' so a long caption wraps or clips inside that box.
            labelRect = New Rectangle(18, 1, rightMargin - 18, labelHeight)
            ' 18 accounts for check box icon
            e.Graphics.DrawString(Text,
              labelFont,
              labelBrush, labelRect)
            labelFont.Dispose()
            labelBrush.Dispose()
        End If
    End Sub

    Private Sub ctlDPExpandableGroupBox_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick

        Dim labelHeight As Integer =
        Me.DisplayRectangle.Y - Me.Padding.Top
        ' Only clicks above the client area, in the caption strip, toggle the state.
        If e.Y < labelHeight Then
            ToggleExpansionState()
        End If
    End Sub

    ''' <summary>
    ''' labelHeight + 1 is the collapsed height. Expanding therefore needs a remembered height
    ''' strictly taller than that. While m_ExpansionHeight is still zero, before the first paint,
    ''' nothing happens.
    ''' </summary>
    Private Sub ToggleExpansionState()
        Dim labelHeight As Integer =
            Me.DisplayRectangle.Y - Me.Padding.Top
        If (m_ExpansionState = ExpansionStateEnum.Collapsed) Then
            ' can only expand if the expanded height is taller than the collapsed label
            If (m_ExpansionHeight > labelHeight + 1) Then
                m_ExpansionState = ExpansionStateEnum.Expanded
                Me.Height = m_ExpansionHeight
                Me.Invalidate()
            End If
        Else
            m_ExpansionState = ExpansionStateEnum.Collapsed
            ' Saving the current height before shrinking keeps any resize made while expanded, so
            ' the next expand restores it.
            m_ExpansionHeight = Me.Height
            Me.Height = labelHeight + 1
            Me.Invalidate()
        End If
    End Sub

End Class

#End Region
