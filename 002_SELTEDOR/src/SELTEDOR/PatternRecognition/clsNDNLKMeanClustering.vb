' Groups row-wise samples around a fixed number of centroids by K-means. The constructor fills
' m_Samples and zeroes m_Centroids, both flat arrays in which row r of width NumberOfInputs starts
' at r*NumberOfInputs. Train seeds the centroids through InitializeCentroids, then makes passes
' over the samples. Each pass moves every sample to its nearest centroid, found by
' L2NearestCentroid, and updates centroids incrementally, until a pass changes no membership.
' GetCentroids wraps the current centroid array in a matrix.
Option Explicit On

Imports SELTEDOR.SupportingElements
Imports SELTEDOR.Utility
Imports SELTEDOR.DimensionReduction

Namespace SELTEDOR.PatternRecognition

	''' <summary>
	''' Utility class to compute K-Mean centroids
	''' </summary>
	''' <remarks></remarks>
	Friend Class clsNDNLKMeanClustering

		' Training set, clustering construct make sense in in terms of columns only. The samples will be stored rows-wise
		Private m_NumberOfSamples, m_NumberOfInputs As Integer
		''' <summary>
		''' nSamples×nInputs values, with sample i at offset i*nInputs.
		''' </summary>
		Private m_Samples() As Double
		Private m_NumberOfCentroids As Integer
		''' <summary>
		''' nCentroids×nInputs values, laid out like m_Samples; Train zeroes and reseeds them, so
		''' earlier values are not kept.
		''' </summary>
		Private m_Centroids() As Double

		Public Sub New(ByRef samples() As Double, ByVal nSamples As Integer, ByVal nInputs As Integer, ByVal nCentroids As Integer)

			Dim i As Integer = 0

			m_NumberOfSamples = nSamples
			m_NumberOfInputs = nInputs
			m_NumberOfCentroids = nCentroids

			ReDim m_Samples((m_NumberOfSamples * m_NumberOfInputs) - 1)
			clsJALDATIXUtility.CopyVector(m_Samples, samples, m_NumberOfSamples * m_NumberOfInputs, 0, 0)

			ReDim m_Centroids(m_NumberOfCentroids * m_NumberOfInputs - 1)
			For i = 0 To (m_NumberOfCentroids * m_NumberOfInputs - 1)
				m_Centroids(i) = 0.0
			Next i

		End Sub

		''' <summary>
		''' Drops both array references.
		''' </summary>
		Public Sub Dispose()

			If m_Samples IsNot Nothing Then
				m_Samples = Nothing
			End If

			If m_Centroids IsNot Nothing Then
				m_Centroids = Nothing
			End If

		End Sub

		Public Function NumberOfSamples() As Integer
			Return m_NumberOfSamples
		End Function

		Public Function NumberOfInputs() As Integer
			Return m_NumberOfInputs
		End Function

		Public Function NumberOfCentroids() As Integer

			Return m_NumberOfCentroids

		End Function

		Public Function GetCentroids() As clsJALDATIXMatrix

			Return New clsJALDATIXMatrix(m_Centroids, NumberOfCentroids(), NumberOfInputs(), False, 0)

		End Function

		''' <summary>
		''' Returns IncorrectState without touching the centroids when there are fewer samples than
		''' centroids. Otherwise it returns the InitializeCentroids code on failure, or Success
		''' after a pass in which no sample changed cluster.
		''' </summary>
		Public Function Train(ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As ProjectionRC

			Dim i, j, k, iNumberOfCentroids, iNumberOfInputs, iNumberOfSamples, iNumberOfIterations, counter As Integer
			Dim iConverged As Boolean
			Dim dblDistance, dblBiggestDistance As Double
			Dim ReturnCode As ProjectionRC = ProjectionRC.Success

			Dim arrCentroidMembership(), arrMembershipCounter() As Integer

			i = 0
			j = 0

			iNumberOfCentroids = NumberOfCentroids()
			iNumberOfInputs = NumberOfInputs()
			iNumberOfSamples = NumberOfSamples()
			dblDistance = -1.0

			If iNumberOfSamples < iNumberOfCentroids Then

				ReturnCode = ProjectionRC.IncorrectState
				Return ReturnCode

			End If

			' Initialize internals
			For i = 0 To (iNumberOfInputs * iNumberOfCentroids - 1)
				m_Centroids(i) = 0.0
			Next i

			ReDim arrCentroidMembership(iNumberOfSamples - 1)
			For i = 0 To (iNumberOfSamples - 1)
				' -1 marks a sample not yet assigned, so its first assignment always counts as a
				' change and keeps the loop running.
				arrCentroidMembership(i) = -1
			Next i

			ReDim arrMembershipCounter(iNumberOfCentroids - 1)
			For j = 0 To (iNumberOfCentroids - 1)
				arrMembershipCounter(j) = 0
			Next j

			ReturnCode = InitializeCentroids(m_Centroids, iNumberOfCentroids)

			If ReturnCode = ProjectionRC.Success Then

				k = -1
				iConverged = True
				dblBiggestDistance = Double.MaxValue
				' 2*K sets only the progress scale: with K = 3, passes 1 to 6 report 1/6 up to
				' 1.0, and later passes report nothing.
				iNumberOfIterations = iNumberOfCentroids * 2
				' Run the sample set, assign membership, update centroids until convergence is achieved or 2 * number of clusters are processed
				counter = 0
				While iConverged = True

					iConverged = False

					For i = 0 To (iNumberOfSamples - 1)

						' k receives the nearest centroid index and dblBiggestDistance its
						' distance; the Boolean result is not used here.
						L2NearestCentroid(m_Centroids, m_Samples, iNumberOfInputs, iNumberOfCentroids, k, dblBiggestDistance, 0, (i * iNumberOfInputs))

						If arrCentroidMembership(i) <> k Then

							' Recompute the kth centroid
							For j = 0 To (iNumberOfInputs - 1)

								' Running mean: a centroid at 2.0 with 3 members that takes a
								' sample at 6.0 becomes (2*3 + 6)/4 = 3.0. A seeded centroid with
								' no members yet is replaced outright by its first sample, since
								' its weight is 0.
								m_Centroids(k * iNumberOfInputs + j) = (m_Centroids(k * iNumberOfInputs + j) * arrMembershipCounter(k) + m_Samples(i * iNumberOfInputs + j)) / (arrMembershipCounter(k) + 1)

							Next j

							If arrCentroidMembership(i) >= 0 Then

								' The centroid a sample leaves loses one from its count but keeps
								' its coordinates.
								arrMembershipCounter(arrCentroidMembership(i)) -= 1

							End If

							arrMembershipCounter(k) += 1

							arrCentroidMembership(i) = k
							iConverged = True

						End If

					Next i

					counter = counter + 1

					If counter <= iNumberOfIterations Then
						progressDelegate(counter / iNumberOfIterations)
					End If

				End While

			End If

			arrMembershipCounter = Nothing
			arrCentroidMembership = Nothing

			Return ReturnCode

		End Function

		''' <summary>
		''' Scans centroids 0 to numberOfCentroids-1 from centroidsOffset and returns the nearest
		''' index through nearestCentroid and its L2 distance through distance. Ties go to the
		''' higher index because the test is &lt;=. The incoming value of distance is never read.
		''' Returns True only when the nearest distance is exactly 0, that is, when the point
		''' coincides with a centroid.
		''' </summary>
		Public Function L2NearestCentroid(ByRef centroids() As Double, ByRef point() As Double, ByVal numInputs As Integer, ByVal numberOfCentroids As Integer, ByRef nearestCentroid As Integer, ByRef distance As Double, Optional ByVal centroidsOffset As Integer = 0, Optional ByVal pointOffset As Integer = 0) As Boolean

			Dim k As Integer = 0

			Dim converged As Boolean = False

			Dim dblDistance As Double = clsJALDATIXUtility.L2Distance(centroids, point, numInputs, centroidsOffset, pointOffset)
			nearestCentroid = 0

			For k = 1 To (numberOfCentroids - 1)

				distance = clsJALDATIXUtility.L2Distance(centroids, point, numInputs, (k * numInputs + centroidsOffset), pointOffset)

				If distance <= dblDistance Then

					dblDistance = distance
					nearestCentroid = k

				End If
			Next k

			distance = dblDistance

			If distance = 0.0 Then
				converged = True
			Else
				converged = False
			End If

			Return converged

		End Function

		''' <summary>
		''' The first centroid is the sample at indexes(0). A sample is
		''' added only if it does not coincide with a centroid already chosen. With fewer than k
		''' distinct samples, the remaining centroids stay zero and Success is still returned.
		''' </summary>
		Public Function InitializeCentroids(ByRef centroid() As Double, ByVal k As Integer, Optional ByVal randomized As Boolean = True) As ProjectionRC

			Dim i, counter, nearcentroid, iNumberOfCentroids, iNumberOfInputs, iNumberOfSamples As Integer
			Dim indexes As List(Of Integer)
			Dim converged As Boolean
			Dim distance As Double
			Dim ReturnCode As ProjectionRC = ProjectionRC.Success

			Try

				i = 0

				iNumberOfInputs = NumberOfInputs()
				iNumberOfSamples = NumberOfSamples()
				iNumberOfCentroids = NumberOfCentroids()

				indexes = New List(Of Integer)

				For i = 0 To (iNumberOfSamples - 1)
					indexes.Add(i)
				Next i

				' Train calls this with the default, so it always shuffles the index list before
				' seeds are chosen.
				If randomized = True Then

					clsJALDATIXUtility.Shuffle(indexes)

				End If

				counter = 1
				nearcentroid = 0
				converged = False

				' Seeds slot 0 from the first sample in index order; if the copy fails, its code
				' becomes the result.
				ReturnCode = clsJALDATIXUtility.CopyVector(centroid, Me.m_Samples, iNumberOfInputs, 0, indexes(0) * iNumberOfInputs)

				If ReturnCode = ProjectionRC.Success AndAlso counter < k Then

					distance = Double.MaxValue

					For i = 1 To (iNumberOfSamples - 1)

						' Only the first counter centroids are searched, so each sample is
						' compared only with the seeds chosen so far; a zero distance means a
						' duplicate, and the sample is skipped.
						converged = L2NearestCentroid(centroid, m_Samples, iNumberOfInputs, counter, nearcentroid, distance, 0, indexes(i) * iNumberOfInputs)

						If converged = False Then

							' The new seed fills slot counter, directly after the seeds already
							' chosen.
							ReturnCode = clsJALDATIXUtility.CopyVector(centroid, Me.m_Samples, iNumberOfInputs, counter * iNumberOfInputs, indexes(i) * iNumberOfInputs)
							counter = counter + 1

						End If

						If counter >= k OrElse ReturnCode <> ProjectionRC.Success Then

							Exit For

						End If

					Next i

				End If

			Catch e As Exception

				' Any exception, including indexes(0) on an empty sample set, is reported as
				' ProjectionRC.Exception rather than thrown.
				ReturnCode = ProjectionRC.Exception

			End Try

			Return ReturnCode

		End Function

	End Class
End Namespace
