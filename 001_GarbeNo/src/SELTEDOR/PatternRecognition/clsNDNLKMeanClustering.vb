Option Infer Off
Option Explicit On
Option Strict On

Imports GarbeNo.SELTEDOR.LinearAlgebra
Imports GarbeNo.SELTEDOR.DimensionReduction

Namespace SELTEDOR.PatternRecognition

''' <summary>
''' Provides <b>K-Mean Clustering</b> approach for quantization (clustering) of the input <b>n</b>-dimensional samples
''' into <b>k&lt;n</b> centroids.
''' </summary>
''' <remarks>
''' <para>The purpose of the <b>K-Mean Clustering</b> is to minimize the sum of L2 distances between each n-dimensional
''' sample and a closest member of a set of k centroid within a <see cref="clsJALDATIXMatrix">matrix</see> of n x k samples.</para>
''' </remarks>
Friend Class clsNDNLKMeanClustering
#Region "ATTRIBUTES"
    ''' <summary>
    ''' Number of input samples (m).
    ''' </summary>
    Private m_NumberOfSamples As Int32

    ''' <summary>
    ''' Number of inputs per sample (n).
    ''' </summary>
    Private m_NumberOfInputs As Int32

    ''' <summary>
    ''' The set of input samples (matrix size of <see cref="m_NumberOfInputs"/> x <see cref="m_NumberOfSamples"/>).
    ''' </summary>
    Private m_Samples As Double()

    ''' <summary>
    ''' The number of centroids (k).
    ''' </summary>
    Private m_NumberOfCentroids As Int32

    ''' <summary>
    ''' The set of centroids (matrix size of <see cref="m_NumberOfInputs"/> x <see cref="m_NumberOfCentroids"/>)
    ''' </summary>
    Private m_Centroids As Double()
#End Region 'ATTRIBUTES

#Region "PUBLIC METHODS"
    ''' <overloads>Initialization</overloads>
    ''' <summary>
    ''' Creates a <see cref="clsNDNLKMeanClustering">KMean Clustering</see> object and initializes the objects.
    ''' </summary>
    ''' <param name="samples">Set of input samples to be clustered.</param>
    ''' <param name="nSamples">Number of input samples (m).</param>
    ''' <param name="nInputs">Number of inputs per sample (n).</param>
    ''' <param name="nCentroids">The number of centroids (k) to which the input <paramref name="samples"/> will be clustered.</param>
    Public Sub New(ByRef samples As Double(), _
                   ByVal nSamples As Int32, _
                   ByVal nInputs As Int32, _
                   ByVal nCentroids As Int32)

        Dim i As Int32
        m_NumberOfSamples = nSamples
        m_NumberOfInputs = nInputs
        m_NumberOfCentroids = nCentroids

        ' Set the input samples
        m_Samples = New Double(m_NumberOfSamples * m_NumberOfInputs - 1) {}
        ' copy sample vectors
        clsJALDATIXUtility.CopyVector(m_Samples, samples, m_NumberOfSamples * m_NumberOfInputs, 0, 0)

        ' Set the initial centroids
        m_Centroids = New Double(m_NumberOfCentroids * m_NumberOfInputs - 1) {}
        ' initiate centroid with 0
        For i = 0 To (m_NumberOfCentroids * m_NumberOfInputs - 1)
            m_Centroids(i) = 0.0
        Next i
    End Sub 'DO NOT FORGET to Dispose this object using Dispose method


    ''' <summary>
    ''' Releases memory used by the <see cref="clsNDNLKMeanClustering">K-Mean Clustering</see> object.
    ''' </summary>
    Public Sub Dispose()
        If (Not m_Samples Is Nothing) Then
            ' clear the matrix
            m_Samples = Nothing
        End If

        If (Not m_Centroids Is Nothing) Then
            ' clear the matrix 
            m_Centroids = Nothing
        End If

    End Sub 'Dispose()


    ''' <overloads>Properties</overloads>
    ''' <summary>
    ''' Returns the <see cref="m_NumberOfSamples">number of samples</see> in the input dataset.
    ''' </summary>
    Public Function NumberOfSamples() As Int32
        Return m_NumberOfSamples
    End Function


    ''' <summary>
    ''' Returns the <see cref="m_NumberOfInputs">number of inputs per sample</see> in the input dataset.
    ''' </summary>
    Public Function NumberOfInputs() As Int32
        Return m_NumberOfInputs
    End Function

    ''' <summary>
    ''' Returns <see cref="m_NumberOfCentroids">k</see> i.e. number of centroids to cluster the input samples.
    ''' </summary>
    Public Function NumberOfCentroids() As Int32
        Return m_NumberOfCentroids

    End Function

    ''' <summary>
    ''' Returns the <see cref="clsJALDATIXMatrix">matrix</see> of recently computed centroids.
    ''' </summary>
    Public Function GetCentroids() As clsJALDATIXMatrix

        Dim centroids As clsJALDATIXMatrix = New clsJALDATIXMatrix(m_Centroids, NumberOfCentroids(), NumberOfInputs(), False, 0)
        Return centroids

    End Function


    ''' <overloads>Centroids.</overloads>
    ''' <summary>
    ''' Finds the nearest centroid from the input centroid matrix to the input point using l2 distance.
    ''' </summary>
    ''' <param name="centroids">Input set of centroids.</param>
    ''' <param name="point">Input point.</param>
    ''' <param name="numInputs">The number of dimensions of the set of <paramref name="centroids"/> and <paramref name="point"/> provided as inputs.</param>
    ''' <param name="numberOfCentroids">The number of centroids.</param>
    ''' <param name="nearestCentroid">The index of the nearest centroid.</param>
    ''' <param name="distance">The distance of the closest centroid to the <paramref name="point"/>.</param>
    ''' <param name="centroidsOffset">Starting index of the centroids.</param>
    ''' <param name="pointOffset">Starting index of the point.</param>
    Public Function L2NearestCentroid(ByRef centroids As Double(), _
                                      ByRef point As Double(), _
                                      ByVal numInputs As Int32, _
                                      ByVal numberOfCentroids As Int32, _
                                      ByRef nearestCentroid As Int32, _
                                      ByRef distance As Double, _
                                      Optional ByVal centroidsOffset As Int32 = 0, _
                                      Optional ByVal pointOffset As Int32 = 0 _
                                      ) As Boolean
        Dim k As Int32 = 0
        Dim IsIdenticalToCluster As Boolean = False

        ' Centroid 0 is the starting best. Centroid k starts at k * numInputs + centroidsOffset.
        Dim d As Double = clsJALDATIXUtility.L2Distance(centroids, point, numInputs, centroidsOffset, pointOffset)
        nearestCentroid = 0


        ' numberOfCentroids must be at least 1. With exactly 1, the loop is skipped and centroid 0
        ' is returned.
        For k = 1 To (numberOfCentroids - 1)
            ' distance is used as scratch here and receives the minimum only after the loop.
            distance = clsJALDATIXUtility.L2Distance(centroids, point, numInputs, (k * numInputs + centroidsOffset), pointOffset)
            ' With <=, ties go to the higher centroid index.
            If (distance <= d) Then
                d = distance
                nearestCentroid = k
            End If
        Next k

        distance = d

        ' True only for an exact zero distance, meaning the point duplicates a centroid.
        If (distance = 0.0) Then
            IsIdenticalToCluster = True
        Else
            IsIdenticalToCluster = False
        End If

        Return IsIdenticalToCluster

    End Function


    ''' <overloads>Centroids.</overloads>
    ''' <summary>
    ''' Initialize the centroid matrix using first k data points or by random selection in the original dataset.
    ''' </summary>
    ''' <param name="centroid">The set of centroids (matrix size of <see cref="m_NumberOfInputs"/> x <see cref="m_NumberOfCentroids"/>) where 
    ''' the initialized centroids will be copied.</param>
    ''' <param name="k">The number of centroids. It should match with <see cref="m_NumberOfCentroids"/> that is passed at the 
    ''' constructor.</param>
    ''' <param name="randomized">If true, picks the samples randomly. The default value is <c>True</c>.</param>
    ''' <remarks>
    ''' <para>On the first iteration, the initial centroids are chosen from the original dataset <b>X</b> that is made 
    ''' up of <see cref="m_NumberOfSamples">NoVectors</see> as row vectors by randomly picking them in the 
    ''' row wise manner of the dataset.</para>
    ''' </remarks>
    Public Function InitializeCentroids(ByRef centroid As Double(), _
                                        ByVal k As Int32, _
                               Optional ByVal randomized As Boolean = True _
                               ) As ProjectionRC

        Dim i As Int32
        Dim ResultCode As ProjectionRC = ProjectionRC.Success

        ' initialize centroids with the first k samples of the dataset
        Try
            i = 0
            Dim NoInputs As Int32 = NumberOfInputs()
            Dim NoVectors As Int32 = NumberOfSamples()
            Dim NoCentroids As Int32 = NumberOfCentroids()

            ' The list of sample indices is shuffled, not the samples themselves.
            Dim VectorNumbers As System.Collections.Generic.List(Of Int32) = New System.Collections.Generic.List(Of Int32)
            For i = 0 To NoVectors - 1
                VectorNumbers.Add(i)
            Next

            ' randomize the vector numbers if it is chosen to 
            If randomized Then clsJALDATIXUtility.Shuffle(VectorNumbers)

            ' Counts the centroids filled so far. It starts at 1 because centroid 0 is copied
            ' next.
            Dim KNum As Int32 = 1
            Dim Vn As Int32 = 0
            Dim IsIdenticalToCluster As Boolean = False

            ' Centroid 0 is the sample at list position 0. The loop then starts
            ' at list position 1.
            ResultCode = clsJALDATIXUtility.CopyVector(centroid, m_Samples, NoInputs, 0, VectorNumbers(0) * NoInputs)

            If ResultCode = ProjectionRC.Success AndAlso KNum < k Then
                Dim minDist As Double = Double.MaxValue
                For i = 1 To NoVectors - 1
                    ' A candidate is compared only with the KNum centroids filled so far. A sample
                    ' exactly equal to one of them is skipped, so duplicates never become two
                    ' centroids.
                    IsIdenticalToCluster = L2NearestCentroid(centroid, m_Samples, NoInputs, KNum, Vn, minDist, 0, _
                                                             VectorNumbers(i) * NoInputs)
                    ' Kth row
                    If (Not IsIdenticalToCluster) Then
                        ' copy a vector from the dataset to the Kth row of the centroids
                        ResultCode = (clsJALDATIXUtility.CopyVector(centroid, m_Samples, NoInputs, KNum * NoInputs, VectorNumbers(i) * NoInputs))
                        KNum += 1
                    End If

                    ' Stops once k centroids are filled or a copy fails. With fewer than k
                    ' distinct samples, the remaining centroid slots keep whatever centroid held.
                    If (KNum >= k OrElse ResultCode <> ProjectionRC.Success) Then Exit For
                Next i
            End If

        Catch ex As Exception
            ' Failures are reported through the result code instead of being rethrown.
            ResultCode = ProjectionRC.Exception
        End Try

        Return (ResultCode)
    End Function
#End Region 'PUBLIC METHODS

End Class 'CLASS KMeanClustering

End Namespace
