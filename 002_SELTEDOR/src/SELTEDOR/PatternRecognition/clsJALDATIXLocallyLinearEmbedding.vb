' Computes a locally linear embedding. Each sample, a column of m_Samples, is rewritten as a
' weighted sum of its nearest neighbours, and a low-dimensional placement that keeps those weights
' is read off eigenvectors. LLE drives the whole path: Neighborhood finds each sample's K nearest
' samples, and per-sample weights are solved and summed into a cost matrix. clsJALDATIXJacobi then
' diagonalises that matrix, and selected eigenvectors become m_Embedding. GetEmbedding returns the
' matrix made in the constructor until LLE succeeds.
Option Explicit On

Imports SELTEDOR.SupportingElements
Imports SELTEDOR.Utility
Imports SELTEDOR.LinearAlgebra
Imports SELTEDOR.DimensionReduction

Namespace SELTEDOR.PatternRecognition
	''' <summary>
	''' Utility class for Local Linear Embedding, based on code from:
	''' Nonlinear Dimensionality Reduction by Locally Linear Embedding
	''' Sam T. Roweis and Lawrence K. Saul
	''' Science, Vol 290, 22 December 2000
	''' </summary>
	''' <remarks></remarks>
	Friend Class clsJALDATIXLocallyLinearEmbedding

		''' <summary>
		''' Samples are stored one per column, so NumberOfSamples is the column count and
		''' NumberOfInputs the row count.
		''' </summary>
		Private m_Samples As New clsJALDATIXMatrix
		Private m_Embedding As New clsJALDATIXMatrix
		Private m_NumberOfNeighbors As Integer
		Private m_DimOfEmbedding As Integer

		''' <summary>
		''' rowwise tells clsJALDATIXMatrix how to read a. The embedding width is m when rowwise is
		''' True and n otherwise; LLE replaces m_Embedding on success in any case.
		''' </summary>
		Public Sub New(ByRef a() As Double, ByVal m As Integer, ByVal n As Integer, ByVal nNeighbors As Integer, ByVal dimEmb As Integer, Optional ByVal rowwise As Boolean = True)

			m_NumberOfNeighbors = nNeighbors
			m_DimOfEmbedding = dimEmb
			m_Samples = New clsJALDATIXMatrix(a, m, n, rowwise, 0)
			m_Embedding = New clsJALDATIXMatrix(dimEmb, If(rowwise = True, m, n))

		End Sub

		Public Sub Dispose()

			' nothing at this time, being self-contained

		End Sub

		Public Function NumberOfSamples() As Integer
			Return m_Samples.Cols()
		End Function

		Public Function NumberOfInputs() As Integer
			Return m_Samples.Rows()
		End Function

		Public Function NumberOfNeighbors() As Integer
			Return m_NumberOfNeighbors
		End Function

		Public Function DimOfEmbedding() As Integer
			Return m_DimOfEmbedding
		End Function

		Public Function GetEmbedding() As clsJALDATIXMatrix
			Return m_Embedding
		End Function

		''' <summary>
		''' Builds the full N×N table of pairwise L2 distances, computing each pair once for i &lt;
		''' j and mirroring it. The sort then reorders each column of d, carrying ind along. Rows 1
		''' to K of column j become column j of the K×N result. Row 0 is skipped as the slot for the
		''' sample's own zero distance. d and ind each take N^2 entries.
		''' </summary>
		Public Function Neighborhood() As clsJALDATIXMatrix

			Dim i, j As Integer
			Dim d() As Double
			Dim ind() As Integer
			Dim iNumberOfSamples, iNumberOfInputs, iNumberOfNeighbors As Integer
			Dim result As clsJALDATIXMatrix

			iNumberOfSamples = NumberOfSamples()
			iNumberOfInputs = NumberOfInputs()
			iNumberOfNeighbors = NumberOfNeighbors()

			ReDim d(iNumberOfSamples * iNumberOfSamples - 1)
			ReDim ind(iNumberOfSamples * iNumberOfSamples - 1)

			For i = 0 To (iNumberOfSamples - 1)
				For j = 0 To (iNumberOfSamples - 1)
					If (i = j) Then
						d(i * iNumberOfSamples + j) = 0
					ElseIf i > j Then
						d(i * iNumberOfSamples + j) = d(j * iNumberOfSamples + i)
					Else
						d(i * iNumberOfSamples + j) = clsJALDATIXUtility.L2Distance(m_Samples.Column(i), m_Samples.Column(j))
					End If
					' Every entry of row i is tagged i, so once a column is sorted the tags name
					' the samples in their new order.
					ind(i * iNumberOfSamples + j) = i
				Next j
			Next i

			' Sort every column with the sample indexes
			clsJALDATIXUtility.Sort(d, ind, iNumberOfSamples, iNumberOfSamples, VectorDirection.COLUMNWISE)

			result = New clsJALDATIXMatrix(iNumberOfNeighbors, iNumberOfSamples)

			For j = 0 To (iNumberOfSamples - 1)
				For i = 1 To iNumberOfNeighbors
					' Reading rows 1 to K needs K ≤ N-1. With duplicate samples at distance 0, the
					' sample itself may land in a row other than 0.
					result(i - 1)(j) = ind(i * iNumberOfSamples + j)
				Next i
			Next j

			d = Nothing
			ind = Nothing

			Return result

		End Function

		Public Function LLE(ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As ProjectionRC

			Dim i, j, ri, qi, lj, tj, iNumberOfSamples, iNumberOfInputs, iNumberOfNeighbors, counter As Integer
			Dim ReturnCode As ProjectionRC = ProjectionRC.Success
			Dim neighbors As clsJALDATIXMatrix

			i = 0
			j = 0
			ri = 0
			qi = 0
			lj = 0
			tj = 0

			iNumberOfNeighbors = NumberOfNeighbors()
			iNumberOfInputs = NumberOfInputs()
			iNumberOfSamples = NumberOfSamples()
			neighbors = Neighborhood()

			' When K exceeds the input dimension, the K×K local Gram matrix has rank at most D. A
			' ridge of 0.001 times its trace is then added to the diagonal; otherwise none is
			' added.
			Dim tol As Double = If(iNumberOfNeighbors > iNumberOfInputs, 0.001, 0.0)

			Dim W As New clsJALDATIXMatrix(iNumberOfNeighbors, iNumberOfSamples, 0.0)
			Dim Z As New clsJALDATIXMatrix(iNumberOfInputs, iNumberOfSamples, 0.0)
			Dim C As New clsJALDATIXMatrix(iNumberOfNeighbors, iNumberOfNeighbors, 0.0)
			Dim I_JALDATIX As clsJALDATIXMatrix = clsJALDATIXMatrix.Eye(iNumberOfNeighbors)

			' Step1: compute the weights
			' Solve for reconstruction weights
			Dim w_i As New clsJALDATIXMatrix(iNumberOfNeighbors, 1)
			Dim yo As clsJALDATIXMatrix

			For i = 0 To (iNumberOfSamples - 1)

				If threadController.StopRequested(False) = False Then

					' Z is D×K: the neighbour columns of sample i minus sample i repeated K times,
					' so each column is one neighbour's offset from the sample.
					Z = m_Samples.SubMatrix(neighbors.Column(i), 1) - m_Samples.RepMatrix(m_Samples.SubMatrix(0, i, iNumberOfInputs - 1, i), 1, iNumberOfNeighbors)

					' Compute Covariance matrix of local neighbors
					C = Z.Transpose() * Z

					' Compute solution
					C.CopyFrom(C + I_JALDATIX * (tol * C.Trace()))
					' yo is C with OpXor(-1) applied, multiplied by a column of K ones; dividing
					' by its sum below makes the weights add to 1.
					yo = C.OpXor(-1) * clsJALDATIXMatrix.Ones(iNumberOfNeighbors, 1)

					' Apply constraint sum of w's = 1
					If yo.Sum(0, 1) = 0.0 OrElse Double.IsNaN(yo.Sum(0, 1)) Then

						' A zero or NaN sum cannot be normalised, so every weight becomes
						' Double.MaxValue; an infinite sum instead sets them all to 0.
						yo.Assign(Double.MaxValue)

					ElseIf Double.IsInfinity(yo.Sum(0, 1)) Then

						yo.Assign(0.0)

					Else
						' Example: yo = [2, 1, 1] sums to 4 and becomes [0.5, 0.25, 0.25].
						yo.CopyFrom(yo / yo.Sum(0, 1))
					End If

					' Column i of W holds sample i's weights in the order of neighbors column i;
					' the second pass relies on this to match weights to sample indexes.
					W.FillBlock(0, i, New clsJALDATIXMatrix(yo))

				Else

					ReturnCode = ProjectionRC.ThreadStopped
					Exit For

				End If

			Next i

			If ReturnCode = ProjectionRC.Success Then

				Dim tempIndex As New clsJALDATIXVector(iNumberOfNeighbors)
				' Builds (I - W)ᵀ(I - W), with W spread to N×N. Starting from the identity, each
				' sample i subtracts w_q at (i, r_q) and (r_q, i) and adds w_q*w_t at (r_q, r_t),
				' visiting only neighbour positions. Both triangles get the same updates, so the
				' matrix stays symmetric for the Jacobi solver.
				Dim M_JALDATIX As New clsJALDATIXMatrix(iNumberOfSamples, iNumberOfSamples, 0.0)

				' Initialize M_JALDATIX to identity
				For i = 0 To (iNumberOfSamples - 1)

					M_JALDATIX(i)(i) = 1.0

				Next

				For i = 0 To (iNumberOfSamples - 1)

					If threadController.StopRequested(False) = False Then

						w_i.CopyFrom(W.Column(i))
						tempIndex.CopyFrom(neighbors.Column(i), 0)

						For qi = 0 To (iNumberOfNeighbors - 1)

							ri = CType(tempIndex(qi), Integer)
							M_JALDATIX(i)(ri) = M_JALDATIX(i)(ri) - w_i(qi)(0)
							M_JALDATIX(ri)(i) = M_JALDATIX(ri)(i) - w_i(qi)(0)

							' Clamping NaN to 0 and infinities to the finite extremes keeps the
							' entries finite, since PerformRotations reports InternalError on a
							' non-finite off-diagonal entry.
							If Double.IsNaN(M_JALDATIX(i)(ri)) Then
								M_JALDATIX(i)(ri) = 0.0
							ElseIf Double.IsPositiveInfinity(M_JALDATIX(i)(ri)) Then
								M_JALDATIX(i)(ri) = Double.MaxValue
							ElseIf Double.IsNegativeInfinity(M_JALDATIX(i)(ri)) Then
								M_JALDATIX(i)(ri) = Double.MinValue
							End If

							If Double.IsNaN(M_JALDATIX(ri)(i)) Then
								M_JALDATIX(ri)(i) = 0.0
							ElseIf Double.IsPositiveInfinity(M_JALDATIX(ri)(i)) Then
								M_JALDATIX(ri)(i) = Double.MaxValue
							ElseIf Double.IsNegativeInfinity(M_JALDATIX(ri)(i)) Then
								M_JALDATIX(ri)(i) = Double.MinValue
							End If

							For tj = 0 To (iNumberOfNeighbors - 1)

								lj = CType(tempIndex(tj), Integer)
								M_JALDATIX(ri)(lj) = M_JALDATIX(ri)(lj) + w_i(qi)(0) * w_i(tj)(0)

								If Double.IsNaN(M_JALDATIX(ri)(lj)) Then
									M_JALDATIX(ri)(lj) = 0.0
								ElseIf Double.IsPositiveInfinity(M_JALDATIX(ri)(lj)) Then
									M_JALDATIX(ri)(lj) = Double.MaxValue
								ElseIf Double.IsNegativeInfinity(M_JALDATIX(ri)(lj)) Then
									M_JALDATIX(ri)(lj) = Double.MinValue
								End If

							Next tj

						Next qi

					Else

						ReturnCode = ProjectionRC.ThreadStopped
						Exit For

					End If

				Next i

				' Call the eigensolver
				If ReturnCode = ProjectionRC.Success Then

					' The solver's default of 100 sweeps applies. Any result other than Success,
					' including failure to converge, leaves m_Embedding untouched and is returned
					' as is.
					Dim jacobiSolver As New clsJALDATIXJacobi(M_JALDATIX)

					' Calculate the eigenvalues and eigenvectors
					ReturnCode = jacobiSolver.PerformRotations(threadController, progressDelegate)

					If ReturnCode = ProjectionRC.Success Then

						If m_Embedding.Rows() <> DimOfEmbedding() OrElse m_Embedding.Cols() <> NumberOfSamples() Then
							m_Embedding.Resize(DimOfEmbedding(), NumberOfSamples())
						End If

						Dim vecIndex As New clsJALDATIXVector(DimOfEmbedding())
						Dim firstEigVec, lastEigVec As Integer

						' Takes DimOfEmbedding columns ending one before the last, skipping the
						' final column, which under the Sortby.DESC sort holds the smallest
						' eigenvalue. Example: N = 10 and d = 2 give columns 7 and 8.
						firstEigVec = M_JALDATIX.Cols() - DimOfEmbedding() - 1
						lastEigVec = M_JALDATIX.Cols() - 2

						counter = 0
						For i = firstEigVec To lastEigVec

							vecIndex(counter) = i
							counter = counter + 1

						Next i

						' Transposing gives a d×N matrix with one column per sample, scaled by the
						' square root of N.
						m_Embedding = jacobiSolver.EigenVectors().SubMatrix(vecIndex, 1).Transpose() * Math.Sqrt(CDbl(NumberOfSamples()))

					End If

				End If
			End If

			Return ReturnCode

		End Function

	End Class

End Namespace
