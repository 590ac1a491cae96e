' Describes one kind of processing step, either an internal function, a support function, an
' external DLL function or a neural network library, held as one row of the ProcessingDefinitions
' table with child parameter rows. A definition is built from seed values by one of two
' constructors or reloaded from a data wrapper. Its parameters are loaded lazily by
' Storage_LoadParameters, keyed by the definition's ID, and written back by
' Storage_WriteParameters after each parameter is stamped with that ID. CanUseInputs decides
' whether a set of experiment columns may feed this step, using their value type, score, sign
' statistics and state. Shared string tables are indexed by enum value to give names, and the
' Convert functions match names back to enum values.
#Region "Processing Definition Object"
''' <summary>
''' Holds the descriptive fields of a processing step and keeps them in step with the database
''' through the Storage_* overrides. m_InternalID carries either an InternalProcessingEnum or an
''' InternalNeuralNetworkEnum value, and m_ProcessingType decides which one it means.
''' </summary>
Friend Class clsDPProcessingDefinition
    Inherits clsDPObject

#Region "Enums"
    ''' <summary>
    ''' Stored as an integer in the ProcessingType column. The order of the values matters:
    ''' QueryStringForCountOfType treats every value at or above Neural_Internal_CSWDLL as neural,
    ''' so the neural kinds must stay last.
    ''' </summary>
    Public Enum ProcessingTypeEnum

        ''' <summary>
        ''' Clear sets this value, and ConvertProcessingNameToProcessingType returns it when no name
        ''' matches.
        ''' </summary>
        Unset = 0
        Function_Internal = 1
        Function_Internal_Support = 2
        Function_External_DLL = 3
        Neural_Internal_CSWDLL = 4
        Neural_External_CSWDLL = 5
        ''' <summary>
        ''' Bounds the loop in ConvertProcessingNameToProcessingType; ProcessingTypeEnumString must
        ''' keep exactly this many entries, one for each value above.
        ''' </summary>
        NumberOfProcessingTypes = 6

    End Enum

    ''' <summary>
    ''' Stored as an integer and checked in CanUseInputs. NeedMean and NeedStandardDeviation depend
    ''' on how far the input columns have been processed, not on the sign of their values.
    ''' </summary>
    ''' <summary>
    ''' The states of an input column (clsDPExperimentColumn.ColumnStateEnum) that CanUseInputs
    ''' waits for: its mean, its deviation and its minimum and maximum (the sign tests) all come
    ''' with the single pass statistics.
    ''' </summary>
    Private Enum ProjectColumnStateEnum
        ''' <summary>
        ''' All three members share one value, so every comparison CanUseInputs makes against any of
        ''' them tests the same column state.
        ''' </summary>
        HaveBasicStats = clsDPExperimentColumn.ColumnStateEnum.SinglePassStatisticsAvailable
        Evaluated = clsDPExperimentColumn.ColumnStateEnum.SinglePassStatisticsAvailable
        EvaluatedForSign = clsDPExperimentColumn.ColumnStateEnum.SinglePassStatisticsAvailable
    End Enum

    ''' <summary>
    ''' Stored in the ValueSignRequirement column and read by CanUseInputs. The sign values are
    ''' decided from the training statistics of the inputs. NeedMean and NeedStandardDeviation are
    ''' decided from column state. The two Exp values are decided from the training maximum and
    ''' minimum.
    ''' </summary>
    Public Enum ValueSignRequirementEnum

        ''' <summary>
        ''' CanUseInputs skips the sign statistics entirely for this value, so columns need not be
        ''' evaluated.
        ''' </summary>
        NoSignRequirements = 0
        ''' <summary>
        ''' Passes only when no input has zeros in its training data.
        ''' </summary>
        NoZeros = 1
        NoNegatives = 2
        ''' <summary>
        ''' Passes only when no input has negatives and none has zeros.
        ''' </summary>
        NoNegativesOrZeros = 3
        ''' <summary>
        ''' Passes when at least one input has zeros; the flags are pooled over all inputs.
        ''' </summary>
        NeedZeros = 4
        ''' <summary>
        ''' Passes when at least one input has negatives in its training data.
        ''' </summary>
        NeedNegatives = 5
        ''' <summary>
        ''' Passes only when every input has reached the basic statistics state.
        ''' </summary>
        NeedMean = 6
        NeedStandardDeviation = 7
        ''' <summary>
        ''' Passes when Math.Exp of the largest training maximum and of the smallest training
        ''' minimum both stay finite.
        ''' </summary>
        ExpRequired = 8
        ''' <summary>
        ''' Same test as ExpRequired, and additionally no input may have zeros.
        ''' </summary>
        ExpRequiredAndNoZeros = 9

    End Enum

    ''' <summary>
    ''' Stored and exposed through DesiredInputCharacteristic; CanUseInputs does not consult it.
    ''' </summary>
    Public Enum DesiredInputCharacteristicEnum

        None = 0
        WantSimilarRange = 1

    End Enum

    ''' <summary>
    ''' Values index the three InternalNeuralNetworkEnum_* arrays and are stored in InternalID for
    ''' Neural_Internal_CSWDLL definitions. The implicit numbering runs from None = 0 to TDPRNN_2 =
    ''' 34.
    ''' </summary>
    Public Enum InternalNeuralNetworkEnum

        None
        FGamma_0
        FGamma_1
        FGamma_2
        FLaguarre_0
        FLaguarre_1
        FLaguarre_2
        FRNN_1
        FRNN_2
        FTDNN_0
        FTDNN_1
        FTDNN_2
        GFF_1
        GFF_2
        GFRNN_1
        GFRNN_2
        GPRNN_1
        GPRNN_2
        LFRNN_1
        LFRNN_2
        LPRNN_1
        LPRNN_2
        MLP_0
        MLP_1
        MLP_2
        MODULAR_1
        MODULAR_2
        PNN
        PRNN_1
        PRNN_2
        SVM
        TDFRNN_1
        TDFRNN_2
        TDPRNN_1
        TDPRNN_2
        ''' <summary>
        ''' Equals 35, the length of each InternalNeuralNetworkEnum_* array. The aliases below come
        ''' after it and take explicit values, so they neither change this count nor appear as
        ''' separate steps in ConvertNetworkNameToInternalID's loop.
        ''' </summary>
        NumberOfDefinitions
        ''' <summary>
        ''' Names the accelerator checks load a network library under. They create the network as
        ''' "nsmlpswd", a multilayer perceptron, so they take MLP_1, the network Engine_GetTestCSWDLL
        ''' tests by default.
        ''' </summary>
        MultiLayerPerceptron_Single = MLP_1
        ''' <summary>
        ''' Same numeric value as MLP_1 (23), so a stored InternalID cannot tell these aliases apart
        ''' from MLP_1.
        ''' </summary>
        SigmaPi_GeneticAlgorithm = MLP_1
        csw_Unlimited_LevenbergMarquardt = MLP_1

    End Enum

    ''' <summary>
    ''' Values are stored in InternalID and index InternalProcessingEnumString_BriefName and
    ''' InternalProcessingEnumString_FullName. The members from GreaterThanData on are numbered
    ''' implicitly. Inserting a member in the middle would therefore shift every later value, and
    ''' stored rows and both string tables would no longer line up.
    ''' </summary>
    Public Enum InternalProcessingEnum

        None = 0
        ''' <summary>
        ''' This and PartialModelCombiner are the only ids the function constructor files as
        ''' Function_Internal_Support rather than Function_Internal.
        ''' </summary>
        NeuralPotential = 1
        PartialModelCombiner = 2

        Log = 3
        AbsoluteValue = 4
        Square = 5
        SquareRoot = 6
        Average = 7
        Difference = 8
        PercentDifference = 9
        Minimum = 10
        Maximum = 11
        Reciprocal = 12
        Sum = 13
        Product = 14

        Divide = 15
        Ceiling = 16
        Floor = 17
        Round = 18

        ''' <summary>
        ''' CanUseInputs adds an ordering test on the training means of the first three inputs for
        ''' this function.
        ''' </summary>
        SingleRowStochastic = 19

        InputProjection_PCA = 20
        InputProjection_MDS = 21
        InputProjection_KMean = 22
        InputProjection_LLE = 23
        InputProjection_SOM = 24

        GreaterThanValue = 25
        LessThanValue = 26
        NearValue = 27

        ''' <summary>
        ''' Implicitly 28, continuing from NearValue = 27; the count runs on to SoftNearData = 63.
        ''' </summary>
        GreaterThanData
        LessThanData
        NearData

        LogicalAnd
        LogicalOr
        LogicalXOr

        HyperbolicSine
        HyperbolicCosine
        HyperbolicTangent
        HyperbolicCotangent
        HyperbolicSecant
        HyperbolicCosecant

        Date_DayOfMonth
        Date_DayOfWeek
        Date_DayOfYear
        Date_Month
        Date_TimeOfDay

        Temporal_Lag
        Temporal_Difference
        Temporal_PercentDifference
        Temporal_SimpleMovingAverage
        Temporal_Highest
        Temporal_Lowest
        Temporal_RowsSinceHighest
        Temporal_RowsSinceLowest
        Temporal_Variance
        Temporal_StandardDeviation
        Temporal_StandardDeviationsFromMean
        Temporal_LinearRegression
        Temporal_CrossingData

        SoftGreaterThanValue
        SoftLessThanValue
        SoftNearValue

        SoftGreaterThanData
        SoftLessThanData
        SoftNearData

        ''' <summary>
        ''' Equals 64, the length of both InternalProcessingEnumString_* arrays, and bounds
        ''' ConvertFunctionNameToInternalID's loop.
        ''' </summary>
        NumberOfDefinitions

    End Enum

    ''' <summary>
    ''' Values index InternalProductionProcessingEnumString, which has one entry for each value
    ''' below NumberOfDefinitions (6).
    ''' </summary>
    Public Enum InternalProductionProcessingEnum

        None = 0
        UnaryEncoding = 1
        PartialModelCombiner = 2
        Classification = 3
        ResultOfChange = 4
        ResultOfPercentChange = 5
        NumberOfDefinitions

    End Enum

