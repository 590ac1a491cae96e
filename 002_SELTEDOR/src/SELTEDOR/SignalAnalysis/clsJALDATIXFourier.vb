Imports System
Imports System.Math

Namespace SELTEDOR.SignalAnalysis
    ''' <summary>
    ''' Class to provide Fourier Transform
    ''' </summary>
    Public Class clsJALDATIXFourier

        ''' <summary>
        ''' Reverses the lowest length bits of x and drops higher bits. Example: x = 6 (110) with
        ''' length 3 gives 3 (011).
        ''' </summary>
        Private Shared Function bitreversal(ByVal x As UInteger, ByVal length As UInteger) As UInteger
            Dim retval As UInteger
            Dim i As UInteger

            retval = 0
            For i = 0 To length - 1
                retval = (retval << 1) + (x And &H1)
                x = x >> 1
            Next
            Return retval
        End Function

        ''' <summary>
        ''' Works in place on the caller's list and returns 0. If the length is not a power of two
        ''' of at least 2, it returns 1 and leaves x unchanged. isign -1 gives the unscaled inverse.
        ''' </summary>
        Private Shared Function FFT1(ByVal x As List(Of clsJALDATIXComplexNumberP), Optional ByVal isign As Integer = 1) As Integer
            Dim ip, j, k, i As Integer
            Dim indx As Integer
            Dim length As Integer
            Dim fftsize As Integer
            Dim theta As Double
            Dim cw, w As clsJALDATIXComplexNumberP
            Dim temp As clsJALDATIXComplexNumberP

            'Determine number of element in the List
            length = x.Count
            ' The conversion to Integer rounds, so a ratio slightly off a whole number still gives
            ' the exponent (8 gives 3).
            fftsize = Log(length) / Log(2)

            'Check input parameters
            If (length < 2) Then
                Return 1
            End If

            ' A power of two has a single set bit: 8 And 7 = 0, but 6 And 5 = 4.
            If ((length And (length - 1)) <> 0) Then
                Return 1
            End If

            'Re-arrange complex vector input using bit-reverse algorithm

            For k = 1 To length - 1
                i = bitreversal(k, fftsize)
                ' Swapping only when i > k exchanges each pair once, since a second swap would
                ' undo it. For length 8 this swaps 1 with 4 and 3 with 6.
                If (i > k) Then
                    temp = x.Item(k)
                    x.Item(k) = x.Item(i)
                    x.Item(i) = temp
                End If
            Next

            'Fast transformation computation PreProcessing
            'Generating constant term cw = e^(-j*(2*PI/N)) for FFT case; cw = e^(j*(2*PI/N)) for IFFT cas
            indx = 1
            theta = 0
            ' cw and w are reused and changed in place. The list never holds them, because - and +
            ' return new objects.
            cw = New clsJALDATIXComplexNumberP(1.0, 0.0) '<- create a NEW complex number Modulus =1.0 phase (argument) = 0
            w = New clsJALDATIXComplexNumberP(1.0, 0.0) '<- create a NEW complex number Modulus =1.0 phase (argument) = 0

            For j = 0 To fftsize - 1
                indx = indx * 2
                ' Example: indx = 4 with isign = 1 gives theta = -pi/2.
                theta = (-isign) * 2 * PI / indx
                '*** If we only assign cw = exp(complex(0, theta)), cw will create a New object
                '*** and all k loops accessing will make new objects
                For k = 0 To (indx / 2) - 1
                    cw.arg = k * theta

                    For i = k To (length - 1) Step indx
                        ip = i + (indx / 2)
                        ' Order matters: w uses the old x(ip), and the difference is stored before
                        ' x(i) is overwritten by the sum.
                        w.CopyFrom(cw * x.Item(ip))
                        x.Item(ip) = x.Item(i) - w
                        x.Item(i) = x.Item(i) + w
                    Next
                Next
            Next

            Return 0
        End Function

        Public Sub New()
        End Sub

        Public Sub Dispose()
        End Sub

        ''' <summary>
        ''' Compute Discrete Fourier Transform for time series input sequence by Direct Fourier Synthesis
        ''' Time complexity O(N^2)
        ''' </summary>
        ''' <param name="x">
        ''' Input sequence (time series)
        ''' </param>
        ''' <returns>
        ''' DFT of input sequence X(w) in frequency domain which consists of complex numbers representing phase and modulus
        ''' </returns>
        Public Shared Function DFT(ByVal x As List(Of clsJALDATIXComplexNumberP)) As List(Of clsJALDATIXComplexNumberP)
            Dim n, k As Integer
            Dim length As Integer
            Dim XFS As New List(Of clsJALDATIXComplexNumberP)
            Dim Wn, tempa As clsJALDATIXComplexNumberP

            'Initialize and set complex number Wn to unit length
            Wn = New clsJALDATIXComplexNumberP(1, 0)

            'Determine number of element in list
            length = x.Count

            For n = 0 To (length - 1)
                tempa = New clsJALDATIXComplexNumberP() With {.r = 0.0, .arg = 0.0}
                For k = 0 To (length - 1)
                    ' Evaluated left to right in Double, so n * k never forms an Integer product
                    ' that could overflow.
                    Wn.arg = ((-1 * 2 * PI) / length) * n * k
                    tempa = tempa + (Wn * x.Item(k))
                Next
                'Assign to output list
                tempa.ArgToPrincipleValue()
                ' Entries are new objects, and the input list and its elements are left unchanged.
                XFS.Add(tempa)
            Next
            'Return output DFT list
            DFT = XFS
        End Function

        ''' <summary>
        ''' Compute Inverse Discrete Fourier Transform for series input sequence by Direct Fourier
        ''' Synthesis method
        ''' Time complexity O(N^2)
        ''' </summary>
        ''' <param name="X">
        ''' Input DFT sequence (in frequencydomain)
        ''' </param>
        ''' <returns>
        ''' Inverse Fourier Transform
        ''' </returns>
        Public Shared Function IDFT(ByVal X As List(Of clsJALDATIXComplexNumberP)) As List(Of clsJALDATIXComplexNumberP)
            Dim k, n As Integer
            Dim length As Integer
            Dim XFS As New List(Of clsJALDATIXComplexNumberP)
            Dim Wn, tempa As clsJALDATIXComplexNumberP

            'Initialize and set complex number Wn to unit length
            Wn = New clsJALDATIXComplexNumberP(1, 0)

            'Determine number of element in list
            length = X.Count

            For n = 0 To (length - 1)
                tempa = New clsJALDATIXComplexNumberP() With {.r = 0.0, .arg = 0.0}
                For k = 0 To (length - 1)
                    Wn.arg = ((1 * 2 * PI) / length) * k * n
                    tempa = tempa + (Wn * X.Item(k))
                Next
                tempa /= length
                tempa.ArgToPrincipleValue()
                XFS.Add(tempa)
            Next
            'Return output IDFT list
            IDFT = XFS
        End Function

        ''' <summary>
        ''' Compute Discrete Fourier Transform for time series input sequence X(x).
        ''' If length is power of 2 then FFT algorithm is used otherwise direct fourier synthesys is used
        ''' </summary>
        ''' <param name="x">
        ''' Input time series
        ''' </param>
        ''' <returns>
        ''' Status of computation.
        ''' =0: Normal
        ''' = 1: Input data length is not power of 2
        ''' </returns>
        Public Shared Function FFT(ByRef x As List(Of clsJALDATIXComplexNumberP)) As Integer
            Dim retVal As Integer = 0
            Dim length As Integer

            ' x is ByRef: the DFT path replaces it with a new list, while the FFT path reorders
            ' and overwrites the caller's list itself.
            length = x.Count
            'Select FFT or DFT algorithm to use based on data lenth
            'FFT is used for data length is power of 2 (done faster than DFT in this case)
            If ((length < 2) Or ((length And (length - 1)) <> 0)) Then
                'If the data length is not power of 2 then perform
                'DFT instead
                x = DFT(x)
            Else
                ' Reached only for powers of two of at least 2, so FFT1 returns 0 here.
                retVal = FFT1(x, 1)
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' Compute Inverse Discrete Fourier Transform for input X(w).
        ''' If length is power of 2 then FFT algorithm is used otherwise direct fourier synthesys is used
        ''' </summary>
        ''' <param name="X"></param>
        ''' <returns> 
        '''     0: Normal
        '''     1: Length of input sequence is not power of 2
        '''</returns>
        Public Shared Function IFFT(ByRef X As List(Of clsJALDATIXComplexNumberP)) As Integer
            Dim length, i As Integer

            length = X.Count
            IFFT = 0

            'Select FFT or DFT algorithm to use based on data lenth
            'FFT used for data length is power of 2 (done faster than DFT in this case)

            If ((length < 2) Or ((length And (length - 1)) <> 0)) Then
                'If the data length is not power of 2 then perform
                'DFT instead
                X = IDFT(X)
            Else
                IFFT = FFT1(X, -1)

                'Finaly normalize data
                If (IFFT = 0) Then
                    For i = 0 To length - 1
                        ' The 1/N scaling is applied here only after FFT1 succeeds, because the
                        ' DFT path already scales inside IDFT.
                        X.Item(i) = X.Item(i) / length
                    Next
                End If
            End If
        End Function
    End Class
End Namespace
