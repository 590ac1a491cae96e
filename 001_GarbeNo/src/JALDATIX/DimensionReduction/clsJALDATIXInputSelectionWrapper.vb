Option Strict Off
Option Explicit On
Imports GarbeNo.SELTEDOR.DimensionReduction

Namespace JALDATIX.DimensionReduction

    ''' <summary>
    ''' Provides the wrapper class for use of the <c>clsJALDATIXInputSelection</c> by non-dot-net users
    ''' </summary>
    Public Class clsJALDATIXInputSelectionWrapper
        Private m_InputSelection As clsJALDATIXInputSelection


        ''' <summary>
        ''' Destructor for the the <c>clsJALDATIXInputSelectionWrapper</c> object
        ''' </summary>
        Public Sub Dispose()
            m_InputSelection.Dispose()
        End Sub

        ''' <summary>
        ''' Creates the selection object without data. The data set is then supplied through
        ''' SetDataSet.
        ''' </summary>
        Public Sub New()
            m_InputSelection = New clsJALDATIXInputSelection()
        End Sub

        ''' <summary>
        ''' Constructor for the the <c>clsJALDATIXInputSelectionWrapper</c> object
        ''' </summary>
        ''' <param name="inputArray"> <see cref="array">Array</see> that contains the inputs of the inputs/output dataset presented as the row wise manner.</param>
        ''' <param name="desiredOutputArray"> Array that contains the outputs of the inputs/output dataset presented as the row wise manner.</param>
        ''' <param name="numberOfInputs">The number of inputs per data set record (row) in the <paramref name="inputArray"/>.</param>
        ''' <param name="numberOfRecords">The number of records (rows) in the <paramref name="inputArray"/>.</param>
        ''' <param name="numberOfClasses">The number of classes in the <paramref name="desiredOutputArray"/></param>
        Public Sub New(ByRef inputArray As Double(), ByRef desiredOutputArray As Double(), _
                       ByVal numberOfInputs As Int32, ByVal numberOfRecords As Int32, ByVal numberOfClasses As Int32)

            Dim i, j As Int32
            Dim inputArrayTemp As Double()
            Dim outputArrayTemp As Double()
            ' Both buffers are sized from the counts, not from the caller's arrays. The caller's
            ' arrays must hold at least numberOfRecords times numberOfInputs (respectively
            ' numberOfClasses) values, or indexing throws.
            inputArrayTemp = New Double(numberOfRecords * numberOfInputs - 1) {}
            outputArrayTemp = New Double(numberOfRecords * numberOfClasses - 1) {}
            For i = 0 To numberOfRecords - 1
                For j = 0 To numberOfInputs - 1
                    ' Row-major layout: input j of record i sits at i * numberOfInputs + j. For
                    ' example, with 3 inputs, record 2, input 1 is at index 7.
                    inputArrayTemp(i * numberOfInputs + j) = inputArray(i * numberOfInputs + j)
                Next j
                For j = 0 To numberOfClasses - 1
                    outputArrayTemp(i * numberOfClasses + j) = desiredOutputArray(i * numberOfClasses + j)
                Next j
            Next i

            ' The selection object receives the trimmed copies, never the caller's arrays.
            m_InputSelection = New clsJALDATIXInputSelection(inputArrayTemp, outputArrayTemp, numberOfInputs, numberOfRecords, numberOfClasses)
            inputArrayTemp = Nothing
            outputArrayTemp = Nothing
        End Sub 'New


        ''' <summary>
        ''' Selects the set of inputs
        ''' </summary>
        Public Function SelectInputSet() As Int32
            Return m_InputSelection.SelectInputSet()
        End Function


        ''' <summary>
        ''' Return the type of objective function
        ''' </summary>
        ''' <remarks>
        ''' The valid types are:<br/>
        ''' <list type="bullet">
        ''' <item><description><i>0</i>: Achievement of highest correlation coefficient</description></item>
        ''' <item><description><i>1</i>: Achievement of lowest relative error</description></item>
        ''' </list>
        ''' </remarks>
        Public Function GetObjectiveType() As Int32
            ' Returned as a plain Int32 so that callers outside .NET get the numeric codes listed
            ' above.
            Return m_InputSelection.GetObjectiveType()
        End Function

        ''' <summary>
        ''' Set the type of objective function
        ''' </summary>
        ''' <param name="objType">Type of objective function<br/></param>
        ''' <remarks>
        ''' The valid types of the objective functions are:<br/>
        ''' <list type="bullet">
        ''' <item><description><i>0</i>: achievement of highest correlation coeficience</description></item>
        ''' <item><description><i>1</i>: achievement of lowest relative error</description></item>
        ''' </list>
        ''' </remarks>
        Public Sub SetObjectiveType(ByVal objType As ObjectiveType)
            ' CType converts by underlying numeric value. The wrapper's enum values must therefore
            ' match those of the SELTEDOR enum.
            m_InputSelection.SetObjectiveType(CType(objType, GarbeNo.SELTEDOR.DimensionReduction.ObjectiveType))
        End Sub


        ''' <summary>
        ''' Return the type of the problem model to be solved
        ''' </summary>
        ''' <remarks>
        ''' The valid types are:<br/>
        ''' <list type="bullet">
        ''' <item><description><i>0</i>: Regression problem</description></item>
        ''' <item><description><i>1</i>: Classifiaction problem</description></item>
        ''' </list>
        ''' </remarks>
        Public Function GetProblemType() As Int32
            Return m_InputSelection.GetProblemType()
        End Function 

        ''' <summary>
        ''' Set the problem model type to be solved
        ''' </summary>
        ''' <param name="probType">The type of the problem to be solved<br/></param>
        ''' <remarks>
        ''' The valid types of the models are:<br/>
        ''' <list type="bullet">
        ''' <item><description><i>0</i>: Regression problem type</description></item>
        ''' <item><description><i>1</i>: Classifiaction problem type</description></item>
        ''' </list>
        ''' </remarks>
        Public Sub SetProblemType(ByVal probType As ProblemType)
            m_InputSelection.SetProblemType(CType(probType, GarbeNo.SELTEDOR.DimensionReduction.ProblemType)) 
        End Sub

        ''' <summary>
        ''' Return the type of the performance base (training/cross-validation set)
        ''' </summary>
        ''' <remarks>
        ''' The valid types are:<br/>
        ''' <list type="bullet">
        ''' <item><description><i>0</i>: Training set</description></item>
        ''' <item><description><i>1</i>: Cross-validation set</description></item>
        ''' </list>
        ''' </remarks>
        Public Function GetPerformanceBase() As Int32
            Return m_InputSelection.GetPerformanceBase
        End Function

        ''' <summary>
        ''' Set the type of the performance base (train set/cross-validation set)
        ''' </summary>
        ''' <param name="pBase">The type of the performance base<br/></param>
        ''' <remarks>
        ''' The valid types of the performance base are:<br/>
        ''' <list type="bullet">
        ''' <item><description><i>0</i>: Training set</description></item>
        ''' <item><description><i>1</i>: Cross-validation set</description></item>
        ''' </list>
        ''' </remarks>
        Public Sub SetPerformanceBase(ByVal pBase As DataSetType)
            m_InputSelection.SetPerformanceBase(CType(pBase, GarbeNo.SELTEDOR.DimensionReduction.DataSetType))
        End Sub


        Public Function GetSearchType() As Int32
            Return m_InputSelection.GetSearchType
        End Function


        Public Sub SetSearchType(ByVal searchType As SearchAlgorithmType)
            m_InputSelection.SetSearchType(CType(searchType, GarbeNo.SELTEDOR.DimensionReduction.SearchAlgorithmType))
        End Sub

        Public Function GetStopCriteria() As Int32
            Return m_InputSelection.GetStopCriteria()
        End Function

        Public Sub SetStopCriteria(ByVal stopType As StopCriteriaType)
            m_InputSelection.SetStopCriteria(CType(stopType, GarbeNo.SELTEDOR.DimensionReduction.StopCriteriaType))
        End Sub

        Public Function GetChosenInputs() As Int32()
            Dim i As Int32
            Dim ListOfChosenInputs As Int32()
            Dim nChosenInputs As Int32
            Dim ChosenInputs As GarbeNo.SELTEDOR.clsJALDATIXVector

            ChosenInputs = m_InputSelection.GetChosenInputs()
            ' An empty vector gives a zero-length array, because New Int32(-1) {} is valid.
            nChosenInputs = ChosenInputs.Count()
            ListOfChosenInputs = New Int32(nChosenInputs - 1) {}
            For i = 0 To nChosenInputs - 1
                ' The indices arrive as doubles. CInt rounds to the nearest integer, with halves
                ' going to even.
                ListOfChosenInputs(i) = CInt((ChosenInputs(i)))
            Next i

            Return ListOfChosenInputs
        End Function

        Public Sub AddAttributeDefinition(ByVal iNumberOfLags As Int32, ByVal iNumberOfIntervals As Int32, ByVal bIsAnalog As Boolean, ByVal dType As DiscretizationType)
            m_InputSelection.AddAttributeDefinition(iNumberOfLags, iNumberOfIntervals, bIsAnalog, _
                                          CType(dType, GarbeNo.SELTEDOR.DimensionReduction.DiscretizationType))
        End Sub

        Public Function Attributes(ByVal index As Int32) As GarbeNo.SELTEDOR.DimensionReduction.AttributeDefinition
            ' Returned as the SELTEDOR type itself, unlike the getters above, which return plain
            ' Int32 codes.
            Return m_InputSelection.Attributes(index)
        End Function

        ''' <summary>
        ''' Sets the input/output data set
        ''' </summary>
        ''' <param name="inputArray"> <see cref="array">Array</see> that contains the inputs of the inputs/output dataset presented as the row wise manner.</param>
        ''' <param name="desiredOutputArray"> Array that contains the outputs of the inputs/output dataset presented as the row wise manner.</param>
        ''' <param name="numberOfInputs">The number of inputs per data set record (row) in the <paramref name="inputArray"/>.</param>
        ''' <param name="numberOfRecords">The number of records (rows) in the <paramref name="inputArray"/>.</param>
        ''' <param name="numberOfClasses">The number of classes in the <paramref name="desiredOutputArray"/></param>
        ''' <remarks>New data set will be loaded</remarks>
        Public Function SetDataSet(ByRef inputArray As Double(), ByRef desiredOutputArray As Double(), _
                                   ByVal numberOfInputs As Int32, ByVal numberOfRecords As Int32, ByVal numberOfClasses As Int32) As Int32
            Dim i, j As Int32
            Dim inputArrayTemp As Double()
            Dim outputArrayTemp As Double()
            Dim Res As Int32

            ' Same row-major copy as the constructor, with the same minimum length required of the
            ' caller's arrays.
            inputArrayTemp = New Double(numberOfRecords * numberOfInputs - 1) {}
            outputArrayTemp = New Double(numberOfRecords * numberOfClasses - 1) {}
            For i = 0 To numberOfRecords - 1
                For j = 0 To numberOfInputs - 1
                    inputArrayTemp(i * numberOfInputs + j) = inputArray(i * numberOfInputs + j)
                Next j
                For j = 0 To numberOfClasses - 1
                    outputArrayTemp(i * numberOfClasses + j) = desiredOutputArray(i * numberOfClasses + j)
                Next j
            Next i

            ' The result code of the inner SetDataSet is passed back unchanged.
            Res = m_InputSelection.SetDataSet(inputArrayTemp, outputArrayTemp, numberOfInputs, numberOfRecords, numberOfClasses)
            inputArrayTemp = Nothing
            outputArrayTemp = Nothing
            Return Res
        End Function 'SetDataSet

        ''' <summary>
        ''' Provides separation of an input/output data set into training, testing and cross validation sets
        ''' </summary>
        ''' <param name="dblTrainPortion">proportion of data that form the train data set</param>
        ''' <param name="dblCVPortion">proportion of data that form the cross-validation data set</param>
        ''' <param name="dblTestPortion">proportion of data that form the testing data set</param>
        ''' <param name="bRandomize">sets if the data set should be randomized prior to separation</param>
        ''' <remarks>True randomizes the data</remarks>
        Public Function SetDataSetTag(ByVal dblTrainPortion As Double, ByVal dblCVPortion As Double, ByVal dblTestPortion As Double, ByVal bRandomize As Boolean) As Int32
            ' The three portions and the randomize flag are forwarded unchanged, with no check
            ' here that they sum to one.
            Return m_InputSelection.SetDataSetTag(dblTrainPortion, dblCVPortion, dblTestPortion, bRandomize)
        End Function

    End Class

End Namespace
