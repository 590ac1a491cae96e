' Passes configuration, training, projection and weight calls through to one inner projection
' object, casting between this namespace's algorithm enum and the SELTEDOR one. FeedExemplar needs
' the input and transformed-input counts to be set first. It copies the caller's inputs into an
' array of that size, runs the inner projection and copies back only finite outputs. Weights move
' either as arrays or as comma-separated invariant-culture text, which the string methods convert
' in both directions. Exceptions from feeding and training come back as ProjectionRC.Exception
' rather than being thrown.
Imports SELTEDOR.DimensionReduction

Namespace JALDATIX.DimensionReduction
    ''' <summary>
    ''' Wraps one clsJALDATIXInputProjection created in the constructor. Every member except
    ''' ReleaseResources assumes it has not been released, because afterwards the field is Nothing.
    ''' </summary>
    Friend Class clsJALDATIXInputProjectionWrapper
        Private m_InputProjection As clsJALDATIXInputProjection = Nothing
        ''' <summary>
        ''' Only forwards to ReleaseResources. Calling it twice does nothing the second time,
        ''' because the field is already Nothing.
        ''' </summary>
        Public Sub Dispose()
            ReleaseResources()
        End Sub
        ''' <summary>
        ''' Always returns True. Clearing the field after disposal is what makes a repeated release
        ''' skip the inner Dispose.
        ''' </summary>
        Public Function ReleaseResources() As Boolean
            Dim bRet As Boolean

            bRet = True
            If Not m_InputProjection Is Nothing Then
                m_InputProjection.Dispose()
                m_InputProjection = Nothing
            End If

            Return bRet
        End Function

        Public Sub New()
            m_InputProjection = New clsJALDATIXInputProjection()
        End Sub

        Public Sub SetAlgorithmType(ByVal algorithm As ProjectionAlgorithmType)
            ' This is a numeric cast, so the two enums must keep matching underlying values.
            m_InputProjection.SetAlgorithmType(CType(algorithm, SELTEDOR.DimensionReduction.ProjectionAlgorithmType))
        End Sub

        Public Function GetAlgorithmType() As ProjectionAlgorithmType
            Return CType(m_InputProjection.GetAlgorithmType(), ProjectionAlgorithmType)
        End Function

        Public Function GetTrainedState() As Boolean
            Return m_InputProjection.GetTrainedState()
        End Function

        Public Sub SetInputDimensions(ByVal numberOfInputs As Integer, ByVal numberOfExemplars As Integer, ByVal numberOfTransformedInputs As Integer)

            m_InputProjection.SetNumberOfInputs(numberOfInputs)
            m_InputProjection.SetNumberOfExemplars(numberOfExemplars)
            m_InputProjection.SetNumberOfTransformedInputs(numberOfTransformedInputs)

        End Sub

        Public Sub SetNumberOfInputs(ByVal numberOfInputs As Integer)

            m_InputProjection.SetNumberOfInputs(numberOfInputs)

        End Sub

        Public Sub SetNumberOfExemplars(ByVal numberOfExemplars As Integer)

            m_InputProjection.SetNumberOfExemplars(numberOfExemplars)

        End Sub

        Public Sub SetParameter(ByVal key As ParameterListKey, ByVal value As Double)
            m_InputProjection.SetParameter(key, value, True)
        End Sub

        Public Sub SetNumberOfTransformedInputs(ByVal numberOfTransformedInputs As Integer)

            m_InputProjection.SetNumberOfTransformedInputs(numberOfTransformedInputs)

        End Sub

        Public Function FeedExemplar(ByVal examplarIn() As Double, ByRef examplarOut() As Double, Optional ByVal trainingRow As Integer = 0, Optional ByVal inTrainMode As Boolean = False) As ProjectionRC
            Dim returnCode As ProjectionRC = ProjectionRC.Success
            Dim inputs() As Double
            Dim outtputs() As Double
            Dim inputIndex As Integer
            Dim outputIndex As Integer
            Dim numberOfInputs As Integer
            Dim numberOfOutputs As Integer

            Try
                ' Only the input and transformed-input counts are checked here; the exemplar count
                ' is not required for feeding.
                If (m_InputProjection.HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False) OrElse _
                   (m_InputProjection.HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False) Then
                    returnCode = ProjectionRC.MissingParameters
                Else
                    inputIndex = 0
                    outputIndex = 0
                    numberOfInputs = m_InputProjection.GetNumberOfInputs()
                    numberOfOutputs = m_InputProjection.GetNumberOfTransformedInputs()
                    ' Only the first numberOfInputs values of examplarIn are used. For example,
                    ' with 3 inputs and a 5-element examplarIn, elements 0 to 2 are copied. A
                    ' shorter examplarIn throws, and the Catch turns that into
                    ' ProjectionRC.Exception.
                    ReDim inputs(numberOfInputs - 1)
                    ReDim outtputs(numberOfOutputs - 1)
                    For inputIndex = 0 To numberOfInputs - 1
                        inputs(inputIndex) = examplarIn(inputIndex)
                    Next inputIndex
                    returnCode = m_InputProjection.FeedExemplar(inputs, outtputs, trainingRow, inTrainMode)
                    ' The caller must allocate examplarOut with at least numberOfOutputs elements.
                    ' If it is Nothing the outputs are dropped, but the inner projection's return
                    ' code is still returned.
                    If (examplarOut IsNot Nothing) AndAlso (outtputs IsNot Nothing) Then
                        For inputIndex = 0 To numberOfOutputs - 1
                            ' An infinite or NaN output leaves that slot of examplarOut unchanged
                            ' and replaces whatever code the inner call returned with
                            ' InternalError. Later finite outputs are still copied.
                            If (Double.IsInfinity(outtputs(inputIndex))) OrElse _
                               (Double.IsNaN(outtputs(inputIndex))) Then
                                returnCode = ProjectionRC.InternalError
                            Else
                                examplarOut(inputIndex) = outtputs(inputIndex)
                            End If
                        Next inputIndex
                    End If
                    inputs = Nothing
                    outtputs = Nothing
                End If
            Catch ex As Exception
                returnCode = ProjectionRC.Exception
            End Try

            Return returnCode
        End Function

        Public Function Train(ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As ProjectionRC
            Dim returnCode As ProjectionRC = ProjectionRC.Success

            Try
                ' Any exception from training is reported as ProjectionRC.Exception instead of
                ' reaching the caller.
                returnCode = m_InputProjection.Train(threadController, progressDelegate)
            Catch ex As Exception
                returnCode = ProjectionRC.Exception
            End Try

            Return returnCode
        End Function

        Public Function SetWeights(ByVal weights() As Double) As ProjectionRC
            Dim returnCode As ProjectionRC = ProjectionRC.Success

            If (weights Is Nothing) Then
                returnCode = ProjectionRC.BadFunctionParameters
            Else
                returnCode = m_InputProjection.SetWeights(weights)
            End If

            Return returnCode
        End Function

        Public Function SetWeightString(ByVal weightString As String) As ProjectionRC
            Dim returnCode As ProjectionRC = ProjectionRC.Success
            Dim weightStringParts() As String
            Dim weights() As Double
            Dim index As Integer

            ' In VB, comparing a Nothing string with "" gives True, so a Nothing argument is also
            ' rejected here.
            If (weightString = "") Then
                returnCode = ProjectionRC.BadFunctionParameters
            Else
                ' Each part is parsed with the invariant culture, and NumberStyles.Any allows
                ' surrounding spaces. For example, "0.5, -2" gives {0.5, -2}. With "1.5,abc",
                ' parsing stops at "abc", returns InternalError and sends no weights.
                weightStringParts = weightString.Split(",".ToCharArray())
                ReDim weights(weightStringParts.Length - 1)
                For index = 0 To weightStringParts.Length - 1
                    If (Double.TryParse(weightStringParts(index), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, weights(index)) = False) Then
                        returnCode = ProjectionRC.InternalError
                        Exit For
                    End If
                Next index
                If (returnCode = ProjectionRC.Success) Then
                    ' This goes through SetWeights, so the parsed array gets the same Nothing
                    ' check as a directly supplied one.
                    returnCode = Me.SetWeights(weights)
                End If
            End If

            Return returnCode
        End Function

        Public Function GetWeights(ByRef weights() As Double) As ProjectionRC
            Dim returnCode As ProjectionRC = ProjectionRC.Success

            If (weights Is Nothing) Then
                returnCode = ProjectionRC.BadFunctionParameters
            Else
                returnCode = m_InputProjection.GetWeights(weights)
            End If

            Return returnCode
        End Function

        Public Function GetWeightString() As String
            Dim weightString As String = ""
            Dim index As Integer
            Dim weights(0) As Double
            Dim returnCode As ProjectionRC

            index = 0
            ' This calls the inner object directly, so the wrapper's own GetWeights check is
            ' bypassed. The one-element array is passed ByRef.
            returnCode = m_InputProjection.GetWeights(weights)
            ' A failed read produces an empty string, the same result as having no weights.
            If (returnCode = ProjectionRC.Success) AndAlso (weights.Length > 0) Then
                For index = LBound(weights) To UBound(weights)
                    If (index > LBound(weights)) Then
                        weightString += ","
                    End If
                    ' Invariant formatting writes "." as the decimal point, so the output parses
                    ' back through SetWeightString. For example, {1.5, -2} becomes "1.5,-2".
                    weightString += weights(index).ToString(Globalization.CultureInfo.InvariantCulture)
                Next index
            End If

            Return weightString
        End Function

    End Class
End Namespace
