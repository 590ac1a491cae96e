' Supports simulated annealing over a fixed set of bounded parameters. ParamDef holds each
' parameter's bounds, kind and draw distribution, and SAStatus holds one iteration's temperature,
' acceptance counts and best value. The annealer cools the temperature exponentially from
' InitialTemperature and judges moves with the Boltzmann rule. RandomMove proposes a neighbor of a
' point and clamps it into the bounds. Terminate reads SAStatus records from m_Statistics by
' iteration number. AddParameters must run before RandomMove, which sizes its work from
' m_ParamDef.
Option Strict Off
Option Explicit On

Imports GarbeNo.SELTEDOR.DimensionReduction, GarbeNo.SELTEDOR.Random

Namespace SELTEDOR.NOptimization

''' <summary>
''' Definition of one parameter: RandomMove reads LowerBound, UpperBound, Type and Distribution to
''' draw and clamp that coordinate.
''' </summary>
Public Class ParamDef

    Public UpperBound As Double
    Public LowerBound As Double
    Public Initial As Double
    Public Type As Datatype
    Public Distribution As DeviationType

    Public Sub New()
    End Sub

End Class

''' <summary>
''' Record for one iteration; Terminate reads Temperature, OptValue, UphillAcceptance and
''' TotalAcceptance from these records, keyed by iteration number.
''' </summary>
Public Class SAStatus

    Public Iteration As Integer
    Public Temperature As Double
    Public UphillAcceptance As Double
    Public TotalAcceptance As Double
    Public OptimalSolution As New clsJALDATIXVector
    Public OptValue As Double

    Public Sub New()
    End Sub

End Class

