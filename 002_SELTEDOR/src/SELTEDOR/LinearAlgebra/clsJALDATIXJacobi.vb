' Finds the eigenvalues and eigenvectors of a symmetric matrix by cyclic Jacobi rotations. The
' constructor stores the matrix and allocates result storage. PerformRotations must run next: each
' sweep zeroes the upper off-diagonal entries one by one and accumulates every rotation into
' m_EigenVectors, whose columns end up as the eigenvectors. EigenVectors, EigenValues and
' NumberOfRotations only read the state PerformRotations leaves behind. Rotated entries and the
' tangent t are clamped to 0 or to the finite extremes when they turn NaN or infinite.
Option Explicit On 

Imports SELTEDOR.SupportingElements
Imports SELTEDOR.DimensionReduction

Namespace SELTEDOR.LinearAlgebra
	''' <summary>
	''' Utility class for Principal Component Analysis, based on code from Numerical Recipes
	''' </summary>
	''' <remarks></remarks>
	Friend Class clsJALDATIXJacobi

		''' <summary>
		''' Upper bound on full sweeps over the off-diagonal entries; each sweep is one progress
		''' step.
		''' </summary>
		Private m_MaxIterations As Integer

		''' <summary>
		''' Working matrix. Only its diagonal and upper triangle (p &lt; q) are read and rotated, so
		''' the lower triangle stays as given.
		''' </summary>
		Private m_SymMat As New clsJALDATIXMatrix
		'unitary matrix
		Private m_EigenVectors As New clsJALDATIXMatrix
		''' <summary>
		''' Mirrors the diagonal of m_SymMat and is refreshed after every rotation, not at the end
		''' of a sweep.
		''' </summary>
		Private m_EigenValues As New clsJALDATIXVector
		Private m_nRotation As Integer
		Private m_Dim As Integer

		''' <summary>
		''' Applies the plane rotation to one pair of entries, with s the sine and tau = s/(1+c).
		''' The formulas g' = g - s(h + tau*g) and h' = h + s(g - tau*h) equal c*g - s*h and s*g +
		''' c*h. A NaN result becomes 0, and infinities become Double.MaxValue or Double.MinValue,
		''' the largest finite magnitudes.
		''' </summary>
		Private Sub Rotate(ByVal a As clsJALDATIXMatrix, ByVal s As Double, ByVal tau As Double, ByVal i As Integer, ByVal j As Integer, ByVal k As Integer, ByVal l As Integer)

			Dim g, h As Double

			g = a(i)(j)
			h = a(k)(l)
			a(i)(j) = g - s * (h + tau * g)
			a(k)(l) = h + s * (g - tau * h)

			If Double.IsNaN(a(i)(j)) Then
				a(i)(j) = 0.0
			ElseIf Double.IsPositiveInfinity(a(i)(j)) Then
				a(i)(j) = Double.MaxValue
			ElseIf Double.IsNegativeInfinity(a(i)(j)) Then
				a(i)(j) = Double.MinValue
			End If

			If Double.IsNaN(a(k)(l)) Then
				a(k)(l) = 0.0
			ElseIf Double.IsPositiveInfinity(a(k)(l)) Then
				a(k)(l) = Double.MaxValue
			ElseIf Double.IsNegativeInfinity(a(k)(l)) Then
				a(k)(l) = Double.MinValue
			End If

		End Sub

		''' <summary>
		''' m_Dim comes from the row count alone and every loop runs to m_Dim, so aa must be square;
		''' maxiterations defaults to 100 sweeps.
		''' </summary>
		Public Sub New(ByVal aa As clsJALDATIXMatrix, Optional ByVal maxiterations As Integer = 100)

			m_Dim = aa.Rows()
			m_SymMat = New clsJALDATIXMatrix(aa)

			m_nRotation = 0
			m_EigenVectors = New clsJALDATIXMatrix(aa.Rows(), aa.Cols())
			m_EigenValues = New clsJALDATIXVector(aa.Rows())
			m_MaxIterations = maxiterations

		End Sub

		''' <summary>
		''' Returns Success when a sweep starts with every upper off-diagonal entry exactly zero,
		''' and InternalError when such an entry is NaN or infinite. It returns ThreadStopped when a
		''' stop is seen at the start of a sweep, and TrainingFailedToConverge when the sweeps run
		''' out with a nonzero off-diagonal sum.
		''' </summary>
		Public Function PerformRotations(ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As ProjectionRC

			Dim i, j, iq, ip As Integer
			Dim tresh, theta, tau, t, sm, s, h, g, c, eps As Double
			Dim ReturnCode As ProjectionRC = ProjectionRC.Success

			i = 0
			j = 0
			iq = 0
			ip = 0

			tresh = 0
			' Double.Epsilon is the smallest positive Double, so the test g <= eps*|h| below holds
			' only when |h| exceeds g by an enormous factor; ordinarily t comes from theta.
			eps = Double.Epsilon

			' Starts from the identity as the accumulated rotation and from the diagonal as the
			' eigenvalue estimates.
			For ip = 0 To m_Dim - 1

				For iq = 0 To m_Dim - 1
					m_EigenVectors(ip)(iq) = 0.0
				Next iq

				m_EigenVectors(ip)(ip) = 1.0
				m_EigenValues(ip) = m_SymMat(ip)(ip)

			Next ip

			g = 0
			h = 0
			c = 0
			s = 0
			theta = 0
			t = 0
			tau = 0
			sm = 0

			For i = 0 To m_MaxIterations - 1

				If threadController.StopRequested(False) = True Then

					ReturnCode = ProjectionRC.ThreadStopped

					Exit For

				End If

				If ReturnCode = ProjectionRC.Success Then

					' Compute sum of off-diagonal elements
					sm = 0.0
					For ip = 0 To m_Dim - 2
						For iq = ip + 1 To m_Dim - 1

							' Invoke faulty trap, sm may become infinity
							If Double.IsNaN(m_SymMat(ip)(iq)) OrElse _
								Double.IsInfinity(m_SymMat(ip)(iq)) Then

								ReturnCode = ProjectionRC.InternalError
								' This Exit For leaves only the iq loop; the ip loop continues,
								' and the check after it ends the sweep loop with InternalError.
								Exit For
							End If

							sm = sm + Math.Abs(m_SymMat(ip)(iq))

							' sm only grows by non-negative terms, so this clamp holds it at
							' Double.MaxValue once the running sum would overflow.
							If Double.IsPositiveInfinity(sm) Then
								sm = Double.MaxValue
							ElseIf Double.IsNegativeInfinity(sm) Then
								sm = Double.MinValue
							End If

						Next iq
					Next ip

					If ReturnCode <> ProjectionRC.Success Then

						Exit For

					End If

					' Normal return, EigenVectors contains EigenVectors as columns
					If sm = 0.0 Then

						' Sort eigenvalues and eigenvectors
						clsJALDATIXUtility.Sort(m_EigenValues, Sortby.DESC, m_EigenVectors, VectorDirection.COLUMNWISE)

						' Only an exact zero sum counts as converged, and only this path sorts, so
						' a run that ends any other way leaves the eigenpairs in rotation order.
						Exit For

					End If

					' tresh stays 0, so every nonzero upper entry is rotated in each sweep and
					' exact zeros are skipped.
					For ip = 0 To m_Dim - 2
						For iq = ip + 1 To m_Dim - 1

							If Math.Abs((m_SymMat(ip)(iq))) > tresh Then

								g = 100.0 * Math.Abs(m_SymMat(ip)(iq))
								h = m_SymMat(iq)(iq) - m_SymMat(ip)(ip)

								If (g <= eps * Math.Abs(h)) Then
									If h <> 0.0 Then
										t = (m_SymMat(ip)(iq)) / h
									Else
										t = 0.0
									End If
								Else
									If m_SymMat(ip)(iq) = 0.0 Then
										If m_SymMat(iq)(iq) = m_SymMat(ip)(ip) Then
											theta = 0.0
										ElseIf m_SymMat(iq)(iq) > m_SymMat(ip)(ip) Then
											theta = Double.MaxValue
										Else
											theta = Double.MinValue
										End If
									Else
										' If both diagonal elements are infinite with the same sign, theta is zero
										If (Double.IsPositiveInfinity(m_SymMat(iq)(iq)) AndAlso _
											Double.IsPositiveInfinity(m_SymMat(ip)(ip))) OrElse _
											(Double.IsNegativeInfinity(m_SymMat(iq)(iq)) AndAlso _
											Double.IsNegativeInfinity(m_SymMat(ip)(ip))) Then

											theta = 0.0

										Else

											If Double.IsPositiveInfinity(m_SymMat(iq)(iq)) OrElse _
												Double.IsNegativeInfinity(m_SymMat(ip)(ip)) Then

												theta = Double.MaxValue
											ElseIf Double.IsNegativeInfinity(m_SymMat(iq)(iq)) OrElse _
												Double.IsPositiveInfinity(m_SymMat(ip)(ip)) Then

												theta = Double.MinValue
											Else
												theta = ((m_SymMat(iq)(iq) - m_SymMat(ip)(ip)) / 2.0) / (m_SymMat(ip)(iq))
											End If
										End If

									End If

									' t is the smaller-magnitude root of t^2 + 2*theta*t - 1 = 0.
									' Example: a_pp=2, a_qq=4, a_pq=1 give theta=1 and t=1/(1+sqrt
									' 2)≈0.4142, so the diagonal becomes 1.5858 and 4.4142, the
									' eigenvalues 3∓sqrt 2. If theta*theta overflows, the
									' denominator is infinite and t becomes 0.
									t = clsJALDATIXUtility.Sign(theta) / (Math.Abs(theta) + Math.Sqrt(theta * theta + 1.0))

								End If


								If Double.IsPositiveInfinity(t) Then
									t = Double.MaxValue
								ElseIf Double.IsNegativeInfinity(t) Then
									t = Double.MinValue
								ElseIf Double.IsNaN(t) Then
									t = 0.0
								End If

								' c and s are the cosine and sine of the rotation. h = t*a_pq is
								' the amount moved between the two diagonal entries, which is why
								' the pivot can be set to exactly 0.0; with t = 0 the pivot is
								' still zeroed and the diagonal keeps its values.
								c = 1.0 / (Math.Sqrt(t * t + 1.0))
								s = t * c
								tau = s / (1.0 + c)
								h = t * (m_SymMat(ip)(iq))
								m_SymMat(ip)(iq) = 0.0
								m_SymMat(ip)(ip) = m_SymMat(ip)(ip) - h
								m_SymMat(iq)(iq) = m_SymMat(iq)(iq) + h
								m_EigenValues(ip) = m_SymMat(ip)(ip)
								m_EigenValues(iq) = m_SymMat(iq)(iq)

								'Ip and Iq are already rotated
								For j = 0 To ip - 1
									' The three j ranges (below p, between p and q, above q) pick
									' the upper-triangle index of each affected pair, so rows and
									' columns p and q are updated without reading the lower
									' triangle.
									Rotate(m_SymMat, s, tau, j, ip, j, iq)
								Next j
								For j = ip + 1 To iq - 1
									Rotate(m_SymMat, s, tau, ip, j, j, iq)
								Next j
								For j = iq + 1 To m_Dim - 1
									Rotate(m_SymMat, s, tau, ip, j, iq, j)
								Next j
								For j = 0 To m_Dim - 1
									' Rotating columns p and q of the accumulated matrix keeps it
									' equal to the product of all rotations so far, so its columns
									' track the eigenvectors.
									Rotate(m_EigenVectors, s, tau, j, ip, j, iq)
								Next j

								m_nRotation = m_nRotation + 1

							End If

							' A stop request ends the current sweep early; the ThreadStopped code
							' is set only by the check at the top of the next sweep.
							If threadController.StopRequested(False) = True Then
								Exit For
							End If

						Next iq

						If threadController.StopRequested(False) = True Then
							Exit For
						End If

					Next ip

					' Progress is i/m_MaxIterations in floating division, reported after each
					' sweep. With 100 sweeps it runs 0, 0.01, … 0.99 and does not reach 1.
					progressDelegate(i / m_MaxIterations)

				End If
			Next i

			' Correct return code as warning of failure to converge
			If ReturnCode = ProjectionRC.Success Then
				' sm is the sum measured at the start of the last sweep, before that sweep's
				' rotations.
				If sm <> 0.0 Then
					ReturnCode = ProjectionRC.TrainingFailedToConverge
				End If
			End If

			Return ReturnCode

		End Function

		Public Function EigenVectors() As clsJALDATIXMatrix
			Return m_EigenVectors
		End Function

		''' <summary>
		''' Copies k columns: the first k when largest is True, otherwise the last k. With 5 columns
		''' and k=2, False copies columns 3 and 4 into columns 0 and 1. k must not exceed the column
		''' count, and which columns are largest depends on the sort having run in PerformRotations.
		''' </summary>
		Public Function EigenVectors(ByVal k As Integer, Optional ByVal largest As Boolean = True) As clsJALDATIXMatrix

			Dim i As Integer = 0
			Dim j As Integer = 0

			Dim ub, lb As Integer
			Dim colcount As Integer

			ub = m_EigenVectors.Rows()
			colcount = m_EigenVectors.Cols()
			Dim EigVectors As New clsJALDATIXMatrix(ub, k)

			If largest = True Then

				lb = 0
				ub = k - 1

			Else

				lb = colcount - k
				ub = colcount - 1

			End If

			For j = lb To ub
				For i = 0 To m_EigenVectors.Rows() - 1
					EigVectors(i)(j - lb) = m_EigenVectors(i)(j)
				Next i
			Next j

			Return EigVectors

		End Function

		Public Function EigenValues() As clsJALDATIXVector
			Return m_EigenValues
		End Function

		''' <summary>
		''' Counts the rotations applied across all sweeps.
		''' </summary>
		Public Function NumberOfRotations() As Integer
			Return m_nRotation
		End Function

	End Class

End Namespace
