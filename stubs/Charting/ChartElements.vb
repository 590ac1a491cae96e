' Stand-in for System.Windows.Forms.DataVisualization.Charting (Mono's copy throws
' NotImplementedException from ChartAreas.Add): the chart areas, axes, series, data points,
' legends and enumerations, with only the members that SELTEDOR's designers and panels use.
' Chart.vb draws them.

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum SeriesChartType
        FastPoint = 1
        Line = 3
        StackedBar100 = 9
        Column = 10
        Pie = 17
    End Enum

    ''' <summary>
    ''' The library's enumeration also has True (1), which is missing here.
    ''' </summary>
    Public Enum AxisEnabled
        Auto = 0
        [False] = 2
    End Enum

    Public Enum ChartDashStyle
        NotSet = 0
        Solid = 5
    End Enum

    <Flags>
    Public Enum LabelAutoFitStyles
        None = 0
        IncreaseFont = 1
        DecreaseFont = 2
        WordWrap = 64
    End Enum

    ''' <summary>
    ''' This class is empty here. The library's event arguments carry the mouse position, the
    ''' hit-test result and a Text property to set for the tip.
    ''' </summary>
    Public Class ToolTipEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>A value of a series: X, Y and what the program keeps with it.</summary>
    Public Class DataPoint

        Public Property XValue As Double
        Public Property YValues As Double() = {0.0}
        Public Property Tag As Object
        Public Property ToolTip As String = ""

        ' Text given as the X value (AddXY("Correct", ...)); shown as the category or slice label.
        Friend Property Label As String = ""

        Public Sub New()
        End Sub

        Public Sub New(xValue As Double, yValue As Double)
            Me.XValue = xValue
            Me.YValues = {yValue}
        End Sub

    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)

        Private ReadOnly m_Series As Series

        Friend Sub New(series As Series)
            m_Series = series
        End Sub

        ''' <summary>A text X becomes the point's label (X stays 0), a date its OLE value.</summary>
        Public Function AddXY(xValue As Object, yValue As Object) As Integer
            Dim point As New DataPoint(0, ToDouble(yValue))
            If TypeOf xValue Is String Then
                point.Label = CStr(xValue)
            ElseIf TypeOf xValue Is Date Then
                point.XValue = CDate(xValue).ToOADate()
            ElseIf xValue IsNot Nothing AndAlso Not Convert.IsDBNull(xValue) Then
                point.XValue = ToDouble(xValue)
            End If
            Add(point)
            Return Count - 1
        End Function

        Public Function AddY(yValue As Object) As Integer
            Add(New DataPoint(0, ToDouble(yValue)))
            Return Count - 1
        End Function

        Friend Shared Function ToDouble(value As Object) As Double
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0.0
            If TypeOf value Is Date Then Return CDate(value).ToOADate()
            Return Convert.ToDouble(value, Globalization.CultureInfo.CurrentCulture)
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As DataPoint)
            MyBase.InsertItem(index, item)
            m_Series.Changed()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As DataPoint)
            MyBase.SetItem(index, item)
            m_Series.Changed()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            m_Series.Changed()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            m_Series.Changed()
        End Sub

    End Class

    Public Class SmartLabelStyle
        Public Property IsOverlappedHidden As Boolean = True
    End Class

    Public Class Series

        Public Property Name As String = ""
        Public Property ChartArea As String = ""
        Public Property ChartType As SeriesChartType = SeriesChartType.Column
        Public Property Color As Color = Color.Empty
        Public Property CustomProperties As String = ""
        Public Property MarkerSize As Integer = 5
        Public Property BorderWidth As Integer = 1
        Public Property Legend As String = ""
        Public Property XValueMember As String = ""
        Public Property YValueMembers As String = ""
        Public ReadOnly Property SmartLabelStyle As New SmartLabelStyle
        Public ReadOnly Property Points As DataPointCollection

        Friend Owner As Chart

        Public Sub New()
            Points = New DataPointCollection(Me)
        End Sub

        Friend Sub Changed()
            If Owner IsNot Nothing Then Owner.Invalidate()
        End Sub

        ''' <summary>Value of NAME in CustomProperties ("PieStartAngle=180, ..."), or "".</summary>
        Friend Function CustomProperty(name As String) As String
            For Each part As String In CustomProperties.Split(","c)
                Dim pair() As String = part.Split("="c)
                If pair.Length = 2 AndAlso String.Equals(pair(0).Trim(), name, StringComparison.OrdinalIgnoreCase) Then
                    Return pair(1).Trim()
                End If
            Next
            Return ""
        End Function

    End Class

    Public Class SeriesCollection
        Inherits Collection(Of Series)

        Private ReadOnly m_Chart As Chart

        Friend Sub New(chart As Chart)
            m_Chart = chart
        End Sub

        ''' <summary>
        ''' Names are not checked here. The library's collection can also find a series by name, and
        ''' it rejects a second series whose name is already in it.
        ''' </summary>
        Protected Overrides Sub InsertItem(index As Integer, item As Series)
            item.Owner = m_Chart
            MyBase.InsertItem(index, item)
            m_Chart.Invalidate()
        End Sub

    End Class

    Public Class LabelStyle
        Public Property Format As String = ""
    End Class

    Public Class Axis

        Public Property Enabled As AxisEnabled = AxisEnabled.Auto
        Public Property Interval As Double = 0
        Public Property IsStartedFromZero As Boolean = True
        ''' <summary>
        ''' The library's default also includes StaggeredLabels and LabelsAngleStep30.
        ''' </summary>
        Public Property LabelAutoFitStyle As LabelAutoFitStyles = LabelAutoFitStyles.IncreaseFont Or LabelAutoFitStyles.DecreaseFont Or LabelAutoFitStyles.WordWrap
        Public Property Title As String = ""
        Public ReadOnly Property LabelStyle As New LabelStyle

        Private m_Minimum As Double = Double.NaN
        Private m_Maximum As Double = Double.NaN

        ' The range the last drawing used; NaN until the chart has been drawn with data.
        Friend DrawnMinimum As Double = Double.NaN
        Friend DrawnMaximum As Double = Double.NaN

        ''' <summary>The value set, else the one the chart last drew with (NaN before).</summary>
        Public Property Minimum As Double
            Get
                Return If(Double.IsNaN(m_Minimum), DrawnMinimum, m_Minimum)
            End Get
            Set(value As Double)
                m_Minimum = value
            End Set
        End Property

        Public Property Maximum As Double
            Get
                Return If(Double.IsNaN(m_Maximum), DrawnMaximum, m_Maximum)
            End Get
            Set(value As Double)
                m_Maximum = value
            End Set
        End Property

        Friend ReadOnly Property SetMinimum As Double
            Get
                Return m_Minimum
            End Get
        End Property

        Friend ReadOnly Property SetMaximum As Double
            Get
                Return m_Maximum
            End Get
        End Property

        Friend Function FormatLabel(value As Double) As String
            If LabelStyle.Format <> "" Then Return value.ToString(LabelStyle.Format)
            Return Math.Round(value, 10).ToString("G6")
        End Function

    End Class

    Public Class ChartArea3DStyle
        Public Property PointDepth As Integer = 100
        Public Property WallWidth As Integer = 7
    End Class

    Public Class ChartArea

        Public Property Name As String = ""
        Public ReadOnly Property AxisX As New Axis
        Public ReadOnly Property AxisY As New Axis
        Public ReadOnly Property Area3DStyle As New ChartArea3DStyle

        Public ReadOnly Property Axes As Axis()
            Get
                ' Only two axes are returned here. The library's Axes holds four: the secondary X2
                ' and Y2 axes come after these two.
                Return {AxisX, AxisY}
            End Get
        End Property

    End Class

    Public Class ChartAreaCollection
        Inherits Collection(Of ChartArea)

        Private ReadOnly m_Chart As Chart

        Friend Sub New(chart As Chart)
            m_Chart = chart
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As ChartArea)
            ' As with series, there is no lookup by name and no duplicate-name check here, though
            ' the library's collection has both.
            MyBase.InsertItem(index, item)
            m_Chart.Invalidate()
        End Sub

    End Class

    Public Class Legend
        Public Property Name As String = ""
    End Class

    Public Class LegendCollection
        Inherits Collection(Of Legend)
    End Class

    Public Class BorderSkin
        Public Property PageColor As Color = Color.White
        Public Property BackColor As Color = Color.Gray
        Public Property BorderDashStyle As ChartDashStyle = ChartDashStyle.NotSet
    End Class

End Namespace
