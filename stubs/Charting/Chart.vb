' Stand-in for System.Windows.Forms.DataVisualization.Charting.Chart (Mono's copy throws
' NotImplementedException): a plain control that draws its series with GDI+ - points and lines
' on numeric axes, columns, 100% stacked bars and pies - with only the members that SELTEDOR's
' designers and panels use.

Imports System.Data
Imports System.Drawing.Drawing2D

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        ' Colours given to series (or pie slices) that set none, in order.
        Private Shared ReadOnly s_Palette As Color() = {
            Color.FromArgb(65, 140, 240), Color.FromArgb(252, 180, 65), Color.FromArgb(224, 64, 10),
            Color.FromArgb(5, 100, 146), Color.FromArgb(191, 191, 191), Color.FromArgb(26, 59, 105),
            Color.FromArgb(255, 227, 130), Color.FromArgb(18, 156, 221), Color.FromArgb(202, 107, 75),
            Color.FromArgb(0, 92, 219), Color.FromArgb(243, 210, 136), Color.FromArgb(80, 99, 129)}

        Public ReadOnly Property ChartAreas As ChartAreaCollection
        Public ReadOnly Property Series As SeriesCollection
        Public ReadOnly Property Legends As New LegendCollection
        ''' <summary>
        ''' Nothing in the drawing code reads BorderSkin, so setting a skin style changes nothing on
        ''' screen, whereas the library Chart draws the chosen frame around the control.
        ''' </summary>
        Public ReadOnly Property BorderSkin As New BorderSkin
        Public Property BorderlineColor As Color = Color.Black
        Public Property BorderlineDashStyle As ChartDashStyle = ChartDashStyle.NotSet
        Public Property DataSource As Object

        Public Event GetToolTipText As EventHandler(Of ToolTipEventArgs)

        ' Where the last drawing put each point that carries a tool tip.
        Private ReadOnly m_Hits As New List(Of KeyValuePair(Of RectangleF, DataPoint))
        Private ReadOnly m_ToolTip As New ToolTip
        Private m_ToolTipPoint As DataPoint

        Public Sub New()
            ChartAreas = New ChartAreaCollection(Me)
            Series = New SeriesCollection(Me)
            BackColor = Color.White
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or
                     ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Invalidate()
        End Sub

        ''' <summary>
        ''' Fills each series that names its columns (XValueMember, YValueMembers) with one point
        ''' per row of DataSource (a DataTable, DataView or list of rows).
        ''' </summary>
        Public Sub DataBind()
            Dim rows As IEnumerable = Nothing
            If TypeOf DataSource Is IListSource Then
                rows = DirectCast(DataSource, IListSource).GetList()
            ElseIf TypeOf DataSource Is IEnumerable Then
                rows = DirectCast(DataSource, IEnumerable)
            End If
            For Each s As Series In Series
                If s.YValueMembers = "" Then Continue For
                s.Points.Clear()
                If rows Is Nothing Then Continue For
                ' Only the first name in YValueMembers is bound, so each point gets a single Y
                ' value; the library Chart binds one Y value per member listed.
                Dim yMember As String = s.YValueMembers.Split(","c)(0).Trim()
                For Each row As Object In rows
                    Dim y As Object = ValueOf(row, yMember)
                    If y Is Nothing OrElse Convert.IsDBNull(y) Then Continue For
                    If s.XValueMember <> "" Then
                        s.Points.AddXY(ValueOf(row, s.XValueMember), y)
                    Else
                        s.Points.AddY(y)
                    End If
                Next
            Next
            Invalidate()
        End Sub

        Private Shared Function ValueOf(row As Object, member As String) As Object
            If TypeOf row Is DataRowView Then Return DirectCast(row, DataRowView)(member)
            If TypeOf row Is DataRow Then Return DirectCast(row, DataRow)(member)
            Return TypeDescriptor.GetProperties(row)(member)?.GetValue(row)
        End Function

