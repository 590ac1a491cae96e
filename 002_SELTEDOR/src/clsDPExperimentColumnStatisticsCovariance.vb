''' <summary>
''' Class for experiment column statistics covariance data
''' </summary>
Friend Class clsDPExperimentColumnStatisticsCovariance
    Inherits clsDPObject

    Public Const Object_ClassNameConst As String = "clsDPExperimentColumnStatisticsCovariance"
    Public Const Object_ClassFriendlyNameConst As String = "Experiment Column Statistics Covariance"

    Public Const Storage_TableNameConst As String = "ExperimentColumnStatisticsCovariance"

#Region "Member Variables"
    Protected m_LowExperimentColumnStatisticsID As Integer
    Protected m_HighExperimentColumnStatisticsID As Integer
    Protected m_Covariance As Double
#End Region

#Region "Column Name Constants"
    Public Const s_LowExperimentColumnStatisticsID As String = "LowExperimentColumnStatisticsID"
    Public Const s_HighExperimentColumnStatisticsID As String = "HighExperimentColumnStatisticsID"
    Public Const s_Covariance As String = "Covariance"
#End Region

    ''' <summary>
    ''' constructor
    ''' </summary>
    Public Sub New()
        MyBase.New(False)
    End Sub    ' created by storage or factory

    ''' <summary>
    ''' constructor
    ''' </summary>
    ''' <param name="dataWrapper"></param>
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)
        Me.Storage_Reload(dataWrapper, "")
    End Sub

    ''' <summary>
    ''' constructor
    ''' </summary>
    ''' <param name="experimentColumnStatisticsID1"></param>
    ''' <param name="experimentColumnStatisticsID2"></param>
    ''' <param name="covariance">value of covariance.</param>
    ''' <param name="connection">connection for db insert; Nothing to create one for insert and shut it down</param>
    Public Sub New(
                    ByVal experimentColumnStatisticsID1 As Integer,
                    ByVal experimentColumnStatisticsID2 As Integer,
                    ByVal covariance As Double,
                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        MyBase.New(False)

        ' The pair is always stored with the smaller ID in Low, so (7, 3) and (3, 7) give the same
        ' row. QueryStringForExperimentColumnStatisticsPair relies on this order to find it. Equal
        ' IDs fall to the Else branch and both sides get the same value.
        If (experimentColumnStatisticsID1 < experimentColumnStatisticsID2) Then
            m_LowExperimentColumnStatisticsID = experimentColumnStatisticsID1
            m_HighExperimentColumnStatisticsID = experimentColumnStatisticsID2
        Else
            m_LowExperimentColumnStatisticsID = experimentColumnStatisticsID2
            m_HighExperimentColumnStatisticsID = experimentColumnStatisticsID1
        End If

        m_Covariance = covariance

        ' The row is inserted as soon as the object is built. A connection passed in is used for
        ' the insert, and Nothing lets the insert create and close its own.
        Me.Storage_Add(connection, "")

    End Sub

    ''' <summary>
    ''' Clears prior object details
    ''' </summary>
    ''' <returns>boolean for success</returns>
    Public Overrides Function Clear() As Boolean

        Dim success = Me.Clear_Object()

        ' Assigning Nothing to an Integer or Double sets it to 0, so a cleared object reports
        ' "0,0".
        m_LowExperimentColumnStatisticsID = Nothing
        m_HighExperimentColumnStatisticsID = Nothing
        m_Covariance = Nothing

        Return success

    End Function

#Region "Properties"

    Public Overrides ReadOnly Property Object_ClassID As clsDPObject.ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.ExperimentColumnStatisticsCovariance
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassName As String
        Get
            Return Object_ClassNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassFriendlyName As String
        Get
            Return Object_ClassFriendlyNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_MessageSourceText(Optional useShortName As Boolean = False, Optional includeTypeForEmail As Boolean = False, Optional includeParents As Boolean = False) As String
        Get
            Dim sourceText As String = Me.ReportString

            If includeTypeForEmail Then
                Return "Statistics: " & sourceText
            Else
                Return sourceText
            End If

        End Get
    End Property

    Public Overrides ReadOnly Property ReportString As String
        Get
            ' The text is "Low,High", for example "3,7" for IDs 7 and 3 in either order.
            Return (m_LowExperimentColumnStatisticsID & "," & m_HighExperimentColumnStatisticsID)
        End Get
    End Property

    Public ReadOnly Property Covariance As Double
        Get
            Return m_Covariance
        End Get
    End Property

    ''' <summary>
    ''' This gives the ID on the other side of the pair, returned as a Double. When id matches
    ''' neither side, Nothing comes back as 0. When both sides hold the same ID, it returns that ID.
    ''' </summary>
    Public ReadOnly Property OtherExperimentColumnStatisticsID(id As Integer) As Double
        Get
            If (m_LowExperimentColumnStatisticsID = id) Then
                Return m_HighExperimentColumnStatisticsID
            ElseIf (m_HighExperimentColumnStatisticsID = id) Then
                Return m_LowExperimentColumnStatisticsID
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region ' Properties

#Region "Class reload, verify, and storage - Storage_ methods for object reload, verify, add, and update"

    ''' <summary>
    ''' reload the object with the specified key.
    ''' </summary>
    ''' <param name="dataWrapper">dataWrapper with information for reload</param>
    ''' <param name="errorMessage"></param>
    ''' <returns>TRUE if success; FALSE if failure</returns>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

        Dim success As Boolean = True

        ' The columns are read by name. CInt and CDbl convert whatever the data set holds for each
        ' column.
        m_LowExperimentColumnStatisticsID = CInt(dataWrapper.Value(s_LowExperimentColumnStatisticsID))
        m_HighExperimentColumnStatisticsID = CInt(dataWrapper.Value(s_HighExperimentColumnStatisticsID))
        m_Covariance = CDbl(dataWrapper.Value(s_Covariance))

        Return success

    End Function

    ''' <summary>
    ''' table name in database
    ''' </summary>
    ''' <returns>table name</returns>
    Public Overrides ReadOnly Property Storage_TableName As String
        Get
            Return Storage_TableNameConst
        End Get
    End Property

    ''' <summary>
    ''' Verify that the indices exist in the database
    ''' </summary>
    ''' <param name="errorMessage"></param>
    ''' <param name="connection"></param>
    ''' <returns>TRUE if success; FALSE if failure</returns>
    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        Dim success As Boolean = True

        ' Index 1 covers (Low, High) with Low as its leading column. Index 2 covers High alone, so
        ' lookups on either column, as in the OR queries below, each have an index that starts
        ' with that column.
        modDPDatabase.Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_LowExperimentColumnStatisticsID, s_HighExperimentColumnStatisticsID, "", "", "", "", "", "", "", "")
        modDPDatabase.Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_HighExperimentColumnStatisticsID, "", "", "", "", "", "", "", "", "")

        Return success

    End Function

    ''' <summary>
    ''' Verify that the relationships exist with other tables in the database
    ''' </summary>
    ''' <param name="errorMessage"></param>
    ''' <param name="connection"></param>
    ''' <returns>TRUE if success; FALSE if failure</returns>
    Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        Dim success As Boolean = True

        ' Both ID columns link to ExperimentColumnStatistics, so each row depends on two
        ' statistics records, one for each side of the pair.
        modDPDatabase.Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_LowExperimentColumnStatisticsID, "ExperimentColumnStatistics", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        modDPDatabase.Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_HighExperimentColumnStatisticsID, "ExperimentColumnStatistics", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        Return success

    End Function

    ''' <summary>
    ''' Verifies the table in the database.
    ''' </summary>
    ''' <param name="success">True or False on if it has succeeded so far</param>
    ''' <param name="connection">Database connection object</param>
    ''' <param name="errorMessage">Error message</param>
    ''' <param name="tableChanged">Whether or not the table has been changed so far</param>
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

        ' Both ID columns are integers with a default of 0, and Covariance is a double with a
        ' default of 0.
        Storage_VerifyColumn_Integer(success, connection, s_LowExperimentColumnStatisticsID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_HighExperimentColumnStatisticsID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Double(success, connection, s_Covariance, errorMessage, tableChanged, 0)

    End Sub

    ''' <summary>
    ''' write the object to the database.
    ''' </summary>
    ''' <param name="dataWrapper">dataWrapper with information for db write</param>
    ''' <returns>TRUE if success; FALSE if failure</returns>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

        Dim success As Boolean = True

        dataWrapper.Value(s_LowExperimentColumnStatisticsID) = m_LowExperimentColumnStatisticsID
        dataWrapper.Value(s_HighExperimentColumnStatisticsID) = m_HighExperimentColumnStatisticsID
        dataWrapper.Value(s_Covariance) = m_Covariance

        Return success

    End Function

#End Region ' Class reload, verify, and storage

    ''' <summary>
    ''' Get a query string for all covariances containing the given experimentColumnStatisticsID
    ''' </summary>
    ''' <param name="experimentColumnStatisticsID">ID for which to get covariances</param>
    ''' <returns>String</returns>
    Public Shared Function QueryStringForExperimentColumnStatisticsID(
            ByVal experimentColumnStatisticsID As Integer) As String

        ' A single ID can sit in either column, depending on whether it was the smaller or larger
        ' of its pair. The query therefore matches both columns. The ID is concatenated as integer
        ' text.
        Return "SELECT * FROM ExperimentColumnStatisticsCovariance WHERE (" &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LowExperimentColumnStatisticsID, False) & " = " & experimentColumnStatisticsID &
                ") OR (" &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_HighExperimentColumnStatisticsID, False) & " = " & experimentColumnStatisticsID &
                ")"

    End Function

    ''' <summary>
    ''' Get a query string for a given experimentColumnStatisticsID pair
    ''' </summary>
    ''' <param name="experimentColumnStatisticsID1"></param>
    ''' <param name="experimentColumnStatisticsID2"></param>
    ''' <returns>String</returns>
    Public Shared Function QueryStringForExperimentColumnStatisticsPair(
            ByVal experimentColumnStatisticsID1 As Integer,
            ByVal experimentColumnStatisticsID2 As Integer) As String

        ' This branch applies the same ordering as the constructor, so the smaller ID is compared
        ' with Low. Equal IDs take the Else branch and match a row whose Low and High are both
        ' that ID.
        If (experimentColumnStatisticsID1 < experimentColumnStatisticsID2) Then
            Return "SELECT * FROM ExperimentColumnStatisticsCovariance WHERE (" &
                    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LowExperimentColumnStatisticsID, False) & " = " & experimentColumnStatisticsID1 &
                    ") AND (" &
                    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_HighExperimentColumnStatisticsID, False) & " = " & experimentColumnStatisticsID2 &
                    ")"
        Else
            Return "SELECT * FROM ExperimentColumnStatisticsCovariance WHERE (" &
                    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LowExperimentColumnStatisticsID, False) & " = " & experimentColumnStatisticsID2 &
                    ") AND (" &
                    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_HighExperimentColumnStatisticsID, False) & " = " & experimentColumnStatisticsID1 &
                    ")"
        End If
    End Function

    ''' <summary>
    ''' Get a query string to delete any covariances with the given experimentColumnStatisticsID
    ''' </summary>
    ''' <param name="experimentColumnStatisticsID">ID for which to get covariances</param>
    ''' <returns>String</returns>
    Public Shared Function QueryStringToDeleteExperimentColumnStatisticsID(
            ByVal experimentColumnStatisticsID As Integer) As String

        ' The delete removes every pair that has the ID on either side, matching the rows selected
        ' by QueryStringForExperimentColumnStatisticsID.
        Return "DELETE FROM ExperimentColumnStatisticsCovariance WHERE (" &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LowExperimentColumnStatisticsID, False) & " = " & experimentColumnStatisticsID &
                ") OR (" &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_HighExperimentColumnStatisticsID, False) & " = " & experimentColumnStatisticsID &
                ")"

    End Function

End Class
