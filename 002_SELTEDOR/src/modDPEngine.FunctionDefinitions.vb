Imports System.Reflection

Partial Module modDPEngine

    ''' <summary>Sets up the initial processing definitions in the Database.</summary>
    Private Function InitializeServer_VerifyProcessing_Definitions_Functions(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Success is never assigned again in this body, so a False result at the end can only come
        ' from a helper call changing it through its first argument. Nothing between the calls
        ' tests it, so every definition below is still checked after an earlier one fails.
        Dim Success As Boolean = True

        ' connection defaults to Nothing and is passed unchanged to the trace message and to every
        ' definition check below.
        If Engine_InitTraceActive() Then
            ' When Engine_InitTraceActive returns True, this debug-level message is generated
            ' before any definition is checked, so in a trace it marks the start of the function
            ' checks. When tracing is off nothing is written here, and every call below still runs
            ' in the same order.
            General_GenerateMessage("InitTrace: Verify Processing: Functions", clsDPMessage.MessageSeverity.Severity_Debug_Info, connection)
        End If

#Region "Single Value Transforms"
        ' NeuralPotential is checked first. Apart from its input type, its arguments match those
        ' of Square: the counts 1 and 1, both flags False, NoSignRequirements, no desired input
        ' characteristic and DoubleValues as output. Like every call before the Relational
        ' Comparisons region, it passes Nothing rather than a parameter list.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.NeuralPotential, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_SingleValueTransforms, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericRepresentations, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)

        ' PartialModelCombiner is the only definition with the input counts 1 and 0. Together with
        ' NeuralPotential, it is one of only two that accept AllowAnyNumericRepresentations
        ' instead of AllowAnyNumericValues.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.PartialModelCombiner, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_SingleValueTransforms, 1, 0, False, True, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericRepresentations, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' AbsoluteValue alone requires NeedNegatives. On a column with no negative values the
        ' absolute value equals the input, for example |3| = 3.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.AbsoluteValue, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_SingleValueTransforms, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NeedNegatives, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' The region headings group definitions by purpose, not by tree node. Average, Minimum and
        ' Maximum go under Preprocessing_MutliValueSampling, and Difference, PercentDifference,
        ' Sum, Product and Divide go under Preprocessing_MutliValueArithmetic. Average is the only
        ' definition with the counts 2 and 0 that sets WantSimilarRange.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Average, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_MutliValueSampling, 2, 0, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.WantSimilarRange, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' Difference, PercentDifference and Divide take the counts 2 and 2, while Sum and Product
        ' take the 2 and 0 used for Average. The second flag is True for PercentDifference and
        ' Divide but not for Difference.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Difference, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_MutliValueArithmetic, 2, 2, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.WantSimilarRange, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' Log excludes zeros as well as negatives, since the logarithm is undefined at and below
        ' zero. SquareRoot excludes only negatives, because the square root of 0 is 0.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Log, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_SingleValueTransforms, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoNegativesOrZeros, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' PercentDifference keeps the counts 2 and 2 and the WantSimilarRange of Difference, but
        ' differs from it in two places. The second flag is True, and the sign requirement is
        ' NoNegativesOrZeros, the same one Log carries. It is the only definition taking two
        ' inputs that excludes negative values.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.PercentDifference, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_MutliValueArithmetic, 2, 2, False, True, clsDPProcessingDefinition.ValueSignRequirementEnum.NoNegativesOrZeros, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.WantSimilarRange, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' Square is registered with NoSignRequirements, so it accepts the negative and zero values
        ' that SquareRoot and Log exclude. Its remaining arguments are the same as
        ' NeuralPotential's except for the input type, which is AllowAnyNumericValues here.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Square, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_SingleValueTransforms, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' NoNegatives is used by no other definition in this method. SquareRoot otherwise matches
        ' Square argument for argument, so the sign requirement is the only thing that separates
        ' the two registrations.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.SquareRoot, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_SingleValueTransforms, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoNegatives, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' Minimum matches Average in every argument except the desired input characteristic, which
        ' is None here instead of WantSimilarRange. Only Average, Minimum and Maximum are filed
        ' under Preprocessing_MutliValueSampling.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Minimum, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_MutliValueSampling, 2, 0, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' Maximum is passed exactly the same arguments as Minimum apart from its enum value. The
        ' two are registered with the same counts 2 and 0, the same sign requirement and the same
        ' input and output types.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Maximum, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_MutliValueSampling, 2, 0, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' Reciprocal and Divide carry NoZeros because dividing by zero has no finite result, as
        ' with 1/0.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Reciprocal, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_SingleValueTransforms, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoZeros, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' Sum has the same arguments as Minimum and Maximum except for its tree node,
        ' Preprocessing_MutliValueArithmetic. Like them, and unlike Average, it sets no desired
        ' input characteristic.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Sum, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_MutliValueArithmetic, 2, 0, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' Product is registered with exactly the arguments given to Sum, apart from the enum
        ' value. Both use the counts 2 and 0 rather than the 2 and 2 that Difference and Divide
        ' use on the same tree node.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Product, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_MutliValueArithmetic, 2, 0, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' Divide differs from Difference in three arguments. The second flag is True, the sign
        ' requirement is NoZeros rather than NoSignRequirements, and the desired characteristic is
        ' None rather than WantSimilarRange. It is the last call in this region.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Divide, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_MutliValueArithmetic, 2, 2, False, True, clsDPProcessingDefinition.ValueSignRequirementEnum.NoZeros, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)

#End Region

#Region "Rounding"
        ' Rounding accepts DoubleValues only, not AllowAnyNumericValues. It turns that input into
        ' IntegerValues.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Ceiling, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Rounding, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.DoubleValues, clsDPProjectColumn.ValueTypeEnum.IntegerValues, Nothing, connection)
        ' Floor receives exactly the arguments given to Ceiling, apart from the enum value. Both
        ' are filed under Preprocessing_Rounding, a tree node that no call outside this region
        ' uses.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Floor, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Rounding, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.DoubleValues, clsDPProjectColumn.ValueTypeEnum.IntegerValues, Nothing, connection)
        ' Round completes the rounding group with the same arguments again. The date transforms
        ' also produce IntegerValues, from DateValues input, and so do Temporal_RowsSinceHighest
        ' and Temporal_RowsSinceLowest, from AllowAnyNumericValues input.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Round, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Rounding, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.DoubleValues, clsDPProjectColumn.ValueTypeEnum.IntegerValues, Nothing, connection)

#End Region

#Region "MultiValue Transforms"
        ' SingleRowStochastic is the only definition that requires exactly three inputs. It also
        ' sets the second flag and WantSimilarRange.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.SingleRowStochastic, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_MutliValueArithmetic, 3, 3, False, True, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.WantSimilarRange, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)

#End Region

#Region "Relational Comparisons"
        ' This one list instance is reused for every definition below that takes parameters. Calls
        ' receive the same object that the later Clear calls empty and refill, so each call has to
        ' be finished with the list's contents before it changes. Definitions without parameters
        ' pass Nothing rather than an empty list.
        Dim newParameters As List(Of clsDPProcessingDefinitionParameter) = New List(Of clsDPProcessingDefinitionParameter)

        ' This TargetValue object is shared by all six single-value comparisons, because the list
        ' is only appended to until the data comparisons.
        Dim targetParameter As clsDPProcessingDefinitionParameter = New clsDPProcessingDefinitionParameter(clsDPProcessingDefinitionParameter.ParameterEnum.TargetValue, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Double, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue_AutoInitialized, 0.0, clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal, clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal, clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None) 'Leave the value empty
        ' TargetValue becomes the first entry in the list and, for now, the only one.
        ' GreaterThanValue and LessThanValue are therefore called while the list holds exactly one
        ' parameter. The TargetOffset object built further down uses the same constructor
        ' arguments as this one except for its ParameterEnum value.
        newParameters.Add(targetParameter)

        'Single Value
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.GreaterThanValue, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NeedMean, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.BooleanValues, newParameters, connection)
        ' GreaterThanValue and LessThanValue need only NeedMean and produce BooleanValues. All the
        ' other comparisons that take TargetOffset need NeedStandardDeviation.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.LessThanValue, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NeedMean, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.BooleanValues, newParameters, connection)

        ' The list is added to here, not cleared. NearValue and the three Soft value comparisons
        ' therefore receive TargetValue and then TargetOffset, while GreaterThanValue and
        ' LessThanValue above receive TargetValue alone.
        Dim valueOffset As clsDPProcessingDefinitionParameter = New clsDPProcessingDefinitionParameter(clsDPProcessingDefinitionParameter.ParameterEnum.TargetOffset, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Double, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue_AutoInitialized, 0.0, clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal, clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal, clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None) 'Leave the value empty
        ' After this Add the list holds two entries, with TargetValue at index 0 and TargetOffset
        ' at index 1. The valueOffset object stays in a local because it is added again after the
        ' later Clear, for the data comparisons.
        newParameters.Add(valueOffset)
        ' NearValue produces BooleanValues, while the three Soft comparisons that share its
        ' parameters produce DoubleValues.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.NearValue, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NeedStandardDeviation, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.BooleanValues, newParameters, connection)

        ' SoftGreaterThanValue is registered with the same arguments as NearValue except for its
        ' DoubleValues output. Compared with GreaterThanValue, three things change: the output
        ' type becomes DoubleValues, the sign requirement moves from NeedMean to
        ' NeedStandardDeviation, and the list it receives now has two entries.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.SoftGreaterThanValue, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NeedStandardDeviation, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
        ' SoftLessThanValue stands to LessThanValue as SoftGreaterThanValue stands to
        ' GreaterThanValue. Its arguments are identical to those of the call above apart from the
        ' enum value.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.SoftLessThanValue, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NeedStandardDeviation, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
        ' SoftNearValue is the last call to receive the two-entry list. The two hard data
        ' comparisons that follow pass Nothing, so the list stays unchanged until the Clear that
        ' comes before NearData.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.SoftNearValue, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NeedStandardDeviation, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)

        'Comparative Input
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.GreaterThanData, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 2, 2, False, True, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.WantSimilarRange, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' GreaterThanData and LessThanData share the same arguments. They match Difference in the
        ' counts 2 and 2, NoSignRequirements, WantSimilarRange and their input and output types.
        ' They differ from it only in the second flag, which is True here, and in the tree node
        ' Preprocessing_LogicalComparisons.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.LessThanData, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 2, 2, False, True, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.WantSimilarRange, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)


        ' Clearing drops TargetValue, so the four data comparisons that follow get TargetOffset as
        ' their only parameter. GreaterThanData and LessThanData above pass Nothing and get no
        ' parameters at all.
        newParameters.Clear()
        ' The same valueOffset instance is added back. After this line the list holds one entry,
        ' and every value or data comparison that takes an offset refers to this one TargetOffset
        ' object.
        newParameters.Add(valueOffset)
        ' Among the data comparisons, only NearData produces BooleanValues. The Soft variants
        ' produce DoubleValues, as their value counterparts do.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.NearData, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 2, 2, False, True, clsDPProcessingDefinition.ValueSignRequirementEnum.NeedStandardDeviation, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.WantSimilarRange, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.BooleanValues, newParameters, connection)
        ' SoftGreaterThanData carries the same arguments as NearData except for its DoubleValues
        ' output. Compared with SoftGreaterThanValue, it changes the counts from 1 and 1 to 2 and
        ' 2, sets the second flag and WantSimilarRange, and receives only TargetOffset.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.SoftGreaterThanData, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 2, 2, False, True, clsDPProcessingDefinition.ValueSignRequirementEnum.NeedStandardDeviation, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.WantSimilarRange, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
        ' SoftLessThanData is registered exactly like SoftGreaterThanData apart from the enum
        ' value. It relates to SoftLessThanValue in the same way that the greater-than pair above
        ' relate to each other.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.SoftLessThanData, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 2, 2, False, True, clsDPProcessingDefinition.ValueSignRequirementEnum.NeedStandardDeviation, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.WantSimilarRange, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
        ' SoftNearData closes the region and is the last call to see TargetOffset. The list is
        ' cleared again before the next definition that takes parameters, so the temporal group
        ' never receives either target parameter.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.SoftNearData, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 2, 2, False, True, clsDPProcessingDefinition.ValueSignRequirementEnum.NeedStandardDeviation, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.WantSimilarRange, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
#End Region

#Region "Logical Comparisons"
        ' The logical operators are the only definitions whose input type is BooleanValues. Each
        ' takes exactly two inputs and returns BooleanValues.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.LogicalAnd, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 2, 2, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.BooleanValues, clsDPProjectColumn.ValueTypeEnum.BooleanValues, Nothing, connection)
        ' LogicalOr repeats LogicalAnd's arguments apart from the enum value. Unlike the other
        ' two-input comparisons under the same tree node, the logical operators leave the second
        ' flag False and set no desired input characteristic.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.LogicalOr, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 2, 2, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.BooleanValues, clsDPProjectColumn.ValueTypeEnum.BooleanValues, Nothing, connection)
        ' LogicalXOr is the third call with LogicalAnd's arguments. GreaterThanValue,
        ' LessThanValue, NearValue, NearData and Temporal_CrossingData also produce BooleanValues,
        ' as do these three themselves.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.LogicalXOr, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_LogicalComparisons, 2, 2, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.BooleanValues, clsDPProjectColumn.ValueTypeEnum.BooleanValues, Nothing, connection)

#End Region

#Region "Trigonometry"
        ' The hyperbolic functions are filed under Preprocessing_Trigonometry. All of them carry
        ' ExpRequired, and HyperbolicSecant, HyperbolicCosecant and HyperbolicCotangent use ExpRequiredAndNoZeros
        ' instead.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.HyperbolicSine, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Trigonometry, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.ExpRequired, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' HyperbolicCosine takes the same arguments as HyperbolicSine apart from the enum value:
        ' one input, both flags False, ExpRequired, AllowAnyNumericValues in and DoubleValues out.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.HyperbolicCosine, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Trigonometry, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.ExpRequired, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' HyperbolicTangent is the third call with ExpRequired and is otherwise identical to
        ' HyperbolicSine and HyperbolicCosine. Only the six hyperbolic definitions use the
        ' Preprocessing_Trigonometry tree node.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.HyperbolicTangent, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Trigonometry, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.ExpRequired, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' No definition outside this region uses ExpRequiredAndNoZeros. Apart from the sign
        ' requirement, every argument of HyperbolicSecant stays the same as for the three calls
        ' above.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.HyperbolicSecant, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Trigonometry, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.ExpRequiredAndNoZeros, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' HyperbolicCosecant repeats HyperbolicSecant's arguments apart from the enum value,
        ' including the ExpRequiredAndNoZeros sign requirement.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.HyperbolicCosecant, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Trigonometry, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.ExpRequiredAndNoZeros, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
        ' HyperbolicCotangent is the last of the three ExpRequiredAndNoZeros definitions. It ends
        ' the only region where every call uses a sign requirement whose name starts with Exp.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.HyperbolicCotangent, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Trigonometry, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.ExpRequiredAndNoZeros, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, Nothing, connection)
#End Region

#Region "Date Time Transforms"
        ' Every date transform takes DateValues and carries NoZeros, whichever part of the date it
        ' extracts.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Date_DayOfMonth, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_DateTransforms, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoZeros, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.DateValues, clsDPProjectColumn.ValueTypeEnum.IntegerValues, Nothing, connection)
        ' Date_DayOfWeek takes the same arguments as Date_DayOfMonth apart from the enum value.
        ' DateValues is the input type of these five calls and of no other definition in this
        ' method, and only they use Preprocessing_DateTransforms.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Date_DayOfWeek, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_DateTransforms, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoZeros, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.DateValues, clsDPProjectColumn.ValueTypeEnum.IntegerValues, Nothing, connection)
        ' Date_DayOfYear again matches Date_DayOfMonth in every argument except the enum value,
        ' including the IntegerValues output and the NoZeros requirement.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Date_DayOfYear, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_DateTransforms, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoZeros, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.DateValues, clsDPProjectColumn.ValueTypeEnum.IntegerValues, Nothing, connection)
        ' Date_Month is registered with the same arguments as the other date transforms, with the
        ' counts 1 and 1 and both flags False.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Date_Month, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_DateTransforms, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoZeros, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.DateValues, clsDPProjectColumn.ValueTypeEnum.IntegerValues, Nothing, connection)
        ' Date_TimeOfDay returns IntegerValues, like the four date transforms before it. No date
        ' transform returns DoubleValues.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Date_TimeOfDay, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_DateTransforms, 1, 1, False, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoZeros, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.DateValues, clsDPProjectColumn.ValueTypeEnum.IntegerValues, Nothing, connection)
#End Region

#Region "Temporal Manipulation"

        ' TemporalDelay and TemporalWindow are Numeric_Integer with OptimizableValue. TargetValue
        ' and TargetOffset are Numeric_Double with OptimizableValue_AutoInitialized. All four
        ' start from 0.0.
        Dim tDelay As clsDPProcessingDefinitionParameter = New clsDPProcessingDefinitionParameter(clsDPProcessingDefinitionParameter.ParameterEnum.TemporalDelay, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue, 0.0, clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal, clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal, clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None)
        ' tWindow is constructed with the same arguments as tDelay except for
        ' ParameterEnum.TemporalWindow. It is built only once, so this single object is the one
        ' added to the list for all nine window-based calls below.
        Dim tWindow As clsDPProcessingDefinitionParameter = New clsDPProcessingDefinitionParameter(clsDPProcessingDefinitionParameter.ParameterEnum.TemporalWindow, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue, 0.0, clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal, clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal, clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None)

        ' From here until the next Clear, the list holds TemporalDelay alone, for Temporal_Lag,
        ' Temporal_Difference and Temporal_PercentDifference.
        newParameters.Clear()
        ' The Clear above removed valueOffset, so neither TargetOffset nor TargetValue reaches any
        ' temporal definition. tDelay is now the only entry, and the list count is 1.
        newParameters.Add(tDelay)
        ' The first flag is True only in this region, and every temporal definition sets it.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Lag, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Temporal_Values, 1, 1, True, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
        ' Temporal_Difference is registered with the same arguments as Temporal_Lag apart from the
        ' enum value, including the one-entry list that holds TemporalDelay.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Difference, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Temporal_Values, 1, 1, True, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
        ' Temporal_PercentDifference also matches Temporal_Lag. PercentDifference takes two inputs
        ' and carries NoNegativesOrZeros, but this definition has one input and
        ' NoSignRequirements, as every temporal definition does.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Temporal_PercentDifference, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Temporal_Values, 1, 1, True, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)

        ' TemporalWindow replaces TemporalDelay for every call from the moving average through
        ' linear regression, so no temporal definition receives both parameters.
        newParameters.Clear()
        ' After this Add the list again holds a single entry, TemporalWindow. It keeps that
        ' content until the end of the method, since no later Clear or Add follows.
        newParameters.Add(tWindow)
        ' Temporal_SimpleMovingAverage is the only call filed under
        ' Preprocessing_Temporal_Averaging. Apart from that tree node and the parameter in the
        ' list, its arguments match those of the delay-based calls above.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Temporal_SimpleMovingAverage, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Temporal_Averaging, 1, 1, True, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
        ' Temporal_Highest is filed under Preprocessing_Temporal_Sampling, the node used by
        ' Temporal_Highest, Temporal_Lowest and the two RowsSince calls.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Highest, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Temporal_Sampling, 1, 1, True, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
        ' Temporal_Lowest takes the same arguments as Temporal_Highest apart from the enum value,
        ' including the shared TemporalWindow parameter.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Lowest, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Temporal_Sampling, 1, 1, True, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
        ' RowsSinceHighest and RowsSinceLowest return IntegerValues. Every other window-based
        ' definition returns DoubleValues.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Temporal_RowsSinceHighest, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Temporal_Sampling, 1, 1, True, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.IntegerValues, newParameters, connection)
        ' Temporal_RowsSinceLowest matches Temporal_RowsSinceHighest in every argument except the
        ' enum value. Both keep the input type AllowAnyNumericValues, while their output is
        ' IntegerValues.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Temporal_RowsSinceLowest, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Temporal_Sampling, 1, 1, True, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.IntegerValues, newParameters, connection)

        ' The statistics group reuses the same TemporalWindow object as the averaging and sampling
        ' groups, so all of them share one initial value.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Variance, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Temporal_Statistics, 1, 1, True, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
        ' Temporal_StandardDeviation is registered under Preprocessing_Temporal_Statistics with
        ' the same arguments as Temporal_Variance, apart from the enum value.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Temporal_StandardDeviation, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Temporal_Statistics, 1, 1, True, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
        ' Temporal_StandardDeviationsFromMean also repeats Temporal_Variance's arguments. None of
        ' the statistics calls sets a sign requirement or a desired input characteristic, unlike
        ' the value comparisons that need NeedMean or NeedStandardDeviation.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Temporal_StandardDeviationsFromMean, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Temporal_Statistics, 1, 1, True, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
        ' Temporal_LinearRegression is the last call to receive newParameters. It matches the
        ' other three statistics calls in every argument except the enum value.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Temporal_LinearRegression, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Temporal_Statistics, 1, 1, True, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.DoubleValues, newParameters, connection)
        ' Temporal_CrossingData passes Nothing, so it gets no window even though the list still
        ' holds TemporalWindow. It is the only temporal definition with two inputs.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(Success, clsDPProcessingDefinition.InternalProcessingEnum.Temporal_CrossingData, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_Temporal_Comparisons, 2, 2, True, False, clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.WantSimilarRange, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, clsDPProjectColumn.ValueTypeEnum.BooleanValues, Nothing, connection)

#End Region

        ' The failure report is made once, after every definition has been checked. It uses the
        ' method found through reflection and the caller's errorMessage. Because errorMessage is
        ' ByRef, anything written into it reaches the caller.
        General_GenerateFailMessage(Success, MethodBase.GetCurrentMethod(), errorMessage, "")
        ' The method returns the same Success variable that was passed to every definition check
        ' and then to General_GenerateFailMessage. A caller therefore reads the overall outcome of
        ' all the checks from this Boolean alone.
        Return Success
    End Function

End Module
