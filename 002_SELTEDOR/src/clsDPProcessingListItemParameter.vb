'*******************************************************************************************************
'  
'   clsDPProcessingListItemParameter.vb : Class that holds a Processing List Item Parameter object
'
'*******************************************************************************************************

Option Explicit On
Option Infer Off

Imports System.Reflection

''' <summary>
''' Represents one parameter setting attached to a processing list item and stored as one row of the
''' ProcessingListItemParameter table. Each setting holds a definition parameter reference, an
''' initial value, minimum and maximum bounds, a vary priority and up to three conditions that say
''' when it applies. Set functions either only mark pending changes or pass straight through
''' HandleChange, and Storage_Write_ClassSpecific writes the columns and clears the pending flag.
''' The definition parameter is fetched lazily by Storage_LoadProcessingDefinitionParameter when a
''' descriptive accessor first needs it, and only a definition fetched that way is released by Copy
''' and ReleaseResources. The nested ConditionInformationClass holds per-task numbers that
''' ConditionMet tests each condition against, using the shared tables indexed by ConditionTypeEnum.
''' </summary>
Friend Class clsDPProcessingListItemParameter
    Inherits clsDPObject


#Region "Contants and Shared Variables"

    ' Class constants
    Public Const Object_ClassNameConst As String = "clsDPProcessingListItemParameter"      ' Object class name
    Public Const Object_ClassFriendlyNameConst As String = "Processing List Item Parameter"  ' Object class friendly name

    ''' <summary>
    ''' Table name returned by Storage_TableName and used by the query builders through
    ''' ConstructColumnNameForQuery; the FROM clauses of those builders spell the same name
    ''' literally, so both must change together.
    ''' </summary>
    Public Const Storage_TableNameConst As String = "ProcessingListItemParameter"   ' Name of the table in SQL storage

