' Wraps one clsJALDATIXInputProjection behind a status-code API: most methods pass straight
' through to the wrapped object, while FeedExemplar and the weight methods add array checks,
' copying and result-code handling. Callers set the dimensions first, because FeedExemplar returns
' MissingParameters until the wrapped object reports both the input count and the
' transformed-input count. Weights move either as a Double array or as a comma-separated
' invariant-culture string. The string forms parse into, or format from, the same array path.
Imports System.Globalization
Imports GarbeNo.SELTEDOR.DimensionReduction

Namespace JALDATIX.DimensionReduction
''' <summary>
''' Owns one clsJALDATIXInputProjection from construction until ReleaseResources. After that the
''' field is Nothing, so every call except FeedExemplar throws. FeedExemplar instead returns
''' ProjectionRC.Exception.
''' </summary>
Friend Class clsJALDATIXInputProjectionWrapper
    Private m_InputProjection As clsJALDATIXInputProjection = Nothing

    Public Sub Dispose()
        ReleaseResources()
    End Sub

    ''' <summary>
    ''' Always returns True. A second call finds the field already Nothing and skips it, so calling
    ''' it again, or through Dispose, has no further effect.
    ''' </summary>
    Public Function ReleaseResources() As Boolean
        ReleaseResources = True

        If m_InputProjection IsNot Nothing Then
            m_InputProjection.Dispose()
            m_InputProjection = Nothing
        End If

    End Function

    Public Sub New()
        m_InputProjection = New clsJALDATIXInputProjection

    End Sub

    Public Sub SetAlgorithmType(ByVal algorithm As ProjectionAlgorithmType)
        m_InputProjection.SetAlgorithmType(algorithm)

    End Sub

    Public Function GetAlgorithmType() As ProjectionAlgorithmType
        GetAlgorithmType = m_InputProjection.GetAlgorithmType()
    End Function

    Public Function GetTrainedState() As Boolean
        GetTrainedState = m_InputProjection.GetTrainedState()
    End Function

    ''' <summary>
    ''' Sets the three sizes in the order inputs, exemplars, transformed inputs. FeedExemplar later
    ''' reads the first and third back to size its working arrays.
    ''' </summary>
    Public Sub SetInputDimensions(ByVal numberOfInputs As Integer, ByVal numberOfExemplars As Integer, ByVal numberOfTransformedInputs As Integer)
        m_InputProjection.SetNumberOfInputs(numberOfInputs)
        m_InputProjection.SetNumberOfExemplars(numberOfExemplars)
        m_InputProjection.SetNumberOfTransformedInputs(numberOfTransformedInputs)

    End Sub

    Public Overloads Sub SetNumberOfInputs(ByVal numberOfInputs As Integer)
        m_InputProjection.SetNumberOfInputs(numberOfInputs)

    End Sub

    Public Overloads Sub SetNumberOfExemplars(ByVal numberOfExemplars As Integer)
        m_InputProjection.SetNumberOfExemplars(numberOfExemplars)

    End Sub

    Public Sub SetParameter(ByVal key As ParameterListKey, ByVal value As Double)
        'for now assume double
        m_InputProjection.SetParameter(key, value, True)

    End Sub

    Public Sub SetNumberOfTransformedInputs(ByVal numberOfTransformedInputs As Integer)
        m_InputProjection.SetNumberOfTransformedInputs(numberOfTransformedInputs)

    End Sub

    ''' <summary>
    ''' Copies the first n inputs into a fresh array, runs the wrapped projection, then copies M
    ''' outputs back, where n and M are the stored counts. If examplarIn has fewer than n items or
    ''' examplarOut fewer than M, the index error is caught and the result is Exception.
    ''' </summary>
    Public Overloads Function FeedExemplar(ByVal examplarIn() As Double,
                                           ByRef examplarOut() As Double,
                                           Optional ByVal trainingRow As Integer = 0,
                                           Optional ByVal inTrainMode As Boolean = False) As ProjectionRC

        Dim inArray() As Double
        Dim outArray() As Double
        Dim i As Integer
        Dim j As Integer
        Dim n As Integer
        Dim M As Integer

        FeedExemplar = ProjectionRC.Success
        Try
            ' Both counts must be present before any array is sized. Otherwise the method returns
            ' early and examplarOut is left untouched.
            If m_InputProjection.HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse
               m_InputProjection.HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False Then
                FeedExemplar = ProjectionRC.MissingParameters
                Exit Function
            End If
            i = 0
            j = 0
            n = m_InputProjection.GetNumberOfInputs()
            M = m_InputProjection.GetNumberOfTransformedInputs()
            ' For example, n = 4 and M = 2 give inArray indices 0..3 and outArray indices 0..1.
            ' Any items in examplarIn past index 3 are ignored.
            ReDim inArray(n - 1)
            ReDim outArray(M - 1)

            'remap inputs
            For i = 0 To n - 1
                inArray(i) = examplarIn(i)
            Next

            'calculate outputs
            FeedExemplar = m_InputProjection.FeedExemplar(inArray, outArray, trainingRow, inTrainMode)

            ' A Nothing examplarOut skips the copy, so the call returns the wrapped projection's
            ' code unchanged.
            If examplarOut IsNot Nothing AndAlso outArray IsNot Nothing Then
                'transfer outputs to array
                For i = 0 To M - 1
                    ' A NaN or infinite output leaves that slot of examplarOut unchanged and sets
                    ' the result to InternalError, replacing whatever the wrapped call returned.
                    ' The remaining finite outputs are still copied.
                    If Double.IsInfinity(outArray(i)) OrElse
                       Double.IsNaN(outArray(i)) Then
                        FeedExemplar = ProjectionRC.InternalError
                    Else
                        examplarOut(i) = outArray(i)
                    End If
                Next i
            End If

            inArray = Nothing
            outArray = Nothing

        Catch ex As Exception
            FeedExemplar = ProjectionRC.Exception

        End Try
    End Function

    Public Function SetWeights(ByVal weights() As Double) As ProjectionRC
        SetWeights = ProjectionRC.Success

        ' Only a Nothing array is rejected here. No length check is made before handing it on.
        If weights Is Nothing Then
            SetWeights = ProjectionRC.BadFunctionParameters
            Exit Function
        End If

        SetWeights = m_InputProjection.SetWeights(weights)

    End Function

    Public Function SetWeightString(ByVal weightString As String) As ProjectionRC
        Dim stringSplit() As String
        Dim weightArray() As Double
        Dim i As Integer

        SetWeightString = ProjectionRC.Success

        ' In Visual Basic a Nothing string also compares equal to "", so both are rejected.
        If weightString = "" Then
            SetWeightString = ProjectionRC.BadFunctionParameters
            Exit Function
        End If

        ' Each piece is parsed with NumberStyles.Any and the invariant culture, so "0.5,1e-3"
        ' becomes {0.5, 0.001}. A blank piece, such as the one after a trailing comma, fails to
        ' parse.
        stringSplit = weightString.Split(","c)

        ReDim weightArray(stringSplit.Length - 1)

        For i = 0 To stringSplit.Length - 1
            If Double.TryParse(stringSplit(i),
                               Globalization.NumberStyles.Any,
                               CultureInfo.InvariantCulture,
                               weightArray(i)) = False Then
                ' Parsing stops at the first bad piece, and no weights are applied.
                SetWeightString = ProjectionRC.InternalError
                Exit For
            End If
        Next

        If SetWeightString = ProjectionRC.Success Then
            SetWeightString = SetWeights(weightArray)
        End If

    End Function

    Public Function GetWeights(ByRef weights() As Double) As ProjectionRC
        GetWeights = ProjectionRC.Success

        ' The caller must pass an allocated array. A Nothing reference is rejected before the
        ' wrapped object is reached.
        If weights Is Nothing Then
            GetWeights = ProjectionRC.BadFunctionParameters
            Exit Function
        End If

        GetWeights = m_InputProjection.GetWeights(weights)

    End Function

    Public Function GetWeightString() As String
        ' Starts as a one-element array so it is not Nothing when handed to the wrapped
        ' GetWeights.
        Dim weights(0) As Double
        Dim rc As ProjectionRC
        Dim i As Integer


        GetWeightString = ""
        i = 0

        rc = m_InputProjection.GetWeights(weights)

        ' On a failure code the result stays an empty string. Otherwise the values are joined with
        ' commas in the invariant culture, e.g. {0.5, 2} gives "0.5,2", the same format
        ' SetWeightString reads.
        If rc = ProjectionRC.Success AndAlso
           weights.Length > 0 Then
            For i = LBound(weights) To UBound(weights)
                If i > LBound(weights) Then GetWeightString &= ","
                GetWeightString &= weights(i).ToString(CultureInfo.InvariantCulture)
            Next
        End If

    End Function
End Class
End Namespace
