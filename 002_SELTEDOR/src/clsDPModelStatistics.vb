' Holds the aggregated performance statistics of one model for one data allocation set, stored as
' a row of the ModelStatistics table, plus a child matrix of confusion entries stored as separate
' records keyed by this object's ID. For classifiers (NumberOfClasses > 0) the matrix is square
' and counts desired class against output class; for regressors it is one column of
' error-distribution bins. FinalizeStatistics averages per-column metrics taken from the output
' columns, then loads the matrix and either derives the percent-correct figures or fills the bins.
' Score then folds the stored averages into one weighted value. The matrix is loaded lazily by
' Storage_Load_ConfusionMatrix, which every reader of the matrix calls first and which treats an
' empty cell (0,0) as "not loaded yet".
Option Explicit On

''' <summary>
''' Constructed with False passed to the base in every constructor. Identity is ModelID plus
''' DataAllocationSet, which is also the unique index verified on the table.
''' </summary>
Friend Class clsDPModelStatistics
  Inherits clsDPObject

  ''' <summary>
  ''' Returned by the Object_ClassName override; the friendly name below feeds
  ''' Object_ClassFriendlyName.
  ''' </summary>
  Public Const Object_ClassNameConst As String = "clsDPModelStatistics"
  Public Const Object_ClassFriendlyNameConst As String = "Model Statistics"

  Public Const Storage_TableNameConst As String = "ModelStatistics"
  ''' <summary>
  ''' The error distribution bins of a regressor: the 20 error-deviation buckets each experiment
  ''' column stores (clsDPExperimentColumnStatistics), summed into one confusion matrix column.
  ''' </summary>
  Public Const cPLUS_OutputErrorDistributionBinCount As Integer = 20

#Region "Data Storage"

  'Inheritance members

  'Storage_Delete_Children

  'Storage_Reload_ClassSpecific (of the object)

  'Storage_VerifyIndices_ClassSpecific 
  'Storage_VerifyRelationships_ClassSpecific   
  'Storage_VerifyTable_ClassSpecific   

  'Storage_Write_ClassSpecific 

  'Private Members
#Region "Column Names"

  ''' <summary>
  ''' Column names shared by Storage_Reload_ClassSpecific, Storage_Write_ClassSpecific,
  ''' Storage_VerifyTable_ClassSpecific and the query builders, so changing a value here changes the
  ''' stored schema for all of them at once.
  ''' </summary>
  Public Const s_ModelID As String = "ModelID"
  Public Const s_DataAllocationSet As String = "DataAllocationSet"
  Public Const s_DesiredExperimentColumnID As String = "DesiredExperimentColumnID"

  Public Const s_AverageCorrelation As String = "AverageCorrelation"
  Public Const s_AverageNormalizedMeanAbsoluteError As String = "AverageNormalizedMeanAbsoluteError"
  ''' <summary>
  ''' Reading, writing and table verification all use the string value, so the stored column is
  ''' named AverageNormalizedMeanSquaredError while the field it fills is
  ''' m_AverageNormalizedRootMeanSquaredError.
  ''' </summary>
  Public Const s_AverageNormalizedRootMeanSquaredError As String = "AverageNormalizedMeanSquaredError"
  Public Const s_AverageMeanAbsoluteError As String = "AverageMeanAbsoluteError"
  Public Const s_AverageRootMeanSquaredError As String = "AverageRootMeanSquaredError"
  Public Const s_AverageAreaUnderROCCurve As String = "AverageAreaUnderROCCurve"
  Public Const s_PercentCorrect As String = "PercentCorrect"
  Public Const s_AverageClassPercentCorrect As String = "AverageClassPercentCorrect"
  Public Const s_NumberOfClasses As String = "NumberOfClasses"
  Public Const s_MaximumAbsoluteError As String = "MaximumAbsoluteError"

#End Region

#End Region

