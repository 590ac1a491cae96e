''' <summary>
''' A label used as a link: the pointer turns into a hand over it and, with ChangeColorOnRollover,
''' the text takes ForeColorRollover while the pointer is over it. Clicks arrive through the
''' label's Click event.
''' </summary>
Public Class ctlNDRolloverLabel
    Inherits Label

    Private m_ChangeColorOnRollover As Boolean = True
    Private m_ForeColorRollover As Color = Color.Empty
    ''' <summary>
    ''' The text color from before the pointer entered; Empty while the pointer is outside.
    ''' </summary>
    Private m_ForeColorBeforeRollover As Color = Color.Empty

    Public Sub New()
        MyBase.New()
        Me.Cursor = Cursors.Hand
    End Sub

    Public Property ChangeColorOnRollover() As Boolean
        Get
            Return m_ChangeColorOnRollover
        End Get
        Set(ByVal value As Boolean)
            m_ChangeColorOnRollover = value
        End Set
    End Property

    Public Property ForeColorRollover() As Color
        Get
            Return m_ForeColorRollover
        End Get
        Set(ByVal value As Color)
            m_ForeColorRollover = value
        End Set
    End Property

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        If m_ChangeColorOnRollover AndAlso Not m_ForeColorRollover.IsEmpty AndAlso m_ForeColorBeforeRollover.IsEmpty Then
            m_ForeColorBeforeRollover = Me.ForeColor
            Me.ForeColor = m_ForeColorRollover
        End If
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        If Not m_ForeColorBeforeRollover.IsEmpty Then
            Me.ForeColor = m_ForeColorBeforeRollover
            m_ForeColorBeforeRollover = Color.Empty
        End If
        MyBase.OnMouseLeave(e)
    End Sub

End Class
