' Computes derived values one row at a time. CalculateRow_Function asks the subclass for its
' processing type and reads any target or offset parameters. It then hands off to a single-row or
' temporal calculation, which reads the row's inputs or a lag-indexed history buffer through the
' MustOverride CalcData_ hooks and either writes output 1 or nulls the outputs. The rolling
' statistics and the linear regression share helper functions that return Double.MaxValue in place
' of a value when the window holds a null. The class also configures a layered network object
' (CalcNeural_Initialize) and a dimension-reduction projection wrapper (Projection_Initialize)
' from the same parameters, keeping both in protected fields that ReleaseResources frees and Clear
' only drops.
Partial Friend MustInherit Class clsDPCalculationObject
    Inherits clsDPObject

    ''' <summary>
    ''' Network built by CalcNeural_Initialize. It is Nothing until that runs, and ReleaseResources
    ''' releases it and sets it back to Nothing.
    ''' </summary>
    Protected m_CSWNetwork As clsNDCSWNetwork_Double
    ''' <summary>
    ''' Only CalcNeural_Initialize sets this, and only to True, when the LevenbergMarquardt learning
    ''' rule is chosen. Clear resets it to False, and nothing in this class resets it between two
    ''' initializations.
    ''' </summary>
    Protected m_CSWNetwork_CanUseAccelerator As Boolean
    ''' <summary>
    ''' Projection wrapper created by Projection_Initialize. Each call to that method assigns a new
    ''' instance here.
    ''' </summary>
    Protected m_Projection As JALDATIX.DimensionReduction.clsJALDATIXInputProjectionWrapper

#Region " Methods to be Overloaded in Implementation "
    ''' <summary>
    ''' Subclasses supply the row data through these hooks. The calculations address inputs from
    ''' index 1 and write results only to output 1. They call CalcData_SetOutputsToNull in place of
    ''' writing a value whenever a result cannot be produced.
    ''' </summary>
    Protected MustOverride Function CalcData_AnyInputValuesAreNull() As Boolean
    Protected MustOverride Function CalcData_InputValue(inputIndex As Integer) As Double
    Protected MustOverride Function CalcData_InputValueIsNull(inputIndex As Integer) As Boolean
    ''' <summary>
    ''' Read by CalculateRow_Function to choose which calculation runs for the row.
    ''' </summary>
    Protected MustOverride Function CalcData_InternalProcessingType() As clsDPProcessingDefinition.InternalProcessingEnum
    ''' <summary>
    ''' Serves as the loop bound for the multi-input calculations (Average, Maximum, Minimum,
    ''' Product, Sum) and as the network's input count during neural setup.
    ''' </summary>
    Protected MustOverride Function CalcData_NumberOfInputs() As Integer
    ''' <summary>
    ''' Used only to size the network's outputs in CalcNeural_Initialize.
    ''' </summary>
    Protected MustOverride Function CalcData_NumberOfOutputs() As Integer
    Protected MustOverride Function CalcData_SetOutputsToNull() As Boolean
    ''' <summary>
    ''' Despite the parameter name, the calculations pass an output index here, and every call in
    ''' this class passes 1.
    ''' </summary>
    Protected MustOverride Function CalcData_SetOutputValue(inputIndex As Integer, value As Double) As Boolean
    ''' <summary>
    ''' The calculations rely on valueIfNotAvailable being returned when a parameter is absent.
    ''' CalculateRow_Function uses the default of 0, while neural setup passes -1 and treats a
    ''' returned -1 as a missing parameter.
    ''' </summary>
    Public MustOverride Function CalcData_ParameterValue(parameterName As String, Optional valueIfNotAvailable As Double = 0) As Double
    ''' <summary>
    ''' The temporal calculations treat lag 0 as the current row and larger lags as older rows. This
    ''' is why the regression gives index 0 the largest x position and extrapolates one step beyond
    ''' it.
    ''' </summary>
    Protected MustOverride Function CalcData_TemporalBufferValue(lag As Integer) As Double
    Protected MustOverride Function CalcData_TemporalBufferValueIsNull(lag As Integer) As Boolean
    ''' <summary>
    ''' Plays two roles below. For Lag, Difference and PercentDifference it is the distance back,
    ''' reading index TemporalLag, so TemporalLag + 1 rows are involved. For Highest, Lowest, the
    ''' RowsSince calculations, mean, variance and regression it is the window length, covering
    ''' indices 0 to TemporalLag - 1.
    ''' </summary>
    Public MustOverride Function CalcData_TemporalLag() As Integer
