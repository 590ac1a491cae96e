' Keeps the settings and computed statistics for one column of a project data table, stored as one
' row of the ProjectColumns table through the inherited storage routines. A column is built from a
' database row, copied from an imported column (which may split a combined input/desired column or
' append an encoding suffix), or made from a name and type. UpdateStatistics runs aggregate
' queries for nulls, distinct values, mean, SD, range and outliers, and on a first fill it chooses
' usage and encoding. It then calls UpdateStatistics_AddDistributionCounts, which replaces the
' distribution rows for one allocation set. Shared helpers build grid combo columns, convert type
' names and compose SQL queries.
Option Explicit On

''' --------------------------------------------------------------------------------
''' <summary>
''' Contains the metadata about a column in a project data table.
''' </summary>
''' --------------------------------------------------------------------------------
Friend Class clsDPProjectColumn
    Inherits clsDPObject
#Region "Class Variables"
    ' Object Class Names
    Public Const Object_ClassNameConst As String = "clsDPProjectColumn"
    Public Const Object_ClassFriendlyNameConst As String = "Project Column"

    ' Storage Table Name
    Public Const Storage_TableNameConst As String = "ProjectColumns"

    ' Values used for unary encoding
    Public Const UNIQUEVALUES_FOR_UNARYENCODING_DEFAULT As Integer = 10
    ''' <summary>
    ''' A unary-encoded column with more than this many distinct values loses its encoding in
    ''' UpdateStatistics_AddDistributionCounts, and a String column above it is set to Ignored there
    ''' and in UpdateStatistics. The default of 10 above is the cut-off at or below which
    ''' UpdateStatistics encodes a non-Boolean, non-date column on its first fill.
    ''' </summary>
    Public Const UNIQUEVALUES_FOR_UNARYENCODING_MAXIMUM As Integer = 100

    ' Constant for restricting the standard deviation of the data
    Public Const DISTRIBUTION_STANDARDDEVIATION_MAXIMUM As Double = 5.0#
    ''' <summary>
    ''' With a maximum of 5 and a step of 0.5, the span from −5 to +5 deviations splits into 20
    ''' bins. The two open tails bring this to the 22 distribution rows written by
    ''' UpdateStatistics_AddDistributionCounts and the keys "0" to "21" returned by
    ''' ValueStratificationKey.
    ''' </summary>
    Public Const DISTRIBUTION_STANDARDDEVIATION_STEP As Double = 0.5

    ' Constant for restricting the frequency of missing values
    Public Const MISSINGVLAUES_MAXIMUMPERCENT As Double = 0.1

#Region "Enumerations"

    ''' <summary>
    ''' Clear resets a column to RemoveRow, and the integer value is what the
    ''' MissingValueProcessingType column stores.
    ''' </summary>
    Public Enum MissingValueProcessingTypeEnum As Integer
        Ignore = 0 ' Note that this value is used as an array index. Do not change value.
        RemoveRow = 1 ' Note that this value is used as an array index. Do not change value.
        SetToMean = 2 ' Note that this value is used as an array index. Do not change value.
    End Enum
    ''' <summary>
    ''' Read by enum value, so SetToMean (2) gives "Set To Mean". A new enum member needs an entry
    ''' at the same index.
    ''' </summary>
    Public Shared MissingValueProcessingTypeEnumString() As String = {"Ignore", "Remove Row", "Set To Mean"}

    ''' <summary>
    ''' Clear resets a column to ClipToThreshold. The thresholds that go with it are the ones
    ''' UpdateStatistics computes from the mean and the deviation count.
    ''' </summary>
    Public Enum OutlierProcessingTypeEnum As Integer
        Ignore = 0 ' Note that this value is used as an array index. Do not change value.
        RemoveRow = 1 ' Note that this value is used as an array index. Do not change value.
        ClipToThreshold = 2 ' Note that this value is used as an array index. Do not change value.
    End Enum
    ''' <summary>
    ''' Indexed by OutlierProcessingTypeEnum, so ClipToThreshold (2) gives "Clip to Threshold".
    ''' ComboColumnForOutlierProcessingType reads its labels this way.
    ''' </summary>
    Public Shared OutlierProcessingTypeEnumString() As String = {"Ignore", "Remove Row", "Clip to Threshold"}

    ''' <summary>
    ''' Members take the implicit values 0 to 4. They are stored as integers in the Usage column and
    ''' used as indexes into UsageTypeEnumString, so reordering them changes the meaning of stored
    ''' rows and labels.
    ''' </summary>
    Public Enum UsageTypeEnum As Integer
        Unset
        Ignored
        Input
        Desired
        InputAndOffsetDesired
    End Enum
    ''' <summary>
    ''' Indexed by UsageTypeEnum, so InputAndOffsetDesired (4) is shown as "Desired/Input".
    ''' </summary>
    Public Shared UsageTypeEnumString() As String = {"Unset", "Ignored", "Input", "Desired", "Desired/Input"}

    ''' <summary>
    ''' Stored as an integer in the ValueType column. NumberOfValueTypes comes out as 8, one past
    ''' the last real type, which matches the eight entries in each array below.
    ''' </summary>
    Public Enum ValueTypeEnum As Integer
        Unknown = 0

        ' Values that are currently being used
        BooleanValues = 1
        IntegerValues = 2
        DoubleValues = 3
        DateValues = 4
        StringValues = 5

        ' Values to be used if number representation is provided
        AllowAnyNumericValues = 6
        AllowAnyNumericRepresentations = 7

        ' Must always be the last value
        NumberOfValueTypes
    End Enum
    ' Note that these must match the values in prior to NumericRepresentations are added
    Public Shared ValueTypeEnumStringForGrid() As String = {"Unknown", "Boolean", "Integer", "Double", "Date", "String", "Any Number", "Any Non-String"}
    ''' <summary>
    ''' Parallel by index to the grid labels but worded differently for several types.
    ''' ConvertValueNameToValueType compares only against the grid labels, so these labels are not
    ''' recognised there.
    ''' </summary>
    Public Shared ValueTypeEnumStringForImportSample() As String = {"Unknown", "Boolean", "Integer", "Double", "Date-Converted", "String", "Any-Number", "Any-Nonstring"}
    ''' <summary>
    ''' Maps each ValueTypeEnum index to a database column type, for example DoubleValues (3) to
    ''' type_float and StringValues (5) to type_nvarchar. Unknown and both Allow... entries map to
    ''' type_unknown.
    ''' </summary>
    Public Shared ValueTypeEnumToColumnDataTypeEnum() As clsDPDatabaseAccess.ColumnDataTypeEnum = { _
            clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown, _
            clsDPDatabaseAccess.ColumnDataTypeEnum.type_bit, _
            clsDPDatabaseAccess.ColumnDataTypeEnum.type_int, _
            clsDPDatabaseAccess.ColumnDataTypeEnum.type_float, _
            clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime, _
            clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar, _
            clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown, _
            clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown}

#End Region ' Enumerations

#Region "Member Variables"

    ''' <summary>
    ''' This is the name used in the SQL clauses run against the project data table. For encoded
    ''' copies it carries the "_" suffix built from the encoding value, which DisplayName turns back
    ''' into "=value".
    ''' </summary>
    Protected m_Name As String
    ' ... Object IDs
    Protected m_ProjectDataTableID As Integer

    ' ... Values
    Protected m_Usage As UsageTypeEnum
    ''' <summary>
    ''' Decides which statistics are queried and how distributions are built. Only DoubleValues and
    ''' IntegerValues get mean, SD, range, threshold and outlier work.
    ''' </summary>
    Protected m_ValueType As ValueTypeEnum

    ' ... Unary encoding values
    Protected m_UnaryEncoded As Boolean
    ''' <summary>
    ''' ID of the column this one was copied from, set by the copy constructor. It stays zero for
    ''' columns built from a name and type, and Clear resets it to zero.
    ''' </summary>
    Protected m_RawProjectColumnID As Integer
    ''' <summary>
    ''' The source value this encoded column stands for. Older rows may hold two values joined by
    ''' "|", and UnaryEncodingSourceValue returns the part before the bar by default.
    ''' </summary>
    Protected m_UnaryEncodingSourceValue As String

    ' ... Data cleaning
    Protected m_MissingValueProcessingType As MissingValueProcessingTypeEnum

    ' ... ... Outlier values
    Protected m_OutlierProcessingType As OutlierProcessingTypeEnum
    ''' <summary>
    ''' Number of standard deviations either side of the mean used for the outlier thresholds. While
    ''' it is zero, UpdateStatistics leaves the thresholds as they are.
    ''' </summary>
    Protected m_OutlierProcessingDeviations As Double
    ''' <summary>
    ''' UpdateCleaningSettings and UpdateStatistics overwrite m_OutlierProcessingDeviations only
    ''' while this flag is True, so a manually set count survives both.
    ''' </summary>
    Protected m_OutlierSetDeviationsToDefault As Boolean ' If true, then the deviations follow the global default
    ''' <summary>
    ''' The thresholds hold mean − deviations × SD and mean + deviations × SD. For example, a mean
    ''' of 50, an SD of 4 and 3 deviations give 38 and 62.
    ''' </summary>
    Protected m_OutlierMinimumThreshold As Double
    Protected m_OutlierMaximumThreshold As Double

    ' ... Values
    Protected m_Statistics_Average As Double
    Protected m_Statistics_StandardDeviation As Double
    ''' <summary>
    ''' A distinct-value count of zero is read as "never filled". UpdateStatistics and
    ''' UpdateStatistics_InitialValueClauses then run the initial queries, and Clear sets it back to
    ''' zero so the next update starts over.
    ''' </summary>
    Protected m_Statistics_UniqueValueCount As Long
    Protected m_Statistics_NullCount As Long
    ''' <summary>
    ''' Counts of rows on the low and high side of the thresholds, taken from the outlier query in
    ''' UpdateStatistics.
    ''' </summary>
    Protected m_Statistics_OutliersLow As Long
    Protected m_Statistics_OutliersHigh As Long
    ''' <summary>
    ''' Minimum and maximum are set only for numeric columns on a first fill; every other path
    ''' leaves them unchanged.
    ''' </summary>
    Protected m_Statistics_Minimum As Double
    Protected m_Statistics_Maximum As Double

#End Region ' Member Variables
#End Region

#Region "Construction/Destruction"

    ''' <summary>
    ''' Builds an empty object without reading or writing the database. Like every constructor here,
    ''' it passes False to the base constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)
    End Sub

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Create from a data wrapper.
    ''' </summary>
    ''' <param name="dataWrapper">  The data wrapper. </param>
    ''' ---------------------------------------------------------------------------
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)

        ' Storage_Reload is inherited; Storage_Reload_ClassSpecific below reads this class's own
        ' columns from the wrapper's current row.
        Storage_Reload(dataWrapper, "")
    End Sub

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Initializes a new clsDPProjectColumn from the import column.
    ''' </summary>
    ''' <param name="projectDataTableID">       Identifier for the project data table. </param>
    ''' <param name="sourceColumn">             Source column. </param>
    ''' <param name="unaryEncodingValue">       (Optional)&lt;default=""&gt; The unary encoding value to the column. </param>
    ''' <param name="includeEncodingValueInName">
    '''     (Optional)&lt;default=true&gt; true to include the unary encoding value in the name. </param>
    ''' <param name="forOffsetDesiredSplit">    (Optional)&lt;default=false&gt; true if call is for splitting a combined input/desired column. </param>
    ''' <param name="offsetDesiredColumnSuffix"></param>
    ''' <param name="connection">               (Optional)&lt;default=Nothing&gt; Reference to the database connection. </param>
    ''' ---------------------------------------------------------------------------
    Public Sub New(
            ByVal projectDataTableID As Integer,
            ByVal sourceColumn As clsDPProjectColumn,
            ByVal predictionType As clsDPProject.PredictionTypeEnum,
            Optional ByVal unaryEncodingValue As String = "",
            Optional ByVal includeEncodingValueInName As Boolean = True,
            Optional ByVal forOffsetDesiredSplit As Boolean = False,
            Optional ByVal offsetDesiredColumnSuffix As String = "",
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing,
            Optional ByVal forOffsetDesiredSource As Boolean = False)
        MyBase.New(False)

        ' The table ID and name are taken before the usage and type rules below; the name may then
        ' gain an encoding suffix and an offset suffix.
        m_ProjectDataTableID = projectDataTableID
        m_Name = sourceColumn.Name
        ' Usage is settled first because the value-type choice below tests the new m_Usage. An
        ' InputAndOffsetDesired source becomes Desired when splitting and Input otherwise. A
        ' Desired source flagged as the offset-desired source becomes Ignored, and any other
        ' source keeps its usage.
        If sourceColumn.Usage = UsageTypeEnum.InputAndOffsetDesired Then
            ' Note:
            ' If the input/desired is being separated, then the imported input/desired column becomes the desired while
            ' the imported tmestamp desired column becomes encoded as an input
            ' If the input/desired is not being separated, then it stays an input/desired column
            If forOffsetDesiredSplit Then
                ' The desired
                m_Usage = UsageTypeEnum.Desired
            Else
                m_Usage = UsageTypeEnum.Input
            End If
        Else
            If sourceColumn.Usage = UsageTypeEnum.Desired AndAlso forOffsetDesiredSource <> False Then
                ' If the source column is one that is being combined with an offset timestamp, then it needs to be 
                ' ignored since the new combined column will serve as the desired.
                m_Usage = UsageTypeEnum.Ignored
            Else
                m_Usage = sourceColumn.Usage
            End If
        End If
        m_UnaryEncoded = sourceColumn.UnaryEncoded
        m_MissingValueProcessingType = sourceColumn.MissingValueProcessingType
        ' Links the copy back to the imported column, so QueryStringForRawProjectColumnID can find
        ' every copy made from one source.
        m_RawProjectColumnID = CInt(sourceColumn.ID)

        ' An encoded copy stands for one source value and becomes a Boolean column. A source named
        ' Color with value Red gives Color_Red when CleanObjectName returns Red unchanged. The
        ' suffix is read through the property, so a legacy "a|b" value contributes only "a".
        If m_UnaryEncoded Then
            m_UnaryEncodingSourceValue = unaryEncodingValue
            If includeEncodingValueInName Then
                m_Name &= "_" & clsDPDatabaseAccess.CleanObjectName(UnaryEncodingSourceValue, True)
            End If
            m_ValueType = ValueTypeEnum.BooleanValues
        ElseIf m_Usage = UsageTypeEnum.Desired _
                AndAlso predictionType = clsDPProject.PredictionTypeEnum.PercentChangeInValue Then

            ' A desired column under a percent-change prediction is stored as Double whatever the
            ' source type. Because the test uses the mapped usage, a split InputAndOffsetDesired
            ' source that became Desired is also stored as Double.
            m_ValueType = ValueTypeEnum.DoubleValues
        Else
            m_ValueType = sourceColumn.ValueType
        End If

        ' Hanlde the new timestamp offset column being encoded as a data input
        If forOffsetDesiredSplit Then
            ' Only the split copy that is not the offset-desired source gets the suffix. It is
            ' appended after any encoding suffix, so a copy named Sales with suffix _Offset
            ' becomes Sales_Offset.
            If Not forOffsetDesiredSource Then
                m_Name &= offsetDesiredColumnSuffix
            End If
        End If

        ' Add to database and list
        Storage_Add(connection, "")
    End Sub

    ''' <summary>
    ''' Creates and stores a column from an explicit name, type and usage. Its statistics stay zero
    ''' until UpdateStatistics fills them, so the first update applies the first-fill rules.
    ''' </summary>
    Public Sub New(
            ByVal projectDataTableID As Integer,
            ByVal columnName As String,
            ByVal valueType As ValueTypeEnum,
            ByVal columnUsage As UsageTypeEnum,
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        ' Initialize
        m_ProjectDataTableID = projectDataTableID
        m_Name = columnName
        m_ValueType = valueType
        m_Usage = columnUsage
        ' String columns start out encoded and every other type does not. UpdateStatistics may
        ' still switch encoding on for a column with few distinct values.
        If m_ValueType = ValueTypeEnum.StringValues Then
            m_UnaryEncoded = True
        Else
            m_UnaryEncoded = False
        End If

        ' Insert into database and add to RAM cache
        Storage_Add(connection, "")
    End Sub

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Clear the object as much as possible, including database reference (so that the
    ''' object is not accidentally linked to an incorrect database record).
    ''' </summary>
    ''' ---------------------------------------------------------------------------
    Public Overrides Function Clear() As Boolean
        Dim success As Boolean

        ' Reset variables
        success = MyBase.Clear_Object()

        ' Name, table ID, usage and type are emptied along with the database reference reset by
        ' Clear_Object, so a cleared object no longer describes any stored column.
        m_Name = ""

        m_ProjectDataTableID = 0
        m_Usage = UsageTypeEnum.Unset
        m_ValueType = ValueTypeEnum.Unknown
        m_UnaryEncoded = False

        ' ... Data cleaning
        m_MissingValueProcessingType = MissingValueProcessingTypeEnum.RemoveRow
        ' Outliers default to clipping, with the deviation count taken from the global default.
        ' Because the count is zero here, the thresholds stay zero until UpdateStatistics is given
        ' a positive default.
        m_OutlierProcessingType = OutlierProcessingTypeEnum.ClipToThreshold
        m_OutlierProcessingDeviations = 0
        m_OutlierSetDeviationsToDefault = True
        m_OutlierMaximumThreshold = 0
        m_OutlierMinimumThreshold = 0

        m_Statistics_Average = 0.0F
        m_Statistics_StandardDeviation = 0.0F
        ' Zero here marks the column as never filled. The next UpdateStatistics therefore reruns
        ' the initial queries and the automatic usage and encoding choices.
        m_Statistics_UniqueValueCount = 0
        m_Statistics_NullCount = 0
        m_Statistics_OutliersHigh = 0
        m_Statistics_OutliersLow = 0
        m_Statistics_Minimum = 0
        m_Statistics_Maximum = 0

        m_RawProjectColumnID = 0
        m_UnaryEncodingSourceValue = ""

        Clear = success
        Exit Function
    End Function

