' Draws an integer value as a percentage: the normal image cell first, then, only for values above
' zero, a thin blue bar near the bottom and a centred label such as 40% above it.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

Class ctlDPDataGridViewProgressCell
    Inherits DataGridViewImageCell

    Public Sub New()
        Me.ValueType = GetType(Integer)
    End Sub

    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As TypeConverter, ByVal formattedValueTypeConverter As TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object
        ' Placeholder image kept per cell instance, so the base painter has an image to draw
        ' beneath the bar and label.
        Static pix As Bitmap = New Bitmap(1, 1, Drawing.Imaging.PixelFormat.Format32bppArgb)

        Return pix

    End Function

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, ByVal rowIndex As Integer, ByVal cellState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)
        Dim progressValue As Integer
        Dim progressPercent As Single

        ' Nothing and DBNull convert to 0.
        progressValue = If(IsDBNull(value), 0, CInt(value))
        progressPercent = progressValue / 100

        ' Base painting supplies background, border and selection colours; the bar and label are
        ' drawn over it.
        MyBase.Paint(g, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, (paintParts))

        If progressPercent > 0 Then

            ' Bar is 2 pixels tall and sits 6 above the cell bottom; for 50 in a 100-pixel cell
            ' its width is 0.5 * 100 - 4 = 46.
            g.FillRectangle(Brushes.Blue, cellBounds.X + 2, cellBounds.Y + cellBounds.Height - 6, System.Convert.ToInt32(progressPercent * cellBounds.Width - 4), 2)

            ' Label area leaves out the bottom 6 pixels so the text sits above the bar.
            Dim paintRectangle As New Rectangle(cellBounds.X, cellBounds.Y, cellBounds.Width, cellBounds.Height - 6)
            TextRenderer.DrawText(g, progressValue.ToString & "%", cellStyle.Font, paintRectangle, cellStyle.ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)

        End If
    End Sub


End Class
