' Describes one tunable parameter of a processing definition: its names, parameter type,
' optimization role, current value, bounds and step. Shared arrays indexed by ParameterEnum supply
' the default names, initial value and bounds, which the ParameterEnum constructor copies in; the
' other constructor takes them directly. A bound can be stored as an offset that MinimumValue and
' MaximumValue add to a caller-supplied input count when read. Clear resets every field, and
' IsEquivalentTo compares the descriptive fields.
Option Explicit On
Option Strict On

Partial Friend Class clsDPProcessingDefinitionParameter
  Inherits clsDPObject

  ''' <summary>
  ''' Members 0 to 4 index NeuralLearningRuleEnumString_Brief and _Long, and
  ''' NumberOfNeuralLearningRules evaluates to 5, the length of both arrays; Unset (-1) is not a
  ''' valid index into either.
  ''' </summary>
  Public Enum NeuralLearningRuleEnum As Integer
    Unset = -1
    LevenbergMarquardt = 0
    ResilentBackpropagation = 1
    ConjugateGradient = 2
    Momentum_Batch = 3
    Momentum_Online = 4
    NumberOfNeuralLearningRules
  End Enum
  ''' <summary>
  ''' Entries follow enum order, so index 1 (ResilentBackpropagation) gives "RPROP" here and its
  ''' spelled-out form in the long array.
  ''' </summary>
  Public Shared NeuralLearningRuleEnumString_Brief() As String = {"LM", "RPROP", "CG", "MOM_B", "MOM_O"}
  Public Shared NeuralLearningRuleEnumString_Long() As String = {"LM (Levenberg-Marquardt)", "RPROP (Resilent Backpropagation)", "CG (Conjugate Gradient)", "MOM_B (Momentum - Batch)", "MOM_O (Momentum - Online)"}

  ''' <summary>
  ''' Members 0 to 2 index NeuralOutputFunctionEnumString, and NumberOfNeuralOutputFunctions
  ''' evaluates to 3, the array length.
  ''' </summary>
  Public Enum NeuralOutputFunctionEnum As Integer
    Unset = -1
    Bias = 0
    TanH = 1
    LogisticRegressionSigmoid = 2
    NumberOfNeuralOutputFunctions
  End Enum
  Public Shared NeuralOutputFunctionEnumString() As String = {"Bias", "TanH", "LogReg"}

  Public Enum OptimizationTypeEnum As Integer
    OptimizableValue = 0 ' Parameter is optimizable
    OptimizableValue_AutoInitialized = 1  ' Parameter is optimizable, but its value is determined by other already optimized values.
    InternalStaticValue = 2
    InitializationValue = 3
    ModifiableStaticValue = 4
  End Enum

  Public Enum ParameterTypeEnum As Integer
    Unset = 0
    Numeric_Integer = 1 'Standard integer value (can be optimized or not)
    Numeric_Double = 2  'Standard double value (can be optimized or not)
    Numeric_EnumValue = 3  'Standard integer with a list of possible enumerated values
  End Enum

  ''' <summary>
  ''' Members 0 to 4 index the three arrays below, so Unused shows as "Exclude" and scores 0.0,
  ''' while Low scores 0.8.
  ''' </summary>
  Public Enum ProcessingPriorityEnum As Integer
    Unused = 0
    Low = 1
    Regular = 2
    High = 3
    Mandatory = 4
    NumberOfPriorties
  End Enum
  Public Shared ProcessingPriorityEnumString() As String = {"Exclude", "Low", "Regular", "High", "Mandatory"}
  ''' <summary>
  ''' Regular has an empty prefix, so only non-regular priorities are marked in descriptive text.
  ''' </summary>
  Public Shared ProcessingPriorityEnumDescriptionString() As String = {"(Exclude) ", "(Low) ", "", "(High) ", "(Mandatory) "}
  Public Shared ProcessingPriorityEnumScoreMultiplier() As Double = {0.0, 0.8, 0.9, 1.0, 1.0}

  Public Const PARM_PNN_SVM_MAX_WEIGHTS As Long = 100000
  Public Const PARM_LM_MAX_WEIGHTS As Long = 50
  Public Const PARM_LM_MIN_WEIGHTS_ACCELERATOR As Long = 50
  Public Const PARM_LM_MAX_WEIGHTS_ACCELERATOR_UPPERLIMIT As Long = 2000
  Public Const PARM_LM_MAX_WEIGHTS_ACCELERATOR_DEFAULT As Long = 500
  Public Const PARM_MAX_EPOCH_MULTIPLIER_FINAL As Long = 2
  ''' <summary>
  ''' Also serves as the lower bound of the SVMStepSize entry (index 14) in
  ''' ParameterEnum_MinimumValue.
  ''' </summary>
  Public Const ONLINE_LEARNING_STEPSIZE_RATIO As Double = 0.01

  ''' <summary>
  ''' Members run from 0 to 18 and index the five parallel arrays that follow; a new member needs an
  ''' entry at the same position in every array, or the ParameterEnum constructor reads the wrong
  ''' element or throws IndexOutOfRangeException.
  ''' </summary>
  Public Enum ParameterEnum As Integer
    Priority = 0
    LearningRule
    MaximumEpochs
    MaximumEpochsWithoutImprovement
    MomentumStepSize_Prefix
    NumberOfProjectionOutputs
    NumberOfPES_Count
    NumberOfPES_Prefix
    NumberOfTaps_Count
    NumberOfTaps_Prefix
    OutputFunction
    PNNSmoothing
    PNNTypicalSmoothing
    SamplesToWeightsRatio
    SVMStepSize
    TargetValue
    TargetOffset
    TemporalDelay
    TemporalWindow
  End Enum
  Public Shared ParameterEnum_BriefName() As String = {"Priority", "Learn", "MaxEpochs", "MaxNoImp", "MomStep#", "Outputs", "PEGroups", "PEs#", "TapGroups", "Taps#", "OutFunc", "PNNSmoothing", "PNNTypical", "STWRatio", "SVMStep", "Val", "Off", "Lag", "Size"}
  Public Shared ParameterEnum_FullName() As String = {"Priority", "Learning Rule", "Maximum Number of Epochs", "Maximum Epochs without Improvement", "Momentum Step Size #", "Number of Projection Outputs",
                                                       "Number of Groups of PEs", "PEs in Group #", "Number of Groups of Taps", "Taps in Group #", "Output Function", "PNN Smoothing", "PNN Typical Smoothing",
                                                       "Initial Samples-To-Weights Ratio", "SVM Step Size", "Value", "Offset", "Lag Size", "Window Size"}

  ''' <summary>
  ''' Example: LearningRule (index 1) starts at 1, ResilentBackpropagation, with bounds 0 to 4
  ''' covering every learning rule.
  ''' </summary>
  Public Shared ParameterEnum_InitialValue() As Double = {2, 1, 500, 50, 1, 0, 0, 3, 0, 5, 0, 0, 0.1, 0.0, 0.1, 0.0, 0, 1, 10}
  Public Shared ParameterEnum_MinimumValue() As Double = {0, 0, 1, 1, 0.0001, 1, 0, 3, 0, 1, 0, 0.0001, 0.0001, 0.0, ONLINE_LEARNING_STEPSIZE_RATIO, Double.MinValue, 0, 1, 2}
  Public Shared ParameterEnum_MaximumValue() As Double = {3, 4, Integer.MaxValue, Integer.MaxValue, 1, -1, 0, 1000, 0, 1000, 2, 1, 1, 1000, 1, Double.MaxValue, Double.MaxValue, Integer.MaxValue, Integer.MaxValue}

  ''' <summary>
  ''' Normal bounds are returned as stored; OffsetFromNumberOfInputs bounds have the caller's input
  ''' count added when read.
  ''' </summary>
  Public Enum ValueTypeEnum As Integer
    Normal = 0
    OffsetFromNumberOfInputs = 1
  End Enum


  Protected m_BriefName As String
  Protected m_FullName As String
  Protected m_ProcessingDefinitionID As Integer
  Protected m_ParameterType As ParameterTypeEnum
  Protected m_OptimizationType As OptimizationTypeEnum
  Protected m_Value As Double
  Protected m_MinimumValue As Double
  Protected m_MaximumValue As Double
  Protected m_MinimumValueType As ValueTypeEnum
  Protected m_MaximumValueType As ValueTypeEnum
  Protected m_ValueStep As Double
  ''' <summary>
  ''' Defaults to EnumeratorEnum.None in both constructors unless the caller passes one.
  ''' </summary>
  Protected m_EnumeratorID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum
  ''' <summary>
  ''' Neither constructor fills this list and Clear sets it to Nothing, so EnumValues can return
  ''' Nothing.
  ''' </summary>
  Protected m_EnumValues As List(Of clsDPProcessingDefinitionParameterEnumValue)

  Public Const s_OwnerProcessingDefinitionID As String = "OwnerProcessingDefinitionID"
  Public Const s_BriefName As String = "BriefName"
  Public Const s_FullName As String = "FullName"
  Public Const s_ProcessingDefinitionID As String = "ProcessingDefinitionID"
  Public Const s_OptimizationType As String = "OptimizationType"
  Public Const s_ParameterType As String = "ParameterType"
  Public Const s_Value As String = "Value"
  Public Const s_MinimumValue As String = "MinimumValue"
  Public Const s_MaximumValue As String = "MaximumValue"
  Public Const s_MinimumValueType As String = "MinimumValueType"
  Public Const s_MaximumValueType As String = "MaximumValueType"
  Public Const s_ValueStep As String = "ValueStep"
  Public Const s_EnumeratorID As String = "EnumeratorID"


  ''' <summary>
  ''' Fields keep their .NET defaults here, so ParameterType is Unset (0); Clear sets Numeric_Double
  ''' instead.
  ''' </summary>
  Public Sub New()
    MyBase.New(False)
  End Sub

  ''' <summary>
  ''' Values are stored as given, with no check that the value lies between the bounds or that the
  ''' step is positive.
  ''' </summary>
  Public Sub New(briefName As String, fullName As String, parmType As ParameterTypeEnum,
                 optType As OptimizationTypeEnum, defaultValue As Double, minValue As Double, maxValue As Double, Optional valueStep As Double = 0,
                 Optional minValueType As ValueTypeEnum = ValueTypeEnum.Normal, Optional maxValueType As ValueTypeEnum = ValueTypeEnum.Normal,
                 Optional enumID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum = clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None)
    MyBase.New(False)

    m_BriefName = briefName
    m_FullName = fullName
    m_ParameterType = parmType
    m_OptimizationType = optType
    m_Value = defaultValue
    m_ValueStep = valueStep
    m_MinimumValue = minValue
    m_MinimumValueType = minValueType
    m_MaximumValue = maxValue
    m_MaximumValueType = maxValueType
    m_EnumeratorID = enumID
  End Sub

  ''' <summary>
  ''' Names, initial value and bounds are looked up at the parameter's index, while type,
  ''' optimization role, step, bound types and enumerator come from the caller. Example:
  ''' TemporalWindow (18) gives "Size" / "Window Size", value 10, minimum 2, maximum
  ''' Integer.MaxValue.
  ''' </summary>
  Public Sub New(parameter As ParameterEnum, parmType As ParameterTypeEnum,
                 optType As OptimizationTypeEnum, Optional valueStep As Double = 0, Optional minValueType As ValueTypeEnum = ValueTypeEnum.Normal,
                 Optional maxValueType As ValueTypeEnum = ValueTypeEnum.Normal, Optional enumID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum = clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None)
    MyBase.New(False)

    m_BriefName = ParameterEnum_BriefName(parameter)
    m_FullName = ParameterEnum_FullName(parameter)
    m_ParameterType = parmType
    m_OptimizationType = optType
    m_Value = ParameterEnum_InitialValue(parameter)
    m_ValueStep = valueStep
    m_MinimumValue = ParameterEnum_MinimumValue(parameter)
    m_MinimumValueType = minValueType
    m_MaximumValue = ParameterEnum_MaximumValue(parameter)
    m_MaximumValueType = maxValueType
    m_EnumeratorID = enumID
  End Sub

  Public Const Storage_TableNameConst As String = "ProcessingDefinitionParameters"

  ''' <summary>
  ''' Fields are reset whatever Clear_Object returns, and that result is passed back. ParameterType
  ''' becomes Numeric_Double, not Unset.
  ''' </summary>
  Public Overrides Function Clear() As Boolean
    Dim success As Boolean = Clear_Object()

    m_BriefName = ""
    m_FullName = ""
    m_ProcessingDefinitionID = 0
    m_ParameterType = ParameterTypeEnum.Numeric_Double
    m_OptimizationType = OptimizationTypeEnum.OptimizableValue
    m_Value = 0
    m_MinimumValue = 0
    m_MaximumValue = 0
    m_ValueStep = 0
    m_MinimumValueType = ValueTypeEnum.Normal
    m_MaximumValueType = ValueTypeEnum.Normal
    m_EnumeratorID = clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None
    m_EnumValues = Nothing

    Return success
  End Function


  ''' <summary>
  ''' Eleven fields are compared; ProcessingDefinitionID, EnumValues and base-class state are left
  ''' out, so the same parameter attached to two definitions compares as equivalent. Doubles are
  ''' compared exactly, so 0.1 + 0.2 does not match 0.3. Strings use VB comparison, where Nothing
  ''' equals "". Passing Nothing throws NullReferenceException.
  ''' </summary>
  Public Function IsEquivalentTo(parm As clsDPProcessingDefinitionParameter) As Boolean
    If m_BriefName <> parm.m_BriefName OrElse
       m_FullName <> parm.m_FullName OrElse
       m_ParameterType <> parm.m_ParameterType OrElse
       m_OptimizationType <> parm.m_OptimizationType OrElse
       m_Value <> parm.m_Value OrElse
       m_MinimumValue <> parm.m_MinimumValue OrElse
       m_MaximumValue <> parm.m_MaximumValue OrElse
       m_ValueStep <> parm.m_ValueStep OrElse
       m_MinimumValueType <> parm.m_MinimumValueType OrElse
       m_MaximumValueType <> parm.m_MaximumValueType OrElse
       m_EnumeratorID <> parm.m_EnumeratorID Then
      Return False
    End If

    Return True
  End Function


  Public Overrides ReadOnly Property Object_ClassID() As ObjectClassIDEnum
    Get
      Return ObjectClassIDEnum.ProcessingDefinitionParameter
    End Get
  End Property


  Public Const Object_ClassNameConst As String = "clsDPProcessingDefinitionParameter"
  Public Overrides ReadOnly Property Object_ClassName() As String
    Get
      Return Object_ClassNameConst
    End Get
  End Property


  Public Const Object_ClassFriendlyNameConst As String = "Processing Definition Parameter"
  Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
    Get
      Return Object_ClassFriendlyNameConst
    End Get
  End Property

  ''' <summary>
  ''' Only includeTypeForEmail changes the result; the other flags are ignored. Example: "Learn"
  ''' becomes "Parm: Learn".
  ''' </summary>
  Public Overloads Overrides ReadOnly Property Object_MessageSourceText(Optional useShortName As Boolean = False, Optional includeTypeForEmail As Boolean = False, Optional includeParents As Boolean = False) As String
    Get
      Dim sourceText As String = Me.m_BriefName

      If includeTypeForEmail Then
        sourceText = "Parm: " & sourceText
      End If

      Return sourceText
    End Get
  End Property

  Public Overrides ReadOnly Property ReportString As String
    Get
      Return m_BriefName
    End Get
  End Property

  Public ReadOnly Property BriefName As String
    Get
      Return m_BriefName
    End Get
  End Property

  Public ReadOnly Property EnumeratorID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum
    Get
      Return m_EnumeratorID
    End Get
  End Property

  Public ReadOnly Property EnumValues() As List(Of clsDPProcessingDefinitionParameterEnumValue)
    Get
      Return m_EnumValues
    End Get
  End Property

  Public ReadOnly Property FullName() As String
    Get
      Return m_FullName
    End Get
  End Property

  ''' <summary>
  ''' For an offset bound the stored value is added to numInputs. Example: a stored 0 with 12 inputs
  ''' gives 12, and with Normal the 12 is ignored. The default numInputs of 0 returns the stored
  ''' value unchanged.
  ''' </summary>
  Public ReadOnly Property MaximumValue(Optional ByVal numInputs As Integer = 0) As Double
    Get
      Dim tRetVal As Double = m_MaximumValue

      If m_MaximumValueType = ValueTypeEnum.OffsetFromNumberOfInputs Then
        tRetVal += numInputs
      End If

      Return tRetVal
    End Get
  End Property

  Public ReadOnly Property MaximumValueType() As ValueTypeEnum
    Get
      Return m_MaximumValueType
    End Get
  End Property

  ''' <summary>
  ''' Works like MaximumValue: with OffsetFromNumberOfInputs, a stored minimum of -2 and 10 inputs
  ''' gives 8.
  ''' </summary>
  Public ReadOnly Property MinimumValue(Optional ByVal numInputs As Integer = 0) As Double
    Get
      Dim tRetVal As Double = m_MinimumValue

      If m_MinimumValueType = ValueTypeEnum.OffsetFromNumberOfInputs Then
        tRetVal += numInputs
      End If

      Return tRetVal
    End Get
  End Property

  Public ReadOnly Property MinimumValueType() As ValueTypeEnum
    Get
      Return m_MinimumValueType
    End Get
  End Property

  Public ReadOnly Property OptimizationType() As OptimizationTypeEnum
    Get
      Return m_OptimizationType
    End Get
  End Property

  Public ReadOnly Property ParameterType() As ParameterTypeEnum
    Get
      Return m_ParameterType
    End Get
  End Property

  ''' <summary>
  ''' Exposed as Long over an Integer field, so the setter's CInt throws OverflowException for
  ''' values outside the Integer range.
  ''' </summary>
  Public Property ProcessingDefinitionID() As Long
    Get
      Return m_ProcessingDefinitionID
    End Get
    Set(value As Long)
      m_ProcessingDefinitionID = CInt(value)
    End Set
  End Property

  ''' <summary>
  ''' The setter does not clamp to MinimumValue or MaximumValue and does not round to ValueStep.
  ''' </summary>
  Public Property Value() As Double
    Get
      Return m_Value
    End Get
    Set(value As Double)
      m_Value = value
    End Set
  End Property

  ''' <summary>
  ''' Is 0 unless a constructor was given a step, and Clear also resets it to 0.
  ''' </summary>
  Public ReadOnly Property ValueStep() As Double
    Get
      Return m_ValueStep
    End Get
  End Property

End Class
