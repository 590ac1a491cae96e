' Describes one tunable setting of a processing definition, such as a neural learning rule, an
' epoch limit or a priority, and persists it as a row of the ProcessingDefinitionParameters table.
' An instance can be built from explicit values, from the parallel lookup tables indexed by
' ParameterEnum, from a database row through Storage_Reload, or from another instance through
' Copy. InitializeListItemParameterStub must run before VerifyListItemParameters. The first builds
' an in-memory list of list-item parameter variations. The second reconciles that list against the
' rows already stored for one list item, updating, adding or deleting rows as needed. Enumerated
' choices for a parameter are loaded lazily through EnumValues and dropped again by
' ReleaseResources or Clear.
Imports System.Collections.Generic

Friend Class clsDPProcessingDefinitionParameter
   Inherits clsDPObject


#Region "Class Constants"
   Public Const Object_ClassNameConst As String = "clsDPProcessingDefinitionParameter"
   Public Const Object_ClassFriendlyNameConst As String = "Processing Definition Parameter"


   ''' <summary>
   ''' Shared by the Storage_TableName override and the query builders, but both query strings also
   ''' spell the table name literally, so a rename has to touch all of them.
   ''' </summary>
   Public Const Storage_TableNameConst As String = "ProcessingDefinitionParameters"


#End Region