#End Region

    ''' <summary>
    ''' Passes deferAddToDatabase straight to the base constructor. The network and projection
    ''' fields therefore start as Nothing until their initialize methods run.
    ''' </summary>
    Sub New(Optional ByVal deferAddToDatabase As Boolean = False)
        MyBase.New(deferAddToDatabase)

    End Sub

    ''' <summary>
    ''' Reports only the result of the base Clear_Object. Afterwards the network and projection
    ''' references are dropped without calling their ReleaseResources, which only ReleaseResources
    ''' does.
    ''' </summary>
    Public Overrides Function Clear() As Boolean
        Dim blnSuccess As Boolean

        blnSuccess = Me.Clear_Object()

        m_CSWNetwork = Nothing
        m_CSWNetwork_CanUseAccelerator = False
        m_Projection = Nothing

        Clear = blnSuccess
    End Function

    ''' <summary>
    ''' A False return from the network's release does not stop the projection from being released,
    ''' and each field is set to Nothing after its release, so a repeated call skips it. An
    ''' exception jumps to the Catch, so anything not yet reached keeps its reference, and the
    ''' method returns False.
    ''' </summary>
    Public Overrides Function ReleaseResources() As Boolean
        Dim blnSuccess As Boolean = True

        Try
            If Not m_CSWNetwork Is Nothing Then
                If Not m_CSWNetwork.ReleaseResources Then blnSuccess = False
                m_CSWNetwork = Nothing
            End If
            If Not m_Projection Is Nothing Then
                If Not m_Projection.ReleaseResources Then blnSuccess = False
                m_Projection = Nothing
            End If
        Catch excp As System.Exception
            blnSuccess = False
        End Try

        ReleaseResources = blnSuccess
    End Function

    ''' <summary>
    ''' Dispatches on the subclass's processing type and returns the chosen calculation's success
    ''' flag. Parameters are read here rather than inside the calculations, and fall back to the
    ''' hook's default of 0 when absent. For example, a missing TargetOffset gives NearValue a
    ''' zero-width window, so it always outputs 0. Any exception from a hook or a calculation, such
    ''' as an out-of-range OA date, is caught and turned into False.
    ''' </summary>
    Public Function CalculateRow_Function() As Boolean
        Dim blnSuccess As Boolean = True

        Try
            Select Case Me.CalcData_InternalProcessingType
                Case clsDPProcessingDefinition.InternalProcessingEnum.AbsoluteValue : blnSuccess = CalculateRow_AbsoluteValue()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Average : blnSuccess = CalculateRow_Average()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Ceiling : blnSuccess = CalculateRow_Ceiling()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Date_DayOfMonth : blnSuccess = CalculateRow_Date_DayOfMonth()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Date_DayOfWeek : blnSuccess = CalculateRow_Date_DayOfWeek()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Date_DayOfYear : blnSuccess = CalculateRow_Date_DayOfYear()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Date_Month : blnSuccess = CalculateRow_Date_Month()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Date_TimeOfDay : blnSuccess = CalculateRow_Date_TimeOfDay()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Difference : blnSuccess = CalculateRow_Difference()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Divide : blnSuccess = CalculateRow_Divide()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Floor : blnSuccess = CalculateRow_Floor()
                Case clsDPProcessingDefinition.InternalProcessingEnum.GreaterThanData : blnSuccess = CalculateRow_GreaterThanData()
                ' GreaterThanValue compares input 1 against the TargetValue parameter, not against
                ' a second input.
                Case clsDPProcessingDefinition.InternalProcessingEnum.GreaterThanValue
                    Dim dblTargetValue As Double

                    dblTargetValue = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetValue))
                    blnSuccess = CalculateRow_GreaterThanValue(dblTargetValue)
                Case clsDPProcessingDefinition.InternalProcessingEnum.HyperbolicCosecant : blnSuccess = CalculateRow_HyperbolicCosecant()
                Case clsDPProcessingDefinition.InternalProcessingEnum.HyperbolicCosine : blnSuccess = CalculateRow_HyperbolicCosine()
                Case clsDPProcessingDefinition.InternalProcessingEnum.HyperbolicCotangent : blnSuccess = CalculateRow_HyperbolicCotangent()
                Case clsDPProcessingDefinition.InternalProcessingEnum.HyperbolicSecant : blnSuccess = CalculateRow_HyperbolicSecant()
                Case clsDPProcessingDefinition.InternalProcessingEnum.HyperbolicSine : blnSuccess = CalculateRow_HyperbolicSine()
                Case clsDPProcessingDefinition.InternalProcessingEnum.HyperbolicTangent : blnSuccess = CalculateRow_HyperbolicTangent()
                Case clsDPProcessingDefinition.InternalProcessingEnum.LessThanData : blnSuccess = CalculateRow_LessThanData()
                ' Mirrors GreaterThanValue: the TargetValue parameter is the fixed threshold for
                ' input 1.
                Case clsDPProcessingDefinition.InternalProcessingEnum.LessThanValue
                    Dim dblTargetValue As Double

                    dblTargetValue = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetValue))
                    blnSuccess = CalculateRow_LessThanValue(dblTargetValue)
                Case clsDPProcessingDefinition.InternalProcessingEnum.Log : blnSuccess = CalculateRow_Log()
                Case clsDPProcessingDefinition.InternalProcessingEnum.LogicalAnd : blnSuccess = CalculateRow_LogicalAnd()
                Case clsDPProcessingDefinition.InternalProcessingEnum.LogicalOr : blnSuccess = CalculateRow_LogicalOr()
                Case clsDPProcessingDefinition.InternalProcessingEnum.LogicalXOr : blnSuccess = CalculateRow_LogicalXOr()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Maximum : blnSuccess = CalculateRow_Maximum()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Minimum : blnSuccess = CalculateRow_Minimum()
                ' NearData is given the TargetOffset parameter as the half-width of its window,
                ' despite the local's name. Input 2 supplies the centre of that window.
                Case clsDPProcessingDefinition.InternalProcessingEnum.NearData
                    Dim dblTargetValue As Double

                    dblTargetValue = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetOffset))
                    blnSuccess = CalculateRow_NearData(dblTargetValue)
                ' NearValue needs both parameters: TargetValue is the centre of the window and
                ' TargetOffset is its half-width.
                Case clsDPProcessingDefinition.InternalProcessingEnum.NearValue
                    Dim dblTargetValue As Double
                    Dim dblOffset As Double

                    dblTargetValue = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetValue))
                    dblOffset = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetOffset))
                    blnSuccess = CalculateRow_NearValue(dblTargetValue, dblOffset)
                Case clsDPProcessingDefinition.InternalProcessingEnum.PercentDifference : blnSuccess = CalculateRow_PercentDifference()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Product : blnSuccess = CalculateRow_Product()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Reciprocal : blnSuccess = CalculateRow_Reciprocal()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Round : blnSuccess = CalculateRow_Round()
                Case clsDPProcessingDefinition.InternalProcessingEnum.SingleRowStochastic : blnSuccess = CalculateRow_SingleRowStochastic()
                ' The soft comparisons take their scale from TargetOffset. The Value forms also
                ' read TargetValue as the reference point in place of input 2.
                Case clsDPProcessingDefinition.InternalProcessingEnum.SoftGreaterThanData
                    Dim dblOffset As Double

                    dblOffset = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetOffset))
                    blnSuccess = CalculateRow_SoftGreaterThanData(dblOffset)
                Case clsDPProcessingDefinition.InternalProcessingEnum.SoftGreaterThanValue
                    Dim dblTargetValue As Double
                    Dim dblOffset As Double

                    dblTargetValue = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetValue))
                    dblOffset = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetOffset))
                    blnSuccess = CalculateRow_SoftGreaterThanValue(dblTargetValue, dblOffset)
                Case clsDPProcessingDefinition.InternalProcessingEnum.SoftLessThanData
                    Dim dblOffset As Double

                    dblOffset = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetOffset))
                    blnSuccess = CalculateRow_SoftLessThanData(dblOffset)
                Case clsDPProcessingDefinition.InternalProcessingEnum.SoftLessThanValue
                    Dim dblTargetValue As Double
                    Dim dblOffset As Double

                    dblTargetValue = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetValue))
                    dblOffset = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetOffset))
                    blnSuccess = CalculateRow_SoftLessThanValue(dblTargetValue, dblOffset)
                Case clsDPProcessingDefinition.InternalProcessingEnum.SoftNearData
                    Dim dblOffset As Double

                    dblOffset = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetOffset))
                    blnSuccess = CalculateRow_SoftNearData(dblOffset)
                Case clsDPProcessingDefinition.InternalProcessingEnum.SoftNearValue
                    Dim dblTargetValue As Double
                    Dim dblOffset As Double

                    dblTargetValue = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetValue))
                    dblOffset = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetOffset))
                    blnSuccess = CalculateRow_SoftNearValue(dblTargetValue, dblOffset)
                Case clsDPProcessingDefinition.InternalProcessingEnum.Square : blnSuccess = CalculateRow_Square()
                Case clsDPProcessingDefinition.InternalProcessingEnum.SquareRoot : blnSuccess = CalculateRow_SquareRoot()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Sum : blnSuccess = CalculateRow_Sum()

                ' The temporal cases read from the subclass's lag-indexed buffer instead of from
                ' the row's inputs.
                Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_CrossingData : blnSuccess = CalculateRow_Temporal_CrossingData()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Difference : blnSuccess = CalculateRow_Temporal_Difference()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Highest : blnSuccess = CalculateRow_Temporal_Highest()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Lag : blnSuccess = CalculateRow_Temporal_Lag()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_LinearRegression : blnSuccess = CalculateRow_Temporal_LinearRegression()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Lowest : blnSuccess = CalculateRow_Temporal_Lowest()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_PercentDifference : blnSuccess = CalculateRow_Temporal_PercentDifference()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_RowsSinceHighest : blnSuccess = CalculateRow_Temporal_RowsSinceHighest()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_RowsSinceLowest : blnSuccess = CalculateRow_Temporal_RowsSinceLowest()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_SimpleMovingAverage : blnSuccess = CalculateRow_Temporal_SimpleMovingAverage()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_StandardDeviation : blnSuccess = CalculateRow_Temporal_StandardDeviation()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_StandardDeviationsFromMean : blnSuccess = CalculateRow_Temporal_StandardDeviationsFromMean()
                Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Variance : blnSuccess = CalculateRow_Temporal_Variance()

                ' Any processing type not listed above returns False without touching the outputs.
                ' This includes the InputProjection_ values that
                ' InputProjectionAlgorithmForInternalID maps.
                Case Else
                    blnSuccess = False

            End Select
        Catch excp As System.Exception
            blnSuccess = False
        End Try

        CalculateRow_Function = blnSuccess
    End Function