#Region "Drawing"

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            g.SmoothingMode = SmoothingMode.AntiAlias
            m_Hits.Clear()

            Dim bounds As Rectangle = ClientRectangle
            If BorderlineDashStyle <> ChartDashStyle.NotSet Then
                ' Only whether a dash style is set is checked, and the frame is always a solid
                ' one-pixel line in BorderlineColor, whereas the library Chart draws it in the
                ' chosen dash pattern and BorderlineWidth.
                Using pen As New Pen(BorderlineColor)
                    g.DrawRectangle(pen, 0, 0, bounds.Width - 1, bounds.Height - 1)
                End Using
            End If
            bounds.Inflate(-6, -6)
            If ChartAreas.Count = 0 OrElse bounds.Width < 20 OrElse bounds.Height < 20 Then Return

            ' Only the first chart area is laid out and painted, and series that name any other
            ' area are left out, whereas the library Chart draws every area in ChartAreas.
            Dim area As ChartArea = ChartAreas(0)
            Dim drawn As New List(Of Series)
            For Each s As Series In Series
                If s.ChartArea = "" OrElse s.ChartArea = area.Name Then drawn.Add(s)
            Next

            If Legends.Count > 0 Then
                Dim legendWidth As Integer = Math.Min(160, bounds.Width \ 3)
                DrawLegend(g, drawn, New Rectangle(bounds.Right - legendWidth, bounds.Top, legendWidth, bounds.Height))
                bounds.Width -= legendWidth + 4
            End If

            Dim pie As Series = drawn.Find(Function(s) s.ChartType = SeriesChartType.Pie)
            If pie IsNot Nothing Then
                DrawPie(g, pie, bounds)
            ElseIf drawn.Exists(Function(s) s.ChartType = SeriesChartType.StackedBar100) Then
                DrawStackedBars(g, area, drawn.FindAll(Function(s) s.ChartType = SeriesChartType.StackedBar100), bounds)
            Else
                DrawAxesChart(g, area, drawn, bounds)
            End If
        End Sub

        Private Function SeriesColor(s As Series) As Color
            If Not s.Color.IsEmpty Then Return s.Color
            Return s_Palette(Math.Max(0, Series.IndexOf(s)) Mod s_Palette.Length)
        End Function

        Private Shared Function PointText(point As DataPoint) As String
            If point.Label <> "" Then Return point.Label
            Return point.YValues(0).ToString("G6")
        End Function

        Private Sub DrawLegend(g As Graphics, drawn As List(Of Series), box As Rectangle)
            Dim entries As New List(Of KeyValuePair(Of String, Color))
            For Each s As Series In drawn
                If s.ChartType = SeriesChartType.Pie Then
                    For i As Integer = 0 To s.Points.Count - 1
                        entries.Add(New KeyValuePair(Of String, Color)(PointText(s.Points(i)), s_Palette(i Mod s_Palette.Length)))
                    Next
                Else
                    entries.Add(New KeyValuePair(Of String, Color)(s.Name, SeriesColor(s)))
                End If
            Next
            Dim lineHeight As Integer = Font.Height + 4
            Dim y As Integer = box.Top + Math.Max(0, (box.Height - entries.Count * lineHeight) \ 2)
            Using textBrush As New SolidBrush(ForeColor)
                For Each entry In entries
                    Using brush As New SolidBrush(entry.Value)
                        g.FillRectangle(brush, box.Left, y + 2, 12, lineHeight - 6)
                    End Using
                    g.DrawString(entry.Key, Font, textBrush, New RectangleF(box.Left + 16, y, box.Width - 16, lineHeight))
                    y += lineHeight
                Next
            End Using
        End Sub

        Private Sub DrawPie(g As Graphics, s As Series, bounds As Rectangle)
            Dim total As Double = 0
            For Each p As DataPoint In s.Points
                If p.YValues(0) > 0 Then total += p.YValues(0)
            Next
            If total <= 0 Then Return

            Dim diameter As Integer = Math.Min(bounds.Width, bounds.Height) - 8
            Dim pieBox As New Rectangle(bounds.Left + (bounds.Width - diameter) \ 2, bounds.Top + (bounds.Height - diameter) \ 2, diameter, diameter)
            Dim angle As Single = 0
            Single.TryParse(s.CustomProperty("PieStartAngle"), angle)
            Dim showLabels As Boolean = Not String.Equals(s.CustomProperty("PieLabelStyle"), "Disabled", StringComparison.OrdinalIgnoreCase)

            Using textBrush As New SolidBrush(ForeColor), format As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                For i As Integer = 0 To s.Points.Count - 1
                    Dim value As Double = s.Points(i).YValues(0)
                    If value <= 0 Then Continue For
                    Dim sweep As Single = CSng(value / total * 360.0)
                    Using brush As New SolidBrush(s_Palette(i Mod s_Palette.Length))
                        g.FillPie(brush, pieBox, angle, sweep)
                    End Using
                    g.DrawPie(Pens.White, pieBox, angle, sweep)
                    If showLabels AndAlso s.Points(i).Label <> "" Then
                        Dim middle As Double = (angle + sweep / 2) * Math.PI / 180.0
                        Dim r As Double = diameter * 0.32
                        Dim cx As Double = pieBox.Left + diameter / 2 + r * Math.Cos(middle)
                        Dim cy As Double = pieBox.Top + diameter / 2 + r * Math.Sin(middle)
                        g.DrawString(s.Points(i).Label, Font, textBrush, CSng(cx), CSng(cy), format)
                    End If
                    angle += sweep
                Next
            End Using
        End Sub

        ''' <summary>One horizontal bar per point index, each series a share of the bar's total.</summary>
        Private Sub DrawStackedBars(g As Graphics, area As ChartArea, bars As List(Of Series), bounds As Rectangle)
            Dim count As Integer = 0
            For Each s As Series In bars
                count = Math.Max(count, s.Points.Count)
            Next
            Dim plot As Rectangle = bounds
            If area.AxisY.Enabled <> AxisEnabled.False Then plot.Height -= Font.Height + 4
            If count = 0 OrElse plot.Height < 4 Then Return

            Dim slot As Single = CSng(plot.Height / count)
            For i As Integer = 0 To count - 1
                Dim total As Double = 0
                For Each s As Series In bars
                    If i < s.Points.Count Then total += Math.Max(0, s.Points(i).YValues(0))
                Next
                If total <= 0 Then Continue For
                ' The first point is the bottom bar.
                Dim top As Single = plot.Bottom - (i + 1) * slot + slot * 0.1F
                Dim x As Single = plot.Left
                For Each s As Series In bars
                    If i >= s.Points.Count Then Continue For
                    Dim width As Single = CSng(Math.Max(0, s.Points(i).YValues(0)) / total * plot.Width)
                    Using brush As New SolidBrush(SeriesColor(s))
                        g.FillRectangle(brush, x, top, width, slot * 0.8F)
                    End Using
                    x += width
                Next
            Next
            area.AxisY.DrawnMinimum = 0 : area.AxisY.DrawnMaximum = 100
            If area.AxisY.Enabled <> AxisEnabled.False Then
                Using textBrush As New SolidBrush(ForeColor), format As New StringFormat With {.Alignment = StringAlignment.Center}
                    For percent As Integer = 0 To 100 Step 20
                        g.DrawString(percent.ToString(), Font, textBrush, CSng(plot.Left + plot.Width * percent / 100.0), plot.Bottom + 2, format)
                    Next
                End Using
            End If
        End Sub

        ''' <summary>Columns, lines and points on an X and a Y axis with grid lines and labels.</summary>
        Private Sub DrawAxesChart(g As Graphics, area As ChartArea, drawn As List(Of Series), bounds As Rectangle)
            Dim columns As List(Of Series) = drawn.FindAll(Function(s) s.ChartType = SeriesChartType.Column)
            Dim categories As Integer = 0
            For Each s As Series In columns
                categories = Math.Max(categories, s.Points.Count)
            Next

            ' Data ranges
            Dim xMin As Double = Double.MaxValue, xMax As Double = Double.MinValue
            Dim yMin As Double = Double.MaxValue, yMax As Double = Double.MinValue
            For Each s As Series In drawn
                For Each p As DataPoint In s.Points
                    xMin = Math.Min(xMin, p.XValue) : xMax = Math.Max(xMax, p.XValue)
                    yMin = Math.Min(yMin, p.YValues(0)) : yMax = Math.Max(yMax, p.YValues(0))
                Next
            Next
            Dim hasData As Boolean = yMin <= yMax
            If categories > 0 Then
                xMin = 0.5 : xMax = categories + 0.5
            End If

            Dim xStep, yStep As Double
            Dim xAxisMin, xAxisMax, yAxisMin, yAxisMax As Double
            If hasData Then
                If categories > 0 Then
                    xAxisMin = xMin : xAxisMax = xMax : xStep = 1
                Else
                    AxisRange(area.AxisX, xMin, xMax, xAxisMin, xAxisMax, xStep)
                End If
                AxisRange(area.AxisY, yMin, yMax, yAxisMin, yAxisMax, yStep)
                area.AxisX.DrawnMinimum = xAxisMin : area.AxisX.DrawnMaximum = xAxisMax
                area.AxisY.DrawnMinimum = yAxisMin : area.AxisY.DrawnMaximum = yAxisMax
            End If

            ' Room for labels and titles
            Dim showX As Boolean = area.AxisX.Enabled <> AxisEnabled.False
            Dim showY As Boolean = area.AxisY.Enabled <> AxisEnabled.False
            Dim lineHeight As Integer = Font.Height
            Dim plot As Rectangle = bounds
            If showY Then
                Dim labelWidth As Integer = 30
                If hasData Then
                    labelWidth = CInt(Math.Max(g.MeasureString(area.AxisY.FormatLabel(yAxisMin), Font).Width,
                                               g.MeasureString(area.AxisY.FormatLabel(yAxisMax), Font).Width)) + 6
                End If
                If area.AxisY.Title <> "" Then labelWidth += lineHeight + 2
                plot.X += labelWidth : plot.Width -= labelWidth
            End If
            If showX Then
                plot.Height -= lineHeight + 4
                If area.AxisX.Title <> "" Then plot.Height -= lineHeight + 2
            End If
            plot.Y += lineHeight \ 2 : plot.Height -= lineHeight \ 2
            plot.Width -= 8
            If plot.Width < 10 OrElse plot.Height < 10 Then Return

            Using textBrush As New SolidBrush(ForeColor), grid As New Pen(Color.FromArgb(210, 210, 210)),
                  centered As New StringFormat With {.Alignment = StringAlignment.Center},
                  rightAligned As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center}

                If hasData Then
                    ' Y grid lines and labels
                    Dim ySteps As Integer = CInt(Math.Round((yAxisMax - yAxisMin) / yStep))
                    For k As Integer = 0 To ySteps
                        Dim value As Double = yAxisMin + k * yStep
                        Dim py As Single = MapY(value, yAxisMin, yAxisMax, plot)
                        If showY Then
                            g.DrawLine(grid, plot.Left, py, plot.Right, py)
                            g.DrawString(area.AxisY.FormatLabel(value), Font, textBrush, plot.Left - 3, py, rightAligned)
                        End If
                    Next
                    ' X grid lines and labels
                    If showX Then
                        If categories > 0 Then
                            Dim labelSeries As Series = columns.Find(Function(s) s.Points.Count = categories)
                            Dim slot As Single = CSng(plot.Width / categories)
                            Dim every As Integer = 1
                            Dim widest As Single = 0
                            For i As Integer = 0 To categories - 1
                                widest = Math.Max(widest, g.MeasureString(CategoryText(area.AxisX, labelSeries.Points(i)), Font).Width)
                            Next
                            If widest > slot Then every = CInt(Math.Ceiling(widest / slot))
                            For i As Integer = 0 To categories - 1 Step every
                                g.DrawString(CategoryText(area.AxisX, labelSeries.Points(i)), Font, textBrush, plot.Left + (i + 0.5F) * slot, plot.Bottom + 2, centered)
                            Next
                        Else
                            Dim xSteps As Integer = CInt(Math.Round((xAxisMax - xAxisMin) / xStep))
                            For k As Integer = 0 To xSteps
                                Dim value As Double = xAxisMin + k * xStep
                                Dim px As Single = MapX(value, xAxisMin, xAxisMax, plot)
                                g.DrawLine(grid, px, plot.Top, px, plot.Bottom)
                                g.DrawString(area.AxisX.FormatLabel(value), Font, textBrush, px, plot.Bottom + 2, centered)
                            Next
                        End If
                    End If
                End If

                ' Axis lines and titles
                If showX Then
                    g.DrawLine(Pens.Black, plot.Left, plot.Bottom, plot.Right, plot.Bottom)
                    If area.AxisX.Title <> "" Then
                        g.DrawString(area.AxisX.Title, Font, textBrush, plot.Left + plot.Width / 2.0F, plot.Bottom + lineHeight + 6, centered)
                    End If
                End If
                If showY Then
                    g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom)
                    If area.AxisY.Title <> "" Then
                        Dim state As GraphicsState = g.Save()
                        g.TranslateTransform(bounds.Left, plot.Top + plot.Height / 2.0F)
                        g.RotateTransform(-90)
                        g.DrawString(area.AxisY.Title, Font, textBrush, 0, 0, centered)
                        g.Restore(state)
                    End If
                End If
            End Using

            If Not hasData Then Return

            ' Series
            Dim clip As Region = g.Clip
            g.SetClip(plot)
            Dim columnIndex As Integer = 0
            For Each s As Series In drawn
                Dim color As Color = SeriesColor(s)
                Select Case s.ChartType
                    Case SeriesChartType.Column
                        Dim slot As Single = CSng(plot.Width / categories)
                        Dim barWidth As Single = slot * 0.8F / columns.Count
                        Dim baseY As Single = MapY(Math.Max(yAxisMin, Math.Min(0, yAxisMax)), yAxisMin, yAxisMax, plot)
                        Using brush As New SolidBrush(color)
                            For i As Integer = 0 To s.Points.Count - 1
                                Dim py As Single = MapY(s.Points(i).YValues(0), yAxisMin, yAxisMax, plot)
                                Dim left As Single = plot.Left + i * slot + slot * 0.1F + columnIndex * barWidth
                                g.FillRectangle(brush, left, Math.Min(py, baseY), barWidth, Math.Abs(baseY - py))
                                AddHit(s.Points(i), New RectangleF(left, Math.Min(py, baseY), barWidth, Math.Abs(baseY - py)))
                            Next
                        End Using
                        columnIndex += 1
                    Case SeriesChartType.Line
                        If s.Points.Count > 1 Then
                            Dim line(s.Points.Count - 1) As PointF
                            For i As Integer = 0 To s.Points.Count - 1
                                line(i) = New PointF(MapX(s.Points(i).XValue, xAxisMin, xAxisMax, plot), MapY(s.Points(i).YValues(0), yAxisMin, yAxisMax, plot))
                            Next
                            Using pen As New Pen(color, s.BorderWidth)
                                g.DrawLines(pen, line)
                            End Using
                        End If
                    Case Else
                        Dim size As Single = Math.Max(2, s.MarkerSize)
                        Using brush As New SolidBrush(color)
                            For Each p As DataPoint In s.Points
                                Dim marker As New RectangleF(MapX(p.XValue, xAxisMin, xAxisMax, plot) - size / 2, MapY(p.YValues(0), yAxisMin, yAxisMax, plot) - size / 2, size, size)
                                g.FillRectangle(brush, marker)
                                AddHit(p, marker)
                            Next
                        End Using
                End Select
            Next
            g.Clip = clip
        End Sub

        Private Shared Function CategoryText(axis As Axis, point As DataPoint) As String
            If point.Label <> "" Then Return point.Label
            Return axis.FormatLabel(point.XValue)
        End Function

        ''' <summary>
        ''' A set Minimum/Maximum is kept; otherwise the data range, taken to zero when the axis
        ''' starts from zero, is widened to whole steps of about a fifth of the range.
        ''' </summary>
        Private Shared Sub AxisRange(axis As Axis, dataMin As Double, dataMax As Double, ByRef min As Double, ByRef max As Double, ByRef [step] As Double)
            If axis.IsStartedFromZero Then
                If dataMin > 0 Then dataMin = 0
                If dataMax < 0 Then dataMax = 0
            End If
            If Not Double.IsNaN(axis.SetMinimum) Then dataMin = axis.SetMinimum
            If Not Double.IsNaN(axis.SetMaximum) Then dataMax = axis.SetMaximum
            If dataMax <= dataMin Then
                Dim spread As Double = If(dataMin = 0, 1.0, Math.Abs(dataMin) * 0.1)
                If Double.IsNaN(axis.SetMaximum) Then dataMax = dataMin + spread Else dataMin = dataMax - spread
            End If
            If axis.Interval > 0 Then
                [step] = axis.Interval
            Else
                Dim raw As Double = (dataMax - dataMin) / 5
                Dim power As Double = Math.Pow(10, Math.Floor(Math.Log10(raw)))
                Dim fraction As Double = raw / power
                [step] = If(fraction <= 1, 1, If(fraction <= 2, 2, If(fraction <= 5, 5, 10))) * power
            End If
            min = If(Double.IsNaN(axis.SetMinimum), Math.Floor(dataMin / [step]) * [step], dataMin)
            max = If(Double.IsNaN(axis.SetMaximum), Math.Ceiling(dataMax / [step]) * [step], dataMax)
            If max <= min Then max = min + [step]
            ' Keep the grid to a readable number of lines.
            While (max - min) / [step] > 20
                [step] *= 2
            End While
        End Sub

        Private Shared Function MapX(value As Double, min As Double, max As Double, plot As Rectangle) As Single
            Return CSng(plot.Left + (value - min) / (max - min) * plot.Width)
        End Function

        Private Shared Function MapY(value As Double, min As Double, max As Double, plot As Rectangle) As Single
            Return CSng(plot.Bottom - (value - min) / (max - min) * plot.Height)
        End Function