#Region "Construction and Destruction"

  ''' <summary>
  ''' Creates an empty object with no confusion entries; nothing is loaded or stored.
  ''' </summary>
  Public Sub New()
    ' set the basic object settings
    MyBase.New(False)

  End Sub

  ''' <summary>
  ''' Builds the object from the current record of an open data set. The confusion matrix is not
  ''' read here; it is fetched on first use through Storage_Load_ConfusionMatrix.
  ''' </summary>
  Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
    ' set the basic object settings
    MyBase.New(False)

    Storage_Reload(dataWrapper, "")

  End Sub

  ''' <summary>
  ''' Creates and stores a new statistics row for a model and allocation set, then creates the blank
  ''' confusion entries. numberOfClasses of 0 selects the regressor layout of error bins instead of
  ''' a class matrix.
  ''' </summary>
  Public Sub New(ByVal modelID As Integer, ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, ByVal numberOfClasses As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
    ' set the basic object settings
    MyBase.New(False)

    m_ModelID = modelID
    m_DataAllocationSet = dataAllocationSet
    m_NumberOfClasses = numberOfClasses

    ' GenerateConfusionEntries gives every entry m_ID as its parent key, so it runs only when
    ' Storage_Add reports success; on failure the matrix is left unbuilt.
    If Storage_Add(connection) Then
      GenerateConfusionEntries(connection)
    End If

  End Sub

  ''' <summary>
  ''' Resets every statistic to zero and the allocation set to All after the base object is cleared.
  ''' The result is the base Clear_Object outcome; the field resets cannot fail.
  ''' </summary>
  Public Overrides Function Clear() As Boolean

    Dim returnValue As Boolean

    returnValue = Clear_Object()

    m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.All
    m_ModelID = 0

    m_AverageCorrelation = 0.0#
    m_AverageNormalizedMeanAbsoluteError = 0.0#
    m_AverageNormalizedRootMeanSquaredError = 0.0#
    m_AverageMeanAbsoluteError = 0.0#
    m_AverageRootMeanSquaredError = 0.0#
    m_AverageAreaUnderROCCurve = 0.0#
    m_PercentCorrect = 0.0#
    m_AverageClassPercentCorrect = 0.0#
    m_NumberOfClasses = 0
    m_MaximumAbsoluteError = 0.0#

    ' A 1x1 array whose single cell is Nothing is the marker Storage_Load_ConfusionMatrix checks,
    ' so after Clear the next matrix access reloads from storage.
    m_ConfusionMatrix = New clsDPModelStatisticsConfusion(0, 0) {}

    Clear = returnValue

  End Function

  ''' <summary>
  ''' Copies the scalar statistics and the confusion counts from another statistics object between
  ''' Copy_StartCopy and Copy_EndCopy. Failure is collected in successValue and reported once
  ''' through GenerateFailMessage, and the last failure message wins.
  ''' </summary>
  Public Function Copy(ByVal otherStats As clsDPModelStatistics, ByVal copyReason As CopyReasonEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim successValue As Boolean
    Dim failMessage As String

    successValue = True
    failMessage = ""

    If Copy_StartCopy(otherStats, copyReason) Then

      Try

        ' When copying between siblings, the target keeps its own model, allocation set and class
        ' count, and only the measured values move across.
        If copyReason <> CopyReasonEnum.CopyValuesBetweenSiblings Then
          m_DataAllocationSet = otherStats.m_DataAllocationSet
          m_ModelID = otherStats.m_ModelID
          m_NumberOfClasses = otherStats.m_NumberOfClasses
        End If

        m_AverageCorrelation = otherStats.m_AverageCorrelation
        m_AverageNormalizedMeanAbsoluteError = otherStats.m_AverageNormalizedMeanAbsoluteError
        m_AverageNormalizedRootMeanSquaredError = otherStats.m_AverageNormalizedRootMeanSquaredError
        m_AverageMeanAbsoluteError = otherStats.m_AverageMeanAbsoluteError
        m_AverageRootMeanSquaredError = otherStats.m_AverageRootMeanSquaredError
        m_AverageAreaUnderROCCurve = otherStats.m_AverageAreaUnderROCCurve
        m_PercentCorrect = otherStats.m_PercentCorrect
        m_AverageClassPercentCorrect = otherStats.m_AverageClassPercentCorrect
        m_MaximumAbsoluteError = otherStats.m_MaximumAbsoluteError

        ' Persists the copied scalar values before the confusion counts are touched, so a later
        ' matrix failure still leaves the scalars saved.
        If Not HandleChange(connection) Then
          successValue = False
          failMessage = "HandleChange failed."
        End If

        'copy the confusion matrix entries
        If Storage_Load_ConfusionMatrix(False, connection) AndAlso _
           otherStats.Storage_Load_ConfusionMatrix(False, connection) Then

          ' A cell-by-cell copy needs identical shapes. For example, a 3-class matrix (0..2, 0..2)
          ' cannot take values from a regressor's (0..19, 0..0) bins.
          If m_ConfusionMatrix.GetLowerBound(0) = otherStats.m_ConfusionMatrix.GetLowerBound(0) AndAlso _
             m_ConfusionMatrix.GetUpperBound(0) = otherStats.m_ConfusionMatrix.GetUpperBound(0) AndAlso _
             m_ConfusionMatrix.GetLowerBound(1) = otherStats.m_ConfusionMatrix.GetLowerBound(1) AndAlso _
             m_ConfusionMatrix.GetUpperBound(1) = otherStats.m_ConfusionMatrix.GetUpperBound(1) Then

            For desiredIndex As Integer = m_ConfusionMatrix.GetLowerBound(0) To m_ConfusionMatrix.GetUpperBound(0)
              For outputIndex As Integer = m_ConfusionMatrix.GetLowerBound(1) To m_ConfusionMatrix.GetUpperBound(1)
                ' A missing cell on either side marks failure but the loop continues, so every
                ' other present pair is still copied.
                If m_ConfusionMatrix(desiredIndex, outputIndex) Is Nothing Then
                  successValue = False
                  failMessage = "Target Matrix " & desiredIndex & "," & outputIndex & " missing."
                ElseIf otherStats.m_ConfusionMatrix(desiredIndex, outputIndex) Is Nothing Then
                  successValue = False
                  failMessage = "Source Matrix " & desiredIndex & "," & outputIndex & " missing."
                Else
                  m_ConfusionMatrix(desiredIndex, outputIndex).SetCount(otherStats.m_ConfusionMatrix(desiredIndex, outputIndex).Count, connection)
                End If
              Next outputIndex
            Next desiredIndex
          Else
            successValue = False
            failMessage = "Confusion matrix dimensions don't match."
          End If

        Else
          successValue = False
          failMessage = "Could not copy confusion matrix."
        End If

      Catch exc As Exception
        successValue = False
        failMessage = clsDPMessage.GenerateExceptionMessageText(exc, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
      Finally
        ' Runs in Finally so the copy is always closed, even after an exception; its failure
        ' overrides any earlier message.
        If Not Copy_EndCopy(otherStats) Then
          successValue = False
          failMessage = "EndCopy failed."
        End If
      End Try

    Else
      successValue = False
      failMessage = "StartCopy failed."
    End If

    GenerateFailMessage(successValue, System.Reflection.MethodBase.GetCurrentMethod(), failMessage, "")

    Copy = successValue

  End Function

  Public Overrides ReadOnly Property Object_ClassID() As ObjectClassIDEnum
    Get
      Return clsDPObject.ObjectClassIDEnum.ModelStatistics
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
  ''' The text depends only on includeTypeForEmail, which adds a "Statistics: " prefix to
  ''' ReportString; the other two options do not change it.
  ''' </summary>
  Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, _
                                                                      Optional ByVal includeTypeForEmail As Boolean = False, _
                                                                      Optional ByVal includeParents As Boolean = False) As String
    Get
      Dim sourceText As String

      sourceText = Me.ReportString

      If includeTypeForEmail Then
        sourceText = "Statistics: " & sourceText
      End If

      Return sourceText

    End Get
  End Property

  ''' <summary>
  ''' Formats as model ID and allocation set number, for example model 42 with set value 2 gives
  ''' "42/2".
  ''' </summary>
  Public Overrides ReadOnly Property ReportString() As String
    Get
      ReportString = m_ModelID & "/" & CType(m_DataAllocationSet, Integer)
    End Get
  End Property

#End Region

#Region "Properties"

