''' <summary>
''' Describes one grid column whose cells pick from a list of value/description pairs, and binds
''' that list to a WinForms ComboBox. AddComboValue fills the list and DescriptionForValue searches
''' it by value. InitializeComboBox shows each entry's Description and returns whichever value
''' property the column's value type selects.
''' </summary>
Public Class clsNDComboColumn

    Public Enum ValueTypeEnum
        Value_Integer = 0
        Value_Double = 1
        Value_String = 2
    End Enum

    Private m_ColumnName As String
    Private m_AlternateColumnName As String
    ''' <summary>
    ''' ComboValueList returns this same list object, so the column and any bound combo box share
    ''' one instance.
    ''' </summary>
    Private m_ComboValueList As New List(Of clsNDComboValue)
    Private m_ValueType As ValueTypeEnum
    Private m_IsReadOnly As Boolean

    Public Sub New(ByVal columnName As String, Optional ByVal valueType As ValueTypeEnum = ValueTypeEnum.Value_Integer, Optional ByVal isReadOnly As Boolean = False)
        m_ColumnName = columnName
        ' The alternate name starts out equal to the column name until a caller sets it.
        m_AlternateColumnName = columnName
        m_ValueType = valueType
        m_IsReadOnly = isReadOnly
    End Sub

    Public Sub AddComboValue(ByVal value As Double, Optional ByVal description As String = "")
        m_ComboValueList.Add(New clsNDComboValue(value, description))
    End Sub

    Public Function DescriptionForValue(ByVal value As Double) As String
        Dim description As String = ""
        ' Comparison uses exact Double equality, and the first match wins when values repeat; no
        ' match leaves the empty string.
        For Each thisCV As clsNDComboValue In m_ComboValueList
            If thisCV.Value_Double = value Then
                description = thisCV.Description
                Exit For
            End If
        Next

        Return description
    End Function

    Public Property AlternateColumnName() As String
        Get
            Return m_AlternateColumnName
        End Get
        Set(ByVal Value As String)
            m_AlternateColumnName = Value
        End Set
    End Property

    Public ReadOnly Property ColumnName() As String
        Get
            Return m_ColumnName
        End Get
    End Property

    Public ReadOnly Property ComboValueList() As List(Of clsNDComboValue)
        Get
            Return m_ComboValueList
        End Get
    End Property

    Public ReadOnly Property DisplayMemberName() As String
        Get
            Return "Description"
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean
        Get
            Return m_IsReadOnly
        End Get
    End Property

    Public ReadOnly Property ValueMemberName() As String
        Get
            ' Each returned name must match a property name on clsNDComboValue, because the combo
            ' box binds by name; for example, Value_String binds to Value_String.
            Select Case m_ValueType
                Case ValueTypeEnum.Value_Double
                    Return "Value_Double"
                Case ValueTypeEnum.Value_Integer
                    Return "Value_Integer"
                Case ValueTypeEnum.Value_String
                    Return "Value_String"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns False only when no combo box is given; otherwise it returns True even if the old
    ''' selection could not be restored.
    ''' </summary>
    Public Function InitializeComboBox(ByRef comboBox As ComboBox) As Boolean
        Dim initializedComboBox As Boolean = True

        If Not comboBox Is Nothing Then
            ' Grab selected value
            Dim selectedValue = comboBox.SelectedValue

            ' Display and value members are set before the data source so that the new binding
            ' uses them.
            comboBox.DisplayMember = Me.DisplayMemberName
            comboBox.ValueMember = Me.ValueMemberName

            comboBox.DataSource = Me.ComboValueList

            ' Restoring the saved selection can fail, and that failure is ignored, so the box
            ' keeps whatever selection the rebinding produced.
            Try
                ' Attempt to reset selection
                comboBox.SelectedValue = selectedValue
            Catch ex As Exception
                ' Ignore failure
            End Try
        Else
            initializedComboBox = False
        End If

        Return initializedComboBox
    End Function

End Class
