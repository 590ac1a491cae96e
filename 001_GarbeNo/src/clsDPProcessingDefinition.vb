' Maps user-facing names of processing types, internal functions, neural network layouts and
' production steps to their enum values, and holds the display tables those enums index. Each enum
' counts up from zero, so a member's integer value is its position in the matching string array.
' The trailing NumberOfDefinitions or NumberOfProcessingTypes member is the count the converters
' stop at. The four Shared converters walk one array from index 0, compare case-insensitively, and
' return the first hit or the enum's zero member. Apart from an empty constructor, every member is
' Shared, Const or a nested enum, so lookups need no instance and no per-object state is kept.
Option Explicit On


''' <summary>
''' Friend keeps the class visible only inside its own assembly; it declares no instance fields, so
''' an instance offers nothing beyond the Shared members.
''' </summary>
Friend Class clsDPProcessingDefinition
    ''======================================================================================================
    ''=== PUBLIC CONSTANTS
    ''======================================================================================================

    Public Const Object_ClassNameConst As String = "clsDPProcessingDefinition"
    ''' <summary>
    ''' Display name paired with Object_ClassNameConst above; no method in this class reads either
    ''' constant.
    ''' </summary>
    Public Const Object_ClassFriendlyNameConst As String = "Processing Definition"
    ''' <summary>
    ''' Only declared here; no method in this class reads it or touches storage.
    ''' </summary>
    Public Const Storage_TableNameConst As String = "ProcessingDefinitions"

    ''' <summary>
    ''' Amount off of center to consider "true"
    ''' </summary>
    Public Const BOOLEAN_STATE_THRESHOLD As Double = 0.5

    ''======================================================================================================
    ''=== PUBLIC ENUMS
    ''======================================================================================================

    Public Enum InternalNeuralNetworkEnum As Integer
        ''' <summary>
        ''' None is 0 and each later member is one higher, so FGamma_0 is 1 and MLP_1 is 23, the
        ''' slot it takes in every network name table below.
        ''' </summary>
        None = 0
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
        ''' Comes out as 35, the loop bound for ConvertNetworkNameToInternalID; each of the three
        ''' network name tables holds 35 entries, one for each value from None (0) to TDPRNN_2 (34).
        ''' </summary>
        NumberOfDefinitions
    End Enum

    ''' <summary>
    ''' Values run from 0 to 5 and line up with ProcessingTypeEnumString by position;
    ''' NumberOfProcessingTypes (6) only bounds the scan and has no string of its own.
    ''' </summary>
    Public Enum ProcessingTypeEnum As Integer
        Unset = 0
        Function_Internal
        Function_Internal_Support
        Function_External_DLL
        Neural_Internal_CSWDLL
        Neural_External_CSWDLL
        NumberOfProcessingTypes
    End Enum

    ''' <summary>
    ''' Two states with None as the zero default; no converter or name table in this class covers
    ''' this enum.
    ''' </summary>
    Public Enum DesiredInputCharacteristicEnum As Integer
        None = 0
        WantSimilarRange
    End Enum

    ''' <summary>
    ''' No member is given a value, so NoSignRequirements is 0 and the rest count up from it; unlike
    ''' the other enums it has no count member and no name table, so it cannot be scanned the way
    ''' the converters scan the others.
    ''' </summary>
    Public Enum ValueSignRequirementEnum As Integer
        NoSignRequirements
        NoZeros
        NoNegatives
        NoNegativesOrZeros
        NeedZeros
        NeedNegatives
        NeedMean
        NeedStandardDeviation
        ExpRequired
        ExpRequiredAndNoZeros
    End Enum

    ''' <summary>
    ''' Each value is a position in both InternalProcessingEnumString arrays, e.g. AbsoluteValue is
    ''' 4 and Temporal_SimpleMovingAverage is 48; a member inserted here needs an entry at the same
    ''' position in each array, or every later name shifts onto the wrong function.
    ''' </summary>
    Public Enum InternalProcessingEnum As Integer
        None = 0
        NeuralPotential
        PartialModelCombiner
        Log
        AbsoluteValue
        Square
        SquareRoot
        Average
        Difference
        PercentDifference
        Minimum
        Maximum
        Reciprocal
        Sum
        Product
        Divide
        Ceiling
        Floor
        Round
        SingleRowStochastic
        InputProjection_PCA
        InputProjection_MDS
        InputProjection_KMean
        InputProjection_LLE
        InputProjection_SOM
        GreaterThanValue
        LessThanValue
        NearValue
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
        ''' Comes out as 64, one past SoftNearData (63); it bounds the
        ''' ConvertFunctionNameToInternalID scan and is never returned as a function.
        ''' </summary>
        NumberOfDefinitions
    End Enum

    ''' <summary>
    ''' Values 0 to 5 match InternalProductionProcessingEnumString by position, and
    ''' NumberOfDefinitions (6) bounds the production-name scan.
    ''' </summary>
    Public Enum InternalProductionProcessingEnum As Integer
        None = 0
        UnaryEncoding
        PartialModelCombiner
        Classification
        ResultOfChange
        ResultOfPercentChange
        NumberOfDefinitions
    End Enum

    ''======================================================================================================
    ''=== PUBLIC SHARED FUNCTIONS
    ''======================================================================================================

    Public Shared InternalNeuralNetworkEnum_BriefName() As String = {"ERROR", "FGam0", "FGam1", "FGam2", "FLag0", "FLag1", "FLag2", "FRNN1", "FRNN2", "FTDNN0", "FTDNN1", "FTDNN2", "GFF1", "GFF2", "GFRNN1", "GFRNN2", "GPRNN1", "GPRNN2", "LFRNN1", "LFRNN2", "LPRNN1", "LPRNN2", "LReg", "MLP1", "MLP2", "MOD1", "MOD2", "PNN", "PRNN1", "PRNN2", "SVM", "TDFRNN1", "TDFRNN2", "TDPRNN1", "TDPRNN2"}
    ''' <summary>
    ''' Indexed by InternalNeuralNetworkEnum value with the placeholder "ERROR" in slot 0;
    ''' ConvertNetworkNameToInternalID searches this table, so a name passed to it must be one of
    ''' these strings, not one of the short labels in the array above.
    ''' </summary>
    Public Shared InternalNeuralNetworkEnum_FileName() As String = {"ERROR", "FGamma_0", "FGamma_1", "FGamma_2", "FLaguarre_0", "FLaguarre_1", "FLaguarre_2", "FRNN_1", "FRNN_2", "FTDNN_0", "FTDNN_1", "FTDNN_2", "GFF_1", "GFF_2", "GFRNN_1", "GFRNN_2", "GPRNN_1", "GPRNN_2", "LFRNN_1", "LFRNN_2", "LPRNN_1", "LPRNN_2", "MLP_0", "MLP_1", "MLP_2", "MODULAR_1", "MODULAR_2", "PNN", "PRNN_1", "PRNN_2", "SVM", "TDFRNN_1", "TDFRNN_2", "TDPRNN_1", "TDPRNN_2"}
    ''' <summary>
    ''' Long display descriptions, indexed the same way with "(none)" in slot 0; the line
    ''' continuations form a single array literal, and no converter here searches it.
    ''' </summary>
    Public Shared InternalNeuralNetworkEnum_FullName() As String = {"(none)", _
                                                            "Focused Gamma Network (No Hidden Layers)", _
                                                            "Focused Gamma Network (1 Hidden Layer)", _
                                                            "Focused Gamma Network (2 Hidden Layers)", _
                                                            "Focused Laguarre Network (No Hidden Layers)", _
                                                            "Focused Laguarre Network (1 Hidden Layer)", _
                                                            "Focused Laguarre Network (2 Hidden Layers)", _
                                                            "Fully Recurrent Network (1 Hidden Layer)", _
                                                            "Fully Recurrent Network (2 Hidden Layers)", _
                                                            "Focused Time-Delay Network (No Hidden Layers)", _
                                                            "Focused Time-Delay Network (1 Hidden Layer)", _
                                                            "Focused Time-Delay Network (2 Hidden Layers)", _
                                                            "Generalized Feed-Forward Network (1 Hidden Layer)", _
                                                            "Generalized Feed-Forward Network (2 Hidden Layers)", _
                                                            "Gamma Fully Recurrent Network (1 Hidden Layer)", _
                                                            "Gamma Fully Recurrent Network (2 Hidden Layers)", _
                                                            "Gamma Partial Recurrent Network (1 Hidden Layer)", _
                                                            "Gamma Partial Recurrent Network (2 Hidden Layers)", _
                                                            "Laguarre Fully Recurrent Network (1 Hidden Layer)", _
                                                            "Laguarre Fully Recurrent Network (2 Hidden Layers)", _
                                                            "Laguarre Partial Recurrent Network (1 Hidden Layer)", _
                                                            "Laguarre Partial Recurrent Network (2 Hidden Layers)", _
                                                            "Linear/Logistic Regression", _
                                                            "Multi-layer Perceptron (1 Hidden Layer)", _
                                                            "Multi-layer Perceptron (2 Hidden Layers)", _
                                                            "Modular Network (1 Hidden Layer)", _
                                                            "Modular Network (2 Hidden Layers)", _
                                                            "Probabilistic Network", _
                                                            "Partial Recurrent Network (1 Hidden Layer)", _
                                                            "Partial Recurrent Network (2 Hidden Layers)", _
                                                            "Support Vector Machine", _
                                                            "Time-Delay Recurrent Network (1 Hidden Layer)", _
                                                            "Time-Delay Recurrent Network (2 Hidden Layers)", _
                                                            "Time-Delay Recurrent Network (1 Hidden Layer)", _
                                                            "Time-Delay Recurrent Network (2 Hidden Layers)"}

    ''' <summary>
    ''' Short labels indexed by InternalProcessingEnum value and searched by
    ''' ConvertFunctionNameToInternalID, so "Abs" resolves to AbsoluteValue and "SMA" to
    ''' Temporal_SimpleMovingAverage; because the scan stops at the first hit, a label repeated
    ''' further down could never be returned by name.
    ''' </summary>
    Public Shared InternalProcessingEnumString_BriefName() As String = {"(none)", _
                                                                        "Pot", _
                                                                        "Combiner", _
                                                                        "Log", _
                                                                        "Abs", _
                                                                        "Sqr", _
                                                                        "Sqrt", _
                                                                        "Avg", _
                                                                        "Diff", _
                                                                        "%Diff", _
                                                                        "Min", _
                                                                        "Max", _
                                                                        "Recip", _
                                                                        "Sum", _
                                                                        "Prod", _
                                                                        "Div", _
                                                                        "Ceil", _
                                                                        "Floor", _
                                                                        "Round", _
                                                                        "SStoch", _
                                                                        "PCA", _
                                                                        "MDS", _
                                                                        "KMean", _
                                                                        "LLE", _
                                                                        "SOM", _
                                                                        "GTVal", _
                                                                        "LTVal", _
                                                                        "NearVal", _
                                                                        "GTData", _
                                                                        "LTData", _
                                                                        "NearData", _
                                                                        "And", _
                                                                        "Or", _
                                                                        "XOr", _
                                                                        "SinH", _
                                                                        "CosH", _
                                                                        "TanH", _
                                                                        "CotH", _
                                                                        "SecH", _
                                                                        "CscH", _
                                                                        "DMon", _
                                                                        "DWeek", _
                                                                        "DYear", _
                                                                        "Month", _
                                                                        "Time", _
                                                                        "Lag", _
                                                                        "Ch", _
                                                                        "%Ch", _
                                                                        "SMA", _
                                                                        "High", _
                                                                        "Low", _
                                                                        "HighAgo", _
                                                                        "LowAgo", _
                                                                        "Var", _
                                                                        "StDev", _
                                                                        "StDevMean", _
                                                                        "LinReg", _
                                                                        "Cross", _
                                                                        "SGTVal", _
                                                                        "SLTVal", _
                                                                        "SNearVal", _
                                                                        "SGTData", _
                                                                        "SLTData", _
                                                                        "SNearData"}
    ''' <summary>
    ''' Descriptive names in the same order as the brief labels; the data comparisons drop the word
    ''' Value, so slot 28 reads "Greater Than" for GreaterThanData while slot 25 reads "Greater Than
    ''' Value"; no converter searches this table.
    ''' </summary>
    Public Shared InternalProcessingEnumString_FullName() As String = {"(none)", _
                                                                       "Potential", _
                                                                       "Partial Model Combiner", _
                                                                       "Log", _
                                                                       "Absolute Value", _
                                                                       "Square", _
                                                                       "Square Root", _
                                                                       "Average", _
                                                                       "Difference", _
                                                                       "Percent Difference", _
                                                                       "Minimum", _
                                                                       "Maximum", _
                                                                       "Reciprocal", _
                                                                       "Sum", _
                                                                       "Product", _
                                                                       "Divide", _
                                                                       "Ceiling", _
                                                                       "Floor", _
                                                                       "Round", _
                                                                       "Single-Row Stochastic", _
                                                                       "Input Projection: Principal Component Analysis", _
                                                                       "Input Projection: Multi-Dimensional Scaling", _
                                                                       "Input Projection: K-Mean Clustering", _
                                                                       "Input Projection: Locally Lineary Embedding", _
                                                                       "Input Projection: Self-Organizing Map", _
                                                                       "Greater Than Value", _
                                                                       "Less Than Value", _
                                                                       "Near Value", _
                                                                       "Greater Than", _
                                                                       "Less Than", _
                                                                       "Near", _
                                                                       "And", _
                                                                       "Or", _
                                                                       "XOr", _
                                                                       "Hyperbolic Sine", _
                                                                       "Hyperbolic Cosine", _
                                                                       "Hyperbolic Tangent", _
                                                                       "Hyperbolic Cotangent", _
                                                                       "Hyperbolic Secant", _
                                                                       "Hyperbolic Cosecant", _
                                                                       "Day of Month", _
                                                                       "Day of Week", _
                                                                       "Day of Year", _
                                                                       "Month", _
                                                                       "Time of Day", _
                                                                       "Temporal: Lag", _
                                                                       "Temporal: Change", _
                                                                       "Temporal: Percent Change", _
                                                                       "Temporal: Moving Average", _
                                                                       "Temporal: Highest", _
                                                                       "Temporal: Lowest", _
                                                                       "Temporal: Rows Since Highest", _
                                                                       "Temporal: Rows Since Lowest", _
                                                                       "Temporal: Variance", _
                                                                       "Temporal: Standard Deviation", _
                                                                       "Temporal: Standard Deviations From Mean", _
                                                                       "Temporal: Linear Regression", _
                                                                       "Temporal: Crossing", _
                                                                       "Soft Greater Than Value", _
                                                                       "Soft Less Than Value", _
                                                                       "Soft Near Value", _
                                                                       "Soft Greater Than", _
                                                                       "Soft Less Than", _
                                                                       "Soft Near"}

    ''' <summary>
    ''' Indexed by InternalProductionProcessingEnum value; the entries spell the member names
    ''' exactly, so ConvertProductionFunctionNameToInternalID accepts those names written in any
    ''' case.
    ''' </summary>
    Public Shared InternalProductionProcessingEnumString() As String = {"None", "UnaryEncoding", "PartialModelCombiner", "Classification", "ResultOfChange", "ResultOfPercentChange"}

    ''' <summary>
    ''' Indexed by ProcessingTypeEnum value; these display strings, not the member names, are what
    ''' ConvertProcessingNameToProcessingType accepts, so "Internal Function" maps to
    ''' Function_Internal while "Function_Internal" finds nothing and gives Unset.
    ''' </summary>
    Public Shared ProcessingTypeEnumString() As String = {"Unset", "Internal Function", "Support Function", "External Function", "Internal CSWDLL", "External CSWDLL"}

    ''' <summary>
    ''' Scans ProcessingTypeEnumString in order for the given label. For example "support function"
    ''' is compared with "unset", then "internal function", then matches "support function" at index
    ''' 2 and returns Function_Internal_Support; a name with no match returns Unset.
    ''' </summary>
    Public Shared Function ConvertProcessingNameToProcessingType(ByVal processingName As String) As ProcessingTypeEnum

        ' Starting at Unset means every exit that does not set a hit, whether through the Catch or
        ' a full scan, returns this value.
        Dim returnValue As ProcessingTypeEnum = ProcessingTypeEnum.Unset

        ' Any exception, such as the NullReferenceException from ToLower on a Nothing name, is
        ' caught and ignored, leaving Unset; a caller cannot tell a failed lookup from an
        ' unmatched one.
        Try
            Dim cL1 As ProcessingTypeEnum = ProcessingTypeEnum.Unset
            ' Do ... Loop While tests its bound only after each pass, so index 0 is always
            ' compared; matching "Unset" yields Unset, the same result as no match.
            Do
                ' Both sides are lowercased, so matching ignores case but still requires the same
                ' spacing and punctuation.
                If processingName.ToLower = ProcessingTypeEnumString(cL1).ToLower Then
                    returnValue = cL1
                    Exit Do
                End If
                ' Incrementing the enum variable steps the array index; the loop ends when it
                ' reaches NumberOfProcessingTypes, so slots 0 to 5 are each tried once at most.
                cL1 += 1
            Loop While cL1 < clsDPProcessingDefinition.ProcessingTypeEnum.NumberOfProcessingTypes
        Catch ex As Exception

        End Try
        Return returnValue

    End Function

    ''' <summary>
    ''' Looks a function up by its brief label, not its full name. "ABS" lowercases to "abs",
    ''' matches slot 4 and returns AbsoluteValue; the full name "Absolute Value" matches nothing and
    ''' returns None, as does a Nothing name, whose exception the empty Catch swallows.
    ''' </summary>
    Public Shared Function ConvertFunctionNameToInternalID(ByVal functionName As String) As InternalProcessingEnum

        Dim returnValue As InternalProcessingEnum = InternalProcessingEnum.None

        Try
            Dim cL1 As InternalProcessingEnum = InternalProcessingEnum.None
            Do
                ' Reads InternalProcessingEnumString_BriefName, so that table and the enum must
                ' stay aligned one to one up to NumberOfDefinitions; if the table were shorter
                ' than the count, the out-of-range index would be caught and the lookup would
                ' return None.
                If functionName.ToLower = InternalProcessingEnumString_BriefName(cL1).ToLower Then
                    returnValue = cL1
                    Exit Do
                End If
                cL1 += 1
            Loop While cL1 < clsDPProcessingDefinition.InternalProcessingEnum.NumberOfDefinitions
        Catch ex As Exception

        End Try
        Return returnValue

    End Function

    ''' <summary>
    ''' Resolves a network by the file-style names in InternalNeuralNetworkEnum_FileName. "mlp_1"
    ''' matches slot 23 and returns MLP_1; the scan covers slots 0 to 34, and an unmatched or
    ''' Nothing name returns None.
    ''' </summary>
    Public Shared Function ConvertNetworkNameToInternalID(ByVal networkName As String) As InternalNeuralNetworkEnum

        Dim returnValue As InternalNeuralNetworkEnum = InternalNeuralNetworkEnum.None

        Try
            Dim cL1 As InternalNeuralNetworkEnum = InternalNeuralNetworkEnum.None
            Do
                If networkName.ToLower = InternalNeuralNetworkEnum_FileName(cL1).ToLower Then
                    returnValue = cL1
                    Exit Do
                End If
                cL1 += 1
            Loop While cL1 < clsDPProcessingDefinition.InternalNeuralNetworkEnum.NumberOfDefinitions
        Catch ex As Exception

        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Searches the production-name table but is declared to return InternalProcessingEnum, so the
    ''' value handed back is the production enum's integer carried under the other enum's type.
    ''' </summary>
    Public Shared Function ConvertProductionFunctionNameToInternalID(ByVal functionName As String) As InternalProcessingEnum

        Dim returnValue As InternalProcessingEnum = InternalProcessingEnum.None

        Try
            ' The counter is typed as the production enum, so the loop bound is that enum's
            ' NumberOfDefinitions (6) rather than the internal-processing count of 64.
            Dim cL1 As InternalProductionProcessingEnum = InternalProductionProcessingEnum.None
            Do
                If functionName.ToLower = InternalProductionProcessingEnumString(cL1).ToLower Then
                    ' CType keeps the integer unchanged: "ResultOfChange" matches slot 4 and 4 is
                    ' returned, which has to be read as
                    ' InternalProductionProcessingEnum.ResultOfChange, not by the name
                    ' InternalProcessingEnum gives to 4.
                    returnValue = CType(cL1, InternalProcessingEnum)
                    Exit Do
                End If
                cL1 += 1
            Loop While cL1 < clsDPProcessingDefinition.InternalProductionProcessingEnum.NumberOfDefinitions
        Catch ex As Exception

        End Try

        ' Returns None (0) when no name matched or an exception was swallowed.
        Return returnValue
    End Function

    ''======================================================================================================
    ''=== PUBLIC CONSTRUCTORS/DESTRUCTORS
    ''======================================================================================================

#Region "Construct / Destruct"

    ''' <summary>
    ''' Empty constructor; with no instance state there is nothing to set up, and every lookup goes
    ''' through the Shared members without needing an instance.
    ''' </summary>
    Sub New()

    End Sub

#End Region

End Class