#Region "Enumerator"

   ''' <summary>
   ''' The order of these members indexes the parallel arrays ParameterEnum_BriefName, _FullName,
   ''' _InitialValue, _MinimumValue and _MaximumValue. Each array holds 26 entries. Adding or moving
   ''' a member requires a matching entry at the same position in all five arrays.
   ''' </summary>
   Public Enum ParameterEnum
      Priority ' priority
      LearningRule ' learning rule - NN
      MaximumEpochs ' max. epochs - NN
      MaximumEpochsWithoutImprovement ' max. epochs w/o improvement - NN
      MomentumStepSize_Prefix ' momentum step size
      NumberOfProjectionOutputs ' number of projection outputs - projection
      NumberOfPES_Count ' number of groups of PEs - project or NN
      NumberOfPES_Prefix ' PEs in group
      NumberOfTaps_Count ' number of groups of taps - projection
      NumberOfTaps_Prefix ' taps in group - projection
      OutputFunction
      PNNSmoothing
      PNNTypicalSmoothing
      SamplesToWeightsRatio
      SVMStepSize
      TargetValue ' target value - (simple, maybe project)
      TargetOffset ' target offset
      TemporalDelay ' lag size
      TemporalWindow ' window size
      RidgeRegressionParamA ' ridge regression parameter A - function
      RidgeRegressionParamB ' ridge regression parameter B - function
      RidgeRegressionWeight ' ridge regression weight #
      BiasWeight ' bias weight #
      RadBasFuncWgtFactor ' radial basis function initial weight factor
      ProportionOfNumberOfEstimatedParameters_SmoothingParameters_PCA
      ProportionOfNumberOfEstimatedParameters_SmoothingParameters_Temporal
   End Enum

   ''' <summary>
   ''' Values 0 to 4 index NeuralLearningRuleEnumString_Brief and _Long. Unset (-1) has no entry
   ''' there, and NumberOfNeuralLearningRules equals the count of real rules.
   ''' </summary>
   Public Enum NeuralLearningRuleEnum
      Unset = -1
      LevenbergMarquardt = 0
      ResilentBackpropagation = 1
      ConjugateGradient = 2
      Momentum_Batch = 3
      Momentum_Online = 4

      NumberOfNeuralLearningRules = 5
   End Enum

   ''' <summary>
   ''' Values 0 to 2 index NeuralOutputFunctionEnumString. The OutputFunction table maximum of 2 is
   ''' LogisticRegressionSigmoid, the last real function.
   ''' </summary>
   Public Enum NeuralOutputFunctionEnum
      Unset = -1
      Bias = 0
      TanH = 1
      LogisticRegressionSigmoid = 2

      NumberOfNeuralOutputFunctions = 3
   End Enum

   ''' <summary>
   ''' Members carry implicit values 0 to 4, which Storage_Write_ClassSpecific writes as integers
   ''' into the OptimizationType column. Inserting or reordering members changes how existing stored
   ''' rows read back.
   ''' </summary>
   Public Enum OptimizationTypeEnum
      OptimizableValue ' this is a regular parm that will optimize an model during processing
      OptimizableValue_AutoInitialized ' optimizable value that can probably be initialized automatically from the data
      InternalStaticValue  ' Classifier classification threshold
      InitializationValue  ' initialization value
      ModifiableStaticValue ' for number of projection outputs if too many, dimension size if too many, ... ones that are static by default but can be modified (and optimized over a range if desired) by the user
   End Enum

   ''' <summary>
   ''' Stored as an integer in the ParameterType column. Note that Clear resets to Numeric_Double,
   ''' not to Unset.
   ''' </summary>
   Public Enum ParameterTypeEnum
      Unset = 0
      Numeric_Integer = 1
      Numeric_Double = 2
      Numeric_EnumValue = 3
   End Enum


   ''' <summary>
   ''' Values 0 to 4 index ProcessingPriorityEnumString, ProcessingPriorityEnumDescriptionString and
   ''' ProcessingPriorityEnumScoreMultiplier, and NumberOfPriorties bounds the loop in
   ''' ComboColumnForProcessingPriority. The Priority table range of 0 to 3 stops at High, so
   ''' Mandatory lies outside the default maximum.
   ''' </summary>
   Public Enum ProcessingPriorityEnum
      Unused = 0
      Low = 1
      Regular = 2
      High = 3
      Mandatory = 4

      NumberOfPriorties = 5
   End Enum


   ''' <summary>
   ''' Chooses how MinimumValue and MaximumValue read their stored bounds. Normal returns the stored
   ''' number; OffsetFromNumberOfInputs adds the caller's input count to it.
   ''' </summary>
   Public Enum ValueTypeEnum
      Normal = 0
      OffsetFromNumberOfInputs = 1
   End Enum

   ''' <summary>
   ''' Weight-count thresholds passed as condition values in InitializeListItemParameterStub: 100000
   ''' for the PNN and SVM conditions, 500 for the Weights_Max condition on LearningRule, and 50 and
   ''' 2000 for the Weights_Min conditions on Priority.
   ''' </summary>
   Public Const PARM_PNN_SVM_MAX_WEIGHTS As Long = 100000
   Public Const PARM_LM_MAX_WEIGHTS As Long = 50
   Public Const PARM_LM_MIN_WEIGHTS_ACCELERATOR As Long = 50
   Public Const PARM_LM_MAX_WEIGHTS_ACCELERATOR_UPPERLIMIT As Long = 2000
   Public Const PARM_LM_MAX_WEIGHTS_ACCELERATOR_DEFAULT As Long = 500
   ''' <summary>
   ''' MaximumEpochs and MaximumEpochsWithoutImprovement get a project-processing variation at this
   ''' multiple of their current value.
   ''' </summary>
   Public Const PARM_MAX_EPOCH_MULTIPLIER_FINAL As Long = 2

   ''' <summary>
   ''' Also serves as the lower bound of SVMStepSize in ParameterEnum_MinimumValue, giving that
   ''' entry a minimum of 0.01.
   ''' </summary>
   Public Const ONLINE_LEARNING_STEPSIZE_RATIO As Double = 0.01

#End Region

   ''' <summary>
   ''' Positions 0 to 4 follow NeuralLearningRuleEnum values, so a lookup must use a real rule;
   ''' indexing with Unset (-1) raises IndexOutOfRangeException.
   ''' </summary>
   Public Shared NeuralLearningRuleEnumString_Brief() As String = {"LM", "RPROP", "CG", "MOM_B", "MOM_O"}
   Public Shared NeuralLearningRuleEnumString_Long() As String = {"LM (Levenberg-Marquardt)", "RPROP (Resilent Backpropagation)", "CG (Conjugate Gradient)", "MOM_B (Momentum - Batch)", "MOM_O (Momentum - Online)"}
   Public Shared NeuralOutputFunctionEnumString() As String = {"Bias", "TanH", "LogReg"}
   ''' <summary>
   ''' Brief names double as identifiers. InitializeListItemParameterStub picks its special cases by
   ''' comparing m_BriefName with entries of this array, so renaming an entry changes which
   ''' parameters receive extra variations.
   ''' </summary>
   Public Shared ParameterEnum_BriefName() As String = {"Priority", "Learn", "MaxEpochs", "MaxNoImp", "MomStep#", "Outputs", "PEGroups", "PEs#", "TapGroups", "Taps#", "OutFunc", "PNNSmoothing", "PNNTypical", "STWRatio", "SVMStep", "Val", "Off", "Lag", "Size", "RRParamA", "RRParamB", "RRWeight#", "BiasWeight#", "RBFWeightFactor", "SmoothPropPCA", "SmoothPropTemporal"}

   ''' <summary>
   ''' The TargetValue entry uses s_Value, which is also the database column name for the value, so
   ''' changing that constant changes both this label and the column.
   ''' </summary>
   Public Shared ParameterEnum_FullName() As String = {"Priority", "Learning Rule", "Maximum Number of Epochs", "Maximum Epochs without Improvement", "Momentum Step Size #", "Number of Projection Outputs", "Number of Groups of PEs", "PEs in Group #", "Number of Groups of Taps", "Taps in Group #", "Output Function", "PNN Smoothing", "PNN Typical Smoothing", "Initial Samples-To-Weights Ratio", "SVM Step Size", s_Value, "Offset", "Lag Size", "Window Size", "Ridge Regression Parameter A", "Ridge Regression Parameter B", "Ridge Regression Weight #", "Bias Weight #", "Radial Basis Function Weight Factor", "Smoothing Parameters Proportion (PCA)", "Smoothing Parameters Proportion (Temporal)"}
   ''' <summary>
   ''' Defaults copied into m_Value by the ParameterEnum constructor. For example, Priority starts
   ''' at 2 (Regular) and LearningRule at 1 (ResilentBackpropagation).
   ''' </summary>
   Public Shared ParameterEnum_InitialValue() As Double = {2, 1, 500, 50, 1, 0, 0, 3, 0, 5, 0, 0, 0.1, 0, 0.1, 0, 0, 1, 10, 0, 0, 0, 0, 1, 0.5, 0.5}
   ''' <summary>
   ''' Double.MinValue leaves the lower end open for TargetValue, the three ridge regression entries
   ''' and BiasWeight.
   ''' </summary>
   Public Shared ParameterEnum_MinimumValue() As Double = {0, 0, 1, 1, 0.0001, 1, 0, 3, 0, 1, 0, 0.0001, 0.0001, 0, ONLINE_LEARNING_STEPSIZE_RATIO, Double.MinValue, 0, 1, 2, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, 0, 0, 0}
   ''' <summary>
   ''' Integer.MaxValue and Double.MaxValue leave the upper end open. LearningRule's maximum of 4 is
   ''' Momentum_Online, and OutputFunction's 2 is LogisticRegressionSigmoid. Entries are stored
   ''' as-is; only the offset mode in MaximumValue adjusts them when read.
   ''' </summary>
   Public Shared ParameterEnum_MaximumValue() As Double = {3, 4, Integer.MaxValue, Integer.MaxValue, 1, -1, 0, 1000, 0, 1000, 2, 1, 1, 1000, 1.0#, Double.MaxValue, Double.MaxValue, Integer.MaxValue, Integer.MaxValue, Double.MaxValue, Double.MaxValue, Double.MaxValue, Double.MaxValue, Double.MaxValue, 1, 1}


   ''' <summary>
   ''' Index 0 (Unused) is shown to users as Exclude.
   ''' </summary>
   Public Shared ProcessingPriorityEnumString() As String = {"Exclude", "Low", "Regular", "High", "Mandatory"}
   ''' <summary>
   ''' Regular maps to an empty prefix, so only the other priorities get a tag placed in front of
   ''' text.
   ''' </summary>
   Public Shared ProcessingPriorityEnumDescriptionString() As String = {"(Exclude) ", "(Low) ", "", "(High) ", "(Mandatory) "}
   ''' <summary>
   ''' Multipliers read by ScoreMultiplierForPriority: Exclude scores 0, Low 0.8, Regular 0.9, and
   ''' High and Mandatory 1.
   ''' </summary>
   Public Shared ProcessingPriorityEnumScoreMultiplier() As Double = {0, 0.8, 0.9, 1, 1}