#End Region

#Region "Constants"

    ''' <summary>
    ''' Short labels indexed by InternalNeuralNetworkEnum value; entry 0 is returned for None. The
    ''' order must follow the enum exactly.
    ''' </summary>
    Public Shared InternalNeuralNetworkEnum_BriefName() As String =
        {
            "ERROR",
            "FGam0",
            "FGam1",
            "FGam2",
            "FLag0",
            "FLag1",
            "FLag2",
            "FRNN1",
            "FRNN2",
            "FTDNN0",
            "FTDNN1",
            "FTDNN2",
            "GFF1",
            "GFF2",
            "GFRNN1",
            "GFRNN2",
            "GPRNN1",
            "GPRNN2",
            "LFRNN1",
            "LFRNN2",
            "LPRNN1",
            "LPRNN2",
            "LReg",
            "MLP1",
            "MLP2",
            "MOD1",
            "MOD2",
            "PNN",
            "PRNN1",
            "PRNN2",
            "SVM",
            "TDFRNN1",
            "TDFRNN2",
            "TDPRNN1",
            "TDPRNN2"}

    ''' <summary>
    ''' Indexed by InternalNeuralNetworkEnum value and used by ConvertNetworkNameToInternalID to
    ''' match names case-insensitively. Each entry equals its enum member's name, so "mlp_1"
    ''' resolves to MLP_1 (23).
    ''' </summary>
    Public Shared InternalNeuralNetworkEnum_FileName() As String =
        {
            "ERROR",
            "FGamma_0",
            "FGamma_1",
            "FGamma_2",
            "FLaguarre_0",
            "FLaguarre_1",
            "FLaguarre_2",
            "FRNN_1",
            "FRNN_2",
            "FTDNN_0",
            "FTDNN_1",
            "FTDNN_2",
            "GFF_1",
            "GFF_2",
            "GFRNN_1",
            "GFRNN_2",
            "GPRNN_1",
            "GPRNN_2",
            "LFRNN_1",
            "LFRNN_2",
            "LPRNN_1",
            "LPRNN_2",
            "MLP_0",
            "MLP_1",
            "MLP_2",
            "MODULAR_1",
            "MODULAR_2",
            "PNN",
            "PRNN_1",
            "PRNN_2",
            "SVM",
            "TDFRNN_1",
            "TDFRNN_2",
            "TDPRNN_1",
            "TDPRNN_2"}

    ''' <summary>
    ''' Display names indexed by InternalNeuralNetworkEnum value; must stay the same length and
    ''' order as the brief and file name tables.
    ''' </summary>
    Public Shared InternalNeuralNetworkEnum_FullName() As String =
        {
            "(none)",
            "Focused Gamma Network (No Hidden Layers)",
            "Focused Gamma Network (1 Hidden Layer)",
            "Focused Gamma Network (2 Hidden Layers)",
            "Focused Laguarre Network (No Hidden Layers)",
            "Focused Laguarre Network (1 Hidden Layer)",
            "Focused Laguarre Network (2 Hidden Layers)",
            "Fully Recurrent Network (1 Hidden Layer)",
            "Fully Recurrent Network (2 Hidden Layers)",
            "Focused Time-Delay Network (No Hidden Layers)",
            "Focused Time-Delay Network (1 Hidden Layer)",
            "Focused Time-Delay Network (2 Hidden Layers)",
            "Generalized Feed-Forward Network (1 Hidden Layer)",
            "Generalized Feed-Forward Network (2 Hidden Layers)",
            "Gamma Fully Recurrent Network (1 Hidden Layer)",
            "Gamma Fully Recurrent Network (2 Hidden Layers)",
            "Gamma Partial Recurrent Network (1 Hidden Layer)",
            "Gamma Partial Recurrent Network (2 Hidden Layers)",
            "Laguarre Fully Recurrent Network (1 Hidden Layer)",
            "Laguarre Fully Recurrent Network (2 Hidden Layers)",
            "Laguarre Partial Recurrent Network (1 Hidden Layer)",
            "Laguarre Partial Recurrent Network (2 Hidden Layers)",
            "Linear/Logistic Regression",
            "Multi-layer Perceptron (1 Hidden Layer)",
            "Multi-layer Perceptron (2 Hidden Layers)",
            "Modular Network (1 Hidden Layer)",
            "Modular Network (2 Hidden Layers)",
            "Probabilistic Network",
            "Partial Recurrent Network (1 Hidden Layer)",
            "Partial Recurrent Network (2 Hidden Layers)",
            "Support Vector Machine",
            "Time-Delay Recurrent Network (1 Hidden Layer)",
            "Time-Delay Recurrent Network (2 Hidden Layers)",
            "Time-Delay Recurrent Network (1 Hidden Layer)",
            "Time-Delay Recurrent Network (2 Hidden Layers)"}

    ''' <summary>
    ''' Short labels indexed by InternalProcessingEnum value, 64 entries.
    ''' ConvertFunctionNameToInternalID matches against these, so "sqrt" resolves to SquareRoot (6).
    ''' </summary>
    Public Shared InternalProcessingEnumString_BriefName() As String =
        {
            "(none)",
            "Pot",
            "Combiner",
            "Log",
            "Abs",
            "Sqr",
            "Sqrt",
            "Avg",
            "Diff",
            "%Diff",
            "Min",
            "Max",
            "Recip",
            "Sum",
            "Prod",
            "Div",
            "Ceil",
            "Floor",
            "Round",
            "SStoch",
            "PCA",
            "MDS",
            "KMean",
            "LLE",
            "SOM",
            "GTVal",
            "LTVal",
            "NearVal",
            "GTData",
            "LTData",
            "NearData",
            "And",
            "Or",
            "XOr",
            "SinH",
            "CosH",
            "TanH",
            "CotH",
            "SecH",
            "CscH",
            "DMon",
            "DWeek",
            "DYear",
            "Month",
            "Time",
            "Lag",
            "Ch",
            "%Ch",
            "SMA",
            "High",
            "Low",
            "HighAgo",
            "LowAgo",
            "Var",
            "StDev",
            "StDevMean",
            "LinReg",
            "Cross",
            "SGTVal",
            "SLTVal",
            "SNearVal",
            "SGTData",
            "SLTData",
            "SNearData"}

    ''' <summary>
    ''' Display names indexed by InternalProcessingEnum value; must stay aligned with the brief-name
    ''' table and the enum.
    ''' </summary>
    Public Shared InternalProcessingEnumString_FullName() As String =
        {
            "(none)",
            "Potential",
            "Partial Model Combiner",
            "Log",
            "Absolute Value",
            "Square",
            "Square Root",
            "Average",
            "Difference",
            "Percent Difference",
            "Minimum",
            "Maximum",
            "Reciprocal",
            "Sum",
            "Product",
            "Divide",
            "Ceiling",
            "Floor",
            "Round",
            "Single-Row Stochastic",
            "Input Projection: Principal Component Analysis",
            "Input Projection: Multi-Dimensional Scaling",
            "Input Projection: K-Mean Clustering",
            "Input Projection: Locally Lineary Embedding",
            "Input Projection: Self-Organizing Map",
            "Greater Than Value",
            "Less Than Value",
            "Near Value",
            "Greater Than",
            "Less Than",
            "Near",
            "And",
            "Or",
            "XOr",
            "Hyperbolic Sine",
            "Hyperbolic Cosine",
            "Hyperbolic Tangent",
            "Hyperbolic Cotangent",
            "Hyperbolic Secant",
            "Hyperbolic Cosecant",
            "Day of Month",
            "Day of Week",
            "Day of Year",
            "Month",
            "Time of Day",
            "Temporal: Lag",
            "Temporal: Change",
            "Temporal: Percent Change",
            "Temporal: Moving Average",
            "Temporal: Highest",
            "Temporal: Lowest",
            "Temporal: Rows Since Highest",
            "Temporal: Rows Since Lowest",
            "Temporal: Variance",
            "Temporal: Standard Deviation",
            "Temporal: Standard Deviations From Mean",
            "Temporal: Linear Regression",
            "Temporal: Crossing",
            "Soft Greater Than Value",
            "Soft Less Than Value",
            "Soft Near Value",
            "Soft Greater Than",
            "Soft Less Than",
            "Soft Near"}

    ''' <summary>
    ''' Indexed by InternalProductionProcessingEnum value and matched by
    ''' ConvertProductionFunctionNameToInternalID.
    ''' </summary>
    Public Shared InternalProductionProcessingEnumString() As String =
        {
            "None",
            "UnaryEncoding",
            "PartialModelCombiner",
            "Classification",
            "ResultOfChange",
            "ResultOfPercentChange"}

    ''' <summary>
    ''' Indexed by ProcessingTypeEnum value. ConvertProcessingNameToProcessingType matches against
    ''' these, so "internal function" resolves to Function_Internal.
    ''' </summary>
    Public Shared ProcessingTypeEnumString() As String =
        {
            "Unset",
            "Internal Function",
            "Support Function",
            "External Function",
            "Internal CSWDLL",
            "External CSWDLL"}

#End Region

#Region "Storage Constants"

    Public Const Object_ClassNameConst As String = "clsDPProcessingDefinition"
    Public Const Object_ClassFriendlyNameConst As String = "Processing Definition"
    ''' <summary>
    ''' Both the shared query builders and Storage_TableName use this table name.
    ''' </summary>
    Public Const Storage_TableNameConst As String = "ProcessingDefinitions"

    Public Const BOOLEAN_STATE_THRESHOLD As Double = 0.5

