''' <summary>
''' Class for experiment column statistics percentile data
''' </summary>
Friend Class clsDPExperimentColumnStatisticsPercentile
    Inherits clsDPObject

    Public Const Object_ClassNameConst As String = "clsDPExperimentColumnStatisticsPercentile"
    Public Const Object_ClassFriendlyNameConst As String = "Experiment Column Statistics Percentiles"

    Public Const Storage_TableNameConst As String = "ExperimentColumnStatisticsPercentiles"

    ''' <summary>
    ''' A step of 10 across the 0..100 percentile range gives 11 points (0, 10, ..., 100).
    ''' </summary>
    Public Const STEPSIZE As Integer = 10

#Region "Member Variables"
    Protected m_ExperimentColumnStatisticsID As Integer
    Protected m_Percentile As Double
    Protected m_Value As Double
#End Region

#Region "Column Name Constants"
    Public Const s_ExperimentColumnStatisticsID As String = "ExperimentColumnStatisticsID"
    Public Const s_Percentile As String = "Percentile"
    Public Const s_Value As String = "Value"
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
    ''' <param name="percentile">Percentile 0..100</param>
    ''' <param name="value">Column value at the percentile</param>
    ''' <param name="connection">connection for db insert; Nothing to create one for insert and shut it down</param>
    Public Sub New(
            ByVal experimentColumnStatisticsID As Integer,
            ByVal percentile As Integer,
            ByVal value As Double,
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        m_ExperimentColumnStatisticsID = experimentColumnStatisticsID
        ' The Integer percentile is widened to Double, which is exact for whole numbers. It is
        ' stored and reloaded as Double.
        m_Percentile = percentile
        m_Value = value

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

        ' Assigning Nothing to an Integer or Double sets it to 0, so a cleared object reports
        ' "0/0".
        m_ExperimentColumnStatisticsID = Nothing
        m_Percentile = Nothing
        m_Value = Nothing

        Return success

    End Function

#Region "Properties"

    Public Overrides ReadOnly Property Object_ClassID As clsDPObject.ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.ExperimentColumnStatisticsPercentile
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
            ' The text is "StatisticsID/Percentile", for example "12/50". Percentile is a Double
            ' and prints in its default text form.
            Return (m_ExperimentColumnStatisticsID & "/" & m_Percentile)
        End Get
    End Property

    ''' <summary>
    ''' This is the only writable field. A new value shows in ReportString and goes to the database
    ''' on the next storage write.
    ''' </summary>
    Public Property ExperimentColumnStatisticsID As Integer
        Get
            Return m_ExperimentColumnStatisticsID
        End Get
        Set(value As Integer)
            m_ExperimentColumnStatisticsID = value
        End Set
    End Property

    Public ReadOnly Property Percentile As Double
        Get
            Return m_Percentile
        End Get
    End Property

    Public ReadOnly Property Value As Double
        Get
            Return m_Value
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

        ' The columns are read by name. Percentile is converted with CDbl to match its Double
        ' column.
        m_ExperimentColumnStatisticsID = CInt(dataWrapper.Value(s_ExperimentColumnStatisticsID))
        m_Percentile = CDbl(dataWrapper.Value(s_Percentile))
        m_Value = CDbl(dataWrapper.Value(s_Value))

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

        ' The composite index on (StatisticsID, Percentile) matches the filter and the ORDER BY in
        ' the select query below.
        modDPDatabase.Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ExperimentColumnStatisticsID, s_Percentile, "", "", "", "", "", "", "", "")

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

        ' Every percentile row links to one ExperimentColumnStatistics record through this column.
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

        Storage_VerifyColumn_Integer(success, connection, s_ExperimentColumnStatisticsID, errorMessage, tableChanged, 0, False)
        ' Percentile is stored as a double, even though the constructor accepts only whole
        ' numbers.
        Storage_VerifyColumn_Double(success, connection, s_Percentile, errorMessage, tableChanged, 0)
        Storage_VerifyColumn_Double(success, connection, s_Value, errorMessage, tableChanged, 0)

    End Sub

    ''' <summary>
    ''' write the object to the database.
    ''' </summary>
    ''' <param name="dataWrapper">dataWrapper with information for db write</param>
    ''' <returns>TRUE if success; FALSE if failure</returns>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

        Dim success As Boolean = True

        dataWrapper.Value(s_ExperimentColumnStatisticsID) = m_ExperimentColumnStatisticsID
        dataWrapper.Value(s_Percentile) = m_Percentile
        dataWrapper.Value(s_Value) = m_Value

        Return success

    End Function

#End Region ' Class reload, verify, and storage

    ''' <summary>
    ''' Get a query string for all percentiles containing the given experimentColumnStatisticsID
    ''' </summary>
    ''' <param name="experimentColumnStatisticsID">ID for which to get percentiles</param>
    ''' <returns>String</returns>
    Public Shared Function QueryStringForExperimentColumnStatisticsID(
            ByVal experimentColumnStatisticsID As Integer) As String

        ' Rows come back in ascending Percentile order, so callers receive the values from the
        ' lowest percentile to the highest.
        Return "SELECT * FROM ExperimentColumnStatisticsPercentiles WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnStatisticsID, False) & " = " & experimentColumnStatisticsID &
                ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Percentile, False)
    End Function

    ''' <summary>
    ''' Get a query string to delete any percentiles with the given experimentColumnStatisticsID
    ''' </summary>
    ''' <param name="experimentColumnStatisticsID">ID for which to delete percentiles</param>
    ''' <returns>String</returns>
    Public Shared Function QueryStringToDeleteExperimentColumnStatisticsID(
            ByVal experimentColumnStatisticsID As Integer) As String

        ' The delete removes every percentile for the statistics ID, using the same filter as the
        ' select.
        Return "DELETE FROM ExperimentColumnStatisticsPercentiles WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnStatisticsID, False) & " = " & experimentColumnStatisticsID &
                ")"
    End Function

End Class
