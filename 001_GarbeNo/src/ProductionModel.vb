''' <summary>
''' Wraps one loaded production definition so callers can load it from a file, list its input and
''' output column names, and run one row of inputs through it to get outputs. LoadDefinitionFile has
''' to succeed before the listing and run methods can return results. Each of those methods checks
''' that a definition is loaded and valid, and reports failure by returning Nothing or False. The
''' reason is kept in a shared message field that GetLastErrorMessage reads. The two column-group
''' settings pick which columns are listed and which are used when a row is run, and
''' ReleaseResources drops the definition until the next load.
''' </summary>
Public Class ProductionModel
    ''' <summary>
    ''' Input group filter, passed to NumberOfInputs, InputColumns and the run call; NumberOfOutputs
    ''' and OutputColumns also take it, so it can change the output list too.
    ''' </summary>
    Private m_InputColumnGroup As InputColumnGroupType = InputColumnGroupType.RequiredInputsOnly
    Private m_OutputColumnGroup As OutputColumnGroupType = OutputColumnGroupType.FinalOutputsOnly

    ''' <summary>
    ''' Holds the latest failure reason; no method shown resets it on success, so it can still
    ''' describe an earlier failure.
    ''' </summary>
    Private m_LastErrorMessage As String = ""

    ''' <summary>
    ''' Nothing until LoadDefinitionFile runs, and again after ReleaseResources.
    ''' </summary>
    Private m_ProductionDefinition As clsDPProductionDefinition = Nothing

    Public Sub New()
        ' nop
    End Sub

    Public Function GetInputNameList() As String()
        ' Guard exits use Exit Function, which returns the function's default value, Nothing, so
        ' callers must check for Nothing rather than an empty array.
        Dim RetVal(-1) As String

        Try
            If (m_ProductionDefinition Is Nothing) Then
                RetVal = Nothing
                m_LastErrorMessage = "Definition not loaded."
                Exit Function
            End If

            If (Not m_ProductionDefinition.IsValid()) Then
                RetVal = Nothing
                m_LastErrorMessage = "Definition not valid."
                Exit Function
            End If

            ' A group with zero inputs is treated as a failure, not as an empty list.
            If (m_ProductionDefinition.NumberOfInputs(m_InputColumnGroup) = 0) Then
                RetVal = Nothing
                m_LastErrorMessage = "No inputs defined."
                Exit Function
            End If

            Dim index As Integer

            ' Sized from the count, then filled in enumeration order; for example, 3 inputs give
            ' indices 0 to 2.
            ReDim RetVal(0 To m_ProductionDefinition.NumberOfInputs(m_InputColumnGroup) - 1)

            index = 0
            For Each ic As clsDPProductionColumn In m_ProductionDefinition.InputColumns(m_InputColumnGroup)
                RetVal(index) = ic.Name
                index = index + 1
            Next

        Catch ex As Exception
            RetVal = Nothing
            m_LastErrorMessage = "Exception: " + ex.Message
        End Try

        Return (RetVal)
    End Function

    Public Function GetLastErrorMessage() As String
        Dim RetVal As String

        RetVal = m_LastErrorMessage

        Return (RetVal)
    End Function

    Public Function GetOutputNameList() As String()
        Dim RetVal(-1) As String

        Try
            If (m_ProductionDefinition Is Nothing) Then
                RetVal = Nothing
                m_LastErrorMessage = "Definition not loaded."
                Exit Function
            End If

            If (Not m_ProductionDefinition.IsValid()) Then
                RetVal = Nothing
                m_LastErrorMessage = "Definition not valid."
                Exit Function
            End If

            ' The output count depends on both groups, so changing InputColumnGroup can change
            ' this result.
            If (m_ProductionDefinition.NumberOfOutputs(m_OutputColumnGroup, m_InputColumnGroup) = 0) Then
                RetVal = Nothing
                m_LastErrorMessage = "No outputs defined."
                Exit Function
            End If

            Dim index As Integer

            ReDim RetVal(0 To m_ProductionDefinition.NumberOfOutputs(m_OutputColumnGroup, m_InputColumnGroup) - 1)

            index = 0
            For Each oc As clsDPProductionColumn In m_ProductionDefinition.OutputColumns(m_OutputColumnGroup, m_InputColumnGroup)
                RetVal(index) = oc.Name
                index = index + 1
            Next

        Catch ex As Exception
            RetVal = Nothing
            m_LastErrorMessage = "Exception: " + ex.Message
        End Try

        Return (RetVal)
    End Function

    ''' <summary>
    ''' On success outputArray is filled by the definition and True is returned; on failure False is
    ''' returned and the reason is in GetLastErrorMessage.
    ''' </summary>
    Public Function GetResponse(ByVal inputArray() As Object, ByRef outputArray() As Object) As Boolean
        Dim RetVal As Boolean = True

        Try
            If (m_ProductionDefinition Is Nothing) Then
                RetVal = False
                m_LastErrorMessage = "Definition not loaded."
                Exit Try
            End If

            If (Not m_ProductionDefinition.IsValid()) Then
                RetVal = False
                m_LastErrorMessage = "Definition not valid."
                Exit Try
            End If

            ' Expiry is checked only here, so the name lists still work on an expired definition.
            If (m_ProductionDefinition.HasExpired()) Then
                RetVal = False
                m_LastErrorMessage = "Time-limited definition expired."
                Exit Try
            End If

            ' No database connection is supplied to the run.
            Dim localDbConn As clsDPDatabaseConnectionWrapper = Nothing

            RetVal = m_ProductionDefinition.RunProductionRowFromInputArray(inputArray, outputArray, m_InputColumnGroup, m_OutputColumnGroup, localDbConn, m_LastErrorMessage)

        Catch ex As Exception
            RetVal = False
            m_LastErrorMessage = "Exception: " + ex.Message
        End Try

        Return (RetVal)
    End Function

    Public Property InputColumnGroup() As InputColumnGroupType
        Get
            Dim RetVal As InputColumnGroupType

            RetVal = m_InputColumnGroup

            Return (RetVal)
        End Get
        Set(ByVal value As InputColumnGroupType)
            m_InputColumnGroup = value

            Return
        End Set
    End Property

    Public Function LoadDefinitionFile(ByVal fileName As String) As Boolean
        Dim RetVal As Boolean = True

        Try
            ' Replaces any earlier definition without calling ReleaseResources on it; the
            ' constructor gets the message field to report load problems.
            m_ProductionDefinition = New clsDPProductionDefinition(fileName, Nothing, m_LastErrorMessage)

            ' An invalid definition stays stored, so later calls report "Definition not valid."
            If (Not m_ProductionDefinition.IsValid()) Then
                RetVal = False
                Exit Try
            End If

            ' Initialization must succeed for the load to count as successful; the definition
            ' stays stored even if it fails.
            If Not m_ProductionDefinition.InitializeProductionRun(Nothing, m_LastErrorMessage) Then
                RetVal = False
            End If

        Catch ex As Exception
            RetVal = False
            m_LastErrorMessage = "Exception: " + ex.Message
        End Try

        Return (RetVal)
    End Function

    Public Property OutputColumnGroup() As OutputColumnGroupType
        Get
            Dim RetVal As OutputColumnGroupType

            RetVal = m_OutputColumnGroup

            Return (RetVal)
        End Get
        Set(ByVal value As OutputColumnGroupType)
            m_OutputColumnGroup = value

            Return
        End Set
    End Property

    Public Function ReleaseResources() As Boolean
        Dim RetVal As Boolean = True

        Try
            If (m_ProductionDefinition IsNot Nothing) Then
                ' The definition is cleared even when its release reports failure, so a retry is
                ' not possible.
                If (Not m_ProductionDefinition.ReleaseResources()) Then
                    RetVal = False
                    m_LastErrorMessage = "A problem occurred while releasing the definition."
                End If

                m_ProductionDefinition = Nothing
            End If

        Catch ex As Exception
            RetVal = False
            m_LastErrorMessage = "Exception: " + ex.Message
        End Try

        Return (RetVal)
    End Function
End Class
