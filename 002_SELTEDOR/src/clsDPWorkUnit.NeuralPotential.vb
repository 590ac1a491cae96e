' Computes per-input, per-desired measures for a neural model and stores them on the input
' columns, and also writes the outputs of a combined model. The sensitivity routine runs
' percentile-based input rows through m_CSWNetwork and records normalized output spreads through
' AddNeuralOutputContribution. The potential routine makes two passes over the data in sequence.
' The first gathers variances, covariances and input ranges, split by whether the desired value is
' above its training mean; the second counts rows that fall in those ranges, and both passes feed
' AddNeuralPotential. The combiner copies each row's inputs straight to the outputs and then
' finalizes the model statistics.
Option Strict On
Option Explicit On

Partial Friend Class clsDPWorkUnit
    Inherits clsDPCalculationObject

    ''' <summary>
    ''' Measures how far each network output moves when one input is swept through its percentiles,
    ''' using rows that m_Data.SensitivityInputDataArray produces for each input, dither and
    ''' percentile. For each input/desired pair it keeps the largest output range and the mean
    ''' standard deviation across three dithers. It normalizes both against the per-desired maximum
    ''' and the per-desired sum over all inputs, and passes the averaged factors to
    ''' AddNeuralOutputContribution. The optional connection is handed through to every data call
    ''' and may be Nothing.
    ''' </summary>
    Protected Function PerformWork_Neural_InternalSensitivity(threadController As clsDPThreadController,
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        '--> This function calculates internal sensitivity using an 'indirect' method

        Dim bSuccess As Boolean = True
        Dim strMessage As String = ""
        ' Names the stage shown in an exception message from the Catch below; it is updated as the
        ' work moves from dither setup to statistics to storing.
        Dim strCurrentStep As String = "init"

        ' Guards the sizing below: with zero inputs or zero desired there would be nothing to
        ' sweep or store.
        If m_Data Is Nothing OrElse
            m_Data.NumberOfInputs = 0 OrElse
            m_Data.NumberOfDesired = 0 Then
            bSuccess = False
            strMessage = "Missing data."

        ElseIf m_Data.NumberOfDesired <> m_Data.OutputColumns.Count Then
            bSuccess = False
            strMessage = "NumDesired=" & m_Data.NumberOfDesired & ", NumOutputs=" & m_Data.OutputColumns.Count

        Else
            Try
                '------> Define our variables

                Dim dblOrigInputArray() As Double
                Dim nTest As Integer
                ' Both big arrays are flattened input-by-desired grids indexed as nInput + nOutput
                ' * NumberOfInputs; with 3 inputs, input 1 of desired 2 sits at 1 + 2*3 = 7. The
                ' Test grid holds the largest output range per pair and the Total grid holds the
                ' mean standard deviation.
                Dim dblBigSensitivityInTestByInputByDesired((m_Data.NumberOfInputs * m_Data.NumberOfDesired) - 1) As Double
                Dim dblBigSensitivityInTotalByInputByDesired((m_Data.NumberOfInputs * m_Data.NumberOfDesired) - 1) As Double
                ' Per desired, these four hold the maximum and the running sum over all inputs of
                ' the two per-pair measures; the Average arrays are sums, never divided by the
                ' input count, and become denominators in the store step.
                Dim dblMaxTotalSensitivityByDesired(m_Data.NumberOfDesired - 1) As Double
                Dim dblMaxTotalInfluenceByDesired(m_Data.NumberOfDesired - 1) As Double
                Dim dblAverageTotalSensitivityByDesired(m_Data.NumberOfDesired - 1) As Double
                Dim dblAverageTotalInfluenceByDesired(m_Data.NumberOfDesired - 1) As Double
                ' Zeroes every entry so the maximum comparisons and sums below start from 0.
                For nOutput As Integer = 0 To m_Data.NumberOfDesired - 1
                    For nInput As Integer = 0 To m_Data.NumberOfInputs - 1
                        dblBigSensitivityInTestByInputByDesired(nInput + (nOutput * m_Data.NumberOfInputs)) = 0
                        dblBigSensitivityInTotalByInputByDesired(nInput + (nOutput * m_Data.NumberOfInputs)) = 0
                    Next nInput
                    dblMaxTotalSensitivityByDesired(nOutput) = 0
                    dblAverageTotalSensitivityByDesired(nOutput) = 0
                    dblMaxTotalInfluenceByDesired(nOutput) = 0
                    dblAverageTotalInfluenceByDesired(nOutput) = 0
                Next nOutput
                ' Buffers reused for every input, dither and percentile: one receives the input
                ' row, the other receives the network's outputs for that row.
                ReDim dblOrigInputArray(m_Data.NumberOfInputs - 1)
                Dim dblNetOutputNormalArray(m_Data.NumberOfDesired - 1) As Double

                For nInput As Integer = 0 To m_Data.NumberOfInputs - 1
                    ' A stop request ends the input loop early. The store step below still runs,
                    ' so inputs that were not reached keep their zeroed grid entries.
                    If threadController.StopRequested(False) Then
                        bSuccess = False
                        strMessage = "Thread stopped."
                        Exit For
                    End If

                    ' Per-input accumulators across the three dithers: the largest range seen, the
                    ' sum of positive standard deviations, and how many dithers contributed one.
                    Dim dblBigSensitivityInTestByDesired(m_Data.NumberOfDesired - 1) As Double
                    Dim dblTotalSensitivityByDesired(m_Data.NumberOfDesired - 1) As Double
                    ' Declared as Double, so the average computed from it below is a
                    ' floating-point division.
                    Dim nTotalSensitivityCount(m_Data.NumberOfDesired - 1) As Double
                    For nOutput As Integer = 0 To m_Data.NumberOfDesired - 1
                        dblBigSensitivityInTestByDesired(nOutput) = 0
                        dblTotalSensitivityByDesired(nOutput) = 0
                        nTotalSensitivityCount(nOutput) = 0
                    Next nOutput

                    '------> We're going to dither the variable 3 times, then take the maximum sensitivity found
                    For nDither As Integer = 1 To 3
                        strCurrentStep = "init dither #" & nDither

                        Dim nNumValueRecords As Integer = 0

                        ' Per-dither statistics over the percentile runs. Min starts at
                        ' Double.MaxValue and max at Double.MinValue, so the first successful
                        ' output replaces both.
                        Dim dblSensitivityMinByDesired(m_Data.NumberOfDesired - 1) As Double
                        Dim dblSensitivityMaxByDesired(m_Data.NumberOfDesired - 1) As Double
                        Dim dblSensitivitySumByDesired(m_Data.NumberOfDesired - 1) As Double
                        Dim dblSensitivitySumSqByDesired(m_Data.NumberOfDesired - 1) As Double

                        For nOutput As Integer = 0 To m_Data.NumberOfDesired - 1
                            dblSensitivityMinByDesired(nOutput) = Double.MaxValue
                            dblSensitivityMaxByDesired(nOutput) = Double.MinValue
                        Next nOutput

                        '----------> Run through the percentiles in steps of 10
                        strCurrentStep = "percentile #" & nDither
                        ' Eleven percentile points, 0 through 100 in steps of 10. A point is used
                        ' only when SensitivityInputDataArray returns True and the network call
                        ' returns 0; any other point is skipped without failing the method.
                        For nPercentile As Integer = 0 To 100 Step 10
                            '------> Get our input data values
                            If m_Data.SensitivityInputDataArray(nInput, nDither, nPercentile, dblOrigInputArray, connection) Then
                                '------> Run the network with our current input data, storing the output
                                nTest = m_CSWNetwork.GetResponse_Double(1, dblOrigInputArray, dblNetOutputNormalArray)

                                '------> Increase the threshold count if everything worked out
                                If nTest = 0 Then
                                    For nOutput As Integer = 0 To m_Data.NumberOfDesired - 1
                                        If dblNetOutputNormalArray(nOutput) < dblSensitivityMinByDesired(nOutput) Then dblSensitivityMinByDesired(nOutput) = dblNetOutputNormalArray(nOutput)
                                        If dblNetOutputNormalArray(nOutput) > dblSensitivityMaxByDesired(nOutput) Then dblSensitivityMaxByDesired(nOutput) = dblNetOutputNormalArray(nOutput)
                                        dblSensitivitySumByDesired(nOutput) += dblNetOutputNormalArray(nOutput)
                                        dblSensitivitySumSqByDesired(nOutput) += dblNetOutputNormalArray(nOutput) * dblNetOutputNormalArray(nOutput)
                                    Next nOutput
                                    ' Counts only points that produced network output; it is the n
                                    ' of the standard deviation below.
                                    nNumValueRecords += 1
                                End If

                            End If
                        Next nPercentile

                        '----------> Now, derive our final metrics for this input
                        strCurrentStep = "output stats"
                        For nOutput As Integer = 0 To m_Data.NumberOfDesired - 1
                            ' Range of this output over the dither's percentile sweep. If no point
                            ' succeeded, MinValue minus MaxValue overflows to negative infinity,
                            ' so it never replaces the stored range. Only the largest range across
                            ' the three dithers survives.
                            Dim dblRange As Double = dblSensitivityMaxByDesired(nOutput) - dblSensitivityMinByDesired(nOutput)
                            If dblRange > dblBigSensitivityInTestByDesired(nOutput) Then dblBigSensitivityInTestByDesired(nOutput) = dblRange

                            If nNumValueRecords > 1 Then
                                ' Sample variance from the running sums, (n*sumSq - sum^2) /
                                ' (n*(n-1)). For example, outputs 1, 2 and 3 give (3*14 -
                                ' 36)/(3*2) = 1, a standard deviation of 1. At least two points
                                ' are needed, and a zero or negative result from rounding is left
                                ' out rather than square-rooted.
                                Dim dblStdDev As Double = (nNumValueRecords * dblSensitivitySumSqByDesired(nOutput) - dblSensitivitySumByDesired(nOutput) * dblSensitivitySumByDesired(nOutput)) / (nNumValueRecords * (nNumValueRecords - 1))
                                If dblStdDev > 0 Then
                                    dblStdDev = System.Math.Sqrt(dblStdDev)
                                    dblTotalSensitivityByDesired(nOutput) += dblStdDev
                                    nTotalSensitivityCount(nOutput) += 1
                                End If
                            End If
                        Next nOutput

                    Next nDither

                    '----------> What is the max/average across all dithers
                    strCurrentStep = "get max and typical"

                    ' Folds the three dithers into this input's two measures: the largest range,
                    ' and the mean of the contributing standard deviations, which stays 0 when no
                    ' dither produced a positive one.
                    For nOutput As Integer = 0 To m_Data.NumberOfDesired - 1
                        Dim dblMaxSensitivity As Double = dblBigSensitivityInTestByDesired(nOutput)
                        Dim dblAverageSensitivity As Double = 0
                        If nTotalSensitivityCount(nOutput) > 0 Then
                            dblAverageSensitivity = dblTotalSensitivityByDesired(nOutput) / nTotalSensitivityCount(nOutput)
                        End If

                        dblBigSensitivityInTestByInputByDesired(nInput + (nOutput * m_Data.NumberOfInputs)) = dblMaxSensitivity
                        dblBigSensitivityInTotalByInputByDesired(nInput + (nOutput * m_Data.NumberOfInputs)) = dblAverageSensitivity

                        ' Per desired, tracks the largest value over all inputs and adds to the
                        ' sum over all inputs; these become the factor denominators in the store
                        ' step.
                        If dblMaxSensitivity > dblMaxTotalSensitivityByDesired(nOutput) Then dblMaxTotalSensitivityByDesired(nOutput) = dblMaxSensitivity
                        dblAverageTotalSensitivityByDesired(nOutput) += dblMaxSensitivity

                        If dblAverageSensitivity > dblMaxTotalInfluenceByDesired(nOutput) Then dblMaxTotalInfluenceByDesired(nOutput) = dblAverageSensitivity
                        dblAverageTotalInfluenceByDesired(nOutput) += dblAverageSensitivity
                    Next nOutput

                    ' Reports progress only in the last tenth of the range: after input k of N the
                    ' value is about 0.9 + 0.1*(k+1)/N. For example, it is 0.925 after the first
                    ' of 4 inputs and reaches about 1.0 at the last. A False return stops the
                    ' input loop.
                    If Not UpdatePercentComplete(CDbl(nInput + 1) / CDbl(m_Data.NumberOfInputs) * 0.09999999999999998 + 0.9, connection) Then
                        bSuccess = False
                        Exit For
                    End If
                Next nInput

                ' Walks InputColumns and OutputColumns in order, so their order must match the
                ' indexes used for the grids above.
                strCurrentStep = "store"
                Dim nInputIndex As Integer = 0
                For Each objInputColumn As clsDPProcessingDataColumn In m_Data.InputColumns
                    Dim nOutputIndex As Integer = 0
                    For Each objDesiredColumn As clsDPProcessingDataColumn In m_Data.OutputColumns
                        ' Each factor defaults to 1 when its denominator is 0, for example when no
                        ' input moved that output at all.
                        Dim dblMaxOutputFactor As Double = 1
                        Dim dblAverageOutputFactor As Double = 1
                        Dim dblMaxInfluenceFactor As Double = 1
                        Dim dblAverageInfluenceFactor As Double = 1

                        ' Max factors put the pair on a 0..1 scale relative to the most sensitive
                        ' input. Average factors divide by the sum over inputs, so for a desired
                        ' whose sum is positive they add up to 1 across inputs. For example,
                        ' ranges 2, 1 and 1 give max factors 1, 0.5 and 0.5 and average factors
                        ' 0.5, 0.25 and 0.25.
                        If dblMaxTotalSensitivityByDesired(nOutputIndex) > 0 Then dblMaxOutputFactor = dblBigSensitivityInTestByInputByDesired(nInputIndex + (nOutputIndex * m_Data.NumberOfInputs)) / dblMaxTotalSensitivityByDesired(nOutputIndex)
                        If dblAverageTotalSensitivityByDesired(nOutputIndex) > 0 Then dblAverageOutputFactor = dblBigSensitivityInTestByInputByDesired(nInputIndex + (nOutputIndex * m_Data.NumberOfInputs)) / dblAverageTotalSensitivityByDesired(nOutputIndex)

                        If dblMaxTotalInfluenceByDesired(nOutputIndex) > 0 Then dblMaxInfluenceFactor = dblBigSensitivityInTotalByInputByDesired(nInputIndex + (nOutputIndex * m_Data.NumberOfInputs)) / dblMaxTotalInfluenceByDesired(nOutputIndex)
                        If dblAverageTotalInfluenceByDesired(nOutputIndex) > 0 Then dblAverageInfluenceFactor = dblBigSensitivityInTotalByInputByDesired(nInputIndex + (nOutputIndex * m_Data.NumberOfInputs)) / dblAverageTotalInfluenceByDesired(nOutputIndex)

                        ' Passes the mean of the range-based and deviation-based factors, once for
                        ' the sum-normalized pair and once for the max-normalized pair. A False
                        ' return marks failure, but the loops continue and later pairs are still
                        ' stored.
                        If Not objInputColumn.AddNeuralOutputContribution(
                                CInt(objDesiredColumn.ExperimentColumnID),
                                objDesiredColumn.ScoreMultiplier_Neural("", connection),
                                (dblAverageOutputFactor + dblAverageInfluenceFactor) / 2,
                                (dblMaxOutputFactor + dblMaxInfluenceFactor) / 2,
                                connection) Then
                            bSuccess = False
                            strMessage = "AddNeuralContribution failed."
                        End If
                        nOutputIndex += 1
                    Next objDesiredColumn
                    nInputIndex += 1
                Next objInputColumn

            Catch ex As Exception
                bSuccess = False
                ' Includes strCurrentStep so the message shows which stage threw.
                strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, strCurrentStep, "")
            End Try

        End If

        ' The first argument is True on success or when a stop was requested, so a stop is passed
        ' the same way as success. The returned flag is still False after a stop inside the input
        ' loop.
        GenerateFailMessage((bSuccess OrElse threadController.StopRequested(False)),
            System.Reflection.MethodInfo.GetCurrentMethod, strMessage, "")

        Return bSuccess

    End Function

    ''' <summary>
    ''' Computes a correlation coefficient and a neural potential score for each input/desired pair
    ''' and stores both through AddNeuralPotential. It reads the data twice, and the first pass
    ''' fills the ranges the second pass tests against, so the passes cannot be merged or swapped.
    ''' The connection comes from Database_OpenConnectionIfNeeded and is released with
    ''' Database_CloseConnectionIfNeeded in the outer Finally.
    ''' </summary>
    Protected Function PerformWork_NeuralPotential(threadController As clsDPThreadController) As Boolean

        '--> This function calculates neural potential for all inputs
        Dim bSuccess As Boolean = True
        Dim strMessage As String = ""
        Dim objConnection As clsDPDatabaseConnectionWrapper = Nothing
        Dim bHaveLocalConnection As Boolean = False

        ' The bHaveLocalConnection flag set here is handed to Database_CloseConnectionIfNeeded in
        ' the Finally.
        If Database_OpenConnectionIfNeeded(objConnection, bHaveLocalConnection, True, True, "", 0) Then
            Try
                If Not VerifyColumns(True, False, True, objConnection) Then
                    bSuccess = False
                    strMessage = "Could not verify columns."

                ElseIf m_Data.InputMinimumState < clsDPExperimentColumn.ColumnStateEnum.SinglePassStatisticsAvailable Then
                    ' A prescan runs only when the inputs' minimum state is below
                    ' SinglePassStatisticsAvailable. Both passes below read Statistics_Mean for
                    ' every input and desired column.
                    If Not m_Data.PrescanData(threadController, objConnection) Then
                        bSuccess = False
                        strMessage = "Could not prescan data."
                    End If

                End If

                If bSuccess Then
                    '------> Define our variables

                    Dim nInput As Integer = 0
                    Dim nOutput As Integer = 0

                    ' Every grid is indexed (input, desired) in the order of InputColumns and
                    ' DesiredColumns. nCount counts rows where both values were non-null.
                    Dim nCount(NumberOfInputs(Nothing) - 1, NumberOfDesired(Nothing) - 1) As Integer
                    Dim dblInputVariance(NumberOfInputs(Nothing) - 1) As Double
                    Dim dblDesiredVariance(NumberOfDesired(Nothing) - 1) As Double

                    Dim dblCovarianceByInputDesired(NumberOfInputs(Nothing) - 1, NumberOfDesired(Nothing) - 1) As Double
                    ' Input ranges split by the desired value. GreaterThanAverage holds the min
                    ' and max input seen on rows whose desired is above its training mean, or is a
                    ' nonzero boolean; LessOrEqual covers all other rows. A range that never
                    ' receives a row keeps MaxValue/MinValue, so no value falls inside it in the
                    ' second pass.
                    Dim dblMinForDesiredGreaterThanAverageByInputDesired(NumberOfInputs(Nothing) - 1, NumberOfDesired(Nothing) - 1) As Double
                    Dim dblMaxForDesiredGreaterThanAverageByInputDesired(NumberOfInputs(Nothing) - 1, NumberOfDesired(Nothing) - 1) As Double
                    Dim dblMinForDesiredLessOrEqualAverageByInputDesired(NumberOfInputs(Nothing) - 1, NumberOfDesired(Nothing) - 1) As Double
                    Dim dblMaxForDesiredLessOrEqualAverageByInputDesired(NumberOfInputs(Nothing) - 1, NumberOfDesired(Nothing) - 1) As Double

                    ' Second-pass counts. Rows are tagged Negative when the desired is above its
                    ' mean or is a nonzero boolean, and Positive otherwise. Each tag is counted
                    ' separately for falling inside each of the two first-pass ranges.
                    Dim nPositiveDesiredGreaterThanAverageCountByInputDesired(NumberOfInputs(Nothing) - 1, NumberOfDesired(Nothing) - 1) As Integer
                    Dim nNegativeDesiredGreaterThanAverageCountByInputDesired(NumberOfInputs(Nothing) - 1, NumberOfDesired(Nothing) - 1) As Integer
                    Dim nPositiveDesiredLessOrEqualAverageCountByInputDesired(NumberOfInputs(Nothing) - 1, NumberOfDesired(Nothing) - 1) As Integer
                    Dim nNegativeDesiredLessOrEqualAverageCountByInputDesired(NumberOfInputs(Nothing) - 1, NumberOfDesired(Nothing) - 1) As Integer

                    For nInput = 0 To NumberOfInputs(Nothing) - 1
                        dblInputVariance(nInput) = 0
                        For nOutput = 0 To NumberOfDesired(Nothing) - 1
                            nCount(nInput, nOutput) = 0
                            dblCovarianceByInputDesired(nInput, nOutput) = 0
                            dblMinForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) = Double.MaxValue
                            dblMaxForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) = Double.MinValue
                            dblMinForDesiredLessOrEqualAverageByInputDesired(nInput, nOutput) = Double.MaxValue
                            dblMaxForDesiredLessOrEqualAverageByInputDesired(nInput, nOutput) = Double.MinValue

                            nPositiveDesiredGreaterThanAverageCountByInputDesired(nInput, nOutput) = 0
                            nNegativeDesiredGreaterThanAverageCountByInputDesired(nInput, nOutput) = 0
                            nPositiveDesiredLessOrEqualAverageCountByInputDesired(nInput, nOutput) = 0
                            nNegativeDesiredLessOrEqualAverageCountByInputDesired(nInput, nOutput) = 0
                        Next nOutput
                    Next nInput
                    For nOutput = 0 To NumberOfDesired(Nothing) - 1
                        dblDesiredVariance(nOutput) = 0
                    Next nOutput

                    ' First pass. The Finally calls CloseData even after an exception.
                    If m_Data.OpenData(clsDPProcessingData.ProcessingTypeEnum.PrescanInputsAndDesired, objConnection) Then
                        Try
                            ' Checked before the loop, so data that is already past its end fails
                            ' before any row is read.
                            If m_Data.HaveInputDataPastEndOfData(strMessage) Then
                                bSuccess = False
                                strMessage = "Missing data: " & strMessage

                            Else

                                '------> First loop through and get correlation coefficient
                                Do While Not m_Data.HaveInputDataPastEndOfData("") AndAlso bSuccess AndAlso Not threadController.StopRequested(False)

                                    ' Each row is read, used, then advanced. A failed read,
                                    ' advance or progress update sets bSuccess to False, which
                                    ' ends the loop.
                                    If m_Data.ReadInputData_OneRow(objConnection) Then
                                        nInput = 0
                                        For Each objInputColumn As clsDPProcessingDataColumn In m_Data.InputColumns
                                            If Not objInputColumn.CurrentValueIsNull Then
                                                ' Sums of squared deviations from the training mean,
                                                ' never divided by the row count; the divisors
                                                ' cancel in the correlation later. Input variance
                                                ' takes every row where the input is non-null,
                                                ' whatever the desired value.
                                                dblInputVariance(nInput) += (objInputColumn.CurrentValue - objInputColumn.Statistics_Mean(clsDPDataAllocation.DataAllocationSetEnum.Training, objConnection)) ^ 2

                                                nOutput = 0
                                                For Each objDesiredColumn As clsDPProcessingDataColumn In m_Data.DesiredColumns
                                                    If Not objDesiredColumn.CurrentValueIsNull Then
                                                        ' Covariance and nCount take only rows where both
                                                        ' the input and this desired are non-null.
                                                        nCount(nInput, nOutput) += 1
                                                        dblCovarianceByInputDesired(nInput, nOutput) += (objInputColumn.CurrentValue - objInputColumn.Statistics_Mean(clsDPDataAllocation.DataAllocationSetEnum.Training, objConnection)) * (objDesiredColumn.CurrentValue - objDesiredColumn.Statistics_Mean(clsDPDataAllocation.DataAllocationSetEnum.Training, objConnection))

                                                        '---------> For boolean, we count 1 as greater, 0 as less
                                                        '            and otherwise we see if we're greater than average
                                                        If objDesiredColumn.ValueType = clsDPProjectColumn.ValueTypeEnum.BooleanValues AndAlso
                                                                objDesiredColumn.CurrentValue <> 0 Then
                                                            ' A nonzero boolean desired counts as above average.
                                                            ' A zero boolean falls to the Else branch, because
                                                            ' the ElseIf excludes booleans.
                                                            If objInputColumn.CurrentValue < dblMinForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) Then dblMinForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) = objInputColumn.CurrentValue
                                                            If objInputColumn.CurrentValue > dblMaxForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) Then dblMaxForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) = objInputColumn.CurrentValue

                                                        ElseIf objDesiredColumn.ValueType <> clsDPProjectColumn.ValueTypeEnum.BooleanValues AndAlso
                                                                objDesiredColumn.CurrentValue > objDesiredColumn.Statistics_Mean(clsDPDataAllocation.DataAllocationSetEnum.Training, Nothing) Then
                                                            ' Non-boolean desired strictly above its training
                                                            ' mean; a value equal to the mean goes to the
                                                            ' LessOrEqual range.
                                                            If objInputColumn.CurrentValue < dblMinForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) Then dblMinForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) = objInputColumn.CurrentValue
                                                            If objInputColumn.CurrentValue > dblMaxForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) Then dblMaxForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) = objInputColumn.CurrentValue

                                                        Else
                                                            If objInputColumn.CurrentValue < dblMinForDesiredLessOrEqualAverageByInputDesired(nInput, nOutput) Then dblMinForDesiredLessOrEqualAverageByInputDesired(nInput, nOutput) = objInputColumn.CurrentValue
                                                            If objInputColumn.CurrentValue > dblMaxForDesiredLessOrEqualAverageByInputDesired(nInput, nOutput) Then dblMaxForDesiredLessOrEqualAverageByInputDesired(nInput, nOutput) = objInputColumn.CurrentValue

                                                        End If

                                                    End If
                                                    ' nOutput advances for every desired column, null or
                                                    ' not, so indexes stay aligned with DesiredColumns;
                                                    ' nInput below does the same for inputs.
                                                    nOutput += 1
                                                Next objDesiredColumn
                                            End If
                                            nInput += 1
                                        Next objInputColumn

                                        nOutput = 0
                                        For Each objDesiredColumn As clsDPProcessingDataColumn In m_Data.DesiredColumns
                                            If Not objDesiredColumn.CurrentValueIsNull Then
                                                ' Desired variance is summed once per row, outside
                                                ' the input loop, over rows where the desired is
                                                ' non-null.
                                                dblDesiredVariance(nOutput) += (objDesiredColumn.CurrentValue - objDesiredColumn.Statistics_Mean(clsDPDataAllocation.DataAllocationSetEnum.Training, objConnection)) ^ 2
                                            End If
                                            nOutput += 1
                                        Next objDesiredColumn

                                        ' A False from AdvanceCurrentRow ends the pass as a
                                        ' failure.
                                        If m_Data.AdvanceCurrentRow Then
                                            If Not UpdatePercentComplete(m_Data.CurrentRowPercent, objConnection) Then
                                                bSuccess = False
                                                strMessage = "UpdatePercentComplete failed."
                                            End If
                                        Else
                                            bSuccess = False
                                            strMessage = "AdvanceCurrentRow failed."
                                        End If
                                    Else
                                        bSuccess = False
                                        strMessage = "ReadInputData_OneRow failed."
                                    End If

                                Loop

                            End If

                        Catch ex As Exception
                            bSuccess = False
                            strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "", "")
                        Finally
                            ' Commits only when the pass succeeded and no stop was requested. A
                            ' close failure replaces the message only when nothing failed earlier,
                            ' so the first error is kept.
                            If Not m_Data.CloseData(bSuccess AndAlso Not threadController.StopRequested(False), True, objConnection) Then
                                If bSuccess Then
                                    strMessage = "CloseData failed."
                                    bSuccess = False
                                End If
                            End If
                        End Try
                    Else
                        bSuccess = False
                        strMessage = "OpenData failed."
                    End If

                    ' Second pass, run only after a clean first pass. It reopens the data with the
                    ' same processing type and repeats the open, read, advance and close pattern.
                    If bSuccess AndAlso Not threadController.StopRequested(False) Then
                        If m_Data.OpenData(clsDPProcessingData.ProcessingTypeEnum.PrescanInputsAndDesired, objConnection) Then
                            Try
                                If m_Data.HaveInputDataPastEndOfData(strMessage) Then
                                    bSuccess = False
                                    strMessage = "Missing data: " & strMessage

                                Else
                                    '------> Now, loop through getting z-score values
                                    Do While Not m_Data.HaveInputDataPastEndOfData("") AndAlso bSuccess AndAlso Not threadController.StopRequested(False)
                                        If m_Data.ReadInputData_OneRow(objConnection) Then
                                            nInput = 0
                                            For Each objInputColumn As clsDPProcessingDataColumn In m_Data.InputColumns
                                                If Not objInputColumn.CurrentValueIsNull Then
                                                    nOutput = 0
                                                    For Each objDesiredColumn As clsDPProcessingDataColumn In m_Data.DesiredColumns
                                                        If Not objDesiredColumn.CurrentValueIsNull Then

                                                            ' Rows whose desired is a nonzero boolean or, for
                                                            ' other types, above the training mean add to the
                                                            ' Negative counts. Each count rises when the input
                                                            ' lies inside the matching first-pass range,
                                                            ' inclusive at both ends, so one row can add to both
                                                            ' ranges when they overlap.
                                                            If objDesiredColumn.ValueType = clsDPProjectColumn.ValueTypeEnum.BooleanValues AndAlso
                                                                    objDesiredColumn.CurrentValue <> 0 Then
                                                                'Boolean values - 1 is always considered >, 0 is always considered <
                                                                If objInputColumn.CurrentValue >= dblMinForDesiredLessOrEqualAverageByInputDesired(nInput, nOutput) AndAlso
                                                                        objInputColumn.CurrentValue <= dblMaxForDesiredLessOrEqualAverageByInputDesired(nInput, nOutput) Then
                                                                    nNegativeDesiredLessOrEqualAverageCountByInputDesired(nInput, nOutput) += 1
                                                                End If
                                                                If objInputColumn.CurrentValue >= dblMinForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) AndAlso
                                                                        objInputColumn.CurrentValue <= dblMaxForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) Then
                                                                    nNegativeDesiredGreaterThanAverageCountByInputDesired(nInput, nOutput) += 1
                                                                End If

                                                            ElseIf objDesiredColumn.ValueType <> clsDPProjectColumn.ValueTypeEnum.BooleanValues AndAlso
                                                                    objDesiredColumn.CurrentValue > objDesiredColumn.Statistics_Mean(clsDPDataAllocation.DataAllocationSetEnum.Training, Nothing) Then
                                                                If objInputColumn.CurrentValue >= dblMinForDesiredLessOrEqualAverageByInputDesired(nInput, nOutput) AndAlso
                                                                        objInputColumn.CurrentValue <= dblMaxForDesiredLessOrEqualAverageByInputDesired(nInput, nOutput) Then
                                                                    nNegativeDesiredLessOrEqualAverageCountByInputDesired(nInput, nOutput) += 1
                                                                End If
                                                                If objInputColumn.CurrentValue >= dblMinForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) AndAlso
                                                                        objInputColumn.CurrentValue <= dblMaxForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) Then
                                                                    nNegativeDesiredGreaterThanAverageCountByInputDesired(nInput, nOutput) += 1
                                                                End If

                                                            Else
                                                                ' Desired at or below its mean, or a zero boolean,
                                                                ' adds to the Positive counts under the same
                                                                ' inclusive range tests.
                                                                If objInputColumn.CurrentValue >= dblMinForDesiredLessOrEqualAverageByInputDesired(nInput, nOutput) AndAlso
                                                                        objInputColumn.CurrentValue <= dblMaxForDesiredLessOrEqualAverageByInputDesired(nInput, nOutput) Then
                                                                    nPositiveDesiredLessOrEqualAverageCountByInputDesired(nInput, nOutput) += 1
                                                                End If
                                                                If objInputColumn.CurrentValue >= dblMinForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) AndAlso
                                                                        objInputColumn.CurrentValue <= dblMaxForDesiredGreaterThanAverageByInputDesired(nInput, nOutput) Then
                                                                    nPositiveDesiredGreaterThanAverageCountByInputDesired(nInput, nOutput) += 1
                                                                End If
                                                            End If

                                                        End If
                                                        nOutput += 1
                                                    Next objDesiredColumn
                                                End If
                                                nInput += 1
                                            Next objInputColumn

                                            ' As in the first pass, a failed advance or progress
                                            ' update stops the loop.
                                            If m_Data.AdvanceCurrentRow Then
                                                If Not UpdatePercentComplete(m_Data.CurrentRowPercent, objConnection) Then
                                                    bSuccess = False
                                                    strMessage = "UpdatePercentComplete(2) failed."
                                                End If
                                            Else
                                                bSuccess = False
                                                strMessage = "AdvanceCurrentRow(2) failed."
                                            End If
                                        Else
                                            bSuccess = False
                                            strMessage = "ReadInputData_OneRow(2) failed."
                                        End If

                                    Loop

                                End If

                            Catch ex As Exception
                                bSuccess = False
                                strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "", "")
                            Finally
                                ' Same commit rule as the first pass's close.
                                If Not m_Data.CloseData(bSuccess AndAlso Not threadController.StopRequested(False), True, objConnection) Then
                                    If bSuccess Then
                                        strMessage = "CloseData(2) failed."
                                        bSuccess = False
                                    End If
                                End If
                            End Try
                        Else
                            bSuccess = False
                            strMessage = "OpenData(2) failed."
                        End If

                    End If

                    ' Runs only when both passes finished without failure or stop, and writes one
                    ' result per input/desired pair.
                    If bSuccess AndAlso Not threadController.StopRequested(False) Then

                        '------> We now have all of our variables calculated, time to calc our neural potential
                        nInput = 0
                        For Each objInputColumn As clsDPProcessingDataColumn In m_Data.InputColumns
                            nOutput = 0
                            For Each objDesiredColumn As clsDPProcessingDataColumn In m_Data.DesiredColumns
                                Dim dblCorrelationCoefficient As Double = 0
                                ' Pearson correlation as the covariance over the root of the
                                ' product of the two variance sums; the unnormalized sums share
                                ' one scale, so no division by n is needed. The value stays 0 when
                                ' the pair had no rows, the covariance is 0, or either variance is
                                ' 0.
                                If nCount(nInput, nOutput) > 0 Then
                                    If dblCovarianceByInputDesired(nInput, nOutput) <> 0 AndAlso
                                            dblInputVariance(nInput) > 0 AndAlso
                                            dblDesiredVariance(nOutput) > 0 Then
                                        dblCorrelationCoefficient = dblCovarianceByInputDesired(nInput, nOutput) / System.Math.Sqrt(dblInputVariance(nInput) * dblDesiredVariance(nOutput))
                                    End If
                                    ' Guards against rounding. A non-finite value becomes 0, and a
                                    ' magnitude just over 1 is rounded to 8 decimals, so
                                    ' 1.0000000004 becomes 1; anything still over 1 becomes 0.
                                    If Double.IsInfinity(dblCorrelationCoefficient) OrElse Double.IsNaN(dblCorrelationCoefficient) Then
                                        '------> Something went wrong - a weird rounding error. Shouldn't happen.
                                        dblCorrelationCoefficient = 0

                                    ElseIf System.Math.Abs(dblCorrelationCoefficient) > 1 Then
                                        '------> If the correlation coefficient is really close to one, then sometimes we can get sum rounding errors; 
                                        '        round to 8 digits if values between -1.000001 and -1 (I realy can't see this condition coming about, but you never know)
                                        dblCorrelationCoefficient = System.Math.Round(dblCorrelationCoefficient, 8)
                                        If System.Math.Abs(dblCorrelationCoefficient) > 1 Then
                                            '------> Something really bad and wrong went wrong
                                            dblCorrelationCoefficient = 0
                                        End If
                                    End If
                                End If

                                ' Declared as Double so the ratios below are floating-point.
                                Dim nTotalPositive As Double = nPositiveDesiredLessOrEqualAverageCountByInputDesired(nInput, nOutput) + nPositiveDesiredGreaterThanAverageCountByInputDesired(nInput, nOutput)
                                Dim nTotalNegative As Double = nNegativeDesiredLessOrEqualAverageCountByInputDesired(nInput, nOutput) + nNegativeDesiredGreaterThanAverageCountByInputDesired(nInput, nOutput)
                                Dim dblPercPositive As Double = nTotalPositive
                                ' Share of Positive rows that fell in the LessOrEqual range; below
                                ' it, the share of Negative rows in the GreaterThanAverage range.
                                ' Each stays 0 when its total is 0.
                                If dblPercPositive > 0 Then dblPercPositive = nPositiveDesiredLessOrEqualAverageCountByInputDesired(nInput, nOutput) / dblPercPositive
                                Dim dblPercNegative As Double = nTotalNegative
                                If dblPercNegative > 0 Then dblPercNegative = nNegativeDesiredGreaterThanAverageCountByInputDesired(nInput, nOutput) / dblPercNegative

                                ' Maps the larger share from 0.5..1 onto 0..1. For example, shares
                                ' 0.8 and 0.5 give (0.8 - 0.5) * 2 = 0.6. Shares below 0.5 give
                                ' negative values, down to -1 when both totals are 0.
                                Dim dblNeuralPotential As Double = (System.Math.Max(dblPercPositive, dblPercNegative) - 0.5) * 2
                                If Double.IsInfinity(dblNeuralPotential) OrElse Double.IsNaN(dblNeuralPotential) Then dblNeuralPotential = 0

                                ' A False return marks failure, but the loops carry on to the
                                ' remaining pairs.
                                If Not objInputColumn.AddNeuralPotential(CInt(objDesiredColumn.ExperimentColumnID), dblCorrelationCoefficient, dblNeuralPotential, objConnection) Then
                                    bSuccess = False
                                    strMessage = "AddNeuralPotential failed."
                                End If

                                nOutput += 1
                            Next objDesiredColumn

                            nInput += 1
                        Next objInputColumn
                    End If

                End If

            Catch ex As Exception
                bSuccess = False
                strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "connection1", "")
            Finally
                ' Runs after success, failure or exception; clearing objConnection afterwards
                ' keeps the released wrapper from being reused here.
                Call Database_CloseConnectionIfNeeded(objConnection, bHaveLocalConnection, True)
                objConnection = Nothing
            End Try
        Else
            bSuccess = False
            strMessage = "Could not get connection."
            ' Only a connection failure sets m_HaveLocalGeneralError; data failures above only set
            ' bSuccess and the message.
            m_HaveLocalGeneralError = True
        End If

        GenerateFailMessage((bSuccess OrElse threadController.StopRequested(False)),
            System.Reflection.MethodInfo.GetCurrentMethod, strMessage, "")

        Return bSuccess

    End Function

    ''' <summary>
    ''' Produces the output rows of a CombinedPartialModels model by copying each row's input
    ''' values, one to one by position, into the output array and writing them. Set-up checks run in
    ''' a fixed order, and the first failure skips the rest. After the data pass,
    ''' FinalizeModelStatistics runs only if everything succeeded and no stop was requested.
    ''' </summary>
    Protected Function PerformWork_PartialModelCombiner(threadController As clsDPThreadController) As Boolean

        '--> This function outputs the final number data
        Dim bSuccess As Boolean = True
        Dim strMessage As String = ""

        Dim objConnection As clsDPDatabaseConnectionWrapper = Nothing
        Dim bHaveLocalConnection As Boolean = False

        ' The bHaveLocalConnection flag set here is handed back to
        ' Database_CloseConnectionIfNeeded in the outer Finally.
        If Database_OpenConnectionIfNeeded(objConnection, bHaveLocalConnection, True, True, "", 0) Then
            Try
                ' Each check in this ElseIf chain runs only after all earlier ones pass. The task
                ' is loaded before a model is created for it, and desired statistics are set only
                ' once the input and desired counts are known to match.
                If Not VerifyColumns(True, True, True, objConnection) Then
                    bSuccess = False
                    strMessage = "VerifyColumns failed."

                ElseIf Not m_Data.IsDataAvailable Then
                    bSuccess = False
                    strMessage = "Columns no longer available."

                ElseIf Not Storage_LoadTask(objConnection) Then
                    bSuccess = False
                    strMessage = "Could not load task entry."

                ElseIf Not m_Data.CreateModelForTask(m_Task, clsDPModel.ModelTypeEnum.CombinedPartialModels, objConnection) Then
                    bSuccess = False
                    strMessage = "Could not create model entry."

                ElseIf NumberOfInputs(Nothing) <> NumberOfDesired(Nothing) Then
                    ' Input i becomes output i, so the two counts must be equal.
                    bSuccess = False
                    strMessage = "Combiner called with " & NumberOfInputs(Nothing) & " inputs and " & NumberOfDesired(Nothing) & " desired."

                ElseIf Not PerformWork_Neural_SetOutputNeuralDesiredStatistics(threadController, objConnection) Then
                    bSuccess = False
                    strMessage = "Set output neural desired failed."

                Else
                    '------> Open our data
                    If m_Data.OpenData(clsDPProcessingData.ProcessingTypeEnum.GenerateOutputsAndCheckDesired, objConnection) Then
                        Try
                            If m_Data.HaveInputDataPastEndOfData(strMessage) Then
                                bSuccess = False
                                strMessage = "Missing data: " & strMessage

                            Else
                                ' Buffer sized by the desired count and refilled in place for
                                ' every row.
                                Dim nNumDesired As Integer = NumberOfDesired(Nothing)
                                Dim dblInputValueArray(nNumDesired - 1) As Double

                                Do While Not m_Data.HaveInputDataPastEndOfData("") AndAlso bSuccess AndAlso Not threadController.StopRequested(False)
                                    If m_Data.ReadInputData_OneRow(objConnection) Then
                                        '------> We just get the input data - already fit into a range and everything
                                        '        from the model we've just created

                                        For nIndex As Integer = 0 To nNumDesired - 1
                                            ' Takes InputColumns by position, relying on the equal
                                            ' counts checked above.
                                            dblInputValueArray(nIndex) = m_Data.InputColumns(nIndex).CurrentValue
                                        Next nIndex

                                        ' Each row sets the output array and then writes it. The
                                        ' write is skipped if setting failed, and the row is
                                        ' advanced only when both steps worked.
                                        If Not m_Data.SetCurrentOutputDataArray(dblInputValueArray, True, objConnection) Then
                                            bSuccess = False
                                            strMessage = "Could not set output data array."
                                        End If

                                        If bSuccess AndAlso Not m_Data.WriteOutputData_OneRow(objConnection) Then
                                            bSuccess = False
                                            strMessage = "WriteOutputData_OneRow failed."
                                        End If

                                        If bSuccess Then
                                            If m_Data.AdvanceCurrentRow Then
                                                If Not UpdatePercentComplete(m_Data.CurrentRowPercent, objConnection) Then
                                                    bSuccess = False
                                                    strMessage = "UpdatePercentComplete failed."
                                                End If
                                            Else
                                                bSuccess = False
                                                strMessage = "AdvanceCurrentRow failed."
                                            End If
                                        End If
                                    Else
                                        bSuccess = False
                                        strMessage = "Could not read inputs."
                                    End If

                                Loop
                            End If

                        Catch ex As Exception
                            bSuccess = False
                            strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "", "")
                        Finally
                            ' Commits only on success without a stop; a close failure overrides
                            ' the message only when nothing failed earlier.
                            If Not m_Data.CloseData(bSuccess AndAlso Not threadController.StopRequested(False), True, objConnection) Then
                                If bSuccess Then
                                    bSuccess = False
                                    strMessage = "Could not close data files."
                                End If
                            End If
                        End Try
                    Else
                        bSuccess = False
                        strMessage = "Could not open data."
                    End If

                End If

                ' Checked after the data pass whatever its result. A stop turns the run into a
                ' failure with its own message, replacing any earlier message, and skips
                ' FinalizeModelStatistics.
                If threadController.StopRequested(False) Then
                    bSuccess = False
                    strMessage = "Stop requested."
                Else
                    If bSuccess AndAlso Not m_Data.FinalizeModelStatistics(objConnection) Then
                        bSuccess = False
                        strMessage = "FinalizeModelStatistics failed."
                    End If
                End If

            Catch ex As Exception
                bSuccess = False
                strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "connection", "")
            Finally
                Call Database_CloseConnectionIfNeeded(objConnection, bHaveLocalConnection, True)
                objConnection = Nothing
            End Try
        Else
            bSuccess = False
            strMessage = "Could not get connection."
            m_HaveLocalGeneralError = True
        End If

        GenerateFailMessage((bSuccess OrElse threadController.StopRequested(False)),
            System.Reflection.MethodInfo.GetCurrentMethod, strMessage, "")

        Return bSuccess
    End Function

    ''' <summary>
    ''' Answers the base class's null check from m_Data's current input row.
    ''' </summary>
    Protected Overrides Function CalcData_AnyInputValuesAreNull() As Boolean
        Return m_Data.AnyCurrentInputValuesAreNull
    End Function

    ''' <summary>
    ''' Returns input inputIndex of m_Data's current row and does no range check of its own.
    ''' </summary>
    Protected Overrides Function CalcData_InputValue(inputIndex As Integer) As Double
        Return m_Data.CurrentInputValue(inputIndex)
    End Function

End Class