#Region "Constructors"

   ''' <summary>
   ''' Sets no class field, so the names stay Nothing and the numbers zero until a reload or a copy
   ''' fills them.
   ''' </summary>
   Public Sub New()
      MyBase.New(False)
   End Sub

   ''' <summary>
   ''' Builds a parameter entirely from the arguments; only the step, the bound types and enumID are
   ''' optional. ProcessingDefinitionID stays 0 until it is set through its property.
   ''' </summary>
   Public Sub New(ByVal briefName As String, ByVal fullName As String, ByVal parmType As ParameterTypeEnum, ByVal optType As OptimizationTypeEnum, ByVal defaultValue As Double, ByVal minValue As Double, ByVal maxValue As Double, Optional ByVal valueStep As Double = 0.0#, Optional ByVal minValueType As ValueTypeEnum = ValueTypeEnum.Normal, Optional ByVal maxValueType As ValueTypeEnum = ValueTypeEnum.Normal, Optional ByVal enumID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum = clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None)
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
   ''' Reads the names, default value and bounds from the five ParameterEnum tables at the enum's
   ''' position; a value outside 0 to 25 raises IndexOutOfRangeException. Type, optimization type,
   ''' step and bound types still come from the caller.
   ''' </summary>
   Public Sub New(ByVal parameter As ParameterEnum, ByVal parmType As ParameterTypeEnum, ByVal optType As OptimizationTypeEnum, Optional ByVal valueStep As Double = 0.0#, Optional minValueType As ValueTypeEnum = ValueTypeEnum.Normal, Optional maxValueType As ValueTypeEnum = ValueTypeEnum.Normal, Optional enumID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum = clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None)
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

    ''' <summary>
    ''' Loads the fields from the current row of dataWrapper through the base class reload, passing
    ''' an empty error message.
    ''' </summary>
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)

        Storage_Reload(dataWrapper, "")
    End Sub

   ''' <summary>
   ''' Delegates to Copy, so the new instance goes through the semaphore and the StartCopy/EndCopy
   ''' pairing like any other copy.
   ''' </summary>
   Public Sub New(ByVal parm As clsDPProcessingDefinitionParameter, ByVal copyReason As CopyReasonEnum)
      MyBase.New(False)

      Copy(parm, copyReason)

   End Sub

#End Region

#Region "Destructors"

   ''' <summary>
   ''' Resets the base object first, then every class field, and drops the enum value list so that
   ''' EnumValues loads it again. The variation list built by InitializeListItemParameterStub is
   ''' left untouched.
   ''' </summary>
   Public Overrides Function Clear() As Boolean
      Dim success As Boolean = True

      success = success And Me.Clear_Object()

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
   ''' Copies the persisted fields and the enumerator ID while holding the object semaphore. If the
   ''' semaphore cannot be acquired, nothing is copied and False is returned. The cached enum values
   ''' and the variation list are not copied, so the target loads its enum values on first use.
   ''' </summary>
   Public Overloads Function Copy(ByVal parm As clsDPProcessingDefinitionParameter, ByVal copyReason As CopyReasonEnum) As Boolean
      Dim success As Boolean = True

      If m_Object_Semaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod(), "", False) = True Then
         Try

            ' Copy_EndCopy runs only after Copy_StartCopy has succeeded, which keeps the two calls
            ' paired.
            If Me.Copy_StartCopy(parm, copyReason) = True Then
               Try
                  '*** state vars
                  m_BriefName = parm.m_BriefName
                  m_FullName = parm.m_FullName
                  m_ProcessingDefinitionID = parm.m_ProcessingDefinitionID
                  m_ParameterType = parm.m_ParameterType
                  m_OptimizationType = parm.m_OptimizationType
                  m_Value = parm.m_Value
                  m_MinimumValue = parm.m_MinimumValue
                  m_MaximumValue = parm.m_MaximumValue
                  m_MinimumValueType = parm.m_MinimumValueType
                  m_MaximumValueType = parm.m_MaximumValueType
                  m_ValueStep = parm.m_ValueStep

                  '*** non state vars
                  m_EnumeratorID = parm.m_EnumeratorID

               Catch ex As Exception
                  success = False
               Finally
                  'MUST ALWAYS call Copy_EndCopy 
                  If Me.Copy_EndCopy(parm) = False Then
                     success = False
                  End If
               End Try
            End If

         Catch ex As Exception
            success = False
         Finally
            ' Released in Finally, so an exception anywhere after WaitOne still frees the
            ' semaphore.
            m_Object_Semaphore.Release()
         End Try
      Else
         success = False
      End If

      Return success
   End Function

   ''' <summary>
   ''' Releases base resources, then each loaded enum value. A failing value marks the result False
   ''' but the loop goes on. The list is then dropped, so a later EnumValues call loads it again.
   ''' </summary>
   Public Overrides Function ReleaseResources() As Boolean
      Dim success As Boolean = True

      success = success And MyBase.ReleaseResources()

      Try
         If m_EnumValues IsNot Nothing Then
            For Each bin In m_EnumValues
               If bin.ReleaseResources() = False Then
                  success = False
               End If
            Next
            m_EnumValues = Nothing
         End If

      Catch ex As Exception
         success = False
      End Try

      Return success
   End Function

#End Region

#Region "Equivalence Function"

   ''' <summary>
   ''' Compares names, types, value, bounds, step, bound types and enumerator ID. It ignores the
   ''' object ID and ProcessingDefinitionID, so parameters belonging to different definitions can
   ''' still be equivalent. Doubles are compared exactly, and passing Nothing raises
   ''' NullReferenceException on the first field access.
   ''' </summary>
   Public Function IsEquivalentTo(parm As clsDPProcessingDefinitionParameter) As Boolean

      If ((m_BriefName = parm.m_BriefName) = False) OrElse _
         ((m_FullName = parm.m_FullName) = False) OrElse _
         m_ParameterType <> parm.m_ParameterType OrElse _
         m_OptimizationType <> parm.m_OptimizationType OrElse _
         m_Value <> parm.m_Value OrElse _
         m_MinimumValue <> parm.m_MinimumValue OrElse _
         m_MaximumValue <> parm.m_MaximumValue OrElse _
         m_ValueStep <> parm.m_ValueStep OrElse _
         m_MinimumValueType <> parm.m_MinimumValueType OrElse _
         m_MaximumValueType <> parm.m_MaximumValueType OrElse _
         m_EnumeratorID <> parm.m_EnumeratorID Then
         Return False
      End If

      Return True
   End Function

#End Region

#Region "Properties"

   Public Overrides ReadOnly Property Object_ClassID() As ObjectClassIDEnum
      Get
         Return ObjectClassIDEnum.ProcessingDefinitionParameter
      End Get
   End Property

   Public Overrides ReadOnly Property Object_ClassName() As String
      Get
         Return Object_ClassNameConst
      End Get
   End Property

   Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
      Get
         Return Object_ClassFriendlyNameConst
      End Get
   End Property

   ''' <summary>
   ''' Only includeTypeForEmail changes the text; for example, the brief name Learn becomes "Parm:
   ''' Learn".
   ''' </summary>
   Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
      Get
         Dim text As String = m_BriefName
         If includeTypeForEmail = True Then text = "Parm: " & text

         Return text
      End Get
   End Property


   Public Overrides ReadOnly Property ReportString() As String
      Get
         Return m_BriefName
      End Get
   End Property

   Public ReadOnly Property BriefName As String
      Get
         Return m_BriefName
      End Get
   End Property

   Public ReadOnly Property EnumeratorID() As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum
      Get
         Return m_EnumeratorID
      End Get
   End Property


   ''' <summary>
   ''' Loads the list on first access through Storage_Load_EnumValues and returns the cached list
   ''' afterwards. Nothing comes back when the load failed, and also when the enumerator ID is not
   ''' positive and no list was ever set.
   ''' </summary>
   Public ReadOnly Property EnumValues(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProcessingDefinitionParameterEnumValue)
      Get
         If Storage_Load_EnumValues(connection) = True Then
            Return m_EnumValues
         Else
            Return Nothing
         End If
      End Get
   End Property

   Public ReadOnly Property FullName() As String
      Get
         Return m_FullName
      End Get
   End Property

   ''' <summary>
   ''' With OffsetFromNumberOfInputs the stored bound is relative: a stored 2 with numInputs 10
   ''' yields 12. In Normal mode numInputs is ignored, and the default of 0 returns the stored
   ''' number in either mode.
   ''' </summary>
   Public ReadOnly Property MaximumValue(Optional ByVal numInputs As Integer = 0) As Double
      Get
         Dim res As Double = m_MaximumValue
         If m_MaximumValueType = ValueTypeEnum.OffsetFromNumberOfInputs Then res += numInputs
         Return res
      End Get
   End Property

   Public ReadOnly Property MaximumValueType As ValueTypeEnum
      Get
         Return m_MaximumValueType
      End Get
   End Property

   ''' <summary>
   ''' Follows the same rule as MaximumValue: a stored 1 in offset mode with numInputs 8 yields 9.
   ''' </summary>
   Public ReadOnly Property MinimumValue(Optional ByVal numInputs As Integer = 0) As Double
      Get
         Dim res As Double = m_MinimumValue
         If m_MinimumValueType = ValueTypeEnum.OffsetFromNumberOfInputs Then res += numInputs
         Return res
      End Get
   End Property

   Public ReadOnly Property MinimumValueType As ValueTypeEnum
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
   ''' Links the parameter to its processing definition row. It is written to the
   ''' ProcessingDefinitionID column, which carries the index and the relationship verified further
   ''' down.
   ''' </summary>
   Public Property ProcessingDefinitionID() As Long
      Get
         Return m_ProcessingDefinitionID
      End Get
      Set(ByVal value As Long)
         m_ProcessingDefinitionID = value
      End Set
   End Property
   Protected m_ProcessingDefinitionID As Integer


   ''' <summary>
   ''' The setter stores the number as given; it does not compare it with MinimumValue or
   ''' MaximumValue.
   ''' </summary>
   Public Property Value() As Double
      Get
         Return m_Value
      End Get
      Set(ByVal value As Double)
         m_Value = value
      End Set
   End Property
   ''' <summary>
   ''' Serves both as the column name for m_Value and as the TargetValue full name in
   ''' ParameterEnum_FullName.
   ''' </summary>
   Public Const s_Value As String = "Value"

   Public ReadOnly Property ValueStep() As Double
      Get
         Return m_ValueStep
      End Get
   End Property

#End Region

#Region "Type Storage"

   Protected m_BriefName As String

   ''' <summary>
   ''' Column names shared by the table check, the reload and the write methods, so all three stay
   ''' in step when a name changes here.
   ''' </summary>
   Public Const s_OwnerProcessingDefinitionID As String = "OwnerProcessingDefinitionID"
   Public Const s_BriefName As String = "BriefName"
   Public Const s_FullName As String = "FullName"
   Public Const s_ProcessingDefinitionID As String = "ProcessingDefinitionID"
   Public Const s_OptimizationType As String = "OptimizationType"
   Public Const s_ParameterType As String = "ParameterType"

   Public Const s_MinimumValue As String = "MinimumValue"
   Public Const s_MaximumValue As String = "MaximumValue"
   Public Const s_MinimumValueType As String = "MinimumValueType"
   Public Const s_MaximumValueType As String = "MaximumValueType"
   Public Const s_ValueStep As String = "ValueStep"
   Public Const s_EnumeratorID As String = "EnumeratorID"

   Protected m_FullName As String
   Protected m_MinimumValue As Double
   Protected m_MaximumValue As Double
   Protected m_MinimumValueType As ValueTypeEnum
   Protected m_MaximumValueType As ValueTypeEnum
   Protected m_OptimizationType As OptimizationTypeEnum
   Protected m_ParameterType As ParameterTypeEnum
   Protected m_Value As Double
   Protected m_ValueStep As Double
   Protected m_EnumeratorID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum
   ''' <summary>
   ''' Built in memory by InitializeListItemParameterStub and read by VerifyListItemParameters. It
   ''' is not stored, copied or cleared along with the other fields.
   ''' </summary>
   Protected m_ListItemParameterVariations As List(Of clsDPProcessingListItemParameter)
   ''' <summary>
   ''' Cache filled lazily by Storage_Load_EnumValues. Nothing means it has not been loaded yet or
   ''' was dropped by Clear or ReleaseResources.
   ''' </summary>
   Protected m_EnumValues As List(Of clsDPProcessingDefinitionParameterEnumValue)

#End Region

#Region "Processing Parameter Functions"

   ''' <summary>
   ''' Rebuilds the variation list from scratch, so repeated calls never accumulate entries. Every
   ''' parameter gets a first variation with value 0 and no conditions. Further variations, each
   ''' with up to three condition/value pairs, are added only for neural definitions and only when
   ''' the brief name matches a case below. The function always returns True.
   ''' </summary>
   Public Function InitializeListItemParameterStub(ByVal def As clsDPProcessingDefinition) As Boolean
      Dim success As Boolean = True

      m_ListItemParameterVariations = New List(Of clsDPProcessingListItemParameter)

      Dim varIt As clsDPProcessingListItemParameter.VaryParameterPriorityEnum = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority
      ' OutputFunction's base variation is marked InternalStaticValue instead of the regular
      ' varying priority.
      If (m_BriefName = ParameterEnum_BriefName(ParameterEnum.OutputFunction)) Then varIt = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.InternalStaticValue

      m_ListItemParameterVariations.Add(New clsDPProcessingListItemParameter(Me, 0.0#, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, varIt))

      ' Non-neural definitions end up with only the base variation.
      If (def.IsNeuralProcessing = True) Then
         Select Case m_BriefName
            ' LearningRule gets a value-0 (LevenbergMarquardt) variation under
            ' AcceleratorAvailable 1 and Weights_Max 500, for every network type except PNN, SVM
            ' and MLP_0.
            Case ParameterEnum_BriefName(ParameterEnum.LearningRule)
               If (def.InternalNeuralNetworkType <> clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN AndAlso _
                   def.InternalNeuralNetworkType <> clsDPProcessingDefinition.InternalNeuralNetworkEnum.SVM AndAlso _
                   def.InternalNeuralNetworkType <> clsDPProcessingDefinition.InternalNeuralNetworkEnum.MLP_0) Then
                  '*** LM preferred if only 1 NN because it basically has a search, making it fairly robust to the initial parm begin at
                  m_ListItemParameterVariations.Add(New clsDPProcessingListItemParameter(Me, 0.0#, clsDPProcessingListItemParameter.ConditionTypeEnum.AcceleratorAvailable, 1, clsDPProcessingListItemParameter.ConditionTypeEnum.Weights_Max, PARM_LM_MAX_WEIGHTS_ACCELERATOR_DEFAULT, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority))
               End If

            ' The extra variation uses the current value doubled under ForProjectProcessing 1, so
            ' 500 becomes 1000. PNN definitions get no extra variation.
            Case ParameterEnum_BriefName(ParameterEnum.MaximumEpochs)
               If (def.InternalNeuralNetworkType <> clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN) Then
                  m_ListItemParameterVariations.Add(New clsDPProcessingListItemParameter(Me, m_Value * PARM_MAX_EPOCH_MULTIPLIER_FINAL, clsDPProcessingListItemParameter.ConditionTypeEnum.ForProjectProcessing, 1, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority))
               End If

            ' Uses the same doubling as MaximumEpochs: the default of 50 becomes 100 under the
            ' project-processing condition.
            Case ParameterEnum_BriefName(ParameterEnum.MaximumEpochsWithoutImprovement)
               If (def.InternalNeuralNetworkType <> clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN) Then
                  m_ListItemParameterVariations.Add(New clsDPProcessingListItemParameter(Me, m_Value * PARM_MAX_EPOCH_MULTIPLIER_FINAL, clsDPProcessingListItemParameter.ConditionTypeEnum.ForProjectProcessing, 1, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority))
               End If

            ' Adds LogisticRegressionSigmoid (value 2) under ForClassificationProject 1 for every
            ' network type except PNN and SVM.
            Case ParameterEnum_BriefName(ParameterEnum.OutputFunction)
               If (def.InternalNeuralNetworkType <> clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN AndAlso _
                   def.InternalNeuralNetworkType <> clsDPProcessingDefinition.InternalNeuralNetworkEnum.SVM) Then
                  m_ListItemParameterVariations.Add(New clsDPProcessingListItemParameter(Me, CInt(NeuralOutputFunctionEnum.LogisticRegressionSigmoid), clsDPProcessingListItemParameter.ConditionTypeEnum.ForClassificationProject, 1, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority))
               End If

            ' For PNN, Priority becomes High under PNNWeights_Max 100000 and Unused under
            ' PNNWeights_Min 100000. For SVM it adds two value-0 (Unused) variations: one under
            ' ForClassificationProject 1 with SVMWeights_Min 100000, and one under
            ' ForClassificationProject 0.
            Case ParameterEnum_BriefName(ParameterEnum.Priority)
               If (def.InternalNeuralNetworkType = clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN) Then
                  m_ListItemParameterVariations.Add(New clsDPProcessingListItemParameter(Me, ProcessingPriorityEnum.High, clsDPProcessingListItemParameter.ConditionTypeEnum.PNNWeights_Max, PARM_PNN_SVM_MAX_WEIGHTS, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority))
                  m_ListItemParameterVariations.Add(New clsDPProcessingListItemParameter(Me, ProcessingPriorityEnum.Unused, clsDPProcessingListItemParameter.ConditionTypeEnum.PNNWeights_Min, PARM_PNN_SVM_MAX_WEIGHTS, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority))
               ElseIf (def.InternalNeuralNetworkType = clsDPProcessingDefinition.InternalNeuralNetworkEnum.SVM) Then
                  m_ListItemParameterVariations.Add(New clsDPProcessingListItemParameter(Me, 0.0#, clsDPProcessingListItemParameter.ConditionTypeEnum.ForClassificationProject, 1, clsDPProcessingListItemParameter.ConditionTypeEnum.SVMWeights_Min, PARM_PNN_SVM_MAX_WEIGHTS, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority))
                  m_ListItemParameterVariations.Add(New clsDPProcessingListItemParameter(Me, 0.0#, clsDPProcessingListItemParameter.ConditionTypeEnum.ForClassificationProject, 0, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority))
               Else
                  ' For the remaining types, MLP_1 also gets High under PNNWeights_Min 100000. All
                  ' of them then get Unused under LearningRule 0, paired either with
                  ' AcceleratorAvailable 0 and Weights_Min 50 or with AcceleratorAvailable 1 and
                  ' Weights_Min 2000.
                  If (def.InternalNeuralNetworkType = clsDPProcessingDefinition.InternalNeuralNetworkEnum.MLP_1) Then
                     m_ListItemParameterVariations.Add(New clsDPProcessingListItemParameter(Me, ProcessingPriorityEnum.High, clsDPProcessingListItemParameter.ConditionTypeEnum.PNNWeights_Min, PARM_PNN_SVM_MAX_WEIGHTS, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0, clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority))
                  End If
                  m_ListItemParameterVariations.Add(New clsDPProcessingListItemParameter(Me, ProcessingPriorityEnum.Unused, clsDPProcessingListItemParameter.ConditionTypeEnum.LearningRule, 0, clsDPProcessingListItemParameter.ConditionTypeEnum.AcceleratorAvailable, 0, clsDPProcessingListItemParameter.ConditionTypeEnum.Weights_Min, PARM_LM_MAX_WEIGHTS, clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority))
                  m_ListItemParameterVariations.Add(New clsDPProcessingListItemParameter(Me, ProcessingPriorityEnum.Unused, clsDPProcessingListItemParameter.ConditionTypeEnum.LearningRule, 0, clsDPProcessingListItemParameter.ConditionTypeEnum.AcceleratorAvailable, 1, clsDPProcessingListItemParameter.ConditionTypeEnum.Weights_Min, PARM_LM_MAX_WEIGHTS_ACCELERATOR_UPPERLIMIT, clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority))
               End If
         End Select
      End If
      Return success
   End Function

   ''' <summary>
   ''' Reconciles the stored rows for one list item and this parameter's ID with the in-memory
   ''' variations. InitializeListItemParameterStub must have run first, otherwise the loop below
   ''' meets a Nothing list. Matching rows are updated and missing ones added. Stored rows with no
   ''' matching variation are deleted along with their task parameters. errorMessage holds the text
   ''' of the last failure, and once any step fails the result stays False.
   ''' </summary>
   Public Function VerifyListItemParameters(ByVal listItemID As String, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
      Dim result As Boolean = True
      Dim parms As List(Of clsDPProcessingListItemParameter) = Database_ProcessingListItemParametersForListItemIDAndParameterID(listItemID, ID, connection)

      ' Each variation is first tied to the list item, which prepares it both for the comparison
      ' and for Storage_Add.
      For Each stubParm In m_ListItemParameterVariations
         stubParm.SetProcessingListItemID(listItemID, connection)

         Dim found As Boolean = False
         For Each parm In parms
            ' Only the first stored row with equivalent conditions is matched to a variation. That
            ' row is flagged so the cleanup pass below keeps it.
            If (stubParm.IsEquivalentConditionsTo(parm) = True) Then
               found = True
               parm.m_ParameterFound = True
               ' A row that already equals the variation is left as it is; otherwise the
               ' variation's values are copied into that row.
               If (stubParm.IsEquivalentTo(parm) = True) Then Exit For
               If parm.Copy(stubParm, CopyReasonEnum.CreateDatabaseEntryFromSeed, connection) = False Then
                  result = False
                  errorMessage = "Copy parameter failed."
               End If
               Exit For
            End If
         Next

         If (found = False) Then
            ' A variation that matched no row must still be unsaved (ID 0). A nonzero ID is
            ' reported as an error instead of a second row being added.
            If (stubParm.ID <> 0) Then
               result = False
               errorMessage = "list item parameter already has ID."
            Else
               If (stubParm.Storage_Add(connection, errorMessage) = False) Then
                  result = False
                  errorMessage = "Storage add failed: " & errorMessage
               End If
            End If
         End If
      Next

      ' Cleanup pass: rows that were never flagged above no longer have a variation.
      For Each listItemParm In parms
         If (listItemParm.m_ParameterFound = False) Then
            Dim ssql As String = clsDPTaskParameter.QueryStringForProcessingListItemParameterID(listItemParm.ID)
            If (ssql <> "") Then
               Dim wrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(ssql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
               If (wrapper IsNot Nothing) Then
                  Dim taskParms As New List(Of clsDPTaskParameter)

                  Try
                     Do
                        ' Reading also stops as soon as result is False, including failures from
                        ' earlier variations, so the task list may be partial.
                        If (wrapper.EOF) OrElse (result = False) Then Exit Do
                        taskParms.Add(New clsDPTaskParameter(wrapper))
                        wrapper.MoveNext()
                     Loop
                  Catch ex As Exception
                     result = False
                     errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "TaskParm", "")
                  Finally
                     ' Closed in Finally, so the query's data set is freed even when building a
                     ' task parameter throws.
                     wrapper.Close()
                     wrapper = Nothing
                  End Try

                  For Each tp In taskParms
                     If (tp.Storage_Delete(errorMessage, connection, Nothing) = False) Then
                        errorMessage = "Could not delete task parameter: " & errorMessage
                        result = False
                     End If
                  Next
               Else
                  result = False
                  errorMessage = "Could not get task parm wrapper."
               End If
            Else
               result = False
               errorMessage = "Could not create task parm query."
            End If

            ' The row itself is deleted only while result is still True, so a failure at any
            ' earlier point, even for another row, leaves it stored.
            If (result = True) Then
               If (listItemParm.Storage_Delete(errorMessage, connection, Nothing) = False) Then
                  result = False
                  errorMessage = "Storage delete failed: " & errorMessage
               End If
            End If
         End If
      Next

      Return result
   End Function


   ''' <summary>
   ''' Loads only when nothing is cached and the enumerator ID is positive; otherwise it returns
   ''' True and keeps the current state. A Nothing result from the query counts as failure and
   ''' leaves the cache empty.
   ''' </summary>
   Protected Function Storage_Load_EnumValues(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
      Dim success As Boolean = True

      If (m_EnumValues Is Nothing AndAlso (m_EnumeratorID > 0)) Then
         m_EnumValues = Database_ProcessingDefinitionParameterEnumValuesForEnumeratorID(m_EnumeratorID)
         success = (Not m_EnumValues Is Nothing)
      End If

      If (success = False) Then
         m_EnumValues = Nothing
      End If
      Return success
   End Function

#End Region

#Region "Type Storage"

   ''' <summary>
   ''' Reads each column by its constant name and converts it with CStr, CInt or CDbl. Enum fields
   ''' are stored as integers and cast back without validation, so a stored number outside an enum's
   ''' members still loads as an unnamed value.
   ''' </summary>
   Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
      Dim success As Boolean = True

      m_BriefName = CStr(dataWrapper.Value(s_BriefName))
      m_FullName = CStr(dataWrapper.Value(s_FullName))
      m_ProcessingDefinitionID = CInt(dataWrapper.Value(s_ProcessingDefinitionID))
      m_ParameterType = CType(CInt(dataWrapper.Value(s_ParameterType)), ParameterTypeEnum)
      m_OptimizationType = CType(CInt(dataWrapper.Value(s_OptimizationType)), OptimizationTypeEnum)
      m_Value = CDbl(dataWrapper.Value(s_Value))
      m_MinimumValue = CDbl(dataWrapper.Value(s_MinimumValue))
      m_MaximumValue = CDbl(dataWrapper.Value(s_MaximumValue))
      m_MinimumValueType = CType(CInt(dataWrapper.Value(s_MinimumValueType)), ValueTypeEnum)
      m_MaximumValueType = CType(CInt(dataWrapper.Value(s_MaximumValueType)), ValueTypeEnum)
      m_ValueStep = CDbl(dataWrapper.Value(s_ValueStep))
      m_EnumeratorID = CType(CInt(dataWrapper.Value(s_EnumeratorID)), clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum)

      Return success
   End Function

   Public Overrides ReadOnly Property Storage_TableName() As String
      Get
         Return Storage_TableNameConst
      End Get
   End Property


   ''' <summary>
   ''' Ensures an index on ProcessingDefinitionID, the column that
   ''' QueryStringForProcessingDefinitionID filters on.
   ''' </summary>
   Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
      Dim success As Boolean = True

      Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ProcessingDefinitionID, "", "", "", "", "", "", "", "", "")

      Return success
   End Function

   ''' <summary>
   ''' Links ProcessingDefinitionID to the ID column of ProcessingDefinitions, passing Cascade and
   ''' NoAction as the two relationship actions.
   ''' </summary>
   Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
      Dim success As Boolean = True

      Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ProcessingDefinitionID, "ProcessingDefinitions", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

      Return success
   End Function

   ''' <summary>
   ''' Each call adds or checks one column with its default value. A failure clears the ByRef
   ''' success flag, and tableChanged records any change made. The 255 widths match the limits
   ''' passed in Storage_Write_ClassSpecific.
   ''' </summary>
   Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

      Storage_VerifyColumn_String(success, connection, s_BriefName, 255, errorMessage, tableChanged, "", False)
      Storage_VerifyColumn_String(success, connection, s_FullName, 255, errorMessage, tableChanged, "", False)
      Storage_VerifyColumn_Integer(success, connection, s_ProcessingDefinitionID, errorMessage, tableChanged, 0, False)
      Storage_VerifyColumn_Integer(success, connection, s_ParameterType, errorMessage, tableChanged, 0, False)
      Storage_VerifyColumn_Integer(success, connection, s_OptimizationType, errorMessage, tableChanged, 0, False)
      Storage_VerifyColumn_Double(success, connection, s_Value, errorMessage, tableChanged, 0.0#)
      Storage_VerifyColumn_Double(success, connection, s_MinimumValue, errorMessage, tableChanged, 0.0#)
      Storage_VerifyColumn_Double(success, connection, s_MaximumValue, errorMessage, tableChanged, 0.0#)
      Storage_VerifyColumn_Integer(success, connection, s_MinimumValueType, errorMessage, tableChanged, 0, False)
      Storage_VerifyColumn_Integer(success, connection, s_MaximumValueType, errorMessage, tableChanged, 0, False)
      Storage_VerifyColumn_Double(success, connection, s_ValueStep, errorMessage, tableChanged, 0.0#)
      Storage_VerifyColumn_Integer(success, connection, s_EnumeratorID, errorMessage, tableChanged, 0, False)
   End Sub

   ''' <summary>
   ''' Writes every column that Storage_Reload_ClassSpecific reads. Enums go in as their integer
   ''' values, and both names are passed the same 255 limit as the column width.
   ''' </summary>
   Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
      Dim success As Boolean = True

      dataWrapper.SetStringValue(s_BriefName, m_BriefName, 255)
      dataWrapper.SetStringValue(s_FullName, m_FullName, 255)
      dataWrapper.Value(s_ProcessingDefinitionID, False) = m_ProcessingDefinitionID
      dataWrapper.Value(s_ParameterType, False) = m_ParameterType
      dataWrapper.Value(s_OptimizationType, False) = m_OptimizationType
      dataWrapper.Value(s_Value, False) = m_Value
      dataWrapper.Value(s_MinimumValue, False) = m_MinimumValue
      dataWrapper.Value(s_MaximumValue, False) = m_MaximumValue
      dataWrapper.Value(s_MinimumValueType, False) = m_MinimumValueType
      dataWrapper.Value(s_MaximumValueType, False) = m_MaximumValueType
      dataWrapper.Value(s_ValueStep, False) = m_ValueStep
      dataWrapper.Value(s_EnumeratorID, False) = m_EnumeratorID

      Return success
   End Function


#End Region

#Region "Shared Functions"

   ''' <summary>
   ''' Builds an integer combo column listing the priorities by display string. With includeUnused
   ''' False the loop starts at 1, giving Low to Mandatory (4 entries); otherwise Exclude is listed
   ''' too (5 entries).
   ''' </summary>
   Public Shared Function ComboColumnForProcessingPriority(Optional ByVal columnName As String = "", Optional ByVal includeUnused As Boolean = True, Optional ByVal isReadOnly As Boolean = False) As clsNDComboColumn
      Dim comboCol As New clsNDComboColumn(columnName, clsNDComboColumn.ValueTypeEnum.Value_Integer, isReadOnly)

      Dim startEnum As Integer = 0
      If (includeUnused = False) Then startEnum = 1

      For i = startEnum To ProcessingPriorityEnum.NumberOfPriorties - 1
         comboCol.AddComboValue(i, ProcessingPriorityEnumString(i))
      Next

      Return comboCol
   End Function

#End Region

#Region "Query String Functions"

   ''' <summary>
   ''' Builds the SELECT by concatenating the numeric ID; for example, an id of 7 yields a WHERE
   ''' clause ending in "= 7".
   ''' </summary>
   Public Shared Function QueryStringForID(ByVal id As Integer) As String
      Return "SELECT * FROM ProcessingDefinitionParameters WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & " = " & id
   End Function

   ''' <summary>
   ''' Returns every parameter row of one processing definition, using the same pattern as
   ''' QueryStringForID.
   ''' </summary>
   Public Shared Function QueryStringForProcessingDefinitionID(ByVal defID As Integer) As String
      Return "SELECT * FROM ProcessingDefinitionParameters WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingDefinitionID, False) & " = " & defID
   End Function


#End Region

#Region "Membership"

   ''' <summary>
   ''' Looks up the multiplier by the priority's integer value and reports it in scoreBasisString
   ''' with two decimals in the current culture. For example, Low gives 0.8 and the text Pri(0.80).
   ''' A value outside 0 to 4 raises IndexOutOfRangeException.
   ''' </summary>
   Public Shared Function ScoreMultiplierForPriority(ByVal priority As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum, Optional ByRef scoreBasisString As String = "") As Double
      Dim res As Double = ProcessingPriorityEnumScoreMultiplier(priority)

      scoreBasisString = "Pri(" & res.ToString("F2") & ")"
      Return res
   End Function

#End Region

End Class
