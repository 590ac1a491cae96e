''' <summary>
''' Class for experiment column statistics distribution data
''' </summary>
Friend Class clsDPExperimentColumnStatisticsDistribution
    Inherits clsDPObject

    Public Const Object_ClassNameConst As String = "clsDPExperimentColumnStatisticsDistribution"
    Public Const Object_ClassFriendlyNameConst As String = "Experiment Column Statistics Distribution"

    Public Const Storage_TableNameConst As String = "ExperimentColumnStatisticsDistributions"

    ''' <summary>
    ''' The band constants are tied together. 4.5 / 0.5 = 9 bands on each side (COUNT_PERSIDE), and
    ''' 2 × 9 + 1 = 19 bands in total (COUNT). OFFSET equals the per-side count, so for indexes
    ''' 0..18 the middle band is index 9. All are declared Double, so they need conversion wherever
    ''' an Integer is required.
    ''' </summary>
    Public Const DISTRIBUTION_STANDARDDEVIATION_MAXIMUM As Double = 4.5
    Public Const DISTRIBUTION_STANDARDDEVIATION_STEP As Double = 0.5
    Public Const DISTRIBUTION_STANDARDDEVIATION_COUNT_PERSIDE As Double = 9
    Public Const DISTRIBUTION_STANDARDDEVIATION_COUNT As Double = 19
    Public Const DISTRIBUTION_STANDARDDEVIATION_OFFSET As Double = 9

#Region "Member Variables"
    Protected m_ExperimentColumnStatisticsID As Integer
    Protected m_DistributionIndex As Integer
    Protected m_CountOfValues As Integer
#End Region

#Region "Column Name Constants"
    Public Const s_ExperimentColumnStatisticsID As String = "ExperimentColumnStatisticsID"
    Public Const s_DistributionIndex As String = "DistributionIndex"
    Public Const s_CountOfValues As String = "CountOfValues"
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
    ''' <param name="experimentColumnStatisticsID"></param>
    ''' <param name="distributionIndex">Distribution index</param>
    ''' <param name="countOfValues">Histogram count of values for the distribution fraction</param>
    ''' <param name="connection">connection for db insert; Nothing to create one for insert and shut it down</param>
    Public Sub New(
                ByVal experimentColumnStatisticsID As Integer,
                ByVal distributionIndex As Integer,
                ByVal countOfValues As Integer,
                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        ' The index and count are stored as given, with no range check against the band constants.
        m_ExperimentColumnStatisticsID = experimentColumnStatisticsID
        m_DistributionIndex = distributionIndex
        m_CountOfValues = countOfValues

        ' The row is inserted as soon as the object is built. A connection passed in is used for
        ' the insert, and Nothing lets the insert create and close its own.
        Me.Storage_Add(connection, "")

    End Sub

    ''' <summary>
    ''' Clears prior object details
    ''' </summary>
    ''' <returns>boolean for success</returns>
    Public Overrides Function Clear() As Boolean

        Dim success As Boolean = Me.Clear_Object()

        ' Assigning Nothing to an Integer sets it to 0, so a cleared object reports "0/0".
        m_ExperimentColumnStatisticsID = Nothing
        m_DistributionIndex = Nothing
        m_CountOfValues = Nothing

        Return success

    End Function

#Region "Properties"

    Public Overrides ReadOnly Property Object_ClassID As clsDPObject.ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.ExperimentColumnStatisticsDistribution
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
            ' The text is "StatisticsID/DistributionIndex", for example "12/9".
            Return (m_ExperimentColumnStatisticsID & "/" & m_DistributionIndex)
        End Get
    End Property

    Public ReadOnly Property CountOfValues As Integer
        Get
            Return m_CountOfValues
        End Get
    End Property

#End Region ' Properties

#Region "Class reload, verify, and storage - Storage_ methods for object reload, verify, add, and update"

    ''' <summary>
    ''' reload the object with the specified key.
    ''' </summary>
    ''' <param name="dataWrapper">dataWrapper with information for reload</param>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

        Dim success As Boolean = True

        ' The columns are read by name, and CInt converts each stored value.
        m_ExperimentColumnStatisticsID = CInt(dataWrapper.Value(s_ExperimentColumnStatisticsID))
        m_DistributionIndex = CInt(dataWrapper.Value(s_DistributionIndex))
        m_CountOfValues = CInt(dataWrapper.Value(s_CountOfValues))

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

        ' The composite index on (StatisticsID, DistributionIndex) matches the filter and the
        ' ORDER BY in the select query below.
        modDPDatabase.Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ExperimentColumnStatisticsID, s_DistributionIndex, "", "", "", "", "", "", "", "")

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

        ' Every band row links to one ExperimentColumnStatistics record through this column.
        modDPDatabase.Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ExperimentColumnStatisticsID, "ExperimentColumnStatistics", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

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

        ' All three columns are integers with a default of 0.
        Storage_VerifyColumn_Integer(success, connection, s_ExperimentColumnStatisticsID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_DistributionIndex, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_CountOfValues, errorMessage, tableChanged, 0, False)

    End Sub

    ''' <summary>
    ''' write the object to the database.
    ''' </summary>
    ''' <param name="dataWrapper">dataWrapper with information for db write</param>
    ''' <returns>TRUE if success; FALSE if failure</returns>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

        Dim success As Boolean = True

        dataWrapper.Value(s_ExperimentColumnStatisticsID) = m_ExperimentColumnStatisticsID
        dataWrapper.Value(s_DistributionIndex) = m_DistributionIndex
        dataWrapper.Value(s_CountOfValues) = m_CountOfValues

        Return success

    End Function

#End Region ' Class reload, verify, and storage

    ''' <summary>
    ''' Get a query string for all distributions containing the given experimentColumnStatisticsID
    ''' </summary>
    ''' <param name="experimentColumnStatisticsID">ID for which to get distributions</param>
    ''' <returns>String</returns>
    Public Shared Function QueryStringForExperimentColumnStatisticsID(
            ByVal experimentColumnStatisticsID As Integer) As String

        ' Rows come back in DistributionIndex order, so callers receive the bands in ascending
        ' index order.
        Return "SELECT * FROM ExperimentColumnStatisticsDistributions WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnStatisticsID, False) & " = " & experimentColumnStatisticsID &
                ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DistributionIndex, False)
    End Function

    ''' <summary>
    ''' Get a query string to delete any distributions with the given experimentColumnStatisticsID
    ''' </summary>
    ''' <param name="experimentColumnStatisticsID">ID for which to delete distributions</param>
    ''' <returns>String</returns>
    Public Shared Function QueryStringToDeleteExperimentColumnStatisticsID(
            ByVal experimentColumnStatisticsID As Integer) As String

        ' The delete removes every band for the statistics ID. It uses the same filter as the
        ' select but without ordering.
        Return "DELETE FROM ExperimentColumnStatisticsDistributions WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnStatisticsID, False) & " = " & experimentColumnStatisticsID &
                ")"
    End Function

End Class