#Region "Private Members"

  Protected m_ModelID As Integer
  Protected m_DataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum
  Protected m_DesiredExperimentColumnID As Integer

  Protected m_PercentCorrect As Double
  Protected m_AverageClassPercentCorrect As Double

  Protected m_AverageCorrelation As Double
  Protected m_AverageNormalizedMeanAbsoluteError As Double
  Protected m_AverageNormalizedRootMeanSquaredError As Double
  Protected m_AverageMeanAbsoluteError As Double
  Protected m_AverageRootMeanSquaredError As Double
  Protected m_AverageAreaUnderROCCurve As Double

  Protected m_NumberOfClasses As Integer
  Protected m_MaximumAbsoluteError As Double

  ''' <summary>
  ''' Shape depends on m_NumberOfClasses: NumberOfClasses x NumberOfClasses for classifiers (desired
  ''' row, output column), or cPLUS_OutputErrorDistributionBinCount x 1 for regressors. Cell (0,0)
  ''' being Nothing means the entries have not been loaded.
  ''' </summary>
  Protected m_ConfusionMatrix(,) As clsDPModelStatisticsConfusion

#End Region

#Region "Public Properties"

  Public ReadOnly Property AverageAreaUnderROCCurve() As Double
    Get
      Return m_AverageAreaUnderROCCurve
    End Get
  End Property

  Public ReadOnly Property AverageClassPercentCorrect() As Double
    Get
      Return m_AverageClassPercentCorrect
    End Get
  End Property

  Public ReadOnly Property AverageCorrelation() As Double
    Get
      Return m_AverageCorrelation
    End Get
  End Property

  Public ReadOnly Property AverageNormalizedMeanAbsoluteError() As Double
    Get
      Return m_AverageNormalizedMeanAbsoluteError
    End Get
  End Property

  Public ReadOnly Property AverageNormalizedRootMeanSquaredError() As Double
    Get
      Return m_AverageNormalizedRootMeanSquaredError
    End Get
  End Property

  Public ReadOnly Property AverageMeanAbsoluteError() As Double
    Get
      Return m_AverageMeanAbsoluteError
    End Get
  End Property

  Public ReadOnly Property AverageRootMeanSquaredError() As Double
    Get
      Return m_AverageRootMeanSquaredError
    End Get
  End Property

  ''' <summary>
  ''' Returns the count for one desired/output class pair, or -1 for a regressor, an index outside
  ''' 0..NumberOfClasses-1, or a failed load. Loading uses createOnNotFound False, so reading never
  ''' creates entries.
  ''' </summary>
  Public ReadOnly Property ConfusionMatrix(ByVal desiredIndex As Integer, ByVal outputIndex As Integer) As Integer
    Get
      ' just get the count for the desired location
      If NumberOfClasses > 0 Then
        ' AndAlso short-circuits, so the load runs before the index checks and the array is never
        ' indexed when loading fails. Indexes are checked against m_NumberOfClasses rather than
        ' the array bounds.
        If Storage_Load_ConfusionMatrix(False, Nothing) AndAlso _
           desiredIndex >= 0 AndAlso _
           desiredIndex < m_NumberOfClasses AndAlso _
           outputIndex >= 0 AndAlso _
           outputIndex < m_NumberOfClasses Then

          ConfusionMatrix = m_ConfusionMatrix(desiredIndex, outputIndex).Count

        Else
          ConfusionMatrix = -1
        End If
      Else
        ConfusionMatrix = -1
      End If
    End Get
  End Property

  ''' <summary>
  ''' The regressor counterpart of ConfusionMatrix: returns the count in error bin index (stored in
  ''' column 0), or -1 when the model is a classifier, the index is outside 0..19, or the load
  ''' fails.
  ''' </summary>
  Public ReadOnly Property ErrorDistribution(ByVal index As Integer) As Integer
    Get
      ' just get the count for the desired location
      If NumberOfClasses = 0 Then
        If Storage_Load_ConfusionMatrix(False, Nothing) AndAlso _
           index >= 0 AndAlso _
           index < cPLUS_OutputErrorDistributionBinCount Then

          ErrorDistribution = m_ConfusionMatrix(index, 0).Count

        Else
          ErrorDistribution = -1
        End If
      Else
        ErrorDistribution = -1
      End If
    End Get
  End Property


  Public ReadOnly Property MaximumAbsoluteError() As Double
    Get
      Return m_MaximumAbsoluteError
    End Get
  End Property

  Public ReadOnly Property NumberOfClasses() As Integer
    Get
      Return m_NumberOfClasses
    End Get
  End Property

  Public ReadOnly Property PercentCorrect() As Double
    Get
      Return m_PercentCorrect
    End Get
  End Property

#End Region

#End Region

#Region "Initialization"

  ''' <summary>
  ''' Averages each output column's metrics for this allocation set, then completes the confusion
  ''' data: per-class accuracy for classifiers, filled error bins for regressors. Saves through
  ''' HandleChange only when every step succeeded. A negative metric is treated as a failure and is
  ''' left out of the sum, but the divisor is still the full column count.
  ''' </summary>
  Public Function FinalizeStatistics(ByVal outputColumns As List(Of clsDPProcessingDataColumn), _
                                     Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean
    Dim errorMessage As String

    Dim nrmse As Double
    Dim nmae As Double
    Dim mae As Double
    Dim rmse As Double

    Dim auroc As Double
    Dim correlation As Double

    Dim currentColumn As clsDPProcessingDataColumn
    Dim tempResult As Double

    success = True
    errorMessage = ""

    nrmse = 0.0#
    nmae = 0.0#
    mae = 0.0#
    rmse = 0.0#

    auroc = 0.0#
    correlation = 0.0#

    ' The maximum is rebuilt from zero so only the columns passed in this call contribute.
    m_MaximumAbsoluteError = 0.0#

    ' calculate the average performance metrics
    If outputColumns.Count > 0 Then
      For Each currentColumn In outputColumns
        tempResult = currentColumn.Statistics_Neural_NormalizedRootMeanSquaredError(m_DataAllocationSet, connection)
        If tempResult >= 0 Then
          nrmse += tempResult
        Else
          success = False
          errorMessage = "NRMSE=" & tempResult
        End If

        tempResult = currentColumn.Statistics_Neural_NormalizedMeanAbsoluteError(m_DataAllocationSet, connection)
        If tempResult >= 0 Then
          nmae += tempResult
        Else
          success = False
          errorMessage = "NMAE=" & tempResult
        End If

        tempResult = currentColumn.Statistics_Neural_MeanAbsoluteError(m_DataAllocationSet, connection)
        If tempResult >= 0 Then
          mae += tempResult
        Else
          success = False
          errorMessage = "MAE=" & tempResult
        End If

        tempResult = currentColumn.Statistics_Neural_RootMeanSquaredError(m_DataAllocationSet, connection)
        If tempResult >= 0 Then
          rmse += tempResult
        Else
          success = False
          errorMessage = "MAE=" & tempResult
        End If

        tempResult = currentColumn.Statistics_Neural_AreaUnderROCCurve(m_DataAllocationSet, connection)
        If tempResult >= 0 Then
          auroc += tempResult
        Else
          success = False
          errorMessage = "AUROC=" & tempResult
        End If

        ' Correlation may legitimately be negative, so it is summed without the >= 0 check used
        ' for the error metrics.
        correlation += currentColumn.Statistics_Neural_Correlation(m_DataAllocationSet, connection)

        tempResult = currentColumn.Statistics_Neural_MaximumAbsoluteError(m_DataAllocationSet, connection)
        If tempResult >= 0 Then
          If tempResult > m_MaximumAbsoluteError Then
            m_MaximumAbsoluteError = tempResult
          End If
        Else
          ' a value of -1 if returned when there are no valid values at the specified data allocation set
          If (currentColumn.Statistics_CountOfValues(m_DataAllocationSet, connection) > 0) Then
            success = False
            errorMessage = "MAXAE=" & tempResult
          End If
        End If
      Next currentColumn

      ' Each average divides by the column count. With two columns whose AUROC is 0.9 and 0.7, the
      ' average is 1.6 / 2 = 0.8.
      m_AverageAreaUnderROCCurve = auroc / outputColumns.Count
      m_AverageCorrelation = correlation / outputColumns.Count
      m_AverageNormalizedMeanAbsoluteError = nmae / outputColumns.Count
      m_AverageNormalizedRootMeanSquaredError = nrmse / outputColumns.Count
      m_AverageMeanAbsoluteError = mae / outputColumns.Count
      m_AverageRootMeanSquaredError = rmse / outputColumns.Count

    Else
      success = False
      errorMessage = "No output columns."
    End If

    ' for classification models, now we need to load the confusion matrix and calculate the average class percent correct
    If success Then
      If Storage_Load_ConfusionMatrix(False, connection) Then

        If m_NumberOfClasses > 0 Then

          Dim totalPresences As Double
          Dim totalCorrect As Double
          Dim totalClassPercentCorrectContributions As Double

          Dim totalClassPresences As Double
          Dim totalCorrectClassPresences As Double

          totalPresences = 0.0#
          totalCorrect = 0.0#
          totalClassPercentCorrectContributions = 0.0#

          ' Rows are actual (desired) classes and columns are outputs. For [[40,10],[5,45]]: the
          ' total is 100 and the diagonal is 85, so PercentCorrect is 0.85; class recalls are
          ' 40/50 = 0.8 and 45/50 = 0.9, so AverageClassPercentCorrect is 0.85.
          For actualIndex As Integer = 0 To m_NumberOfClasses - 1
            totalClassPresences = 0.0#
            totalCorrectClassPresences = 0.0#

            For outputIndex As Integer = 0 To m_NumberOfClasses - 1
              If m_ConfusionMatrix(actualIndex, outputIndex) IsNot Nothing Then
                If Not m_ConfusionMatrix(actualIndex, outputIndex).FinalizeStatistics(connection) Then
                  success = False
                  errorMessage = "ConfusionMatrix(" & actualIndex & "," & outputIndex & ").FinalizeStatistics failed."
                End If

                ' increase the total presences
                totalPresences += m_ConfusionMatrix(actualIndex, outputIndex).Count

                ' increase the class total presences
                totalClassPresences += m_ConfusionMatrix(actualIndex, outputIndex).Count


                ' increase the total correct presences
                If (actualIndex = outputIndex) Then
                  totalCorrect += m_ConfusionMatrix(actualIndex, outputIndex).Count
                  totalCorrectClassPresences += m_ConfusionMatrix(actualIndex, outputIndex).Count
                End If

              Else
                success = False
                errorMessage = "ConfusionMatrix(" & actualIndex & "," & outputIndex & ") missing."
              End If
            Next outputIndex

            ' A class with no rows adds nothing to the contributions but still counts in the
            ' divisor below. With three classes where one is empty and the others score 0.8 and
            ' 0.9, the average is 1.7 / 3 ≈ 0.567.
            If totalClassPresences > 0 Then
              totalClassPercentCorrectContributions += totalCorrectClassPresences / totalClassPresences
            End If
          Next actualIndex

          ' With no counted rows, PercentCorrect is not assigned and keeps whatever value the
          ' object already held.
          If totalPresences > 0 Then
            m_PercentCorrect = totalCorrect / totalPresences
          End If

          m_AverageClassPercentCorrect = totalClassPercentCorrectContributions / m_NumberOfClasses

        Else
          ' for regressor models, we need to add the statistic values to the confusion matrix.
          If outputColumns.Count > 0 Then
            Dim errorCount As Long

            ' Bins are summed across output columns. Two columns with 5 and 7 errors in bin 3
            ' leave bin 3 at 12, because IncreaseCount adds to the existing count.
            For Each currentColumn In outputColumns
              For index As Integer = 0 To cPLUS_OutputErrorDistributionBinCount - 1
                errorCount = currentColumn.Statistics_Neural_ErrorDistribution(m_DataAllocationSet, index, connection)

                If errorCount >= 0 Then
                  ' store the histogram bin value in confusion matrix bin 
                  If (m_ConfusionMatrix(index, 0) IsNot Nothing) Then

                    ' CInt narrows the Long count returned for the bin; a bin count above
                    ' Integer.MaxValue would overflow here.
                    If Not m_ConfusionMatrix(index, 0).IncreaseCount(CInt(errorCount)) Then
                      success = False
                      errorMessage = "ConfusionMatrix(" & index & ",0).IncreaseCount failed."
                    ElseIf Not m_ConfusionMatrix(index, 0).FinalizeStatistics(connection) Then
                      success = False
                      errorMessage = "ConfusionMatrix(" & index & ",0).FinalizeStatistics failed."
                    End If

                  Else
                    success = False
                    errorMessage = "ConfusionMatrix(" & index & ",0) missing."
                  End If

                Else
                  success = False
                  errorMessage = "Statistics_Neural_ErrorDistribution failed."
                End If
              Next index
            Next currentColumn
          End If

        End If

      Else
        success = False
        errorMessage = "Storage_Load_ConfusionMatrix failed."
      End If
    End If

    ' HandleChange writes this object's averages only after the whole calculation succeeded, so a
    ' failed run leaves the stored row unchanged.
    If success Then
      If Not HandleChange(connection) Then
        success = False
        errorMessage = "HandleChange failed."
      End If
    End If


    GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    FinalizeStatistics = success

  End Function

  ''' <summary>
  ''' Builds the in-memory matrix with a new entry for every cell, passing m_ID as the parent key.
  ''' The classifier or regressor shape follows m_NumberOfClasses. Always returns True; failures
  ''' inside the entry constructors are not checked here.
  ''' </summary>
  Private Function GenerateConfusionEntries(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean
    Dim rowIndex As Integer
    Dim colIndex As Integer

    success = True

    If m_NumberOfClasses > 0 Then
      ReDim m_ConfusionMatrix(m_NumberOfClasses - 1, m_NumberOfClasses - 1)

      For rowIndex = 0 To m_NumberOfClasses - 1
        For colIndex = 0 To m_NumberOfClasses - 1
          m_ConfusionMatrix(rowIndex, colIndex) = New clsDPModelStatisticsConfusion(m_ID, rowIndex, colIndex, connection)
        Next colIndex
      Next rowIndex
    Else
      ReDim m_ConfusionMatrix(cPLUS_OutputErrorDistributionBinCount - 1, 0)

      For rowIndex = 0 To cPLUS_OutputErrorDistributionBinCount - 1
        m_ConfusionMatrix(rowIndex, 0) = New clsDPModelStatisticsConfusion(m_ID, rowIndex, 0, connection)
      Next rowIndex
    End If

    GenerateConfusionEntries = success

  End Function

  ''' <summary>
  ''' Combines the stored averages into one score weighted 3:2:1 for correlation, NRMSE and NMAE,
  ''' each term mapped so higher is better. For classifiers it then blends in AUROC and percent
  ''' correct and scales by average class accuracy. scoreBasisString receives a readable formula of
  ''' the terms actually used.
  ''' </summary>
  Public Function Score(ByRef scoreBasisString As String) As Double

    Const correlationWeight As Double = 3.0#
    Const nrmseWeight As Double = 2.0#
    Const nmaeWeight As Double = 1.0#

    Dim correlationComponent As Double
    Dim nmaeComponent As Double
    Dim nrmseComponent As Double

    ' prevent the following from causing duplicate message duplicate basis strings to be generated.
    Score = 0.0#

    scoreBasisString = ""

    ' convert correlation from -1 -> 1 to 0 -> 1 with 100% overlap.

    ' NOTE!!!!! assumes 0 to 1 for most other fields
    correlationComponent = Math.Max(m_AverageCorrelation, 0.0#)

    ' invert normalized root mean squared error and compress
    nrmseComponent = Math.Max(1 - Math.Log10(1 + Math.Sqrt(m_AverageNormalizedRootMeanSquaredError)), 0.0#)

    ' invert normalized mean absolute error and compress
    nmaeComponent = Math.Max(1 - Math.Log10(1 + m_AverageNormalizedMeanAbsoluteError), 0.0#)

    ' Divides by the weight total of 6. With correlation 0.8, NRMSE 0.25 and NMAE 0.1, the score
    ' is (2.4 + 1.648 + 0.959) / 6 ≈ 0.834, which is the full result for a regressor.
    Score = ((correlationComponent * correlationWeight) + _
            (nrmseComponent * nrmseWeight) + _
            (nmaeComponent * nmaeWeight)) / (correlationWeight + nrmseWeight + nmaeWeight)

    ' add basis information
    scoreBasisString = correlationWeight & "*Correl(" & m_AverageCorrelation.ToString("F3") & ")+" & _
                       nrmseWeight & "*NRMSE(" & m_AverageNormalizedRootMeanSquaredError.ToString("F3") & ":" & _
                                                 nrmseComponent.ToString("F3") & ")+" & _
                       nmaeWeight & "*MAE(" & m_AverageNormalizedMeanAbsoluteError.ToString("F3") & ":" & _
                                              nmaeComponent.ToString("F3") & ")"


    ' somewhat ad-hoc - multiply by percent correct - should be a better way to do this
    If m_NumberOfClasses > 0 Then

      ' Binary (or single-class) models weight AUROC 3 and percent correct 2; "/ 6 * ACPC"
      ' evaluates left to right. With AUROC 0.9, PC 0.85, base 0.834 and ACPC 0.8, this gives (2.7
      ' + 1.7 + 0.834) / 6 * 0.8 ≈ 0.698.
      If m_NumberOfClasses <= 2 Then
        Score = ((m_AverageAreaUnderROCCurve * 3.0#) + _
                 (m_PercentCorrect * 2.0#) + _
                 (Score * 1.0#)) / 6 * m_AverageClassPercentCorrect

        scoreBasisString = "[3*AUROC(" & m_AverageAreaUnderROCCurve.ToString("F3") & ")+" & _
                           "2*PC(" & m_PercentCorrect.ToString("F3") & ")+" & _
                           "(" & scoreBasisString & ")/6]*ACPC(" & m_AverageClassPercentCorrect.ToString("F3") & ")"
      Else
        ' With more than two classes, the weights of percent correct and AUROC swap, so percent
        ' correct dominates. The product with average class accuracy still drives the score toward
        ' 0 when any class is mostly missed.
        Score = ((m_PercentCorrect * 3.0#) + _
                 (m_AverageAreaUnderROCCurve * 2.0#) + _
                 (Score * 1.0#)) / 6 * m_AverageClassPercentCorrect

        scoreBasisString = "[3*PC(" & m_PercentCorrect.ToString("F3") & ")+" & _
                           "2*AUROC(" & m_AverageAreaUnderROCCurve.ToString("F3") & ")+" & _
                           "(" & scoreBasisString & ")/6]*ACPC(" & m_AverageClassPercentCorrect.ToString("F3") & ")"
      End If

    End If

  End Function

  ''' <summary>
  ''' Adds one occurrence to the cell for a desired/output pair, one row at a time. The load creates
  ''' entries if none are stored, and bounds come from the array itself, so for a regressor the pair
  ''' (bin, 0) addresses an error bin.
  ''' </summary>
  Public Function UpdateOutputStatisticsForRow(ByVal selectedDesiredIndex As Integer, _
                                               ByVal selectedOutputIndex As Integer) As Boolean

    Dim returnValue As Boolean
    Dim errorMessage As String

    returnValue = True
    errorMessage = ""

    Try
      ' make sure the statistics are loaded.
      If Storage_Load_ConfusionMatrix(True) Then

        If selectedDesiredIndex < m_ConfusionMatrix.GetLowerBound(0) OrElse _
           selectedDesiredIndex > m_ConfusionMatrix.GetUpperBound(0) OrElse _
           selectedOutputIndex < m_ConfusionMatrix.GetLowerBound(1) OrElse _
           selectedOutputIndex > m_ConfusionMatrix.GetUpperBound(1) Then
          returnValue = False
          errorMessage = "Index out of range: " & selectedDesiredIndex & "," & selectedOutputIndex & " vs. " & m_NumberOfClasses

        ElseIf m_ConfusionMatrix(selectedDesiredIndex, selectedOutputIndex) Is Nothing Then
          returnValue = False
          errorMessage = "ConfusionMatrix(" & selectedDesiredIndex & "," & selectedDesiredIndex & ") missing."
        Else
          If m_ConfusionMatrix(selectedDesiredIndex, selectedOutputIndex).IncreaseCount(1) Then
            ' if successful, nothing left to do.
          Else
            returnValue = False
            errorMessage = "IncreaseCount failed."
          End If
        End If
      Else
        returnValue = False
        errorMessage = "Could not load/create confusion matrix."
      End If

    Catch exc As Exception
      returnValue = False
      errorMessage = clsDPMessage.GenerateExceptionMessageText(exc, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
    End Try

    GenerateFailMessage(returnValue, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    UpdateOutputStatisticsForRow = returnValue

  End Function

#End Region

#Region "Data Storage"

#Region "Private Members"

  ''' <summary>
  ''' Removes the confusion entries that belong to this statistics row as part of deleting it; the
  ''' outcome of Storage_DeleteConfusionMatrix becomes the result.
  ''' </summary>
  Protected Overrides Function Storage_Delete_Children(Optional ByRef errorMessage As String = "", _
                                                       Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                                       Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean

    Dim success As Boolean

    success = True

    success = Storage_DeleteConfusionMatrix(errorMessage, connection)

    GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    Storage_Delete_Children = success

  End Function


  ''' <summary>
  ''' Reads every confusion entry whose parent is this object's ID into a list and closes the reader
  ''' before deleting any entry. Each deletion then runs without an open read cursor on the same
  ''' connection.
  ''' </summary>
  Protected Function Storage_DeleteConfusionMatrix(Optional ByRef errorMessage As String = "", _
                                                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                                   Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean

    Dim dataList As List(Of clsDPModelStatisticsConfusion)

    Dim dataStatement As String

    Dim dataWrapper As clsDPDataSetWrapper
    Dim dataObject As clsDPModelStatisticsConfusion

    Dim success As Boolean

    success = True

    dataList = New List(Of clsDPModelStatisticsConfusion)
    ' set value to the SQL command required to get the confusion matrix entries
    ' - SELECT ALL entries WHERE ModelStatisticsID equals the one of interest
    dataStatement = clsDPModelStatisticsConfusion.QueryStringForModelStatisticsID(CInt(ID))

    ' if the statement sets OK then
    If dataStatement <> "" Then

      ' get a reader based on the statement - using the relevant database connection object and a forward only cursor
      dataWrapper = g_DBAccess.GetDataSetWrapper(dataStatement, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

      ' if the data reader isn't nothing, then
      If dataWrapper IsNot Nothing Then

        Try

          ' Each record becomes a full confusion object so its own Storage_Delete can remove it
          ' and any of its children.
          While Not dataWrapper.EOF()

            ' construct a new confusion object based on the details in the current record, and add to the list
            dataList.Add(New clsDPModelStatisticsConfusion(dataWrapper))

            ' move to the next record
            dataWrapper.MoveNext()

          End While

        Catch ex As Exception

          ' set the return status appropriately and report the error
          success = False
          errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), clsDPWorkUnit.Object_ClassNameConst, "")

        Finally

          ' close the data reader and set to nothing
          dataWrapper.Close()
          dataWrapper = Nothing

        End Try

      Else

        ' set the return status appropriately and report the error
        success = False
        errorMessage = "Could not access confusion matrix: " & g_DBAccess.GetLastError("")

      End If

    Else

      ' set the return status appropriately and report the error
      success = False
      errorMessage = "Could not get clsDPModelStatisticsConfusion query."

    End If

    ' now, for every entry in the list, delete it
    If success Then
      ' Deletion is attempted only when the whole list was read, so a partial read never leads to
      ' a partial delete.
      For Each dataObject In dataList

        ' if the thread controller exists and indicates a stop, then don't delete
        If threadController IsNot Nothing AndAlso threadController.StopRequested(False) Then
          success = False

        ' attempt to delete the entry
        ElseIf Not dataObject.Storage_Delete(errorMessage, connection, threadController) Then

          ' set the return status appropriately and report the error
          success = False

          errorMessage = "Work unit delete failed."

        End If
      Next dataObject

    End If

    GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    Storage_DeleteConfusionMatrix = success

  End Function


  ''' <summary>
  ''' Fills m_ConfusionMatrix from stored entries the first time it is needed and returns True when
  ''' the matrix is usable. With no stored entries it creates blank ones only if createOnNotFound is
  ''' True. A stored count that does not match the expected shape is reported as a warning and the
  ''' matrix is rebuilt with fresh entries.
  ''' </summary>
  Protected Function Storage_Load_ConfusionMatrix(Optional ByVal createOnNotFound As Boolean = True, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean
    Dim errorMessage As String

    'Local variables
    Dim dataStatement As String
    Dim dataWrapper As clsDPDataSetWrapper

    Dim totalLength As Integer
    Dim loadedIndex As Integer

    Dim rowIndex As Integer
    Dim columnIndex As Integer

    Dim confusion As clsDPModelStatisticsConfusion

    success = True
    errorMessage = ""

    ' only attempt to load it once per session.
    If m_ConfusionMatrix(0, 0) Is Nothing Then

      ' set value to the SQL command required to get the confusion matrix entries for this statistics object
      dataStatement = clsDPModelStatisticsConfusion.QueryStringForModelStatisticsID(m_ID)
      ' if the statement sets OK then
      If dataStatement <> "" Then

        ' get a reader based on the statement - using the relevant database connection object and a forward only cursor
        dataWrapper = g_DBAccess.GetDataSetWrapper(dataStatement, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

        ' if the data reader isn't nothing, then
        If dataWrapper IsNot Nothing Then

          Try

            ' Expected entry count: NumberOfClasses squared for a classifier (3 classes give 9),
            ' or 20 bins for a regressor.
            If m_NumberOfClasses > 0 Then
              ReDim m_ConfusionMatrix(m_NumberOfClasses - 1, m_NumberOfClasses - 1)
              totalLength = m_NumberOfClasses * m_NumberOfClasses
            Else
              ReDim m_ConfusionMatrix(cPLUS_OutputErrorDistributionBinCount - 1, 0)
              totalLength = cPLUS_OutputErrorDistributionBinCount
            End If

            If m_NumberOfClasses > 0 Then
              For rowIndex = 0 To m_NumberOfClasses - 1
                For columnIndex = 0 To m_NumberOfClasses - 1
                  m_ConfusionMatrix(rowIndex, columnIndex) = Nothing
                Next columnIndex
              Next rowIndex
            Else
              For rowIndex = 0 To cPLUS_OutputErrorDistributionBinCount - 1
                m_ConfusionMatrix(rowIndex, 0) = Nothing
              Next rowIndex
            End If

            ' if we get a record, then
            If Not dataWrapper.EOF() Then

              loadedIndex = 0
              While success AndAlso Not dataWrapper.EOF()
                ' create a new statistics object from the record
                confusion = New clsDPModelStatisticsConfusion(dataWrapper)
                ' Entries are placed by their own DesiredIndex and OutputIndex, not by record
                ' order. The first entry outside the array stops the loop, since the While also
                ' tests success.
                If confusion.DesiredIndex < m_ConfusionMatrix.GetLowerBound(0) OrElse _
                   confusion.DesiredIndex > m_ConfusionMatrix.GetUpperBound(0) OrElse _
                   confusion.OutputIndex < m_ConfusionMatrix.GetLowerBound(1) OrElse _
                   confusion.OutputIndex > m_ConfusionMatrix.GetUpperBound(1) Then
                  success = False
                  errorMessage = "Entry (" & confusion.DesiredIndex & "," & confusion.OutputIndex & _
                                 ") outside expected array of (" & m_ConfusionMatrix.GetUpperBound(0) & _
                                 "," & m_ConfusionMatrix.GetLowerBound(1) & ")."
                Else
                  m_ConfusionMatrix(confusion.DesiredIndex, confusion.OutputIndex) = confusion
                  loadedIndex += 1
                End If
                ' move to the next record
                dataWrapper.MoveNext()

              End While

              ' Also runs after an out-of-range stop. Any mismatch, such as 20 entries found for a
              ' 3-class model expecting 9, discards what was loaded and replaces every cell with a
              ' new entry, so the array is fully populated when the call returns.
              If loadedIndex <> totalLength Then
                errorMessage = "Expected " & m_NumberOfClasses & " class matrix with " & (m_NumberOfClasses * m_NumberOfClasses) & " entries, got " & loadedIndex & " entries."
                If loadedIndex = cPLUS_OutputErrorDistributionBinCount Then
                  errorMessage = errorMessage & "(Expected class-based matrix, got stdev matrix.)"
                End If
                GenerateMessage(errorMessage, clsDPMessage.MessageSeverity.Severity_Warning, True)

                If m_NumberOfClasses > 0 Then
                  For rowIndex = 0 To m_NumberOfClasses - 1
                    For columnIndex = 0 To m_NumberOfClasses - 1
                      m_ConfusionMatrix(rowIndex, columnIndex) = New clsDPModelStatisticsConfusion(m_ID, rowIndex, columnIndex, connection)
                    Next columnIndex
                  Next rowIndex
                Else
                  For rowIndex = 0 To cPLUS_OutputErrorDistributionBinCount - 1
                    m_ConfusionMatrix(rowIndex, 0) = New clsDPModelStatisticsConfusion(m_ID, rowIndex, 0, connection)
                  Next rowIndex
                End If

              End If
            ElseIf createOnNotFound Then
              ' create all the missing bits

              If m_NumberOfClasses > 0 Then
                For rowIndex = 0 To m_NumberOfClasses - 1
                  For columnIndex = 0 To m_NumberOfClasses - 1
                    m_ConfusionMatrix(rowIndex, columnIndex) = New clsDPModelStatisticsConfusion(m_ID, rowIndex, columnIndex, connection)
                  Next columnIndex
                Next rowIndex
              Else
                For rowIndex = 0 To cPLUS_OutputErrorDistributionBinCount - 1
                  m_ConfusionMatrix(rowIndex, 0) = New clsDPModelStatisticsConfusion(m_ID, rowIndex, 0, connection)
                Next rowIndex
              End If
            Else
              ' can't load and haven't created
              success = False
              errorMessage = "Confusion matrix not found (w/nocreate)."
            End If

          Catch ex As Exception

            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")

          Finally

            ' Closes the reader in every case, including after an exception while building
            ' entries.
            dataWrapper.Close()
            dataWrapper = Nothing

          End Try

        Else

          ' set the return status appropriately and report the error
          success = False
          errorMessage = "Could not access confusion matrix: " & g_DBAccess.GetLastError("")

        End If

      End If

    End If

    GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    Storage_Load_ConfusionMatrix = success

  End Function

  ''' <summary>
  ''' Reads all class-specific fields from the current record; the result is always True, so a
  ''' conversion error surfaces as an exception to the caller.
  ''' </summary>
  Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

    Dim success As Boolean

    success = True

    m_ModelID = CType(dataWrapper.Value(s_ModelID, False), Integer)
    ' The stored integer is cast back to the allocation enum, mirroring
    ' Storage_Write_ClassSpecific.
    m_DataAllocationSet = CType(dataWrapper.Value(s_DataAllocationSet, False), clsDPDataAllocation.DataAllocationSetEnum)
    m_DesiredExperimentColumnID = CType(dataWrapper.Value(s_DesiredExperimentColumnID, False), Integer)

    m_AverageCorrelation = CDbl(dataWrapper.Value(s_AverageCorrelation, False))
    m_AverageNormalizedMeanAbsoluteError = CDbl(dataWrapper.Value(s_AverageNormalizedMeanAbsoluteError, False))
    m_AverageNormalizedRootMeanSquaredError = CDbl(dataWrapper.Value(s_AverageNormalizedRootMeanSquaredError, False))
    m_AverageMeanAbsoluteError = CDbl(dataWrapper.Value(s_AverageMeanAbsoluteError, False))
    m_AverageRootMeanSquaredError = CDbl(dataWrapper.Value(s_AverageRootMeanSquaredError, False))
    m_AverageAreaUnderROCCurve = CDbl(dataWrapper.Value(s_AverageAreaUnderROCCurve, False))

    m_PercentCorrect = CDbl(dataWrapper.Value(s_PercentCorrect, False))
    m_AverageClassPercentCorrect = CDbl(dataWrapper.Value(s_AverageClassPercentCorrect, False))

    m_NumberOfClasses = CInt(dataWrapper.Value(s_NumberOfClasses, False))
    m_MaximumAbsoluteError = CDbl(dataWrapper.Value(s_MaximumAbsoluteError, False))

    Storage_Reload_ClassSpecific = success

  End Function

  Public Overrides ReadOnly Property Storage_TableName() As String
    Get
      Storage_TableName = Storage_TableNameConst
    End Get
  End Property

  Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
    Dim success As Boolean

    success = True

    ' Verifies index 1 on ModelID plus DataAllocationSet, the pair that identifies one statistics
    ' row per model and set.
    Call Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, _
                                       s_ModelID, s_DataAllocationSet, "", "", "", "", "", "", "", "")

    Storage_VerifyIndices_ClassSpecific = success

  End Function

  Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

    Dim success As Boolean

    success = True

    ' Links ModelID to the ID of the Models table, with Cascade as the first relationship action
    ' and NoAction as the second.
    Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ModelID, "Models", s_ID, _
                                         connection, errorMessage, _
                                         clsDPDatabaseAccess.RelationshipActionEnum.Cascade, _
                                         clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

    Storage_VerifyRelationships_ClassSpecific = success

  End Function

  ''' <summary>
  ''' Ensures every stored column exists with type and default 0. The order matches neither read nor
  ''' write, since each field is addressed by name.
  ''' </summary>
  Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

    ' Integer fields
    Storage_VerifyColumn_Integer(success, connection, s_ModelID, errorMessage, tableChanged, 0, False)
    Storage_VerifyColumn_Integer(success, connection, s_DataAllocationSet, errorMessage, tableChanged, 0, False)
    Storage_VerifyColumn_Integer(success, connection, s_DesiredExperimentColumnID, errorMessage, tableChanged, 0, False)

    ' Real fields
    Storage_VerifyColumn_Double(success, connection, s_AverageCorrelation, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_AverageNormalizedMeanAbsoluteError, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_AverageNormalizedRootMeanSquaredError, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_AverageMeanAbsoluteError, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_AverageRootMeanSquaredError, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_AverageAreaUnderROCCurve, errorMessage, tableChanged, 0.0#)

    Storage_VerifyColumn_Double(success, connection, s_PercentCorrect, errorMessage, tableChanged, 0.0#)
    Storage_VerifyColumn_Double(success, connection, s_AverageClassPercentCorrect, errorMessage, tableChanged, 0.0#)

    Storage_VerifyColumn_Integer(success, connection, s_NumberOfClasses, errorMessage, tableChanged, 0, False)
    Storage_VerifyColumn_Double(success, connection, s_MaximumAbsoluteError, errorMessage, tableChanged, 0.0#)


  End Sub

  ''' <summary>
  ''' Writes every field into the current record by column name. Always returns True, so failures
  ''' come from the wrapper itself.
  ''' </summary>
  Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

    ' Local variable(s).
    Dim success As Boolean

    success = True

    dataWrapper.Value(s_ModelID, False) = m_ModelID
    dataWrapper.Value(s_DataAllocationSet, False) = m_DataAllocationSet
    dataWrapper.Value(s_DesiredExperimentColumnID, False) = m_DesiredExperimentColumnID

    dataWrapper.Value(s_AverageCorrelation, False) = m_AverageCorrelation
    dataWrapper.Value(s_AverageNormalizedMeanAbsoluteError, False) = m_AverageNormalizedMeanAbsoluteError
    dataWrapper.Value(s_AverageNormalizedRootMeanSquaredError, False) = m_AverageNormalizedRootMeanSquaredError
    dataWrapper.Value(s_AverageMeanAbsoluteError, False) = m_AverageMeanAbsoluteError
    dataWrapper.Value(s_AverageRootMeanSquaredError, False) = m_AverageRootMeanSquaredError
    dataWrapper.Value(s_AverageAreaUnderROCCurve, False) = m_AverageAreaUnderROCCurve

    dataWrapper.Value(s_PercentCorrect, False) = m_PercentCorrect
    dataWrapper.Value(s_AverageClassPercentCorrect, False) = m_AverageClassPercentCorrect

    dataWrapper.Value(s_NumberOfClasses, False) = m_NumberOfClasses
    dataWrapper.Value(s_MaximumAbsoluteError, False) = m_MaximumAbsoluteError

    Storage_Write_ClassSpecific = success

  End Function

  ''' <summary>
  ''' Builds a SELECT of every statistics row of a model, one per allocation set. The model ID is
  ''' appended as an integer literal, and the column name comes from ConstructColumnNameForQuery.
  ''' </summary>
  Public Shared Function QueryStringForModelID(ByVal modelID As Integer) As String

    QueryStringForModelID = "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
                            clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelID, False) & _
                            " = " & _
                            modelID & ")"

  End Function

  ''' <summary>
  ''' Narrows QueryStringForModelID to one allocation set, compared as the enum's integer value,
  ''' which is how the set is stored and matches the indexed column pair.
  ''' </summary>
  Public Shared Function QueryStringForModelIDAndType(ByVal modelID As Integer, ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum) As String

    QueryStringForModelIDAndType = "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
                                   clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelID, False) & _
                                   " = " & _
                                   modelID & _
                                   ") AND (" & _
                                   clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DataAllocationSet, False) & _
                                   " = " & _
                                   CType(dataAllocationSet, Integer) & _
                                   ")"

  End Function

#End Region

#End Region

End Class
