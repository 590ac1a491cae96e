' Holds the statistics of one experiment column for one data allocation set, persists them as a
' row, and keeps child rows for error distributions, worst-error samples, covariances and
' percentiles. Values arrive in separate passes. InitializeStatistics chooses which pass
' UpdateStatisticsWithCurrentValue will accept: the first pass accumulates counts, sum, min and
' max, and the second adds squared deviations from the resulting mean.
' UpdateCovarianceWithCurrentValues and UpdateOutputStatisticsWithCurrentValueAndDesired feed
' cross products and the nested NeuralStatisticsTally. FinalizeStatistics turns all of this into
' stored fields and child rows. The readers derive mean, deviation, correlation, percentiles and
' scores, and load child rows lazily on first use.
Option Explicit On
Imports System.Math

''' <summary>
''' Persistence runs through the Storage_* overrides below, which map each m_ field to the column
''' named by the matching s_ constant.
''' </summary>
Friend Class clsDPExperimentColumnStatistics
	Inherits clsDPObject

#Region "Description Constants"
	Public Const Object_ClassNameConst As String = "clsDPExperimentColumnStatistics"
	Public Const Object_ClassFriendlyNameConst As String = "Experiment Column Statistics"

	''' <summary>
	''' Also used by Storage_TableName and by the two shared query builders at the end of the class.
	''' </summary>
	Public Const Storage_TableNameConst As String = "ExperimentColumnStatistics"

#End Region

#Region "Protected Properties"

  Protected m_ExperimentColumnID As Integer
  ''' <summary>
  ''' Together with m_ExperimentColumnID this identifies the row;
  ''' Storage_VerifyIndices_ClassSpecific indexes the pair, and CrossCorrelation looks up the other
  ''' column's statistics in this same set.
  ''' </summary>
  Protected m_DataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum

  ''' <summary>
  ''' Counts non-null values seen in the first pass; it is the divisor for Mean and, less one, for
  ''' StandardDeviation and the stored covariances.
  ''' </summary>
  Protected m_CountOfValues As Integer
  Protected m_CountOfUnsetValues As Integer
  Protected m_SumOfValues As Double
  ''' <summary>
  ''' Clear seeds this with Double.MaxValue and m_MaxValue with Double.MinValue, so the first finite
  ''' value replaces both.
  ''' </summary>
  Protected m_MinValue As Double
  Protected m_MaxValue As Double
  ''' <summary>
  ''' Never computed here; it only changes through the Median setter or a reload.
  ''' </summary>
  Protected m_Median As Double
  ''' <summary>
  ''' Filled only in the second pass; -1 marks an overflow, which StandardDeviation reads as zero
  ''' deviation.
  ''' </summary>
  Protected m_SumOfSquaredErrors As Double
  Protected m_HaveNegatives As Boolean
  Protected m_HaveZeros As Boolean

  Protected m_Neural_Correlation As Double
  Protected m_Neural_MeanAbsoluteError As Double
  ''' <summary>
  ''' Clear sets these three and the ROC area to -10, and negative values act as "not computed" in
  ''' the readers and in ScoreMultiplier_Neural.
  ''' </summary>
  Protected m_Neural_MaxAbsoluteError As Double
  Protected m_Neural_MeanSquaredError As Double
  Protected m_Neural_AreaUnderROCCurve As Double
  ''' <summary>
  ''' Passed into every NeuralStatisticsTally.Add call, where it scales the error-deviation buckets
  ''' and sets the threshold for keeping samples, so it must be current before output values are
  ''' fed.
  ''' </summary>
  Protected m_Neural_Desired_StandardDeviation As Double
  ''' <summary>
  ''' The desired range is used only to build Neural_NormalizationBasis.
  ''' </summary>
  Protected m_Neural_Desired_MinimumValue As Double
  Protected m_Neural_Desired_MaximumValue As Double

  ''' <summary>
  ''' Created lazily by whichever method needs it first; it also owns the in-memory sample set.
  ''' </summary>
  Protected m_NeuralStatisticsTally As NeuralStatisticsTally
  ''' <summary>
  ''' Nothing means "not loaded yet"; Storage_LoadNeuralErrorDistributions fills it only in that
  ''' case.
  ''' </summary>
  Protected m_NeuralErrorDistributions As List(Of clsDPExperimentColumnStatisticsDistribution)

  ''' <summary>
  ''' Set by every mutating method and cleared by Storage_Write_ClassSpecific; FinalizeStatistics
  ''' and UpdateNeuralDesiredStatistics call HandleChange only while it is set.
  ''' </summary>
  Protected m_Changed As Boolean

  ''' <summary>
  ''' Covariance changed is another flag that triggers HandleCovarianceChanged. 
  ''' It needs a separate flag (rather than just Changed) 
  ''' because that requires another database entry.
  ''' </summary>
  Protected m_CovarianceChanged As Boolean

  ''' <summary>
  ''' Dictionary of column ID/sum of error products pairs
  ''' </summary>
  ''' <remarks>
  ''' Columns with zero covariances are not recorded
  ''' </remarks>
  Protected m_SumOfErrorProductsDictionary As Dictionary(Of Integer, Double)

  ''' <summary>
  ''' Dictionary of columnID/cross-correlation pairs computed lazily
  ''' </summary>
  Protected m_CrossCorrelationDictionary As Dictionary(Of Integer, Double)

  ''' <summary>
  ''' Set by InitializeStatistics; UpdateStatisticsWithCurrentValue ignores any call whose column
  ''' state differs from this value.
  ''' </summary>
  Protected m_CanUpdateState As clsDPExperimentColumn.ColumnStateEnum
  ''' <summary>
  ''' Maps a percentile to its value. Nothing means not loaded yet. An empty dictionary counts as
  ''' loaded, so Storage_LoadPercentiles will not query again.
  ''' </summary>
  Protected m_Percentiles As Dictionary(Of Double, Double)

#End Region

#Region "Public Constants"

  ''' <summary>
  ''' Column names used by reload, write, table verification and the query builders; renaming one
  ''' changes the stored schema.
  ''' </summary>
  Public Const s_ExperimentColumnID As String = "ExperimentColumnID"
  Public Const s_DataAllocationSet As String = "DataAllocationSet"
  Public Const s_CountOfValues As String = "CountOfValues"
  Public Const s_CountOfUnsetValues As String = "CountOfUnsetValues"
  Public Const s_SumOfValues As String = "SumOfValues"
  Public Const s_MinValue As String = "MinValue"
  Public Const s_MaxValue As String = "MaxValue"
  Public Const s_Median As String = "Median"
  Public Const s_SumOfSquaredErrors As String = "SumOfSquaredErrors"
  Public Const s_HaveNegatives As String = "HaveNegatives"
  Public Const s_HaveZeros As String = "HaveZeros"

  Public Const s_Neural_Correlation As String = "Neural_Correlation"
  Public Const s_Neural_MeanSquaredError As String = "Neural_MeanSquaredError"
  Public Const s_Neural_MeanAbsoluteError As String = "Neural_MeanAbsoluteError"
  Public Const s_Neural_MaxAbsoluteError As String = "Neural_MaxAbsoluteError"
  Public Const s_Neural_AreaUnderROCCurve As String = "Neural_AreaUnderROCCurve"
  Public Const s_Neural_Desired_StandardDeviation As String = "Neural_Desired_StandardDeviation"
  Public Const s_Neural_Desired_MinimumValue As String = "Neural_Desired_MinimumValue"
  Public Const s_Neural_Desired_MaximumValue As String = "Neural_Desired_MaximumValue"

#End Region