#Region " Single Row Calculations "

    ''' <summary>
    ''' Most single-row calculations share one pattern: if any input is null every output is nulled,
    ''' and otherwise output 1 receives the result. AbsoluteValue returns what the output hooks
    ''' report, while the other calculations return True once they have run.
    ''' </summary>
    Protected Function CalculateRow_AbsoluteValue() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            blnSuccess = Me.CalcData_SetOutputsToNull
        Else
            blnSuccess = Me.CalcData_SetOutputValue(1, Math.Abs(Me.CalcData_InputValue(1)))
        End If

        CalculateRow_AbsoluteValue = blnSuccess
    End Function

    ''' <summary>
    ''' Averages only the non-null inputs, so a null shrinks the divisor instead of counting as
    ''' zero: inputs 2, null and 4 give 6 / 2 = 3. The output is nulled only when there are no
    ''' inputs or every input is null.
    ''' </summary>
    Protected Function CalculateRow_Average() As Boolean
        Dim blnSuccess As Boolean = True
        Dim intCount As Integer
        Dim dblSum As Double

        dblSum = 0
        intCount = 0

        If Me.CalcData_NumberOfInputs > 0 Then
            For intIndex = 1 To Me.CalcData_NumberOfInputs
                If Not Me.CalcData_InputValueIsNull(intIndex) Then
                    dblSum += Me.CalcData_InputValue(intIndex)
                    intCount += 1
                End If
            Next intIndex
        End If

        If intCount > 0 Then
            Me.CalcData_SetOutputValue(1, dblSum / intCount)
        Else
            Me.CalcData_SetOutputsToNull()
        End If

        CalculateRow_Average = blnSuccess
    End Function

    ''' <summary>
    ''' Math.Ceiling rounds toward positive infinity, so 2.1 gives 3 and -2.1 gives -2.
    ''' </summary>
    Protected Function CalculateRow_Ceiling() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Math.Ceiling(Me.CalcData_InputValue(1)))
        End If

        CalculateRow_Ceiling = blnSuccess
    End Function

    ''' <summary>
    ''' The input is read as an OLE Automation date, where the whole part counts days and the
    ''' fraction is the time of day. Date.FromOADate throws for values outside its accepted range,
    ''' and CalculateRow_Function turns that exception into a False result.
    ''' </summary>
    Protected Function CalculateRow_Date_DayOfMonth() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Dim dteDate As Date

            dteDate = Date.FromOADate(Me.CalcData_InputValue(1))
            Me.CalcData_SetOutputValue(1, dteDate.Day)

        End If

        CalculateRow_Date_DayOfMonth = blnSuccess
    End Function

    ''' <summary>
    ''' The DayOfWeek enumeration is written as its underlying number, from Sunday = 0 to Saturday =
    ''' 6.
    ''' </summary>
    Protected Function CalculateRow_Date_DayOfWeek() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Dim dteDate As Date

            dteDate = Date.FromOADate(Me.CalcData_InputValue(1))
            Me.CalcData_SetOutputValue(1, dteDate.DayOfWeek)

        End If

        CalculateRow_Date_DayOfWeek = blnSuccess
    End Function

    ''' <summary>
    ''' DayOfYear runs from 1 to 365, or to 366 in leap years, for the date the OA value decodes to.
    ''' </summary>
    Protected Function CalculateRow_Date_DayOfYear() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Dim dteDate As Date

            dteDate = Date.FromOADate(Me.CalcData_InputValue(1))
            Me.CalcData_SetOutputValue(1, dteDate.DayOfYear)

        End If

        CalculateRow_Date_DayOfYear = blnSuccess
    End Function

    ''' <summary>
    ''' Writes the month number, from 1 to 12, of the OA date.
    ''' </summary>
    Protected Function CalculateRow_Date_Month() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Dim dteDate As Date

            dteDate = Date.FromOADate(Me.CalcData_InputValue(1))
            Me.CalcData_SetOutputValue(1, dteDate.Month)

        End If

        CalculateRow_Date_Month = blnSuccess
    End Function

    ''' <summary>
    ''' Keeps only the fractional part of the OA value, which is the time of day as a fraction of 24
    ''' hours: 45000.75 gives 0.75, which is 18:00. Negative values subtract the ceiling instead of
    ''' the floor, so the fraction keeps the input's sign: -1.25 gives -0.25. Zero takes the second
    ''' branch and gives 0.
    ''' </summary>
    Protected Function CalculateRow_Date_TimeOfDay() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            If Me.CalcData_InputValue(1) > 0 Then
                Me.CalcData_SetOutputValue(1, Me.CalcData_InputValue(1) - Math.Floor(Me.CalcData_InputValue(1)))
            Else
                Me.CalcData_SetOutputValue(1, Me.CalcData_InputValue(1) - Math.Ceiling(Me.CalcData_InputValue(1)))
            End If
        End If

        CalculateRow_Date_TimeOfDay = blnSuccess
    End Function

    ''' <summary>
    ''' Order matters: the result is input 1 minus input 2, so inputs 7 and 3 give 4.
    ''' </summary>
    Protected Function CalculateRow_Difference() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Me.CalcData_InputValue(1) - Me.CalcData_InputValue(2))
        End If

        CalculateRow_Difference = blnSuccess
    End Function

    ''' <summary>
    ''' A zero divisor nulls the outputs instead of yielding infinity. Because OrElse
    ''' short-circuits, input 2's value is not read when a null has already been found.
    ''' </summary>
    Protected Function CalculateRow_Divide() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull OrElse Me.CalcData_InputValue(2) = 0 Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Me.CalcData_InputValue(1) / Me.CalcData_InputValue(2))
        End If

        CalculateRow_Divide = blnSuccess
    End Function

    ''' <summary>
    ''' Math.Floor rounds toward negative infinity, so 2.9 gives 2 and -2.1 gives -3.
    ''' </summary>
    Protected Function CalculateRow_Floor() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Math.Floor(Me.CalcData_InputValue(1)))
        End If

        CalculateRow_Floor = blnSuccess
    End Function

    ''' <summary>
    ''' In Visual Basic, CInt of a Boolean gives -1 for True and 0 for False. The output is
    ''' therefore -1 when input 1 exceeds input 2 and 0 otherwise, including when the two are equal.
    ''' The other hard comparisons and logical operations below use the same -1/0 encoding.
    ''' </summary>
    Protected Function CalculateRow_GreaterThanData() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, CInt(Me.CalcData_InputValue(1) > Me.CalcData_InputValue(2)))
        End If

        CalculateRow_GreaterThanData = blnSuccess
    End Function

    ''' <summary>
    ''' Same -1/0 encoding as GreaterThanData, but input 1 is compared against the parameter value:
    ''' with a target of 10, an input of 10 gives 0 and 10.5 gives -1.
    ''' </summary>
    Protected Function CalculateRow_GreaterThanValue(ByVal targetValue As Double) As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, CInt(Me.CalcData_InputValue(1) > targetValue))
        End If

        CalculateRow_GreaterThanValue = blnSuccess
    End Function

    ''' <summary>
    ''' Nulls the outputs at 0, where the denominator is zero. It also nulls them whenever either
    ''' exponential overflows to infinity, which for doubles happens once |x| is above roughly
    ''' 709.78.
    ''' </summary>
    Protected Function CalculateRow_HyperbolicCosecant() As Boolean
        ' csch(x) = 2 / [exp(x) - exp(-x)]
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull OrElse Me.CalcData_InputValue(1) = 0 Then
            Me.CalcData_SetOutputsToNull()
        Else
            Dim dblInput As Double

            dblInput = Me.CalcData_InputValue(1)
            If Double.IsInfinity(Math.Exp(dblInput)) OrElse Double.IsInfinity(Math.Exp(-dblInput)) Then
                Me.CalcData_SetOutputsToNull()
            Else
                Me.CalcData_SetOutputValue(1, 2 / (Math.Exp(dblInput) - Math.Exp(-dblInput)))
            End If
        End If

        CalculateRow_HyperbolicCosecant = blnSuccess
    End Function

    ''' <summary>
    ''' Both exponentials are checked before use, so an input beyond roughly ±709.78 nulls the
    ''' outputs instead of writing infinity.
    ''' </summary>
    Protected Function CalculateRow_HyperbolicCosine() As Boolean
        ' cosh(x) = 0.5 * [exp(x) + exp(-x)]
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Dim dblInput As Double

            dblInput = Me.CalcData_InputValue(1)
            If Double.IsInfinity(Math.Exp(dblInput)) OrElse Double.IsInfinity(Math.Exp(-dblInput)) Then
                Me.CalcData_SetOutputsToNull()
            Else
                Me.CalcData_SetOutputValue(1, (Math.Exp(dblInput) + Math.Exp(-dblInput)) / 2)
            End If
        End If

        CalculateRow_HyperbolicCosine = blnSuccess
    End Function

    ''' <summary>
    ''' Zero is rejected up front because the denominator vanishes there. Overflow of either
    ''' exponential also nulls the outputs, even though the ratio itself would approach ±1.
    ''' </summary>
    Protected Function CalculateRow_HyperbolicCotangent() As Boolean
        ' coth(x) = [exp(x) + exp(-x)] / [exp(x) - exp(-x)]
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull OrElse Me.CalcData_InputValue(1) = 0 Then
            Me.CalcData_SetOutputsToNull()
        Else
            Dim dblInput As Double

            dblInput = Me.CalcData_InputValue(1)
            If Double.IsInfinity(Math.Exp(dblInput)) OrElse Double.IsInfinity(Math.Exp(-dblInput)) Then
                Me.CalcData_SetOutputsToNull()
            Else
                Me.CalcData_SetOutputValue(1, (Math.Exp(dblInput) + Math.Exp(-dblInput)) / (Math.Exp(dblInput) - Math.Exp(-dblInput)))
            End If
        End If

        CalculateRow_HyperbolicCotangent = blnSuccess
    End Function

    ''' <summary>
    ''' Because the overflow check comes first, a large |x| nulls the outputs instead of producing
    ''' the near-zero value the formula tends to.
    ''' </summary>
    Protected Function CalculateRow_HyperbolicSecant() As Boolean
        ' sech(x) = 2 / [exp(x) + exp(-x)]
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Dim dblInput As Double

            dblInput = Me.CalcData_InputValue(1)
            If Double.IsInfinity(Math.Exp(dblInput)) OrElse Double.IsInfinity(Math.Exp(-dblInput)) Then
                Me.CalcData_SetOutputsToNull()
            Else
                Me.CalcData_SetOutputValue(1, 2 / (Math.Exp(dblInput) + Math.Exp(-dblInput)))
            End If
        End If

        CalculateRow_HyperbolicSecant = blnSuccess
    End Function

    ''' <summary>
    ''' A large |x| nulls the outputs, through the same overflow check as the other hyperbolic
    ''' functions.
    ''' </summary>
    Protected Function CalculateRow_HyperbolicSine() As Boolean
        ' sinh(x) = 0.5 * [exp(x) - exp(-x)]
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Dim dblInput As Double

            dblInput = Me.CalcData_InputValue(1)
            If Double.IsInfinity(Math.Exp(dblInput)) OrElse Double.IsInfinity(Math.Exp(-dblInput)) Then
                Me.CalcData_SetOutputsToNull()
            Else
                Me.CalcData_SetOutputValue(1, (Math.Exp(dblInput) - Math.Exp(-dblInput)) / 2)
            End If
        End If

        CalculateRow_HyperbolicSine = blnSuccess
    End Function

    ''' <summary>
    ''' A large |x| gives null here rather than ±1, because both exponentials are tested for
    ''' overflow before the ratio is formed.
    ''' </summary>
    Protected Function CalculateRow_HyperbolicTangent() As Boolean
        'TANH(x) = [exp(x) - exp(-x)] / [exp(x) + exp(-x)]
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Dim dblInput As Double

            dblInput = Me.CalcData_InputValue(1)
            If Double.IsInfinity(Math.Exp(dblInput)) OrElse Double.IsInfinity(Math.Exp(-dblInput)) Then
                Me.CalcData_SetOutputsToNull()
            Else
                Me.CalcData_SetOutputValue(1, (Math.Exp(dblInput) - Math.Exp(-dblInput)) / (Math.Exp(dblInput) + Math.Exp(-dblInput)))
            End If
        End If

        CalculateRow_HyperbolicTangent = blnSuccess
    End Function

    ''' <summary>
    ''' Writes -1 when input 1 is strictly below input 2 and 0 otherwise, using the CInt encoding
    ''' described at GreaterThanData.
    ''' </summary>
    Protected Function CalculateRow_LessThanData() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, CInt(Me.CalcData_InputValue(1) < Me.CalcData_InputValue(2)))
        End If

        CalculateRow_LessThanData = blnSuccess
    End Function

    ''' <summary>
    ''' Writes -1 when input 1 is strictly below the TargetValue parameter and 0 otherwise.
    ''' </summary>
    Protected Function CalculateRow_LessThanValue(ByVal targetValue As Double) As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, CInt(Me.CalcData_InputValue(1) < targetValue))
        End If

        CalculateRow_LessThanValue = blnSuccess
    End Function

    ''' <summary>
    ''' Natural logarithm: an input of e gives 1. Zero and negative inputs null the outputs instead
    ''' of producing negative infinity or NaN.
    ''' </summary>
    Protected Function CalculateRow_Log() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull OrElse Me.CalcData_InputValue(1) <= 0 Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Math.Log(Me.CalcData_InputValue(1)))
        End If

        CalculateRow_Log = blnSuccess
    End Function

    ''' <summary>
    ''' CBool treats any nonzero double as True and 0 as False, so 0.5 and -3 both count as True.
    ''' Inputs 2 and 0 give 0, and inputs 2 and 5 give -1.
    ''' </summary>
    Protected Function CalculateRow_LogicalAnd() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, CInt((CBool(Me.CalcData_InputValue(1)) AndAlso CBool(Me.CalcData_InputValue(2)))))
        End If

        CalculateRow_LogicalAnd = blnSuccess
    End Function

    ''' <summary>
    ''' Inputs 0 and 0 give 0; any nonzero input gives -1.
    ''' </summary>
    Protected Function CalculateRow_LogicalOr() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, CInt((CBool(Me.CalcData_InputValue(1)) OrElse CBool(Me.CalcData_InputValue(2)))))
        End If

        CalculateRow_LogicalOr = blnSuccess
    End Function

    ''' <summary>
    ''' Inputs 1 and 1 give 0, and inputs 1 and 0 give -1, because both nonzero values convert to
    ''' True.
    ''' </summary>
    Protected Function CalculateRow_LogicalXOr() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, CInt((CBool(Me.CalcData_InputValue(1)) Xor CBool(Me.CalcData_InputValue(2)))))
        End If

        CalculateRow_LogicalXOr = blnSuccess
    End Function

    ''' <summary>
    ''' Double.MinValue marks that no value has been seen yet. Null inputs are skipped, and the
    ''' outputs are nulled when nothing exceeded the marker. That happens with no inputs, with all
    ''' inputs null, or when the only values equal Double.MinValue. Inputs 3, null and -1 give 3.
    ''' </summary>
    Protected Function CalculateRow_Maximum() As Boolean
        Dim blnSuccess As Boolean = True
        Dim dblMaximum As Double

        dblMaximum = Double.MinValue

        If Me.CalcData_NumberOfInputs > 0 Then
            For intIndex = 1 To Me.CalcData_NumberOfInputs
                If Not Me.CalcData_InputValueIsNull(intIndex) AndAlso Me.CalcData_InputValue(intIndex) > dblMaximum Then dblMaximum = Me.CalcData_InputValue(intIndex)
            Next intIndex
        End If

        If dblMaximum > Double.MinValue Then
            Me.CalcData_SetOutputValue(1, dblMaximum)
        Else
            Me.CalcData_SetOutputsToNull()
        End If

        CalculateRow_Maximum = blnSuccess
    End Function

    ''' <summary>
    ''' Mirror of Maximum with Double.MaxValue as the marker. Inputs 3, null and -1 give -1, and
    ''' all-null inputs null the outputs.
    ''' </summary>
    Protected Function CalculateRow_Minimum() As Boolean
        Dim blnSuccess As Boolean = True
        Dim dblMinimum As Double

        dblMinimum = Double.MaxValue

        If Me.CalcData_NumberOfInputs > 0 Then
            For intIndex = 1 To Me.CalcData_NumberOfInputs
                If Not Me.CalcData_InputValueIsNull(intIndex) AndAlso Me.CalcData_InputValue(intIndex) < dblMinimum Then dblMinimum = Me.CalcData_InputValue(intIndex)
            Next intIndex
        End If

        If dblMinimum < Double.MaxValue Then
            Me.CalcData_SetOutputValue(1, dblMinimum)
        Else
            Me.CalcData_SetOutputsToNull()
        End If

        CalculateRow_Minimum = blnSuccess
    End Function

    ''' <summary>
    ''' Open window around input 2: the output is -1 when input 1 lies strictly between input 2 -
    ''' offset and input 2 + offset, and 0 otherwise. With input 2 = 10 and an offset of 2, 11.9
    ''' gives -1 and 12 gives 0. A zero or negative offset leaves the window empty, so the output is
    ''' 0.
    ''' </summary>
    Protected Function CalculateRow_NearData(ByVal offset As Double) As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, CInt((Me.CalcData_InputValue(1) > (Me.CalcData_InputValue(2) - offset)) AndAlso (Me.CalcData_InputValue(1) < (Me.CalcData_InputValue(2) + offset))))
        End If

        CalculateRow_NearData = blnSuccess
    End Function

    ''' <summary>
    ''' Same open window as NearData, centred on the TargetValue parameter instead of input 2: a
    ''' target of 100 and an offset of 5 give -1 for 103 and 0 for 95.
    ''' </summary>
    Protected Function CalculateRow_NearValue(ByVal targetValue As Double, offset As Double) As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, CInt((Me.CalcData_InputValue(1) > (targetValue - offset)) AndAlso (Me.CalcData_InputValue(1) < (targetValue + offset))))
        End If

        CalculateRow_NearValue = blnSuccess
    End Function

    ''' <summary>
    ''' Change from input 1 to input 2 as a fraction of input 1, not multiplied by 100: inputs 50
    ''' and 40 give (50 - 40) / 50 = 0.2. Input 1 is the base, so an input 1 of 0 nulls the outputs.
    ''' </summary>
    Protected Function CalculateRow_PercentDifference() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull OrElse Me.CalcData_InputValue(1) = 0 Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, (Me.CalcData_InputValue(1) - Me.CalcData_InputValue(2)) / Me.CalcData_InputValue(1))
        End If

        CalculateRow_PercentDifference = blnSuccess
    End Function


    ''' <summary>
    ''' Multiplies the non-null inputs, starting from 1. intCount distinguishes having no usable
    ''' inputs, which nulls the outputs, from a product that really is 1. Inputs 2, null and 3 give
    ''' 6.
    ''' </summary>
    Protected Function CalculateRow_Product() As Boolean
        Dim blnSuccess As Boolean = True
        Dim dblProduct As Double
        Dim intCount As Integer

        dblProduct = 1
        intCount = 0

        If Me.CalcData_NumberOfInputs > 0 Then
            For intIndex = 1 To Me.CalcData_NumberOfInputs
                If Not Me.CalcData_InputValueIsNull(intIndex) Then
                    dblProduct *= Me.CalcData_InputValue(intIndex)
                    intCount += 1
                End If
            Next intIndex
        End If

        If intCount = 0 Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, dblProduct)
        End If

        CalculateRow_Product = blnSuccess
    End Function

    ''' <summary>
    ''' An input of 0 nulls the outputs instead of producing infinity; an input of 4 gives 0.25.
    ''' </summary>
    Protected Function CalculateRow_Reciprocal() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull OrElse Me.CalcData_InputValue(1) = 0 Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, 1 / Me.CalcData_InputValue(1))
        End If

        CalculateRow_Reciprocal = blnSuccess
    End Function

    ''' <summary>
    ''' Math.Round with no mode argument rounds halves to the nearest even number, so 2.5 gives 2
    ''' and 3.5 gives 4.
    ''' </summary>
    Protected Function CalculateRow_Round() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Math.Round(Me.CalcData_InputValue(1)))
        End If

        CalculateRow_Round = blnSuccess
    End Function

    ''' <summary>
    ''' Smooth form of GreaterThanData: the tanh of the difference times 2 * 3.1415 / offset,
    ''' ranging from -1 to 1 and passing through 0 when the inputs are equal. Here a positive value
    ''' means greater, whereas the hard comparisons encode True as -1. With inputs 5 and 4 and an
    ''' offset of 2 the argument is 3.1415, giving about 0.996. A smaller offset makes the
    ''' transition sharper.
    ''' </summary>
    Protected Function CalculateRow_SoftGreaterThanData(ByVal offset As Double) As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Math.Tanh((Me.CalcData_InputValue(1) - Me.CalcData_InputValue(2)) * 2 * 3.1415 / offset))
        End If

        CalculateRow_SoftGreaterThanData = blnSuccess
    End Function

    ''' <summary>
    ''' Same curve as SoftGreaterThanData with the TargetValue parameter in place of input 2: a
    ''' target of 10, an offset of 4 and an input of 11 give tanh(1.57075), about 0.917.
    ''' </summary>
    Protected Function CalculateRow_SoftGreaterThanValue(ByVal targetValue As Double, offset As Double) As Boolean
        Dim blnSuccess As Boolean = True
        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Math.Tanh((Me.CalcData_InputValue(1) - targetValue) * 2 * 3.1415 / offset))
        End If

        CalculateRow_SoftGreaterThanValue = blnSuccess
    End Function

    ''' <summary>
    ''' The difference is reversed, input 2 minus input 1, so the output is positive when input 1 is
    ''' below input 2.
    ''' </summary>
    Protected Function CalculateRow_SoftLessThanData(ByVal offset As Double) As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Math.Tanh((Me.CalcData_InputValue(2) - Me.CalcData_InputValue(1)) * 2 * 3.1415 / offset))
        End If

        CalculateRow_SoftLessThanData = blnSuccess
    End Function

    ''' <summary>
    ''' Positive when input 1 is below the TargetValue parameter and negative above it, reaching 0
    ''' when the two are equal.
    ''' </summary>
    Protected Function CalculateRow_SoftLessThanValue(ByVal targetValue As Double, offset As Double) As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Math.Tanh((targetValue - Me.CalcData_InputValue(1)) * 2 * 3.1415 / offset))
        End If

        CalculateRow_SoftLessThanValue = blnSuccess
    End Function

    ''' <summary>
    ''' Bell-shaped closeness score exp(-(input 1 - input 2)^2 / (0.1 * offset^2)). It is 1 when the
    ''' inputs are equal and falls toward 0 with distance. With a difference of 1 and an offset of 2
    ''' the exponent is -1 / 0.4 = -2.5, giving about 0.082. A smaller offset narrows the bell.
    ''' </summary>
    Protected Function CalculateRow_SoftNearData(ByVal offset As Double) As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Math.Exp(-1 * Math.Pow(Me.CalcData_InputValue(1) - Me.CalcData_InputValue(2), 2) / (0.1 * Math.Pow(offset, 2))))
        End If

        CalculateRow_SoftNearData = blnSuccess
    End Function

    ''' <summary>
    ''' Same bell curve as SoftNearData, centred on the TargetValue parameter: an input equal to the
    ''' target gives 1.
    ''' </summary>
    Protected Function CalculateRow_SoftNearValue(ByVal targetValue As Double, offset As Double) As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Math.Exp(-1 * Math.Pow(Me.CalcData_InputValue(1) - targetValue, 2) / (0.1 * Math.Pow(offset, 2))))
        End If

        CalculateRow_SoftNearValue = blnSuccess
    End Function

    ''' <summary>
    ''' Squaring makes the sign disappear: -3 and 3 both give 9.
    ''' </summary>
    Protected Function CalculateRow_Square() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Me.CalcData_InputValue(1) ^ 2)
        End If

        CalculateRow_Square = blnSuccess
    End Function

    ''' <summary>
    ''' Zero is grouped with negative inputs and nulls the outputs, so an input of 0 does not give
    ''' 0. An input of 9 gives 3.
    ''' </summary>
    Protected Function CalculateRow_SquareRoot() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull OrElse Me.CalcData_InputValue(1) <= 0 Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Math.Sqrt(Me.CalcData_InputValue(1)))
        End If

        CalculateRow_SquareRoot = blnSuccess
    End Function

    ''' <summary>
    ''' Places input 3 within the range from input 2 (scored 0) to input 1 (scored 100): inputs 20,
    ''' 10 and 15 give 100 * 5 / 10 = 50. Values outside the range give results below 0 or above
    ''' 100. Equal inputs 1 and 2 null the outputs, which avoids dividing by zero.
    ''' </summary>
    Protected Function CalculateRow_SingleRowStochastic() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_AnyInputValuesAreNull OrElse Me.CalcData_InputValue(1) = Me.CalcData_InputValue(2) Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, 100 * (Me.CalcData_InputValue(3) - Me.CalcData_InputValue(2)) / (Me.CalcData_InputValue(1) - Me.CalcData_InputValue(2)))
        End If


        CalculateRow_SingleRowStochastic = blnSuccess
    End Function

    ''' <summary>
    ''' Adds the non-null inputs. The count of non-null inputs, not the sum, decides whether the
    ''' outputs are nulled, so inputs that add up to 0 still give 0.
    ''' </summary>
    Protected Function CalculateRow_Sum() As Boolean
        Dim blnSuccess As Boolean = True
        Dim intCount As Integer
        Dim dblSum As Double

        dblSum = 0
        intCount = 0

        If Me.CalcData_NumberOfInputs > 0 Then
            For intIndex = 1 To Me.CalcData_NumberOfInputs
                If Not Me.CalcData_InputValueIsNull(intIndex) Then
                    dblSum += Me.CalcData_InputValue(intIndex)
                    intCount += 1
                End If
            Next intIndex
        End If

        If intCount = 0 Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, dblSum)
        End If

        CalculateRow_Sum = blnSuccess
    End Function
#End Region

#Region " Single Temporal Row Calculations"
    ''' <summary>
    ''' Compares the current buffer value (lag 0) with the previous one (lag 1) and ignores
    ''' TemporalLag. It writes -1 when they differ, 0 when they are equal, and nulls the outputs if
    ''' either value is null.
    ''' </summary>
    Protected Function CalculateRow_Temporal_CrossingData() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_TemporalBufferValueIsNull(0) OrElse Me.CalcData_TemporalBufferValueIsNull(1) Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, CInt((Not Me.CalcData_TemporalBufferValue(0) = Me.CalcData_TemporalBufferValue(1))))
        End If

        CalculateRow_Temporal_CrossingData = blnSuccess
    End Function

    ''' <summary>
    ''' Current value minus the value TemporalLag rows back: with a lag of 3, a current value of 12
    ''' and 9 three rows back, the output is 3. Only those two buffer entries must be non-null.
    ''' </summary>
    Protected Function CalculateRow_Temporal_Difference() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_TemporalBufferValueIsNull(0) OrElse Me.CalcData_TemporalBufferValueIsNull(Me.CalcData_TemporalLag) Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Me.CalcData_TemporalBufferValue(0) - Me.CalcData_TemporalBufferValue(Me.CalcData_TemporalLag))
        End If

        CalculateRow_Temporal_Difference = blnSuccess
    End Function

    ''' <summary>
    ''' Scans lags 0 to TemporalLag - 1, so a lag of 5 covers the current row and the four before
    ''' it. Unlike the single-row Maximum, a null anywhere in the window nulls the outputs instead
    ''' of being skipped.
    ''' </summary>
    Protected Function CalculateRow_Temporal_Highest() As Boolean
        Dim blnSuccess As Boolean = True
        Dim dblHighest As Double
        Dim blnHasNullValue As Boolean

        dblHighest = Double.MinValue
        blnHasNullValue = False

        For intLagIndex As Integer = 0 To Me.CalcData_TemporalLag - 1
            If Me.CalcData_TemporalBufferValueIsNull(intLagIndex) Then
                blnHasNullValue = True
                Exit For
            ElseIf Me.CalcData_TemporalBufferValue(intLagIndex) > dblHighest Then
                dblHighest = Me.CalcData_TemporalBufferValue(intLagIndex)
            End If
        Next intLagIndex

        If blnHasNullValue Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, dblHighest)
        End If

        CalculateRow_Temporal_Highest = blnSuccess
    End Function

    ''' <summary>
    ''' Copies the value from TemporalLag rows back: with a lag of 2, the output is the buffer value
    ''' two rows before the current one.
    ''' </summary>
    Protected Function CalculateRow_Temporal_Lag() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_TemporalBufferValueIsNull(Me.CalcData_TemporalLag) Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, Me.CalcData_TemporalBufferValue(Me.CalcData_TemporalLag))
        End If

        CalculateRow_Temporal_Lag = blnSuccess
    End Function

    ''' <summary>
    ''' CalcData_TemporalLinearRegressionValue returns Double.MaxValue when the window holds a null,
    ''' and that marker is turned into null outputs here.
    ''' </summary>
    Protected Function CalculateRow_Temporal_LinearRegression() As Boolean
        Dim blnSuccess As Boolean = True
        Dim dblCalc As Double

        dblCalc = Me.CalcData_TemporalLinearRegressionValue()
        If dblCalc = Double.MaxValue Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, dblCalc)
        End If

        CalculateRow_Temporal_LinearRegression = blnSuccess
    End Function

    ''' <summary>
    ''' Mirror of Temporal_Highest with Double.MaxValue as the starting point; a null in the window
    ''' nulls the outputs.
    ''' </summary>
    Protected Function CalculateRow_Temporal_Lowest() As Boolean
        Dim blnSuccess As Boolean = True
        Dim dblLowest As Double
        Dim blnHasNullValue As Boolean

        dblLowest = Double.MaxValue
        blnHasNullValue = False

        For intLagIndex As Integer = 0 To Me.CalcData_TemporalLag - 1
            If Me.CalcData_TemporalBufferValueIsNull(intLagIndex) Then
                blnHasNullValue = True
                Exit For
            ElseIf Me.CalcData_TemporalBufferValue(intLagIndex) < dblLowest Then
                dblLowest = Me.CalcData_TemporalBufferValue(intLagIndex)
            End If
        Next intLagIndex

        If blnHasNullValue Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, dblLowest)
        End If

        CalculateRow_Temporal_Lowest = blnSuccess
    End Function

    ''' <summary>
    ''' Change from the lagged value to the current value, as a fraction of the lagged value: 110
    ''' now against 100 TemporalLag rows back gives 0.1. Unlike the single-row PercentDifference,
    ''' the older value is the base, so a lagged value of 0 nulls the outputs.
    ''' </summary>
    Protected Function CalculateRow_Temporal_PercentDifference() As Boolean
        Dim blnSuccess As Boolean = True

        If Me.CalcData_TemporalBufferValueIsNull(0) OrElse Me.CalcData_TemporalBufferValueIsNull(Me.CalcData_TemporalLag) OrElse Me.CalcData_TemporalBufferValue(Me.CalcData_TemporalLag) = 0 Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, (Me.CalcData_TemporalBufferValue(0) - Me.CalcData_TemporalBufferValue(Me.CalcData_TemporalLag)) / Me.CalcData_TemporalBufferValue(Me.CalcData_TemporalLag))
        End If

        CalculateRow_Temporal_PercentDifference = blnSuccess
    End Function

    ''' <summary>
    ''' Outputs the lag index of the highest value in the window, which is the number of rows since
    ''' it occurred, with 0 meaning the current row. The strict comparison keeps the first maximum
    ''' found, so ties report the most recent row: values 5, 7 and 7 at lags 0, 1 and 2 give 1.
    ''' </summary>
    Protected Function CalculateRow_Temporal_RowsSinceHighest() As Boolean
        Dim blnSuccess As Boolean = True
        Dim dblHighest As Double
        Dim intIndexOfHighest As Integer
        Dim blnHasNullValue As Boolean

        dblHighest = Double.MinValue
        intIndexOfHighest = 0
        blnHasNullValue = False

        For intLagIndex As Integer = 0 To Me.CalcData_TemporalLag - 1
            If Me.CalcData_TemporalBufferValueIsNull(intLagIndex) Then
                blnHasNullValue = True
                Exit For
            ElseIf Me.CalcData_TemporalBufferValue(intLagIndex) > dblHighest Then
                dblHighest = Me.CalcData_TemporalBufferValue(intLagIndex)
                intIndexOfHighest = intLagIndex
            End If
        Next intLagIndex

        If blnHasNullValue Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, intIndexOfHighest)
        End If

        CalculateRow_Temporal_RowsSinceHighest = blnSuccess
    End Function

    ''' <summary>
    ''' Same scan as RowsSinceHighest for the minimum. Ties again report the most recent row: values
    ''' 3, 1 and 1 at lags 0, 1 and 2 give 1.
    ''' </summary>
    Protected Function CalculateRow_Temporal_RowsSinceLowest() As Boolean
        Dim blnSuccess As Boolean = True
        Dim dblLowest As Double
        Dim intIndexOfLowest As Integer
        Dim blnHasNullValue As Boolean

        dblLowest = Double.MaxValue
        intIndexOfLowest = 0
        blnHasNullValue = False

        For intLagIndex As Integer = 0 To Me.CalcData_TemporalLag - 1
            If Me.CalcData_TemporalBufferValueIsNull(intLagIndex) Then
                blnHasNullValue = True
                Exit For
            ElseIf Me.CalcData_TemporalBufferValue(intLagIndex) < dblLowest Then
                dblLowest = Me.CalcData_TemporalBufferValue(intLagIndex)
                intIndexOfLowest = intLagIndex
            End If
        Next intLagIndex

        If blnHasNullValue Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, intIndexOfLowest)
        End If

        CalculateRow_Temporal_RowsSinceLowest = blnSuccess
    End Function

    ''' <summary>
    ''' Plain mean of the TemporalLag most recent buffer values. A null in the window comes back
    ''' from the helper as Double.MaxValue and becomes null outputs.
    ''' </summary>
    Protected Function CalculateRow_Temporal_SimpleMovingAverage() As Boolean
        Dim blnSuccess As Boolean = True
        Dim dblCalculation As Double

        dblCalculation = Me.CalcData_TemporalMean()
        If dblCalculation = Double.MaxValue Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, dblCalculation)
        End If

        CalculateRow_Temporal_SimpleMovingAverage = blnSuccess
    End Function

    ''' <summary>
    ''' Population standard deviation of the window, produced by the variance helper followed by a
    ''' square root; the same Double.MaxValue marker signals a null.
    ''' </summary>
    Protected Function CalculateRow_Temporal_StandardDeviation() As Boolean
        Dim blnSuccess As Boolean = True
        Dim dblCalculation As Double

        dblCalculation = Me.CalcData_TemporalStandardDeviation()
        If dblCalculation = Double.MaxValue Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, dblCalculation)
        End If

        CalculateRow_Temporal_StandardDeviation = blnSuccess
    End Function

    ''' <summary>
    ''' Number of standard deviations the current value sits from the window mean. Values 6, 4 and 2
    ''' at lags 0, 1 and 2 have a mean of 4 and a population standard deviation of about 1.633, so
    ''' the output is (6 - 4) / 1.633 ≈ 1.22. A flat window, with a standard deviation of 0, nulls
    ''' the outputs instead of dividing by zero.
    ''' </summary>
    Protected Function CalculateRow_Temporal_StandardDeviationsFromMean() As Boolean
        Dim blnSuccess As Boolean = True
        Dim dblStDev As Double
        Dim dblMean As Double

        dblMean = Me.CalcData_TemporalMean()
        dblStDev = Me.CalcData_TemporalStandardDeviation()
        If dblMean = Double.MaxValue OrElse dblStDev = Double.MaxValue OrElse dblStDev = 0 Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, (Me.CalcData_TemporalBufferValue(0) - dblMean) / dblStDev)
        End If

        CalculateRow_Temporal_StandardDeviationsFromMean = blnSuccess
    End Function

    ''' <summary>
    ''' Writes the population variance of the window, or null outputs when the helper reports a null
    ''' through Double.MaxValue.
    ''' </summary>
    Protected Function CalculateRow_Temporal_Variance() As Boolean
        Dim blnSuccess As Boolean = True
        Dim dblCalculation As Double

        dblCalculation = Me.CalcData_TemporalVariance()
        If dblCalculation = Double.MaxValue Then
            Me.CalcData_SetOutputsToNull()
        Else
            Me.CalcData_SetOutputValue(1, dblCalculation)
        End If

        CalculateRow_Temporal_Variance = blnSuccess
    End Function
#End Region

#Region " Machine Learning [Additional Calculations] "

    ''' <summary>
    ''' Initializes the given CSW.NET object with the given calc data
    ''' </summary>
    ''' <param name="networkType">The network type.</param>
    ''' <param name="errorMessage">Return the error message.</param>
    ''' <returns>True on success.</returns>
    Protected Function CalcNeural_Initialize(ByVal cswDLLPath As String, ByVal cswDLLPassword As String, ByVal networkType As clsDPProcessingDefinition.InternalNeuralNetworkEnum, Optional ByRef errorMessage As String = "") As Boolean
        Dim blnSuccess As Boolean = True
        Dim intNumberOfHidLayers As Integer
        Dim intNumberOfMemLayers As Integer
        Dim intLayerSize As Integer
        Dim intMemLayerSize As Integer

        ' Clears errorMessage so a successful call returns it empty. Each later step runs only
        ' while blnSuccess is still True, and a failing step writes its own message.
        errorMessage = ""
        ' Any existing network in m_CSWNetwork is replaced here. The outcome of constructing the
        ' new one is read from m_NetworkError, not from a return value.
        m_CSWNetwork = New clsNDCSWNetwork_Double(cswDLLPath, cswDLLPassword)

        If m_CSWNetwork.m_NetworkError <> clsNDCSWNetwork.NetworkErrorEnum.None Then
            blnSuccess = False

            ' Negative error codes are shown as a positive number, so -5 becomes "Error #5". Other
            ' codes are turned into text by NetworkErrorEnumString. Either way the library path is
            ' appended afterwards.
            If m_CSWNetwork.m_NetworkError < 0 Then
                errorMessage = "Error #" & (0 - m_CSWNetwork.m_NetworkError)
            Else
                errorMessage = "Error: " & clsNDCSWNetwork.NetworkErrorEnumString(m_CSWNetwork.m_NetworkError)
            End If
            errorMessage &= ": " & cswDLLPath
            ' When the library is not found and the path contains no backslash, the current
            ' directory is added to the message, showing what a bare file name was relative to.
            If m_CSWNetwork.m_NetworkError = clsNDCSWNetwork.NetworkErrorEnum.DLL_Not_Found Then
                If Not cswDLLPath.Contains("\") Then
                    errorMessage &= " (in " & IO.Directory.GetCurrentDirectory() & ")"
                End If
            End If
        End If

        If blnSuccess Then
            ' Each network setter used below returns 0 on success, and any other value stops the
            ' setup with a message naming the step.
            If m_CSWNetwork.SetUseStringForWeights(True) <> 0 Then
                blnSuccess = False
                errorMessage = "Could not set network DLL to use strings for weights."
            End If
        End If

        If blnSuccess Then
            If m_CSWNetwork.SetNumberOfInputs(Me.CalcData_NumberOfInputs) <> 0 Then
                blnSuccess = False
                errorMessage = "Could not set number of inputs to " & Me.CalcData_NumberOfInputs & "."
            End If
        End If

        If blnSuccess Then
            If m_CSWNetwork.SetNumberOfOutputs(Me.CalcData_NumberOfOutputs) <> 0 Then
                blnSuccess = False
                errorMessage = "Could not set number of outputs to " & Me.CalcData_NumberOfOutputs & "."
            End If
        End If

        ' Both layer counts are read with a default of -1, so an absent parameter can be told
        ' apart from a count of 0. A count of 0 is accepted and simply skips its loop.
        intNumberOfHidLayers = CInt(Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Count), -1))
        intNumberOfMemLayers = CInt(Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfTaps_Count), -1))
        If blnSuccess Then
            If intNumberOfHidLayers = -1 OrElse intNumberOfMemLayers = -1 Then
                blnSuccess = False
                errorMessage = "Could not access layers count parameters."
            Else
                If intNumberOfHidLayers > 0 Then
                    For intLayerIndex = 1 To intNumberOfHidLayers
                        ' Each hidden layer's size comes from a parameter named by the prefix plus
                        ' the layer number, for example the NumberOfPES_Prefix brief name followed
                        ' by "2" for hidden layer 2. Layers are numbered from 1.
                        intLayerSize = CInt(Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Prefix) & intLayerIndex, -1))
                        If intLayerSize = -1 Then
                            blnSuccess = False
                            errorMessage = "Could not access count for layer #" & intLayerIndex
                            Exit For
                        ElseIf m_CSWNetwork.SetNumberOfHiddenLayerPEs(intLayerIndex, intLayerSize) <> 0 Then
                            blnSuccess = False
                            errorMessage = "Count not set number of hidden layer PE's for layer #" & intLayerIndex & " to " & intLayerSize & "."
                            Exit For
                        End If
                    Next intLayerIndex
                End If

                If blnSuccess AndAlso intNumberOfMemLayers > 0 Then
                    For intLayerIndex = 1 To intNumberOfMemLayers
                        ' Tap counts for memory layers are read the same way, from the
                        ' NumberOfTaps_Prefix brief name plus the layer number, and only if every
                        ' hidden layer was set successfully.
                        intMemLayerSize = CInt(Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfTaps_Prefix) & intLayerIndex, -1))
                        If intMemLayerSize = -1 Then
                            blnSuccess = False
                            errorMessage = "Could not access count for memory layer #" & intLayerIndex
                            Exit For
                        ElseIf m_CSWNetwork.SetNumberOfTDNNAxonTaps(intLayerIndex, intMemLayerSize) <> 0 Then
                            blnSuccess = False
                            errorMessage = "Count not set number of taps for layer #" & intLayerIndex & " to " & intMemLayerSize & "."
                            Exit For
                        End If
                    Next intLayerIndex
                End If
            End If
        End If

        If blnSuccess Then
            ' Exactly one of three branches configures the network type: PNN, SVM, or every other
            ' type, which needs an output function and a learning rule.
            If networkType = clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN Then
                Dim dblValue As Double
                Dim dblBeta As Double

                dblValue = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.PNNSmoothing), -1)
                If dblValue > 0 Then
                    ' The smoothing parameter is converted to beta = 1 / (2 * smoothing^2), so a
                    ' smoothing of 0.5 gives 1 / (2 * 0.25) = 2. A smoothing of zero or below is
                    ' reported as not found, the same as an absent parameter.
                    dblBeta = 1 / (2 * dblValue ^ 2)
                    If m_CSWNetwork.SetHiddenLayerBeta(1, dblBeta) <> 0 Then
                        blnSuccess = False
                        errorMessage = "Could not set hidden layer beta for PNN."
                    End If
                Else
                    blnSuccess = False
                    errorMessage = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.PNNSmoothing) & " parameter not found."
                End If
            ElseIf networkType = clsDPProcessingDefinition.InternalNeuralNetworkEnum.SVM Then
                Dim dblValue As Double

                ' The value is read from the SVMStepSize parameter and applied as the step
                ' size of layer 1. It must be above 0.
                dblValue = Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.SVMStepSize), -1)
                If dblValue > 0 Then
                    If m_CSWNetwork.SetStepSize(1, dblValue) <> 0 Then
                        blnSuccess = False
                        errorMessage = "Could not set step size for SVM."
                    End If
                Else
                    blnSuccess = False
                    errorMessage = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.SVMStepSize) & " parameter not found."
                End If
            Else
                ' The output-function parameter is stored as a number, cast to
                ' NeuralOutputFunctionEnum, and mapped onto the network's own
                ' TransferFunctionEnum.
                Dim transferFunction As clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnum
                transferFunction = CType(Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.OutputFunction), -1), clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnum)
                If transferFunction <> clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnum.Unset Then
                    Dim internalTransferFunction As clsNDCSWNetwork.TransferFunctionEnum
                    internalTransferFunction = clsNDCSWNetwork.TransferFunctionEnum.Unset
                    Select Case transferFunction
                        Case clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnum.Bias
                            internalTransferFunction = clsNDCSWNetwork.TransferFunctionEnum.BiasAxon
                        Case clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnum.TanH
                            internalTransferFunction = clsNDCSWNetwork.TransferFunctionEnum.TanhAxon
                        ' Logistic regression also switches the network into its logistic
                        ' regression mode and fixes both input and output normalization to the
                        ' range 0 to 1. A failure in any of these stops the setup.
                        Case clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnum.LogisticRegressionSigmoid
                            internalTransferFunction = clsNDCSWNetwork.TransferFunctionEnum.SigmoidAxon
                            If m_CSWNetwork.SetLogisticRegressionMode(True) <> 0 Then
                                blnSuccess = False
                                errorMessage = "Logistic Regression Mode not available."
                            ElseIf m_CSWNetwork.SetInputNormMin(0) <> 0 OrElse m_CSWNetwork.SetInputNormMax(1) <> 0 OrElse m_CSWNetwork.SetOutputNormMin(0) <> 0 OrElse m_CSWNetwork.SetOutputNormMax(1) <> 0 Then
                                blnSuccess = False
                                errorMessage = "Logistic Regression Mode normalization could not be set."
                            End If
                        ' A recognised but unmapped output function leaves
                        ' internalTransferFunction at Unset and fails before the setter is called.
                        Case Else
                            blnSuccess = False
                            errorMessage = "Unknown internal output function."
                    End Select

                    If blnSuccess Then
                        If m_CSWNetwork.SetOutputLayerTransferFunction(internalTransferFunction) <> 0 Then
                            blnSuccess = False
                            errorMessage = "Could not output layer transfer function."
                        End If
                    End If
                Else
                    blnSuccess = False
                    errorMessage = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.OutputFunction) & " parameter not found."
                End If


                ' The learning-rule parameter is stored as a number, cast to
                ' NeuralLearningRuleEnum, and mapped onto the network's GradientDescentMethodEnum.
                Dim learningRule As clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum
                learningRule = CType(Me.CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.LearningRule), -1), clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum)
                If learningRule <> clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Unset Then
                    Dim internalLearningRule As clsNDCSWNetwork.GradientDescentMethodEnum
                    internalLearningRule = clsNDCSWNetwork.GradientDescentMethodEnum.Unset
                    Select Case learningRule
                        Case clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.ConjugateGradient
                            internalLearningRule = clsNDCSWNetwork.GradientDescentMethodEnum.ConjugateGradient
                        Case clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.LevenbergMarquardt
                            internalLearningRule = clsNDCSWNetwork.GradientDescentMethodEnum.LevenbergMarquardt
                            ' LevenbergMarquardt is the only rule that raises the accelerator
                            ' flag, and it does so as soon as the rule is recognised, before the
                            ' gradient method setter is called.
                            Me.m_CSWNetwork_CanUseAccelerator = True
                        ' Both momentum variants map to the same Momentum method. They differ only
                        ' in the update method and the default step sizes set further down.
                        Case clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Batch, clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Online
                            internalLearningRule = clsNDCSWNetwork.GradientDescentMethodEnum.Momentum
                        Case clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.ResilentBackpropagation
                            internalLearningRule = clsNDCSWNetwork.GradientDescentMethodEnum.RProp
                        Case Else
                            blnSuccess = False
                            errorMessage = "Unknown internal learning rule."
                    End Select

                    If blnSuccess Then
                        If m_CSWNetwork.SetGradientDescentMethod(internalLearningRule) <> 0 Then
                            blnSuccess = False
                            errorMessage = "Could not gradient descent method."
                        End If
                    End If

                    If blnSuccess Then
                        Dim updateMethod As clsNDCSWNetwork.UpdateMethodEnum

                        ' Batch updating is the default, and only Momentum_Online switches the
                        ' network to online updating.
                        updateMethod = clsNDCSWNetwork.UpdateMethodEnum.Batch
                        If learningRule = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Online Then updateMethod = clsNDCSWNetwork.UpdateMethodEnum.Online
                        If m_CSWNetwork.SetUpdateMethod(updateMethod) <> 0 Then
                            blnSuccess = False
                            errorMessage = "Could not update method."
                        End If
                    End If

                    ' Momentum needs a step size for every hidden layer plus the output layer, so
                    ' layers 1 to the hidden-layer count + 1 are set.
                    If blnSuccess AndAlso (learningRule = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Batch OrElse learningRule = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Online) Then
                        Dim intLastLayer As Integer
                        Dim dblStepSize As Double

                        intLastLayer = intNumberOfHidLayers + 1
                        For intLayer = 1 To intLastLayer
                            dblStepSize = CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.MomentumStepSize_Prefix) & intLayer, -1)
                            ' An absent per-layer step size falls back to 0.1^(layer - 1), scaled
                            ' by 0.01 for online updating. With two hidden layers, batch gives 1,
                            ' 0.1 and 0.01, and online gives 0.01, 0.001 and 0.0001. A configured
                            ' value of exactly -1 is treated as absent.
                            If dblStepSize = -1 Then
                                dblStepSize = 0.1 ^ (intLayer - 1)
                                If learningRule = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Online Then dblStepSize *= 0.01
                            End If
                            If m_CSWNetwork.SetStepSize(intLayer, dblStepSize) <> 0 Then
                                blnSuccess = False
                                errorMessage = "Count not set the step size layer #" & intLayer & " to " & dblStepSize & "."
                                Exit For
                            End If
                        Next intLayer
                    End If
                Else
                    blnSuccess = False
                    errorMessage = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.LearningRule) & " parameter not found."
                End If
            End If
        End If

        ' GenerateFailMessage is called on every path, success included, with the outcome, this
        ' method and the message.
        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, errorMessage)

        CalcNeural_Initialize = blnSuccess
    End Function

    ''' <summary>
    ''' Maps the five InputProjection_ processing types to projection algorithms. Any other type,
    ''' including every calculation handled by CalculateRow_Function, gives NONE. It is Shared, so
    ''' callers can use it without an instance.
    ''' </summary>
    Public Shared Function InputProjectionAlgorithmForInternalID(internalID As clsDPProcessingDefinition.InternalProcessingEnum) As JALDATIX.DimensionReduction.ProjectionAlgorithmType
        Dim retAlgorithm As JALDATIX.DimensionReduction.ProjectionAlgorithmType = JALDATIX.DimensionReduction.ProjectionAlgorithmType.NONE

        Select Case internalID
            Case clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_KMean : retAlgorithm = JALDATIX.DimensionReduction.ProjectionAlgorithmType.KMean
            Case clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_LLE : retAlgorithm = JALDATIX.DimensionReduction.ProjectionAlgorithmType.LLE
            Case clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_MDS : retAlgorithm = JALDATIX.DimensionReduction.ProjectionAlgorithmType.MDS
            Case clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_PCA : retAlgorithm = JALDATIX.DimensionReduction.ProjectionAlgorithmType.PCA
            Case clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_SOM : retAlgorithm = JALDATIX.DimensionReduction.ProjectionAlgorithmType.SOM
        End Select

        Return retAlgorithm
    End Function

    ''' <summary>
    ''' Builds a new projection wrapper and sets its algorithm, input count and number of
    ''' transformed inputs before any weights, so the weight string is applied to a projection that
    ''' is already sized. An empty weightString leaves the projection without weights. Any other
    ''' return code from setting the weights fails the call, with the code's name in errorMessage.
    ''' </summary>
    Protected Function Projection_Initialize(ByVal algorithm As JALDATIX.DimensionReduction.ProjectionAlgorithmType, ByVal numberOfInputs As Integer, ByVal numberOfOutputs As Integer, Optional weightString As String = "", Optional ByRef errorMessage As String = "") As Boolean
        Dim blnSuccess As Boolean = True

        errorMessage = ""
        m_Projection = New JALDATIX.DimensionReduction.clsJALDATIXInputProjectionWrapper
        m_Projection.SetAlgorithmType(algorithm)
        m_Projection.SetNumberOfInputs(numberOfInputs)
        m_Projection.SetNumberOfTransformedInputs(numberOfOutputs)

        If weightString <> "" Then
            Dim enumRC As SELTEDOR.DimensionReduction.ProjectionRC

            enumRC = m_Projection.SetWeightString(weightString)
            If enumRC <> SELTEDOR.DimensionReduction.ProjectionRC.Success Then
                blnSuccess = False
                errorMessage = "Set weights returned rc=" & enumRC.ToString
            End If
        End If

        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, errorMessage)

        Projection_Initialize = blnSuccess
    End Function

