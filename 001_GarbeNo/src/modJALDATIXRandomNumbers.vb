''' <summary>
''' The one random number sequence that every clsJALDATIXRandom draws from.
''' </summary>
Module modJALDATIXRandomNumbers
    Private m_Generator As New System.Random()
    Private ReadOnly m_Lock As New Object()

    Public Sub Seed(ByVal s As Integer)
        SyncLock m_Lock
            m_Generator = New System.Random(s)
        End SyncLock
    End Sub
    ''' <summary>
    ''' A number from 0 to RAND_MAX - 1.
    ''' </summary>
    Public Function NextNumber() As Integer
        SyncLock m_Lock
            Return m_Generator.Next()
        End SyncLock
    End Function
End Module
