' Shared numeric helpers for the dimension-reduction code: summary statistics, distances and norms
' over plain Double arrays or over vector and matrix objects, array copying, several sorts, and
' covariance matrices. Most array routines take an explicit element count and optional start
' offsets, so one flat array can hold many points back to back, as in a row-major matrix where row
' r begins at r times the column count. The copy and sort routines return a ProjectionRC code and
' turn any exception into the Exception code instead of throwing. The column-wise sort builds on
' the indexed sort. Both covariance overloads centre the data with matrix products before
' multiplying the transpose by the data.
Namespace SELTEDOR
Public Class clsJALDATIXUtility

    ''' <summary>
    ''' Scans values(0) through values(nDim - 1); when nDim is 1 or less the loop does not run and
    ''' values(0) is returned. A Nothing array returns 0, the Double value of Nothing, and Minimum
    ''' below follows the same rules.
    ''' </summary>
    Public Shared Function Maximum(ByRef values() As Double, nDim As Integer) As Double
        If values Is Nothing Then Return Nothing
        Dim _maximum As Double = values(0)
        Dim i As Integer

        For i = 1 To nDim - 1
            _maximum = Math.Max(_maximum, values(i))
        Next

        Return _maximum
    End Function

    Public Shared Function Minimum(ByRef values() As Double, nDim As Integer) As Double
        If values Is Nothing Then Return Nothing
        Dim _minimum As Double = values(0)
        Dim i As Integer

        For i = 1 To nDim - 1
            _minimum = Math.Min(_minimum, values(i))
        Next

        Return _minimum
    End Function


    ' mean of elements of a given array 
    Public Shared Function Mean(ByRef values() As Double, nDim As Integer) As Double
        ' Only the first nDim entries are summed, so a longer array may be passed. A Nothing array
        ' gives 0, and nDim of 0 gives 0 / 0, which is NaN in Double arithmetic.
        If values Is Nothing Then Return Nothing
        Dim sum As Double = 0
        Dim i As Integer = 0
        For i = 0 To nDim - 1
            sum += values(i)
        Next

        Return sum / nDim
    End Function

    ' standard deviation of elements of a given array
    ' http://www.mathsisfun.com/data/standard-deviation.html
    Public Shared Function Stdev(ByRef values() As Double, nDim As Integer) As Double
        ' Sample standard deviation: the squared deviations from Mean are divided by nDim - 1, not
        ' nDim. For values 2, 4, 6 the mean is 4, the squared deviations sum to 8, and the result
        ' is Sqrt(8 / 2) = 2. With nDim of 1 the division is 0 / 0 and the result is NaN.
        If values Is Nothing Then Return Nothing

        Dim sum As Double = 0
        Dim i As Integer
        Dim meanValue As Double = Mean(values, nDim)

        For i = 0 To nDim - 1
            sum += System.Math.Pow(values(i) - meanValue, 2)
        Next

        Return Math.Sqrt(sum / (nDim - 1))
    End Function

    Public Shared Function Sign(a As Double) As Integer
        ' Zero counts as positive, so Sign(0) is 1 and the result is never 0.
        Return If(a >= 0, 1, -1)
    End Function

    ' swap two elements
    Public Shared Sub Swap(ByRef a As Double, ByRef b As Double)
        Dim c As Double
        c = a
        a = b
        b = c
    End Sub

    Public Shared Sub OutputMatrixToConsole(mat As clsJALDATIXMatrix)
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim m As Integer
        Dim n As Integer
        m = mat.Rows()
        n = mat.Cols()

        For i = 0 To m - 1
            For j = 0 To n - 1
                ' Each value, including the last one in a row, is followed by a tab, and each row
                ' ends with a bare line feed rather than a carriage return plus line feed.
                Console.Write(mat(i)(j))
                Console.Write(ControlChars.Tab)
            Next
            Console.Write(ControlChars.Lf)
        Next

    End Sub

    Public Shared Sub OutputVectorToConsole(v As clsJALDATIXVector)
        ' The vector is wrapped in a matrix so that one printer serves every input; the printed
        ' shape is whatever the matrix constructor builds from a vector.
        Dim matCpy As New clsJALDATIXMatrix(v)
        OutputMatrixToConsole(matCpy)
    End Sub

    Public Shared Sub OutputArrayToConsole(arr() As Double, nRows As Integer, nCols As Integer)
        ' arr is read through the matrix constructor with nRows and nCols, so the printed layout
        ' is that of the constructed matrix.
        Dim matCpy As New clsJALDATIXMatrix(arr, nRows, nCols)
        OutputMatrixToConsole(matCpy)
    End Sub

    ' compute a logarithm
    Public Shared Function Log(value As Double, Optional base As Double = 2) As Double
        ' Changes the base through common logarithms, so with the default base 2, Log(8) is 3. A
        ' value of zero or below gives negative infinity or NaN, as Math.Log10 does.
        Return Math.Log10(value) / Math.Log10(base)
    End Function

    ''' <summary>
    ''' Pearson correlation over dimvar pairs, each array read from its own offset. Despite their
    ''' names, sumDX sums the second series, diffX and diffY sum the squares of each series, and
    ''' sumY sums the cross products.
    ''' </summary>
    Public Shared Function Correlation(ByRef firstVector() As Double, ByRef secondVector() As Double, dimvar As Integer, Optional firstPointOffset As Integer = 0, Optional secondPointOffset As Integer = 0) As Double
        Dim i As Integer = 0

        Dim sumX, sumDX, sumY As Double
        Dim diffX, diffY, eps, correlationCoeff As Double

        sumX = 0.0
        sumDX = 0.0
        sumY = 0.0

        diffX = 0.0
        diffY = 0.0

        For i = 0 To dimvar - 1
            sumX = sumX + firstVector(i + firstPointOffset)
            sumDX = sumDX + secondVector(i + secondPointOffset)

            diffX = diffX + firstVector(i + firstPointOffset) ^ 2
            diffY = diffY + secondVector(i + secondPointOffset) ^ 2

            sumY = sumY + firstVector(i + firstPointOffset) * secondVector(i + secondPointOffset)
        Next

        correlationCoeff = 0.0
        eps = Double.Epsilon


        Dim num, denom1, denom2 As Double

        ' For x = 1, 2, 3 and y = 2, 4, 6: num = 3*28 - 6*12 = 12, denom1 = Sqrt(42 - 36), denom2
        ' = Sqrt(168 - 144), and 12 / Sqrt(6*24) gives 1.
        num = dimvar * sumY - sumX * sumDX
        denom1 = Math.Sqrt(dimvar * diffX - sumX ^ 2)
        denom2 = Math.Sqrt(dimvar * diffY - sumDX ^ 2)

        ' Double.Epsilon is the smallest positive Double, so this branch only catches terms that
        ' are exactly zero, such as two constant series, and reports them as perfectly correlated.
        If Math.Abs(num) <= eps AndAlso Math.Abs(denom1) <= eps AndAlso Math.Abs(denom2) <= eps Then
            correlationCoeff = 1.0
        ElseIf dimvar * diffX = sumX ^ 2 OrElse dimvar * diffY = sumDX ^ 2 Then
            ' avoid division by 0
            correlationCoeff = 0.0
        Else
            ' Reached only when neither variance term is exactly zero. When just one series is
            ' constant, the ElseIf above returns 0 instead of dividing by zero.
            correlationCoeff = (dimvar * sumY - sumX * sumDX) / Math.Sqrt(dimvar * diffX - sumX ^ 2) / Math.Sqrt(dimvar * diffY - sumDX ^ 2)
        End If

        Return correlationCoeff
    End Function

    Public Shared Function L2Distance(ByRef firstPoint As clsJALDATIXVector, ByRef secondPoint As clsJALDATIXVector) As Double
        Dim dimvar As Integer = 0
        Dim i As Integer = 0
        Dim res As Double

        ' Only the first Min(length) components are compared, so when the lengths differ the extra
        ' components of the longer vector are ignored.
        dimvar = Math.Min(firstPoint.Length(), secondPoint.Length())
        res = 0.0
        For i = 0 To dimvar - 1
            res = res + Math.Pow(CType(firstPoint(i) - secondPoint(i), Double), 2)
        Next

        res = Math.Sqrt(res)

        Return res
    End Function

    ' compute p-norm of a given point
    Public Shared Function LpNorm(ByRef point() As Double, nDim As Integer, Optional p As Integer = 2) As Double
        Dim i As Integer = 0
        Dim normVal As Double = 0.0

        For i = 0 To nDim - 1
            normVal += Math.Pow(Math.Abs(point(i)), p)
        Next

        ' 1 / p uses floating division, so p = 2 gives the exponent 0.5. For the point 3, 4 the
        ' summed squares are 25 and the norm is 5.
        normVal = Math.Pow(normVal, 1 / p)

        Return normVal
    End Function

    Public Shared Function LpDistance(ByRef firstPoint() As Double, ByRef secondPoint() As Double, nDim As Integer, Optional p As Integer = 2, _
                                            Optional firstPointOffset As Integer = 0, Optional secondPointOffset As Integer = 0) As Double
        Dim i As Integer = 0
        Dim res As Double = 0.0

        For i = 0 To nDim - 1
            ' The offsets let each point be a slice of a larger flat array, for example row r of a
            ' row-major matrix at offset r * nDim. Taking absolute differences keeps odd p from
            ' producing negative terms.
            res += Math.Pow(Math.Abs(firstPoint(i + firstPointOffset) - secondPoint(i + secondPointOffset)), p)
        Next

        res = Math.Pow(res, 1 / p)

        Return res
    End Function

    Public Shared Function L2Distance(ByRef firstPoint() As Double, ByRef secondPoint() As Double, dimvar As Integer, _
                                           Optional firstPointOffset As Integer = 0, Optional secondPointOffset As Integer = 0) As Double
        ' Fixing p at 2 gives the Euclidean distance; L1Distance below fixes p at 1, giving the
        ' sum of absolute differences.
        Return LpDistance(firstPoint, secondPoint, dimvar, 2, firstPointOffset, secondPointOffset)
    End Function

    Public Shared Function L1Distance(ByRef firstPoint() As Double, ByRef secondPoint() As Double, dimvar As Integer, _
                                           Optional firstPointOffset As Integer = 0, Optional secondPointOffset As Integer = 0) As Double

        Return LpDistance(firstPoint, secondPoint, dimvar, 1, firstPointOffset, secondPointOffset)
    End Function


    Public Shared Function InnerProduct(firstPoint() As Double, secondPoint As Double(), dimvar As Integer) As Double
        Dim i As Integer = 0
        Dim res As Double = 0.0

        For i = 0 To dimvar - 1
            ' There are no offsets here: both arrays are read from index 0 and must hold at least
            ' dimvar entries.
            res = res + firstPoint(i) * secondPoint(i)
        Next

        Return res
    End Function

    ' copy first number of elements of source array into destination array
    Public Shared Function CopyVector(ByRef destination() As Double, _
                               ByRef source() As Double, _
                               Optional numElements As Integer = 0, _
                               Optional destinationOffset As Integer = 0, _
                               Optional sourceOffset As Integer = 0 _
                               ) As DimensionReduction.ProjectionRC
        Dim rc As DimensionReduction.ProjectionRC = DimensionReduction.ProjectionRC.Success

        Try

            ' A count of zero or less means copy everything from sourceOffset to the end of
            ' source; for a length-5 source with sourceOffset 2, that is 3 elements.
            If numElements <= 0 Then
                numElements = source.Count() - sourceOffset
            End If

            ' The destination is allocated when it is Nothing, kept as is when already long enough
            ' (the empty ElseIf branch), and otherwise grown with ReDim Preserve, which keeps its
            ' existing entries. Because destination is ByRef, the caller sees any new array. With
            ' destinationOffset 1 and 3 elements, a Nothing destination gets length 4.
            If destination Is Nothing Then
                ReDim destination(destinationOffset + numElements - 1)
            ElseIf destination.Count >= destinationOffset + numElements Then
            Else
                ReDim Preserve destination(destinationOffset + numElements - 1)
            End If

            ' The loop also stops at the end of either array, so an explicit count larger than the
            ' source copies only the elements that exist.
            While (sourceOffset < source.Count() AndAlso destinationOffset < destination.Count() AndAlso numElements > 0)
                destination(destinationOffset) = source(sourceOffset)
                sourceOffset += 1
                destinationOffset += 1
                numElements -= 1
            End While

        Catch ex As Exception
            ' Any exception, such as one from a Nothing source, becomes the Exception code;
            ' elements copied before it stay written.
            rc = DimensionReduction.ProjectionRC.Exception
        End Try

        Return rc
    End Function

    Public Shared Function Sort(ByRef key As clsJALDATIXVector, _
                                Optional ByVal sortType As Sortby = Sortby.DESC, _
                                Optional ByRef mat As clsJALDATIXMatrix = Nothing, _
                                Optional ByVal direction As VectorDirection = VectorDirection.COLUMNWISE _
                                ) As DimensionReduction.ProjectionRC

        ' Selection sort of key in place, descending by default. When mat is given, its rows
        ' (ROWWISE) or columns (COLUMNWISE) are swapped in step, so row or column i still belongs
        ' to key(i).
        Dim rc As DimensionReduction.ProjectionRC = DimensionReduction.ProjectionRC.Success

        Try
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim m As Integer = 0
            Dim ValueToSort As Double = 0

            For i = 0 To key.Length() - 1
                m = i
                ValueToSort = key(m)

                For j = i + 1 To key.Length() - 1
                    ' A candidate replaces the current extreme only if it is strictly greater
                    ' (DESC) or strictly smaller (ASC), so among equal values the earliest is
                    ' kept. With key 3, 7, 7 sorted descending, the first 7 moves to position 0.
                    If Not ((sortType = Sortby.DESC AndAlso ValueToSort < key(j)) OrElse (sortType = Sortby.ASC AndAlso ValueToSort > key(j))) Then
                        Continue For
                    End If

                    m = j
                    ValueToSort = key(m)
                Next

                ' Nothing is swapped when position i already holds the extreme, which also leaves
                ' mat untouched for that step.
                If m <> i Then
                    key(m) = key(i)
                    key(i) = ValueToSort

                    If mat IsNot Nothing Then

                        If direction = VectorDirection.ROWWISE Then
                            ' swap in row-wise direction
                            Dim oldMaxIndex As Double
                            ' Rows i and m of mat are exchanged entry by entry, so mat needs at
                            ' least key.Length rows; the column branch below likewise needs
                            ' key.Length columns.
                            For j = 0 To CInt(mat.Cols() - 1)
                                oldMaxIndex = mat(i)(j)
                                mat(i)(j) = mat(m)(j)
                                mat(m)(j) = oldMaxIndex
                            Next
                        Else

                            ' swap in column-wise column
                            Dim oldMaxIndex As Double
                            For j = 0 To CInt(mat.Rows() - 1)
                                oldMaxIndex = mat(j)(i)
                                mat(j)(i) = mat(j)(m)
                                mat(j)(m) = oldMaxIndex
                            Next
                        End If

                    End If

                End If
            Next

        Catch ex As Exception
            rc = DimensionReduction.ProjectionRC.Exception
        End Try

        Return rc
    End Function

    ' sort values in arrary
    Public Shared Function Sort(ByRef values() As Double, _
                                ByVal numElements As Integer, _
                                Optional ByVal offset As Integer = 0 _
                               ) As DimensionReduction.ProjectionRC

        ' Sorts values(offset) through values(offset + numElements - 1) ascending: the slice is
        ' copied into a list, sorted and written back, and entries outside it are untouched.
        Dim rc As DimensionReduction.ProjectionRC = DimensionReduction.ProjectionRC.Success

        Try

            Dim i As Integer
            Dim listOfValues As List(Of Double) = New List(Of Double)

            For i = 0 To numElements - 1
                listOfValues.Add(values(i + offset))
            Next

            listOfValues.Sort()

            For i = 0 To numElements - 1
                values(i + offset) = listOfValues(i)
            Next

        Catch ex As Exception
            rc = DimensionReduction.ProjectionRC.Exception

        End Try

        Return rc

    End Function

    ' sort values in array and saves original index information in array index
    Public Shared Function Sort(ByRef values() As Double, _
                                ByRef index() As Integer, _
                                ByRef numElements As Integer, _
                                Optional ByVal offset As Integer = 0 _
                               ) As DimensionReduction.ProjectionRC

        ' Sorts the slice ascending and carries along the index entry at the same position. If
        ' index held positions beforehand, index(offset + k) afterwards tells where the k-th
        ' smallest value came from. numElements is ByRef but is not changed.
        Dim rc As DimensionReduction.ProjectionRC = DimensionReduction.ProjectionRC.Success
        Try
            Dim i As Integer
            Dim listOfValues As List(Of KeyValuePair(Of Double, Integer)) = New List(Of KeyValuePair(Of Double, Integer))
            Dim kv As KeyValuePair(Of Double, Integer)

            For i = 0 To numElements - 1
                kv = New KeyValuePair(Of Double, Integer)(values(i + offset), index(i + offset))
                listOfValues.Add(kv)
            Next


            ' List.Sort is not a stable sort, so equal values may come out with their index
            ' entries in either order.
            listOfValues.Sort(Function(kv1 As KeyValuePair(Of Double, Integer), kv2 As KeyValuePair(Of Double, Integer)) kv1.Key.CompareTo(kv2.Key))

            For i = 0 To numElements - 1
                kv = listOfValues.Item(i)
                values(i + offset) = kv.Key
                kv = listOfValues.Item(i)
                index(i + offset) = kv.Value
            Next

        Catch ex As Exception
            rc = DimensionReduction.ProjectionRC.Exception
        End Try

        Return rc
    End Function

    ' orthogonalize data for subsequent sorting
    Public Shared Function Sort(ByRef values() As Double, _
                                ByRef index() As Integer, _
                                ByVal m As Integer, _
                                ByVal numElements As Integer, _
                                Optional ByVal vd As VectorDirection = VectorDirection.COLUMNWISE _
                               ) As DimensionReduction.ProjectionRC

        ' values is read as a row-major block of m rows by numElements columns. ROWWISE sorts each
        ' row on its own, using the index entries already present; COLUMNWISE sorts each column
        ' and overwrites index with the original row numbers.
        Dim rc As DimensionReduction.ProjectionRC = DimensionReduction.ProjectionRC.Success
        Dim i As Integer
        Dim j As Integer
        Dim tmpValues() As Double
        Dim tmpIndex() As Integer


        Try
            ' perform sort on row wise vector
            If vd = VectorDirection.ROWWISE Then

                For i = 0 To m - 1
                    ' Row i begins at i * numElements, which the indexed sort takes as its offset.
                    ' The first row that fails stops the loop, and its code is returned.
                    rc = Sort(values, index, numElements, i * numElements)

                    If rc <> DimensionReduction.ProjectionRC.Success Then
                        Return rc
                    End If

                Next

                Return rc
            End If

            ' now we handle columnwise vectors 
            ' allocate memory
            ReDim tmpValues(m - 1)
            ReDim tmpIndex(m - 1)

            ' Each column j is gathered with stride numElements into tmpValues, paired with row
            ' numbers 0 to m - 1, sorted and scattered back. For m = 2, numElements = 3 and values
            ' 5, 1, 4, 2, 3, 6, column 0 holds 5 and 2, becomes 2 and 5, and its index entries
            ' become 1 and 0.
            For j = 0 To numElements - 1
                For i = 0 To m - 1
                    ' orthogonalize data, only possible in a columnwise order
                    tmpValues(i) = values(i * numElements + j)
                    tmpIndex(i) = i
                Next

                rc = Sort(tmpValues, tmpIndex, m)

                If rc <> DimensionReduction.ProjectionRC.Success Then
                    ' A failed column ends the loop, leaves the later columns unsorted, and its
                    ' code is returned.
                    Exit For
                End If

                For i = 0 To m - 1
                    ' restore order
                    values(i * numElements + j) = tmpValues(i)
                    index(i * numElements + j) = tmpIndex(i)
                Next
            Next

            ' free memory
            tmpValues = Nothing
            tmpIndex = Nothing

        Catch ex As Exception
            rc = DimensionReduction.ProjectionRC.Exception
        End Try

        Return rc
    End Function

    ' shuffle the elements of a given vector
    Public Shared Sub Shuffle(ByRef vIndex As List(Of Integer))
        Dim rnd As System.Random = New System.Random()
        Dim i, j As Integer

        For i = 0 To vIndex.Count - 1

            j = rnd.Next(i + 1)
            vIndex(i) = vIndex(j)
            vIndex(j) = i
        Next
    End Sub

    Public Shared Function MaxElement(ByRef dblarray() As Double, firstIndex As Integer, lastIndex As Integer) As Object
        Dim i As Integer

        ' The range is inclusive at both ends. When lastIndex is below firstIndex nothing is read
        ' and Double.MinValue is returned, boxed as Object like every result here.
        Dim maxValue As Object = Double.MinValue

        For i = firstIndex To lastIndex
            maxValue = Math.Max(CDbl(maxValue), dblarray(i))
        Next

        Return maxValue
    End Function

    Public Shared Function MinElement(ByRef dblarray() As Double, firstIndex As Integer, lastIndex As Integer) As Object
        Dim i As Integer

        ' Mirrors MaxElement, except that an empty range returns Double.MaxValue.
        Dim minValue As Object = Double.MaxValue

        For i = firstIndex To lastIndex
            minValue = Math.Min(CDbl(minValue), dblarray(i))
        Next

        Return minValue
    End Function

    ' compute the covariance matrix of samples 
    Public Shared Function CovarianceMatrix(ByRef samples As clsJALDATIXMatrix, Optional unbiased As Boolean = False) As clsJALDATIXMatrix
        Dim i As Integer
        Dim centeredSamples As clsJALDATIXMatrix
        ' samples holds one observation per row and one variable per column, so the result is an
        ' nDataPoints by nDataPoints matrix.
        Dim nDataPoints As Integer = samples.Cols()
        Dim nSamples As Double
        Dim nRows As Integer = samples.Rows()
        nSamples = nRows
        Dim meanMat As New clsJALDATIXMatrix(1, nDataPoints)
        Dim onesMat As New clsJALDATIXMatrix(nRows, 1, 1.0)

        For i = 0 To nDataPoints - 1
            ' Mean(i, 1) fills entry i of the 1 by nDataPoints mean row, one entry per column of
            ' samples.
            meanMat(0)(i) = samples.Mean(i, 1)
        Next

        ' OK, now we have the mean vector
        ' next step: center the data by subtracting mean vector from each vector
        ' we have to use matrix notation here:
        centeredSamples = samples - onesMat * meanMat

        ' The ones column times the mean row repeats the mean in all nRows rows, so the
        ' subtraction above centres every column. unbiased divides by nRows - 1 instead of nRows;
        ' with a single row that divisor is 0 and the scale factor becomes infinite.
        If unbiased = True Then
            nSamples = nRows - 1
        End If

        ' For rows (1, 2) and (3, 4), the mean row is (2, 3) and the centred rows are (-1, -1) and
        ' (1, 1), so the biased result has every entry equal to 2 / 2 = 1.
        Return centeredSamples.Transpose() * centeredSamples * (1.0 / nSamples)
    End Function


    ' compute the covariance matrix of samples
    Public Shared Function CovarianceMatrix(ByVal nRows As Integer, ByVal nCols As Integer, ByRef samplesArray() As Double, Optional unbiased As Boolean = False) As clsJALDATIXMatrix
        Dim i As Integer
        Dim centeredSamples As clsJALDATIXMatrix
        ' The flat array is wrapped as an nRows by nCols matrix. From here the steps match the
        ' matrix overload above, with nCols in place of the column count read from samples.
        Dim samples As clsJALDATIXMatrix = New clsJALDATIXMatrix(samplesArray, nRows, nCols, False, 0)
        Dim nSamples As Double = nRows
        Dim meanMat As New clsJALDATIXMatrix(1, nCols)
        Dim onesMat As New clsJALDATIXMatrix(nRows, 1, 1.0)

        For i = 0 To nCols - 1
            meanMat(0)(i) = samples.Mean(i, 1)
        Next

        ' OK, now we have the mean vector
        ' next step: center the data by subtracting mean vector from each sample vector
        ' we have to use matrix notation here:
        centeredSamples = samples - onesMat * meanMat

        If unbiased = True Then
            nSamples = nRows - 1
        End If

        Return centeredSamples.Transpose() * centeredSamples * (1.0 / nSamples)
    End Function

End Class
End Namespace