#End Region ' Construction/Destruction

#Region "Object Properties"

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Object_ClassID = ObjectClassIDEnum.ProjectColumn
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
        Get
            Object_ClassFriendlyName = Object_ClassFriendlyNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassName() As String
        Get
            Object_ClassName = Object_ClassNameConst
        End Get
    End Property

    ''' <summary>
    ''' Returns the bare column name, prefixed with "Column: " only when includeTypeForEmail is set;
    ''' Price becomes "Column: Price".
    ''' </summary>
    Public Overrides ReadOnly Property Object_MessageSourceText(
            Optional ByVal useShortName As Boolean = False,
            Optional ByVal includeTypeForEmail As Boolean = False,
            Optional ByVal includeParents As Boolean = False) As String
        Get
            Dim msgText As String

            msgText = m_Name

            If includeTypeForEmail Then
                msgText = "Column: " & msgText
            End If

            Object_MessageSourceText = msgText
        End Get
    End Property

    ''' <summary>
    ''' Gives, for example, "Column ID#12 - Price", or just "Column ID#12" when the name is empty.
    ''' </summary>
    Public Overrides ReadOnly Property ReportString() As String
        Get
            Dim str As String

            str = "Column ID#" & CStr(m_ID)

            If m_Name <> "" Then
                str &= " - " & m_Name
            End If

            Return str
        End Get
    End Property

#End Region ' Object Properties

#Region "Properties"
    ' ReadOnly is used to prevent accidentally setting variable.

    Public ReadOnly Property DisplayName As String
        Get
            Dim replaceValue As String

            DisplayName = m_Name
            ' Reverses the suffix the copy constructor appends. The same CleanObjectName call
            ' rebuilds "_" plus the cleaned value, and that text is replaced by "=" plus the raw
            ' value, so Color_Red reads Color=Red. Names without an encoding value, or without the
            ' suffix, come back unchanged.
            If m_UnaryEncoded Then
                If m_UnaryEncodingSourceValue <> "" Then
                    replaceValue = "_" & clsDPDatabaseAccess.CleanObjectName(Me.UnaryEncodingSourceValue, True)
                    DisplayName = DisplayName.Replace(replaceValue, "=" & Me.UnaryEncodingSourceValue)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property IsDateData As Boolean
        Get
            IsDateData = (m_ValueType = ValueTypeEnum.DateValues)
        End Get
    End Property

    ''' <summary>
    ''' Anything not included counts as ignored, so a column whose usage is still Unset is reported
    ''' as ignored.
    ''' </summary>
    Public ReadOnly Property IsIgnored As Boolean
        Get
            IsIgnored = Not IsIncluded
        End Get
    End Property

    Public ReadOnly Property IsIncluded As Boolean
        Get
            IsIncluded = ((m_Usage = UsageTypeEnum.Input) OrElse
                    (m_Usage = UsageTypeEnum.Desired) OrElse
                    (m_Usage = UsageTypeEnum.InputAndOffsetDesired))
        End Get
    End Property

    ''' <summary>
    ''' Only Double and Integer columns count. Boolean, Date, String, Unknown and the two Allow...
    ''' types do not.
    ''' </summary>
    Public ReadOnly Property IsNumericColumn As Boolean
        Get
            IsNumericColumn = ((m_ValueType = ValueTypeEnum.DoubleValues) OrElse (m_ValueType = ValueTypeEnum.IntegerValues))
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Name = m_Name
        End Get
    End Property

    Public ReadOnly Property MissingValueProcessingType As MissingValueProcessingTypeEnum
        Get
            MissingValueProcessingType = m_MissingValueProcessingType
        End Get
    End Property

    Public ReadOnly Property OutlierMaximumThreshold As Double
        Get
            OutlierMaximumThreshold = m_OutlierMaximumThreshold
        End Get
    End Property

    Public ReadOnly Property OutlierMinimumThreshold As Double
        Get
            OutlierMinimumThreshold = m_OutlierMinimumThreshold
        End Get
    End Property

    Public ReadOnly Property OutlierProcessingType As OutlierProcessingTypeEnum
        Get
            OutlierProcessingType = m_OutlierProcessingType
        End Get
    End Property

    Public ReadOnly Property ProjectDataTableID As Long
        Get
            ProjectDataTableID = m_ProjectDataTableID
        End Get
    End Property

    Public ReadOnly Property RawProjectColumnID As Long
        Get
            RawProjectColumnID = m_RawProjectColumnID
        End Get
    End Property

    Public ReadOnly Property Statistics_Average As Double
        Get
            Statistics_Average = m_Statistics_Average
        End Get
    End Property

    ''' <summary>
    ''' The stored Long count is narrowed with CInt, which raises an OverflowException above
    ''' Integer.MaxValue. The same holds for the other count properties below.
    ''' </summary>
    Public ReadOnly Property Statistics_NullCount As Integer
        Get
            Statistics_NullCount = CInt(m_Statistics_NullCount)
        End Get
    End Property

    Public ReadOnly Property Statistics_OutliersHigh As Integer
        Get
            Statistics_OutliersHigh = CInt(m_Statistics_OutliersHigh)
        End Get
    End Property

    Public ReadOnly Property Statistics_OutliersLow As Integer
        Get
            Statistics_OutliersLow = CInt(m_Statistics_OutliersLow)
        End Get
    End Property

    Public ReadOnly Property Statistics_StandardDeviation As Double
        Get
            Statistics_StandardDeviation = m_Statistics_StandardDeviation
        End Get
    End Property

    Public ReadOnly Property Statistics_UniqueValueCount As Integer
        Get
            Statistics_UniqueValueCount = CInt(m_Statistics_UniqueValueCount)
        End Get
    End Property

    Public ReadOnly Property UnaryEncoded As Boolean
        Get
            UnaryEncoded = m_UnaryEncoded
        End Get
    End Property

    Public ReadOnly Property UnaryEncodingSourceValue(Optional returnTrueOnly As Boolean = True) As String
        Get
            ' In old versions, the field had both values separated by a "|" character
            ' Now, unary encoding is triggered by the data type
            UnaryEncodingSourceValue = m_UnaryEncodingSourceValue
            If returnTrueOnly Then
                Dim lngIndex As Integer

                ' With returnTrueOnly set, only the text before the first "|" is returned, so
                ' "Red|Blue" gives "Red". A bar at position 0 or no bar at all returns the whole
                ' stored value, and passing False always returns it whole.
                lngIndex = m_UnaryEncodingSourceValue.IndexOf("|")
                If lngIndex > 0 Then
                    UnaryEncodingSourceValue = m_UnaryEncodingSourceValue.Substring(0, lngIndex)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property Usage As UsageTypeEnum
        Get
            Usage = m_Usage
        End Get
    End Property

    ''' <summary>
    ''' The same usage returns True without calling HandleChange. A different usage is stored,
    ''' HandleChange is called with no connection, and its result is returned.
    ''' </summary>
    Public Function SetUsage(ByVal value As UsageTypeEnum) As Boolean
        Dim success As Boolean

        success = True
        If value <> m_Usage Then
            m_Usage = value
            success = HandleChange(Nothing)
        End If

        SetUsage = success
    End Function

    Public ReadOnly Property ValueType As ValueTypeEnum
        Get
            ValueType = m_ValueType
        End Get
    End Property


    ''' <summary> Handles if the unary encoding of  a column and handles the number of stratifications accordingly. </summary>
    ''' <remarks> 
    ''' Calling case:
    '''   1 = Method is being called from object.
    '''   2 = Method is being called from collection.
    ''' </remarks>
    ''' ---------------------------------------------------------------------------------------------------------------
    Public Function HandleUnaryEncodingChanged(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean
        Dim tableName As String

        success = True

        ' Resolves the physical table name from the table ID, then rebuilds the distribution rows
        ' for the All allocation set over the default row range. Boolean columns get False/True
        ' rows, encoded columns one row per distinct value, and other numeric columns the
        ' deviation ranges.
        tableName = Database_ProjectDataTableNameForID(m_ProjectDataTableID, connection)
        ' Update the statistics so that the number of unique values is closer to the target value.
        success = UpdateStatistics_AddDistributionCounts(tableName, clsDPDataAllocation.DataAllocationSetEnum.All, connection)
        If Not success Then
            success = False
            GoTo Function_Cleanup
        End If

Function_Cleanup:
        HandleUnaryEncodingChanged = success
        Exit Function
    End Function

    ''' <summary>The stratification step for the specified value.  </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' For Boolean and String (unary encoded) columns, the value itself is returned.
    ''' For numeric columns, the value's step is returned
    '''   The step is determined from the global distribution.  All steps are in terms of standard deviations from the mean
    ''' </remarks>
    ''' ---------------------------------------------------------------------------------------------------------------
    Public Function ValueStratificationKey(value As Object) As String
        Dim matchFound As Boolean
        Dim minimumValue As Double
        Dim maximumValue As Double
        Dim previousStratificationStepNumber As Double
        Dim searchStratificationStepNumber As Double
        Dim overallStratificationStepNumber As Integer

        ' The order of tests matters. An encoded column returns the value's own text even when its
        ' type is Boolean, as copies made by the copy constructor are; a Boolean column that is
        ' not encoded gives "T" or "F".
        If UnaryEncoded Then
            ValueStratificationKey = CStr(value)
        ElseIf ValueType = ValueTypeEnum.BooleanValues Then
            If CBool(value) Then
                ValueStratificationKey = "T"
            Else
                ValueStratificationKey = "F"
            End If
        ElseIf ValueType = ValueTypeEnum.DoubleValues OrElse ValueType = ValueTypeEnum.IntegerValues Then
            ' Get the step number for the low end of the range
            ' - Loop through the steps to find the range that the value applies to
            ' - Assume that it is in the first/lowest step
            previousStratificationStepNumber = -1 * DISTRIBUTION_STANDARDDEVIATION_MAXIMUM
            searchStratificationStepNumber = 0
            ' Walks the same break points as UpdateStatistics_AddDistributionCounts: the mean plus
            ' multiples of 0.5 SD from −5 to +5. Key "0" is below mean − 5 SD, keys 1 to 20 are
            ' the inner bins, and "21" lies beyond the last bin.
            minimumValue = m_Statistics_Average + (previousStratificationStepNumber * m_Statistics_StandardDeviation)
            maximumValue = 0
            overallStratificationStepNumber = 0
            matchFound = False

            ' Value cases:
            If value < minimumValue Then
                ' Value is lower than the first value
                matchFound = True
            Else
                ' With mean 10 and SD 2, step k of the loop covers k − 1 to k, so 10.5 matches at
                ' k = 11 and returns "11". On a tie the sign rule below decides: 8, the top of the
                ' −1 SD bin, returns "8", while 10, the top of the bin ending at the mean, moves
                ' up and returns "11".
                For searchStratificationStepNumber = -1 * DISTRIBUTION_STANDARDDEVIATION_MAXIMUM + DISTRIBUTION_STANDARDDEVIATION_STEP To DISTRIBUTION_STANDARDDEVIATION_MAXIMUM Step DISTRIBUTION_STANDARDDEVIATION_STEP
                    ' Increment the step number counter
                    overallStratificationStepNumber += 1

                    ' Calculate the breaking value for the step
                    ' - Since the step is going to serve as the FK, use the same break points for all allocation sets
                    maximumValue = m_Statistics_Average + (searchStratificationStepNumber * m_Statistics_StandardDeviation)

                    ' Check the value against the range
                    If (value >= minimumValue) AndAlso (value <= maximumValue) Then
                        ' If the value equals the lower bound of a negative step or the upper bound of a non-negative
                        ' step, then it *could* belong in this step or the neighbouring step.  Ignore this step and 
                        ' handle it in the step that follows
                        If Not (((value = minimumValue) AndAlso (previousStratificationStepNumber < 0)) OrElse
                                ((value = maximumValue) AndAlso (searchStratificationStepNumber >= 0))) Then
                            ' We found the matching range.  Get out of the loop.
                            matchFound = True
                            Exit For
                        End If
                    End If

                    ' Increment past the end of this range
                    minimumValue = maximumValue
                    ' The upper bound and its deviation become the lower bound and previous
                    ' deviation of the next step. The tie rule depends on this carried-over sign.
                    previousStratificationStepNumber = searchStratificationStepNumber
                Next searchStratificationStepNumber

                ' If we made it through the loop without a match, then we are in the over-the-top
                ' category, which is the next step beyond the last search step.
                If Not matchFound Then
                    ' A value above mean + 5 SD ends here with 20 increments from the loop plus
                    ' this one, giving key "21".
                    overallStratificationStepNumber += 1
                End If
            End If

            ValueStratificationKey = overallStratificationStepNumber.ToString()
        Else
            ' Any other type, such as Date, a String that is not encoded, or Unknown, has no
            ' stratification and gets an empty key.
            ValueStratificationKey = ""
        End If

    End Function



    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Update the cleaning settings and statistics.
    ''' If cleaning settings need to be changed, then flags should be set before
    ''' calling this function in order to prevent unecessary statistics
    ''' updates.
    ''' </summary>
    ''' <param name="nullProcessing"> . </param>
    ''' <param name="outlierProcessing"></param>
    ''' <param name="defaultDeviations"></param>
    ''' <returns>   True if success, false if not. </returns>
    ''' ---------------------------------------------------------------------------
    Public Function UpdateCleaningSettings(
            ByVal nullProcessing As MissingValueProcessingTypeEnum,
            ByVal outlierProcessing As OutlierProcessingTypeEnum,
            ByVal defaultDeviations As Double,
            Optional ByRef statisticsNeedUpdating As Boolean = False) As Boolean
        Dim success As Boolean
        Dim cleaningSettingsNeedUpdating As Boolean

        success = True
        cleaningSettingsNeedUpdating = True

        If m_MissingValueProcessingType <> nullProcessing Then
            m_MissingValueProcessingType = nullProcessing
            cleaningSettingsNeedUpdating = True
        End If

        If m_OutlierProcessingType <> outlierProcessing Then
            m_OutlierProcessingType = outlierProcessing
            cleaningSettingsNeedUpdating = True
        End If

        ' Only columns that follow the global default take the new deviation count. A numeric
        ' column whose count changes sets the caller's ByRef statisticsNeedUpdating, since its
        ' thresholds and outlier counts depend on the count. Non-numeric columns leave that flag
        ' untouched, and it is never reset to False here.
        If m_OutlierSetDeviationsToDefault Then
            If m_OutlierProcessingDeviations <> defaultDeviations Then
                m_OutlierProcessingDeviations = defaultDeviations
                cleaningSettingsNeedUpdating = True
                If m_ValueType = ValueTypeEnum.DoubleValues OrElse
                        m_ValueType = ValueTypeEnum.IntegerValues Then
                    statisticsNeedUpdating = True
                End If
            End If
        End If

        If cleaningSettingsNeedUpdating Then
            ' The result of HandleChange, called with no connection, becomes the return value.
            success = HandleChange(Nothing)
        End If

        UpdateCleaningSettings = success
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Update the statistics.
    ''' </summary>
    ''' <param name="columnNumber">                     Number used for the column's index. </param>
    ''' <param name="defaultDeviations">                (Optional)&lt;default=0&gt; The default deviations. </param>
    ''' <param name="connection">                       (Optional)&lt;default=Nothing&gt; Reference to the database connection. </param>
    ''' <param name="distributionDataSet">              (Optional) The data allocation set for the distributions. </param>
    ''' <param name="firstDistributionRow">             (Optional)&lt;default=1&gt; The first distribution row. </param>
    ''' <param name="lastDistributionRow">              (Optional)&lt;default=0&gt; The last distribution row. </param>
    ''' <param name="threadController">                 (Optional)&lt;default=Nothing&gt; The thread controller. </param>
    ''' <param name="numberOfRows">                     (Optional)&lt;default=0&gt; The number of rows in the table. </param>
    ''' <returns>   True if success, false if not. </returns>
    ''' ---------------------------------------------------------------------------
    Public Function UpdateStatistics(
            ByVal columnNumber As Integer,
            Optional ByVal defaultDeviations As Double = 0.0#,
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing,
            Optional ByVal distributionDataSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.All,
            Optional ByVal firstDistributionRow As Integer = 1,
            Optional ByVal lastDistributionRow As Integer = 0,
            Optional ByVal threadController As clsDPThreadController = Nothing,
            Optional ByVal numberOfRows As Integer = 0) As Boolean
        Dim success As Boolean
        Dim columnWasNotInitialized As Boolean
        Dim tableName As String
        Dim msgText As String

        success = True
        msgText = ""

        ' A zero distinct-value count means the column has never been filled. Only then are the
        ' base statistics queried, the usage and encoding chosen and the distributions written.
        columnWasNotInitialized = m_Statistics_UniqueValueCount = 0

        tableName = Database_ProjectDataTableNameForID(m_ProjectDataTableID, connection)

        ' Make sure that an index exists for the column
        Call Database_VerifyIndexWithCheck(success, columnNumber, tableName, connection, msgText, m_Name)
        If Not success Then
            Call GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), msgText)
            ' Not critical, do not immediately return.
        End If

        ' Initialize values if they are blank
        If columnWasNotInitialized Then
            ' Initialize values

            Dim listOfConditions As New List(Of String)

            ' Results come back in the order the clauses are added. Item 0 is the null count and 1
            ' the distinct count; for numeric columns 2 to 5 are average, SD, minimum and maximum,
            ' and the reads after the query rely on these positions.
            listOfConditions.Add(Database_ColumnStatistics_NullCount_Clause(m_Name))
            listOfConditions.Add(Database_ColumnStatistics_UniqueValueCount_Clause(m_Name))

            If Me.ValueType = ValueTypeEnum.DoubleValues OrElse Me.ValueType = ValueTypeEnum.IntegerValues Then
                Dim tempValueType As clsDPDatabaseAccess.ColumnDataTypeEnum

                tempValueType = clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown
                ' Integer columns ask for the average as type_float, while Double columns pass
                ' type_unknown. The type goes only to the average clause.
                If Me.ValueType = ValueTypeEnum.IntegerValues Then
                    tempValueType = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
                End If

                listOfConditions.Add(Database_ColumnStatistics_Average_Clause(m_Name, tempValueType))
                listOfConditions.Add(Database_ColumnStatistics_StandardDeviation_Clause(m_Name))
                listOfConditions.Add(Database_ColumnStatistics_Minimum_Clause(m_Name))
                listOfConditions.Add(Database_ColumnStatistics_Maximum_Clause(m_Name))
            End If

            Dim values As List(Of Double) = Nothing

            ' The query covers rows firstDistributionRow to lastDistributionRow, ranged on this
            ' column, with a 60-second timeout. Both row arguments are passed through unchanged.
            If g_DBAccess.GetListOfValuesAsDoubles(tableName, listOfConditions, values, connection,
                    commandTimeout:=60,
                    errorMessage:=msgText,
                    firstRow:=firstDistributionRow,
                    lastRow:=lastDistributionRow,
                    rowRangeColumnName:=m_Name) Then

                m_Statistics_NullCount = CLng(values(0))
                m_Statistics_UniqueValueCount = CLng(values(1))

                ' More than two results means the numeric clauses were added. For other columns,
                ' average, SD and both outlier counts are set to zero while minimum and maximum
                ' keep their values.
                If values.Count > 2 Then
                    m_Statistics_Average = values(2)
                    m_Statistics_StandardDeviation = values(3)
                    m_Statistics_Minimum = values(4)
                    m_Statistics_Maximum = values(5)
                Else
                    m_Statistics_Average = 0.0#
                    m_Statistics_StandardDeviation = 0.0#
                    m_Statistics_OutliersLow = 0
                    m_Statistics_OutliersHigh = 0
                End If
            Else
                success = False
                msgText = "Could not get initial values: " & msgText
            End If
        End If

        ' If statistics have never been initialized, then we can assume that deviations have never been set
        If m_OutlierSetDeviationsToDefault Then
            ' A zero or negative default leaves the stored deviation count as it is, and columns
            ' set manually are never touched.
            If defaultDeviations > 0.0# Then
                ' Set the outlier defaults to the passed value
                m_OutlierProcessingDeviations = defaultDeviations
            End If
        End If

        If success Then
            If (Me.ValueType = ValueTypeEnum.DoubleValues) OrElse (Me.ValueType = ValueTypeEnum.IntegerValues) Then

                ' Get standard deviations info if it is a number
                If m_OutlierProcessingDeviations > 0.0# Then
                    m_OutlierMinimumThreshold = m_Statistics_Average - (m_OutlierProcessingDeviations * m_Statistics_StandardDeviation)
                    m_OutlierMaximumThreshold = m_Statistics_Average + (m_OutlierProcessingDeviations * m_Statistics_StandardDeviation)
                End If

                Dim listOfConditions As New List(Of String)
                ' False builds the low-side count against the minimum threshold and True the
                ' high-side count against the maximum. They are read back as results 0 and 1.
                listOfConditions.Add(Database_ColumnStatistics_OutlierCount_Clause(m_Name, m_OutlierMinimumThreshold, False))
                listOfConditions.Add(Database_ColumnStatistics_OutlierCount_Clause(m_Name, m_OutlierMaximumThreshold, True))

                Dim values As List(Of Long) = Nothing

                If g_DBAccess.GetListOfValuesAsLongs(tableName, listOfConditions, values, connection,
                        commandTimeout:=60,
                        errorMessage:=msgText,
                        firstRow:=firstDistributionRow,
                        lastRow:=lastDistributionRow,
                        rowRangeColumnName:=m_Name) Then

                    m_Statistics_OutliersLow = values(0)
                    m_Statistics_OutliersHigh = values(1)
                Else
                    success = False
                    msgText = "Could not get outlier counts: " & msgText
                End If
            Else
                ' Non-numeric columns have no thresholds, so both thresholds and both outlier
                ' counts are zeroed on every successful update.
                m_OutlierMinimumThreshold = 0
                m_OutlierMaximumThreshold = 0
                m_Statistics_OutliersLow = 0
                m_Statistics_OutliersHigh = 0
            End If
        End If

        If success Then
            ' First-fill rules, where the first match wins. At most one distinct value, or more
            ' than 10% missing, marks the column Ignored: 15 nulls in 100 rows (0.15) is ignored,
            ' 10 in 100 (0.10) is not, and numberOfRows 0 skips that test. A String column is
            ' encoded, and ignored above 100 values. Any other type except Boolean and Date is
            ' encoded at 10 or fewer values.
            If columnWasNotInitialized Then
                ' The following will only occur when the column was filled for the first time
                If m_Statistics_UniqueValueCount <= 1 Then
                    ' Ignore columns that have the same value in all of the rows
                    m_Usage = UsageTypeEnum.Ignored
                ElseIf numberOfRows > 0 AndAlso (CDbl(m_Statistics_NullCount) / CDbl(numberOfRows)) > MISSINGVLAUES_MAXIMUMPERCENT Then
                    ' Too many missing values - ignore the column
                    m_Usage = UsageTypeEnum.Ignored
                ElseIf m_ValueType = ValueTypeEnum.StringValues Then
                    ' For string values, the column is automatically encoded
                    ' Maximum number of unique values is set to 100
                    m_UnaryEncoded = True
                    ' A String column with 150 distinct values stays flagged as encoded here, but
                    ' its usage becomes Ignored.
                    If m_Statistics_UniqueValueCount > UNIQUEVALUES_FOR_UNARYENCODING_MAXIMUM Then
                        m_Usage = UsageTypeEnum.Ignored
                    End If
                ElseIf (m_Statistics_UniqueValueCount <= UNIQUEVALUES_FOR_UNARYENCODING_DEFAULT) AndAlso
                        (m_ValueType <> ValueTypeEnum.BooleanValues) AndAlso
                        (m_ValueType <> ValueTypeEnum.DateValues) Then
                    ' For non-boolean numbers, default encode if there are at most 10 unique values
                    m_UnaryEncoded = True
                End If
            End If
        End If

        If success Then
            ' A pending stop request ends the update as failed with "Thread stopping.". The final
            ' GenerateFailMessage call is passed True in that case, as it is on success.
            If threadController Is Nothing OrElse Not threadController.StopRequested(False) Then

                ' Distributions are written only on a first fill, for the requested allocation set
                ' and row range. Later updates do not rebuild them here.
                If columnWasNotInitialized Then
                    ' Force an output to the distributions table if the column was not initialized
                    success = UpdateStatistics_AddDistributionCounts(tableName, distributionDataSet, connection, firstDistributionRow, lastDistributionRow, threadController)
                    If Not success Then
                        success = False
                        msgText = "UpdateStatistics_AddDistributionCounts failed."
                    End If
                End If
            Else
                success = False
                msgText = "Thread stopping."
            End If
        End If

        If success Then
            ' HandleChange runs last, with the caller's connection, and only when every earlier
            ' step succeeded.
            If Not HandleChange(connection) Then
                success = False
                msgText = "HandleChange failed."
            End If
        End If

Function_Cleanup:
        GenerateFailMessage(success OrElse (threadController IsNot Nothing AndAlso threadController.StopRequested(False)), System.Reflection.MethodBase.GetCurrentMethod(), msgText)
        UpdateStatistics = success
    End Function


    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Adds the clauses for the initial statistics values.
    ''' </summary>
    ''' <param name="listOfConditions"> . </param>
    ''' ---------------------------------------------------------------------------
    Public Function UpdateStatistics_InitialValueClauses(
            ByRef listOfConditions As List(Of String)) As Boolean
        Dim success As Boolean
        Dim msgText As String
        Dim columnWasNotInitialized As Boolean

        success = True
        msgText = ""
        ' Builds the same clause list, in the same order, as the first query in UpdateStatistics,
        ' so results can be read at the same offsets. Nothing is added when the column is already
        ' filled or the list is Nothing, and True is returned in every case.
        columnWasNotInitialized = m_Statistics_UniqueValueCount = 0

        ' Initialize values if they are blank
        If columnWasNotInitialized AndAlso Not listOfConditions Is Nothing Then
            ' Initialize values

            listOfConditions.Add(Database_ColumnStatistics_NullCount_Clause(m_Name))
            listOfConditions.Add(Database_ColumnStatistics_UniqueValueCount_Clause(m_Name))

            If Me.ValueType = ValueTypeEnum.DoubleValues OrElse Me.ValueType = ValueTypeEnum.IntegerValues Then
                Dim tempValueType As clsDPDatabaseAccess.ColumnDataTypeEnum

                tempValueType = clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown
                If Me.ValueType = ValueTypeEnum.IntegerValues Then
                    tempValueType = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
                End If

                listOfConditions.Add(Database_ColumnStatistics_Average_Clause(m_Name, tempValueType))
                listOfConditions.Add(Database_ColumnStatistics_StandardDeviation_Clause(m_Name))
                listOfConditions.Add(Database_ColumnStatistics_Minimum_Clause(m_Name))
                listOfConditions.Add(Database_ColumnStatistics_Maximum_Clause(m_Name))
            End If
        End If

        Call GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), msgText)
        UpdateStatistics_InitialValueClauses = success
    End Function


    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Recalculates and stores the distribution of counts within each range.
    ''' </summary>
    ''' <param name="tableName">            Name of the table. </param>
    ''' <param name="dataAllocationSet">    Set of data allocations. </param>
    ''' <param name="connection">           (Optional)&lt;default=Nothing&gt; Reference to the database connection. </param>
    ''' <param name="firstRow">             (Optional)&lt;default=1&gt; The first row. </param>
    ''' <param name="lastRow">              (Optional)&lt;default=0&gt; The last row. </param>
    ''' <param name="threadController">     (Optional)&lt;default=Nothing&gt; The thread controller. </param>
    ''' <returns>   True if success, false if not. </returns>
    ''' ---------------------------------------------------------------------------
    Protected Function UpdateStatistics_AddDistributionCounts(
            ByVal tableName As String,
            ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum,
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing,
            Optional firstRow As Integer = 1,
            Optional lastRow As Integer = 0,
            Optional threadController As clsDPThreadController = Nothing) As Boolean
        Dim success As Boolean
        Dim msgText As String
        Dim distributionValueCounter As Integer

        Dim classIDs As List(Of String)
        Dim conditionClauses As List(Of String)
        Dim distributedValueCounts As List(Of Long)

        Dim listOfUniqueStringValues As List(Of String)
        Dim stringValue As String

        Dim deviationMaximum As Double
        Dim decimalPrecision As Integer
        Dim stringFormat As String
        Dim boundMaximum As Double
        Dim boundMinimum As Double
        Dim deviation As Double

        Dim valuesAreNumeric As Boolean
        Dim innerValue As Double
        Dim innerCounter As Integer
        Dim outerCounter As Integer
        Dim minimum As String

        ' Initialize
        distributedValueCounts = Nothing
        success = True
        msgText = ""
        ' This method deletes the old rows for this one allocation set first and keeps those of
        ' other sets. The set therefore never mixes old and new rows; a failure further on leaves
        ' it partly or wholly empty.
        distributionValueCounter = 1

        ' Clear out the distributions for the column
        If Not Storage_DeleteDistributions(deleteAllAllocationSets:=False, dataAllocationSet:=dataAllocationSet, connection:=connection) Then
            success = False
            msgText = "Storage_DeleteDistributions failed."
            GoTo Function_Cleanup
        End If

        ' Set up info for multiple count queries
        classIDs = New List(Of String)
        ' classIDs and conditionClauses are parallel lists. Entry i is the label and count clause
        ' for display order i + 1, so the two must always be added together.
        conditionClauses = New List(Of String)
        ' Boolean columns are tested before encoding, so encoded copies, which the copy
        ' constructor types as Boolean, get just the False and True rows.
        distributionValueCounter = 1

        ' Handle different value types
        If m_ValueType = ValueTypeEnum.BooleanValues Then
            ' Boolean - one distribution point
            classIDs.Add("False")
            conditionClauses.Add(Database_ColumnStatistics_BooleanValueCount_Clause(m_Name, False))

            classIDs.Add("True")
            conditionClauses.Add(Database_ColumnStatistics_BooleanValueCount_Clause(m_Name, True))

        ElseIf m_UnaryEncoded Then
            ' Get list of values
            listOfUniqueStringValues = Database_ColumnStatistics_UniqueStringValues(tableName, m_Name, m_ValueType, connection)

            ' An empty list adds no rows from this branch. Above 100 values the encoding is
            ' dropped and a String column is set to Ignored. Because m_UnaryEncoded is now False,
            ' the range branch further down also runs for this column when its SD is non-zero and
            ' it is not a date.
            If listOfUniqueStringValues.Count > 0 Then
                If listOfUniqueStringValues.Count > UNIQUEVALUES_FOR_UNARYENCODING_MAXIMUM Then
                    '  ... if values count goes too high then remove from encoding and ignore
                    ' For string values, the column is automatically encoded
                    ' Maximum number of unique values is set to 100
                    m_UnaryEncoded = False
                    If m_ValueType = ValueTypeEnum.StringValues Then
                        m_Usage = UsageTypeEnum.Ignored
                    End If
                Else
                    ' ... sort in ascending order so distribution columns are sorted correctly
                    listOfUniqueStringValues.Sort()

                    ' The default string sort puts "10" before "2". If every value parses as an
                    ' invariant-culture number, the list is re-sorted numerically, so {"10", "9",
                    ' "2"} ends as "2", "9", "10"; a single non-numeric value keeps the string
                    ' order.
                    valuesAreNumeric = True
                    innerValue = 0.0#

                    ' Handle when we have numbers in a unary encoded column
                    For Each stringValue In listOfUniqueStringValues
                        If Not Double.TryParse(stringValue, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, innerValue) Then
                            valuesAreNumeric = False
                        End If
                    Next stringValue

                    If valuesAreNumeric Then
                        Dim swapped As Boolean
                        Dim swapString As String

                        swapped = True
                        ' Repeats full pairwise passes, swapping any out-of-order pair by parsed
                        ' value, until a whole pass makes no swap.
                        While swapped
                            swapped = False
                            For outerCounter = 0 To listOfUniqueStringValues.Count - 2
                                For innerCounter = outerCounter + 1 To listOfUniqueStringValues.Count - 1
                                    If Double.Parse(listOfUniqueStringValues(outerCounter), Globalization.CultureInfo.InvariantCulture) > Double.Parse(listOfUniqueStringValues(innerCounter), Globalization.CultureInfo.InvariantCulture) Then
                                        ' Swap
                                        swapString = listOfUniqueStringValues(outerCounter)
                                        listOfUniqueStringValues(outerCounter) = listOfUniqueStringValues(innerCounter)
                                        listOfUniqueStringValues(innerCounter) = swapString
                                        swapped = True
                                    End If
                                Next innerCounter
                            Next outerCounter
                        End While
                    End If

                    For Each stringValue In listOfUniqueStringValues
                        minimum = stringValue
                        ' A two-value list containing "0" is labelled as Boolean: "0" becomes
                        ' "False" and the other value, whatever it is, becomes "True", so {"0",
                        ' "5"} gives False and True. The count clause still uses the real value
                        ' and is told whether the column holds strings.
                        If (listOfUniqueStringValues.Count = 2) AndAlso (listOfUniqueStringValues.Contains("0")) Then
                            If stringValue = "0" Then
                                minimum = "False"
                            Else
                                minimum = "True"
                            End If
                        End If
                        classIDs.Add(minimum)
                        conditionClauses.Add(Database_ColumnStatistics_ValueCount_Clause(m_Name, stringValue, (m_ValueType = ValueTypeEnum.StringValues)))
                    Next stringValue
                End If
            End If
        End If

        ' Only non-Boolean, non-encoded columns get ranges, and an SD of zero or a Date type adds
        ' nothing. If no clause was added at all, the query below is skipped and the set is left
        ' empty.
        If (m_ValueType <> ValueTypeEnum.BooleanValues) AndAlso Not m_UnaryEncoded Then
            ' A zero standard deviation can occur in the training/testing sets due to all values being caught
            ' in the validation set, or when the column has a constant value in all rows
            If m_Statistics_StandardDeviation <> 0 AndAlso m_ValueType <> ValueTypeEnum.DateValues Then
                decimalPrecision = 0
                ' Label precision grows as SD shrinks: SD 0.015 gives "N3", SD 0.15 gives "N2",
                ' and SD 2 or more gives "N0". The format affects only the labels, not the
                ' clauses.
                If m_Statistics_StandardDeviation < 0.0002 Then
                    decimalPrecision = 5
                ElseIf m_Statistics_StandardDeviation < 0.002 Then
                    decimalPrecision = 4
                ElseIf m_Statistics_StandardDeviation < 0.02 Then
                    decimalPrecision = 3
                ElseIf m_Statistics_StandardDeviation < 0.2 Then
                    decimalPrecision = 2
                ElseIf m_Statistics_StandardDeviation < 2 Then
                    decimalPrecision = 1
                End If

                stringFormat = "N" & CStr(decimalPrecision)

                ' With mean 10, SD 2 and format N0, the labels are "< 0", then "0 - 1", "1 - 2" up
                ' to "19 - 20", then "> 20". That is 22 rows in all, matching
                ' ValueStratificationKey keys 0 to 21.
                boundMinimum = m_Statistics_Average - (DISTRIBUTION_STANDARDDEVIATION_MAXIMUM * m_Statistics_StandardDeviation)
                boundMaximum = 0.0#
                deviationMaximum = -DISTRIBUTION_STANDARDDEVIATION_MAXIMUM
                deviation = 0.0F

                classIDs.Add("< " & boundMinimum.ToString(stringFormat))
                ' The lower tail runs from Double.MinValue up to mean − 5 SD, and its flags are
                ' fixed rather than derived from signs.
                conditionClauses.Add(Database_ColumnStatistics_RangeCount_Clause(m_Name, Double.MinValue, boundMinimum, False, True))

                For deviation = -(DISTRIBUTION_STANDARDDEVIATION_MAXIMUM - DISTRIBUTION_STANDARDDEVIATION_STEP) To DISTRIBUTION_STANDARDDEVIATION_MAXIMUM Step DISTRIBUTION_STANDARDDEVIATION_STEP
                    boundMaximum = m_Statistics_Average + (deviation * m_Statistics_StandardDeviation)
                    classIDs.Add(boundMinimum.ToString(stringFormat) & " - " & boundMaximum.ToString(stringFormat))
                    ' The two flags come from the signs of the previous and current deviation.
                    ' These are the same signs ValueStratificationKey uses to settle values lying
                    ' exactly on a break point.
                    conditionClauses.Add(Database_ColumnStatistics_RangeCount_Clause(m_Name, boundMinimum, boundMaximum, Not (deviationMaximum < 0), deviation < 0))
                    boundMinimum = boundMaximum
                    deviationMaximum = deviation
                Next deviation

                classIDs.Add("> " & boundMaximum.ToString(stringFormat))
                ' The upper tail starts at the last bound, mean + 5 SD, and runs to
                ' Double.MaxValue.
                conditionClauses.Add(Database_ColumnStatistics_RangeCount_Clause(m_Name, boundMaximum, Double.MaxValue, True, False))
            End If
        End If


        ' On to later distribution counts - outliers, etc.
        If conditionClauses.Count > 0 Then

            distributedValueCounts = Nothing

            ' All counts come back from one query in clause order, over the given row range with a
            ' 60-second timeout. Each row's display order is its 1-based position in the lists.
            If g_DBAccess.GetListOfValuesAsLongs(tableName, conditionClauses, distributedValueCounts, connection,
                    commandTimeout:=60,
                    errorMessage:=msgText,
                    firstRow:=firstRow,
                    lastRow:=lastRow,
                    rowRangeColumnName:=m_Name) Then

                ' The first failed insert or update stops the loop and leaves the rows written so
                ' far in place.
                For distributionValueCounter = 1 To conditionClauses.Count
                    ' Add the new distribution count to the db
                    If Not UpdateStatistics_AddDistributionCount(dataAllocationSet, classIDs(distributionValueCounter - 1), distributionValueCounter, distributedValueCounts(distributionValueCounter - 1), connection) Then
                        success = False
                        msgText = "Could not add distribution count."
                        GoTo Function_Cleanup
                    End If
                Next distributionValueCounter
            Else
                success = False
                msgText = "Could not get list of value counts: " & msgText
                GoTo Function_Cleanup
            End If
        End If

Function_Cleanup:
        GenerateFailMessage(success OrElse (threadController IsNot Nothing AndAlso threadController.StopRequested(False)), System.Reflection.MethodBase.GetCurrentMethod(), msgText)
        UpdateStatistics_AddDistributionCounts = success
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Updates the statistics distribution count.
    ''' </summary>
    ''' <param name="dataAllocationSet">    Set of data allocations. </param>
    ''' <param name="classID">              String description of the class. </param>
    ''' <param name="displayOrder">         The distribution counter. </param>
    ''' <param name="count">                Number of. </param>
    ''' <param name="connection">           (Optional)&lt;default=Nothing&gt; Reference to the database connection. </param>
    ''' <returns>   True if success, false if not. </returns>
    ''' ---------------------------------------------------------------------------
    Protected Function UpdateStatistics_AddDistributionCount(
            ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum,
            ByVal classID As String,
            ByVal displayOrder As Integer,
            ByVal count As Double,
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean
        Dim distribution As clsDPProjectColumnDistribution

        ' Initialize
        success = True

        ' Get the distribution from the database
        distribution = Database_GetProjectColumnDistribution(m_ID, dataAllocationSet, classID, connection)

        ' A row keyed by column ID, allocation set and class label is updated if found, with
        ' success meaning SetRowCount returned non-zero. Otherwise it is created through the
        ' distribution constructor and judged by IsValid. The Double count is converted with CLng,
        ' so a fractional value is rounded to a whole number.
        If distribution Is Nothing Then
            ' New distribution needs to be added into the database
            distribution = New clsDPProjectColumnDistribution(m_ID, classID, dataAllocationSet, displayOrder, CLng(count), connection)
            success = distribution.IsValid
        Else
            ' Existing distribution, update record
            success = (distribution.SetRowCount(CLng(count), connection) <> 0)
        End If

        UpdateStatistics_AddDistributionCount = success
    End Function
#End Region ' Properties


#Region "Storage Functions"

    ''' <summary> Deletes parent/child objects of this object from the database. </summary>
    ''' ------------------------------------------------------------------------------------
    Protected Overrides Function Storage_Delete_Children(
            Optional ByRef errorMessage As String = "",
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing,
            Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean
        Dim success As Boolean

        success = True

        If success Then
            ' Removes the distribution rows of every allocation set, not just one, so none are
            ' left for a column being deleted.
            success = Storage_DeleteDistributions(True, clsDPDataAllocation.DataAllocationSetEnum.All, errorMessage, connection, threadController)
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), "")
        Storage_Delete_Children = success
    End Function

    ''' <summary>
    ''' Deletes this column's distribution rows, either for all sets or only for dataAllocationSet
    ''' depending on deleteAllAllocationSets. The rows are chosen by the query that
    ''' clsDPProjectColumnDistribution builds.
    ''' </summary>
    Protected Function Storage_DeleteDistributions(
            Optional ByVal deleteAllAllocationSets As Boolean = True,
            Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.All,
            Optional ByRef errorMessage As String = "",
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing,
            Optional threadController As clsDPThreadController = Nothing) As Boolean
        Dim success As Boolean
        Dim distributions As List(Of clsDPProjectColumnDistribution)
        Dim distribution As clsDPProjectColumnDistribution
        Dim queryString As String

        ' Initialize
        success = True

        If success Then
            distributions = New List(Of clsDPProjectColumnDistribution)
            queryString = clsDPProjectColumnDistribution.QueryStringForProjectColumnID(CInt(ID), deleteAllAllocationSets, dataAllocationSet)

            If queryString <> "" Then
                Dim wrapper As clsDPDataSetWrapper

                ' Rows are read through a read-only, no-lock wrapper with a 30-second timeout and
                ' loaded into a list. The wrapper is closed in Finally before any delete runs, so
                ' deletes never overlap the open reader.
                wrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If Not wrapper Is Nothing Then
                    Try
                        While Not wrapper.EOF()
                            distributions.Add(New clsDPProjectColumnDistribution(wrapper))
                            wrapper.MoveNext()
                        End While
                    Catch ex As Exception
                        success = False
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "clsDPExperiment", "")
                    Finally
                        ' Close the reader
                        wrapper.Close()
                        wrapper = Nothing
                    End Try
                Else
                    success = False
                    errorMessage = "Could not access distributions: " & g_DBAccess.GetLastError("")
                End If
            Else
                success = False
                errorMessage = "Could not get clsDPExperiment query."
            End If

            If success Then
                ' A failed delete marks the call as failed, but the loop goes on with the rest.
                ' Each distribution reached while a stop is requested is skipped.
                For Each distribution In distributions
                    If Not threadController Is Nothing AndAlso threadController.StopRequested(False) Then
                        ' Thread is stopping
                        success = False
                    ElseIf Not distribution.Storage_Delete(errorMessage, connection, threadController) Then
                        success = False
                    End If
                Next distribution
            End If
        End If

