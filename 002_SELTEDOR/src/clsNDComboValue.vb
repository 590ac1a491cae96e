''' <summary>
''' Holds a numeric value, its text form and a display description, and exposes the value as Double,
''' Integer or String so a combo box can bind to whichever form a column needs.
''' </summary>
Public Class clsNDComboValue
    Private m_Value As Double
    Private m_Description As String
    Private m_ValueString As String

    Public Sub New(ByVal newValue As Double, Optional ByVal newDesc As String = "")
        m_Value = newValue
        m_ValueString = newValue.ToString()
        ' An empty description falls back to the value's text, so 3.5 is shown as "3.5".
        If newDesc = "" Then
            m_Description = newValue.ToString()
        Else
            m_Description = newDesc
        End If
    End Sub

    Public Sub New(ByVal newValue As String, Optional ByVal newDesc As String = "")
        ' Entries built from a string have a numeric value of 0, so both numeric properties return
        ' 0 for them.
        m_Value = 0
        m_ValueString = newValue
        If newDesc = "" Then
            m_Description = newValue
        Else
            m_Description = newDesc
        End If
    End Sub

    Public ReadOnly Property Description() As String
        Get
            Return m_Description
        End Get
    End Property

    Public ReadOnly Property Value_Double() As Double
        Get
            Return m_Value
        End Get
    End Property

    Public ReadOnly Property Value_Integer() As Integer
        Get
            ' CInt rounds halves to even, so 2.5 gives 2 and 3.5 gives 4; a value outside the
            ' Integer range throws.
            Return CInt(m_Value)
        End Get
    End Property

    Public ReadOnly Property Value_String() As String
        Get
            Return CStr(m_ValueString)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return m_Description
    End Function

End Class