#End Region

#Region "Tool tips"

        ''' <summary>
        ''' Only column bars and point markers reach this method, so points of line, pie and 100%
        ''' stacked bar series never show a tool tip, unlike the library Chart, which shows a
        ''' point's ToolTip for any chart type.
        ''' </summary>
        Private Sub AddHit(point As DataPoint, box As RectangleF)
            If point.ToolTip <> "" Then
                box.Inflate(2, 2)
                m_Hits.Add(New KeyValuePair(Of RectangleF, DataPoint)(box, point))
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim found As DataPoint = Nothing
            For i As Integer = m_Hits.Count - 1 To 0 Step -1
                If m_Hits(i).Key.Contains(e.X, e.Y) Then
                    found = m_Hits(i).Value
                    Exit For
                End If
            Next
            If found Is m_ToolTipPoint Then Return
            m_ToolTipPoint = found
            If found IsNot Nothing Then
                ' The handler gets empty arguments with no hit-test result, and any Text it sets
                ' is never read, so the tip shown is always the point's own ToolTip; the library
                ' Chart displays the text the handler puts in the arguments.
                RaiseEvent GetToolTipText(Me, New ToolTipEventArgs())
                m_ToolTip.SetToolTip(Me, found.ToolTip)
            Else
                m_ToolTip.SetToolTip(Me, "")
            End If
        End Sub

#End Region

    End Class

End Namespace