Function_Cleanup:
        GenerateFailMessage(success OrElse (threadController IsNot Nothing AndAlso threadController.StopRequested(False)), System.Reflection.MethodBase.GetCurrentMethod(), errorMessage)
        Storage_DeleteDistributions = success
    End Function


    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Reload the data wrapper for clas-specific storage operations.
    ''' </summary>
    ''' <param name="DataWrapper">  Information describing the data. </param>
    ''' <param name="errorMessage"> [in,out] Message describing the error. </param>
    ''' <returns>   True if success, false if not. </returns>
    ''' ---------------------------------------------------------------------------
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Dim success As Boolean

        ' Initialize
        success = True

        ' Get data from database
        m_Name = CStr(dataWrapper(s_Name))
        ' Enum fields are cast from stored integers with CType, which accepts any integer. An
        ' out-of-range number in the row therefore yields a value that matches no named member.
        m_ProjectDataTableID = CInt(dataWrapper(s_ProjectDataTableID))
        m_Usage = CType(CInt(dataWrapper(s_Usage)), UsageTypeEnum)
        m_ValueType = CType(CInt(dataWrapper(s_ValueType)), ValueTypeEnum)
        m_RawProjectColumnID = CInt(dataWrapper(s_RawProjectColumnID))
        m_UnaryEncodingSourceValue = CStr(dataWrapper(s_UnaryEncodingSourceValue))
        ' Every field Storage_Write_ClassSpecific writes is read back here through the same
        ' column-name constants. A field added to one method must also be added to the other and
        ' to Storage_VerifyTable_ClassSpecific.
        m_UnaryEncoded = CBool(dataWrapper(s_UnaryEncoded))

        ' ... ... Cleaning
        m_MissingValueProcessingType = CType(CInt(dataWrapper(s_MissingValueProcessingType)), MissingValueProcessingTypeEnum)
        m_OutlierProcessingType = CType(CInt(dataWrapper(s_OutlierProcessingType)), OutlierProcessingTypeEnum)
        m_OutlierProcessingDeviations = CDbl(dataWrapper(s_OutlierProcessingDeviations))
        m_OutlierSetDeviationsToDefault = CBool(dataWrapper(s_OutlierSetDeviationsToDefault))
        m_OutlierMinimumThreshold = CDbl(dataWrapper(s_OutlierMinimumThreshold))
        m_OutlierMaximumThreshold = CDbl(dataWrapper(s_OutlierMaximumThreshold))

        ' ... ... Statistics
        m_Statistics_Average = CDbl(dataWrapper(s_Statistics_Average))
        m_Statistics_StandardDeviation = CDbl(dataWrapper(s_Statistics_StandardDeviation))
        ' Counts are kept in Integer columns, as Storage_VerifyTable_ClassSpecific declares them,
        ' and are read into Long fields with CLng.
        m_Statistics_UniqueValueCount = CLng(dataWrapper(s_Statistics_UniqueValueCount))

        m_Statistics_NullCount = CLng(dataWrapper(s_Statistics_NullCount))
        m_Statistics_OutliersLow = CLng(dataWrapper(s_Statistics_OutliersLow))
        m_Statistics_OutliersHigh = CLng(dataWrapper(s_Statistics_OutliersHigh))

        m_Statistics_Minimum = CDbl(dataWrapper(s_Statistics_Minimum))
        m_Statistics_Maximum = CDbl(dataWrapper(s_Statistics_Maximum))

        Storage_Reload_ClassSpecific = success
        Exit Function

    End Function

    ''' ------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the name of the storage table.
    ''' </summary>
    ''' ------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            Storage_TableName = Storage_TableNameConst
        End Get
    End Property


    ''' <summary> Verifies the indices of the storage table. </summary>
    ''' ------------------------------------------------------------------------------------
    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(
            ByRef errorMessage As String,
            ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean

        success = True

        ' The three indexes, numbered 1 to 3, each start with ProjectDataTableID and end with
        ' Usage, which fits the WHERE clauses of QueryStringForProjectDataTableID and
        ' QueryStringForProjectDataTableIDAndColumnName. success is threaded ByRef through each
        ' call.
        Call Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ProjectDataTableID, s_Usage)
        Call Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_ProjectDataTableID, s_Name, s_Usage)
        Call Database_VerifyIndexWithCheck(success, 3, Storage_TableName, connection, errorMessage, s_ProjectDataTableID, s_RawProjectColumnID, s_Usage)
        Storage_VerifyIndices_ClassSpecific = success
    End Function


    ''' <summary> Verifies the relationships of the table. </summary>
    ''' ------------------------------------------------------------------------------------
    Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean

        success = True

        ' The data-table link passes Cascade as its first action and NoAction as its second, while
        ' the raw-column link passes NoAction for both.
        Call Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ProjectDataTableID, "ProjectDataTables", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        Call Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_RawProjectColumnID, "ProjectDataTables", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        Storage_VerifyRelationships_ClassSpecific = success
    End Function


    ''' <summary> Verifies the columns of the storage table. </summary>
    ''' ------------------------------------------------------------------------------------
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)
        ' Name and UnaryEncodingSourceValue are 255-character columns, the same limit
        ' Storage_Write_ClassSpecific passes to SetStringValue. Each check takes success and
        ' tableChanged ByRef.
        Call Storage_VerifyColumn_String(success, connection, s_Name, 255, errorMessage, tableChanged)
        Call Storage_VerifyColumn_Integer(success, connection, s_ProjectDataTableID, errorMessage, tableChanged)
        Call Storage_VerifyColumn_Integer(success, connection, s_Usage, errorMessage, tableChanged)
        Call Storage_VerifyColumn_Integer(success, connection, s_ValueType, errorMessage, tableChanged)
        Call Storage_VerifyColumn_Integer(success, connection, s_RawProjectColumnID, errorMessage, tableChanged)
        Call Storage_VerifyColumn_String(success, connection, s_UnaryEncodingSourceValue, 255, errorMessage, tableChanged)
        Call Storage_VerifyColumn_Boolean(success, connection, s_UnaryEncoded, errorMessage, tableChanged)

        ' Cleaning steps
        ' ... Missing values
        Call Storage_VerifyColumn_Integer(success, connection, s_MissingValueProcessingType, errorMessage, tableChanged)
        ' ... ... Outliers
        Call Storage_VerifyColumn_Integer(success, connection, s_OutlierProcessingType, errorMessage, tableChanged)
        Call Storage_VerifyColumn_Double(success, connection, s_OutlierProcessingDeviations, errorMessage, tableChanged)
        Call Storage_VerifyColumn_Boolean(success, connection, s_OutlierSetDeviationsToDefault, errorMessage, tableChanged)
        Call Storage_VerifyColumn_Double(success, connection, s_OutlierMinimumThreshold, errorMessage, tableChanged)
        Call Storage_VerifyColumn_Double(success, connection, s_OutlierMaximumThreshold, errorMessage, tableChanged)

        ' ... Statistics
        Call Storage_VerifyColumn_Double(success, connection, s_Statistics_Average, errorMessage, tableChanged)
        Call Storage_VerifyColumn_Double(success, connection, s_Statistics_StandardDeviation, errorMessage, tableChanged)
        ' The statistic counts are held as Long in memory but are verified here as Integer
        ' columns.
        Call Storage_VerifyColumn_Integer(success, connection, s_Statistics_UniqueValueCount, errorMessage, tableChanged)
        ' .. Outliers
        Call Storage_VerifyColumn_Integer(success, connection, s_Statistics_NullCount, errorMessage, tableChanged)
        Call Storage_VerifyColumn_Integer(success, connection, s_Statistics_OutliersLow, errorMessage, tableChanged)
        Call Storage_VerifyColumn_Integer(success, connection, s_Statistics_OutliersHigh, errorMessage, tableChanged)

        ' ... Values
        Call Storage_VerifyColumn_Double(success, connection, s_Statistics_Minimum, errorMessage, tableChanged)
        Call Storage_VerifyColumn_Double(success, connection, s_Statistics_Maximum, errorMessage, tableChanged)
    End Sub

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Writes.
    ''' </summary>
    ''' <param name="dataWrapper">  Information describing the data. </param>
    ''' <returns>   True if success, false if not. </returns>
    ''' ---------------------------------------------------------------------------
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim success As Boolean

        ' Initialize
        success = True

        ' Strings are written through SetStringValue with the 255-character limit the column is
        ' created with.
        dataWrapper.SetStringValue(s_Name, m_Name, 255)

        ' Set values
        dataWrapper(s_ProjectDataTableID) = m_ProjectDataTableID
        ' Enums are written as their integer values, which Storage_Reload_ClassSpecific casts
        ' back. Reordering an enum therefore changes how stored rows are read.
        dataWrapper(s_Usage) = m_Usage
        dataWrapper(s_ValueType) = m_ValueType
        ' RawProjectColumnID is the only value written with the extra True argument to the
        ' wrapper's indexer.
        dataWrapper(s_RawProjectColumnID, True) = m_RawProjectColumnID
        dataWrapper.SetStringValue(s_UnaryEncodingSourceValue, m_UnaryEncodingSourceValue, 255)
        dataWrapper(s_UnaryEncoded) = m_UnaryEncoded

        ' ... Cleaning
        dataWrapper(s_MissingValueProcessingType) = m_MissingValueProcessingType
        dataWrapper(s_OutlierProcessingType) = m_OutlierProcessingType
        dataWrapper(s_OutlierProcessingDeviations) = m_OutlierProcessingDeviations
        dataWrapper(s_OutlierSetDeviationsToDefault) = m_OutlierSetDeviationsToDefault
        dataWrapper(s_OutlierMinimumThreshold) = m_OutlierMinimumThreshold
        dataWrapper(s_OutlierMaximumThreshold) = m_OutlierMaximumThreshold

        ' ... Statistics
        dataWrapper(s_Statistics_Average) = m_Statistics_Average
        dataWrapper(s_Statistics_StandardDeviation) = m_Statistics_StandardDeviation
        dataWrapper(s_Statistics_UniqueValueCount) = m_Statistics_UniqueValueCount
        ' ... ... outliers
        dataWrapper(s_Statistics_NullCount) = m_Statistics_NullCount
        dataWrapper(s_Statistics_OutliersLow) = m_Statistics_OutliersLow
        dataWrapper(s_Statistics_OutliersHigh) = m_Statistics_OutliersHigh

        dataWrapper(s_Statistics_Minimum) = m_Statistics_Minimum
        dataWrapper(s_Statistics_Maximum) = m_Statistics_Maximum

        Storage_Write_ClassSpecific = success
        Exit Function
    End Function

