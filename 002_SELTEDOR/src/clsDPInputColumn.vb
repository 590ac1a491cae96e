' Models one row of the InputColumns table, which links an experiment column to another column
' that serves as its input. Both IDs are foreign keys to ExperimentColumns. An instance can start
' empty, be filled from a data-set row through the base Storage_Reload, or be built from two IDs
' and optionally stored at once. The base clsDPObject drives storage. This class supplies the
' table name, column and index checks, relationships, and the row read and write. Shared helpers
' build SQL text to select or delete links by column ID.
Option Explicit On
Option Strict On

Friend Class clsDPInputColumn
	Inherits clsDPObject
	Implements IComparable(Of clsDPInputColumn)
	
	Public Const Object_ClassNameConst As String = "clsDPInputColumn"
	Public Const Object_ClassFriendlyNameConst As String = "Input Columns"
	
	Public Const Storage_TableNameConst As String = "InputColumns"
	
	' VARIABLES
    Protected m_ExperimentColumnID As Integer
    Protected m_InputColumnID As Integer

    ' COLUMN NAMES
    Public Const s_ExperimentColumnID As String = "ExperimentColumnID"
    Public Const s_InputColumnID As String = "InputColumnID"
	
	' CONSTRUCTION / DESTRUCTION				
	Public Sub New()
		MyBase.New(False)
		
		' initialize data
	End Sub
	
	''' <summary>
	''' Fills the object from the wrapper's current row, passing an empty error-message string to
	''' the base reload.
	''' </summary>
	Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
		MyBase.New(False)
		
		' Load data from readable data source
		Storage_Reload(dataWrapper, "")
	End Sub
	
	''' <summary>
	''' targetColumnID becomes the experiment column. With the default deferAddToDatabase of True,
	''' nothing is stored until the caller adds the object.
	''' </summary>
	Public Sub New(ByVal targetColumnID As Integer, ByVal inputColumnID As Integer, _
				   Optional ByVal deferAddToDatabase As Boolean = True, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
		MyBase.New(deferAddToDatabase)
		
		' Load data from user
        m_ExperimentColumnID = targetColumnID
        m_InputColumnID = inputColumnID
		
		' optionally add to database immediately
		If Not deferAddToDatabase Then Storage_Add(connection)
	End Sub
	
	Public Overrides Function Clear() As Boolean
		' reinitialize all of my member variables
		Dim success As Boolean
		
		' The base result is what gets returned. Zeroing both IDs leaves the object in a state
		' that Storage_Write_ClassSpecific refuses to write.
		success = Clear_Object()
        m_ExperimentColumnID = 0
        m_InputColumnID = 0
		
		Clear = success
	End Function
	
	' accessors for IComparable so we can sort these things
	Public Function CompareTo(ByVal otherInput As clsDPInputColumn) As Integer Implements IComparable(Of clsDPInputColumn).CompareTo
		' Orders links by input column only, so two links with the same input ID compare equal
		' whatever their experiment column. For example, input 3 against input 7 gives -1.
		Return Math.Sign(Me.m_InputColumnID - otherInput.m_InputColumnID)
	End Function
	
	Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
		Get
            Object_ClassID = clsDPObject.ObjectClassIDEnum.InputColumn
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassName() As String
        Get
            Object_ClassName = Object_ClassNameConst
        End Get
    End Property
	
	Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
		Get
            Object_ClassFriendlyName = Object_ClassFriendlyNameConst
		End Get
	End Property
	
    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
		Get
            Dim nameText As String

            ' Input ID comes first: input 12 with experiment 5 gives "12/5", or "Column Input:
            ' 12/5" when includeTypeForEmail is set.
            nameText = m_InputColumnID & "/" & m_ExperimentColumnID

            If includeTypeForEmail Then
                nameText = "Column Input: " & nameText
            End If

            Object_MessageSourceText = nameText
		End Get
	End Property

    Public Overrides ReadOnly Property ReportString() As String
        Get
            ReportString = "Column Input" & m_InputColumnID & "/" & m_ExperimentColumnID
        End Get
    End Property
    ''' <summary>
    ''' Exposed as Long but stored as Integer, so CInt throws OverflowException for values outside
    ''' the Integer range.
    ''' </summary>
    Public Property ExperimentColumnID() As Long
        Get
            ExperimentColumnID = m_ExperimentColumnID
        End Get
        Set(ByVal Value As Long)
            ' Only a real change zeroes m_ID; assigning the current value leaves m_ID as it was.
            If m_ExperimentColumnID <> Value Then
                m_ExperimentColumnID = CInt(Value)
                m_ID = 0
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read-only; the input column is set only by the constructors, Storage_Reload_ClassSpecific or
    ''' Clear.
    ''' </summary>
    Public ReadOnly Property InputColumnID() As Long
        Get
            InputColumnID = m_InputColumnID
        End Get
    End Property

    ' DATABASE STORAGE AND RETREIVAL

    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        ' This is only called from the base class Reload function

        Dim success As Boolean

        success = True

        ' Fill in the data row
        m_InputColumnID = CInt(dataWrapper(s_InputColumnID))
        m_ExperimentColumnID = CInt(dataWrapper(s_ExperimentColumnID))
		
		Return success
	End Function
	
	Public Overrides ReadOnly Property Storage_TableName() As String
		Get
			Storage_TableName = Storage_TableNameConst
		End Get
	End Property
	
	Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
		Dim success As Boolean
		
		success = True
		
		' Index 1 spans both IDs together, while index 2 covers InputColumnID alone; the unused
		' key slots are padded with empty strings. success is passed ByRef, so a failure here
		' still lets the second check run.
		Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ExperimentColumnID, s_InputColumnID, "", "", "", "", "", "", "", "")
		Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_InputColumnID, "", "", "", "", "", "", "", "", "")	' primary key index
		
		Return success
	End Function
	
	Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
		Dim success As Boolean
		
        success = True

        ' Both link ends point at the ExperimentColumns ID column, each with Cascade and NoAction
        ' as its two action arguments.
        Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ExperimentColumnID, _
                                             "ExperimentColumns", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_InputColumnID, _
                                             "ExperimentColumns", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        Return success
	End Function
	
	Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)
		' check to see if the table is OK; add columns if necessary
        Storage_VerifyColumn_Integer(success, connection, s_ExperimentColumnID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_InputColumnID, errorMessage, tableChanged, 0, False)
	End Sub
	
	Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
		' this is only called from the base class write function
		
		Dim success As Boolean

		success = True
		
        ' Writes only when both IDs are positive. For example, after Clear both are 0, the row
        ' fields stay untouched, and False is returned.
        If (m_ExperimentColumnID > 0) AndAlso (m_InputColumnID > 0) Then
            dataWrapper(s_ExperimentColumnID) = m_ExperimentColumnID
            dataWrapper(s_InputColumnID) = m_InputColumnID
        Else
            success = False
        End If

		Return success
    End Function

    ' QUERY STRING FUNCTIONS
    Public Shared Function QueryStringForExperimentColumnID(ByVal columnID As Integer) As String
        ' Results are sorted by InputColumnID, the same order CompareTo gives. The ID is
        ' concatenated as a number, so it needs no quoting.
        Return "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnID, False) & " = " & columnID & ")" & _
                " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_InputColumnID, False)
    End Function

    Public Shared Function QueryStringForInputID(ByVal inputID As Integer) As String
        Return "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_InputColumnID, False) & " = " & inputID & ")"
    End Function

    ''' <summary>
    ''' Removes only links where the given column is the experiment column; rows that use it as the
    ''' input column are not matched.
    ''' </summary>
    Public Shared Function QueryStringToDeleteExperimentColumnID(ByVal columnID As Integer) As String
        Return "DELETE FROM " & Storage_TableNameConst & " WHERE (" & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnID, False) & " = " & columnID & ")"
    End Function
End Class