#End Region

#Region "Members"

    ''' <summary>
    ''' Each member below maps to one column named by the matching s_ constant, and is read in
    ''' Storage_Reload_ClassSpecific and written in Storage_Write_ClassSpecific.
    ''' </summary>
    Protected m_BriefName As String
    Protected m_FullName As String
    ''' <summary>
    ''' Decides how m_InternalID is read, by InternalProcessingType, InternalNeuralNetworkType and
    ''' IsInputProjection.
    ''' </summary>
    Protected m_ProcessingType As ProcessingTypeEnum
    Protected m_ProcessingFileName As String
    ''' <summary>
    ''' Held here in clear form; it is encrypted only when written and decrypted when reloaded.
    ''' </summary>
    Protected m_ProcessingFilePassword As String
    ''' <summary>
    ''' Holds an InternalProcessingEnum value for function kinds and an InternalNeuralNetworkEnum
    ''' value for neural kinds.
    ''' </summary>
    Protected m_InternalID As Integer
    Protected m_InputType As clsDPProjectColumn.ValueTypeEnum
    Protected m_OutputType As clsDPProjectColumn.ValueTypeEnum
    ''' <summary>
    ''' The neural constructor sets this to 0; for neural definitions the input count comes from the
    ''' source column instead.
    ''' </summary>
    Protected m_MaximumNumberOfInputs As Integer
    Protected m_MinimumNumberOfInputs As Integer
    Protected m_OutputFileExtensions As String
    Protected m_InputMustBeSequential As Boolean
    Protected m_InputOrderRelevant As Boolean
    Protected m_ValueSignRequirement As ValueSignRequirementEnum
    Protected m_DesiredInputCharacteristic As DesiredInputCharacteristicEnum
    Protected m_ProcessingTreeNodeID As Integer

    ''' <summary>
    ''' Nothing means not loaded yet. Storage_LoadParameters fills it from storage on demand, and
    ''' Clear and ReleaseResources reset it to Nothing so that the next access reloads it.
    ''' </summary>
    Protected m_Parameters As List(Of clsDPProcessingDefinitionParameter)

#End Region

#Region "Definition Column Keys"

    Public Const s_BriefName As String = "BriefName"
    Public Const s_FullName As String = "FullName"
    Public Const s_ProcessingType As String = "ProcessingType"
    Public Const s_ProcessingFileName As String = "ProcessingFileName"
    ''' <summary>
    ''' The column key differs from the member name; the stored column is the one named here, and it
    ''' holds the encrypted form.
    ''' </summary>
    Public Const s_ProcessingFilePassword As String = "ProcessingFileSettings"
    Public Const s_InternalID As String = "InternalID"
    Public Const s_InputType As String = "InputType"
    Public Const s_OutputType As String = "OutputType"
    Public Const s_MaximumNumberOfInputs As String = "MaximumNumberOfInputs"
    Public Const s_MinimumNumberOfInputs As String = "MinimumNumberOfInputs"
    Public Const s_OutputFileExtensions As String = "OutputFileExtensions"
    Public Const s_InputMustBeSequential As String = "InputMustBeSequential"
    Public Const s_InputOrderRelevant As String = "InputOrderRelevant"
    Public Const s_ValueSignRequirement As String = "ValueSignRequirement"
    Public Const s_DesiredInputCharacteristic As String = "DesiredInputCharacteristic"
    Public Const s_ProcessingTreeNodeID As String = "ProcessingTreeNodeID"

#End Region

#Region "Initialize / Terminate"

    ''' <summary>
    ''' Leaves every member at its type default and m_Parameters at Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)
    End Sub

    Public Sub New(dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)
        ' Fills the fields from the current row of the wrapper. Parameters are not read here; they
        ' load on first use.
        Storage_Reload(dataWrapper, "")
    End Sub

    ''' <summary>
    ''' Seeds an internal function definition. Parameters are copied rather than shared. When no
    ''' list is given, m_Parameters stays Nothing, and a later access loads any stored parameters by
    ''' this object's ID.
    ''' </summary>
    Public Sub New(briefName As String,
                   fullName As String,
                   internalID As InternalProcessingEnum,
                   processingTreeNodeID As Integer,
                   Optional minInputs As Integer = 1,
                   Optional maxInputs As Integer = 1,
                   Optional inputMustBeSequential As Boolean = False,
                   Optional inputOrderRelevant As Boolean = False,
                   Optional valueSignRequirement As ValueSignRequirementEnum = ValueSignRequirementEnum.NoSignRequirements,
                   Optional desiredInputCharacteristic As DesiredInputCharacteristicEnum = DesiredInputCharacteristicEnum.None,
                   Optional inputValueType As clsDPProjectColumn.ValueTypeEnum = clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues,
                   Optional outputValueType As clsDPProjectColumn.ValueTypeEnum = clsDPProjectColumn.ValueTypeEnum.DoubleValues,
                   Optional parameterList As List(Of clsDPProcessingDefinitionParameter) = Nothing)
        MyBase.New(False)

        'Standard Function
        m_BriefName = briefName
        m_FullName = fullName
        m_ProcessingTreeNodeID = processingTreeNodeID

        ' Potential and combiner steps are support functions, so IsNeuralPotential and
        ' IsPartialModelCombiner can find them; every other id becomes Function_Internal.
        If (internalID = InternalProcessingEnum.NeuralPotential OrElse
            internalID = InternalProcessingEnum.PartialModelCombiner) Then
            m_ProcessingType = ProcessingTypeEnum.Function_Internal_Support
        Else
            m_ProcessingType = ProcessingTypeEnum.Function_Internal
        End If

        m_InternalID = internalID
        m_MinimumNumberOfInputs = minInputs
        m_MaximumNumberOfInputs = maxInputs
        m_InputMustBeSequential = inputMustBeSequential
        m_InputOrderRelevant = inputOrderRelevant
        m_ValueSignRequirement = valueSignRequirement
        m_DesiredInputCharacteristic = desiredInputCharacteristic

        m_InputType = inputValueType
        m_OutputType = outputValueType

        If (parameterList IsNot Nothing) Then
            m_Parameters = New List(Of clsDPProcessingDefinitionParameter)
            For Each parameter In parameterList
                ' Each copy is made with CreateDatabaseEntryFromSeed, so the new list owns its own
                ' parameter objects.
                m_Parameters.Add(New clsDPProcessingDefinitionParameter(parameter, clsDPObject.CopyReasonEnum.CreateDatabaseEntryFromSeed))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Seeds a neural network definition backed by a library file. The minimum input count is not
    ''' assigned, so it keeps the Integer default of 0.
    ''' </summary>
    Public Sub New(briefName As String,
                   fullName As String,
                   internalID As InternalNeuralNetworkEnum,
                   processingTreeNodeID As Integer,
                   fileName As String,
                   filePassword As String,
                   Optional inputMustBeSequential As Boolean = False,
                   Optional parameterList As List(Of clsDPProcessingDefinitionParameter) = Nothing)
        MyBase.New(False)

        'Different neural network processing types and functions
        m_BriefName = briefName
        m_FullName = fullName
        m_InternalID = internalID
        m_ProcessingTreeNodeID = processingTreeNodeID
        ' Neural_Internal_CSWDLL makes InternalNeuralNetworkType read m_InternalID as a network id
        ' and makes TaskVariationKeySegment use the file name.
        m_ProcessingType = ProcessingTypeEnum.Neural_Internal_CSWDLL
        m_ProcessingFileName = fileName
        m_ProcessingFilePassword = filePassword
        m_MaximumNumberOfInputs = 0 'These will pull their input count from the source column being processed.
        m_InputMustBeSequential = inputMustBeSequential
        ' Neural definitions accept any numeric representation of their inputs, a wider type than
        ' the function constructor's default of AllowAnyNumericValues.
        m_InputType = clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericRepresentations
        m_OutputType = clsDPProjectColumn.ValueTypeEnum.DoubleValues
        m_OutputFileExtensions = "nsw"

        If (parameterList IsNot Nothing) Then
            m_Parameters = New List(Of clsDPProcessingDefinitionParameter)
            For Each parameter In parameterList
                m_Parameters.Add(New clsDPProcessingDefinitionParameter(parameter, clsDPObject.CopyReasonEnum.CreateDatabaseEntryFromSeed))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the fields to their blank state after Clear_Object has reset the base object; its
    ''' result is what this returns. Unlike the neural constructor, both input counts go back to 1.
    ''' </summary>
    Public Overrides Function Clear() As Boolean
        Dim success As Boolean

        success = Clear_Object()

        m_BriefName = ""
        m_FullName = ""
        m_ProcessingTreeNodeID = 0
        m_ProcessingType = ProcessingTypeEnum.Unset
        m_ProcessingFileName = ""
        m_ProcessingFilePassword = ""
        m_InternalID = 0
        m_InputType = clsDPProjectColumn.ValueTypeEnum.Unknown
        m_OutputType = clsDPProjectColumn.ValueTypeEnum.Unknown
        m_MaximumNumberOfInputs = 1
        m_MinimumNumberOfInputs = 1
        m_OutputFileExtensions = ""
        m_InputMustBeSequential = False
        m_InputOrderRelevant = False
        m_ValueSignRequirement = ValueSignRequirementEnum.NoSignRequirements
        m_DesiredInputCharacteristic = DesiredInputCharacteristicEnum.None

        ' Drops the cached parameters so that they load again from storage, rather than being
        ' cleared in the database.
        m_Parameters = Nothing

        Return success
    End Function

    ''' <summary>
    ''' Copies every field from def and merges def's parameters into this object's list by
    ''' BriefName, all under the object semaphore. Parameters with a matching name are copied in
    ''' place; the rest are appended as new copies. When copyReason is CreateDatabaseEntryFromSeed
    ''' and everything succeeded, the result is also written to storage before the semaphore is
    ''' released.
    ''' </summary>
    Public Function Copy(def As clsDPProcessingDefinition,
                         copyReason As CopyReasonEnum,
                         Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean

        success = True

        ' When the semaphore cannot be taken, nothing is copied and the method reports failure.
        If m_Object_Semaphore.WaitOne(System.Reflection.MethodBase.GetCurrentMethod, "", False) Then
            Try
                ' The body runs only when Copy_StartCopy accepts def and the reason, and
                ' Copy_EndCopy is always paired with it in the Finally.
                If (Copy_StartCopy(def, copyReason)) Then
                    Try
                        m_BriefName = def.m_BriefName
                        m_FullName = def.m_FullName
                        m_ProcessingTreeNodeID = def.m_ProcessingTreeNodeID
                        m_ProcessingType = def.m_ProcessingType
                        m_ProcessingFileName = def.m_ProcessingFileName
                        m_ProcessingFilePassword = def.m_ProcessingFilePassword
                        m_InternalID = def.m_InternalID
                        m_InputType = def.m_InputType
                        m_OutputType = def.m_OutputType
                        m_MaximumNumberOfInputs = def.m_MaximumNumberOfInputs
                        m_MinimumNumberOfInputs = def.m_MinimumNumberOfInputs
                        m_OutputFileExtensions = def.m_OutputFileExtensions
                        m_InputMustBeSequential = def.m_InputMustBeSequential
                        m_InputOrderRelevant = def.m_InputOrderRelevant
                        m_ValueSignRequirement = def.m_ValueSignRequirement
                        m_DesiredInputCharacteristic = def.m_DesiredInputCharacteristic

                        'Parameters.
                        Dim hadMatchingParameter As Boolean
                        ' Both lists must be loaded before merging. If either load fails, that
                        ' list is Nothing, and the For Each below throws a NullReferenceException,
                        ' which the Catch turns into failure.
                        If (Storage_LoadParameters(connection) = False) OrElse (def.Storage_LoadParameters(connection) = False) Then
                            success = False
                        End If
                        ' Example: this object has {A, B} and def has {A, C}. A is copied in
                        ' place, C is appended, and the result is {A, B, C}.
                        For Each defParam In def.m_Parameters
                            hadMatchingParameter = False
                            For Each targetParam In m_Parameters
                                If (targetParam.BriefName = defParam.BriefName) Then
                                    hadMatchingParameter = True
                                    If (targetParam.Copy(defParam, copyReason) = False) Then
                                        success = False
                                    End If
                                    Exit For
                                End If
                            Next
                            ' No parameter with this name exists here yet, so a new parameter is
                            ' built from def's.
                            If (hadMatchingParameter = False) Then
                                m_Parameters.Add(New clsDPProcessingDefinitionParameter(defParam, copyReason))
                            End If
                        Next

                        'Make sure we didn't add a new one.
                        'We wouldn't have found it above if we did, and the count wouldn't match.
                        If (def.m_Parameters.Count <> m_Parameters.Count) Then
                            success = False
                        End If
                    Catch ex As Exception
                        success = False
                    Finally
                        ' Runs even after an exception, so the copy state opened by Copy_StartCopy
                        ' is always closed.
                        If (Copy_EndCopy(def) = False) Then
                            success = False
                        End If
                    End Try

                    ' Only a seeded copy is persisted here; for other reasons the caller decides
                    ' when to write.
                    If (success) AndAlso (copyReason = CopyReasonEnum.CreateDatabaseEntryFromSeed) Then
                        success = Storage_Write(connection, False, False, "")
                    End If
                End If

            Catch ex As Exception
                success = False
            Finally
                ' Released in the Finally so that a failed write or copy cannot leave the object
                ' locked.
                m_Object_Semaphore.Release()
            End Try
        Else
            success = False
        End If

        ' Reports through the shared failure message path whenever success is False.
        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, "", "")
        Return success
    End Function

    ''' <summary>
    ''' Returns True when every stored field matches def and both parameter lists match by name and
    ''' value. The success argument is set to False only when either list could not be loaded, so
    ''' the caller can tell "different" from "could not compare".
    ''' </summary>
    Public Function IsEquivalentTo(def As clsDPProcessingDefinition, ByRef success As Boolean) As Boolean

        Dim fileNamesAreTheSame As Boolean

        success = True

        'Make sure processing type is the same.
        fileNamesAreTheSame = (m_BriefName = def.m_BriefName) AndAlso
            (m_FullName = def.m_FullName) AndAlso
            (m_ProcessingType = def.m_ProcessingType) AndAlso
            (m_ProcessingTreeNodeID = def.m_ProcessingTreeNodeID) AndAlso
            (m_ProcessingFileName = def.m_ProcessingFileName) AndAlso
            (m_ProcessingFilePassword = def.m_ProcessingFilePassword) AndAlso
            (m_InternalID = def.m_InternalID) AndAlso
            (m_InputType = def.m_InputType) AndAlso
            (m_OutputType = def.m_OutputType) AndAlso
            (m_MaximumNumberOfInputs = def.m_MaximumNumberOfInputs) AndAlso
            (m_MinimumNumberOfInputs = def.m_MinimumNumberOfInputs) AndAlso
            (m_OutputFileExtensions = def.m_OutputFileExtensions) AndAlso
            (m_InputMustBeSequential = def.m_InputMustBeSequential) AndAlso
            (m_InputOrderRelevant = def.m_InputOrderRelevant) AndAlso
            (m_ValueSignRequirement = def.m_ValueSignRequirement) AndAlso
            (m_DesiredInputCharacteristic = def.m_DesiredInputCharacteristic)

        ' Parameters are compared only after all the scalar fields matched, which avoids loading
        ' them for definitions that already differ.
        If (fileNamesAreTheSame = True) Then
            'Compare Paramters
            If (Me.Storage_LoadParameters() AndAlso
                def.Storage_LoadParameters()) Then

                ' Equal counts plus a match found for every one of this object's parameters is the
                ' test used; a count difference fails at once.
                If (m_Parameters.Count = def.m_Parameters.Count) Then
                    Dim paramFound As Boolean
                    For idx1 = 0 To m_Parameters.Count - 1
                        paramFound = False
                        For idx2 = 0 To def.m_Parameters.Count - 1

                            ' Looks up def's parameter by name, since the two lists may be in
                            ' different orders.
                            If (m_Parameters(idx1).BriefName = def.m_Parameters(idx2).BriefName) Then
                                paramFound = True
                                If (m_Parameters(idx1).IsEquivalentTo(def.m_Parameters(idx2)) = False) Then
                                    fileNamesAreTheSame = False
                                    Exit For
                                End If
                            End If
                        Next
                        ' A name missing from def, or a parameter that differs from def's, ends
                        ' the comparison.
                        If (paramFound = False) OrElse (fileNamesAreTheSame = False) Then
                            fileNamesAreTheSame = False
                            Exit For
                        End If
                    Next
                Else
                    fileNamesAreTheSame = False
                End If
            Else
                ' A load failure cannot be judged as equal or different, so the result is False
                ' and success is False too.
                fileNamesAreTheSame = False
                success = False
            End If
        End If

        Return fileNamesAreTheSame
    End Function

    ''' <summary>
    ''' Releases the base object first, then each parameter. Every parameter is attempted even after
    ''' one fails.
    ''' </summary>
    Public Overrides Function ReleaseResources() As Boolean
        Dim success As Boolean = MyBase.ReleaseResources

        Try
            If (m_Parameters IsNot Nothing) Then
                For Each param In m_Parameters
                    If param.ReleaseResources() = False Then
                        success = False
                    End If
                Next
                ' After this, the next call to Parameters or Storage_LoadParameters reads the list
                ' from storage again.
                m_Parameters = Nothing
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