#End Region ' Storage Functions

#Region "Column Name Constants"

    ''' <summary>
    ''' These are the physical column names of the ProjectColumns table. Reload, write, table and
    ''' index checks, the query builders and the combo columns all use them, so renaming one renames
    ''' the column for all of them.
    ''' </summary>
    Public Const s_Name As String = "Name"
    ' ... Object IDs
    Public Const s_ProjectDataTableID As String = "ProjectDataTableID"

    ' ... Values
    Public Const s_Usage As String = "Usage"
    Public Const s_ValueType As String = "ValueType"

    ' ... Unary encoding values
    Public Const s_RawProjectColumnID As String = "RawProjectColumnID"
    Public Const s_UnaryEncodingSourceValue As String = "UnaryEncodingSourceValue"
    Public Const s_UnaryEncoded As String = "UnaryEncoded"

    ' ... Data cleaning
    Public Const s_MissingValueProcessingType As String = "MissingValueProcessingType"
    ' ... ... Outliers
    Public Const s_OutlierProcessingType As String = "OutlierProcessingType"
    Public Const s_OutlierProcessingDeviations As String = "OutlierProcessingDeviations"
    Public Const s_OutlierSetDeviationsToDefault As String = "OutlierSetDeviationsToDefault"
    Public Const s_OutlierMinimumThreshold As String = "OutlierMinimumThreshold"
    Public Const s_OutlierMaximumThreshold As String = "OutlierMaximumThreshold"

    ' ... Statistics
    Public Const s_Statistics_Average As String = "Statistics_Average"
    Public Const s_Statistics_StandardDeviation As String = "Statistics_StandardDeviation"
    Public Const s_Statistics_UniqueValueCount As String = "Statistics_UniqueValueCount"
    ' ... ... Outliers
    Public Const s_Statistics_NullCount As String = "Statistics_NullCount"
    Public Const s_Statistics_OutliersLow As String = "Statistics_OutliersLow"
    Public Const s_Statistics_OutliersHigh As String = "Statistics_OutliersHigh"

    ' ... Values
    Public Const s_Statistics_Minimum As String = "Statistics_Minimum"
    Public Const s_Statistics_Maximum As String = "Statistics_Maximum"

#End Region ' Column Name Constants

#Region "Project Specific Functions"

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Combine lists while avoiding duplicates.
    ''' </summary>
    ''' <param name="targetList">Target for the.</param>
    ''' <param name="listToAdd"> The first list. </param>
    ''' <returns>   True if success, false if not. </returns>
    ''' ---------------------------------------------------------------------------
    Public Shared Function CombineListIntoList(ByRef targetList As List(Of clsDPProjectColumn), ByVal listToAdd As List(Of clsDPProjectColumn)) As Boolean
        Dim success As Boolean

        ' Initialize
        success = True

        Dim newColumn As clsDPProjectColumn
        Dim targetColumn As clsDPProjectColumn

        ' Columns are compared by ID only, scanning the whole target for each new column. Columns
        ' added earlier in the same call are part of the target, so duplicates inside listToAdd
        ' are dropped too: target {1, 2} plus {2, 3, 3} gives {1, 2, 3}. Order is kept, and True
        ' is returned in every case.
        For Each newColumn In listToAdd
            Dim duplicateFound As Boolean

            duplicateFound = False

            ' Check for duplicate
            For Each targetColumn In targetList
                If newColumn.ID = targetColumn.ID Then
                    duplicateFound = True
                    GoTo End_TargetColumnForLoop
                End If
            Next targetColumn

