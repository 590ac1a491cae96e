Option Strict Off
Option Explicit On


''' <summary>
''' Stores, for one input column and one model and partial model index, the model score, two
''' sensitivity figures and a derived InputScoreMultiplier. The multiplier is computed from the
''' score and relative sensitivity, but it is also stored in its own column and read back from
''' there.
''' </summary>
Friend Class clsDPNeuralModelContribution
    Inherits clsDPObject

    Public Const Object_ClassNameConst As String = "clsDPNeuralModelContribution"
    Public Const Object_ClassFriendlyNameConst As String = "Neural Model Contribution"

    Public Const Storage_TableNameConst As String = "NeuralModelContributions"
#Region " Class Member Variables "

    Protected m_InputColumnID As Integer
    Protected m_ModelID As Integer
    Protected m_ModelPartialIndex As Integer
    Protected m_ModelScore As Double
    Protected m_PercentSensitivity As Double
    Protected m_RelativeSensitivity As Double
    Protected m_InputScoreMultiplier As Double

#End Region ' Class Member Variables

#Region "Column Name Constants"

    ' This region lists constants for the names of columns in the underlying database table.
    ' These allow other code to access columns by name, without hard-coding the name of those
    ' columns into many different places in the code. This makes the code not only more 
    ' maintainable, but also more readable.

    Public Const s_InputColumnID As String = "InputColumnID"
    Public Const s_ModelID As String = "ModelID"
    Public Const s_ModelPartialIndex As String = "ModelPartialIndex"
    Public Const s_ModelScore As String = "ModelScore"
    Public Const s_PercentSensitivity As String = "PercentSensitivity"
    Public Const s_RelativeSensitivity As String = "RelativeSensitivity"
    Public Const s_InputScoreMultiplier As String = "InputScoreMultiplier"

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
    ''' The multiplier is computed before Storage_Add, so the first saved row already carries it.
    ''' </summary>
    Public Sub New(ByVal inputID As Integer, ByVal modelID As Integer, ByVal modelPartialIndex As Integer, ByVal modelScoreValue As Double, ByVal percentSensitivityValue As Double,
                   ByVal relativeSensitivityValue As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        m_InputColumnID = inputID
        m_ModelID = modelID
        m_ModelPartialIndex = modelPartialIndex
        m_ModelScore = modelScoreValue
        m_PercentSensitivity = percentSensitivityValue
        m_RelativeSensitivity = relativeSensitivityValue

        UpdateInputScoreMultiplier()

        Storage_Add(connection)
    End Sub

    ''' <summary>
    ''' The multiplier is zeroed along with its inputs rather than recomputed. Clear_Object's result
    ''' is the only one reported.
    ''' </summary>
    Public Overrides Function Clear() As Boolean

        Dim success As Boolean

        success = Clear_Object()

        m_InputColumnID = 0
        m_ModelID = 0
        m_ModelPartialIndex = 0
        m_ModelScore = 0.0R
        m_PercentSensitivity = 0.0R
        m_RelativeSensitivity = 0.0R
        m_InputScoreMultiplier = 0.0R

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
            Return ObjectClassIDEnum.NeuralModelContribution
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

            sourceText =
              CStr(m_InputColumnID) & "/" & CStr(m_ModelID)

            If includeTypeForEmail Then
                sourceText = "Neural Model Contribution: " & sourceText
            End If

            Object_MessageSourceText = sourceText
        End Get
    End Property

    Public Overrides ReadOnly Property ReportString() As String
        Get
            ' The friendly name runs straight into the input id with no separator. Input 7, model
            ' 3, score 85 and relative sensitivity 0.5 give "Neural Model Contribution7/3=85/0.5".
            ReportString =
              Object_ClassFriendlyNameConst & CStr(m_InputColumnID) & "/" & CStr(m_ModelID) & "=" & CStr(m_ModelScore) & "/" & CStr(m_RelativeSensitivity)
        End Get
    End Property

    ''' <summary>
    ''' The stored Integer is widened to Long here, so callers see a Long.
    ''' </summary>
    Public ReadOnly Property InputColumnID As Long
        Get
            Return m_InputColumnID
        End Get
    End Property

    Public ReadOnly Property ModelID As Long
        Get
            Return m_ModelID
        End Get
    End Property

    Public ReadOnly Property ModelPartialIndex As Long
        Get
            Return m_ModelPartialIndex
        End Get
    End Property

    Public ReadOnly Property ModelScore As Double
        Get
            Return m_ModelScore
        End Get
    End Property

    Public ReadOnly Property PercentSensitivity As Double
        Get
            Return m_PercentSensitivity
        End Get
    End Property

    Public ReadOnly Property RelativeSensitivity As Double
        Get
            Return m_RelativeSensitivity
        End Get
    End Property

    ''' <summary>
    ''' This returns the stored multiplier without recomputing it. The debug text shows the score to
    ''' three decimals and the relative sensitivity as a percentage. Score 85 and sensitivity 0.5
    ''' give "Neu(MS85.000**RS50.0%)". The decimal separator follows the current culture.
    ''' </summary>
    Public Function InputScoreMultiplier(Optional ByRef debugString As String = "") As Double
        debugString = "Neu(MS" & m_ModelScore.ToString("F3") & "**RS" & (m_RelativeSensitivity * 100.0).ToString("F1") & "%)"
        Return m_InputScoreMultiplier
    End Function

    ''' <summary>
    ''' The score is scaled by 1/100 and the relative sensitivity is mapped through (r + 1) / 2.
    ''' Score 80 with r = 0.5 gives 0.8 * 0.75 = 0.6. With r = -1 the multiplier is 0, and with r =
    ''' 1 it is the full score / 100. Percent sensitivity plays no part.
    ''' </summary>
    Private Function UpdateInputScoreMultiplier() As Boolean
        ' update the input score multiplier based on model score and relative sensitivity

        m_InputScoreMultiplier = m_ModelScore / 100 * ((m_RelativeSensitivity + 1.0R) / 2.0R)

        Return True

    End Function

    ''' <summary>
    ''' changed is reset on entry. All three comparisons are exact Double comparisons, so a NaN
    ''' argument always counts as a change. A change in percent sensitivity alone still leads to a
    ''' recompute and a save, even though it does not alter the multiplier.
    ''' </summary>
    Public Function UpdateValues(newScore As Double, newPercentSensitivity As Double, newRelativeSensitivity As Double,
                                 Optional ByRef changed As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        changed = False

        If newScore <> m_ModelScore Then
            m_ModelScore = newScore
            changed = True
        End If
        If newPercentSensitivity <> m_PercentSensitivity Then
            m_PercentSensitivity = newPercentSensitivity
            changed = True
        End If
        If newRelativeSensitivity <> m_RelativeSensitivity Then
            m_RelativeSensitivity = newRelativeSensitivity
            changed = True
        End If

        ' The multiplier is recomputed before HandleChange, so the saved row matches the new score
        ' and sensitivity. Both steps run even if the first reports failure.
        If changed Then

            ' update the input score multiplier based on model score and relative sensitivity

            If Not UpdateInputScoreMultiplier() Then
                success = False
            End If

            ' handle the change
            If Not HandleChange(connection) Then
                success = False
            End If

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

        m_InputColumnID = dataWrapper(s_InputColumnID)
        m_ModelID = dataWrapper(s_ModelID)
        m_ModelPartialIndex = dataWrapper(s_ModelPartialIndex)
        m_ModelScore = dataWrapper(s_ModelScore)
        m_PercentSensitivity = dataWrapper(s_PercentSensitivity)
        m_RelativeSensitivity = dataWrapper(s_RelativeSensitivity)
        ' The multiplier is read from its own column, not recomputed. A loaded row keeps whatever
        ' value was saved with it.
        m_InputScoreMultiplier = dataWrapper(s_InputScoreMultiplier)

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

        Database_VerifyIndexWithCheck(success, clsDPDatabaseAccess.IndexEnum.UniqueIndex, Storage_TableName, connection, errorMessage,
                                     s_InputColumnID, s_ModelPartialIndex, s_InputScoreMultiplier, "", "", "", "", "", "", "")

        ' A model can own many contribution rows, so this index on ModelID is non-unique.
        Database_VerifyIndexWithCheck(success, clsDPDatabaseAccess.IndexEnum.NonunqueIndex, Storage_TableName, connection, errorMessage,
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

        ' The ExperimentColumns link takes Cascade as its first action. The Models link below
        ' takes NoAction for both actions.
        Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_InputColumnID, "ExperimentColumns", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ModelID, "Models", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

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

        Storage_VerifyColumn_Integer(success, connection, s_InputColumnID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_ModelID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_ModelPartialIndex, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Double(success, connection, s_ModelScore, errorMessage, tableChanged, 0.0R)
        Storage_VerifyColumn_Double(success, connection, s_PercentSensitivity, errorMessage, tableChanged, 0.0R)
        Storage_VerifyColumn_Double(success, connection, s_RelativeSensitivity, errorMessage, tableChanged, 0.0R)
        Storage_VerifyColumn_Double(success, connection, s_InputScoreMultiplier, errorMessage, tableChanged, 0.0R)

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

        dataWrapper(s_InputColumnID) = m_InputColumnID
        dataWrapper(s_ModelID) = m_ModelID
        dataWrapper(s_ModelPartialIndex) = m_ModelPartialIndex
        dataWrapper(s_ModelScore) = m_ModelScore
        dataWrapper(s_PercentSensitivity) = m_PercentSensitivity
        dataWrapper(s_RelativeSensitivity) = m_RelativeSensitivity
        dataWrapper(s_InputScoreMultiplier) = m_InputScoreMultiplier

        Return success

    End Function

#End Region ' Storage Interface

#Region "Database Specific Stuff"

    ''' <summary>
    ''' This query has no ORDER BY, so the database decides the row order.
    ''' </summary>
    Public Shared Function QueryStringForInputID(ByVal inputID As Integer) As String

        Return "SELECT * FROM NeuralModelContributions WHERE (" &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_InputColumnID, False) &
                " = " & CStr(inputID) & ")"

    End Function

    Public Shared Function QueryStringForInputIDAndModelID(ByVal inputID As Integer, ByVal modelID As Integer) As String

        Return "SELECT * FROM NeuralModelContributions WHERE (" &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_InputColumnID, False) &
                " = " & CStr(inputID) & ") AND (" &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelID, False) &
                " = " & CStr(modelID) & ")"

    End Function

    ''' <summary>
    ''' With topOnly the query sorts by InputScoreMultiplier descending, so the row with the highest
    ''' multiplier comes first. Without topOnly there is no ORDER BY and the database decides the
    ''' row order.
    ''' </summary>
    Public Shared Function QueryStringForInputIDAndPartialModelIndex(ByVal inputID As Integer, ByVal partialModelIndex As Integer, Optional ByVal topOnly As Boolean = False) As String

        Dim returnString As String

        If topOnly Then
            returnString = "SELECT TOP 1 * FROM NeuralModelContributions"
        Else
            returnString = "SELECT * FROM NeuralModelContributions"
        End If


        returnString = returnString & " WHERE (" &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_InputColumnID, False) &
                " = " & CStr(inputID) & ")"

        returnString = returnString & " AND (" &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelPartialIndex, False) &
                " = " & CStr(partialModelIndex) & ")"

        If topOnly Then
            returnString = returnString & " ORDER BY " &
                    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_InputScoreMultiplier, False) &
                    " DESC"
        End If

        Return returnString

    End Function

    ''' <summary>
    ''' This query has no ORDER BY. The non-unique ModelID index verified above covers this column.
    ''' </summary>
    Public Shared Function QueryStringForModelID(ByVal modelID As Integer) As String

        Return "SELECT * FROM NeuralModelContributions WHERE (" &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelID, False) &
                " = " & CStr(modelID) & ")"

    End Function

    ''' <summary>
    ''' The default of -1, and any other negative value, leaves out the partial index filter and
    ''' counts every row for the input. Zero is a real index and is filtered on. The result column
    ''' is named CountOfRecords.
    ''' </summary>
    Public Shared Function QueryStringForCountOfInputIDAndPartialModelIndex(ByVal inputID As Integer, Optional ByVal partialModelIndex As Integer = -1) As String

        Dim returnString As String

        returnString = "SELECT Count(*) AS CountOfRecords FROM NeuralModelContributions WHERE (" &
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_InputColumnID, False) &
                " = " & CStr(inputID) & ")"

        If partialModelIndex > -1 Then
            returnString = returnString & " AND (" &
                    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelPartialIndex, False) &
                    " = " & CStr(partialModelIndex) & ")"
        End If

        Return returnString

    End Function

#End Region ' Database Specific Stuff

End Class
