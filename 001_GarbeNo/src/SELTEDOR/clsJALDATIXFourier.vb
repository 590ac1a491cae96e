Namespace SELTEDOR

	Namespace SignalAnalysis
		Public Class clsJALDATIXFourier

			''' <summary>
			''' Reverses the lowest length bits of x, e.g. 1 with length 3 gives 4 (001 to 100).
			''' </summary>
			Private Shared Function bitreversal(ByVal x As UInteger, ByVal length As UInteger) As UInteger
				Dim y As UInteger = 0
				For i As UInteger = 0 To length - 1
					y = (y << 1) + (x And 1)
					x = x >> 1
				Next
				Return y
			End Function

			''' <summary>
			''' In-place radix-2 transform. isign 1 is forward and -1 is inverse, without the 1/n
			''' scaling. Returns 1 and leaves x untouched unless the count is a power of two of at
			''' least 2.
			''' </summary>
			Private Shared Function FFT1(ByVal x As List(Of clsJALDATIXComplexNumberP), Optional ByVal isign As Integer = 1) As Integer
				Dim n As Integer = x.Count
				' The Double quotient is rounded to Integer, which absorbs any floating error in
				' the logarithms.
				Dim m As Integer = System.Math.Log(n) / System.Math.Log(2)
				Dim i As Integer

				' For n of 1 or more, n And (n - 1) is zero only for powers of two, e.g. 6 And 5 =
				' 4.
				If (n < 2) OrElse (n And (n - 1)) Then
					'n is a not power of 2 so do not use this fft
					Return 1
				End If

				'bitreverse
				For i = 1 To n - 1
					Dim j As Integer = bitreversal(i, m)
					If j > i Then
						Dim temp As clsJALDATIXComplexNumberP = x(i)
						x(i) = x(j)
						x(j) = temp
					End If
				Next i

				'Danielson-Lanczos routine
				Dim [step] As Integer = 1 'step is the length of the transform at the current iteration
				Dim theta As Double = 0
				Dim jstep As Integer

				Dim w As New clsJALDATIXComplexNumberP(1, 0)
				Dim temp2 As New clsJALDATIXComplexNumberP(1, 0)

				'for each current iteration 
				For i = 0 To m - 1
					[step] = 2 * [step]
					theta = -isign * 2 * System.Math.PI / [step]

					For j As Integer = 0 To System.Math.Round([step] / 2 - 1)
						'w holds the exp(-j*theta*k) of each k in the length of the transform
						w.arg = j * theta

						For k As Integer = j To n - 1 Step [step]
							jstep = k + [step] / 2

							'Combine the two smaller transforms using Danielson-Lanczos
							temp2.CopyFrom(w * x(jstep))
							' x(jstep) is written first, and both lines read the old x(k). The
							' operators return new objects, so no list entry is changed in place.
							x(jstep) = x(k) - temp2

							'compute the final iteration
							x(k) = x(k) + temp2
						Next k
					Next j
				Next i

				Return 0
			End Function

			Public Sub New()

			End Sub


			Public Sub Dispose()

			End Sub

			''' <summary>
			''' Direct O(n²) transform into a new list: x is not changed, and every output arg is
			''' wrapped to (-pi, pi]. An empty list gives an empty list.
			''' </summary>
			Public Shared Function DFT(ByVal x As List(Of clsJALDATIXComplexNumberP)) As List(Of clsJALDATIXComplexNumberP)
				Dim omega As clsJALDATIXComplexNumberP
				Dim n As Integer = x.Count
				Dim k, i As Integer
				Dim temp As clsJALDATIXComplexNumberP
				Dim result As New List(Of clsJALDATIXComplexNumberP)

				omega = New clsJALDATIXComplexNumberP(1, 0)
				For k = 0 To n - 1
					temp = New clsJALDATIXComplexNumberP()
					temp.r = 0
					temp.arg = 0
					For i = 0 To n - 1
						omega.arg = -2 * System.Math.PI / (n) * k * i
						temp += omega * x(i)
					Next i
					temp.ArgToPrincipleValue()
					result.Add(temp)
				Next k

				Return result
			End Function

			''' <summary>
			''' Inverse of DFT, including the 1/n scaling.
			''' </summary>
			Public Shared Function IDFT(ByVal X As List(Of clsJALDATIXComplexNumberP)) As List(Of clsJALDATIXComplexNumberP)
				Dim n As Integer = X.Count
				Dim k, i As Integer
				Dim temp As clsJALDATIXComplexNumberP
				Dim result As New List(Of clsJALDATIXComplexNumberP)
				Dim omega As clsJALDATIXComplexNumberP

				omega = New clsJALDATIXComplexNumberP(1, 0)
				For k = 0 To n - 1
					temp = New clsJALDATIXComplexNumberP()
					temp.r = 0
					temp.arg = 0
					For i = 0 To n - 1
						omega.arg = (2 * System.Math.PI / (n)) * i * k
						temp += omega * X(i)
					Next i
					temp /= n
					temp.ArgToPrincipleValue()
					result.Add(temp)
				Next k

				Return result
			End Function

			''' <summary>
			''' For a power-of-two count the caller's list is transformed in place; otherwise x is
			''' replaced by a new list from DFT. Returns 0 either way, since FFT1 only gets
			''' power-of-two counts.
			''' </summary>
			Public Shared Function FFT(ByRef x As List(Of clsJALDATIXComplexNumberP)) As Integer
				Dim status As Integer = 0
				Dim n As Integer = x.Count
				If (n < 2) OrElse (n And (n - 1)) Then
					'n is a not power of 2 so do not use this fft
					x = DFT(x)
				Else
					status = FFT1(x, 1)
				End If

				Return status
			End Function

			Public Shared Function IFFT(ByRef X As List(Of clsJALDATIXComplexNumberP)) As Integer
				Dim n As Integer = X.Count
				Dim i As Integer
				Dim status As Integer
				status = 0
				If (n < 2) OrElse (n And (n - 1)) Then
					'n is a not power of 2 so do not use this fft
					X = IDFT(X)
				Else
					status = FFT1(X, -1)
					If status = 0 Then
						For i = 0 To n - 1
							' FFT1 does not scale, so the inverse divides by n here.
							X(i) /= n
						Next i
					End If
				End If

				Return status
			End Function
		End Class

	End Namespace
End Namespace 'GarbeNo.SELTEDOR