End_TargetColumnForLoop:
            If Not duplicateFound Then
                targetList.Add(newColumn)
            End If
        Next newColumn

Function_Cleanup:
        CombineListIntoList = success
        Exit Function
    End Function


    ''' <summary>
    ''' Offers only Remove Row and Set To Mean, not Ignore, with labels taken from the string array
    ''' by enum index.
    ''' </summary>
    Public Shared Function ComboColumnForMissingValueProcessingType(Optional isReadOnly As Boolean = False) As clsNDComboColumn
        Dim newColumn As clsNDComboColumn

        newColumn = New clsNDComboColumn(s_MissingValueProcessingType, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)

        newColumn.AddComboValue(MissingValueProcessingTypeEnum.RemoveRow, MissingValueProcessingTypeEnumString(MissingValueProcessingTypeEnum.RemoveRow))
        newColumn.AddComboValue(MissingValueProcessingTypeEnum.SetToMean, MissingValueProcessingTypeEnumString(MissingValueProcessingTypeEnum.SetToMean))

        ComboColumnForMissingValueProcessingType = newColumn
    End Function

    ''' <summary>
    ''' Lists 0 as "Set Manually", then 0.5 to 10 deviations in steps of 0.5, 21 entries in all.
    ''' Labels are built with CStr, such as "1.5 Deviations" and "2 Deviations", so they follow the
    ''' current culture's decimal separator.
    ''' </summary>
    Public Shared Function ComboColumnForOutlierProcessingDeviations(Optional isReadOnly As Boolean = False) As clsNDComboColumn
        Dim newColumn As clsNDComboColumn
        Dim deviations As Double

        newColumn = New clsNDComboColumn(s_OutlierProcessingDeviations, clsNDComboColumn.ValueTypeEnum.Value_Double, True)

        newColumn.AddComboValue(0.0#, "Set Manually")
        For deviations = 0.5 To 10.0# Step 0.5
            newColumn.AddComboValue(deviations, CStr(deviations) & " Deviations")
        Next deviations

        ComboColumnForOutlierProcessingDeviations = newColumn
    End Function

    ''' <summary>
    ''' Offers all three outlier choices in enum order, with labels read from
    ''' OutlierProcessingTypeEnumString by value.
    ''' </summary>
    Public Shared Function ComboColumnForOutlierProcessingType(Optional isReadOnly As Boolean = False) As clsNDComboColumn
        Dim newColumn As clsNDComboColumn

        newColumn = New clsNDComboColumn(s_OutlierProcessingType, clsNDComboColumn.ValueTypeEnum.Value_Integer, isReadOnly)

        newColumn.AddComboValue(OutlierProcessingTypeEnum.Ignore, OutlierProcessingTypeEnumString(OutlierProcessingTypeEnum.Ignore))
        newColumn.AddComboValue(OutlierProcessingTypeEnum.RemoveRow, OutlierProcessingTypeEnumString(OutlierProcessingTypeEnum.RemoveRow))
        newColumn.AddComboValue(OutlierProcessingTypeEnum.ClipToThreshold, OutlierProcessingTypeEnumString(OutlierProcessingTypeEnum.ClipToThreshold))

        ComboColumnForOutlierProcessingType = newColumn
    End Function

    ''' <summary>
    ''' Offers Input, Desired, Desired/Input and Ignored, in that order; Unset is not among the
    ''' choices.
    ''' </summary>
    Public Shared Function ComboColumnForUsageType(Optional isReadOnly As Boolean = False) As clsNDComboColumn
        Dim newColumn As clsNDComboColumn

        newColumn = New clsNDComboColumn(s_Usage, clsNDComboColumn.ValueTypeEnum.Value_Integer, isReadOnly)

        newColumn.AddComboValue(UsageTypeEnum.Input, UsageTypeEnumString(UsageTypeEnum.Input))
        newColumn.AddComboValue(UsageTypeEnum.Desired, UsageTypeEnumString(UsageTypeEnum.Desired))
        newColumn.AddComboValue(UsageTypeEnum.InputAndOffsetDesired, UsageTypeEnumString(UsageTypeEnum.InputAndOffsetDesired))
        newColumn.AddComboValue(UsageTypeEnum.Ignored, UsageTypeEnumString(UsageTypeEnum.Ignored))

        ComboColumnForUsageType = newColumn
    End Function

    ''' <summary>
    ''' Covers the six types from Unknown to String, and the two Allow... types are not offered. The
    ''' column name defaults to s_ValueType but can be set by the caller.
    ''' </summary>
    Public Shared Function ComboColumnForValueType(Optional columnName As String = s_ValueType) As clsNDComboColumn
        Dim newColumn As clsNDComboColumn

        newColumn = New clsNDComboColumn(columnName, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)

        newColumn.AddComboValue(ValueTypeEnum.Unknown, ValueTypeEnumStringForGrid(ValueTypeEnum.Unknown))
        newColumn.AddComboValue(ValueTypeEnum.BooleanValues, ValueTypeEnumStringForGrid(ValueTypeEnum.BooleanValues))
        newColumn.AddComboValue(ValueTypeEnum.IntegerValues, ValueTypeEnumStringForGrid(ValueTypeEnum.IntegerValues))

        newColumn.AddComboValue(ValueTypeEnum.DoubleValues, ValueTypeEnumStringForGrid(ValueTypeEnum.DoubleValues))
        newColumn.AddComboValue(ValueTypeEnum.DateValues, ValueTypeEnumStringForGrid(ValueTypeEnum.DateValues))
        newColumn.AddComboValue(ValueTypeEnum.StringValues, ValueTypeEnumStringForGrid(ValueTypeEnum.StringValues))

        ComboColumnForValueType = newColumn
    End Function


    ''' <summary>
    ''' Bit maps to Boolean and the date and time types, including timestamp, to Date. Decimal,
    ''' float, money, numeric, real and smallmoney map to Double, the integer sizes to Integer, the
    ''' character and text types to String, and every other type to Unknown.
    ''' </summary>
    Public Shared Function ConvertDatabaseDataTypeToValueType(
            ByVal dataType As clsDPDatabaseAccess.ColumnDataTypeEnum) As ValueTypeEnum
        Select Case dataType
            Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_bit
                ConvertDatabaseDataTypeToValueType = ValueTypeEnum.BooleanValues

            Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_date_2008OrLater,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime2_2008OrLater,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetimeoffset_2008OrLater,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_smalldatetime,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_timestamp
                ConvertDatabaseDataTypeToValueType = ValueTypeEnum.DateValues

            Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_decimal,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_float,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_money,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_numeric,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_real,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_smallmoney
                ConvertDatabaseDataTypeToValueType = ValueTypeEnum.DoubleValues

            Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_bigint,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_int,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_smallint,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_tinyint
                ConvertDatabaseDataTypeToValueType = ValueTypeEnum.IntegerValues

            Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_char,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_nchar,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_text,
                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_varchar
                ConvertDatabaseDataTypeToValueType = ValueTypeEnum.StringValues

            Case Else
                ConvertDatabaseDataTypeToValueType = ValueTypeEnum.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Case-insensitive match against the grid labels for values 0 to 7, so "any number" returns
    ''' AllowAnyNumericValues. A name matching none, such as the import-sample label "Any-Number",
    ''' returns Unknown.
    ''' </summary>
    Public Shared Function ConvertValueNameToValueType(
            ByVal valueName As String) As ValueTypeEnum
        Dim tempValue As ValueTypeEnum

        ' Initialize
        ConvertValueNameToValueType = ValueTypeEnum.Unknown

        For tempValue = ValueTypeEnum.Unknown To ValueTypeEnum.AllowAnyNumericRepresentations
            If valueName.ToLower() = ValueTypeEnumStringForGrid(tempValue).ToLower() Then
                ConvertValueNameToValueType = tempValue
                Exit For
            End If
        Next tempValue
    End Function

    ''' <summary>
    ''' Builds the SELECT for the column grid: each stored field is aliased to a display header,
    ''' filtered on one data table and ordered by ID. Only the last select-list entry passes False
    ''' as the final argument.
    ''' </summary>
    Public Shared Function QueryStringForDisplay(
            ByVal projectDataTableID As Integer) As String

        QueryStringForDisplay = "SELECT " _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery(s_Name, Storage_TableNameConst, s_Name, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery(s_Usage, Storage_TableNameConst, s_Usage, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Type", Storage_TableNameConst, s_ValueType, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Treat as Symbolic Data", Storage_TableNameConst, s_UnaryEncoded, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Number of Unique Values", Storage_TableNameConst, s_Statistics_UniqueValueCount, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Number of Outliers (Low)", Storage_TableNameConst, s_Statistics_OutliersLow, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Number of Outliers (High)", Storage_TableNameConst, s_Statistics_OutliersHigh, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Number of Missing Values", Storage_TableNameConst, s_Statistics_NullCount, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Missing Values Handling", Storage_TableNameConst, s_MissingValueProcessingType, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Outlier Handling", Storage_TableNameConst, s_OutlierProcessingType, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Use Default For Outliers", Storage_TableNameConst, s_OutlierSetDeviationsToDefault, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Outlier Deviations", Storage_TableNameConst, s_OutlierProcessingDeviations, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Outlier Threshold (Low)", Storage_TableNameConst, s_OutlierMinimumThreshold, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Outlier Threshold (High)", Storage_TableNameConst, s_OutlierMaximumThreshold, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Minimum", Storage_TableNameConst, s_Statistics_Minimum, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Maximum", Storage_TableNameConst, s_Statistics_Maximum, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Average", Storage_TableNameConst, s_Statistics_Average, True) _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("Standard Deviation", Storage_TableNameConst, s_Statistics_StandardDeviation, False) _
                    & " FROM ProjectColumns WHERE (" _
                    & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectDataTableID, False) _
                    & " = " & CStr(projectDataTableID) _
                    & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False)
    End Function

    ''' <summary>
    ''' Selects one stored column row by its ID, with every field.
    ''' </summary>
    Public Shared Function QueryStringForID(
            ByVal id As Integer) As String

        QueryStringForID = "SELECT * FROM ProjectColumns WHERE " _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) _
                & " = " & CStr(id)

    End Function

    ''' <summary>
    ''' Usage Unset means no usage filter. Usage Input (2) adds an AND on the Usage column equal to
    ''' 2, and rows are always ordered by ID.
    ''' </summary>
    Public Shared Function QueryStringForProjectDataTableID(
            ByVal projectDataTableID As Integer,
            Optional ByVal usage As UsageTypeEnum = UsageTypeEnum.Unset) As String

        QueryStringForProjectDataTableID = "SELECT * FROM ProjectColumns WHERE (" _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectDataTableID, False) _
                & " = " & CStr(projectDataTableID) _
                & ")"

        If usage <> UsageTypeEnum.Unset Then
            QueryStringForProjectDataTableID &=
                    " AND (" _
                  & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Usage, False) _
                  & " = " & CStr(usage) _
                  & ")"
        End If
        QueryStringForProjectDataTableID &= " ORDER BY " _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False)
    End Function

    ''' <summary>
    ''' Single quotes in the name are doubled, so Customer's Age is matched as 'Customer''s Age'.
    ''' Unlike the previous builder, no ORDER BY is appended.
    ''' </summary>
    Public Shared Function QueryStringForProjectDataTableIDAndColumnName(
            ByVal projectDataTableID As Integer,
            ByVal columnName As String,
            Optional ByVal usage As UsageTypeEnum = UsageTypeEnum.Unset) As String

        QueryStringForProjectDataTableIDAndColumnName = "SELECT * FROM ProjectColumns WHERE (" _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectDataTableID, False) _
                & " = " & CStr(projectDataTableID) _
                & ") AND (" _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Name, False) _
                & " = '" & Replace(columnName, "'", "''") _
                & "')"

        If usage <> UsageTypeEnum.Unset Then
            QueryStringForProjectDataTableIDAndColumnName &=
                    " AND (" _
                  & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Usage, False) _
                  & " = " & CStr(usage) _
                  & ")"
        End If
    End Function

    ''' <summary>
    ''' Finds the columns copied from one source column, since the copy constructor stores the
    ''' source ID in RawProjectColumnID.
    ''' </summary>
    Public Shared Function QueryStringForRawProjectColumnID(
            ByVal rawProjectColumnID As Integer) As String

        QueryStringForRawProjectColumnID = "SELECT * FROM ProjectColumns WHERE (" _
                & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_RawProjectColumnID, False) _
                & " = " & CStr(rawProjectColumnID) _
                & ")"
    End Function


#End Region ' Project Specific Functions

End Class
