' Draws each integer cell value as a small vertical meter, 0 to 100, inside a DataGridView image
' cell. GetFormattedValue only hands the grid a placeholder bitmap, while Paint ignores it and
' draws the whole cell from the raw value: first the background around the meter, then a two-tone
' frame, then an unlit and a lit part of the bar.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

Class ctlDPDataGridViewPCPUMeterCell
    Inherits DataGridViewImageCell

    ''' <summary>
    ''' Inner size of the meter in pixels; Paint centres the frame and bar on these.
    ''' </summary>
    Private Const meterWidth As Integer = 9
    Private Const meterHeight As Integer = 11


    Public Sub New()
        Me.ValueType = GetType(Integer)
    End Sub

    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As TypeConverter, ByVal formattedValueTypeConverter As TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object
        ' Created once per cell instance and returned on every call; it is never shown, because
        ' Paint never calls the base painter and draws from value instead.
        Static pix As Bitmap = New Bitmap(1, 1, Drawing.Imaging.PixelFormat.Format32bppArgb)

        Return pix

    End Function

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, ByVal rowIndex As Integer, ByVal cellState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)
        Dim cpuValue As Integer
        ' Late-bound conversion, so Nothing gives 0 and an empty meter.
        cpuValue = value

        Dim cpuPercent As Single
        cpuPercent = cpuValue / 100

        ' Centres the meter; for a 31 by 23 cell, xOffset = (31 - 11) / 2 - 1 = 9 and yOffset =
        ' (23 - 13) / 2 - 1 = 4.
        Dim xOffset As Integer = (cellBounds.Width - meterHeight) / 2 - 1
        Dim yOffset As Integer = (cellBounds.Height - 13) / 2 - 1
        Dim blank As New SolidBrush(cellStyle.BackColor)

        ' The four fills paint the cell background above, below, left and right of the meter
        ' frame.
        g.FillRectangle(blank, cellBounds.X, cellBounds.Y, cellBounds.Width - 1, yOffset)
        g.FillRectangle(blank, cellBounds.X, cellBounds.Y + yOffset + meterHeight + 2, cellBounds.Width - 1, cellBounds.Height - (yOffset + meterHeight + 3))
        g.FillRectangle(blank, cellBounds.X, cellBounds.Y + yOffset, xOffset, 13)
        g.FillRectangle(blank, cellBounds.X + xOffset + meterWidth + 2, cellBounds.Y + yOffset, cellBounds.Width - (xOffset + meterWidth + 3), 13)
        blank.Dispose()

        ' Darker gray on the left and top edges and lighter gray on the bottom and right give a
        ' sunken frame.
        Dim partColor As New Pen(Color.FromArgb(128, 128, 128), 1) ' gray
        g.DrawLine(partColor, cellBounds.X + xOffset, cellBounds.Y + yOffset + meterHeight + 2, cellBounds.X + xOffset, cellBounds.Y + yOffset)
        g.DrawLine(partColor, cellBounds.X + xOffset, cellBounds.Y + yOffset, cellBounds.X + xOffset + meterWidth + 1, cellBounds.Y + yOffset)
        partColor.Dispose()

        Dim otherColor As New Pen(Color.FromArgb(192, 192, 192), 1) ' gray
        g.DrawLine(otherColor, cellBounds.X + xOffset + 1, cellBounds.Y + yOffset + meterHeight + 2, cellBounds.X + xOffset + meterWidth + 1, cellBounds.Y + yOffset + meterHeight + 2)
        g.DrawLine(otherColor, cellBounds.X + xOffset + meterWidth + 1, cellBounds.Y + yOffset + meterHeight + 2, cellBounds.X + xOffset + meterWidth + 1, cellBounds.Y + yOffset)
        otherColor.Dispose()

        Dim barHeight As Integer
        ' Scales 0 to 100 onto 0 to 11 lit rows, rounding on assignment: 50 gives 5.5, stored as
        ' 6.
        barHeight = cpuPercent * 11
        ' Dark green fills the top meterHeight - barHeight rows; skipped once the value reaches
        ' 100.
        If barHeight < meterHeight Then
            Using darkBrush As New SolidBrush(Color.FromArgb(0, 128, 0))
                g.FillRectangle(darkBrush, cellBounds.X + xOffset + 1, cellBounds.Y + yOffset + 1, meterWidth, meterHeight - barHeight)
            End Using
        End If
        If barHeight > 0 Then
            Using litBrush As New SolidBrush(Color.FromArgb(0, 255, 0))
                ' Bright green fills barHeight rows down from yOffset + 12 - barHeight; for 6 it
                ' starts at yOffset + 6.
                g.FillRectangle(litBrush, cellBounds.X + xOffset + 1, cellBounds.Y + yOffset + (12 - barHeight), meterWidth, barHeight)
            End Using
        End If

    End Sub


End Class
