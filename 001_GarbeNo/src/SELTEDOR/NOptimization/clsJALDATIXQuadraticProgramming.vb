Option Strict On
Option Explicit On
Imports System.Math
Imports GarbeNo.SELTEDOR.DimensionReduction

Namespace SELTEDOR.NOptimization
''' <summary>
''' Mehrotra predictor-corrector interior-point method. It minimises ½xᵀQx + cᵀx subject to Ax = b
''' and Cx - s = d with s ≥ 0. y holds the equality multipliers and z the inequality multipliers.
''' </summary>
Public Class clsJALDATIXQuadraticProgramming
    'quadratic programming model
    '           1  T        T
    'find    min = x G x  + g  x
    '           2               
    'st              T
    '           A x = b
    '             T
    '           C x - s = d
    '           s >= 0
    ' here G is the identity matrix, A is a n x 1 matrix and 
    ' C is a m x 1 matrix

    Private m_Q As New clsJALDATIXMatrix
    Private m_vectorc As New clsJALDATIXVector
    Private m_A As New clsJALDATIXMatrix
    Private m_b As New clsJALDATIXVector
    Private m_matrixC As New clsJALDATIXMatrix
    Private m_d As New clsJALDATIXVector

    Private m_x As New clsJALDATIXVector
    Private m_y As New clsJALDATIXVector
    Private m_z As New clsJALDATIXVector
    Private m_s As New clsJALDATIXVector

    Private m_delta_x As New clsJALDATIXVector
    Private m_delta_y As New clsJALDATIXVector
    Private m_delta_z As New clsJALDATIXVector
    Private m_delta_s As New clsJALDATIXVector

    Private m_max_iterations As Integer
    Private m_tol_mu As Double
    Private m_tol_r As Double
    Private m_rmax As Double
    Private m_rmax0 As Double
    Private m_dmax As Double

    Private m_si As New List(Of Double)
    Private m_mu As New List(Of Double)
    Private m_alphaMin As Double

    ''' <summary>
    ''' Sizes follow the data: x has Q.Rows entries, y has A.Rows, and z and s have C.Rows. z and s
    ''' start positive because Zinv and Sinv divide by them.
    ''' </summary>
    Public Sub New(ByVal Q As clsJALDATIXMatrix, ByVal vectorc As clsJALDATIXVector, _
                   ByVal A As clsJALDATIXMatrix, ByVal b As clsJALDATIXVector, _
                   ByVal matrixC As clsJALDATIXMatrix, ByVal d As clsJALDATIXVector)
        Dim nm1 As Integer
        Dim nm As Integer
        m_Q = New clsJALDATIXMatrix(Q)
        m_vectorc = New clsJALDATIXVector(vectorc)
        m_A = New clsJALDATIXMatrix(A)
        m_b = New clsJALDATIXVector(b)
        m_matrixC = New clsJALDATIXMatrix(matrixC)
        m_d = New clsJALDATIXVector(d)

        nm = m_matrixC.Rows
        nm1 = m_A.Rows
        Dim nvar As Integer = m_Q.Rows()

        'create the initial tolerances
        m_tol_mu = 0.00000001
        m_tol_r = 0.00000001
        m_alphaMin = 0.00000001
        m_max_iterations = 100

        m_x.Resize(nvar, False)
        m_x.Assign(0.0#)
        m_z.Resize(nm, False)
        m_z.Assign(0.01)
        m_s.Resize(nm, False)
        m_s.Assign(0.01)
        m_y.Resize(nm1, False)
        m_y.Assign(0.0#)

        m_delta_x.Resize(nvar, False)
        m_delta_y.Resize(nm1, False)
        m_delta_z.Resize(nm, False)
        m_delta_s.Resize(nm, False)
    End Sub
    Public Sub Dispose()

    End Sub
    Public Sub Setb(ByVal b As clsJALDATIXVector)
        m_b.CopyFrom(b, 0)
    End Sub
    Public Sub SetMaxIterations(ByVal niters As Integer)
        m_max_iterations = niters
    End Sub
    Public Function GetMaxIterations() As Integer
        GetMaxIterations = m_max_iterations
    End Function
    ''' <summary>
    ''' MehrotraPredictorCorrector calls InitializeStartPoint, which overwrites every value set
    ''' here.
    ''' </summary>
    Public Sub SetStartPoint(ByVal initialx As clsJALDATIXVector, ByVal initialy As clsJALDATIXVector, _
                             ByVal initials As clsJALDATIXVector, ByVal initialz As clsJALDATIXVector)
        m_x.CopyFrom(initialx, 0)
        m_y.CopyFrom(initialy, 0)
        m_z.CopyFrom(initialz, 0)
        m_s.CopyFrom(initials, 0)
    End Sub
    Public Function OptimalSolution() As clsJALDATIXVector
        OptimalSolution = m_x
    End Function
    ''' <summary>
    ''' Appends one si and one mu entry per call, so the list length is the iteration count. ri is
    ''' the gap xᵀQx + cᵀx - bᵀy - dᵀz. rmax is the largest absolute residual, and dmax is the
    ''' largest absolute data entry used for scaling. With no inequality rows mu is 0/0.
    ''' </summary>
    Public Sub UpdateTerminationParameters()
        Dim mu As Double
        Dim nm As Integer = m_matrixC.Rows
        Dim ri As Double
        Dim rmax As Double = [Double].MinValue
        Dim dmax As Double
        Dim si As Double
        ri = m_x.DotProduct(m_Q * m_x) - m_b.DotProduct(m_y) + m_vectorc.DotProduct(m_x) - m_d.DotProduct(m_z)
        rmax = Max(rmax, Me.rQ().MaxAbs)
        rmax = Max(rmax, Me.rA().MaxAbs)
        rmax = Max(rmax, Me.rC().MaxAbs)
        m_rmax = rmax
        dmax = [Double].MinValue
        dmax = Max(dmax, m_Q.MaxAbs)
        dmax = Max(dmax, m_A.MaxAbs)
        dmax = Max(dmax, m_matrixC.MaxAbs)
        dmax = Max(dmax, m_vectorc.MaxAbs)
        dmax = Max(dmax, m_b.MaxAbs)
        dmax = Max(dmax, m_d.MaxAbs)
        m_dmax = dmax
        si = (rmax + Abs(ri)) / dmax
        m_si.Add(si)
        mu = m_s.DotProduct(m_z) / nm
        m_mu.Add(mu)
        ' The first residual is kept for the divergence test in Terminate.
        If (m_mu.Count = 1) Then
            m_rmax0 = m_rmax
        End If
    End Sub
    ''' <summary>
    ''' The order of the tests matters: convergence wins over every failure, and the iteration cap
    ''' is checked last.
    ''' </summary>
    Public Function Terminate() As TerminationReason
        Dim mu As Double
        Dim nBW As Integer = 30
        mu = m_mu(m_mu.Count - 1)
        Dim nCurrentSi As Integer
        Dim si As Double
        si = m_si(m_si.Count - 1)
        If ((mu <= m_tol_mu) And (m_rmax <= m_tol_r * m_dmax)) Then
            Return TerminationReason.SUCCESS
        End If
        Dim cMin As Double
        Dim cMin1 As Double = [Double].MaxValue
        cMin = [Double].MaxValue
        nCurrentSi = m_si.Count
        ' cMin1 is the smallest si before the last 30 iterations. It stays Double.MaxValue until
        ' there are more than 30 entries, so the stall test cannot fire earlier.
        For i2 As Integer = 0 To nCurrentSi - nBW - 1
            cMin1 = Min(cMin1, m_si(i2))
        Next
        cMin = cMin1
        For i2 As Integer = 0 To nCurrentSi - 1
            cMin = Min(cMin, m_si(i2))
        Next
        ' Infeasible when si is still above 1e-8 and has grown to 10^4 times the best value seen.
        If ((si > 10 ^ -8) And (si >= 10 ^ 4 * cMin)) Then
            Return TerminationReason.INFEASIBILITY
        End If
        ' Stalled when the last 30 iterations did not bring si below half of its earlier best.
        If (nCurrentSi >= 30 And cMin >= 0.5 * cMin1) Then
            Return TerminationReason.UNKNOWN
        End If
        ' Diverging when rmax/mu has grown 10^9 times past its first ratio while the residual is
        ' still above tolerance.
        If ((m_rmax > (m_tol_r * m_dmax)) And ((m_rmax / mu) >= ((10 ^ 9) * m_rmax0 / m_mu(0)))) Then
            Return TerminationReason.DIVERGE
        End If
        If (nCurrentSi >= m_max_iterations) Then
            Return TerminationReason.REACH_MAX_ITERS
        End If
        Return TerminationReason.UNSET
    End Function
    ''' <summary>
    ''' Always returns Success. z and s start at sqrt of the largest data magnitude, and one full
    ''' Newton step is taken. Both are then shifted by 1000 + 2·max(0, -z_i, -s_i), so every z_i +
    ''' s_i ends at least 2000. All-zero data gives z = s = 0 here, and Zinv then divides by zero.
    ''' </summary>
    Public Function InitializeStartPoint() As ProjectionRC
        Dim maxi As Double
        Dim max0 As Double
        Dim gama As Double
        Dim nm As Integer
        Dim i1 As Integer
        InitializeStartPoint = ProjectionRC.Success
        maxi = [Double].MinValue
        maxi = Max(m_Q.MaxAbs, maxi)
        maxi = Max(m_A.MaxAbs, maxi)
        maxi = Max(m_matrixC.MaxAbs, maxi)
        maxi = Max(m_vectorc.MaxAbs, maxi)
        maxi = Max(m_b.MaxAbs, maxi)
        maxi = Max(m_d.MaxAbs, maxi)

        m_x.Assign(0.0#)
        m_y.Assign(0.0#)
        m_z.Assign(Sqrt(maxi))
        m_s.Assign(Sqrt(maxi))
        Dim zdm As clsJALDATIXVector
        'x:=x+dx
        'y:=y+dy
        'z:=z+dz
        'S:=S+dS
        zdm = ZSe()
        SolveMainLinearSystem(zdm)
        m_x.CopyFrom(m_x + m_delta_x, 0)
        m_y.CopyFrom(m_y + m_delta_y, 0)
        m_z.CopyFrom(m_z + m_delta_z, 0)
        m_s.CopyFrom(m_s + m_delta_s, 0)
        nm = m_matrixC.Rows
        max0 = 0.0#
        For i1 = 0 To nm - 1
            If Max(-m_z(i1), -m_s(i1)) <= 0.0# Then
                gama = 0
            Else
                gama = Max(-m_z(i1), -m_s(i1))
            End If
            If max0 <= gama Then
                max0 = gama
            Else
                max0 = max0
            End If
        Next
        'S:=S+gama
        'z:=z+gama
        gama = 1000.0# + 2.0# * max0
        m_z.CopyFrom(m_z + gama, 0)
        m_s.CopyFrom(m_s + gama, 0)
    End Function
    ''' <summary>
    ''' The loop has no cap of its own. It stops only when Terminate returns something other than
    ''' UNSET, with m_max_iterations as the backstop.
    ''' </summary>
    Public Function MehrotraPredictorCorrector() As TerminationReason
        'solve the following equations
        '                 -(Q*x + vc - A^t*y -C^t*z) = r_Q
        '     A*x - b = r_A
        '     C*x - s - d = r_C
        '     Z*e*S = -ZeS  (*- for predictor step)
        'or
        '                 -(Q*x + vc - A^t*y -C^t*z) = r_Q
        '     A*x - b = r_A
        '     C*x - s - d = r_C
        '     Z*S+Z*d_S+d_Z*Se = -ZeS+sig*mu*e (*- for predictor-corrector step)

        Dim alfapri As Double
        Dim alfadual As Double
        Dim mu As Double
        Dim nm As Integer
        Dim ndw As TerminationReason = TerminationReason.UNSET
        Dim zdm As clsJALDATIXVector
        Dim muaff As Double
        Dim sig As Double
        Dim zds As clsJALDATIXVector
        'mehrotra predicor-corrector

        InitializeStartPoint()
        nm = m_matrixC.Rows

        While True
            'mu = Z*e^t*S/(n+m)
            mu = m_z.DotProduct(m_s) / nm
            'solve the following equations
            '                   -(Q*x + vc - A^t*y -C^t*z) = r_Q
            '                             A*x - b = r_A
            '                             C*x - s - d = r_C
            '                             Z*e*S + Z*d_S + d_Z*S*e +Z*S = -ZeS
            'call SolveMainLinearSystem(ZeS)
            'd_aff = (x_aff, y_aff, z_aff, s_aff)^t
            zdm = ZSe()
            ' Predictor: the right side z∘s gives the affine-scaling direction. alfapri and mu_aff
            ' below must be computed before the corrector solve overwrites m_delta_*. sig =
            ' (mu_aff/mu)^3, so a ratio of 0.5 gives 0.125.
            SolveMainLinearSystem(zdm)
            ' find alfa_aff to be the steplength that would be applied to the
            ' current iterate (x,y,Z,S) in direction d_aff, chopping if such
            ' steps would violate the nonnegativity of z and s.
            alfapri = Alpha()
            ' Set mu_aff = (Z+alfa_aff*d_Z)(S+alfa_aff*d_S)/(n+m)
            muaff = ((m_z + m_delta_z * alfapri).DotProduct(m_s + m_delta_s * alfapri)) / nm
            ' set the centering parameter
            sig = (muaff / mu) ^ 3
            ' Solve the following linear system for delta_w = (d_x, d_y, d_Z, d_S)
            ' using the factors of Jacobian(w) from Solve Step 1.
            ' -(Q + A^t*Y -C^t*Z) = r_Q
            '           A*x - b = r_A
            '           C*x - s - d = r_C
            '           Z*d_S + Z*d_S + d_Z*S*e + Z*S = -ZeS + sig*mu*e
            zds = zdm - (sig * mu) + (m_delta_z.DirectProduct(m_delta_s))
            ' zds was built from m_delta_z∘m_delta_s of the predictor step. This solve replaces
            ' those deltas with the corrector direction.
            SolveMainLinearSystem(zds)
            ' The same 0.9-scaled step is used for primal and dual, keeping z and s off the
            ' boundary.
            alfadual = 0.9 * Alpha()
            m_x.CopyFrom(m_x + m_delta_x * alfadual, 0)
            m_y.CopyFrom(m_y + m_delta_y * alfadual, 0)
            m_z.CopyFrom(m_z + m_delta_z * alfadual, 0)
            m_s.CopyFrom(m_s + m_delta_s * alfadual, 0)
            '  Set term stats, display information on iteration, store
            '  statistics in stats
            UpdateTerminationParameters()
            ndw = Terminate()
            If (ndw <> TerminationReason.UNSET) Then
                Exit While
            End If
        End While
        MehrotraPredictorCorrector = ndw
    End Function
    ''' <summary>
    ''' Ratio test: the largest step up to 1 with z + α·dz ≥ 0 and s + α·ds ≥ 0. z = 2 with dz = -4
    ''' limits α to 0.5. With no negative component the step is 1, and ratios below m_alphaMin are
    ''' raised to it.
    ''' </summary>
    Public Function Alpha() As Double
        Dim n As Integer
        Dim nc As Integer
        Dim alf As Double
        n = 0
        nc = m_z.Length

        alf = [Double].MaxValue
        For n = 0 To nc - 1
            If (m_delta_z(n) < 0.0#) Then
                alf = Min(alf, -m_z(n) / m_delta_z(n))
            End If
        Next
        For n = 0 To nc - 1
            If (m_delta_s(n) < 0.0#) Then
                alf = Min(alf, -m_s(n) / m_delta_s(n))
            End If
        Next
        If (alf < m_alphaMin) Then
            alf = m_alphaMin
        Else
            If (alf >= 1.0#) Then
                alf = 1.0#
            End If
        End If
        Alpha = alf
    End Function
    ''' <summary>
    ''' Dual residual Qx + c - Aᵀy - Cᵀz. It is zero at dual feasibility.
    ''' </summary>
    Public Function rQ() As clsJALDATIXVector
        Dim v As New clsJALDATIXVector

        v = m_Q * m_x + m_vectorc
        v.CopyFrom(v - m_A.Transpose * m_y - m_matrixC.Transpose * m_z, 0)
        rQ = v
    End Function
    Public Function rA() As clsJALDATIXVector
        Dim v As New clsJALDATIXVector

        v = m_A * m_x - m_b
        rA = v
    End Function
    Public Function rC() As clsJALDATIXVector
        Dim v As New clsJALDATIXVector
        v = m_matrixC * m_x - m_s - m_d
        rC = v
    End Function
    ''' <summary>
    ''' Elementwise z_i·s_i. Its sum divided by the row count is mu.
    ''' </summary>
    Public Function ZSe() As clsJALDATIXVector
        Dim v As New clsJALDATIXVector

        v.CopyFrom(m_z.DirectProduct(m_s), 0)
        ZSe = v
    End Function
    Public Function S() As clsJALDATIXMatrix
        S = VectorToDiagonalMatrix(m_s)
    End Function
    Public Function Z() As clsJALDATIXMatrix
        Z = VectorToDiagonalMatrix(m_z)
    End Function
    Public Function Zinv() As clsJALDATIXMatrix
        Zinv = InverseDiagonalMatrix(m_z)
    End Function
    Public Function Sinv() As clsJALDATIXMatrix
        Sinv = InverseDiagonalMatrix(m_s)
    End Function
    ''' <summary>
    ''' Builds a dense n×n matrix. A zero entry in mat gives an infinite diagonal value.
    ''' </summary>
    Public Function InverseDiagonalMatrix(ByVal mat As clsJALDATIXVector) As clsJALDATIXMatrix
        Dim i As Integer
        Dim n As Integer
        Dim retMat As clsJALDATIXMatrix
        n = mat.Length
        retMat = New clsJALDATIXMatrix(n, n, 0.0#)
        For i = 0 To n - 1
            retMat(i)(i) = 1.0# / mat(i)
        Next
        InverseDiagonalMatrix = retMat
    End Function
    Public Function VectorToDiagonalMatrix(ByVal mat As clsJALDATIXVector) As clsJALDATIXMatrix
        Dim i As Integer
        Dim n As Integer
        Dim retMat As clsJALDATIXMatrix
        n = mat.Length
        retMat = New clsJALDATIXMatrix(n, n, 0.0#)
        For i = 0 To n - 1
            retMat(i)(i) = mat(i)
        Next
        VectorToDiagonalMatrix = retMat
    End Function
    ''' <summary>
    ''' Fills m_delta_x, m_delta_z and m_delta_s, and m_delta_y when equality rows exist. rzs is the
    ''' complementarity right side.
    ''' </summary>
    Public Sub SolveMainLinearSystem(ByVal rzs As clsJALDATIXVector)
        Dim dQ As clsJALDATIXVector
        Dim dA As clsJALDATIXVector
        Dim dC As clsJALDATIXVector

        ' Solve the system:

        '  structured newton system in compressed form:
        '
        '  [H_G  A^t   C^t] [delta_x]   [-rQ]                 (1)
        '  [A    0     0  ]*[delta_y] = [-rA]
        '  [C    0   -Z^-1S] [delta_Z]   [-rC-Z^-1*rzs]
        '
        '  where
        '      H_G = linear combination of Hessians of objective and
        '             constraints
        '      rQ  = Q*x + c - A^t*y - C^t*z
        '      rA  = Ax - b
        '      rC  = C*x - s - d

        'call r_Q
        dQ = rQ()
        'call r_C
        dC = rC()
        'call r_A
        dA = rA()

        ' Only a 0×0 A counts as having no equality constraints. z is then eliminated, giving a
        ' system in x alone, and m_delta_y is left unchanged.
        If (Me.m_A.Cols = 0 And Me.m_A.Rows = 0) Then
            Me.m_delta_x.Assign(0.0#)
            Dim d1 As clsJALDATIXVector
            d1 = dQ + Me.m_matrixC.Transpose * Me.Sinv * (Me.Z * dC + rzs)
            Me.m_delta_x = (Me.m_Q + Me.m_matrixC.Transpose * Me.Z * Me.Sinv * Me.m_matrixC).OpXor(-1) * (d1 * -1.0#)
            Me.m_delta_z = (Me.Zinv * Me.S).OpXor(-1) * (dC * -1.0# - Zinv * rzs - Me.m_matrixC * Me.m_delta_x)
        Else
            Dim m As Integer
            Dim n As Integer
            Dim k As Integer

            ' Dense block system of size (variables + equalities + inequalities). The Aᵀ and Cᵀ
            ' blocks enter with a plus sign, so the y and z parts of the solution are negated when
            ' read back.
            m = Me.m_Q.Rows + Me.m_A.Rows + Me.m_matrixC.Rows
            n = Me.m_Q.Cols + Me.m_A.Rows + Me.m_matrixC.Rows

            Dim m1 As New clsJALDATIXMatrix(m, n, 0.0#)
            Dim vxy As New clsJALDATIXVector(m, 0.0#)
            Dim rv As New clsJALDATIXVector(m)
            m1.FillBlock(0, 0, New clsJALDATIXMatrix(Me.m_Q))
            m1.FillBlock(0, Me.m_Q.Cols, Me.m_A.Transpose)
            m1.FillBlock(0, Me.m_Q.Cols + Me.m_A.Rows, Me.m_matrixC.Transpose)
            m1.FillBlock(Me.m_Q.Rows, 0, New clsJALDATIXMatrix(Me.m_A))
            m1.FillBlock(Me.m_Q.Rows + Me.m_A.Rows, 0, New clsJALDATIXMatrix(Me.m_matrixC))
            m1.FillBlock(Me.m_Q.Rows + Me.m_A.Rows, Me.m_Q.Cols + Me.m_A.Rows, Me.Zinv * Me.S * -1.0#)
            rv.Copy(Me.rQ() * -1.0#, 0)
            rv.Copy(Me.rA() * -1.0#, Me.m_Q.Rows)
            rv.Copy(Me.rC() * -1.0# - Zinv * rzs, Me.m_Q.Rows + Me.m_A.Rows)

            vxy = m1.OpXor(-1) * rv
            k = 0
            For i As Integer = 0 To Me.m_Q.Rows - 1
                Me.m_delta_x.Item(k) = vxy.Item(k)
                k += 1
            Next
            For i As Integer = 0 To Me.m_A.Rows - 1
                Me.m_delta_y.Item(i) = -vxy.Item(k)
                k += 1
            Next
            For i As Integer = 0 To Me.m_matrixC.Rows - 1
                Me.m_delta_z.Item(i) = -vxy.Item(k)
                k += 1
            Next
        End If
        ' From the linearised Z·ds + S·dz = -rzs. It needs m_delta_z, so it must follow both
        ' branches.
        Me.m_delta_s = Zinv * (rzs * -1.0# - S * m_delta_z)
    End Sub
End Class
End Namespace