#Region "   Shared constants used by this class and other classes"

    'Shared condition type value strings
    Public Enum ConditionTypeEnum
        ''' <summary>
        ''' Order matters here. ConditionTypeEnumString and ConditionTypeEnumValueType are indexed
        ''' by these values, with None at 0, AcceleratorAvailable at 1 and OutputFunction at 22, and
        ''' each array holds exactly 23 entries. Adding a member means adding an entry at the same
        ''' position in both arrays and a case in ConvertConditionTypeToInfoType, and keeping
        ''' NumberOfConditions last.
        ''' </summary>
        None
        AcceleratorAvailable
        ForClassificationProject
        ForTemporalProject
        ForProjectProcessing

        Weights_Min
        Weights_Max

        Inputs_Min
        Inputs_Max

        Outputs_Min
        Outputs_Max

        TrainingRows_Min
        TrainingRows_Max

        TCVRows_Min
        TCVRows_Max

        PNNWeights_Min
        PNNWeights_Max

        SVMWeights_Min
        SVMWeights_Max

        SamplesToWeightsRatio_Min
        SamplesToWeightsRatio_Max

        LearningRule
        OutputFunction

        ''' <summary>
        ''' Count sentinel (23), not a real condition; ComboColumnForConditionType stops just before
        ''' it.
        ''' </summary>
        NumberOfConditions
    End Enum

    'Class that handles condition information
    Public Class ConditionInformationClass

        ''' <summary>
        ''' Slots of task information. Each slot has a Double value plus needed and available flags,
        ''' and all three arrays are sized by NumberOfInfoSlots (14). The slot order must line up
        ''' with InformationTypeEnumForExperiment, whose entry at each index decides whether
        ''' ClearTaskInformation keeps that slot between tasks.
        ''' </summary>
        Public Enum InformationTypeEnum
            AcceleratorAvailable

            ForClassificationProject
            ForTemporalProject
            ForProjectProcessing

            Weights

            Inputs
            Outputs

            TrainingRows
            TCVRows

            PNNWeights
            SVMWeights

            SamplesToWeights

            LearningRule
            OutputFunction

            ''' <summary>
            ''' Sentinel giving the array length (14); keep it last.
            ''' </summary>
            NumberOfInfoSlots
        End Enum

        ' Info related to ConditionTypeEnum that DOES apply to experiments
        Public Shared InformationTypeEnumForExperiment() As Boolean = _
            {True, True, True, True, False, False, True, True, True, False, False, False, False, False}

        ''' <summary>
        ''' Parallel arrays indexed by CInt(InformationTypeEnum): the value, whether a caller asked
        ''' for it, and whether it has been set. The Value getter returns m_Value only for a slot
        ''' flagged available.
        ''' </summary>
        Private m_Value(CInt(InformationTypeEnum.NumberOfInfoSlots) - 1) As Double
        Private m_ValueNeeded(CInt(InformationTypeEnum.NumberOfInfoSlots) - 1) As Boolean
        Private m_ValueAvailable(CInt(InformationTypeEnum.NumberOfInfoSlots) - 1) As Boolean

        ''' <summary>
        ''' Starts with every slot zero, not needed and not available, so AllNeededValuesAvailable
        ''' is True until some slot is marked needed.
        ''' </summary>
        Public Sub New()
            Dim mySlot As Integer

            ' Clear all array values
            For mySlot = 0 To CInt(InformationTypeEnum.NumberOfInfoSlots) - 1
                m_Value(mySlot) = 0.0
                m_ValueNeeded(mySlot) = False
                m_ValueAvailable(mySlot) = False
            Next mySlot

        End Sub

        ''' <summary>
        ''' True when each slot flagged needed also has a value; slots not needed are ignored. The
        ''' loop exits at the first needed slot lacking a value. With nothing marked needed the
        ''' result is True.
        ''' </summary>
        Public ReadOnly Property AllNeededValuesAvailable As Boolean
            Get
                Dim mySlot As Integer
                Dim allNeededInfoPresent As Boolean

                ' Check to see if all information needed is there
                allNeededInfoPresent = True
                For mySlot = 0 To CInt(InformationTypeEnum.NumberOfInfoSlots) - 1
                    If Me.m_ValueNeeded(mySlot) = True Then
                        If Me.m_ValueAvailable(mySlot) = False Then
                            allNeededInfoPresent = False
                            Exit For
                        End If
                    End If
                Next mySlot

                Return allNeededInfoPresent
            End Get
        End Property

        ''' <summary>
        ''' Prepares for the next task. Every needed flag is cleared, but only slots whose
        ''' InformationTypeEnumForExperiment entry is False lose their value and availability. With
        ''' the shown table, AcceleratorAvailable, the three project flags, Outputs, TrainingRows
        ''' and TCVRows keep what was set. Weights, Inputs, PNNWeights, SVMWeights,
        ''' SamplesToWeights, LearningRule and OutputFunction are reset.
        ''' </summary>
        Public Sub ClearTaskInformation()
            Dim mySlot As Integer

            For mySlot = 0 To CInt(InformationTypeEnum.NumberOfInfoSlots) - 1
                ' Clear all array values
                Me.m_ValueNeeded(mySlot) = False
                If ConditionInformationClass.InformationTypeEnumForExperiment(mySlot) = False Then
                    Me.m_Value(mySlot) = 0.0
                    Me.m_ValueAvailable(mySlot) = False
                End If
            Next mySlot

        End Sub

        ''' <summary>
        ''' Tests one condition against the slot its type maps to, read through the
        ''' ConditionTypeEnum indexer, so the Double is rounded by CInt and an unset slot reads as
        ''' Integer.MaxValue. None counts as met. Min types are lower bounds: Inputs_Min with 5
        ''' passes when Inputs is 8 (5 &lt;= 8). Max types are upper bounds. An unset slot therefore
        ''' passes every Min test and fails a Max test unless the bound reaches Integer.MaxValue.
        ''' </summary>
        Public Function ConditionMet(ByVal conditionType As ConditionTypeEnum, ByVal conditionValue As Double, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
            Dim conditionSatisfied As Boolean = True

            If conditionType > ConditionTypeEnum.None Then
                Select Case clsDPProcessingListItemParameter.ConditionTypeEnumValueType(conditionType)
                    Case ConditionTypeValueTypeEnum.BooleanValue
                        ' Passes when both sides agree on zero versus nonzero: condition 1 with
                        ' slot 3 passes, condition 0 with slot 0 passes, condition 0 with slot 2
                        ' fails. An unset slot reads as Integer.MaxValue and so counts as nonzero.
                        conditionSatisfied = (((conditionValue <> 0) And ( _
                            Me(conditionType) <> 0)) _
                            Or (conditionValue = 0 And Me(conditionType) = 0))
                    Case ConditionTypeValueTypeEnum.EnumValue
                        ' Exact match of the enum code; for example, LearningRule 2 passes only
                        ' when the slot holds 2.
                        conditionSatisfied = (conditionValue = Me(conditionType))
                    Case ConditionTypeValueTypeEnum.MaximumValue
                        conditionSatisfied = (conditionValue >= Me(conditionType))
                    Case ConditionTypeValueTypeEnum.MinimumValue
                        conditionSatisfied = (conditionValue <= Me(conditionType))
                End Select
            End If

            Return conditionSatisfied
        End Function

        ''' <summary>
        ''' Folds each _Min/_Max pair onto the single slot that both bounds test, so Inputs_Min and
        ''' Inputs_Max both read Inputs. None and any unlisted value fall through to the Weights
        ''' slot. Callers that must treat None separately check for it first, as ConditionMet and
        ''' the ValueAvailable getter do.
        ''' </summary>
        Public Shared Function ConvertConditionTypeToInfoType(ByVal condType As ConditionTypeEnum) As ConditionInformationClass.InformationTypeEnum
            Select Case condType
                Case ConditionTypeEnum.AcceleratorAvailable
                    Return ConditionInformationClass.InformationTypeEnum.AcceleratorAvailable
                Case ConditionTypeEnum.ForClassificationProject
                    Return ConditionInformationClass.InformationTypeEnum.ForClassificationProject
                Case ConditionTypeEnum.ForProjectProcessing
                    Return ConditionInformationClass.InformationTypeEnum.ForProjectProcessing
                Case ConditionTypeEnum.ForTemporalProject
                    Return ConditionInformationClass.InformationTypeEnum.ForTemporalProject
                Case ConditionTypeEnum.Inputs_Max, ConditionTypeEnum.Inputs_Min
                    Return ConditionInformationClass.InformationTypeEnum.Inputs
                Case ConditionTypeEnum.Outputs_Max, ConditionTypeEnum.Outputs_Min
                    Return ConditionInformationClass.InformationTypeEnum.Outputs
                Case ConditionTypeEnum.PNNWeights_Max, ConditionTypeEnum.PNNWeights_Min
                    Return ConditionInformationClass.InformationTypeEnum.PNNWeights
                Case ConditionTypeEnum.SVMWeights_Max, ConditionTypeEnum.SVMWeights_Min
                    Return ConditionInformationClass.InformationTypeEnum.SVMWeights
                Case ConditionTypeEnum.TCVRows_Max, ConditionTypeEnum.TCVRows_Min
                    Return ConditionInformationClass.InformationTypeEnum.TCVRows
                Case ConditionTypeEnum.TrainingRows_Max, ConditionTypeEnum.TrainingRows_Min
                    Return ConditionInformationClass.InformationTypeEnum.TrainingRows
                Case ConditionTypeEnum.Weights_Max, ConditionTypeEnum.Weights_Min
                    Return ConditionInformationClass.InformationTypeEnum.Weights
                Case ConditionTypeEnum.LearningRule
                    Return ConditionInformationClass.InformationTypeEnum.LearningRule
                Case ConditionTypeEnum.OutputFunction
                    Return ConditionInformationClass.InformationTypeEnum.OutputFunction
                Case ConditionTypeEnum.SamplesToWeightsRatio_Min, _
                    ConditionTypeEnum.SamplesToWeightsRatio_Max
                    Return InformationTypeEnum.SamplesToWeights
                Case Else
                    Return ConditionInformationClass.InformationTypeEnum.Weights
            End Select
        End Function

        ''' <summary>
        ''' Condition-type indexer used by ConditionMet. It translates the condition to its
        ''' information slot and converts the Double with CInt on read. Writes go through the Double
        ''' indexer, so they also mark the slot available and may recompute the derived weight
        ''' counts.
        ''' </summary>
        Default Public Property Value(ByVal condType As ConditionTypeEnum) As Integer
            Get
                Return CInt(Me.Value(clsDPProcessingListItemParameter.ConditionInformationClass.ConvertConditionTypeToInfoType(condType)))
            End Get
            Set(ByVal value As Integer)
                Me(clsDPProcessingListItemParameter.ConditionInformationClass.ConvertConditionTypeToInfoType(condType)) = value
            End Set
        End Property

        ''' <summary>
        ''' Reads return Integer.MaxValue for a slot not flagged available, so comparisons see
        ''' missing data as very large rather than zero. Writes store the value, mark it available
        ''' and then recompute the derived slots below.
        ''' </summary>
        Default Public Property Value(ByVal infoType As InformationTypeEnum) As Double
            Get
                If m_ValueAvailable(CInt(infoType)) Then
                    Return m_Value(CInt(infoType))
                Else
                    Return Integer.MaxValue
                End If
            End Get
            Set(ByVal value As Double)
                m_Value(CInt(infoType)) = value
                m_ValueAvailable(CInt(infoType)) = True

                ' Handle calculations based on inputs, outputs, rows, and weights
                If infoType = InformationTypeEnum.Inputs _
                        OrElse infoType = InformationTypeEnum.Outputs _
                        OrElse infoType = InformationTypeEnum.TCVRows Then
                    ' Once Inputs, Outputs and TCVRows are all set, changing any of them
                    ' recomputes PNNWeights as (Inputs + Outputs) * TCVRows; for example, 10
                    ' inputs, 2 outputs and 100 rows give 1200. The nested write to PNNWeights
                    ' matches neither trigger list, so the recursion stops there.
                    If Me.ValueAvailable(InformationTypeEnum.Inputs) AndAlso _
                            Me.ValueAvailable(InformationTypeEnum.Outputs) AndAlso _
                            Me.ValueAvailable(InformationTypeEnum.TCVRows) Then
                        Me(InformationTypeEnum.PNNWeights) = (Me(InformationTypeEnum.Inputs) + Me(InformationTypeEnum.Outputs)) * Me(InformationTypeEnum.TCVRows)
                    End If
                End If

                If infoType = InformationTypeEnum.Inputs _
                        OrElse infoType = InformationTypeEnum.Outputs _
                        OrElse infoType = InformationTypeEnum.TrainingRows Then
                    ' Same rule for SVMWeights using TrainingRows: 10 inputs, 2 outputs and 80
                    ' training rows give 960. Setting Inputs or Outputs can update both derived
                    ' slots in one call.
                    If Me.ValueAvailable(InformationTypeEnum.Inputs) AndAlso _
                            Me.ValueAvailable(InformationTypeEnum.Outputs) AndAlso _
                            Me.ValueAvailable(InformationTypeEnum.TrainingRows) Then
                        Me(InformationTypeEnum.SVMWeights) = (Me(InformationTypeEnum.Inputs) + Me(InformationTypeEnum.Outputs)) * Me(InformationTypeEnum.TrainingRows)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' None has no slot, so reading availability for it returns True, which keeps an absent
        ''' condition from counting as missing data. The setter has no such check, and None reaches
        ''' the Weights slot through the conversion's fallback.
        ''' </summary>
        Public Property ValueAvailable(ByVal condType As ConditionTypeEnum) As Boolean
            Get
                If condType > ConditionTypeEnum.None Then
                    Return Me.ValueAvailable(ConvertConditionTypeToInfoType(condType))
                Else
                    Return True
                End If
            End Get
            Set(ByVal setValue As Boolean)
                Me.ValueAvailable(ConvertConditionTypeToInfoType(condType)) = setValue
            End Set
        End Property
        ''' <summary>
        ''' Raw flag access. Setting it False makes the Value getter return Integer.MaxValue without
        ''' erasing the stored number, and setting it True exposes whatever m_Value holds.
        ''' </summary>
        Public Property ValueAvailable(ByVal infoType As InformationTypeEnum) As Boolean
            Get
                Return (m_ValueAvailable(CInt(infoType)))
            End Get
            Set(ByVal setValue As Boolean)
                m_ValueAvailable(CInt(infoType)) = setValue
            End Set
        End Property

        ''' <summary>
        ''' Marks which slots a task must supply before AllNeededValuesAvailable turns True.
        ''' Condition types map through ConvertConditionTypeToInfoType, so marking Inputs_Min or
        ''' Inputs_Max sets the same flag.
        ''' </summary>
        Public Property ValueNeeded(ByVal condType As ConditionTypeEnum) As Boolean
            Get
                Return Me.ValueNeeded(ConvertConditionTypeToInfoType(condType))
            End Get
            Set(ByVal setValue As Boolean)
                Me.ValueNeeded(ConvertConditionTypeToInfoType(condType)) = setValue
            End Set
        End Property
        Public Property ValueNeeded(ByVal infoType As InformationTypeEnum) As Boolean
            Get
                Return (m_ValueNeeded(CInt(infoType)))
            End Get
            Set(ByVal setValue As Boolean)
                m_ValueNeeded(CInt(infoType)) = setValue
            End Set
        End Property

    End Class

    ' ParameterConditionType value types
    Public Enum ConditionTypeValueTypeEnum
        ''' <summary>
        ''' Tells ConditionMet and ConditionString_ForCondition how to read a condition's value;
        ''' ConditionTypeEnumValueType picks one per condition type. None is paired only with
        ''' ConditionTypeEnum.None, which both callers skip.
        ''' </summary>
        None
        BooleanValue

        ' May include numbers or enumerated values as conditions (e.g., learning rule)
        MinimumValue
        ''' <summary>
        ''' Upper bound: the condition value must be at least the task value. Labels for these types
        ''' end in "&lt;=", and labels for MinimumValue types end in "&gt;=".
        ''' </summary>
        MaximumValue

        ''' <summary>
        ''' Exact equality, used by LearningRule and OutputFunction, whose display names come from
        ''' clsDPProcessingDefinitionParameter string tables.
        ''' </summary>
        EnumValue

    End Enum

    ' String values pertaining to conditions for processing list item parameter, indexed by ConditionTypeEnum
    Public Shared ConditionTypeEnumString() As String = _
        { _
            "None", "Accelerator Available", "For Classification", _
            "Sequential Data", "For Project", _
            "Weights >=", "Weights <=", _
            "Inputs >=", "Inputs <=", _
            "Outputs >=", "Outputs <=", _
            "Training Rows >=", "Training Rows <=", _
            "Training+CV Rows >=", "Training+CV Rows <=", _
            "PNN Weights >=", "PNN Weights <=", _
            "SVM Weights >=", "SVM Weights <=", _
            "Samples/Weights >=", "Samples/Weights <=", _
            "Learning Rule", "Output Function" _
        }

    ' Values of ConditionTypeValueTypeEnum corresponding to each entry in ConditionTypeEnum
    Public Shared ConditionTypeEnumValueType() As ConditionTypeValueTypeEnum = _
        { _
            ConditionTypeValueTypeEnum.None, _
            ConditionTypeValueTypeEnum.BooleanValue, _
            ConditionTypeValueTypeEnum.BooleanValue, _
            ConditionTypeValueTypeEnum.BooleanValue, _
            ConditionTypeValueTypeEnum.BooleanValue, _
            ConditionTypeValueTypeEnum.MinimumValue, ConditionTypeValueTypeEnum.MaximumValue, _
            ConditionTypeValueTypeEnum.MinimumValue, ConditionTypeValueTypeEnum.MaximumValue, _
            ConditionTypeValueTypeEnum.MinimumValue, ConditionTypeValueTypeEnum.MaximumValue, _
            ConditionTypeValueTypeEnum.MinimumValue, ConditionTypeValueTypeEnum.MaximumValue, _
            ConditionTypeValueTypeEnum.MinimumValue, ConditionTypeValueTypeEnum.MaximumValue, _
            ConditionTypeValueTypeEnum.MinimumValue, ConditionTypeValueTypeEnum.MaximumValue, _
            ConditionTypeValueTypeEnum.MinimumValue, ConditionTypeValueTypeEnum.MaximumValue, _
            ConditionTypeValueTypeEnum.MinimumValue, ConditionTypeValueTypeEnum.MaximumValue, _
            ConditionTypeValueTypeEnum.EnumValue, ConditionTypeValueTypeEnum.EnumValue _
        }

    ' When a parameter is flagged as varying, it has a priority for varying which
    '   affects when it gets changes in the optimization stages of experiments.
    '   The next three entries handle this.
    Public Enum VaryParameterPriorityEnum
        ''' <summary>
        ''' Stored as an integer in the VaryParameter column and used as an index into both string
        ''' arrays below, so the order and the count of five must stay aligned. InternalStaticValue
        ''' (0) is also what a new object keeps when its definition is not optimizable.
        ''' </summary>
        InternalStaticValue
        Vary_LowPriority
        Vary_RegularPriority
        Vary_HighPriority
        ModifiableStaticValue

        ''' <summary>
        ''' Sentinel (5); ComboColumnForVaryParameterPriority stops just before it.
        ''' </summary>
        NumberOfPriorities
    End Enum
    ''' <summary>
    ''' Combo labels indexed by priority. Both static values show "Do Not Vary", so they differ in
    ''' the combo only by the stored integer.
    ''' </summary>
    Public Shared VaryParameterPriorityEnumComboString() As String = _
        {"Do Not Vary", "Low Priority", "Regular Priority", "High Priority", "Do Not Vary"}
    ''' <summary>
    ''' Suffixes appended by Description; for example, Vary_HighPriority adds " (Varied, High)".
    ''' InternalStaticValue adds nothing, while ModifiableStaticValue adds " (Static)".
    ''' </summary>
    Public Shared VaryParameterPriorityEnumDescriptionString() As String = _
        {"", " (Varied, Low)", " (Varied)", " (Varied, High)", " (Static)"}

#End Region

#End Region


#Region "Class Variables"

    ' ProcessingListItemID
    Protected m_ProcessingListItemID As Integer
    ' m_ProcessingDefinitionParameterID
    Protected m_ProcessingDefinitionParameterID As Integer
    ' VaryParameter
    Protected m_VaryParameter As VaryParameterPriorityEnum
    ' InitialValue
    Protected m_InitialValue As Double
    ' MinimumValue
    Protected m_MinimumValue As Double
    ' MaximumValue
    Protected m_MaximumValue As Double

    ' Condition1Type
    Protected m_Condition1Type As ConditionTypeEnum
    ' Condition1Value
    Protected m_Condition1Value As Double
    ' Condition2Type
    Protected m_Condition2Type As ConditionTypeEnum
    ' Condition2Value
    Protected m_Condition2Value As Double
    ' Condition3Type
    Protected m_Condition3Type As ConditionTypeEnum
    ' Condition3Value
    Protected m_Condition3Value As Double

    ''' <summary>
    ''' Cached definition parameter. It is filled by the constructor that takes a definition, by
    ''' Copy, or by Storage_LoadProcessingDefinitionParameter. Clear and ReleaseResources reset it
    ''' to Nothing, so the next accessor fetches it again by m_ProcessingDefinitionParameterID.
    ''' </summary>
    Protected m_ProcessingDefinitionParameter As clsDPProcessingDefinitionParameter

    ' Task info
    Protected m_HasPendingChanges As Boolean        ' Set to true if changes have been made but not yet saved (when saving occurs at a transaction 
    '   rather than at a parameter-by-parameter basis)
    Public m_UseForTask As Boolean                  ' Set to true on a per-task basis to indicate whether the parameter applies to the current task
    ''' <summary>
    ''' Clear sets this False and m_UseForTask True; neither flag is copied by Copy or stored in the
    ''' table.
    ''' </summary>
    Public m_ParameterFound As Boolean              ' Set to true if a suitable database match for the parameter is found

    ''' <summary>
    ''' True only when this object fetched the definition itself through
    ''' Storage_LoadProcessingDefinitionParameter. Copy and ReleaseResources release the definition
    ''' only in that case, so a definition received from a constructor or taken from another object
    ''' is not released here.
    ''' </summary>
    Protected m_ProcessingDefinitionParameterLoadedLocally As Boolean

#End Region

#Region " Column name shared variables "

    ' Column name shared variables
    Public Const s_ProcessingListItemID As String = "ProcessingListItemID"
    ''' <summary>
    ''' Column names shared by reload, write, table and index verification and the query builders,
    ''' so a change here affects all of them at once.
    ''' </summary>
    Public Const s_ProcessingDefinitionParameterID As String = "ProcessingDefinitionParameterID"
    Public Const s_VaryParameter As String = "VaryParameter"
    Public Const s_InitialValue As String = "InitialValue"
    Public Const s_MinimumValue As String = "MinimumValue"
    Public Const s_MaximumValue As String = "MaximumValue"
    Public Const s_Condition1Type As String = "Condition1Type"
    Public Const s_Condition1Value As String = "Condition1Value"
    Public Const s_Condition2Type As String = "Condition2Type"
    Public Const s_Condition2Value As String = "Condition2Value"
    Public Const s_Condition3Type As String = "Condition3Type"
    Public Const s_Condition3Value As String = "Condition3Value"


#End Region

#Region " Constructors "

    ''' <summary>
    ''' Empty object. Fields keep their defaults until set or reloaded: IDs 0, InternalStaticValue,
    ''' conditions None.
    ''' </summary>
    Public Sub New()
        ' Purpose: Create a new object instance

        MyBase.New(False)

    End Sub

    ''' <summary>
    ''' Fills the fields from a data row through the base Storage_Reload; this class's columns are
    ''' read in Storage_Reload_ClassSpecific.
    ''' </summary>
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        ' Purpose: Create a new object instance with information for the class loaded from memory

        MyBase.New(False)

        Me.Storage_Reload(dataWrapper)


    End Sub

    ''' <summary>
    ''' Builds an unsaved setting from a definition parameter. Bounds come from the definition,
    ''' conditions come from the arguments, and the list item ID stays 0. Condition values arrive as
    ''' Integer and are stored as Double. Only Condition1Type decides whether conditionalValue or
    ''' the definition's Value becomes the initial value. varyPriority is applied only for
    ''' OptimizableValue or OptimizableValue_AutoInitialized definitions; otherwise the priority
    ''' stays InternalStaticValue.
    ''' </summary>
    Public Sub New(ByVal procDefParm As clsDPProcessingDefinitionParameter, _
            Optional ByVal conditionalValue As Double = 0, _
            Optional ByVal condition1Type As ConditionTypeEnum = ConditionTypeEnum.None, Optional ByVal condition1Value As Integer = 0, _
            Optional ByVal condition2Type As ConditionTypeEnum = ConditionTypeEnum.None, Optional ByVal condition2Value As Integer = 0, _
            Optional ByVal condition3Type As ConditionTypeEnum = ConditionTypeEnum.None, Optional ByVal condition3Value As Integer = 0, _
            Optional ByVal varyPriority As VaryParameterPriorityEnum = VaryParameterPriorityEnum.Vary_RegularPriority)
        ' Purpose: Create a new object instance  without information

        MyBase.New(False)

        ' Set internal variables
        Me.m_ProcessingDefinitionParameterID = procDefParm.ID
        ' Kept by reference without setting the loaded-locally flag, so Copy and ReleaseResources
        ' on this object do not release it.
        Me.m_ProcessingDefinitionParameter = procDefParm
        Me.m_MinimumValue = procDefParm.MinimumValue()
        Me.m_MaximumValue = procDefParm.MaximumValue()
        Me.m_Condition1Type = condition1Type
        Me.m_Condition1Value = condition1Value
        Me.m_Condition2Type = condition2Type
        Me.m_Condition2Value = condition2Value
        Me.m_Condition3Type = condition3Type
        Me.m_Condition3Value = condition3Value

        ' Set initial value
        If (Me.m_Condition1Type <> ConditionTypeEnum.None) Then
            ' Utilize conditional value, if there is a condition
            Me.m_InitialValue = conditionalValue
        Else
            ' Utilize standard value, if not
            Me.m_InitialValue = procDefParm.Value()
        End If

        ' Set VaryParameter value
        If procDefParm.OptimizationType() = clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue OrElse _
                procDefParm.OptimizationType() = clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue_AutoInitialized Then
            ' Set VaryParameter for a parameter initialized to the db value
            Me.m_VaryParameter = varyPriority
        End If

    End Sub

    ''' <summary>
    ''' Delegates to Copy. With a seed copy reason, that also writes the new copy to storage through
    ''' connection.
    ''' </summary>
    Public Sub New(ByVal procListItemParm As clsDPProcessingListItemParameter, ByVal copyReason As CopyReasonEnum, _
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        ' Purpose: Create a new object instance by copying another object

        MyBase.New(False)

        ' Copy the object
        Me.Copy(procListItemParm, copyReason, connection)

    End Sub

    ''' <summary>
    ''' Retargets this object to another list item and stores it as a new row. The ID is zeroed and
    ''' the deferred-add flag set before Storage_Add runs, and Storage_Add's result is returned. All
    ''' other field values, including conditions, stay as they are.
    ''' </summary>
    Public Overloads Function ChangeToNewCopy(ByVal newListItemID As Integer) As Boolean
        Dim success As Boolean = True

        ' Set for new ID
        Me.m_ID = 0
        Me.m_DeferAddToDatabase = True
        ' Save to new ListItemID
        Me.m_ProcessingListItemID = newListItemID

        success = Me.Storage_Add()

        Return success
    End Function

#End Region

#Region " Destructors "

    ''' <summary>
    ''' Besides zeroing the stored fields, this drops the cached definition reference and its
    ''' loaded-locally flag. It sets m_HasPendingChanges True, so the cleared state counts as
    ''' unsaved, and resets the task flags to UseForTask True and ParameterFound False. The return
    ''' value comes only from Clear_Object.
    ''' </summary>
    Public Overrides Function Clear() As Boolean

        ' Purpose: When deleting an object, this routine should be called to clear
        '   all values and release all allocated resources.  If this routine
        '   is overridden by a child class, then the child class should call
        '   this version.

        Dim success As Boolean

        ' Clear base items

        success = Me.Clear_Object()

        ' Clear items for this object
        Me.m_ProcessingListItemID = 0
        Me.m_ProcessingDefinitionParameterID = 0
        Me.m_VaryParameter = VaryParameterPriorityEnum.InternalStaticValue
        Me.m_InitialValue = 0.0
        Me.m_MinimumValue = 0.0
        Me.m_MaximumValue = 0.0

        Me.m_ProcessingDefinitionParameter = Nothing

        Me.m_Condition1Type = ConditionTypeEnum.None
        Me.m_Condition1Value = 0.0
        Me.m_Condition2Type = ConditionTypeEnum.None
        Me.m_Condition2Value = 0.0
        Me.m_Condition3Type = ConditionTypeEnum.None
        Me.m_Condition3Value = 0.0

        Me.m_HasPendingChanges = True
        Me.m_UseForTask = True
        Me.m_ParameterFound = False
        Me.m_ProcessingDefinitionParameterLoadedLocally = False

        Return success
    End Function

#End Region

#Region " Copy functions "

    ''' <summary>
    ''' Runs under the object's semaphore; if the semaphore cannot be taken, nothing changes and
    ''' False is returned. Copy_StartCopy must accept the source before any field moves.
    ''' Copy_EndCopy runs in the Finally even if a field copy throws, and either failure makes the
    ''' result False. The definition is shared by reference, and the task flags and pending-changes
    ''' flag are not copied.
    ''' </summary>
    Public Function Copy(ByVal parm As clsDPProcessingListItemParameter, ByVal copyReason As CopyReasonEnum, _
                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean


        Dim success As Boolean = True

        If Me.m_Object_Semaphore.WaitOne(MethodBase.GetCurrentMethod(), "") Then
            Try
                If MyBase.Copy_StartCopy(parm, copyReason) Then
                    Try
                        ' Before taking the source's definition, this object releases one it
                        ' fetched itself, unless it is the very instance the source holds, which
                        ' must stay usable by the source.
                        If Me.m_ProcessingDefinitionParameterLoadedLocally AndAlso Not Me.m_ProcessingDefinitionParameter Is Nothing _
                                AndAlso Not Me.m_ProcessingDefinitionParameter Is parm.m_ProcessingDefinitionParameter Then
                            Me.m_ProcessingDefinitionParameter.ReleaseResources()
                        End If
                        ' The definition taken from the source is not marked as locally loaded, so
                        ' ReleaseResources on this copy will not release it.
                        Me.m_ProcessingDefinitionParameterLoadedLocally = False
                        Me.m_ProcessingListItemID = parm.m_ProcessingListItemID
                        Me.m_ProcessingDefinitionParameterID = parm.m_ProcessingDefinitionParameterID
                        Me.m_ProcessingDefinitionParameter = parm.m_ProcessingDefinitionParameter
                        Me.m_VaryParameter = parm.m_VaryParameter
                        Me.m_InitialValue = parm.m_InitialValue
                        Me.m_MinimumValue = parm.m_MinimumValue
                        Me.m_MaximumValue = parm.m_MaximumValue
                        Me.m_Condition1Type = parm.m_Condition1Type
                        Me.m_Condition1Value = parm.m_Condition1Value
                        Me.m_Condition2Type = parm.m_Condition2Type
                        Me.m_Condition2Value = parm.m_Condition2Value
                        Me.m_Condition3Type = parm.m_Condition3Type
                        Me.m_Condition3Value = parm.m_Condition3Value

                    Catch ex As Exception
                        success = False
                    Finally
                        If Not MyBase.Copy_EndCopy(parm) Then
                            success = False
                        End If
                    End Try

                    ' The two seed reasons also write the result at once when the copy succeeded,
                    ' after Copy_EndCopy and still under the semaphore. Any other reason leaves the
                    ' database alone.
                    If success AndAlso (copyReason = CopyReasonEnum.CreateDatabaseEntryFromSeed _
                            OrElse copyReason = CopyReasonEnum.UpdateDatabaseEntryFromSeed) Then
                        success = Me.Storage_Write(connection)
                    End If

                End If

            Catch ex As Exception
                success = False
            Finally
                ' Released in the Finally whether the copy, Copy_EndCopy or the seed write throws
                ' or returns failure.
                Me.m_Object_Semaphore.Release()
            End Try
        Else
            success = False
        End If

        Return success
    End Function

#End Region

#Region " Compare functions "

    ''' <summary>
    ''' Compares the main index key (list item, definition parameter, three condition types) plus
    ''' the three condition values. Vary priority, initial value and bounds are ignored. Values are
    ''' compared as exact Doubles, and parm must not be Nothing.
    ''' </summary>
    Public Function IsEquivalentConditionsTo(ByVal parm As clsDPProcessingListItemParameter) As Boolean

        If Me.m_ProcessingListItemID <> parm.m_ProcessingListItemID Then Return False
        If Me.m_ProcessingDefinitionParameterID <> parm.m_ProcessingDefinitionParameterID Then Return False

        If Me.m_Condition1Type <> parm.m_Condition1Type Then Return False
        If Me.m_Condition1Value <> parm.m_Condition1Value Then Return False
        If Me.m_Condition2Type <> parm.m_Condition2Type Then Return False
        If Me.m_Condition2Value <> parm.m_Condition2Value Then Return False
        If Me.m_Condition3Type <> parm.m_Condition3Type Then Return False
        If Me.m_Condition3Value <> parm.m_Condition3Value Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Compares every stored column except the row ID, including vary priority, initial value and
    ''' bounds. The cached definition and task flags are not compared. Returns at the first
    ''' mismatch.
    ''' </summary>
    Public Function IsEquivalentTo(ByVal parm As clsDPProcessingListItemParameter) As Boolean

        If Me.m_ProcessingListItemID <> parm.m_ProcessingListItemID Then Return False
        If Me.m_ProcessingDefinitionParameterID <> parm.m_ProcessingDefinitionParameterID Then Return False

        If Me.m_VaryParameter <> parm.m_VaryParameter Then Return False
        If Me.m_InitialValue <> parm.m_InitialValue Then Return False
        If Me.m_MinimumValue <> parm.m_MinimumValue Then Return False
        If Me.m_MaximumValue <> parm.m_MaximumValue Then Return False

        If Me.m_Condition1Type <> parm.m_Condition1Type Then Return False
        If Me.m_Condition1Value <> parm.m_Condition1Value Then Return False
        If Me.m_Condition2Type <> parm.m_Condition2Type Then Return False
        If Me.m_Condition2Value <> parm.m_Condition2Value Then Return False
        If Me.m_Condition3Type <> parm.m_Condition3Type Then Return False
        If Me.m_Condition3Value <> parm.m_Condition3Value Then Return False

        Return True

    End Function

#End Region

#Region " Destructor Functions "

    ''' <summary>
    ''' Calls the base release first, then detaches the definition reference whenever one is held,
    ''' but calls its ReleaseResources only if this object fetched it. The field is cleared before
    ''' that call, so a throw still leaves the reference dropped. A failure from the base, from the
    ''' definition or from an exception makes the result False.
    ''' </summary>
    Public Overrides Function ReleaseResources() As Boolean
        Dim success As Boolean = True

        ' Release locally held resources for this object
        Dim tmpProcDefParm As clsDPProcessingDefinitionParameter

        success = MyBase.ReleaseResources()

        Try
            If Not m_ProcessingDefinitionParameter Is Nothing Then
                tmpProcDefParm = m_ProcessingDefinitionParameter
                m_ProcessingDefinitionParameter = Nothing
                If Me.m_ProcessingDefinitionParameterLoadedLocally Then
                    If Not tmpProcDefParm.ReleaseResources() Then
                        success = False
                    End If
                    Me.m_ProcessingDefinitionParameterLoadedLocally = False
                End If
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

#End Region

#Region " Object overrides "

    ' Class name
    Public Overrides ReadOnly Property Object_ClassID() As ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.ProcessingListItemParameter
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

    ' Message-source text
    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
        Get
            Dim returnStr As String

            ' Identifies the row by its two foreign keys: list item 12 with definition parameter
            ' 34 gives "12+34", and with includeTypeForEmail the text becomes "Group Item: 12+34".
            returnStr = Me.m_ProcessingListItemID & "+" & Me.m_ProcessingDefinitionParameterID

            If includeTypeForEmail = True Then
                returnStr = "Group Item: " & returnStr
            End If

            Return returnStr
        End Get
    End Property

    ' ReportString ' This routine should return a string that uniquely identifies this
    '   information item in human language.
    Public Overrides ReadOnly Property ReportString() As String
        Get
            ' Same "listItem+definition" text as the message source, without any prefix.
            Return Me.m_ProcessingListItemID & "+" & Me.m_ProcessingDefinitionParameterID
        End Get
    End Property

#End Region

#Region " Property Get/Set Functions "


    ' Condition1Type
    Public ReadOnly Property Condition1Type() As ConditionTypeEnum
        Get
            Return Me.m_Condition1Type
        End Get
    End Property

    ''' <summary>
    ''' Returns True and does nothing when the value is unchanged. Otherwise it stores the value and
    ''' either only marks pending changes (deferSaveToDatabase) or calls HandleChange with
    ''' connection and returns its result. Condition types are part of the main table index, so a
    ''' changed type changes the row's key.
    ''' </summary>
    Public Function SetCondition1Type(ByVal value As ConditionTypeEnum, Optional ByVal deferSaveToDatabase As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Purpose: Sets the Condition1Type in the class and the database
        '           if no error is encountered
        Dim success As Boolean = True

        If Me.m_Condition1Type <> value Then
            Me.m_Condition1Type = value

            If deferSaveToDatabase Then
                Me.m_HasPendingChanges = True
            Else
                success = Me.HandleChange(connection)
            End If

        End If

        Return success

    End Function

    ' Condition1Value
    Public ReadOnly Property Condition1Value() As Double
        Get
            Return Me.m_Condition1Value
        End Get
    End Property

    ''' <summary>
    ''' Same change-then-save rule as SetCondition1Type; the comparison is an exact Double test, so
    ''' any difference at all counts as a change.
    ''' </summary>
    Public Function SetCondition1Value(ByVal value As Double, Optional ByVal deferSaveToDatabase As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Purpose: Sets the Condition1Value in the class and the database
        '           if no error is encountered
        Dim success As Boolean = True

        If Me.m_Condition1Value <> value Then
            Me.m_Condition1Value = value

            If deferSaveToDatabase Then
                Me.m_HasPendingChanges = True
            Else
                success = Me.HandleChange(connection)
            End If

        End If

        Return success

    End Function

    ' Condition2Type
    Public ReadOnly Property Condition2Type() As ConditionTypeEnum
        Get
            Return Me.m_Condition2Type
        End Get
    End Property

    ''' <summary>
    ''' Same change-then-save rule as SetCondition1Type, for the second condition slot.
    ''' </summary>
    Public Function SetCondition2Type(ByVal value As ConditionTypeEnum, Optional ByVal deferSaveToDatabase As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Purpose: Sets the Condition2Type in the class and the database
        '           if no error is encountered
        Dim success As Boolean = True

        If Me.m_Condition2Type <> value Then
            Me.m_Condition2Type = value

            If deferSaveToDatabase Then
                Me.m_HasPendingChanges = True
            Else
                success = Me.HandleChange(connection)
            End If

        End If

        Return success

    End Function

    ' Condition2Value
    Public ReadOnly Property Condition2Value() As Double
        Get
            Return Me.m_Condition2Value
        End Get
    End Property

    ''' <summary>
    ''' Same change-then-save rule as SetCondition1Value, for the second condition slot.
    ''' </summary>
    Public Function SetCondition2Value(ByVal value As Double, Optional ByVal deferSaveToDatabase As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Purpose: Sets the Condition2Value in the class and the database
        '           if no error is encountered
        Dim success As Boolean = True

        If Me.m_Condition2Value <> value Then
            Me.m_Condition2Value = value

            If deferSaveToDatabase Then
                Me.m_HasPendingChanges = True
            Else
                success = Me.HandleChange(connection)
            End If

        End If

        Return success

    End Function

    ' Condition3Type
    Public ReadOnly Property Condition3Type() As ConditionTypeEnum
        Get
            Return Me.m_Condition3Type
        End Get
    End Property

    ''' <summary>
    ''' Same change-then-save rule as SetCondition1Type, for the third condition slot.
    ''' </summary>
    Public Function SetCondition3Type(ByVal value As ConditionTypeEnum, Optional ByVal deferSaveToDatabase As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Purpose: Sets the Condition3Type in the class and the database
        '           if no error is encountered
        Dim success As Boolean = True

        If Me.m_Condition3Type <> value Then
            Me.m_Condition3Type = value

            If deferSaveToDatabase Then
                Me.m_HasPendingChanges = True
            Else
                success = Me.HandleChange(connection)
            End If

        End If

        Return success

    End Function

    ' Condition3Value
    Public ReadOnly Property Condition3Value() As Double
        Get
            Return Me.m_Condition3Value
        End Get
    End Property

    ''' <summary>
    ''' Same change-then-save rule as SetCondition1Value, for the third condition slot.
    ''' </summary>
    Public Function SetCondition3Value(ByVal value As Double, Optional ByVal deferSaveToDatabase As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Purpose: Sets the Condition3Value in the class and the database
        '           if no error is encountered
        Dim success As Boolean = True

        If Me.m_Condition3Value <> value Then
            Me.m_Condition3Value = value

            If deferSaveToDatabase Then
                Me.m_HasPendingChanges = True
            Else
                success = Me.HandleChange(connection)
            End If

        End If

        Return success

    End Function


    ' ConditionString
    Public ReadOnly Property ConditionString() As String
        Get
            ' Joins the non-None conditions in slot order with " AND ", adding the separator only
            ' after earlier text, so an empty slot 2 leaves no dangling AND. For example,
            ' Inputs_Min 5 in slot 1 and AcceleratorAvailable 0 in slot 3 give "Inputs >= 5 AND
            ' NOT Accelerator Available". With no conditions the result is "".
            Dim returnString As String

            returnString = ""
            If Me.m_Condition1Type <> ConditionTypeEnum.None Then
                returnString = returnString & Me.ConditionString_ForCondition(Me.m_Condition1Type, Me.m_Condition1Value)
            End If
            If m_Condition2Type <> ConditionTypeEnum.None Then
                If returnString <> "" Then returnString = returnString & " AND "
                returnString = returnString & Me.ConditionString_ForCondition(Me.m_Condition2Type, Me.m_Condition2Value)
            End If
            If Me.m_Condition3Type <> ConditionTypeEnum.None Then
                If returnString <> "" Then returnString = returnString & " AND "
                returnString = returnString & Me.ConditionString_ForCondition(Me.m_Condition3Type, Me.m_Condition3Value)
            End If

            Return returnString
        End Get
    End Property
    ''' <summary>
    ''' Formats one condition from the shared label and value-type tables. Boolean types print the
    ''' label, with "NOT " in front when the value is 0. Min and Max types print label, space and
    ''' number, e.g. "Weights &lt;= 500". LearningRule and OutputFunction print the label and a
    ''' space, then the brief name only for codes 0-4 and 0-2 respectively, so an out-of-range code
    ''' gives just "Learning Rule ".
    ''' </summary>
    Public ReadOnly Property ConditionString_ForCondition(ByVal conditionType As ConditionTypeEnum, ByVal conditionValue As Double) As String
        Get
            Dim returnString As String

            returnString = ""

            If conditionType > ConditionTypeEnum.None Then

                Select Case ConditionTypeEnumValueType(CInt(conditionType))

                    Case ConditionTypeValueTypeEnum.BooleanValue
                        If conditionValue = 0 Then
                            returnString = returnString & "NOT "
                        End If
                        returnString = returnString & ConditionTypeEnumString(CInt(conditionType))

                    Case ConditionTypeValueTypeEnum.EnumValue
                        returnString = returnString & ConditionTypeEnumString(CInt(conditionType)) & " "
                        Select Case conditionType
                            Case ConditionTypeEnum.LearningRule
                                If conditionValue >= 0 AndAlso conditionValue < 5 Then
                                    returnString = returnString & clsDPProcessingDefinitionParameter.NeuralLearningRuleEnumString_Brief(CInt(conditionValue))
                                End If
                            Case ConditionTypeEnum.OutputFunction
                                If conditionValue >= 0 AndAlso conditionValue < 3 Then
                                    returnString = returnString & clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnumString(CInt(conditionValue))
                                End If
                            Case Else
                                returnString = returnString + conditionValue
                        End Select

                    Case ConditionTypeValueTypeEnum.MaximumValue, ConditionTypeValueTypeEnum.MinimumValue
                        returnString = returnString & ConditionTypeEnumString(CInt(conditionType)) & " " & conditionValue

                End Select
            End If

            Return returnString
        End Get
    End Property

    ' Description
    Public ReadOnly Property Description(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            ' Builds text such as FullName=0.5 (If Inputs >= 5) (Varied). Auto-initialized
            ' definitions show "=Auto-initialized" instead of a value. Enum definitions with an
            ' enumerator show the matching description, or the raw value followed by "*" when no
            ' description is found. If the definition cannot be loaded, only "n/a" plus the vary
            ' suffix remains. Later accessors here pass no connection and find the definition
            ' already cached.
            Dim returnString As String

            If Me.Storage_LoadProcessingDefinitionParameter(connection) Then
                returnString = Me.m_ProcessingDefinitionParameter.FullName()

                If Me.OptimizableType = clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue_AutoInitialized Then
                    returnString = returnString & "=Auto-initialized"
                ElseIf Me.m_ProcessingDefinitionParameter.ParameterType = clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_EnumValue _
                        AndAlso Me.m_ProcessingDefinitionParameter.EnumeratorID > clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None Then
                    Dim selectedEnumVal As clsDPProcessingDefinitionParameterEnumValue

                    selectedEnumVal = modDPDatabase.Database_ProcessingDefinitionParameterEnumValueFromValue(Me.m_ProcessingDefinitionParameter.EnumeratorID(), Me.m_InitialValue, Nothing)
                    If Not selectedEnumVal Is Nothing Then
                        returnString = returnString & "=" & selectedEnumVal.Description
                    Else
                        returnString = returnString & "=" & Me.m_InitialValue & "*"
                    End If
                Else
                    returnString = returnString & "=" & Me.m_InitialValue
                End If
                If Me.ConditionString <> "" Then
                    returnString = returnString & " (If " & Me.ConditionString & ")"
                End If
            Else
                returnString = "n/a"
            End If

            returnString = returnString & VaryParameterPriorityEnumDescriptionString(Me.m_VaryParameter)

            Return returnString
        End Get
    End Property

    ' EnumeratorID
    Public ReadOnly Property EnumeratorID(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum
        Get
            ' Like the other definition-backed accessors below, this loads the definition on first
            ' use and returns a neutral default when the load fails. Here the default is None, so
            ' a missing definition looks the same as one with no enumerator.
            If Me.Storage_LoadProcessingDefinitionParameter(connection) Then
                Return Me.m_ProcessingDefinitionParameter.EnumeratorID()
            Else
                Return clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns a clsNDComboColumn of the enum values, if the parameter is an enum type
    ''' </summary>
    Public ReadOnly Property EnumValuesAsComboColumn(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsNDComboColumn
        Get
            ' Returns Nothing unless the definition is an enum type, loads, and yields a value
            ' list; an empty list gives a column with no entries. Each entry pairs the stored enum
            ' value with its description.
            Dim returnColumn As clsNDComboColumn = Nothing
            Dim enumValues As List(Of clsDPProcessingDefinitionParameterEnumValue)
            Dim enumVal As clsDPProcessingDefinitionParameterEnumValue

            If Me.ParameterType(connection) = clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_EnumValue Then
                If Me.Storage_LoadProcessingDefinitionParameter(connection) Then
                    enumValues = Me.m_ProcessingDefinitionParameter.EnumValues(connection)
                    If Not enumValues Is Nothing Then
                        returnColumn = New clsNDComboColumn("EnumValues", clsNDComboColumn.ValueTypeEnum.Value_Integer)
                        For Each enumVal In enumValues
                            returnColumn.AddComboValue(enumVal.Value, enumVal.Description)
                        Next enumVal
                    End If
                End If
            End If

            Return returnColumn
        End Get
    End Property

    ' FullName
    Public ReadOnly Property FullName(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            ' Empty string when the definition cannot be loaded.
            If Me.Storage_LoadProcessingDefinitionParameter(connection) Then
                Return Me.m_ProcessingDefinitionParameter.FullName()
            Else
                Return ""
            End If
        End Get
    End Property

    ' HaveCondition
    Public ReadOnly Property HaveCondition() As Boolean
        Get
            ' True if any of the three slots holds a condition, while the constructor's choice of
            ' initial value looks only at slot 1.
            If Me.m_Condition1Type = ConditionTypeEnum.None AndAlso _
                Me.m_Condition2Type = ConditionTypeEnum.None AndAlso Me.m_Condition3Type = ConditionTypeEnum.None Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property InitialValue() As Double
        ' InitialValue
        Get
            Return Me.m_InitialValue
        End Get
    End Property

    ''' <summary>
    ''' Same change-then-save rule as SetCondition1Type; the value goes to the InitialValue column,
    ''' and Description reads it as an enum code for enum definitions.
    ''' </summary>
    Public Function SetInitialValue(ByVal value As Double, Optional ByVal deferSaveToDatabase As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Purpose: Sets the InitialValue in the class and the database
        '           if no error is encountered
        Dim success As Boolean = True

        If Me.m_InitialValue <> value Then
            Me.m_InitialValue = value

            If deferSaveToDatabase Then
                Me.m_HasPendingChanges = True
            Else
                success = Me.HandleChange(connection)
            End If

        End If

        Return success

    End Function

    Public ReadOnly Property IsOptimizableValue(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            ' Only OptimizableValue counts here; OptimizableValue_AutoInitialized returns False,
            ' although the constructor applies a vary priority for both.
            If Me.Storage_LoadProcessingDefinitionParameter(connection) Then
                Return Me.m_ProcessingDefinitionParameter.OptimizationType() = clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Adds numInputs to the stored bound only when numInputs is positive and the definition marks
    ''' the maximum as OffsetFromNumberOfInputs; a stored 5 with 10 inputs gives 15. Because AndAlso
    ''' short-circuits, a numInputs of 0 returns the stored bound without loading the definition.
    ''' </summary>
    Public ReadOnly Property MaximumValue(Optional ByVal numInputs As Integer = 0, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        ' MaximumValue

        ' Returns the MAXIMUM VALUE.  
        ' If desired, also can offset the number of input nodes as well

        Get
            Dim valueToReturn As Double
            valueToReturn = Me.m_MaximumValue

            ' Offset the MAXIMUM VALUE for inputs, if it is set for that
            If numInputs > 0 AndAlso Me.MaximumValueType(connection) = clsDPProcessingDefinitionParameter.ValueTypeEnum.OffsetFromNumberOfInputs Then
                valueToReturn = valueToReturn + numInputs
            End If

            Return valueToReturn
        End Get

    End Property

    ''' <summary>
    ''' Falls back to Normal when the definition cannot be loaded, so MaximumValue then adds no
    ''' offset.
    ''' </summary>
    Public ReadOnly Property MaximumValueType(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameter.ValueTypeEnum
        Get
            If Me.Storage_LoadProcessingDefinitionParameter(connection) Then
                Return Me.m_ProcessingDefinitionParameter.MaximumValueType()
            Else
                Return clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same offset rule as MaximumValue, using MinimumValueType: a stored -2 with 10 inputs gives
    ''' 8.
    ''' </summary>
    Public ReadOnly Property MinimumValue(Optional ByVal numInputs As Integer = 0, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        ' MinimumValue

        ' Returns the MINIMUM VALUE.  
        ' If desired, also can offset the number of input nodes as well

        Get
            Dim valueToReturn As Double
            valueToReturn = Me.m_MinimumValue

            ' Offset the MINIMUM VALUE for inputs, if it is set for that
            If numInputs > 0 AndAlso Me.MinimumValueType(connection) = clsDPProcessingDefinitionParameter.ValueTypeEnum.OffsetFromNumberOfInputs Then
                valueToReturn = valueToReturn + numInputs
            End If

            Return valueToReturn
        End Get
    End Property

    ''' <summary>
    ''' Falls back to Normal when the definition cannot be loaded, so MinimumValue then adds no
    ''' offset.
    ''' </summary>
    Public ReadOnly Property MinimumValueType(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameter.ValueTypeEnum
        Get
            If Me.Storage_LoadProcessingDefinitionParameter(connection) Then
                Return Me.m_ProcessingDefinitionParameter.MinimumValueType()
            Else
                Return clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses the definition's brief name, unlike FullName; empty when the definition cannot be
    ''' loaded.
    ''' </summary>
    Public ReadOnly Property Name(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Me.Storage_LoadProcessingDefinitionParameter(connection) Then
                Return Me.m_ProcessingDefinitionParameter.BriefName()
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Falls back to InternalStaticValue, so Description then shows a plain value rather than
    ''' "Auto-initialized".
    ''' </summary>
    Public ReadOnly Property OptimizableType(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameter.OptimizationTypeEnum
        Get
            If Me.Storage_LoadProcessingDefinitionParameter(connection) Then
                Return Me.m_ProcessingDefinitionParameter.OptimizationType()
            Else
                Return clsDPProcessingDefinitionParameter.OptimizationTypeEnum.InternalStaticValue
            End If
        End Get
    End Property


    ' ParameterType
    Public ReadOnly Property ParameterType(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameter.ParameterTypeEnum
        Get
            ' Falls back to Unset, which makes EnumValuesAsComboColumn return Nothing.
            If Me.Storage_LoadProcessingDefinitionParameter(connection) Then
                Return Me.m_ProcessingDefinitionParameter.ParameterType()
            Else
                Return clsDPProcessingDefinitionParameter.ParameterTypeEnum.Unset
            End If
        End Get
    End Property

    ' ProcessingDefinitionParameter
    Public ReadOnly Property ProcessingDefinitionParameter(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameter
        Get
            ' Returns the cached instance itself, which copies made from this object share;
            ' Nothing when loading fails.
            If Me.Storage_LoadProcessingDefinitionParameter(connection) Then
                Return Me.m_ProcessingDefinitionParameter
            Else
                Return Nothing
            End If
        End Get
    End Property

    ' ProcessingDefinitionParameterID
    Public ReadOnly Property ProcessingDefinitionParameterID() As Integer
        Get
            Return Me.m_ProcessingDefinitionParameterID
        End Get
    End Property

    Public ReadOnly Property ProcessingListItemID() As Integer
        ' ProcessingListItemID

        Get
            Return Me.m_ProcessingListItemID
        End Get

    End Property

    ''' <summary>
    ''' Unlike the other setters, this one offers no deferral: a changed ID goes through
    ''' HandleChange at once. The list item ID is part of the main index and the cascading foreign
    ''' key to ProcessingListItems.
    ''' </summary>
    Public Function SetProcessingListItemID(ByVal value As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Purpose: Sets the ProcessingListItemID in the class and the database
        '           if no error is encountered
        Dim success As Boolean = True

        If value <> Me.m_ProcessingListItemID Then
            Me.m_ProcessingListItemID = value

            success = Me.HandleChange(connection)
        End If

        Return success

    End Function

    ''' <summary>
    ''' Step of the definition parameter, or 0 when the definition cannot be loaded.
    ''' </summary>
    Public ReadOnly Property ValueStep(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Me.Storage_LoadProcessingDefinitionParameter(connection) Then
                Return Me.m_ProcessingDefinitionParameter.ValueStep()
            Else
                Return 0
            End If
        End Get
    End Property

    ' VaryParameter
    Public ReadOnly Property VaryParameter() As VaryParameterPriorityEnum
        Get
            Return Me.m_VaryParameter
        End Get
    End Property

    ''' <summary>
    ''' Same change-then-save rule as SetCondition1Type. The value indexes both priority string
    ''' arrays, so it has to stay within 0 to 4.
    ''' </summary>
    Public Function SetVaryParameter(ByVal value As VaryParameterPriorityEnum, Optional ByVal deferSaveToDatabase As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Purpose: Sets the VaryParameter in the class and the database
        '           if no error is encountered
        Dim success As Boolean = True

        If Me.m_VaryParameter <> value Then
            Me.m_VaryParameter = value

            If deferSaveToDatabase Then
                Me.m_HasPendingChanges = True
            Else
                success = Me.HandleChange(connection)
            End If

        End If

        Return success

    End Function


#End Region

#Region " Storage functions "

    ' This function should be called by routines that require that this
    '   object be loaded.  It returns true if all required information is
    '   loaded or has been loaded and false otherwise.
    Public Function Storage_LoadProcessingDefinitionParameter(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        ' Returns True without fetching once the definition is cached. Otherwise it looks the
        ' definition up by ID and marks it loaded locally even when the lookup gives Nothing. A
        ' Nothing result leaves the field empty, so each later call tries again and returns False
        ' until a definition is found.
        If Me.m_ProcessingDefinitionParameter Is Nothing Then
            ' Request information from the cache (if available)
            Me.m_ProcessingDefinitionParameter = modDPDatabase.Database_ProcessingDefinitionParameterForID(Me.m_ProcessingDefinitionParameterID, connection)

            Me.m_ProcessingDefinitionParameterLoadedLocally = True

            ' If needed, request information from the storage medium
            If Me.m_ProcessingDefinitionParameter Is Nothing Then
                success = False
            End If
        End If

        Return success
    End Function


#Region " Reload internal storage functions "
    ' Note: Shared functions for ReloadInternals are in clsDPObject_Storage.
    '   The following are required to be overridden by child classes to
    '   capture the needed class-specific values.

    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        ' Copies one data row into the fields by column name. IDs, vary priority and initial value
        ' are read with the one-argument indexer, and bounds and conditions with a second False
        ' argument. Condition types are read as integers and kept as ConditionTypeEnum, as
        ' Storage_Write_ClassSpecific writes them. The cached definition and pending-changes flag
        ' are untouched.
        Dim success As Boolean

        success = True

        ' Handle ProcessingListItemID
        Me.m_ProcessingListItemID = CInt(dataWrapper(s_ProcessingListItemID))

        ' Handle ProcessingDefinitionParameterID
        Me.m_ProcessingDefinitionParameterID = CInt(dataWrapper(s_ProcessingDefinitionParameterID))

        ' Handle VaryParameter
        Me.m_VaryParameter = CType(dataWrapper(s_VaryParameter), VaryParameterPriorityEnum)

        ' Handle InitialValue
        Me.m_InitialValue = CDbl(dataWrapper(s_InitialValue))

        ' Handle MinimumValue
        Me.m_MinimumValue = CDbl(dataWrapper(s_MinimumValue, False))

        ' Handle MaximumValue
        Me.m_MaximumValue = CDbl(dataWrapper(s_MaximumValue, False))

        ' Handle Condition1Type
        Me.m_Condition1Type = CInt(dataWrapper(s_Condition1Type, False))

        ' Handle Condition1Value
        Me.m_Condition1Value = CDbl(dataWrapper(s_Condition1Value, False))

        ' Handle Condition2Type
        Me.m_Condition2Type = CInt(dataWrapper(s_Condition2Type, False))

        ' Handle Condition2Value
        Me.m_Condition2Value = CDbl(dataWrapper(s_Condition2Value, False))

        ' Handle Condition3Type
        Me.m_Condition3Type = CInt(dataWrapper(s_Condition3Type, False))

        ' Handle Condition3Value
        Me.m_Condition3Value = CDbl(dataWrapper(s_Condition3Value, False))

        Return success
    End Function

#End Region

    Public Overrides ReadOnly Property Storage_TableName() As String

        Get
            Return Storage_TableNameConst
        End Get

    End Property

#Region " Internal storage functions "
    ' Note: Shared functions for internals are in clsDPObject_Storage.
    '   The following are required to be overridden by child classes to
    '   capture the needed class-specific values.

    ' Storage_VerifyIndices ' Function that verifies object-specific information.
    '   Note that the table-specific information is checked in 
    '   Storage_VerifyTableStorage.
    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        ' Index 1 covers list item, definition parameter and the three condition types. These are
        ' the columns that order QueryStringForListItemID and, with the condition values, decide
        ' IsEquivalentConditionsTo. Index 2 covers the definition parameter alone, the column
        ' QueryStringForDefinitionParameterID filters on.
        Dim success As Boolean

        success = True

        ' ProcessingListItemIDIndex0:  The main index
        modDPDatabase.Database_VerifyIndexWithCheck(success, 1, Me.Storage_TableName, connection, errorMessage, s_ProcessingListItemID, s_ProcessingDefinitionParameterID, s_Condition1Type, s_Condition2Type, s_Condition3Type)

        ' ProcessingListItemIDIndex1: an index for ProcessingDefinitionParameterID
        modDPDatabase.Database_VerifyIndexWithCheck(success, 2, Me.Storage_TableName, connection, errorMessage, s_ProcessingDefinitionParameterID)

        Return success
    End Function


    ''' <summary>
    ''' Rows cascade with their ProcessingListItems parent, so deleting a list item removes its
    ''' parameters. The link to ProcessingDefinitionParameters uses no action, so deletes there do
    ''' not cascade to these rows.
    ''' </summary>
    Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean

        success = True

        ' Verify ProcessingListItemID
        modDPDatabase.Database_VerifyRelationshipWithCheck(success, Me.Storage_TableName, s_ProcessingListItemID, "ProcessingListItems", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade)

        ' Verify ProcessingDefinitionID
        modDPDatabase.Database_VerifyRelationshipWithCheck(success, Me.Storage_TableName, s_ProcessingDefinitionParameterID, "ProcessingDefinitionParameters", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        Return success
    End Function

    ''' <summary>
    ''' Declares each stored column's type. The two IDs, vary priority and condition types are
    ''' integers; initial value, bounds and condition values are doubles. The column set must match
    ''' Storage_Reload_ClassSpecific and Storage_Write_ClassSpecific.
    ''' </summary>
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)
        ' Function that verifies object-specific information.
        ' Note that the table-specific information is checked in 
        '   Storage_VerifyTableStorage.

        ' Verify ProcessingListItemID
        Storage_VerifyColumn_Integer(success, connection, s_ProcessingListItemID, errorMessage, tableChanged)

        ' Verify ProcessingDefinitionID
        Storage_VerifyColumn_Integer(success, connection, s_ProcessingDefinitionParameterID, errorMessage, tableChanged)

        ' Verify VaryParameter
        Storage_VerifyColumn_Integer(success, connection, s_VaryParameter, errorMessage, tableChanged)

        ' Verify InitialValue
        Storage_VerifyColumn_Double(success, connection, s_InitialValue, errorMessage, tableChanged)

        ' Verify MinimumValue
        Storage_VerifyColumn_Double(success, connection, s_MinimumValue, errorMessage, tableChanged)

        ' Verify MaximumValue
        Storage_VerifyColumn_Double(success, connection, s_MaximumValue, errorMessage, tableChanged)

        ' Verify Condition1Type
        Storage_VerifyColumn_Integer(success, connection, s_Condition1Type, errorMessage, tableChanged)

        ' Verify Condition1Value
        Storage_VerifyColumn_Double(success, connection, s_Condition1Value, errorMessage, tableChanged)

        ' Verify Condition2Type
        Storage_VerifyColumn_Integer(success, connection, s_Condition2Type, errorMessage, tableChanged)

        ' Verify Condition2Value
        Storage_VerifyColumn_Double(success, connection, s_Condition2Value, errorMessage, tableChanged)

        ' Verify Condition3Type
        Storage_VerifyColumn_Integer(success, connection, s_Condition3Type, errorMessage, tableChanged)

        ' Verify Condition3Value
        Storage_VerifyColumn_Double(success, connection, s_Condition3Value, errorMessage, tableChanged)

    End Sub

    ''' <summary>
    ''' Writes all twelve columns from the fields, enums as their numeric values. Clearing
    ''' m_HasPendingChanges here is what ends a deferred edit from the Set functions. The cached
    ''' definition and task flags are not stored.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim success As Boolean

        success = True

        dataWrapper(s_ProcessingListItemID) = Me.m_ProcessingListItemID
        dataWrapper(s_ProcessingDefinitionParameterID) = Me.m_ProcessingDefinitionParameterID
        dataWrapper(s_VaryParameter) = Me.m_VaryParameter
        dataWrapper(s_InitialValue) = Me.m_InitialValue
        dataWrapper(s_MinimumValue) = Me.m_MinimumValue
        dataWrapper(s_MaximumValue) = Me.m_MaximumValue
        dataWrapper(s_Condition1Type) = Me.m_Condition1Type
        dataWrapper(s_Condition1Value) = Me.m_Condition1Value
        dataWrapper(s_Condition2Type) = Me.m_Condition2Type
        dataWrapper(s_Condition2Value) = Me.m_Condition2Value
        dataWrapper(s_Condition3Type) = Me.m_Condition3Type
        dataWrapper(s_Condition3Value) = Me.m_Condition3Value

        Me.m_HasPendingChanges = False

        Return success
    End Function

#End Region

#End Region

#Region " Shared Functions "

    ''' <summary>
    ''' Adds one entry per condition type, with the value equal to its enum number and the text from
    ''' ConditionTypeEnumString. With includeUnused True the list runs from 0 to 22 including None
    ''' (23 entries); with False it starts at 1 and drops None (22 entries).
    ''' </summary>
    Public Shared Function ComboColumnForConditionType(Optional ByVal columnName As String = "", Optional ByVal includeUnused As Boolean = True, Optional ByVal isReadOnly As Boolean = False) As clsNDComboColumn

        ' Purpose: Constructs a combo box column of condition types
        '
        ' Inputs:
        '   columnName As String ' Column name for returned combo box column
        '   includeUnused As Boolean    ' Used to indicate whether the None is included
        '
        ' Returns: A combo box datagrid column object

        Dim returnColumn As clsNDComboColumn
        Dim startCondition As Integer
        Dim conditionCount As Integer

        returnColumn = New clsNDComboColumn(columnName, clsNDComboColumn.ValueTypeEnum.Value_Integer, isReadOnly)
        startCondition = 0
        If includeUnused = False Then startCondition = 1
        For conditionCount = startCondition To CInt(ConditionTypeEnum.NumberOfConditions) - 1
            returnColumn.AddComboValue(conditionCount, ConditionTypeEnumString(conditionCount))
        Next conditionCount

        Return returnColumn
    End Function
    ''' <summary>
    ''' Lists priorities 0 through 4 in enum order under the VaryParameter column name, each labeled
    ''' from VaryParameterPriorityEnumComboString.
    ''' </summary>
    Public Shared Function ComboColumnForVaryParameterPriority(Optional ByVal isReadOnly As Boolean = False) As clsNDComboColumn

        ' Purpose: Constructs a combo box column of vary parameter priorities
        '
        ' Returns: A combo box datagrid column object

        Dim returnColumn As clsNDComboColumn
        Dim varyCount As VaryParameterPriorityEnum

        returnColumn = New clsNDComboColumn(s_VaryParameter, clsNDComboColumn.ValueTypeEnum.Value_Integer, isReadOnly)
        For varyCount = VaryParameterPriorityEnum.InternalStaticValue To VaryParameterPriorityEnum.NumberOfPriorities - 1
            returnColumn.AddComboValue(varyCount, VaryParameterPriorityEnumComboString(varyCount))
        Next varyCount

        Return returnColumn
    End Function

    ''' <summary>
    ''' Selects every row that refers to the given definition parameter; the Integer ID is
    ''' concatenated into the text, so parmID 7 ends the query with "= 7)".
    ''' </summary>
    Public Shared Function QueryStringForDefinitionParameterID(ByVal parmID As Integer) As String
        ' Purpose: Returns a string used to retrieve ProcessingListItemParameter objects from
        '   the storage area for a given DefinitionParameterID.
        Dim stringToReturn As String

        stringToReturn = "SELECT * FROM ProcessingListItemParameter WHERE (" & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingDefinitionParameterID) & " = " & parmID & ")"

        Return stringToReturn
    End Function

    ''' <summary>
    ''' Selects the single row whose ID column equals id, without the parentheses the other builders
    ''' use.
    ''' </summary>
    Public Shared Function QueryStringForID(ByVal id As Integer) As String
        ' Purpose: Returns a string used to retrieve ProcessingListItemParameter objects from
        '   the storage area for a particular ID.
        Return "SELECT * FROM ProcessingListItemParameter WHERE " & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID) & " = " & id
    End Function

    ''' <summary>
    ''' Selects all parameters of one list item, ordered by definition parameter and then the three
    ''' condition types. Since None is 0, ascending order puts a row with no slot 1 condition ahead
    ''' of conditional rows of the same parameter.
    ''' </summary>
    Public Shared Function QueryStringForListItemID(ByVal listItemID As Integer) As String
        ' Purpose: Returns a string used to retrieve ProcessingListItemParameter objects from
        '   the storage area for a given listItemID.
        Dim stringToReturn As String

        stringToReturn = "SELECT * FROM ProcessingListItemParameter WHERE (" & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingListItemID) & " = " & listItemID & _
                ") ORDER BY " & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingDefinitionParameterID) & "," & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Condition1Type) & "," & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Condition2Type) & "," & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Condition3Type)

        Return stringToReturn
    End Function

    ''' <summary>
    ''' Selects rows for one list item and one definition parameter; rows that differ only in their
    ''' condition types all match.
    ''' </summary>
    Public Shared Function QueryStringForListItemIDAndDefinitionParameterID(ByVal listItemID As Integer, ByVal parmID As Integer) As String
        ' Purpose: Returns a string used to retrieve ProcessingListItemParameter objects from
        '   the storage area for a given listItemID and parameterID.
        Dim stringToReturn As String

        stringToReturn = "SELECT * FROM ProcessingListItemParameter WHERE (" & _
               clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingListItemID) & " = " & listItemID & _
               ") AND (" & _
               clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingDefinitionParameterID) & " = " & parmID & _
               ")"

        Return stringToReturn
    End Function

#End Region

End Class
