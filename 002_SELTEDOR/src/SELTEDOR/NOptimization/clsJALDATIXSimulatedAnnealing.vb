Imports SELTEDOR.PatternRecognition
Imports SELTEDOR.DimensionReduction
Imports SELTEDOR.Random

Namespace SELTEDOR.NOptimization

''' <summary>
''' Every move is clamped to [LowerBound, UpperBound]. Distribution is read only for parameters that
''' are neither INTEGER nor BOOLEAN.
''' </summary>
Public Class ParamDef
    Public UpperBound As Double
    Public LowerBound As Double
    Public Initial As Double
    Public Type As Datatype
    Public Distribution As DeviationType
End Class

''' <summary>
''' One record per annealing iteration, keyed by iteration number in m_Statistics.
''' </summary>
Public Class SAStatus
    'Iteration
    Public Iteration As Integer
    Public Temperature As Double
    Public UphillAcceptance As Double
    Public TotalAcceptance As Double
    Public OptimalSolution As New clsJALDATIXVector
    Public OptValue As Double
End Class

''' <summary>
''' Simulated annealing over the parameters in m_ParamDef, minimizing the energy returned by the
''' scaling object and using Metropolis acceptance with exponential cooling.
''' </summary>
Friend Class clsJALDATIXSimulatedAnnealing

#Region "SA CONSTANTS"

    ''' <summary>
    ''' Fraction of MaxIterations * NumberOfMovesPerTemperature spent on estimating the initial
    ''' temperature: 100 iterations of 50 moves give 500 trial moves.
    ''' </summary>
    Private Const PERCENT_MAXITERATIONS_INITIALTEMP As Double = 0.1

#End Region

#Region "algorithm fields"

    'Algorithm 
    Private m_Statistics As New SortedDictionary(Of Integer, SAStatus)


    'Parameters
    Private m_ParamDef() As ParamDef = Nothing
    Private m_OptimalSolution As clsJALDATIXVector = Nothing

    Private m_OptimalValue As Double = 0.0
    Private m_CoolingCoeff As Double = 0.95
    Private m_MovesPerTemp As Double = 0.0
    Private m_Iter As Integer = 0
    Private m_MaxIterations As Double = 0

    Private m_InitialTemperature As Double = -1
    Private m_rnd As New clsJALDATIXRandom(0)

    'Termination criterion
    Private m_MinTemp As Double = 0
    Private m_MaxIterationsWithoutImprovement As Double = 100
    Private m_TerminationType As TerminationType = NOptimization.TerminationType.NONE

#End Region

    'Cooling schedule functions
    'Exponential cooling (output temperature)
    Private Function ExpCoolingTemp(ByVal k As Integer) As Double
        ' T_k = max(MinTemp, c^k * T0); T0 = 10 with c = 0.95 gives about 5.99 at k = 10.
        Return Math.Max(m_MinTemp, (m_CoolingCoeff ^ k) * m_InitialTemperature)
    End Function

    'The actual termination criteria:

    Private Function Terminate() As Boolean
        'Termination condition 1: max iterations reached
        If (m_Iter >= m_MaxIterations) Then Return True

        'Termination condition 2: MinTemp reached
        If (TerminationType And NOptimization.TerminationType.MINTEMP) <> 0 Then
            ' Statistics(m_Iter) must already be stored; Anneal stores it before calling this.
            If Statistics(m_Iter).Temperature <= MinTemp Then Return True
        End If

        'Termination condition 3: strictly downhill
        'Slides 18.2.11
        If (TerminationType And NOptimization.TerminationType.STRICTDOWNHILL) <> 0 Then
            Dim avg As Double
            Dim j As Integer = 0
            Dim stdDev As Double
            Dim maxIterationsWithoutImprovement_ As Integer = 0
            Dim UphillAcceptance As Integer = 0
            Dim TotalAcceptance As Integer

            TotalAcceptance = 0
            avg = 0
            stdDev = 0

            'We iterate within the interval m_Iter-epochsToEvaluate, ..., m_Iter
            'and calculate the average of the evaluation function as we calculated
            'in the minimum length of markov chains theorem...
            If (m_Iter > MaxIterationsWithoutImprovement) Then
                maxIterationsWithoutImprovement_ = CInt(MaxIterationsWithoutImprovement)
                For j = m_Iter - maxIterationsWithoutImprovement_ + 1 To m_Iter
                    avg += Statistics(j).OptValue
                    UphillAcceptance = CInt(UphillAcceptance + Statistics(j).UphillAcceptance)
                    TotalAcceptance = CInt(TotalAcceptance + Statistics(j).TotalAcceptance)
                Next j
                'The average value is calculated: the initial sum divided by the number of iterations
                avg /= maxIterationsWithoutImprovement_
                For j = m_Iter - maxIterationsWithoutImprovement_ + 1 To m_Iter
                    ' This is a sum of absolute deviations, compared only with zero, so the test
                    ' passes only when every energy in the window is identical.
                    stdDev += Math.Abs(Statistics(j).OptValue - Statistics(m_Iter - maxIterationsWithoutImprovement_ + 1).OptValue)
                Next j
                If stdDev <= Double.Epsilon Then
                    ' With a window of 100 and 50 moves per temperature, 5000 acceptances are
                    ' needed, which is every move; equal-energy moves count as downhill.
                    If UphillAcceptance = 0 AndAlso TotalAcceptance >= maxIterationsWithoutImprovement_ * NumberOfMovesPerTemperature Then Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns 1 for a downhill or equal move, 0 for an accepted uphill move and -1 for a
    ''' rejection. deltaE = 1 at temp 2 is accepted with probability exp(-0.5), about 0.61.
    ''' </summary>
    Private Function Accept(ByVal deltaE As Double, ByVal temp As Double) As Integer
        Dim prob As Double
        Dim r As Double

        If deltaE <= 0.0 Then
            Return 1
        End If
        prob = Math.Exp(-deltaE / temp)
        r = m_rnd.NextDouble(0.0, 1.0)
        If prob >= r Then
            Return 0
        Else
            Return -1
        End If

    End Function

#Region "---------------------------------- PUBLIC ----------------------------------"

    Public Sub New()

    End Sub

    Public Sub Dispose()
        If m_ParamDef IsNot Nothing Then m_ParamDef = Nothing
        If m_OptimalSolution IsNot Nothing Then m_OptimalSolution.Dispose()

        If m_rnd IsNot Nothing Then m_rnd.Dispose()
    End Sub


    'Set the number of parameters of the SA protocol.
    Public Sub AddParameters(ByVal nParams As Integer)
        Dim i As Integer

        'If the parameter definitions exist, we must clean them
        If m_ParamDef IsNot Nothing Then
            For i = 0 To m_ParamDef.Count - 1
                m_ParamDef(i) = Nothing
            Next i
            m_ParamDef = Nothing
        End If

        m_ParamDef = New ParamDef(nParams - 1) {}
        'Initialize the parameter definitions:
        For i = 0 To nParams - 1
            'Each definition needs to be reinstanced and filled
            m_ParamDef(i) = New ParamDef()
        Next i
    End Sub

    ''' <summary>
    ''' Returns Nothing when no definitions exist or i is not below their count.
    ''' </summary>
    Public Function Parameters(ByVal i As Integer) As ParamDef
        If (m_ParamDef IsNot Nothing) AndAlso (i < m_ParamDef.Count) Then
            Return m_ParamDef(i)
        Else
            Return Nothing
        End If
    End Function

    Public Property MaxIterations As Double
        Set(ByVal maxIters As Double)
            m_MaxIterations = maxIters
        End Set
        Get
            Return m_MaxIterations
        End Get
    End Property

    'This function is used to obtain a temperature as explained in the section 18.2.2
    'Staying with 80% initial acceptance has been proven to be very efficient, no need
    'to perform several MDS per cycle.
    Public Function GetEstimatedInitialTemperature(ByVal mds As clsJALDATIXMultiDimScaling, ByVal initial As clsJALDATIXVector, ByVal acceptance As Double, ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As Double
        Dim i, maxi As Integer
        Dim cont As Integer = 0
        Dim rm As New clsJALDATIXVector()
        Dim avgEnergy As Double = 0.0
        Dim newE As Double = 0.0
        Dim objNew As clsJALDATIXVector

        Dim objEnergy As Double

        'Calculate MAXITERATIONS * 10% moves, to avoid
        'loading too much the process
        objEnergy = mds.Energy(initial, threadController)
        objNew = New clsJALDATIXVector(initial)

        maxi = CInt(MaxIterations * PERCENT_MAXITERATIONS_INITIALTEMP * m_MovesPerTemp)
        For i = 0 To maxi - 1
            If threadController.StopRequested(False) Then Exit For

            ' Each trial starts from initial, not from the previous trial; temp 1.0 sets the
            ' Cauchy scale to 1.
            RandomMove(initial, objNew, 1.0)
            newE = mds.Energy(objNew, threadController)
            'This accounts for minimization, much
            'more unlikely to find opportunities in other cases...
            If (newE > objEnergy) Then
                avgEnergy += newE - objEnergy
                cont += 1
            End If

            progressDelegate(i / maxi / 2)
        Next i
        If cont > 0 Then avgEnergy /= cont

        'The uphill energy differences are averaged and the initial temperature
        'is solved so that the probability of acceptance equals the requested acceptance.
        m_InitialTemperature = -avgEnergy / Math.Log(acceptance)
        Return m_InitialTemperature
    End Function

#Region "algorithm-based generic parameters and statistics"

    Public Property InitialTemperature As Double
        Set(ByVal temp As Double)
            m_InitialTemperature = temp
        End Set
        Get
            Return m_InitialTemperature
        End Get
    End Property

    Public Property CoolingCoefficient As Double
        Set(ByVal coeff As Double)
            m_CoolingCoeff = coeff
        End Set
        Get
            Return m_CoolingCoeff
        End Get
    End Property

    Public Property NumberOfMovesPerTemperature As Double
        Set(ByVal arrivalRate As Double)
            m_MovesPerTemp = arrivalRate
        End Set
        Get
            Return m_MovesPerTemp
        End Get
    End Property

    Public Property MinTemp As Double
        Set(ByVal minTemp_ As Double)
            m_MinTemp = minTemp_
        End Set
        Get
            Return m_MinTemp
        End Get
    End Property

    Public Property MaxIterationsWithoutImprovement As Double
        Set(ByVal value As Double)
            m_MaxIterationsWithoutImprovement = value
        End Set
        Get
            Return m_MaxIterationsWithoutImprovement
        End Get
    End Property


    Public Property TerminationType As TerminationType
        Set(ByVal termination As TerminationType)
            m_TerminationType = termination
        End Set
        Get
            Return m_TerminationType
        End Get
    End Property

    Public Function Statistics(ByVal i As Integer) As SAStatus
        Return m_Statistics(i)
    End Function

#End Region

    'This method generates random moves. By choosing temp = -1, the temperature
    'is obtained from an exponential cooling schedule
    Public Function RandomMove(ByVal mu As clsJALDATIXVector, ByRef rm As clsJALDATIXVector, Optional ByVal temp As Double = -1.0) As ProjectionRC
        Dim res As ProjectionRC = ProjectionRC.Success
        Dim i As Integer = 0
        Dim lowerBound As Double = 0.0
        Dim upperBound As Double = 0.0
        Dim deviation As Double

        Dim nparams As Integer = m_ParamDef.Count 'number of parameters

        If (mu.Length() <> rm.Length()) OrElse (rm.Length() <> nparams) Then
            Return ProjectionRC.Exception
        End If

        'The temperature will decrease at each iteration taking the algorithm closer to a deterministic
        'state.
        If (temp < 0) Then temp = ExpCoolingTemp(m_Iter)

        'Obtain the vector of differences, then add it to the maximum likelihood vector:
        lowerBound = 0.0
        upperBound = 0.0

        If rm.Length() <> nparams Then rm.Resize(nparams, True)
        Dim dRm As clsJALDATIXVector = New clsJALDATIXVector(rm)

        For i = 0 To nparams - 1
            lowerBound = Parameters(i).LowerBound
            upperBound = Parameters(i).UpperBound
            If (Parameters(i).Type = Datatype.INTEGER) Then
                ' A new value is drawn from the bounds, upper bound included, and the step is its
                ' distance from mu; the sum is still clamped below.
                dRm(i) = m_rnd.NextInt(CInt(lowerBound), CInt(upperBound) + 1) - mu(i)
            ElseIf Parameters(i).Type = Datatype.BOOLEAN Then
                ' CInt(True) is -1 in Visual Basic, so it is negated to give a new value of 0 or 1.
                dRm(i) = -CInt(m_rnd.NextBool()) - mu(i)
            Else
                'We generate random moves for all other types of variables
                If Not Parameters(i).Distribution = DeviationType.CAUCHY Then
                    dRm(i) = m_rnd.NextDouble(lowerBound, upperBound) - mu(i)
                Else
                    'Usually deviation == temp as specified
                    'in Van Laarhoven & Aarts 1997
                    'Check that s==1.0 at 18.1.45
                    deviation = temp
                    ' The Cauchy step is centred at 0 with scale temp, so steps narrow as the
                    ' temperature falls.
                    dRm(i) = m_rnd.NextDoubleCauchy(0, deviation)
                End If
            End If
        Next i

        ' rm is ByRef, so the caller's variable is rebound to the result of the sum.
        rm = mu + dRm
        'Truncate vector
        For i = 0 To nparams - 1
            If (rm(i) < Parameters(i).LowerBound) Then
                rm(i) = Parameters(i).LowerBound
            ElseIf (rm(i) > Parameters(i).UpperBound) Then
                rm(i) = Parameters(i).UpperBound
            End If
        Next i

        Return res
    End Function

    Public Sub RandomSeed(ByVal s As Integer)
        m_rnd.Seed(s)
    End Sub

    ''' <summary>
    ''' m_Iter and m_Statistics are not reset, so a second call continues numbering from the
    ''' previous last iteration.
    ''' </summary>
    Public Function Anneal(ByVal mds As clsJALDATIXMultiDimScaling, ByVal initialSolution As clsJALDATIXVector, ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As ProjectionRC
        Dim i, accepted As Integer
        Dim res As ProjectionRC = ProjectionRC.Success
        Dim newE, E As Double
        Dim deltaE As Double = 0.0
        Dim newModel, model As clsJALDATIXVector
        Dim initialTemp As Double
        Dim T As Double

        Dim newStatus As SAStatus

        Dim uphillAcceptance, totalAcceptance As Integer

        uphillAcceptance = 0
        totalAcceptance = 0

        model = New clsJALDATIXVector(initialSolution)
        newModel = New clsJALDATIXVector(initialSolution)

        E = mds.Energy(initialSolution, threadController)
        newE = E

        'We obtain an initial temperature by the acceptance ratio for a certain
        'initial ratio (usually higher than 50%).
        m_InitialTemperature = GetEstimatedInitialTemperature(mds, initialSolution, 0.8, threadController, progressDelegate)
        'Then the initial temperature is set:
        initialTemp = m_InitialTemperature
        T = initialTemp

        'The first value is used in order to have initial properties:
        newStatus = New SAStatus()
        newStatus.OptimalSolution.CopyFrom(model, 0)
        newStatus.UphillAcceptance = 0
        newStatus.TotalAcceptance = 0
        newStatus.OptValue = E
        ' -1 marks the starting record, which holds the initial energy and no temperature.
        newStatus.Temperature = -1

        'Add the new status:
        m_Statistics(m_Iter) = newStatus

        'Start of the optimization:
        Do
            m_Iter = m_Iter + 1
            uphillAcceptance = 0
            totalAcceptance = 0

            ' The only real requirement of the SA method is that the described Markov chains are
            ' long enough to approach the equilibrium state. It is rigorously shown that, when choosing
            ' an exponential cooling scheme, every Markov chain with length L < Infinite and
            ' temperature strictly greater than 0 converges to some 'locally optimal' state

            'M markov chains of length L
            For i = 0 To NumberOfMovesPerTemperature - 1
                If Not threadController.StopRequested(False) Then
                    'Generate a random move
                    Call RandomMove(model, newModel, T)
                    'Store its energy
                    newE = mds.Energy(newModel, threadController)
                    'Calculate the deltaEnergy:
                    deltaE = newE - E

                    'If the random move is accepted, then newModel becomes the current model
                    accepted = Accept(deltaE, T)
                    ' Both downhill moves (1) and accepted uphill moves (0) replace the current
                    ' model.
                    If accepted >= 0 Then 'ACCEPTANCE
                        model.CopyFrom(newModel, 0)
                        E = newE
                        totalAcceptance += 1
                        If (accepted = 0) Then uphillAcceptance += 1
                    End If
                Else
                    res = ProjectionRC.ThreadStopped
                    Exit For
                End If

            Next i


            'The values are stored for the evaluation of the termination criterion:
            newStatus = New SAStatus()
            newStatus.UphillAcceptance = uphillAcceptance
            newStatus.TotalAcceptance = totalAcceptance

            newStatus.OptimalSolution.CopyFrom(model, 0)
            newStatus.OptValue = E
            newStatus.Temperature = T

            ' Stored before Terminate reads it. After a stop request, the partial count of moves
            ' is stored as well.
            m_Statistics(m_Iter) = newStatus

            ' Iteration 1 runs at the estimated T0, and iteration k + 1 runs at c^k * T0 floored
            ' at MinTemp.
            T = ExpCoolingTemp(m_Iter)
            progressDelegate(0.5 + m_Iter / m_MaxIterations / 2)
        Loop While Not Terminate() AndAlso res = ProjectionRC.Success

        Return res
    End Function

#End Region

End Class
End Namespace