#Region " Linear Regression Internal Calculations "
    ''' <summary>
    ''' Intercept b = meanY - slope * meanX of the least-squares line through the window. The first
    ''' slope call also returns meanX through its ByRef argument. A Double.MaxValue result from that
    ''' call means the window held a null, and it is passed on unchanged.
    ''' </summary>
    Protected Function CalcData_TemporalLinearRegressionIntercept() As Double
        Dim blnSuccess As Boolean = True
        Dim dblMeanX As Double
        Dim dblMeanY As Double
        Dim dblSlope As Double

        dblMeanX = 0
        dblSlope = Me.CalcData_TemporalLinearRegressionSlope(dblMeanX)
        If dblSlope = Double.MaxValue Then
            CalcData_TemporalLinearRegressionIntercept = Double.MaxValue
        Else
            dblMeanY = Me.CalcData_TemporalMean
            CalcData_TemporalLinearRegressionIntercept = dblMeanY - Me.CalcData_TemporalLinearRegressionSlope() * dblMeanX
        End If
    End Function

    ''' <summary>
    ''' Least-squares slope over the window, with x positions assigned in time order: index 0, the
    ''' current row, gets x = TemporalLag - 1, and the oldest index gets x = 0. The slope is (Σxy -
    ''' Σx·Σy / n) / Σ(x - meanX)^2 with n = TemporalLag. A null stops the scan and returns
    ''' Double.MaxValue with meanX set to 0.
    ''' </summary>
    Protected Function CalcData_TemporalLinearRegressionSlope(Optional ByRef meanX As Double = 0) As Double
        Dim blnSuccess As Boolean = True
        Dim dblSumXValues As Double
        Dim dblSumProductValues As Double
        Dim dblSumYValues As Double
        Dim dblSumBottom As Double
        Dim blnHasNull As Boolean

        dblSumXValues = 0
        dblSumProductValues = 0
        dblSumYValues = 0
        dblSumBottom = 0
        blnHasNull = False

        For intIndex As Integer = 0 To Me.CalcData_TemporalLag - 1
            If Me.CalcData_TemporalBufferValueIsNull(intIndex) Then
                blnHasNull = True
                Exit For
            Else
                Dim dblX As Double
                Dim dblY As Double

                ' With a lag of 3, indices 0, 1 and 2 receive x = 2, 1 and 0, so the newest value
                ' sits at the right of the line.
                dblX = CalcData_TemporalLag - intIndex - 1
                dblY = Me.CalcData_TemporalBufferValue(intIndex)

                dblSumXValues += dblX
                dblSumYValues += dblY

                dblSumProductValues += dblX * dblY
            End If
        Next intIndex

        If blnHasNull Then
            CalcData_TemporalLinearRegressionSlope = Double.MaxValue
            meanX = 0
        Else
            ' With a lag of 3 and values 6, 4 and 2 at indices 0, 1 and 2: Σx = 3, Σy = 12, Σxy =
            ' 16 and meanX = 1. The denominator is 1 + 0 + 1 = 2, so the slope is (16 - 12) / 2 =
            ' 2.
            meanX = dblSumXValues / CalcData_TemporalLag

            For intIndex As Integer = 0 To Me.CalcData_TemporalLag - 1
                Dim dblX2 As Double

                dblX2 = CalcData_TemporalLag - intIndex - 1
                dblSumBottom += (dblX2 - meanX) ^ 2
            Next intIndex

            CalcData_TemporalLinearRegressionSlope = (dblSumProductValues - dblSumXValues * dblSumYValues / CalcData_TemporalLag) / dblSumBottom
        End If
    End Function

    ''' <summary>
    ''' Evaluates the fitted line at x = TemporalLag, one step past the current row's x of
    ''' TemporalLag - 1, so it projects the next value. Continuing the 6, 4, 2 example, the
    ''' intercept is 4 - 2 * 1 = 2 and the value is 2 + 3 * 2 = 8. A slope of Double.MaxValue marks
    ''' a null in the window and is returned as is.
    ''' </summary>
    Protected Function CalcData_TemporalLinearRegressionValue() As Double
        Dim blnSuccess As Boolean = True
        Dim dblSlope As Double
        Dim dblIntercept As Double

        dblSlope = CalcData_TemporalLinearRegressionSlope()
        dblIntercept = CalcData_TemporalLinearRegressionIntercept()

        If dblSlope = Double.MaxValue Then
            CalcData_TemporalLinearRegressionValue = Double.MaxValue
            Exit Function
        Else
            'm * x1 + b
            CalcData_TemporalLinearRegressionValue = dblIntercept + CalcData_TemporalLag * dblSlope
        End If
    End Function
#End Region

#Region " Basic Statistics Internal Calculations "
    ''' <summary>
    ''' Mean of lags 0 to TemporalLag - 1. A null anywhere in the window returns Double.MaxValue,
    ''' which every caller in this class checks for before using the result.
    ''' </summary>
    Protected Function CalcData_TemporalMean() As Double
        Dim blnSuccess As Boolean = True
        Dim dblSum As Double
        Dim blnHasNull As Boolean

        dblSum = 0
        blnHasNull = False

        For intIndex As Integer = 0 To Me.CalcData_TemporalLag - 1
            If Me.CalcData_TemporalBufferValueIsNull(intIndex) Then
                blnHasNull = True
                Exit For
            Else
                dblSum += Me.CalcData_TemporalBufferValue(intIndex)
            End If
        Next intIndex

        If blnHasNull Then
            CalcData_TemporalMean = Double.MaxValue
        Else
            CalcData_TemporalMean = dblSum / CalcData_TemporalLag
        End If
    End Function

    ''' <summary>
    ''' Takes the square root of the population variance and passes the Double.MaxValue null marker
    ''' through unchanged: values 6, 4 and 2 give about 1.633.
    ''' </summary>
    Protected Function CalcData_TemporalStandardDeviation() As Double
        Dim blnSuccess As Boolean = True
        Dim dblVariance As Double

        dblVariance = CalcData_TemporalVariance()
        If dblVariance = Double.MaxValue Then
            CalcData_TemporalStandardDeviation = Double.MaxValue
        Else
            CalcData_TemporalStandardDeviation = Math.Sqrt(dblVariance)
        End If
    End Function

    ''' <summary>
    ''' Population variance: the squared deviations are divided by TemporalLag, not TemporalLag - 1.
    ''' Values 6, 4 and 2 give (4 + 0 + 4) / 3 ≈ 2.667. The loop reads values without null checks
    ''' because CalcData_TemporalMean has already returned the marker if any value in the window was
    ''' null.
    ''' </summary>
    Protected Function CalcData_TemporalVariance() As Double
        Dim blnSuccess As Boolean = True
        Dim dblMean As Double

        dblMean = CalcData_TemporalMean()
        If dblMean = Double.MaxValue Then
            CalcData_TemporalVariance = Double.MaxValue
        Else
            Dim dblSum As Double

            dblSum = 0
            For intIndex As Integer = 0 To Me.CalcData_TemporalLag - 1
                dblSum += (CalcData_TemporalBufferValue(intIndex) - dblMean) ^ 2
            Next intIndex

            CalcData_TemporalVariance = dblSum / CalcData_TemporalLag
        End If
    End Function
#End Region

#End Region


End Class