#Region "Object---Construction and Destruction"

  ''' <summary>
  ''' Builds an empty object with no storage access.
  ''' </summary>
  Public Sub New()

    MyBase.New(False)

  End Sub

  ''' <summary>
  ''' Fills the fields from the current row of the wrapper through Storage_Reload, which reaches
  ''' Storage_Reload_ClassSpecific.
  ''' </summary>
  Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)

    MyBase.New(False)

    Storage_Reload(dataWrapper, "")

  End Sub

  ''' <summary>
  ''' Sets the identity and marks the object changed before Storage_Add inserts a new row. The
  ''' connection is ByRef, so the caller's wrapper may be replaced.
  ''' </summary>
  Public Sub New(ByVal experimentColumnID As Integer, ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

    MyBase.New(False)

    m_ExperimentColumnID = experimentColumnID
    m_DataAllocationSet = dataAllocationSet

    m_Changed = True

    Storage_Add(connection, "")

  End Sub

  ''' <summary>
  ''' Resets every field to the state a fresh accumulation expects: inverted min/max seeds, negative
  ''' neural error sentinels, and no loaded children or caches.
  ''' </summary>
  Public Overrides Function Clear() As Boolean

    Dim success As Boolean = Clear_Object()

    m_ExperimentColumnID = 0
    m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.All

    m_CountOfUnsetValues = 0
    m_CountOfValues = 0
    m_MaxValue = Double.MinValue
    m_MinValue = Double.MaxValue
    m_Median = 0.0#
    m_SumOfValues = 0.0#
    m_SumOfSquaredErrors = 0.0#
    m_HaveNegatives = False
    m_HaveZeros = False

    m_Neural_Correlation = 0.0#
    ' While this stays negative, Neural_RootMeanSquaredError returns -1 and ScoreMultiplier_Neural
    ' returns 0 with basis "n/a".
    m_Neural_MeanSquaredError = -10.0#
    m_Neural_MeanAbsoluteError = -10.0#
    m_Neural_MaxAbsoluteError = -10.0#
    m_Neural_AreaUnderROCCurve = -10.0#
    m_Neural_Desired_StandardDeviation = 0.0#
    m_Neural_Desired_MinimumValue = 0.0#
    m_Neural_Desired_MaximumValue = 0.0#

    m_NeuralStatisticsTally = Nothing
    m_NeuralErrorDistributions = Nothing

    m_SumOfErrorProductsDictionary = Nothing
    m_CrossCorrelationDictionary = Nothing

    m_Percentiles = Nothing

    m_Changed = False
    m_CovarianceChanged = False

    ' UpdateStatisticsWithCurrentValue compares this with the state passed in, so
    ' InitializeStatistics has to run before a pass starts.
    m_CanUpdateState = clsDPExperimentColumn.ColumnStateEnum.Unavailable

    Return success

  End Function

  ''' <summary>
  ''' Releases each loaded distribution and keeps going if one fails, then drops the list so the
  ''' next Neural_ErrorDistribution reads it again from the database.
  ''' </summary>
  Public Overrides Function ReleaseResources() As Boolean

    Dim success As Boolean = MyBase.ReleaseResources()

    Try
      If (m_NeuralErrorDistributions IsNot Nothing) Then
        For Each info As clsDPExperimentColumnStatisticsDistribution In m_NeuralErrorDistributions
          If (info.ReleaseResources() = False) Then
            success = False
          End If
        Next
        m_NeuralErrorDistributions = Nothing
      End If
    Catch Excep As Exception
      success = False
    End Try

    Return success

  End Function

#End Region

#Region "Object---Public Properties"

  Public Overrides ReadOnly Property Object_ClassID As clsDPObject.ObjectClassIDEnum
    Get

      Return clsDPObject.ObjectClassIDEnum.ExperimentColumnStatistics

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
  ''' Uses ReportString as the source text and prefixes "Statistics: " only when the text is meant
  ''' for email.
  ''' </summary>
  Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
    Get

      Object_MessageSourceText = Me.ReportString
      If (includeTypeForEmail) Then
        Object_MessageSourceText = "Statistics: " & Object_MessageSourceText
      End If

    End Get
  End Property

#End Region