Friend Class clsJALDATIXSimulatedAnnealing

    Private Const PERCENT_MAXITERATIONS_INITIALTEMP As Double = 0.1#

    ''' <summary>
    ''' Keyed by iteration number; Statistics(i) indexes it directly, so looking up an iteration
    ''' with no record throws KeyNotFoundException.
    ''' </summary>
    Private m_Statistics As New SortedDictionary(Of Integer, SAStatus)
    Private m_ParamDef() As ParamDef
    Private m_OptimalSolution As clsJALDATIXVector
    Private m_OptimalValue As Double = 0.0#
    Private m_CoolingCoeff As Double
    Private m_MovesPerTemp As Double = 0.0#
    Private m_Iter As Integer = 0
    Private m_MaxIterations As Double = 0.0#
    Private m_InitialTemperature As Double
    Private m_rnd As clsJALDATIXRandom
    Private m_MinTemp As Double
    Private m_MaxIterationsWithoutImprovement As Double
    Private m_TerminationType As TerminationType

    Public Sub New()
        Me.m_CoolingCoeff = 0.95#
        Me.m_ParamDef = Nothing
        Me.m_InitialTemperature = -1.0#
        ' One generator serves both Accept and RandomMove; RandomSeed reseeds it.
        Me.m_rnd = New clsJALDATIXRandom(0)
        Me.m_MinTemp = 0.0#
        Me.m_MaxIterationsWithoutImprovement = 100.0#
        ' Tested as bit flags in Terminate; with NONE only the MaxIterations cap can stop the run.
        Me.m_TerminationType = TerminationType.NONE
        Me.m_OptimalSolution = Nothing

    End Sub

    Public Sub Dispose()

        If Not Me.m_ParamDef Is Nothing Then
            Me.m_ParamDef = Nothing
        End If

        If Not Me.m_OptimalSolution Is Nothing Then
            Me.m_OptimalSolution.Dispose()
        End If

        If Not Me.m_rnd Is Nothing Then
            Me.m_rnd.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Drops any earlier definitions and creates nParams fresh ParamDef objects with zero bounds,
    ''' so callers set each one through Parameters(i) afterwards; nParams of 0 gives an empty array.
    ''' </summary>
    Public Sub AddParameters(ByVal nParams As Integer)
        Dim i As Integer
        If Not Me.m_ParamDef Is Nothing Then
            For i = 0 To Me.m_ParamDef.Count - 1
                Me.m_ParamDef(i) = Nothing
            Next
            Me.m_ParamDef = Nothing
        End If
        ReDim Me.m_ParamDef(nParams - 1)
        For i = 0 To nParams - 1
            Me.m_ParamDef(i) = New ParamDef
        Next

    End Sub

    Public Function Parameters(ByVal i As Integer) As ParamDef
        ' Gives Nothing when no definitions exist or i is past the last one.
        If Not Me.m_ParamDef Is Nothing AndAlso i < Me.m_ParamDef.Count Then
            Return Me.m_ParamDef(i)
        Else
            Return Nothing
        End If
    End Function

    Public Property MaxIterations() As Double
        Get
            Return Me.m_MaxIterations
        End Get
        Set(ByVal value As Double)
            Me.m_MaxIterations = value
        End Set
    End Property

    Public Property InitialTemperature() As Double
        Get
            Return Me.m_InitialTemperature
        End Get
        Set(ByVal value As Double)
            Me.m_InitialTemperature = value
        End Set
    End Property

    Public Property CoolingCoefficient() As Double
        Get
            Return Me.m_CoolingCoeff
        End Get
        Set(ByVal value As Double)
            Me.m_CoolingCoeff = value
        End Set
    End Property

    Public Property NumberOfMovesPerTemperature() As Double
        Get
            Return Me.m_MovesPerTemp
        End Get
        Set(ByVal val As Double)
            Me.m_MovesPerTemp = val
        End Set
    End Property

    ''' <summary>
    ''' Temperature at step k is c^k times T0, floored at m_MinTemp; e.g. T0 = 100, c = 0.95, k = 10
    ''' gives about 59.87, and with MinTemp 60 the result is 60.
    ''' </summary>
    Private Function ExpCoolingTemp(ByVal k As Integer) As Double
        Return Math.Max(Me.m_MinTemp, Math.Pow(Me.m_CoolingCoeff, k) * Me.m_InitialTemperature)
    End Function

    Public Property MinTemp() As Double
        Get
            Return Me.m_MinTemp
        End Get
        Set(ByVal value As Double)
            Me.m_MinTemp = value
        End Set
    End Property

    Public Property MaxIterationsWithoutImprovement() As Double
        Get
            Return Me.m_MaxIterationsWithoutImprovement
        End Get
        Set(ByVal value As Double)
            Me.m_MaxIterationsWithoutImprovement = value
        End Set
    End Property

    Public Property TerminationType() As TerminationType
        Get
            Return Me.m_TerminationType
        End Get
        Set( _
            ByVal value As TerminationType)
            Me.m_TerminationType = value
        End Set
    End Property

    Public Function Statistics(ByVal i As Integer) As SAStatus
        Return Me.m_Statistics(i)
    End Function

    'Check if the optimization has terminated according to the type of termination defined by the client
    Private Function Terminate() As Boolean

        ' The iteration cap applies whatever TerminationType is set.
        If Me.m_Iter >= Me.m_MaxIterations Then
            Return True
        End If

        'Temp threshold
        If (Me.TerminationType And TerminationType.MINTEMP) <> 0 AndAlso Me.Statistics(Me.m_Iter).Temperature <= Me.MinTemp Then
            Return True
        End If

        'Stuck in greedy downhill without visiting uphill
        If (Me.TerminationType And TerminationType.STRICTDOWNHILL) Then
            ' The downhill test looks at a window of the last l = MaxIterationsWithoutImprovement
            ' iterations ending at m_Iter, e.g. m_Iter 150 and l 100 read iterations 51 to 150; it
            ' runs only once m_Iter exceeds l.
            Dim k As Integer = 0
            Dim l As Integer = 0
            Dim uphill As Integer = 0
            Dim total As Integer = 0
            Dim Favg As Double = 0.0#
            Dim Fvar As Double = 0.0#
            ' Double.Epsilon is the smallest positive Double, so Fvar <= eps amounts to Fvar being
            ' exactly zero.
            Dim eps As Double = Double.Epsilon
            If Me.m_Iter > Me.MaxIterationsWithoutImprovement Then
                l = Me.MaxIterationsWithoutImprovement
                For k = Me.m_Iter - l + 1 To Me.m_Iter
                    Favg += Me.Statistics(k).OptValue
                    uphill += Me.Statistics(k).UphillAcceptance
                    total += Me.Statistics(k).TotalAcceptance
                Next
                Favg = Favg / l
                For k = Me.m_Iter - l + 1 To Me.m_Iter
                    ' Fvar sums absolute gaps from the window's first OptValue, so it is zero only
                    ' when every OptValue in the window equals that first one.
                    Fvar += Math.Abs(Me.Statistics(k).OptValue - Me.Statistics(Me.m_Iter - l + 1).OptValue)
                Next
                ' Stops only when the best value did not change across the window, no uphill move
                ' was accepted, and accepted moves reach l times the moves per temperature.
                If Fvar <= eps AndAlso uphill = 0 AndAlso total >= l * Me.NumberOfMovesPerTemperature Then
                    Return True
                End If
            End If

        End If

        Return False

    End Function

    ' Boltzmann-Gibbs criterion
    '
    Private Function Accept(ByVal deltaE As Double, ByVal temp As Double) As Integer
        ' Returns 1 when the move does not raise the energy, 0 for an accepted uphill move and -1
        ' for a rejected one; e.g. deltaE = 2 at temp 1 gives exp(-2) ≈ 0.135, so the move is kept
        ' when the draw is at most 0.135.
        Dim T As Double
        Dim p0 As Double
        If deltaE <= 0.0# Then
            Accept = 1
        Else
            T = Math.Exp(-deltaE / temp)
            p0 = Me.m_rnd.NextDouble(0.0#, 1.0#)
            If T >= p0 Then
                Accept = 0
            Else
                Accept = -1
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a step per parameter, adds it to mu and clamps the sum into each parameter's bounds;
    ''' returns Exception without touching rm when mu, rm and the parameter count differ in length.
    ''' </summary>
    Public Function RandomMove(ByVal mu As clsJALDATIXVector, ByRef rm As clsJALDATIXVector, Optional ByVal temp As Double = -1.0#) As ProjectionRC
        Dim i As Integer
        Dim lb As Double
        Dim v2 As Double
        Dim totalParams As Integer

        RandomMove = ProjectionRC.Success

        i = 0
        totalParams = Me.m_ParamDef.Count

        If mu.Length <> rm.Length OrElse rm.Length <> totalParams Then
            Return ProjectionRC.Exception
        End If

        ' A negative temp means the cooling temperature of the current iteration is used; only the
        ' Cauchy draw uses temp.
        If temp < 0.0# Then
            temp = ExpCoolingTemp(Me.m_Iter)
        End If

        lb = 0.0#
        v2 = 0.0#

        Dim v1 As clsJALDATIXVector
        If rm.Length <> totalParams Then
            rm.Resize(totalParams, True)
        End If
        v1 = New clsJALDATIXVector(rm)

        For i = 0 To totalParams - 1
            lb = Me.Parameters(i).LowerBound
            v2 = Me.Parameters(i).UpperBound

            'Generate random point in the neighborhood
            If Me.Parameters(i).Type = Datatype.INTEGER Then 'Integer
                ' A new value is drawn from the bounds, upper bound included, and the step is its
                ' distance from mu; the sum is still clamped below.
                v1(i) = Me.m_rnd.NextInt(lb, v2 + 1) - mu(i)
            ElseIf Me.Parameters(i).Type = Datatype.BOOLEAN Then 'Boolean parameters
                ' CInt(True) is -1 in Visual Basic, so it is negated to give a new value of 0 or 1.
                v1(i) = -CInt(Me.m_rnd.NextBool()) - mu(i)
            Else
                If Me.Parameters(i).Distribution = DeviationType.CAUCHY Then 'Double + Cauchy distribution
                    ' The Cauchy step is centered at 0 with scale temp, so it is relative to mu
                    ' rather than drawn from the bounds, and higher temperatures give wider jumps.
                    v1(i) = Me.m_rnd.NextDoubleCauchy(0.0#, temp)
                Else 'Double + Uniform distribution
                    ' Subtracting mu makes mu plus the step equal the uniform draw, so the new
                    ' coordinate is independent of mu.
                    v1(i) = Me.m_rnd.NextDouble(lb, v2) - mu(i)
                End If
            End If

        Next

        ' The clamp below mainly catches Cauchy steps, which are unbounded; e.g. bounds [0, 10],
        ' mu 9 and step 3 give 12, which becomes 10.
        rm = mu + v1

        For i = 0 To totalParams - 1

            'Permissible region
            If rm(i) < Me.Parameters(i).LowerBound Then
                rm(i) = Me.Parameters(i).LowerBound
            ElseIf rm(i) > Me.Parameters(i).UpperBound Then
                rm(i) = Me.Parameters(i).UpperBound
            End If

        Next

    End Function

    ''' <summary>
    ''' Reseeding the shared generator changes the draws of both RandomMove and Accept.
    ''' </summary>
    Public Sub RandomSeed(ByVal s As Integer)
        Me.m_rnd.Seed(s)
    End Sub

End Class

End Namespace
