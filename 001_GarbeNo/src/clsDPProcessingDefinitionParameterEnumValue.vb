Option Explicit On
Option Strict On

Partial Friend Class clsDPProcessingDefinitionParameterEnumValue
  Inherits clsDPObject


  ''' <summary>
  ''' Identifies which enumerated parameter a value belongs to. None (0) is the state after Clear.
  ''' </summary>
  Public Enum EnumeratorEnum As Integer
    None = 0
    CSW_OutputAxon = 1
    CSW_LearningRule = 2
    DefaultPriority = 3
  End Enum

  Public Const Storage_TableNameConst As String = "ProcessingDefinitionParameterEnumValues"

  ''' <summary>
  ''' Holds which enumerated parameter this row belongs to; both the parameterless constructor and
  ''' Clear leave it at None (0).
  ''' </summary>
  Protected m_EnumeratorID As EnumeratorEnum
  Protected m_Description As String
  Protected m_Value As Double

  ''' <summary>
  ''' Key strings whose text matches the three field names without their prefix, one per stored
  ''' value.
  ''' </summary>
  Public Const s_EnumeratorID As String = "EnumeratorID"
  Public Const s_Description As String = "Description"
  Public Const s_Value As String = "Value"

  ''' <summary>
  ''' Leaves the enumerator at None and the value at 0, but the description at Nothing rather than
  ''' the empty string that Clear sets.
  ''' </summary>
  Public Sub New()
    MyBase.New(False)
  End Sub

  Public Sub New(enumeratorID As EnumeratorEnum, value As Double,
                 description As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
    ' Stores the three arguments exactly as given, without checking them, and sets the description
    ' directly rather than through SetDescription.
    MyBase.New(False)

    Me.m_EnumeratorID = enumeratorID
    Me.m_Description = description
    Me.m_Value = value
  End Sub

  Public Overrides Function Clear() As Boolean
    ' Runs the base-class clear first and returns only its result; the fields below are reset even
    ' when that call reports failure.
    Dim success As Boolean = Clear_Object()

    m_EnumeratorID = EnumeratorEnum.None
    m_Description = ""
    m_Value = 0

    Return success
  End Function

  Public Overrides ReadOnly Property Object_ClassID() As ObjectClassIDEnum
    Get
      Return ObjectClassIDEnum.ProcessingDefinitionParameterEnumValue
    End Get
  End Property

  Public Const Object_ClassNameConst As String = "clsDPProcessingDefinitionParameterEnumValue"
  Public Overrides ReadOnly Property Object_ClassName() As String
    Get
      Return Object_ClassNameConst
    End Get
  End Property


  Public Const Object_ClassFriendlyNameConst As String = "Processing Definition Parameter Enum Value"
  Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
    Get
      Return Object_ClassFriendlyNameConst
    End Get
  End Property

  Public Overloads Overrides ReadOnly Property Object_MessageSourceText(Optional useShortName As Boolean = False, Optional includeTypeForEmail As Boolean = False, Optional includeParents As Boolean = False) As String
    Get
      ' Built only from the description, so with includeTypeForEmail a description of "Step" gives
      ' "Enum: Step", and a Nothing description gives just "Enum: ".
      Dim sourceText As String = Me.m_Description

      If includeTypeForEmail Then
        sourceText = "Enum: " & sourceText
      End If

      Return sourceText
    End Get
  End Property

  Public Overrides ReadOnly Property ReportString As String
    Get
      Return m_Description
    End Get
  End Property

  Public ReadOnly Property Description() As String
    Get
      Return m_Description
    End Get
  End Property

  ''' <summary>
  ''' Assigns only when the text differs, and returns True in every case.
  ''' </summary>
  Public Function SetDescription(value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean = True

    ' VB string comparison treats Nothing and "" as equal, so assigning "" to a Nothing
    ' description leaves it Nothing.
    If value <> Me.m_Description Then
      m_Description = value
    End If

    Return success
  End Function


  ''' <summary>
  ''' Exposed as Integer. CType does not check the number, so any integer is stored, even one with
  ''' no named EnumeratorEnum member.
  ''' </summary>
  Public Property EnumeratorID() As Integer
    Get
      ' Returns the underlying number, so DefaultPriority reads back as 3.
      Return CInt(m_EnumeratorID)
    End Get
    Set(value As Integer)
      m_EnumeratorID = CType(value, EnumeratorEnum)
    End Set
  End Property

  Public Property Value() As Double
    Get
      Return m_Value
    End Get
    Set(value As Double)
      ' Any Double is kept as given, including zero, negatives and NaN.
      m_Value = value
    End Set
  End Property

End Class