#Region "Object---Public Methods and Functions"

  Public Overrides ReadOnly Property ReportString As String
    Get

      ' Joins the experiment column ID and the allocation set with a slash; it also serves as the
      ' message source text.
      Return m_ExperimentColumnID & "/" & m_DataAllocationSet

    End Get
  End Property

  ''' <summary>
  ''' The stored count is an Integer, but it is exposed as Double.
  ''' </summary>
  Public ReadOnly Property CountOfUnsetValues As Double
    Get

      Return m_CountOfUnsetValues

    End Get
  End Property

  Public ReadOnly Property CountOfValues As Double
    Get

      Return m_CountOfValues

    End Get
  End Property

  ''' <summary>
  ''' Returns Pearson's r with another column as covariance / (stdevX * stdevY). The covariance is
  ''' read from the pair's covariance row, which HandleCovarianceChanged writes. Results are cached
  ''' per column ID. Example: covariance 6, stdevX 2, stdevY 4 gives 0.75. valueOnNotAvailable is
  ''' returned when there are fewer than two values, the sum of squares is not finite, the other
  ''' statistics or the covariance row are missing, or either deviation is zero.
  ''' </summary>
  Public ReadOnly Property CrossCorrelation(ByVal columnID As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal valueOnNotAvailable As Double = 0) As Double
    Get

      CrossCorrelation = valueOnNotAvailable

      ' A -1 overflow marker passes this test, but StandardDeviation then returns 0, so the
      ' zero-deviation branch below handles it.
      If ((m_CountOfValues <= 1) OrElse (Double.IsInfinity(m_SumOfSquaredErrors)) OrElse (Double.IsNaN(m_SumOfSquaredErrors))) Then

        Return valueOnNotAvailable

      End If

      If ((m_CrossCorrelationDictionary IsNot Nothing) AndAlso (m_CrossCorrelationDictionary.ContainsKey(columnID))) Then

        CrossCorrelation = m_CrossCorrelationDictionary.Item(columnID)

      Else

        ' Loads the other column's statistics for the same allocation set as this object.
        Dim columnStatistics As clsDPExperimentColumnStatistics = Database_ExperimentColumnStatisticsForExperimentColumnIDAndDataAllocationSet(columnID, m_DataAllocationSet, connection)

        If (columnStatistics IsNot Nothing) Then
          Dim stdevX = StandardDeviation
          Dim stdevY = columnStatistics.StandardDeviation

          ' Correlation is undefined when either series is constant. The caller's default is
          ' cached, so later calls return that first default whatever default they pass.
          If (stdevX = 0) OrElse (stdevY = 0) Then

            If (m_CrossCorrelationDictionary Is Nothing) Then m_CrossCorrelationDictionary = New Dictionary(Of Integer, Double)
            m_CrossCorrelationDictionary.Add(columnID, CrossCorrelation)

          Else

            ' Double.MaxValue stands for "no covariance row found" and skips the division below.
            Dim Covariance As Double = Double.MaxValue
            ' The pair is keyed by the two statistics row IDs, not by the experiment column IDs.
            Dim queryString As String = clsDPExperimentColumnStatisticsCovariance.QueryStringForExperimentColumnStatisticsPair(m_ID, columnStatistics.ID)

            If (queryString <> "") Then

              Dim covarianceWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

              Try
                If Not covarianceWrapper.EOF() Then

                  Covariance = covarianceWrapper.Value("Covariance", False)

                End If

              Catch Excep As Exception

                covarianceWrapper.Close()
                covarianceWrapper = Nothing

              End Try

            End If

            If (Covariance <> Double.MaxValue) Then

              ' For example, covariance -1.5 with deviations 1 and 3 gives -0.5.
              CrossCorrelation = Covariance / (stdevX * stdevY)

              ' Only values inside [-1, 1], plus a rounding tolerance, are cached. A value outside
              ' that range is still returned, but it is recomputed on every call.
              If (Math.Abs(CrossCorrelation) <= 1.0000001) Then

                If (m_CrossCorrelationDictionary Is Nothing) Then m_CrossCorrelationDictionary = New Dictionary(Of Integer, Double)
                m_CrossCorrelationDictionary.Add(columnID, CrossCorrelation)

              End If

            End If

          End If

        End If

      End If

    End Get
  End Property

  Public ReadOnly Property HaveNegatives As Boolean
    Get

      Return m_HaveNegatives

    End Get
  End Property

  ''' <summary>
  ''' Reports whether any percentile is held in memory and, if allowed, tries one load first.
  ''' Because loading happens only while m_Percentiles is Nothing, an empty dictionary left by
  ''' SetPercentile or Storage_Delete_Percentiles is not reloaded.
  ''' </summary>
  Public Function HavePercentiles(Optional ByVal loadOnNotFound As Boolean = True, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    HavePercentiles = ((m_Percentiles IsNot Nothing) AndAlso (m_Percentiles.Count > 0))

    If (Not HavePercentiles) AndAlso (loadOnNotFound) Then

      If (Storage_LoadPercentiles(connection)) Then

        HavePercentiles = ((m_Percentiles IsNot Nothing) AndAlso (m_Percentiles.Count > 0))

      End If

    End If

  End Function

  Public ReadOnly Property HaveZeros As Boolean
    Get

      Return m_HaveZeros

    End Get
  End Property

  Public ReadOnly Property MaxValue As Double
    Get

      Return m_MaxValue

    End Get
  End Property

  Public ReadOnly Property Mean As Double
    Get

      ' Returns 0 when nothing was counted. Because the first pass saturates the sum at
      ' ±Double.MaxValue, an overflowed sum gives a very large mean rather than an infinite one.
      If (m_CountOfValues <= 0) OrElse (Double.IsInfinity(m_SumOfValues)) OrElse (Double.IsNaN(m_SumOfValues)) Then

        Mean = 0.0#

      Else

        ' For example, a sum of 10 over 4 values gives 2.5.
        Mean = (m_SumOfValues / m_CountOfValues)

      End If

    End Get
  End Property

  Public Property Median As Double
    Get

      Return m_Median

    End Get
    Set(ByVal value As Double)

      ' Setting the median marks the object changed; it is persisted when HandleChange next runs,
      ' for example from FinalizeStatistics.
      m_Median = value
      m_Changed = True

    End Set
  End Property

  Public ReadOnly Property MinValue As Double
    Get

      Return m_MinValue

    End Get
  End Property

  Public ReadOnly Property Neural_AreaUnderROCCurve As Double
    Get

      Return m_Neural_AreaUnderROCCurve

    End Get
  End Property

  Public ReadOnly Property Neural_Correlation As Double
    Get

      Return m_Neural_Correlation

    End Get
  End Property

  ''' <summary>
  ''' Returns the count in one of the 20 error-deviation buckets (index 0 to 19), loading the stored
  ''' distributions on first use. It returns -1 if loading fails or the index is out of range.
  ''' </summary>
  Public ReadOnly Property Neural_ErrorDistribution(ByVal index As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get

      Neural_ErrorDistribution = -1

      If (Storage_LoadNeuralErrorDistributions(connection)) Then

        If (index >= 0) AndAlso (index < m_NeuralErrorDistributions.Count) Then

          Neural_ErrorDistribution = m_NeuralErrorDistributions(index).CountOfValues

        End If

      End If

    End Get
  End Property

  Public ReadOnly Property Neural_MaxAbsoluteError As Double
    Get

      Return m_Neural_MaxAbsoluteError

    End Get
  End Property

  Public ReadOnly Property Neural_MeanAbsoluteError As Double
    Get

      Return m_Neural_MeanAbsoluteError

    End Get
  End Property

  Public ReadOnly Property Neural_MeanSquaredError As Double
    Get

      Return m_Neural_MeanSquaredError

    End Get
  End Property

  ''' <summary>
  ''' Returns the variance in the actual minimum and maximum values to generate a basis for normalization of the various error metrics
  ''' </summary>
  Public ReadOnly Property Neural_NormalizationBasis As Double
    Get

      ' The basis is max - min of the desired values, or 1 when that range is empty or inverted,
      ' so it is always positive. For example, min 2 and max 7 give 5.
      If (m_Neural_Desired_MaximumValue <= m_Neural_Desired_MinimumValue) Then

        Neural_NormalizationBasis = 1.0#

      Else

        Neural_NormalizationBasis = (m_Neural_Desired_MaximumValue - m_Neural_Desired_MinimumValue)

      End If

    End Get
  End Property

  Public ReadOnly Property Neural_NormalizedMeanAbsoluteError As Double
    Get

      ' Since the basis is always positive, this branch applies whenever the mean absolute error
      ' has been computed. For example, 0.5 / 5 gives 0.1. A negative error gives 0 when no values
      ' were counted and -1 otherwise.
      If (Neural_NormalizationBasis > 0) AndAlso (m_Neural_MeanAbsoluteError >= 0) Then

        Neural_NormalizedMeanAbsoluteError = (m_Neural_MeanAbsoluteError / Neural_NormalizationBasis)

      ElseIf (m_CountOfValues = 0) Then

        Neural_NormalizedMeanAbsoluteError = 0.0#

      ElseIf (Neural_NormalizationBasis = 0.0#) Then

        Neural_NormalizedMeanAbsoluteError = m_Neural_MeanAbsoluteError

      Else

        Neural_NormalizedMeanAbsoluteError = -1.0#

      End If

    End Get
  End Property

  Public ReadOnly Property Neural_NormalizedRootMeanSquaredError As Double
    Get

      ' Root of the mean squared error divided by the basis; for example, MSE 4 with basis 5 gives
      ' 2 / 5 = 0.4. A negative MSE means not computed and follows the same fallbacks as the mean
      ' absolute error.
      If (Neural_NormalizationBasis > 0) AndAlso (m_Neural_MeanSquaredError >= 0) Then

        Neural_NormalizedRootMeanSquaredError = Math.Sqrt(m_Neural_MeanSquaredError) / Neural_NormalizationBasis

      ElseIf (m_CountOfValues = 0) Then

        Neural_NormalizedRootMeanSquaredError = 0.0#

      ElseIf (Neural_NormalizationBasis = 0.0#) Then

        Neural_NormalizedRootMeanSquaredError = Math.Sqrt(m_Neural_MeanSquaredError)

      Else

        Neural_NormalizedRootMeanSquaredError = -1.0#

      End If

    End Get
  End Property

  Public ReadOnly Property Neural_RootMeanSquaredError As Double
    Get

      ' The square root is taken only for a non-negative MSE; the -10 sentinel and other negative
      ' values give -1.
      If (m_Neural_MeanSquaredError >= 0) Then

        Neural_RootMeanSquaredError = Math.Sqrt(m_Neural_MeanSquaredError)

      Else

        Neural_RootMeanSquaredError = -1.0#

      End If

    End Get
  End Property

  Public ReadOnly Property GetPercentile(ByVal percentile As Double, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      ' Looks up the percentile key exactly as a Double, loading stored percentiles first if they
      ' have not been loaded yet.
      If (Storage_LoadPercentiles(connection)) Then

        If (m_Percentiles.ContainsKey(percentile)) Then

          GetPercentile = m_Percentiles.Item(percentile)

        Else

          GetPercentile = Double.MaxValue

        End If

      Else

        GetPercentile = Double.MaxValue

      End If

      ' Double.MaxValue marks "not found". Percentiles 0, 50 and 100 then fall back to MinValue,
      ' Median and MaxValue, and any other missing percentile returns Double.MaxValue.
      If (GetPercentile = Double.MaxValue) Then

        If (percentile = 0) Then

          GetPercentile = MinValue

        ElseIf (percentile = 50) Then

          GetPercentile = Median

        ElseIf (percentile = 100) Then

          GetPercentile = MaxValue

        End If

      End If

    End Get
  End Property

  ''' <summary>
  ''' Builds the start of a SQL scoring query. For each stored sample row it adds two CASE branches
  ''' that take |column - desired| and cap it at that sample's absolute error, and a SUM adds them
  ''' up. maxScore returns the sum of the caps, which is the total reached when every sampled row is
  ''' at least as far off as before. Example: a sample with RowID 7, desired 2 and error 0.5
  ''' produces "WHEN ID=7 AND ABS(col-2)&lt;0.5 THEN ABS(col-2)". A column value of 2.2 then
  ''' contributes 0.2 toward a maxScore of 0.5.
  ''' </summary>
  Public Function SamplesQuery(ByVal columnName As String, Optional ByRef maxScore As Double = 0.0#, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String

    maxScore = 0.0#

    If (Storage_LoadSamples(connection)) AndAlso (m_NeuralStatisticsTally.Samples().Count > 0) Then

      SamplesQuery = "SELECT SUM(CASE"

      For Each currentSample As clsDPExperimentColumnStatisticsSample In m_NeuralStatisticsTally.Samples()

        ' Each number is written once, in the invariant form the database reads, whatever the culture.
        Dim desiredValue As String = g_DBAccess.DatabaseValue_Double(Math.Abs(currentSample.DesiredValue))
        Dim absoluteError As String = g_DBAccess.DatabaseValue_Double(currentSample.AbsoluteError)

        ' For a negative desired value the literal is written as its absolute value added to the
        ' column; ABS(col + |d|) equals ABS(col - d), so the distance is the same.
        If (currentSample.DesiredValue < 0) Then

          SamplesQuery &= " WHEN ID=" & currentSample.RowID & " AND ABS(" & columnName & "+" & desiredValue & ")<" & absoluteError & " THEN ABS(" & columnName & "+" & desiredValue & ")"
          SamplesQuery &= " WHEN ID=" & currentSample.RowID & " AND ABS(" & columnName & "+" & desiredValue & ")>=" & absoluteError & " THEN " & absoluteError

        Else

          SamplesQuery &= " WHEN ID=" & currentSample.RowID & " AND ABS(" & columnName & "-" & desiredValue & ")<" & absoluteError & " THEN ABS(" & columnName & "-" & desiredValue & ")"
          SamplesQuery &= " WHEN ID=" & currentSample.RowID & " AND ABS(" & columnName & "-" & desiredValue & ")>=" & absoluteError & " THEN " & absoluteError

        End If

        maxScore += currentSample.AbsoluteError

      Next

      ' The text ends after FROM, so the caller must append the table and any filter; rows not
      ' listed in a WHEN branch add 0.
      SamplesQuery &= " ELSE 0 END) FROM "

    Else

      ' An empty string means there were no samples, or they could not be loaded; maxScore stays 0
      ' in that case.
      SamplesQuery = ""

    End If

  End Function

  ''' <summary>
  ''' Blends the neural metrics into one score. The terms are the correlation clamped at 0 (weight
  ''' 3), 1 - log10(1 + RMSE) clamped at 0 (weight 2) and 1 - log10(1 + MAE) clamped at 0 (weight
  ''' 1), divided by 6. Each error term reaches 0 once its error is 9 or more. Example: correlation
  ''' 0.8, MSE 0.01 and MAE 0.05 give (2.4 + 2*0.9586 + 0.9788) / 6 ≈ 0.883.
  ''' </summary>
  Public Function ScoreMultiplier_Neural(ByVal projectType As clsDPProject.ProjectTypeEnum, Optional ByRef scoreBasisString As String = "") As Double

    Dim normalizedMeanSquaredError As Double
    Dim normalizedMeanAbsoluteError As Double
    Dim correlationWeight As Double

    ScoreMultiplier_Neural = 0.0#
    scoreBasisString = ""

    If (m_Neural_MeanSquaredError >= 0.0#) Then

      correlationWeight = Math.Max(m_Neural_Correlation, 0.0#)
      normalizedMeanSquaredError = Math.Max(1.0# - Math.Log10(1.0# + Math.Sqrt(m_Neural_MeanSquaredError)), 0.0#)
      normalizedMeanAbsoluteError = Math.Max(1.0# - Math.Log10(1.0# + m_Neural_MeanAbsoluteError), 0.0#)

      ScoreMultiplier_Neural = (((correlationWeight * 3.0#) + (normalizedMeanSquaredError * 2.0#) + (normalizedMeanAbsoluteError * 1.0#)) / 6.0#)

      ' Records each input and its derived term to three decimals, so the score can be explained
      ' when displayed.
      scoreBasisString = "3*Correl(" & m_Neural_Correlation.ToString("F3") & ")+2*NRMSE(" & m_Neural_MeanSquaredError.ToString("F3") & ":" & normalizedMeanSquaredError.ToString("F3") & ")+1*MAE(" & m_Neural_MeanAbsoluteError.ToString("F3") & ":" & normalizedMeanAbsoluteError.ToString("F3") & ")"

      If (projectType = clsDPProject.ProjectTypeEnum.Classification) Then

        ' For classification the ROC area gets weight 3 against the blended score; for example,
        ' AUROC 0.9 with blend 0.883 gives (2.7 + 0.883) / 4 ≈ 0.896.
        ScoreMultiplier_Neural = (((m_Neural_AreaUnderROCCurve * 3.0#) + (ScoreMultiplier_Neural * 1.0#)) / 4.0#)
        scoreBasisString = "3*AUROC(" & m_Neural_AreaUnderROCCurve.ToString("F3") & ")+[" & scoreBasisString & "]/6)"

      End If

    Else

      ScoreMultiplier_Neural = 0.0#
      scoreBasisString = "n/a"

    End If

  End Function

  ''' <summary>
  ''' Adds a percentile to memory and creates its stored row. It returns False and writes nothing if
  ''' the key is already present. Because the dictionary is created here, a later
  ''' Storage_LoadPercentiles will not read the stored rows for this object.
  ''' </summary>
  Public Function SetPercentile(ByVal percentile As Double, ByVal value As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    SetPercentile = True

    If (m_Percentiles Is Nothing) Then m_Percentiles = New Dictionary(Of Double, Double)

    If (m_Percentiles.ContainsKey(percentile)) Then

      SetPercentile = False

    Else

      m_Percentiles.Add(percentile, value)

      ' CInt rounds the key to an integer for the stored row, while the in-memory key keeps any
      ' fraction.
      Dim percentileObject As New clsDPExperimentColumnStatisticsPercentile(m_ID, CInt(percentile), value, connection)

    End If

  End Function

  Public ReadOnly Property StandardDeviation As Double
    Get

      ' Sample standard deviation sqrt(SSE / (n - 1)). It returns 0 for fewer than two values, a
      ' negative overflow marker, or an infinite sum. Example: SSE 18 over 3 values gives a
      ' variance of 9 and a result of 3.
      If (m_CountOfValues <= 1) OrElse (Double.IsInfinity(m_SumOfSquaredErrors)) OrElse (m_SumOfSquaredErrors < 0) Then

        StandardDeviation = 0.0#

      Else

        Dim variance As Double = m_SumOfSquaredErrors / (m_CountOfValues - 1)

        If (variance > 0) Then

          StandardDeviation = Math.Sqrt(variance)

        Else

          StandardDeviation = 0.0#

        End If

      End If

    End Get
  End Property

  Public ReadOnly Property SumOfSquaredErrors As Double
    Get

      Return m_SumOfSquaredErrors

    End Get
  End Property

  ''' <summary>
  ''' Runs once the passes are done. When neural statistics are requested, it turns the tally's
  ''' threshold counts into running totals, copies the metrics, and replaces the 20 distribution
  ''' rows and up to 100 sample rows. It then persists the changed fields and the covariances. A
  ''' failure in one step does not stop the later steps. failMessage keeps the text of the last
  ''' failure.
  ''' </summary>
  Public Function FinalizeStatistics(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal needNeuralStatistics As Boolean = False, Optional ByVal dataAllocation As clsDPDataAllocation = Nothing) As Boolean

    Dim success As Boolean = True
    Dim failMessage As String = ""

    If (needNeuralStatistics) Then

      If (m_NeuralStatisticsTally Is Nothing) Then m_NeuralStatisticsTally = New NeuralStatisticsTally

      ' The tally's FinalizeStatistics rewrites its threshold arrays in place as running totals,
      ' so it must run only once per accumulated tally, before AreaUnderROCCurve is read.
      If (m_NeuralStatisticsTally.FinalizeStatistics()) Then

        m_Neural_Correlation = m_NeuralStatisticsTally.Correlation()
        m_Neural_MeanAbsoluteError = m_NeuralStatisticsTally.MeanAbsoluteError()
        m_Neural_MaxAbsoluteError = m_NeuralStatisticsTally.MaxAbsoluteError()
        m_Neural_MeanSquaredError = m_NeuralStatisticsTally.MeanSquaredError()
        m_Neural_AreaUnderROCCurve = m_NeuralStatisticsTally.AreaUnderROCCurve()

        m_Changed = True

        ' The old distribution rows are deleted first, so a finalize replaces them instead of
        ' adding to them; the delete also drops the in-memory list.
        If (Storage_Delete_NeuralErrorDistributions("", connection, Nothing)) Then

          Dim errorDistribution As clsDPExperimentColumnStatisticsDistribution

          m_NeuralErrorDistributions = New List(Of clsDPExperimentColumnStatisticsDistribution)

          ' One row is written per error-deviation bucket, matching the tally's 0 to 19 range; the
          ' first invalid bucket object stops the loop.
          For count As Integer = 0 To 19

            errorDistribution = New clsDPExperimentColumnStatisticsDistribution(m_ID, count, m_NeuralStatisticsTally.DistributionCount(count), connection)

            If (errorDistribution.IsValid) Then

              m_NeuralErrorDistributions.Add(errorDistribution)

            Else

              success = False
              failMessage = "Distribution storage failed."
              Exit For

            End If

          Next

        Else

          success = False
          failMessage = "Storage_Delete_Distributions failed."

        End If

        ' The clearMemory argument is False because the in-memory samples are exactly what gets
        ' written next; clearing them would leave nothing to store.
        If (Storage_Delete_Samples("", connection, Nothing, False)) Then

          ' The tally can hold more than 100 samples, but only the first 100 in set order are
          ' written.
          Dim sampleCount As Integer = Math.Min(m_NeuralStatisticsTally.Samples.Count, 100)

          For count As Integer = 0 To sampleCount - 1

            ' Each sample is tied to this row's ID before it is added to storage.
            m_NeuralStatisticsTally.Samples.ElementAtOrDefault(count).ExperimentColumnStatisticsID = m_ID

            If (Not m_NeuralStatisticsTally.Samples.ElementAtOrDefault(count).Storage_Add(connection, "")) Then

              success = False
              failMessage = "Sample storage failed."
              Exit For

            End If

          Next

        Else

          success = False
          failMessage = "Storage_Delete_Samples failed."

        End If

      Else

        success = False
        failMessage = "Tally FinalizeStatistics failed."

      End If

    End If

    ' The neural branch above sets m_Changed, so a neural finalize always reaches HandleChange.
    If (m_Changed) Then

      If (Not HandleChange(connection)) Then

        success = False
        failMessage = "HandleChange failed."

      End If

    End If

    ' Covariances are written separately because they go into their own rows.
    If (m_CovarianceChanged) Then

      If (Not HandleCovarianceChanged(connection)) Then

        success = False
        failMessage = "HandleCovarianceChanged failed."

      End If

    End If

    General_GenerateFailMessage(success, Reflection.MethodBase.GetCurrentMethod, failMessage, "")
    FinalizeStatistics = success

  End Function

  ''' <summary>
  ''' For each other column with an accumulated error-product sum, finds that column's statistics
  ''' row for the same allocation set and stores covariance = sum / (n - 1) if no row exists yet for
  ''' the pair. For example, a sum of 12 over 5 values stores 3. Existing covariance rows are left
  ''' as they are. A missing partner or query string marks failure, and the loop goes on to the next
  ''' column.
  ''' </summary>
  Protected Function HandleCovarianceChanged(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True

    ' At least two values are needed because the covariance divides by the count minus one.
    If (Me.m_CountOfValues > 1) Then

      Dim needToCloseConnection As Boolean = False
      ' Opens a connection only if one is not already supplied; the Finally below closes it only
      ' in that case.
      If (Database_OpenConnectionIfNeeded(connection, needToCloseConnection, True, True, "", 0)) Then

        Try

          ' FinalizeStatistics calls this only while m_CovarianceChanged is set, and
          ' UpdateCovarianceWithCurrentValues sets that flag only after creating the dictionary.
          For Each columnID As Integer In Me.m_SumOfErrorProductsDictionary.Keys

            Dim columnStatisticsID As Integer = Database_ExperimentColumnStatisticsIDForExperimentColumnIDAndDataAllocationSet(columnID, Me.m_DataAllocationSet, connection)

            If (columnStatisticsID > 0) Then

              Dim queryString As String = clsDPExperimentColumnStatisticsCovariance.QueryStringForExperimentColumnStatisticsPair(Me.m_ID, columnStatisticsID)

              ' Success would be no data and no error
              If (queryString <> "") Then

                ' The first check avoids taking the semaphore when the pair already has a row.
                If (Not g_DBAccess.QueryHasData(queryString, connection, False, True, Nothing)) Then

                  ' The named "Covariance" semaphore serializes inserts. The existence check is
                  ' repeated inside it, so two writers cannot both add the same pair.
                  If (g_DBAccess.GetSemaphore("Covariance", connection, clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.WaitUnlessStopped, 1, False, clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportAll)) Then

                    Try
                      If (Not g_DBAccess.QueryHasData(queryString, connection, False, True, Nothing)) Then

                        Dim covariance As New clsDPExperimentColumnStatisticsCovariance(Me.m_ID, columnStatisticsID, Me.m_SumOfErrorProductsDictionary.Item(columnID) / (Me.m_CountOfValues - 1), connection)

                      End If
                    Catch Excep As Exception
                      success = False
                    Finally
                      ' The semaphore is released even when creating the covariance throws.
                      g_DBAccess.ReleaseSemaphore("Covariance", connection, True, False, True)
                    End Try

                  Else

                    success = False

                  End If

                End If

              Else

                success = False

              End If

            Else

              success = False

            End If

          Next

        Catch Excep As Exception

          success = False

        Finally

          Database_CloseConnectionIfNeeded(connection, needToCloseConnection, True)

        End Try

      Else

        success = False

      End If

    End If

    HandleCovarianceChanged = success

  End Function

  ''' <summary>
  ''' Allows the values pass only while no values have been counted, and the second pass only while
  ''' the squared-error sum is still 0. Every other state leaves updates blocked, so statistics
  ''' already reloaded are not accumulated again. The function always returns True.
  ''' </summary>
  Public Function InitializeStatistics(ByVal columnState As clsDPExperimentColumn.ColumnStateEnum) As Boolean

    Dim success As Boolean = True

    m_CanUpdateState = clsDPExperimentColumn.ColumnStateEnum.Unavailable

    Select Case True

      Case (columnState = clsDPExperimentColumn.ColumnStateEnum.ValuesAvailable)

        If (m_CountOfValues = 0) Then m_CanUpdateState = columnState

      Case (columnState = clsDPExperimentColumn.ColumnStateEnum.SinglePassStatisticsAvailable)

        If (m_SumOfSquaredErrors = 0) Then m_CanUpdateState = columnState

    End Select

    Return success

  End Function

  ''' <summary>
  ''' Adds the cross product of deviations, (x - meanX)(y - meanY), for one row to the running sum
  ''' for otherColumnID. Rows with a null or non-finite value on either side are skipped. Example: x
  ''' 5 with mean 3 and y 1 with other mean 2 adds -2. Me.Mean is read on every call, so the first
  ''' pass must be complete before this runs.
  ''' </summary>
  Public Function UpdateCovarianceWithCurrentValues(ByVal value As Double, ByVal valueIsNull As Boolean, ByVal otherColumnID As Integer, ByVal otherValue As Double, ByVal otherValueIsNull As Boolean, ByVal otherMean As Double) As Boolean

    Dim success As Boolean = True

    If (Not valueIsNull) AndAlso (Not otherValueIsNull) AndAlso (Not Double.IsInfinity(value)) AndAlso (Not Double.IsNaN(value)) AndAlso (Not Double.IsInfinity(otherValue)) AndAlso (Not Double.IsNaN(otherValue)) Then

      If (m_SumOfErrorProductsDictionary Is Nothing) Then m_SumOfErrorProductsDictionary = New Dictionary(Of Integer, Double)

      Dim sum As Double = ((value - Me.Mean) * (otherValue - otherMean))

      If (m_SumOfErrorProductsDictionary.ContainsKey(otherColumnID)) Then

        m_SumOfErrorProductsDictionary.Item(otherColumnID) += sum

      Else

        m_SumOfErrorProductsDictionary.Add(otherColumnID, sum)

      End If

      m_CovarianceChanged = True

    End If

    Return success

  End Function

  ''' <summary>
  ''' Applies each of the three desired-value statistics only if it changed and is finite. A
  ''' non-finite change makes the result False, but the other valid changes are still applied.
  ''' HandleChange runs if anything, including an earlier change, left m_Changed set.
  ''' </summary>
  Public Function UpdateNeuralDesiredStatistics(ByVal stdev As Double, ByVal minValue As Double, ByVal maxValue As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True

    If (m_Neural_Desired_MinimumValue <> minValue) Then

      If (Double.IsNaN(minValue)) OrElse (Double.IsInfinity(minValue)) Then

        success = False

      Else

        m_Neural_Desired_MinimumValue = minValue
        m_Changed = True

      End If

    End If

    If (m_Neural_Desired_MaximumValue <> maxValue) Then

      If (Double.IsNaN(maxValue)) OrElse (Double.IsInfinity(maxValue)) Then

        success = False

      Else

        m_Neural_Desired_MaximumValue = maxValue
        m_Changed = True

      End If

    End If

    If (m_Neural_Desired_StandardDeviation <> stdev) Then

      If (Double.IsNaN(stdev)) OrElse (Double.IsInfinity(stdev)) Then

        success = False

      Else

        m_Neural_Desired_StandardDeviation = stdev
        m_Changed = True

      End If

    End If

    If (m_Changed) Then

      If (Not HandleChange(connection)) Then

        success = False

      End If

    End If

    General_GenerateFailMessage(success, Reflection.MethodBase.GetCurrentMethod, "", "")
    Return success

  End Function

  Public Function UpdateOutputStatisticsWithCurrentValueAndDesired(ByVal value As Double, ByVal desiredValue As Double, ByVal rowID As Integer) As Boolean

    Dim success As Boolean = True

    If (m_NeuralStatisticsTally Is Nothing) Then m_NeuralStatisticsTally = New NeuralStatisticsTally

    ' The tally records the pair with the current desired standard deviation; it returns False for
    ' NaN or infinite inputs.
    success = m_NeuralStatisticsTally.Add(desiredValue, value, m_Neural_Desired_StandardDeviation, rowID)

    Return success

  End Function

  ''' <summary>
  ''' Accepts a value only when columnState equals the state set by InitializeStatistics. States
  ''' below SinglePassStatisticsAvailable run the first pass, and SinglePassStatisticsAvailable runs
  ''' the second pass, which adds squared deviations from the first-pass mean. Other states are
  ''' ignored, and the result is always True.
  ''' </summary>
  Public Function UpdateStatisticsWithCurrentValue(ByVal value As Double, ByVal valueIsNull As Boolean, ByVal columnState As clsDPExperimentColumn.ColumnStateEnum) As Boolean

    Dim success As Boolean = True

    If (columnState = m_CanUpdateState) Then

      If (columnState < clsDPExperimentColumn.ColumnStateEnum.SinglePassStatisticsAvailable) Then

        If (valueIsNull) Then

          m_CountOfUnsetValues += 1

        Else

          ' Non-finite values are kept out of min and max but are still added to the sum and
          ' counted below.
          If (Not Double.IsInfinity(value)) AndAlso (Not Double.IsNaN(value)) AndAlso (value > m_MaxValue) Then

            m_MaxValue = value

          End If

          If (Not Double.IsInfinity(value)) AndAlso (Not Double.IsNaN(value)) AndAlso (value < m_MinValue) Then

            m_MinValue = value

          End If

          m_SumOfValues += value


          ' Saturates instead of carrying an infinity. NaN also maps to Double.MaxValue, so Mean
          ' stays finite.
          If (Double.IsPositiveInfinity(m_SumOfValues)) OrElse (Double.IsNaN(m_SumOfValues)) Then

            m_SumOfValues = Double.MaxValue

          ElseIf (Double.IsNegativeInfinity(m_SumOfValues)) Then

            m_SumOfValues = Double.MinValue

          End If


          m_CountOfValues += 1

          ' NaN fails both comparisons, so it sets neither flag.
          If (value < 0) Then

            m_HaveNegatives = True

          ElseIf (value = 0) Then

            m_HaveZeros = True

          End If

        End If

        m_Changed = True

      ElseIf (columnState = clsDPExperimentColumn.ColumnStateEnum.SinglePassStatisticsAvailable) Then

        If (Not valueIsNull) AndAlso (m_CountOfValues > 0) AndAlso (Not Double.IsInfinity(m_SumOfValues)) AndAlso (Not Double.IsNaN(m_SumOfValues)) Then

          ' Uses the first-pass mean; for example, the values 1, 2 and 6 (mean 3) add 4 + 1 + 9 =
          ' 14.
          m_SumOfSquaredErrors += ((value - (m_SumOfValues / m_CountOfValues)) ^ 2)

          ' -1 marks an overflow; StandardDeviation and CrossCorrelation then report no deviation.
          If (Double.IsNaN(m_SumOfSquaredErrors)) OrElse (Double.IsInfinity(m_SumOfSquaredErrors)) Then m_SumOfSquaredErrors = -1

          m_Changed = True

        End If

      End If

    End If

    GenerateFailMessage(success, "ExperimentColumnStatistics.UpdateStatisticsWithCurrentValue", "", "")
    UpdateStatisticsWithCurrentValue = success

  End Function

#End Region

#Region "Storage---Protected Methods and Functions"

  ''' <summary>
  ''' Deletes all four kinds of child rows and tries each one even if an earlier delete fails;
  ''' errorMessage is shared, so a later failure overwrites an earlier message.
  ''' </summary>
  Protected Overrides Function Storage_Delete_Children(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean

    Dim success As Boolean = True

    ' If the delete fails for one, still try to delete the others.
    If (Not Storage_Delete_NeuralErrorDistributions(errorMessage, connection, Nothing)) Then
      success = False
    End If

    If (Not Storage_Delete_Samples(errorMessage, connection, Nothing, True)) Then
      success = False
    End If

    If (Not Storage_Delete_Covariances(errorMessage, connection, Nothing)) Then
      success = False
    End If

    If (Not Storage_Delete_Percentiles(errorMessage, connection, Nothing, True)) Then
      success = False
    End If

    GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
    Storage_Delete_Children = success

  End Function

  ''' <summary>
  ''' Removes only the stored covariance rows for this ID; the in-memory product sums and the
  ''' correlation cache are left untouched.
  ''' </summary>
  Protected Function Storage_Delete_Covariances(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean

    Dim success As Boolean = True

    If (g_DBAccess IsNot Nothing) Then

      Dim queryString As String = clsDPExperimentColumnStatisticsCovariance.QueryStringToDeleteExperimentColumnStatisticsID(Me.m_ID)
      success = g_DBAccess.ExecuteSQL(queryString, errorMessage, connection, True, 30, False, False, 0)

    Else

      success = False
      errorMessage = "Database not available."

    End If

    Storage_Delete_Covariances = success

  End Function

  Protected Function Storage_Delete_NeuralErrorDistributions(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean

    Dim success As Boolean = True

    If (g_DBAccess IsNot Nothing) Then

      Dim queryString As String = clsDPExperimentColumnStatisticsDistribution.QueryStringToDeleteExperimentColumnStatisticsID(Me.m_ID)
      success = g_DBAccess.ExecuteSQL(queryString, errorMessage, connection, True, 30, False, False, 0)

    Else

      success = False
      errorMessage = "Database not available."

    End If

    ' The list is dropped whether or not the delete succeeded, so the next read goes back to the
    ' database.
    m_NeuralErrorDistributions = Nothing

    GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
    Storage_Delete_NeuralErrorDistributions = success

  End Function

  Protected Function Storage_Delete_Percentiles(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal threadController As clsDPThreadController = Nothing, Optional ByVal clearMemory As Boolean = True) As Boolean

    Dim success As Boolean = True

    If (g_DBAccess IsNot Nothing) Then

      Dim queryString As String = clsDPExperimentColumnStatisticsPercentile.QueryStringToDeleteExperimentColumnStatisticsID(Me.m_ID)
      success = g_DBAccess.ExecuteSQL(queryString, errorMessage, connection, True, 30, False, False, 0)
      ' Clearing leaves an empty but non-Nothing dictionary, which Storage_LoadPercentiles treats
      ' as already loaded.
      If (clearMemory) AndAlso (m_Percentiles IsNot Nothing) Then m_Percentiles.Clear()

    Else

      success = False
      errorMessage = "Database not available."

    End If

    GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
    Storage_Delete_Percentiles = success

  End Function

  Protected Function Storage_Delete_Samples(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal threadController As clsDPThreadController = Nothing, Optional ByVal clearMemory As Boolean = True) As Boolean

    Dim success As Boolean = True

    If (g_DBAccess IsNot Nothing) Then

      Dim queryString As String = clsDPExperimentColumnStatisticsSample.QueryStringToDeleteExperimentColumnStatisticsID(Me.m_ID)
      success = g_DBAccess.ExecuteSQL(queryString, errorMessage, connection, True, 30, False, False, 0)
      ' Clearing empties the tally's set, so the next Storage_LoadSamples call will query the
      ' stored samples again.
      If (clearMemory) AndAlso (m_NeuralStatisticsTally IsNot Nothing) Then m_NeuralStatisticsTally.Samples.Clear()

    Else

      success = False
      errorMessage = "Database not available."

    End If

    GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
    Storage_Delete_Samples = success

  End Function

  Protected Function Storage_LoadNeuralErrorDistributions(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True
    Dim failMessage As String = ""

    If (g_DBAccess Is Nothing) Then

      success = False
      failMessage = "Database not available."

    Else

      ' The load runs only once. The list is created before the query, so after a failed or
      ' partial load it stays as it is and is not retried.
      If (m_NeuralErrorDistributions Is Nothing) Then

        m_NeuralErrorDistributions = New List(Of clsDPExperimentColumnStatisticsDistribution)

        Dim sqlString As String = clsDPExperimentColumnStatisticsDistribution.QueryStringForExperimentColumnStatisticsID(m_ID)

        If (sqlString <> "") Then

          Dim stats As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

          If (stats IsNot Nothing) Then

            Try

              Do Until (stats.EOF())

                m_NeuralErrorDistributions.Add(New clsDPExperimentColumnStatisticsDistribution(stats))
                stats.MoveNext()

              Loop

            Catch Excep As Exception

              success = False

            Finally

              stats.Close()
              stats = Nothing

            End Try

          Else

            success = False

          End If

        Else

          success = False

        End If

      End If

    End If

    GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, failMessage, "")
    Storage_LoadNeuralErrorDistributions = success

  End Function

  Protected Function Storage_LoadPercentiles(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True
    Dim failMessage As String = ""

    If (g_DBAccess Is Nothing) Then

      success = False
      failMessage = "Database not available."

    Else

      ' The dictionary is created before the query, so a failed load is not retried. When stored
      ' rows repeat a percentile, the first one read is kept.
      If (m_Percentiles Is Nothing) Then

        m_Percentiles = New Dictionary(Of Double, Double)

        Dim sqlString As String = clsDPExperimentColumnStatisticsPercentile.QueryStringForExperimentColumnStatisticsID(m_ID)

        If (sqlString <> "") Then

          Dim stats As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

          If (stats IsNot Nothing) Then

            Try

              Do Until (stats.EOF())

                Dim percentile As New clsDPExperimentColumnStatisticsPercentile(stats)
                If (Not m_Percentiles.ContainsKey(percentile.Percentile)) Then
                  m_Percentiles.Add(percentile.Percentile, percentile.Value)
                End If
                stats.MoveNext()

              Loop

            Catch Excep As Exception

              success = False

            Finally

              stats.Close()
              stats = Nothing

            End Try

          Else

            success = False

          End If

        Else

          success = False

        End If

      End If

    End If

    GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, failMessage, "")
    Storage_LoadPercentiles = success

  End Function

  Protected Function Storage_LoadSamples(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True
    Dim failMessage As String = ""

    If (g_DBAccess Is Nothing) Then

      success = False
      failMessage = "Database not available."

    Else

      If (m_NeuralStatisticsTally Is Nothing) Then m_NeuralStatisticsTally = New NeuralStatisticsTally

      ' Unlike the other loaders, this one is keyed on an empty set, so it queries again whenever
      ' the tally holds no samples.
      If (m_NeuralStatisticsTally.Samples.Count = 0) Then

        Dim sqlString As String = clsDPExperimentColumnStatisticsSample.QueryStringForExperimentColumnStatisticsID(Me.m_ID)

        If (sqlString <> "") Then

          Dim samples As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

          If (samples IsNot Nothing) Then

            Try

              Do Until (samples.EOF())

                m_NeuralStatisticsTally.Samples.Add(New clsDPExperimentColumnStatisticsSample(samples))
                samples.MoveNext()

              Loop

            Catch Excep As Exception

              success = False

            Finally

              samples.Close()
              samples = Nothing

            End Try

          Else

            success = False

          End If

        Else

          success = False

        End If

      End If

    End If

    GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, failMessage, "")
    Storage_LoadSamples = success

  End Function

  ''' <summary>
  ''' Restores only the scalar fields; the tally, the product sums and the caches stay as they were
  ''' and fill lazily later.
  ''' </summary>
  Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

    Dim success As Boolean = True

    m_ExperimentColumnID = dataWrapper.Value(s_ExperimentColumnID, False)
    m_DataAllocationSet = dataWrapper.Value(s_DataAllocationSet, False)

    m_CountOfValues = dataWrapper.Value(s_CountOfValues, False)
    m_CountOfUnsetValues = dataWrapper.Value(s_CountOfUnsetValues, False)
    m_SumOfValues = dataWrapper.Value(s_SumOfValues, False)
    m_MinValue = dataWrapper.Value(s_MinValue, False)
    m_MaxValue = dataWrapper.Value(s_MaxValue, False)
    m_Median = dataWrapper.Value(s_Median, False)
    m_SumOfSquaredErrors = dataWrapper.Value(s_SumOfSquaredErrors, False)
    m_HaveNegatives = dataWrapper.Value(s_HaveNegatives, False)
    m_HaveZeros = dataWrapper.Value(s_HaveZeros, False)

    m_Neural_Correlation = dataWrapper.Value(s_Neural_Correlation, False)
    m_Neural_MeanSquaredError = dataWrapper.Value(s_Neural_MeanSquaredError, False)
    m_Neural_MeanAbsoluteError = dataWrapper.Value(s_Neural_MeanAbsoluteError, False)
    m_Neural_MaxAbsoluteError = dataWrapper.Value(s_Neural_MaxAbsoluteError, False)
    m_Neural_AreaUnderROCCurve = dataWrapper.Value(s_Neural_AreaUnderROCCurve, False)
    m_Neural_Desired_StandardDeviation = dataWrapper.Value(s_Neural_Desired_StandardDeviation, False)
    m_Neural_Desired_MinimumValue = dataWrapper.Value(s_Neural_Desired_MinimumValue, False)
    m_Neural_Desired_MaximumValue = dataWrapper.Value(s_Neural_Desired_MaximumValue, False)

    Storage_Reload_ClassSpecific = success

  End Function

#End Region

#Region "Storage---Public Properties and Methods"

  Public Overrides ReadOnly Property Storage_TableName As String
    Get

      Return Storage_TableNameConst

    End Get
  End Property

  Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

    Dim success As Boolean = True

    ' A single index covers the two identity columns; the other arguments are empty.
    Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ExperimentColumnID, s_DataAllocationSet, "", "", "", "", "", "", "", "")

    Storage_VerifyIndices_ClassSpecific = success

  End Function

  Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

    Dim success As Boolean = True

    ' Links ExperimentColumnID to the ID column of ExperimentColumns, with the two relationship
    ' actions shown.
    Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ExperimentColumnID, "ExperimentColumns", clsDPObject.s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

    Storage_VerifyRelationships_ClassSpecific = success

  End Function

  ''' <summary>
  ''' New columns default to 0 or False, which differs from the -10 neural error sentinels that
  ''' Clear sets in memory.
  ''' </summary>
  Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

    Storage_VerifyColumn_Integer(success, connection, s_ExperimentColumnID, errorMessage, tableChanged, 0, False)
    Storage_VerifyColumn_Integer(success, connection, s_DataAllocationSet, errorMessage, tableChanged, 0, False)

    Storage_VerifyColumn_Integer(success, connection, s_CountOfValues, errorMessage, tableChanged, 0, False)
    Storage_VerifyColumn_Integer(success, connection, s_CountOfUnsetValues, errorMessage, tableChanged, 0, False)
    Storage_VerifyColumn_Double(success, connection, s_SumOfValues, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_MinValue, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_MaxValue, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_Median, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_SumOfSquaredErrors, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Boolean(success, connection, s_HaveNegatives, errorMessage, tableChanged, False)
    Storage_VerifyColumn_Boolean(success, connection, s_HaveZeros, errorMessage, tableChanged, False)

    Storage_VerifyColumn_Double(success, connection, s_Neural_Correlation, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_Neural_MeanSquaredError, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_Neural_MeanAbsoluteError, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_Neural_MaxAbsoluteError, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_Neural_AreaUnderROCCurve, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_Neural_Desired_StandardDeviation, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_Neural_Desired_MinimumValue, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_Neural_Desired_MaximumValue, errorMessage, tableChanged, 0.0#)

  End Sub

  Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

    Dim success As Boolean = True

    dataWrapper.Value(s_ExperimentColumnID, False) = m_ExperimentColumnID
    dataWrapper.Value(s_DataAllocationSet, False) = m_DataAllocationSet

    dataWrapper.Value(s_CountOfValues, False) = m_CountOfValues
    dataWrapper.Value(s_CountOfUnsetValues, False) = m_CountOfUnsetValues
    dataWrapper.Value(s_SumOfValues, False) = m_SumOfValues
    dataWrapper.Value(s_MinValue, False) = m_MinValue
    dataWrapper.Value(s_MaxValue, False) = m_MaxValue
    dataWrapper.Value(s_Median, False) = m_Median
    dataWrapper.Value(s_SumOfSquaredErrors, False) = m_SumOfSquaredErrors
    dataWrapper.Value(s_HaveNegatives, False) = m_HaveNegatives
    dataWrapper.Value(s_HaveZeros, False) = m_HaveZeros

    dataWrapper.Value(s_Neural_Correlation, False) = m_Neural_Correlation
    dataWrapper.Value(s_Neural_MeanSquaredError, False) = m_Neural_MeanSquaredError
    dataWrapper.Value(s_Neural_MeanAbsoluteError, False) = m_Neural_MeanAbsoluteError
    dataWrapper.Value(s_Neural_MaxAbsoluteError, False) = m_Neural_MaxAbsoluteError
    dataWrapper.Value(s_Neural_AreaUnderROCCurve, False) = m_Neural_AreaUnderROCCurve
    dataWrapper.Value(s_Neural_Desired_StandardDeviation, False) = m_Neural_Desired_StandardDeviation
    dataWrapper.Value(s_Neural_Desired_MinimumValue, False) = m_Neural_Desired_MinimumValue
    dataWrapper.Value(s_Neural_Desired_MaximumValue, False) = m_Neural_Desired_MaximumValue

    ' Once every field has been copied into the row, the object is no longer considered changed.
    m_Changed = False

    Storage_Write_ClassSpecific = success

  End Function

  Public Shared Function QueryStringForExperimentColumnID(ByVal experimentColumnID As Integer) As String

    ' The integer ID is concatenated directly into the filter.
    Return "SELECT * FROM ExperimentColumnStatistics WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnID, False) & " = " & experimentColumnID & ")"

  End Function

  Public Shared Function QueryStringForExperimentColumnIDAndType(ByVal experimentColumnID As Integer, ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum) As String

    ' Filters on both identity columns; the enum is concatenated as part of the condition.
    Return "SELECT * FROM ExperimentColumnStatistics WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnID, False) & " = " & experimentColumnID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DataAllocationSet, False) & " = " & dataAllocationSet & ")"

  End Function

#End Region

#Region "NeuralStatisticsTally Class"

  ''' <summary>
  ''' Accumulates running sums for one output column against its desired values. From them it
  ''' derives Pearson correlation, mean absolute and squared error, and maximum error, and it keeps
  ''' histograms for the ROC curve (101 thresholds) and for error size in half-deviation steps (20
  ''' buckets). It also holds the largest-error rows as samples. Add is called per row, then
  ''' FinalizeStatistics once, then the readers.
  ''' </summary>
  Protected Class NeuralStatisticsTally

    ''' <summary>
    ''' VB array bounds are upper indexes, so the threshold arrays below have 101 slots, 0 to 100.
    ''' </summary>
    Protected Const ROC_CURVE_SAMPLES As Integer = 100

    Private m_NumberOfValues As Integer
    Private m_SumOfDesired As Double
    Private m_SumOfOutput As Double
    Private m_SumOfDesiredSquared As Double
    Private m_SumOfOutputSquared As Double
    Private m_SumOfProducts As Double
    Private m_SumOfAbsoluteDifferences As Double
    Private m_SumOfSquaredDifferences As Double
    Private m_CountOfDesiredTrue As Integer
    ''' <summary>
    ''' Before FinalizeStatistics, slot i counts outputs whose floor(100 * output) equals i;
    ''' afterwards it counts outputs at or above threshold i.
    ''' </summary>
    Private m_CountOfDesiredTrueThresholds(ROC_CURVE_SAMPLES) As Integer
    Private m_CountOfDesiredFalseThresholds(ROC_CURVE_SAMPLES) As Integer
    ''' <summary>
    ''' Twenty slots, with index 9 holding errors that round to zero deviations.
    ''' </summary>
    Private m_CountOfErrorDeviations(19) As Integer
    Private m_MaxAbsoluteError As Double
    ''' <summary>
    ''' The set's order comes from the sample type's comparison; Add compares new errors against the
    ''' element at position 99.
    ''' </summary>
    Private m_Samples As SortedSet(Of clsDPExperimentColumnStatisticsSample)

    Public Sub New()

      Clear()

    End Sub

    ''' <summary>
    ''' Rejects NaN or infinite inputs with False and records nothing; otherwise it updates every
    ''' sum, both histograms and, if the error is large enough, the samples.
    ''' </summary>
    Public Function Add(ByVal desiredValue As Double, ByVal outputValue As Double, ByVal desiredValueStandardDeviation As Double, ByVal rowID As Integer) As Boolean

      Dim success As Boolean = True
      Dim failMessage As String = ""

      Try

        If (Double.IsNaN(desiredValue)) OrElse (Double.IsNaN(outputValue)) OrElse (Double.IsNaN(desiredValueStandardDeviation)) Then

          success = False
          failMessage = "Value is not a number."

        ElseIf (Double.IsInfinity(desiredValue)) OrElse (Double.IsInfinity(outputValue)) OrElse (Double.IsInfinity(desiredValueStandardDeviation)) Then

          success = False
          failMessage = "Value is infinity."

        Else

          Dim errorValue As Double
          Dim errorSampleCount As Integer
          Dim errorDeviation As Double
          Dim errorDeviationSignificance As Double

          m_NumberOfValues += 1

          m_SumOfDesired += desiredValue
          m_SumOfOutput += outputValue
          m_SumOfDesiredSquared += (desiredValue * desiredValue)
          m_SumOfOutputSquared += (outputValue * outputValue)
          m_SumOfProducts += (desiredValue * outputValue)

          errorValue = (outputValue - desiredValue)

          m_SumOfAbsoluteDifferences += Math.Abs(errorValue)
          m_SumOfSquaredDifferences += (errorValue ^ 2)

          If (Math.Abs(errorValue) > m_MaxAbsoluteError) Then

            m_MaxAbsoluteError = Math.Abs(errorValue)

          End If

          ' The error sums saturate at the largest finite double, so the mean readers do not
          ' overflow to infinity.
          If (Double.IsInfinity(m_SumOfSquaredDifferences)) Then m_SumOfSquaredDifferences = Double.MaxValue
          If (Double.IsPositiveInfinity(m_SumOfAbsoluteDifferences)) Then

            m_SumOfAbsoluteDifferences = Double.MaxValue

          ElseIf (Double.IsNegativeInfinity(m_SumOfAbsoluteDifferences)) Then

            m_SumOfAbsoluteDifferences = Double.MinValue

          End If

          ' Outputs are clamped to [0, 1] and mapped to a threshold slot; for example, 0.374 goes
          ' to slot 37 and 1.2 goes to slot 100.
          errorSampleCount = ROC_CURVE_SAMPLES

          If (outputValue < 0) Then

            errorSampleCount = 0

          ElseIf (outputValue > 1.0#) Then

            errorSampleCount = ROC_CURVE_SAMPLES

          Else

            errorSampleCount = CInt(Math.Floor(ROC_CURVE_SAMPLES * outputValue))

          End If

          ' Any non-zero desired value counts as the positive class.
          If (desiredValue <> 0.0#) Then

            Me.m_CountOfDesiredTrue += 1
            Me.m_CountOfDesiredTrueThresholds(errorSampleCount) += 1

          Else

            Me.m_CountOfDesiredFalseThresholds(errorSampleCount) += 1

          End If

          ' The error is measured in half standard deviations and centred on slot 9. For example,
          ' error 0.6 with deviation 0.4 is 1.5 deviations, which is 3 halves, so it goes to slot
          ' 12. Math.Round rounds halves to even, and results are clamped to 0 to 19. Rows are
          ' skipped when the deviation is not positive.
          If (desiredValueStandardDeviation > 0.0#) Then

            errorDeviationSignificance = (errorValue / desiredValueStandardDeviation)
            errorDeviation = Math.Round(errorDeviationSignificance / 0.5) + 9

            If (errorDeviation < 0) Then

              errorDeviation = 0

            ElseIf (errorDeviation > 19) Then

              errorDeviation = 19

            End If

            Me.m_CountOfErrorDeviations(CInt(errorDeviation)) += 1

          End If

          ' Only errors above half a desired deviation become samples; with a deviation of 0, any
          ' non-zero error qualifies.
          If (Math.Abs(errorValue) > (desiredValueStandardDeviation * 0.5)) Then

            ' Samples are added freely until there are 100. After that, a new one is added only if
            ' its error beats the one at position 99. Nothing is removed, so the set can grow
            ' beyond 100.
            If (m_Samples.Count < ROC_CURVE_SAMPLES) OrElse (m_Samples.ElementAtOrDefault(99).AbsoluteError < Math.Abs(errorValue)) Then

              m_Samples.Add(New clsDPExperimentColumnStatisticsSample(rowID, outputValue, desiredValue))

            End If

          End If

        End If

      Catch Excep As Exception

        success = False
        failMessage = clsDPMessage.GenerateExceptionMessageText(Excep, System.Reflection.MethodBase.GetCurrentMethod, "", "")

      End Try

      General_GenerateFailMessage(success, "ExperimentColumnStatistics.Add", failMessage, "")
      Return success

    End Function

    ''' <summary>
    ''' Integrates the ROC curve by trapezoids over the cumulative rates from threshold 0 to 100,
    ''' starting from the point (1, 1). It returns 0 unless both classes occur. Example: all
    ''' positives in slot 90 and all negatives in slot 10. The false rate falls from 1 to 0 at slot
    ''' 11 while the true rate is still 1, which gives an area of 1. FinalizeStatistics must have
    ''' run first.
    ''' </summary>
    Public Function AreaUnderROCCurve() As Double


      Dim falseCount As Double
      Dim trueCount As Double
      Dim falseRate As Double
      Dim trueRate As Double

      AreaUnderROCCurve = 0.0#

      If (m_CountOfDesiredTrue > 0) AndAlso (m_CountOfDesiredTrue < m_NumberOfValues) Then

        Dim previousFalseRate As Double = 1.0#
        Dim previousTrueRate As Double = 1.0#

        For count As Integer = 0 To ROC_CURVE_SAMPLES

          trueCount = m_CountOfDesiredTrueThresholds(count)
          falseCount = m_CountOfDesiredFalseThresholds(count)

          falseRate = (falseCount / (Me.m_NumberOfValues - Me.m_CountOfDesiredTrue))
          trueRate = (trueCount / m_CountOfDesiredTrue)

          AreaUnderROCCurve += ((previousFalseRate - falseRate) * ((previousTrueRate + trueRate) / 2))

          previousFalseRate = falseRate
          previousTrueRate = trueRate

        Next

        ' A non-finite area is reported as -1.
        If (Double.IsNaN(AreaUnderROCCurve)) OrElse (Double.IsInfinity(AreaUnderROCCurve)) Then AreaUnderROCCurve = -1.0#

      End If

    End Function

    Public Sub Clear()

      m_NumberOfValues = 0
      m_SumOfDesired = 0
      m_SumOfOutput = 0
      m_SumOfDesiredSquared = 0
      m_SumOfOutputSquared = 0
      m_SumOfProducts = 0
      m_SumOfAbsoluteDifferences = 0
      m_SumOfSquaredDifferences = 0

      m_CountOfDesiredTrue = 0
      m_MaxAbsoluteError = 0.0#

      For count As Integer = 0 To ROC_CURVE_SAMPLES

        m_CountOfDesiredTrueThresholds(count) = 0
        m_CountOfDesiredFalseThresholds(count) = 0

      Next

      For count As Integer = 0 To 19

        m_CountOfErrorDeviations(count) = 0

      Next

      ' A fresh set is created rather than cleared, so any set handed out earlier by Samples keeps
      ' its contents.
      m_Samples = New SortedSet(Of clsDPExperimentColumnStatisticsSample)

    End Sub

    Public Function Correlation() As Double

      'Correlation = Sum(X-MeanX)*(Y-MeanY)/(N*StDevX*StDevY)
      'Correlation = SumProd - n* MeanX*Meany/(N*StDevX*Stdevy)

      ' Sum(X-MeanX)^2 = Sum(X2) -2MeanX * SumX + n*MeanX^2

      Dim n_SumOfXSquared_Minus_SumX_Squared As Double
      Dim n_SumOfYSquared_Minus_SumY_Squared As Double

      Correlation = 0.0#

      ' n·Σx² − (Σx)², which is n times the sum of squared deviations. For desired values 1, 2, 3
      ' and outputs 2, 4, 6 this gives 6 and 24, the cross term is 84 - 72 = 12, and r = 12 /
      ' sqrt(144) = 1.
      n_SumOfXSquared_Minus_SumX_Squared = (m_NumberOfValues * m_SumOfDesiredSquared - (m_SumOfDesired * m_SumOfDesired))
      n_SumOfYSquared_Minus_SumY_Squared = (m_NumberOfValues * m_SumOfOutputSquared - (m_SumOfOutput * m_SumOfOutput))

      ' Nearly constant series have an undefined correlation, so the result stays 0.
      If (Math.Abs(n_SumOfXSquared_Minus_SumX_Squared) > 0.00000001) AndAlso (Math.Abs(n_SumOfYSquared_Minus_SumY_Squared) > 0.00000001) Then

        Correlation = ((m_NumberOfValues * m_SumOfProducts - m_SumOfOutput * m_SumOfDesired) / Math.Sqrt(n_SumOfXSquared_Minus_SumX_Squared * n_SumOfYSquared_Minus_SumY_Squared))

        If (Double.IsNaN(Correlation)) OrElse (Double.IsInfinity(Correlation)) Then Correlation = 0

      End If

    End Function

    Public Function DistributionCount(ByVal index As Integer) As Integer

      ' Out-of-range indexes give 0 rather than an exception.
      If (index < 0) OrElse (index > 19) Then

        DistributionCount = 0

      Else

        DistributionCount = m_CountOfErrorDeviations(index)

      End If

    End Function

    Public Function FinalizeStatistics() As Boolean

      Dim success As Boolean = True
      Dim trueThresholdCount As Integer = 0
      Dim falseThresholdCount As Integer = 0

      ' Sums from the top down, so each slot ends up holding the count at or above it. For
      ' example, counts of 2 in slot 37 and 1 in slot 80 make slots 0 to 37 hold 3 and slots 38 to
      ' 80 hold 1. The result is always True.
      For i As Integer = ROC_CURVE_SAMPLES To 0 Step -1

        trueThresholdCount += m_CountOfDesiredTrueThresholds(i)
        falseThresholdCount += m_CountOfDesiredFalseThresholds(i)
        m_CountOfDesiredTrueThresholds(i) = trueThresholdCount
        m_CountOfDesiredFalseThresholds(i) = falseThresholdCount

      Next

      Return success

    End Function

    Public Function MaxAbsoluteError() As Double

      ' No values gives 0; a non-finite maximum gives -1.
      If (m_NumberOfValues = 0) Then

        MaxAbsoluteError = 0.0#

      ElseIf (Double.IsNaN(m_MaxAbsoluteError)) OrElse (Double.IsInfinity(m_MaxAbsoluteError)) Then

        MaxAbsoluteError = -1.0#

      Else

        MaxAbsoluteError = Me.m_MaxAbsoluteError

      End If

    End Function

    Public Function MeanAbsoluteError() As Double

      ' No values gives 0. A non-finite sum or quotient gives -1, the same negative "not computed"
      ' value the outer readers test for.
      If (Me.m_NumberOfValues = 0) Then

        MeanAbsoluteError = 0.0#

      ElseIf (Double.IsNaN(Me.m_SumOfAbsoluteDifferences)) OrElse (Double.IsInfinity(Me.m_SumOfAbsoluteDifferences)) Then

        MeanAbsoluteError = -1.0#

      Else

        MeanAbsoluteError = (Me.m_SumOfAbsoluteDifferences / Me.m_NumberOfValues)

        If (Double.IsNaN(MeanAbsoluteError)) OrElse (Double.IsInfinity(MeanAbsoluteError)) Then MeanAbsoluteError = -1.0#

      End If

    End Function

    Public Function MeanSquaredError() As Double

      ' Uses the same empty and non-finite rules as MeanAbsoluteError; for example, squared errors
      ' totalling 8 over 4 rows give 2.
      If (m_NumberOfValues = 0) Then

        MeanSquaredError = 0.0#

      ElseIf (Double.IsNaN(Me.m_SumOfSquaredDifferences)) OrElse (Double.IsInfinity(Me.m_SumOfSquaredDifferences)) Then

        MeanSquaredError = -1.0#

      Else

        MeanSquaredError = (Me.m_SumOfSquaredDifferences / Me.m_NumberOfValues)

        If (Double.IsNaN(MeanSquaredError)) OrElse (Double.IsInfinity(MeanSquaredError)) Then MeanSquaredError = -1.0#

      End If

    End Function

    Public Function NumberOfValues() As Integer

      NumberOfValues = m_NumberOfValues

    End Function

    Public Function Samples() As SortedSet(Of clsDPExperimentColumnStatisticsSample)

      ' The live set is returned. Callers add to it, clear it and set parent IDs on its items
      ' directly.
      Samples = m_Samples

    End Function

  End Class

#End Region

End Class
