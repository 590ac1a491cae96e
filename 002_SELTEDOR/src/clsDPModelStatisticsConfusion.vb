Option Strict Off
Option Explicit On


''' <summary>
''' One cell of a confusion matrix for one ModelStatistics record. It holds how many cases with a
''' given desired index were output at a given output index. The unique index below allows only one
''' row for each (ModelStatisticsID, DesiredIndex, OutputIndex) triple.
''' </summary>
Friend Class clsDPModelStatisticsConfusion
    Inherits clsDPObject

    Public Const Object_ClassNameConst As String = "clsDPModelStatisticsConfusion"
    Public Const Object_ClassFriendlyNameConst As String = "Model Statistics Confusion"

    Public Const Storage_TableNameConst As String = "ModelStatisticsConfusions"
#Region " Class Member Variables "

    Protected m_ModelStatisticsID As Integer
    Protected m_DesiredIndex As Integer
    Protected m_OutputIndex As Integer
    Protected m_Count As Long

#End Region ' Class Member Variables

#Region "Column Name Constants"

    ' This region lists constants for the names of columns in the underlying database table.
    ' These allow other code to access columns by name, without hard-coding the name of those
    ' columns into many different places in the code. This makes the code not only more 
    ' maintainable, but also more readable.

    Public Const s_ModelStatisticsID As String = "ModelStatisticsID"
    Public Const s_DesiredIndex As String = "DesiredIndex"
    Public Const s_OutputIndex As String = "OutputIndex"
    Public Const s_Count As String = "Count"

#End Region ' Column Name Constants

#Region "Constructors"

    ' Constructors

    Public Sub New()
        MyBase.New(False)
    End Sub

    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)
        Storage_Reload(dataWrapper, "")
    End Sub

    ''' <summary>
    ''' This constructor adds the row at once through Storage_Add, with Count still zero. A second
    ''' object built with the same triple would clash with the unique index verified below.
    ''' </summary>
    Public Sub New(ByVal modelStatisticsID As Integer, ByVal desiredIndex As Integer, ByVal outputIndex As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        m_ModelStatisticsID = modelStatisticsID
        m_DesiredIndex = desiredIndex
        m_OutputIndex = outputIndex

        Storage_Add(connection)
    End Sub

    ''' <summary>
    ''' Clear_Object runs first and its result is the only one reported. The fields are zeroed
    ''' whatever it returns.
    ''' </summary>
    Public Overrides Function Clear() As Boolean

        Dim success As Boolean

        success = Clear_Object()

        m_ModelStatisticsID = 0
        m_DesiredIndex = 0
        m_OutputIndex = 0
        m_Count = 0

        Return success
    End Function

#End Region ' Constructors

#Region "Public Object Interface"

    ' Public Object Properties
    ' ************************************************************************************************
    ' ************************************* Public Object Properties *********************************
    ' ************************************************************************************************

    Public Overrides ReadOnly Property Object_ClassID() As ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.ModelStatisticsConfusion
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassName() As String
        Get
            Object_ClassName = Object_ClassNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
        Get
            Return Object_ClassFriendlyNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
        Get
            Dim sourceText As String

            sourceText = ReportString

            If includeTypeForEmail Then
                sourceText = "Statistics: " & sourceText
            End If

            Object_MessageSourceText = sourceText
        End Get
    End Property

    Public Overrides ReadOnly Property ReportString() As String
        Get
            ' The format is statistics id/desired/output. For example, statistics 12, desired 0,
            ' output 1 gives "12/0/1".
            ReportString =
              CStr(m_ModelStatisticsID) & "/" & CStr(m_DesiredIndex) & "/" & CStr(m_OutputIndex)
        End Get
    End Property

    ''' <summary>
    ''' The count is held as a Long but exposed as an Integer. CInt raises OverflowException once
    ''' the stored count passes Integer.MaxValue (2,147,483,647).
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Dim value As Integer

            value = CInt(m_Count)

            Return value

        End Get
    End Property

    ''' <summary>
    ''' HandleChange runs only when the value differs. Passing the current count returns True and
    ''' touches no storage.
    ''' </summary>
    Public Function SetCount(ByVal value As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        If value <> m_Count Then
            m_Count = value

            ' handle the change
            success = HandleChange(connection)
        End If

        Return success

    End Function

    Public ReadOnly Property DesiredIndex As Integer
        Get
            Return m_DesiredIndex
        End Get
    End Property

    ''' <summary>
    ''' Counts added with IncreaseCount stay in memory only. They reach storage through this call.
    ''' </summary>
    Public Function FinalizeStatistics(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Return Storage_Write(connection)

    End Function

    ''' <summary>
    ''' This does not call HandleChange, so a tally loop can call it once per case without a write
    ''' each time. Call FinalizeStatistics after the loop. A negative value lowers the count.
    ''' </summary>
    Public Function IncreaseCount(Optional value As Integer = 1) As Boolean

        m_Count = m_Count + value

        Return True

    End Function

    Public ReadOnly Property OutputIndex As Integer
        Get
            Return m_OutputIndex
        End Get

    End Property
#End Region ' Public Object Interface

#Region "Public Static Methods"
#End Region ' Public Static Methods

#Region "Private Functions"
#End Region ' Private Functions

#Region "Storage Interface"

    ' Properties and methods appropriately overridden for various services in order for this
    ' class to support data storage and retrieval automatically.

    ' Storage_Reload_ClassSpecific (cannot be private and accessed by interface)
    ' ************************************************************************************************
    ' ********************************** Storage_Reload_ClassSpecific ********************************
    ' ************************************************************************************************
    '
    ' Purpose:	This function, which is defined in clsDPObject, must be overridden in every child class of
    '           clsDPObject. It knows how to load all of the class variables for this particular class 
    '           from an external source, such as a database table or XML node, using a clsDPDataSetWrapper 
    '           object to abstract this external source. 
    '
    ' Arguments: dataWrapper     - the clsDPDataSetWrapper object used to abstract the external data source
    '                               from which the object is being loaded.
    '            errorMessage    - a parameter, passed by reference, used to report error information back
    '                               to the calling code. If empty, no error reported. If not empty, contains
    '                               error information.
    '
    ' Returns:	 True if successful, False otherwise.

    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

        Dim success As Boolean = True

        ' First, reload all of the class variables from the dataWrapper.

        m_ModelStatisticsID = dataWrapper(s_ModelStatisticsID)
        m_DesiredIndex = dataWrapper(s_DesiredIndex)
        m_OutputIndex = dataWrapper(s_OutputIndex)
        m_Count = dataWrapper(s_Count)

        Return success

    End Function



    ' Storage_TableName
    ' ************************************************************************************************
    ' ****************************************** Storage_TableName ***********************************
    ' ************************************************************************************************
    '
    ' Purpose:	This returns the name of the main database table in which this object's data is stored.
    '           This is only used when the object is saved or loaded directly to or from a database
    '           table.  If the child declares an arbitrary data source using the constants defined for
    '           that purpose, this method may return any value and will be ignored.
    '
    ' Accepts:  Nothing
    '
    ' Returns:	A string containing the table name of the main table in which this object's data
    '           is stored.

    Public Overrides ReadOnly Property Storage_TableName As String
        Get
            Return Storage_TableNameConst
        End Get
    End Property

    ' Storage_VerifyIndices_ClassSpecific
    ' ************************************************************************************************
    ' ************************************ Storage_VerifyIndices_ClassSpecific ***********************
    ' ************************************************************************************************
    '
    ' Purpose:	This routine verifies that the appropriate indices exist for the database table
    '           used by this class.
    '
    ' Accepts:  errorMessage   - a parameter, passed by reference, used to report error information back
    '                               to the calling code. If empty, no error reported. If not empty, contains
    '                               error information.
    '           connection     - the clsDPDatabaseConnectionWrapper object used to define the database
    '                               connection used to save the information
    '
    ' Returns:	True if successful, False otherwise.

    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        Dim success As Boolean = True

        ' This index keeps one row per matrix cell. The unused key slots are passed as empty
        ' strings.
        Database_VerifyIndexWithCheck(success, clsDPDatabaseAccess.IndexEnum.UniqueIndex, Storage_TableName, connection, errorMessage,
                                     s_ModelStatisticsID, s_DesiredIndex, s_OutputIndex, "", "", "", "", "", "", "")

        Return success

    End Function

    ' Storage_VerifyRelationships_ClassSpecific
    ' ************************************************************************************************
    ' ********************************** Storage_VerifyRelationships_ClassSpecific *******************
    ' ************************************************************************************************
    '
    ' Purpose:	This routine must be overridden by objects using the StorageManager system to store
    '           data in a database.  It verifies that the appropriate relationships exist for the database
    '           tables used by this file.  If not, it updates the database appropriately.
    '
    ' Accepts:  errorMessage   - a parameter, passed by reference, used to report error information back
    '                               to the calling code. If empty, no error reported. If not empty, contains
    '                               error information.
    '           connection     - the clsDPDatabaseConnectionWrapper object used to define the database
    '                               connection used to save the information
    '
    ' Returns:	True if successful, False otherwise.

    Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        Dim success As Boolean = True

        ' ModelStatisticsID links to the ID of the ModelStatistics table, with Cascade as the
        ' first action and NoAction as the second.
        Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ModelStatisticsID, "ModelStatistics", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        Return success

    End Function

    ' Storage_VerifyTable_ClassSpecific
    ' ************************************************************************************************
    ' *************************************** Storage_VerifyTable_ClassSpecific **********************
    ' ************************************************************************************************
    '
    ' Purpose:	This routine must be overridden by objects using the StorageManager system to store
    '            data in a database.  It verifies that the appropriate tables exist in the database, with
    '            the correct columns.  If not, it updates the database by adding the table or column.
    '
    ' Accepts:   success       - set to false if an error occurs
    '            connection    - the clsDPDatabaseConnectionWrapper object used to define the database
    '                                connection used to save the information
    '            errorMessage  - a parameter, passed by reference, used to report error information back
    '                                to the calling code. If empty, no error reported. If not empty, contains
    '                                error information.
    '            tableChanged  - set to true if the table had to be changed in the database.
    '
    ' Returns:	Nothing

    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

        Storage_VerifyColumn_Integer(success, connection, s_ModelStatisticsID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_DesiredIndex, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_OutputIndex, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_Count, errorMessage, tableChanged, 0, False)

    End Sub

    ' Storage_Write_ClassSpecific
    ' ************************************************************************************************
    ' **************************************** Storage_Write_ClassSpecific ***************************
    ' ************************************************************************************************
    '
    ' Purpose:	This routine must be overridden in every child object of clsDPObject.  It writes
    '           the class variables for that object to a the passed clsDPDataSetWrapper object
    '           which is used to abstract the underlying data source (database table, XMLNode in an
    '           XML file, etc.)
    '
    ' Accepts:  dataWrapper    - The clsDPDataSetWrapper object used to abstract the underlying data source to
    '                               which the data is being written.
    '
    ' Returns:	True if the write succeeds; False otherwise.

    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

        Dim success As Boolean = True

        ' First, write all of the class variables to the dataWrapper.

        dataWrapper(s_ModelStatisticsID) = m_ModelStatisticsID
        dataWrapper(s_DesiredIndex) = m_DesiredIndex
        dataWrapper(s_OutputIndex) = m_OutputIndex
        dataWrapper(s_Count) = m_Count

        Return success

    End Function

#End Region ' Storage Interface

#Region "Database Specific Stuff"

    ''' <summary>
    ''' Rows come back row-major: every output index for desired 0, then for desired 1, and so on.
    ''' With two classes the order is (0,0), (0,1), (1,0), (1,1). CStr of an Integer gives plain
    ''' digits with a leading minus for negatives. An id with no rows gives an empty result.
    ''' </summary>
    Public Shared Function QueryStringForModelStatisticsID(ByVal modelStatisticsID As Integer) As String

        ' returns a string that queries for all confusion records sorted by desired and output index
        Return "SELECT * FROM ModelStatisticsConfusions WHERE (" &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelStatisticsID, False) &
                " = " & CStr(modelStatisticsID) & ") ORDER BY " &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DesiredIndex, False) &
                ", " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_OutputIndex, False)
    End Function

#End Region ' Database Specific Stuff

End Class
