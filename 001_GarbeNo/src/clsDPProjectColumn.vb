''' <summary>
''' Describes one column of a project data table: its name, owning table ID, value type, usage,
''' unary encoding, cleaning rules for missing values and outliers, and stored statistics. The
''' constructor fills the identity fields and marks string columns as unary encoded. After that,
''' settings change only through SetUsage and UpdateCleaningSettings. ValueStratificationKey turns a
''' value into a group key using the stored average and standard deviation, so numeric keys depend
''' on those statistics having been set. The string arrays give display names for the enums, and the
''' s_ constants give a name for each field.
''' </summary>
Friend Class clsDPProjectColumn

	Public Const Object_ClassNameConst As String = "clsDPProjectColumn"
	Public Const Object_ClassFriendlyNameConst As String = "Project Column"
	Public Const Storage_TableNameConst As String = "ProjectColumns"

	Public Enum UsageTypeEnum
		Unset = 0
		Ignored = 1
		Input = 2
		Desired = 3
		InputAndOffsetDesired = 4
	End Enum
	Public Enum MissingValueProcessingTypeEnum
		Ignore = 0
		RemoveRow = 1
		SetToMean = 2
	End Enum
	Public Enum OutlierProcessingTypeEnum
		Ignore = 0
		RemoveRow = 1
		ClipToThreshold = 2
	End Enum
	Public Enum ValueTypeEnum
		Unknown = 0
		BooleanValues = 1
		IntegerValues = 2
		DoubleValues = 3
		DateValues = 4
		StringValues = 5
		AllowAnyNumericValues = 6
		AllowAnyNumericRepresentations = 7
		NumberOfValueTypes = 8
	End Enum

	''' <summary>
	''' Each display array is indexed by the numeric enum value, so entry order must match the enum
	''' declarations. The grid and import-sample arrays each hold eight names, for ValueTypeEnum
	''' values 0 to 7.
	''' </summary>
	Public Shared MissingValueProcessingTypeEnumString() As String = {"Ignore", "Remove Row", "Set To Mean"}
	Public Shared OutlierProcessingTypeEnumString() As String = {"Ignore", "Remove Row", "Clip to Threshold"}
     Public Shared UsageTypeEnumString() As String = {"Unset", "Ignored", "Input", "Desired", "Desired/Input"}
     Public Shared ValueTypeEnumStringForGrid() As String = {"Unknown", "Boolean", "Integer", "Double", "Date", "String", "Any Number", "Any Non-String"}
     Public Shared ValueTypeEnumStringForImportSample() As String = {"Unknown", "Boolean", "Integer", "Double", "Date-Converted", "String", "Any-Number", "Any-Nonstring"}

	Public Const UNIQUEVALUES_FOR_UNARYENCODING_DEFAULT As Integer = 10
	Public Const UNIQUEVALUES_FOR_UNARYENCODING_MAXIMUM As Integer = 100
	''' <summary>
	''' ValueStratificationKey uses STEP as its band width and MAXIMUM as its top band edge, both
	''' measured in standard deviations.
	''' </summary>
	Public Const DISTRIBUTION_STANDARDDEVIATION_MAXIMUM As Double = 5.0
	Public Const DISTRIBUTION_STANDARDDEVIATION_STEP As Double = 0.5
	Public Const MISSINGVLAUES_MAXIMUMPERCENT As Double = 0.1


	Protected m_Name As String
     Protected m_ProjectDataTableID As Integer

     Protected m_Usage As UsageTypeEnum
     Protected m_ValueType As ValueTypeEnum
     Protected m_UnaryEncoded As Boolean
     Protected m_RawProjectColumnID As Integer		'used to relate imported ExcelColumns to ProjectColumns, and used as foreign key to allow on update cascades for unary encoding
     Protected m_UnaryEncodingSourceValue As String

	Protected m_MissingValueProcessingType As MissingValueProcessingTypeEnum
	Protected m_OutlierProcessingType As OutlierProcessingTypeEnum
	Protected m_OutlierProcessingDeviations As Double
	Protected m_OutlierSetDeviationsToDefault As Boolean
	Protected m_OutlierMinimumThreshold As Double
	Protected m_OutlierMaximumThreshold As Double

	Protected m_Statistics_Average As Double
	Protected m_Statistics_StandardDeviation As Double
     Protected m_Statistics_UniqueValueCount As Long
     Protected m_Statistics_NullCount As Long
     Protected m_Statistics_OutliersLow As Long
     Protected m_Statistics_OutliersHigh As Long
	Protected m_Statistics_Minimum As Double
     Protected m_Statistics_Maximum As Double

	''' <summary>
	''' Each string equals the name of the matching m_ field without its prefix.
	''' </summary>
	Public Const s_Name As String = "Name"
     Public Const s_ProjectDataTableID As String = "ProjectDataTableID"

     Public Const s_Usage As String = "Usage"
     Public Const s_ValueType As String = "ValueType"
     Public Const s_RawProjectColumnID As String = "RawProjectColumnID"
     Public Const s_UnaryEncodingSourceValue As String = "UnaryEncodingSourceValue"
     Public Const s_UnaryEncoded As String = "UnaryEncoded"
     Public Const s_MissingValueProcessingType As String = "MissingValueProcessingType"
	Public Const s_OutlierProcessingType As String = "OutlierProcessingType"
	Public Const s_OutlierProcessingDeviations As String = "OutlierProcessingDeviations"
	Public Const s_OutlierSetDeviationsToDefault As String = "OutlierSetDeviationsToDefault"
	Public Const s_OutlierMinimumThreshold As String = "OutlierMinimumThreshold"
	Public Const s_OutlierMaximumThreshold As String = "OutlierMaximumThreshold"
	Public Const s_Statistics_Average As String = "Statistics_Average"
	Public Const s_Statistics_StandardDeviation As String = "Statistics_StandardDeviation"
	Public Const s_Statistics_UniqueValueCount As String = "Statistics_UniqueValueCount"
	Public Const s_Statistics_NullCount As String = "Statistics_NullCount"
	Public Const s_Statistics_OutliersLow As String = "Statistics_OutliersLow"
	Public Const s_Statistics_OutliersHigh As String = "Statistics_OutliersHigh"
	Public Const s_Statistics_Minimum As String = "Statistics_Minimum"
	Public Const s_Statistics_Maximum As String = "Statistics_Maximum"


     Public Sub New()


	End Sub

     Public Sub New(ByVal projectDataTableID As Integer, ByVal columnName As String, ByVal valueType As ValueTypeEnum, ByVal columnUsage As UsageTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        m_ProjectDataTableID = projectDataTableID
        m_Name = columnName
        m_ValueType = valueType
        m_Usage = columnUsage

        If m_ValueType = ValueTypeEnum.StringValues Then
           'must have string values set before each column before any rows can be added so make every string
           'column unary encoded, then enumerate the unique values later if requested
           m_UnaryEncoded = True
        End If

     End Sub

	Public ReadOnly Property DisplayName As String
		Get
			DisplayName = m_Name
		End Get
	End Property

	Public ReadOnly Property IsDateData As Boolean
		Get
			IsDateData = (m_ValueType = ValueTypeEnum.DateValues)
		End Get
	End Property


	Public ReadOnly Property IsIgnored As Boolean
		Get
			' Unset counts as not included, so IsIgnored is True for Unset as well as for Ignored.
			IsIgnored = Not (Me.IsIncluded)
		End Get
	End Property
	Public ReadOnly Property IsIncluded As Boolean
		Get
			IsIncluded = (m_Usage = UsageTypeEnum.Input Or m_Usage = UsageTypeEnum.Desired Or m_Usage = UsageTypeEnum.InputAndOffsetDesired)
		End Get
	End Property
	Public ReadOnly Property IsNumericColumn As Boolean
		Get
			' AllowAnyNumericValues and AllowAnyNumericRepresentations are not treated as numeric
			' here.
			IsNumericColumn = (m_ValueType = ValueTypeEnum.IntegerValues Or m_ValueType = ValueTypeEnum.DoubleValues)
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

     ''' <summary>
     ''' The Integer field widens to Long on return.
     ''' </summary>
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

	Public ReadOnly Property Statistics_NullCount As Integer
		Get
			' The Long count is narrowed to Integer; with integer overflow checks on, as by
			' default, a count above Integer.MaxValue raises OverflowException.
			Statistics_NullCount = m_Statistics_NullCount
		End Get
	End Property
	Public ReadOnly Property Statistics_OutliersHigh As Integer
		Get
			Statistics_OutliersHigh = m_Statistics_OutliersHigh
		End Get
	End Property
	Public ReadOnly Property Statistics_OutliersLow As Integer
		Get
			Statistics_OutliersLow = m_Statistics_OutliersLow
		End Get
	End Property

	Public ReadOnly Property Statistics_StandardDeviation As Double
		Get
			Statistics_StandardDeviation = m_Statistics_StandardDeviation
		End Get
	End Property


	Public ReadOnly Property Statistics_UniqueValueCount As Integer
		Get
			Statistics_UniqueValueCount = m_Statistics_UniqueValueCount
		End Get
	End Property

	Public ReadOnly Property UnaryEncoded As Boolean
		Get
			UnaryEncoded = m_UnaryEncoded
		End Get
	End Property
	Public ReadOnly Property UnaryEncodingSourceValue(Optional returnTrueOnly As Boolean = True) As String
		Get
			UnaryEncodingSourceValue = m_UnaryEncodingSourceValue
			' With returnTrueOnly, the text before the first "|" is returned, so "Red|Blue" gives
			' "Red". With no "|", or one at position 0, the whole string comes back. A field of
			' Nothing makes IndexOf throw here.
			If returnTrueOnly Then
				Dim loc As Integer = m_UnaryEncodingSourceValue.IndexOf("|")
				If loc > 0 Then
					UnaryEncodingSourceValue = m_UnaryEncodingSourceValue.Substring(0, loc)
				End If
			End If
		End Get
	End Property
	Public ReadOnly Property Usage As UsageTypeEnum
		Get
			Usage = m_Usage
		End Get
	End Property
     Public Function SetUsage(ByVal value As UsageTypeEnum) As Boolean
        ' The result is always True and does not report whether the usage actually changed.
        Dim bSuccess As Boolean = True

        If value <> m_Usage Then
           m_Usage = value
        End If

        SetUsage = bSuccess
     End Function

     Public ReadOnly Property ValueType As ValueTypeEnum
        Get
           ValueType = m_ValueType
        End Get
     End Property
     Public Function ValueStratificationKey(ByVal value As Object) As String
        ' Unary-encoded columns use the value itself, converted to String, as the key.
        If Me.UnaryEncoded Then
           ValueStratificationKey = value
        ElseIf Me.ValueType = ValueTypeEnum.BooleanValues Then
           ' Boolean columns test the value for truth directly, giving "T" or "F".
           If value Then
              ValueStratificationKey = "T"
           Else
              ValueStratificationKey = "F"
           End If
        ElseIf Me.ValueType = ValueTypeEnum.DoubleValues Or Me.ValueType = ValueTypeEnum.IntegerValues Then
           'this number is based on the number of STDEVs away from Mean this valueKey belongs to
           ' valueKey 0 belows to everything less than Mean - 5 STDEVs
           Dim bFound As Boolean

           ' Numeric keys are band numbers around the stored average in half-deviation steps: "0"
           ' lies below average - 5 deviations, "1" to "20" cover the bands from -5 to +5
           ' deviations, and "21" takes what matches no band. With average 10 and deviation 2, 0
           ' gives "0", 9 gives "9", 11 gives "12" and 25 gives "21".
           Dim nStdDev As Double = -5.0
           Dim nAdjacentStDev As Double = 0
           Dim nThisStdDev As Double = m_Statistics_Average + nStdDev * m_Statistics_StandardDeviation
           Dim nNextStDev As Double = 0
           Dim nLevel As Integer = 0
           bFound = False
           ' Anything below average - 5 deviations leaves nLevel at 0.
           If value < nThisStdDev Then
              bFound = True
           Else
              ' nAdjacentStDev grows by 0.5, which is exact in binary, so the loop runs exactly 20
              ' times and its last upper edge is 5.0.
              nAdjacentStDev = -4.5
              Do While nAdjacentStDev <= DISTRIBUTION_STANDARDDEVIATION_MAXIMUM
                 nLevel += 1
                 nNextStDev = m_Statistics_Average + nAdjacentStDev * m_Statistics_StandardDeviation

                 ' On a band edge below the average the value stays in the lower band; at or above
                 ' the average it moves to the upper band. So 9 (average - 0.5 deviations) stays
                 ' in band 9, while 11 skips band 11 and lands in band 12.
                 If value >= nThisStdDev AndAlso value <= nNextStDev Then
                    If value = nThisStdDev AndAlso nStdDev < 0 Then
                       'this case is handled below, and this belongs to the next stdDev region
                    ElseIf value = nNextStDev AndAlso nAdjacentStDev >= 0 Then
                       'this case is handled below, and this belongs to the next stdDev region
                    Else
                       bFound = True
                       Exit Do
                    End If
                 End If
                 nThisStdDev = nNextStDev
                 nStdDev = nAdjacentStDev
                 nAdjacentStDev += DISTRIBUTION_STANDARDDEVIATION_STEP
              Loop
              ' Values that match no band, such as those at or above average + 5 deviations, reach
              ' level 21 here. With a deviation of 0, every threshold equals the average, so any
              ' value not below it ends here.
              If bFound = False Then
                 nLevel += 1
              End If
           End If

           ValueStratificationKey = nLevel.ToString
        Else
           ' Every other value type shares the empty key.
           ValueStratificationKey = ""
        End If

     End Function

     Public Function UpdateCleaningSettings(ByVal nullProcessing As MissingValueProcessingTypeEnum, _
                                            ByVal outlierProcessing As OutlierProcessingTypeEnum, _
                                            ByVal defaultDeviations As Double, _
                                            Optional ByRef statisticsNeedUpdating As Boolean = False) As Boolean
        Dim bSuccess As Boolean = True
        ' The function always returns True because bSuccess never changes; the assignments inside
        ' the branches are overwritten at the end.
        UpdateCleaningSettings = True
        'update the missing values info
        If m_MissingValueProcessingType <> nullProcessing Then
           m_MissingValueProcessingType = nullProcessing
           UpdateCleaningSettings = True
        End If

        'update the outlier clipping info
        If m_OutlierProcessingType <> outlierProcessing Then
           m_OutlierProcessingType = outlierProcessing
           UpdateCleaningSettings = True
        End If

        ' Deviations are replaced by defaultDeviations only while m_OutlierSetDeviationsToDefault
        ' is True; otherwise the column keeps its own count.
        If m_OutlierSetDeviationsToDefault Then
           'set it if the outlier deviations is not already what is set
           If m_OutlierProcessingDeviations <> defaultDeviations Then
              m_OutlierProcessingDeviations = defaultDeviations
              UpdateCleaningSettings = True
              If m_ValueType = ValueTypeEnum.DoubleValues Or m_ValueType = ValueTypeEnum.IntegerValues Then
                 ' statisticsNeedUpdating is only ever set to True here and never reset, so a
                 ' caller should pass in False and check it afterwards. Only Double and Integer
                 ' columns raise it.
                 statisticsNeedUpdating = True
              End If
           End If
        End If

        UpdateCleaningSettings = bSuccess
     End Function

     Public Shared Function ConvertValueNameToValueType(ByVal valueName As String) As ValueTypeEnum
        ConvertValueNameToValueType = ValueTypeEnum.Unknown

        ' The loop walks ValueTypeEnum values 0 to 7 and compares names case-insensitively against
        ' the grid names. "any number" yields AllowAnyNumericValues, and a name with no match
        ' yields Unknown. A valueName of Nothing throws on ToLower.
        For nValueType As ValueTypeEnum = 0 To ValueTypeEnum.NumberOfValueTypes - 1
           If valueName.ToLower = ValueTypeEnumStringForGrid(nValueType).ToLower Then
              ConvertValueNameToValueType = nValueType
              Exit For
           End If
        Next
     End Function

End Class