#End Region

#Region "Properties"

#Region "Common Object"

    Public Overrides ReadOnly Property Object_ClassID As ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.ProcessingDefinition
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassName As String
        Get
            Return Object_ClassNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassFriendlyName As String
        Get
            Return Object_ClassFriendlyNameConst
        End Get
    End Property

    ''' <summary>
    ''' Builds a label from the brief name. Only includeTypeForEmail changes it, giving for example
    ''' "Def: Log"; useShortName and includeParents do not affect the result.
    ''' </summary>
    Public Overrides ReadOnly Property Object_MessageSourceText(Optional useShortName As Boolean = False, Optional includeTypeForEmail As Boolean = False, Optional includeParents As Boolean = False) As String
        Get
            Const shortPrefix As String = "Def: "
            Dim extraSegments As String

            extraSegments = m_BriefName 'Name

            If includeTypeForEmail Then
                extraSegments = shortPrefix & extraSegments
            End If

            Return extraSegments
        End Get
    End Property

    Public Overrides ReadOnly Property ReportString As String
        Get
            Return m_BriefName
        End Get
    End Property

#End Region

    Public ReadOnly Property BriefName As String
        Get
            Return m_BriefName
        End Get
    End Property

    ''' <summary>
    ''' Returns True when inputList can feed this step. Each column must support InputType; when
    ''' requireInputScore is set, each must also be scored, unless this is the potential step. The
    ''' pooled sign, state and range statistics must then satisfy ValueSignRequirement.
    ''' pendingProcessing is set when the failure is only because a column has not been processed
    ''' yet, and those columns are flagged with BaseTaskVariationsRequiredProcessing.
    ''' </summary>
    Public Function CanUseInputs(inputList As List(Of clsDPExperimentColumn),
                                 Optional requireInputScore As Boolean = False,
                                 Optional ByRef pendingProcessing As Boolean = False,
                                 Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim result As Boolean = True
        Dim haveNegative As Boolean
        Dim haveZeros As Boolean
        Dim haveMean As Boolean
        Dim haveStddev As Boolean
        Dim acceptableExp As Double
        Dim acceptableNExp As Double

        ' Reset at the start so that a caller reusing the variable does not see an earlier result.
        pendingProcessing = False

        Try
            haveNegative = False
            haveZeros = False
            haveMean = True 'True = a bug yet to manifest.
            haveStddev = True 'True = a bug yet to manifest.
            ' These track the largest training maximum and the smallest training minimum over the
            ' evaluated inputs, and start at the opposite ends so that the first evaluated column
            ' sets both.
            acceptableExp = Double.MinValue 'Raised to the largest training maximum below.
            acceptableNExp = Double.MaxValue

            ' An empty inputList skips the loop. Requirements that test flags can then still pass,
            ' but Exp requirements fail because acceptableNExp stays at Double.MaxValue.
            For Each inputCol In inputList

                'If the data type is not supported return false, unless it's nominal data and the input is a scalar.
                'Neural processing handles nominal, but it cannot be used on any other type of processing. Not generically anyway.
                If (inputCol.IsSupportedByProcessingInputType(Me.InputType) = False) Then

                    ' The loop keeps running after this failure, so state flags and pending marks
                    ' are still gathered from the remaining columns.
                    result = False

                Else
                    'Check the score requirement.
                    If (requireInputScore) AndAlso
                        (Not IsNeuralPotential) Then

                        ' A score of 0 counts as unscored. The loop stops at the first such
                        ' column, and later columns are neither checked nor flagged.
                        If (inputCol.Score(connection:=connection) = 0) Then
                            'If it's not scored return false if that's required and notify that we're not able to process yet.
                            result = False
                            pendingProcessing = True
                            inputCol.BaseTaskVariationsRequiredProcessing = True
                            Exit For
                        End If
                    End If

                    'Check the value sign requirements.
                    If (ValueSignRequirement <> ValueSignRequirementEnum.NoSignRequirements) Then
                        'If we need an evaluated column for this check or it's not there yet, stop.
                        If (inputCol.State < ProjectColumnStateEnum.EvaluatedForSign) Then
                            ' Unlike the score check, this does not exit the loop, so every column
                            ' still lacking statistics is flagged for processing in one pass.
                            result = False
                            pendingProcessing = True
                            inputCol.BaseTaskVariationsRequiredProcessing = True
                        Else
                            ' Zeros and negatives are pooled over all inputs: one column with
                            ' zeros sets haveZeros for the whole set.
                            If (inputCol.Statistics_HaveZeros(clsDPDataAllocation.DataAllocationSetEnum.Training, connection) = True) Then
                                haveZeros = True
                            End If
                            If (inputCol.Statistics_HaveNegatives(clsDPDataAllocation.DataAllocationSetEnum.Training, connection) = True) Then
                                haveNegative = True
                            End If
                        End If
                    End If
                End If

                ' Because HaveBasicStats and Evaluated have the same value, a column below that
                ' state clears haveMean and haveStddev together.
                If (inputCol.State < ProjectColumnStateEnum.HaveBasicStats) Then
                    haveMean = False
                    If (inputCol.State < ProjectColumnStateEnum.Evaluated) Then
                        haveStddev = False
                    End If
                End If
                ' Range tracking runs only for the two Exp requirements, and only for columns that
                ' already have statistics.
                If ((ValueSignRequirement = ValueSignRequirementEnum.ExpRequired) OrElse
                    (ValueSignRequirement = ValueSignRequirementEnum.ExpRequiredAndNoZeros)) Then
                    If (inputCol.State >= ProjectColumnStateEnum.Evaluated) Then
                        If (inputCol.Statistics_MaxValue(clsDPDataAllocation.DataAllocationSetEnum.Training) > acceptableExp) Then
                            ' Example: training maxima 5 and 12 give acceptableExp 12; minima -3
                            ' and 1 give acceptableNExp -3.
                            acceptableExp = inputCol.Statistics_MaxValue(clsDPDataAllocation.DataAllocationSetEnum.Training, connection)
                        End If
                        If (inputCol.Statistics_MinValue(clsDPDataAllocation.DataAllocationSetEnum.Training) < acceptableNExp) Then
                            acceptableNExp = inputCol.Statistics_MinValue(clsDPDataAllocation.DataAllocationSetEnum.Training, connection)
                        End If
                    End If
                End If
            Next

            ' Requirements are judged on the pooled flags only when nothing in the loop has
            ' already failed.
            If (result = True) Then
                Select Case ValueSignRequirement
                    Case ValueSignRequirementEnum.NeedNegatives
                        result = haveNegative
                    Case ValueSignRequirementEnum.NeedZeros
                        result = haveZeros
                    Case ValueSignRequirementEnum.NoNegatives
                        result = Not haveNegative
                    Case ValueSignRequirementEnum.NoNegativesOrZeros
                        result = Not haveNegative AndAlso Not haveZeros
                    Case ValueSignRequirementEnum.NoZeros
                        result = Not haveZeros
                    Case ValueSignRequirementEnum.NeedStandardDeviation
                        result = haveStddev
                    Case ValueSignRequirementEnum.NeedMean
                        result = haveMean
                    Case ValueSignRequirementEnum.ExpRequired,
                         ValueSignRequirementEnum.ExpRequiredAndNoZeros
                        ' acceptableNExp still at Double.MaxValue means no input reached the
                        ' evaluated state, so there is no range to test.
                        If (acceptableNExp < Double.MaxValue) Then
                            ' Math.Exp overflows to infinity above about 709.78. A training
                            ' maximum of 800 therefore fails, while a maximum of 12 passes. A very
                            ' negative minimum only gives Exp near 0, which stays finite.
                            If (Double.IsInfinity(Math.Exp(acceptableExp))) OrElse
                                (Double.IsInfinity(-Math.Exp(acceptableExp))) OrElse
                                (Double.IsInfinity(Math.Exp(acceptableNExp))) OrElse
                                (Double.IsInfinity(-Math.Exp(acceptableNExp))) Then

                                result = False
                            ElseIf (ValueSignRequirement = ValueSignRequirementEnum.ExpRequiredAndNoZeros) Then
                                result = Not haveZeros
                            End If
                        Else
                            ' Exp requirement with no evaluated input: fails without setting
                            ' pendingProcessing.
                            result = False
                        End If
                End Select
            End If

            ' Single-row stochastic needs the training means ordered input 0 >= input 2 >= input
            ' 1. Means 10, 2, 5 pass, since neither 10 < 5 nor 5 < 2 holds. Means 10, 6, 5 fail,
            ' since 5 < 6.
            If (result = True) AndAlso (Me.InternalProcessingType = InternalProcessingEnum.SingleRowStochastic) AndAlso
                (inputList.Count >= 3) Then

                'If average X is less than Z then return false
                If (inputList(0).Statistics_Mean(clsDPDataAllocation.DataAllocationSetEnum.Training, connection) < inputList(2).Statistics_Mean(clsDPDataAllocation.DataAllocationSetEnum.Training, connection)) OrElse
                    (inputList(2).Statistics_Mean(clsDPDataAllocation.DataAllocationSetEnum.Training, connection) < inputList(1).Statistics_Mean(clsDPDataAllocation.DataAllocationSetEnum.Training, connection)) Then
                    ' With fewer than three inputs this ordering test is skipped.
                    result = False
                End If

            End If

        Catch ex As Exception
            ' Any exception reports the inputs as unusable; pendingProcessing keeps whatever value
            ' it had when the exception was raised.
            result = False
        End Try

        Return result
    End Function

    Public ReadOnly Property FullName As String
        Get
            Return m_FullName
        End Get
    End Property

    Public ReadOnly Property DesiredInputCharacteristic As DesiredInputCharacteristicEnum
        Get
            Return m_DesiredInputCharacteristic
        End Get
    End Property

    Public ReadOnly Property InputMustBeSequential As Boolean
        Get
            Return m_InputMustBeSequential
        End Get
    End Property

    Public ReadOnly Property InputOrderRelevant As Boolean
        Get
            Return m_InputOrderRelevant
        End Get
    End Property

    Public ReadOnly Property InputType As clsDPProjectColumn.ValueTypeEnum
        Get
            Return m_InputType
        End Get
    End Property

    Public ReadOnly Property InternalID As Integer
        Get
            Return m_InternalID
        End Get
    End Property

    ''' <summary>
    ''' Gives m_InternalID as a network id only for Neural_Internal_CSWDLL definitions;
    ''' Neural_External_CSWDLL and function kinds give None.
    ''' </summary>
    Public ReadOnly Property InternalNeuralNetworkType As InternalNeuralNetworkEnum
        Get
            If (m_ProcessingType = ProcessingTypeEnum.Neural_Internal_CSWDLL) Then
                Return m_InternalID
            Else
                Return InternalNeuralNetworkEnum.None
            End If
        End Get
    End Property

    Public ReadOnly Property InternalProcessingType As InternalProcessingEnum
        Get
            ' Internal and support functions share InternalProcessingEnum ids; external and neural
            ' kinds give None, so comparisons such as CanUseInputs' SingleRowStochastic test
            ' cannot match them.
            If (m_ProcessingType = ProcessingTypeEnum.Function_Internal OrElse
                m_ProcessingType = ProcessingTypeEnum.Function_Internal_Support) Then

                Return m_InternalID
            Else
                Return InternalProcessingEnum.None
            End If
        End Get
    End Property

    Public ReadOnly Property IsFunction As Boolean
        Get
            Return (m_ProcessingType = ProcessingTypeEnum.Function_Internal OrElse
                    m_ProcessingType = ProcessingTypeEnum.Function_Internal_Support OrElse
                    m_ProcessingType = ProcessingTypeEnum.Function_External_DLL)
        End Get
    End Property

    ''' <summary>
    ''' True only for the five InputProjection ids under Function_Internal; the default False is set
    ''' through the property name before the check.
    ''' </summary>
    Public ReadOnly Property IsInputProjection As Boolean
        Get
            IsInputProjection = False
            If (m_ProcessingType = ProcessingTypeEnum.Function_Internal) Then
                Select Case m_InternalID
                    Case InternalProcessingEnum.InputProjection_KMean,
                         InternalProcessingEnum.InputProjection_LLE,
                         InternalProcessingEnum.InputProjection_MDS,
                         InternalProcessingEnum.InputProjection_PCA,
                         InternalProcessingEnum.InputProjection_SOM
                        Return True
                End Select
            End If
        End Get
    End Property

    Public ReadOnly Property IsNeuralPotential As Boolean
        Get
            Return (m_ProcessingType = ProcessingTypeEnum.Function_Internal_Support) AndAlso
                (m_InternalID = InternalProcessingEnum.NeuralPotential)
        End Get
    End Property

    Public ReadOnly Property IsNeuralProcessing As Boolean
        Get
            Return (m_ProcessingType = ProcessingTypeEnum.Neural_Internal_CSWDLL) OrElse
                (m_ProcessingType = ProcessingTypeEnum.Neural_External_CSWDLL)
        End Get
    End Property

    Public ReadOnly Property IsPartialModelCombiner As Boolean
        Get
            Return (m_ProcessingType = ProcessingTypeEnum.Function_Internal_Support) AndAlso
                (m_InternalID = InternalProcessingEnum.PartialModelCombiner)
        End Get
    End Property

    Public ReadOnly Property MaximumNumberOfInputs As Integer
        Get
            Return m_MaximumNumberOfInputs
        End Get
    End Property

    Public ReadOnly Property MinimumNumberOfInputs As Integer
        Get
            Return m_MinimumNumberOfInputs
        End Get
    End Property

    ''' <summary>
    ''' Neural networks and the potential step are the kinds marked here as needing desired outputs.
    ''' </summary>
    Public ReadOnly Property NeedsDesiredOutputs As Boolean
        Get
            NeedsDesiredOutputs = IsNeuralProcessing OrElse
                IsNeuralPotential
        End Get
    End Property

    Public ReadOnly Property OutputType As clsDPProjectColumn.ValueTypeEnum
        Get
            Return m_OutputType
        End Get
    End Property

    ''' <summary>
    ''' Loads the list on first access. It returns Nothing when the load fails, so callers must be
    ''' ready for that.
    ''' </summary>
    Public ReadOnly Property Parameters(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProcessingDefinitionParameter)
        Get
            If (m_Parameters Is Nothing) Then
                Storage_LoadParameters(connection)
            End If
            Return m_Parameters
        End Get
    End Property

    ''' <summary>
    ''' Returns the Value of the parameter whose BriefName matches. If several match, the last one
    ''' wins. When the load fails or no name matches, the result is valueIfNotAvailable; for
    ''' example, an unknown name with default 3.0 gives 3.0.
    ''' </summary>
    Public ReadOnly Property ParameterValue(briefName As String,
                                            Optional valueIfNotAvailable As Double = 0.0R,
                                            Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            Dim result As Double = valueIfNotAvailable
            If (Storage_LoadParameters(connection)) Then
                For Each param In m_Parameters
                    If (param.BriefName = briefName) Then
                        result = param.Value
                    End If
                Next
            End If

            Return result
        End Get
    End Property

    Public ReadOnly Property ProcessingFileName As String
        Get
            Return m_ProcessingFileName
        End Get
    End Property

    Public ReadOnly Property ProcessingFilePassword As String
        Get
            Return m_ProcessingFilePassword
        End Get
    End Property

    Public ReadOnly Property ProcessingTreeNodeID As Integer
        Get
            Return m_ProcessingTreeNodeID
        End Get
    End Property

    Public ReadOnly Property ProcessingType As ProcessingTypeEnum
        Get
            Return m_ProcessingType
        End Get
    End Property

    ''' <summary>
    ''' Builds the segment this definition adds to a task variation key. File-backed kinds use the
    ''' file name taken from the stored path, or "?" when no file is set. Function kinds use "F"
    ''' followed by the id, so Log (3) gives "F3".
    ''' </summary>
    Public ReadOnly Property TaskVariationKeySegment As String
        Get
            Select Case m_ProcessingType
                Case ProcessingTypeEnum.Function_External_DLL,
                     ProcessingTypeEnum.Neural_Internal_CSWDLL,
                     ProcessingTypeEnum.Neural_External_CSWDLL
                    If (m_ProcessingFileName <> "") Then
                        Return FileSystem_ExtractFileNameFromFilePath(m_ProcessingFileName, True)
                    Else
                        Return "?"
                    End If
                ' Internal and support functions have no file, so the id alone distinguishes them.
                Case Else
                    Return "F" & m_InternalID
            End Select
        End Get
    End Property

    Public ReadOnly Property ValueSignRequirement As ValueSignRequirementEnum
        Get
            Return m_ValueSignRequirement
        End Get
    End Property

    ''' <summary>
    ''' Loads the parameters if needed, then lets each one set up its list-item stub against this
    ''' definition. Every parameter is attempted even after a failure.
    ''' </summary>
    Public Function InitializeListItemParameterStubs(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean
        success = True
        If (Storage_LoadParameters(connection)) Then
            For Each param In m_Parameters
                If (param.InitializeListItemParameterStub(Me) = False) Then
                    success = False
                End If
            Next
        Else
            success = False
        End If
        Return success
    End Function

    ''' <summary>
    ''' Asks each parameter to verify its values for listItemID and reports False if any fails or
    ''' the parameters cannot be loaded.
    ''' </summary>
    Public Function VerifyListItemParameters(listItemID As String, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        If (Storage_LoadParameters()) Then
            For Each param In m_Parameters
                If (param.VerifyListItemParameters(listItemID, errorMessage, connection) = False) Then
                    success = False
                    ' The prefix is added once for each failing parameter, so two failures leave
                    ' it wrapped twice around the last message.
                    errorMessage = "VerifyListItemParameters failed: " & errorMessage
                End If
            Next
        Else
            success = False
        End If

        Return success
    End Function

#End Region

#Region "Storage"

#Region "Parameters"

    ''' <summary>
    ''' Deletes every parameter row belonging to this definition. It loads them first so that rows
    ''' never read into memory are still removed.
    ''' </summary>
    Protected Overrides Function Storage_Delete_Children(Optional ByRef errorMessage As String = "",
                                                         Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing,
                                                         Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean

        Dim success As Boolean
        success = True

        ' A failed load means the children cannot be listed, so the delete reports failure with
        ' its own message.
        If (Storage_LoadParameters(connection)) Then
            For Each param In m_Parameters
                If (param.Storage_Delete(errorMessage, connection, threadController) = False) Then
                    success = False
                End If
            Next
        Else
            success = False
            errorMessage = "Could not load parameters."
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")

        Return success
    End Function

    ''' <summary>
    ''' Fills m_Parameters from the rows whose parent is this object's ID, once. Later calls return
    ''' True without touching storage. This is the shared entry point used by Copy, IsEquivalentTo,
    ''' the parameter properties and deletion.
    ''' </summary>
    Public Function Storage_LoadParameters(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean
        success = True

        ' An existing list, even an empty one, counts as loaded; only Nothing triggers a read.
        If (m_Parameters Is Nothing) Then
            m_Parameters = New List(Of clsDPProcessingDefinitionParameter)
            Dim queryString As String
            ' The query is keyed by this object's ID, which is the value Storage_WriteParameters
            ' stamps into each parameter.
            queryString = clsDPProcessingDefinitionParameter.QueryStringForProcessingDefinitionID(ID)

            If (queryString <> "") Then
                Dim dataWrapper As clsDPDataSetWrapper
                ' Read-only without locks, since rows are only copied into parameter objects.
                dataWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

                If (dataWrapper IsNot Nothing) Then
                    Try
                        While (dataWrapper.EOF = False)
                            Dim param As New clsDPProcessingDefinitionParameter(dataWrapper)
                            m_Parameters.Add(param)
                            dataWrapper.MoveNext()
                        End While
                    Catch ex As Exception
                        success = False
                    Finally
                        ' The wrapper is closed in the Finally, so a row that fails to load still
                        ' releases it.
                        dataWrapper.Close()
                        dataWrapper = Nothing
                    End Try
                Else
                    success = False
                End If
            Else
                success = False
            End If

            'Clear on failure to try again later.
            If (success = False) Then
                m_Parameters = Nothing
            End If
        End If

        Return success
    End Function

#End Region

    ''' <summary>
    ''' Loads every field from the current row by its column key, the reverse of
    ''' Storage_Write_ClassSpecific. Integer columns are converted back to their enum types.
    ''' Parameters are not touched here.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Dim success As Boolean

        success = True

        m_BriefName = CStr(dataWrapper.Value(s_BriefName))
        m_FullName = CStr(dataWrapper.Value(s_FullName))
        m_ProcessingTreeNodeID = CInt(dataWrapper.Value(s_ProcessingTreeNodeID))
        m_ProcessingType = CInt(dataWrapper.Value(s_ProcessingType))
        m_ProcessingFileName = CStr(dataWrapper.Value(s_ProcessingFileName))
        ' Decrypted with the same key argument that Storage_Write_ClassSpecific encrypts with;
        ' both calls must change together.
        m_ProcessingFilePassword = Decrypt(CStr(dataWrapper.Value(s_ProcessingFilePassword)), "PASSWORD")
        m_InternalID = CInt(dataWrapper.Value(s_InternalID))
        m_InputType = CInt(dataWrapper.Value(s_InputType))
        m_OutputType = CInt(dataWrapper.Value(s_OutputType))
        m_MaximumNumberOfInputs = CInt(dataWrapper.Value(s_MaximumNumberOfInputs))
        m_MinimumNumberOfInputs = CInt(dataWrapper.Value(s_MinimumNumberOfInputs))
        m_OutputFileExtensions = CStr(dataWrapper.Value(s_OutputFileExtensions))
        m_InputMustBeSequential = CType(dataWrapper.Value(s_InputMustBeSequential), Boolean)
        m_InputOrderRelevant = CType(dataWrapper.Value(s_InputOrderRelevant), Boolean)
        m_ValueSignRequirement = CType(dataWrapper.Value(s_ValueSignRequirement), ValueSignRequirementEnum)
        m_DesiredInputCharacteristic = CType(dataWrapper.Value(s_DesiredInputCharacteristic), DesiredInputCharacteristicEnum)

        Return success
    End Function

    Public Overrides ReadOnly Property Storage_TableName As String
        Get
            Return Storage_TableNameConst
        End Get
    End Property

    ''' <summary>
    ''' Verifies an index over ProcessingType and InternalID, the pair
    ''' QueryStringForInternalProcessingID filters on, and one over FullName, the column
    ''' QueryStringForSelection sorts by.
    ''' </summary>
    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean
        success = True

        Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_ProcessingType, s_InternalID, "", "", "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 3, Storage_TableName, connection, errorMessage, s_FullName, "", "", "", "", "", "", "", "", "")

        Return success
    End Function

    ''' <summary>
    ''' Declares each stored column with its type and default; the 255 string lengths match the
    ''' limits passed to SetStringValue when writing.
    ''' </summary>
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean,
                                                              ByRef connection As clsDPDatabaseConnectionWrapper,
                                                              ByRef errorMessage As String,
                                                              ByRef tableChanged As Boolean)
        Storage_VerifyColumn_String(success, connection, s_BriefName, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_String(success, connection, s_FullName, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Integer(success, connection, s_ProcessingTreeNodeID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_ProcessingType, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_String(success, connection, s_ProcessingFileName, 255, errorMessage, tableChanged, "", False)
        ' Sized for the encrypted form, which is what Storage_Write_ClassSpecific stores.
        Storage_VerifyColumn_String(success, connection, s_ProcessingFilePassword, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Integer(success, connection, s_InternalID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_InputType, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_OutputType, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_MaximumNumberOfInputs, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_MinimumNumberOfInputs, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_String(success, connection, s_OutputFileExtensions, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Boolean(success, connection, s_InputMustBeSequential, errorMessage, tableChanged, False)
        Storage_VerifyColumn_Boolean(success, connection, s_InputOrderRelevant, errorMessage, tableChanged, False)
        Storage_VerifyColumn_Integer(success, connection, s_ValueSignRequirement, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_DesiredInputCharacteristic, errorMessage, tableChanged, 0, False)
    End Sub

    ''' <summary>
    ''' Writes every field into the current row under its column key; strings are cut to the 255
    ''' lengths declared in Storage_VerifyTable_ClassSpecific.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim success As Boolean
        success = True

        dataWrapper.SetStringValue(s_BriefName, m_BriefName, 255)
        dataWrapper.SetStringValue(s_FullName, m_FullName, 255)
        dataWrapper.Value(s_ProcessingTreeNodeID) = m_ProcessingTreeNodeID
        dataWrapper.Value(s_ProcessingType) = m_ProcessingType
        dataWrapper.SetStringValue(s_ProcessingFileName, m_ProcessingFileName, 255)
        ' Only the encrypted form reaches storage; Storage_Reload_ClassSpecific reverses it.
        dataWrapper.SetStringValue(s_ProcessingFilePassword, Encrypt(m_ProcessingFilePassword, "PASSWORD"), 255)
        dataWrapper.Value(s_InternalID) = m_InternalID
        dataWrapper.Value(s_InputType) = m_InputType
        dataWrapper.Value(s_OutputType) = m_OutputType
        dataWrapper.Value(s_MaximumNumberOfInputs) = m_MaximumNumberOfInputs
        dataWrapper.Value(s_MinimumNumberOfInputs) = m_MinimumNumberOfInputs
        dataWrapper.SetStringValue(s_OutputFileExtensions, m_OutputFileExtensions, 255)
        dataWrapper.Value(s_InputMustBeSequential) = m_InputMustBeSequential
        dataWrapper.Value(s_InputOrderRelevant) = m_InputOrderRelevant
        dataWrapper.Value(s_ValueSignRequirement) = m_ValueSignRequirement
        dataWrapper.Value(s_DesiredInputCharacteristic) = m_DesiredInputCharacteristic

        Return success
    End Function

    ''' <summary>
    ''' Parameters that were never loaded cannot have changed, so the write is skipped and reported
    ''' as success.
    ''' </summary>
    Protected Overrides Function Storage_Write_Children(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        If (m_Parameters IsNot Nothing) Then
            Return Storage_WriteParameters(connection)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes each loaded parameter as a child row of this definition. It stops at the first
    ''' failure and returns False when the list has not been loaded.
    ''' </summary>
    Public Function Storage_WriteParameters(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean

        success = True

        If (m_Parameters IsNot Nothing) Then
            For Each param In m_Parameters
                ' Stamped before each write so that the rows are found again by
                ' QueryStringForProcessingDefinitionID for this ID, including right after this
                ' object has been stored for the first time.
                param.ProcessingDefinitionID = Me.ID
                If (param.Storage_Write(connection, False, False, "") = False) Then
                    success = False
                    Exit For
                End If
            Next
        Else
            success = False
        End If

        Return success
    End Function

#End Region

#Region "Shared Functions"

    ''' <summary>
    ''' Case-insensitive lookup of a display name in ProcessingTypeEnumString. It returns Unset when
    ''' nothing matches, and also when processingName is Nothing, since the exception from ToLower
    ''' is swallowed.
    ''' </summary>
    Public Shared Function ConvertProcessingNameToProcessingType(processingName As String) As ProcessingTypeEnum

        Dim foundProcessingType As ProcessingTypeEnum

        foundProcessingType = ProcessingTypeEnum.Unset
        Try
            ' The loop variable is the enum, so each value indexes the string table directly.
            For testFunction As ProcessingTypeEnum = ProcessingTypeEnum.Unset To ProcessingTypeEnum.NumberOfProcessingTypes - 1
                If (processingName.ToLower = ProcessingTypeEnumString(testFunction).ToLower) Then
                    foundProcessingType = testFunction
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try

        Return foundProcessingType
    End Function

    ''' <summary>
    ''' Case-insensitive lookup of a brief name in InternalProcessingEnumString_BriefName. "Sqrt"
    ''' gives SquareRoot (6); no match or a Nothing argument gives None.
    ''' </summary>
    Public Shared Function ConvertFunctionNameToInternalID(functionName As String) As InternalProcessingEnum

        Dim foundProcessingType As InternalProcessingEnum

        foundProcessingType = InternalProcessingEnum.None
        Try
            For testFunction As InternalProcessingEnum = InternalProcessingEnum.None To InternalProcessingEnum.NumberOfDefinitions - 1
                If (functionName.ToLower = InternalProcessingEnumString_BriefName(testFunction).ToLower) Then
                    foundProcessingType = testFunction
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try

        Return foundProcessingType
    End Function

    ''' <summary>
    ''' Case-insensitive lookup in InternalNeuralNetworkEnum_FileName. No match or a Nothing
    ''' argument gives None.
    ''' </summary>
    Public Shared Function ConvertNetworkNameToInternalID(networkName As String) As InternalNeuralNetworkEnum

        Dim foundNetworkType As InternalNeuralNetworkEnum

        foundNetworkType = InternalNeuralNetworkEnum.None
        Try
            For testNetwork As InternalNeuralNetworkEnum = InternalNeuralNetworkEnum.None To InternalNeuralNetworkEnum.NumberOfDefinitions - 1
                If (networkName.ToLower = InternalNeuralNetworkEnum_FileName(testNetwork).ToLower) Then
                    foundNetworkType = testNetwork
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try

        Return foundNetworkType
    End Function

    ''' <summary>
    ''' Matches InternalProductionProcessingEnumString case-insensitively and returns the matched
    ''' value's number in InternalProcessingEnum's type; for example "classification" gives 3, and
    ''' no match gives 0.
    ''' </summary>
    Public Shared Function ConvertProductionFunctionNameToInternalID(functionName As String) As InternalProcessingEnum

        Dim foundProcessingType As InternalProcessingEnum

        foundProcessingType = InternalProcessingEnum.None
        Try
            For testFunction As InternalProductionProcessingEnum = InternalProductionProcessingEnum.None To InternalProductionProcessingEnum.NumberOfDefinitions - 1
                If (functionName.ToLower = InternalProductionProcessingEnumString(testFunction).ToLower) Then
                    foundProcessingType = testFunction
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try

        Return foundProcessingType
    End Function

#End Region

#Region "Storage Query Functions"

    ''' <summary>
    ''' Unfiltered and unordered; QueryStringForSelection gives the same rows sorted by FullName.
    ''' </summary>
    Public Shared Function QueryStringForAllDefinitions() As String
        Return "SELECT * FROM ProcessingDefinitions"
    End Function

    ''' <summary>
    ''' Counts the neural definitions (ProcessingType &gt;= 4) or the others (&lt; 4, which includes
    ''' Unset). When includeTemporal is False, it also excludes definitions that need sequential
    ''' input.
    ''' </summary>
    Public Shared Function QueryStringForCountOfType(forNeuralDefs As Boolean,
                                                     includeTemporal As Boolean) As String

        Dim result As String = "SELECT COUNT(*) FROM ProcessingDefinitions"

        If (forNeuralDefs) Then
            result &= " WHERE " &
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingType, False) &
                      " >= " & CInt(ProcessingTypeEnum.Neural_Internal_CSWDLL)
        Else
            result &= " WHERE " &
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingType, False) &
                      " < " & CInt(ProcessingTypeEnum.Neural_Internal_CSWDLL)
        End If

        ' The AND relies on the WHERE clause that both branches above always add.
        If (Not includeTemporal) Then
            result &= " AND " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_InputMustBeSequential, False) & g_DBAccess.DatabaseValue_IsFalse
        End If

        Return result
    End Function

    Public Shared Function QueryStringForID(id As Integer) As String
        Return "SELECT * FROM ProcessingDefinitions WHERE " &
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & " = " & id
    End Function

    ''' <summary>
    ''' Single quotes in the file name are doubled before it is placed in the literal, so "a'b" is
    ''' matched as 'a''b'.
    ''' </summary>
    Public Shared Function QueryStringForFileName(fileName As String) As String
        Return "SELECT * FROM ProcessingDefinitions WHERE (" &
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingFileName, False) &
                      " = '" & Replace(fileName, "'", "''") & "')"
    End Function

    ''' <summary>
    ''' Combines the processing type with the internal id, since the same id number means different
    ''' things under different types.
    ''' </summary>
    Public Shared Function QueryStringForInternalProcessingID(processingType As ProcessingTypeEnum,
                                                              internalID As Integer) As String
        Return "SELECT * FROM ProcessingDefinitions WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingType, False) & " = " & CInt(processingType) & ")" &
                      " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_InternalID, False) & " = " & internalID & ")"
    End Function

    ''' <summary>
    ''' Sorted by display name.
    ''' </summary>
    Public Shared Function QueryStringForSelection() As String
        Return "SELECT * FROM ProcessingDefinitions ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_FullName, False)
    End Function

#End Region

End Class
#End Region
