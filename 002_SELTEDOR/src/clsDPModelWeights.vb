Option Strict Off
Option Explicit On


''' <summary>
''' Holds one model's serialized weights as a single text value. The unique index on ModelID allows
''' only one weights row per model.
''' </summary>
Friend Class clsDPModelWeights
    Inherits clsDPObject

    Public Const Object_ClassNameConst As String = "clsDPModelWeights"
    Public Const Object_ClassFriendlyNameConst As String = "Model Weights"

    Public Const Storage_TableNameConst As String = "ModelWeights"
#Region " Class Member Variables "

    Protected m_ModelID As Integer
    Protected m_WeightString As String

#End Region ' Class Member Variables

#Region "Column Name Constants"

    ' This region lists constants for the names of columns in the underlying database table.
    ' These allow other code to access columns by name, without hard-coding the name of those
    ' columns into many different places in the code. This makes the code not only more 
    ' maintainable, but also more readable.

    Public Const s_ModelID As String = "ModelID"
    Public Const s_WeightString As String = "WeightString"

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
    ''' The row is added at once through Storage_Add. With no initial string the weights start empty
    ''' and are filled later by SetWeightString. A second object for the same model would clash with
    ''' the unique index below.
    ''' </summary>
    Public Sub New(ByVal modelID As Integer, Optional ByVal initialWeightString As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        m_ModelID = modelID
        m_WeightString = initialWeightString

        Storage_Add(connection)
    End Sub

    ''' <summary>
    ''' Clear_Object runs first and its result is the only one reported. The fields are reset
    ''' whatever it returns.
    ''' </summary>
    Public Overrides Function Clear() As Boolean

        Dim success As Boolean

        success = Clear_Object()

        m_ModelID = 0
        m_WeightString = ""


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
            Return ObjectClassIDEnum.ModelWeights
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
                sourceText = "Model Weights: " & sourceText
            End If

            Object_MessageSourceText = sourceText
        End Get
    End Property

    Public Overrides ReadOnly Property ReportString() As String
        Get
            ' This reports only the model id, because one weights row exists per model.
            ReportString = CStr(m_ModelID)
        End Get
    End Property

    ''' <summary>
    ''' The value is empty after Clear, or when the object was created without an initial string.
    ''' Code that parses it has to allow for an empty value.
    ''' </summary>
    Public ReadOnly Property WeightString As String
        Get
            Return m_WeightString
        End Get
    End Property

    ''' <summary>
    ''' The VB string &lt;&gt; compares binary and case-sensitive under the default Option Compare.
    ''' It treats Nothing as equal to "", so setting Nothing over an empty string does not call
    ''' HandleChange and returns True.
    ''' </summary>
    Public Function SetWeightString(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        If value <> m_WeightString Then
            m_WeightString = value

            ' handle the change
            success = HandleChange(connection)
        End If

        Return success

    End Function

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

        m_ModelID = dataWrapper(s_ModelID)
        m_WeightString = dataWrapper(s_WeightString)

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

        ' ModelID alone forms the unique key. The unused key slots are passed as empty strings.
        Database_VerifyIndexWithCheck(success, clsDPDatabaseAccess.IndexEnum.UniqueIndex, Storage_TableName, connection, errorMessage,
                                     s_ModelID, "", "", "", "", "", "", "", "", "")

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

        ' ModelID links to the ID of the Models table, with Cascade as the first action and
        ' NoAction as the second.
        Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ModelID, "Models", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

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

        Storage_VerifyColumn_Integer(success, connection, s_ModelID, errorMessage, tableChanged, 0, False)
        ' The weights are stored in a memo column rather than a short text column, because one
        ' string holds the whole serialized weight set.
        Storage_VerifyColumn_Memo(success, connection, s_WeightString, errorMessage, tableChanged, "")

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


        dataWrapper(s_ModelID) = m_ModelID
        dataWrapper(s_WeightString) = m_WeightString

        Return success

    End Function

#End Region ' Storage Interface

#Region "Database Specific Stuff"

    ''' <summary>
    ''' Because ModelID is unique in this table, this query returns at most one row. It returns none
    ''' when the model has no stored weights.
    ''' </summary>
    Public Shared Function QueryStringForModelID(ByVal modelID As Integer) As String

        Return "SELECT * FROM ModelWeights WHERE (" &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelID, False) &
                " = " & CStr(modelID) & ")"

    End Function

#End Region ' Database Specific Stuff

End Class
