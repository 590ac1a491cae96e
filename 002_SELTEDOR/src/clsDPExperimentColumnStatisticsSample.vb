' Holds one sample row of an experiment column's statistics: a row's actual value, its desired
' value and the absolute error between them. A sample can be built unsaved, reloaded from a data
' set wrapper, or built and written to storage at once. Every path that sets the value and desired
' value also recomputes the absolute error, which has no column of its own. CompareTo ranks
' samples by that error, and the storage overrides plus the two shared query builders manage the
' table, its parent link, and reading or deleting a parent's samples.
Option Strict On

Friend Class clsDPExperimentColumnStatisticsSample
    Inherits clsDPObject
    Implements IComparable(Of clsDPExperimentColumnStatisticsSample)

#Region "Constants"
    Public Const Object_ClassNameConst As String = "clsDPExperimentColumnStatisticsSample"
    Public Const Object_ClassFriendlyNameConst As String = "Experiment Column Statistics Samples"

    Public Const Storage_TableNameConst As String = "ExperimentColumnStatisticsSamples"

    Public Const MAXIMUM_SAMPLES As Integer = 100
    Public Const MINIMUM_DEVIATIONS As Double = 0.5

#End Region

#Region "Classwide Variables"
    Protected m_ExperimentColumnStatisticsID As Integer
    Protected m_RowID As Integer
    Protected m_Value As Double
    Protected m_DesiredValue As Double
    ''' <summary>
    ''' Derived as the absolute difference of value and desired value, so value 3.5 and desired 5
    ''' give 1.5; it is never written to or read from the table.
    ''' </summary>
    Protected m_AbsoluteError As Double

#End Region

#Region "Storage Columns"
    Public Const s_ExperimentColumnStatisticsID As String = "ExperimentColumnStatisticsID"
    Public Const s_RowID As String = "RowID"
    Public Const s_Value As String = "Value"
    Public Const s_DesiredValue As String = "DesiredValue"
#End Region

#Region "Initialization"

	Public Sub New()
		MyBase.New(False)
	End Sub

    ''' <summary>
    ''' Fills every field from the wrapper's current data through Storage_Reload, with an empty
    ''' error message buffer.
    ''' </summary>
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)

        Storage_Reload(dataWrapper, "")
    End Sub

    ''' <summary>
    ''' Builds an unsaved sample whose parent ID is 0; the settable ExperimentColumnStatisticsID
    ''' property can attach it to a parent afterwards.
    ''' </summary>
    Public Sub New(ByVal rowID As Integer, _
                   ByVal value As Double, _
                   ByVal desiredValue As Double)
        MyBase.New(False)


        m_ExperimentColumnStatisticsID = 0
        m_RowID = rowID
        m_Value = value
        m_DesiredValue = desiredValue
        m_AbsoluteError = Math.Abs(m_Value - m_DesiredValue)

    End Sub

    ''' <summary>
    ''' Unlike the three-argument constructor, this one writes the new sample to storage straight
    ''' away through Storage_Add, using the given connection, which defaults to Nothing.
    ''' </summary>
    Public Sub New(ByVal experimentColumnStatisticsID As Integer, _
                   ByVal rowID As Integer, _
                   ByVal value As Double, _
                   ByVal desiredValue As Double, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        m_ExperimentColumnStatisticsID = experimentColumnStatisticsID
        m_RowID = rowID
        m_Value = value
        m_DesiredValue = desiredValue
        m_AbsoluteError = Math.Abs(m_Value - m_DesiredValue)

        Storage_Add(connection, "")
    End Sub

    ''' <summary>
    ''' The base object's state is cleared first, and its result is what gets returned; zeroing the
    ''' fields here cannot change that result.
    ''' </summary>
    Public Overrides Function Clear() As Boolean
        Dim success As Boolean = Clear_Object()

        m_ExperimentColumnStatisticsID = 0
        m_RowID = 0
        m_Value = 0
        m_DesiredValue = 0
        m_AbsoluteError = 0

        Return success

    End Function
#End Region

#Region "Sorting & Comparing"

    Public Function CompareTo(ByVal otherInput As clsDPExperimentColumnStatisticsSample) As Integer Implements IComparable(Of clsDPExperimentColumnStatisticsSample).CompareTo
        ' The subtraction is reversed, other minus this, so sorting puts the largest error first.
        ' For example, this error 2 and the other's 5 give Math.Sign(3) = 1, so this sample sorts
        ' after the other. Only -1, 0 or 1 is returned, whatever the size of the gap.
        Return Math.Sign(otherInput.m_AbsoluteError - m_AbsoluteError)
    End Function

#End Region

#Region "Properties"

	Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
		Get
            Return ObjectClassIDEnum.ExperimentColumnStatisticsSample
		End Get
	End Property

	Public Overrides ReadOnly Property Object_ClassName() As String
		Get
			Return Object_ClassNameConst
		End Get
	End Property

	Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
		Get
			Return Object_ClassFriendlyNameConst
		End Get
	End Property
    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
        Get
            ' Built from ReportString, for example "12/7" for parent 12 and row 7;
            ' includeTypeForEmail is the only parameter that changes the text.
            Dim SourceText As String = ReportString
            If includeTypeForEmail Then
                SourceText = "Statistics: " & SourceText
            End If
            Return SourceText
        End Get
    End Property

    Public Overrides ReadOnly Property ReportString() As String
        Get
            ' Identifies the sample by parent ID and row ID joined with a slash, not by its own
            ' storage ID.
            Dim myString As String = m_ExperimentColumnStatisticsID & "/" & m_RowID
            Return myString
        End Get
    End Property

    Public ReadOnly Property AbsoluteError() As Double
        Get
            Return m_AbsoluteError
        End Get
    End Property
    Public ReadOnly Property DesiredValue() As Double
        Get
            Return m_DesiredValue
        End Get
    End Property
    ''' <summary>
    ''' Settable, unlike the other data properties, so a sample can be given its parent's ID after
    ''' construction.
    ''' </summary>
    Public Property ExperimentColumnStatisticsID() As Integer
        Get
            Return m_ExperimentColumnStatisticsID
        End Get
        Set(value As Integer)
            m_ExperimentColumnStatisticsID = value
        End Set
    End Property
    Public ReadOnly Property RowID() As Integer
        Get
            Return m_RowID
        End Get
    End Property
    Public ReadOnly Property Value() As Double
        Get
            Return m_Value
        End Get
    End Property

#End Region

#Region "IStorage Interfaces"
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

        Dim success As Boolean = True

        ' Reads the four stored columns; the absolute error is then recomputed, since it is not a
        ' column. Always returns True.
        m_ExperimentColumnStatisticsID = CInt(dataWrapper.Value(s_ExperimentColumnStatisticsID))
        m_RowID = CInt(dataWrapper.Value(s_RowID))
        m_Value = CDbl(dataWrapper.Value(s_Value))
        m_DesiredValue = CDbl(dataWrapper.Value(s_DesiredValue))
        m_AbsoluteError = Math.Abs(m_Value - m_DesiredValue)

        Return success

    End Function

    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            Return Storage_TableNameConst
        End Get
    End Property


    ''' <summary>
    ''' Checks the index over the parent ID column followed by the base ID column, in the mode named
    ''' IndexDuplicateIndexDropOthers; the empty strings fill the unused column slots.
    ''' </summary>
    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean = True

        ' Verify the unique index
        Call Database_VerifyIndexWithCheck(success, clsDPDatabaseAccess.DuplicateIndexMode.IndexDuplicateIndexDropOthers, Storage_TableName, connection, errorMessage, s_ExperimentColumnStatisticsID, s_ID, "", "", "", "", "", "", "", "")
        Return success

    End Function
    Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean = True
        ' Links this table's parent ID column to the ID column of the ExperimentColumnStatistics
        ' table, passing Cascade and then NoAction as the two relationship actions.
        Call Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ExperimentColumnStatisticsID, _
                                                  "ExperimentColumnStatistics", s_ID, _
                                                  connection, errorMessage, _
                                                  clsDPDatabaseAccess.RelationshipActionEnum.Cascade, _
                                                  clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        Return success
    End Function
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

        ' Ensures the four stored columns exist, each with default 0; the two integer columns also
        ' pass False as their last argument.
        Call Storage_VerifyColumn_Integer(success, connection, s_ExperimentColumnStatisticsID, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, s_RowID, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Double(success, connection, s_Value, errorMessage, tableChanged, 0)
        Call Storage_VerifyColumn_Double(success, connection, s_DesiredValue, errorMessage, tableChanged, 0)
        Return

    End Sub

    ''' <summary>
    ''' Only the four stored fields are written; the absolute error is left out, because reloading
    ''' derives it again.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim success As Boolean = True

        dataWrapper.Value(s_ExperimentColumnStatisticsID) = m_ExperimentColumnStatisticsID
        dataWrapper.Value(s_RowID) = m_RowID
        dataWrapper.Value(s_Value) = m_Value
        dataWrapper.Value(s_DesiredValue) = m_DesiredValue

        Return success
    End Function

    ''' <summary>
    ''' Selects all samples of one parent, ordered by the base ID column. The integer is inserted
    ''' with CStr, so the WHERE clause compares against a bare number.
    ''' </summary>
    Public Shared Function QueryStringForExperimentColumnStatisticsID(ByVal experimentColumnStatisticsID As Integer) As String

        Return "SELECT * " & _
               "FROM " & Storage_TableNameConst & " " & _
               "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnStatisticsID, False) & " = " & CStr(experimentColumnStatisticsID) & ") " & _
               "ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False)
    End Function

    ''' <summary>
    ''' Removes every sample of the given parent in one statement, with the same WHERE clause as the
    ''' select query above.
    ''' </summary>
    Public Shared Function QueryStringToDeleteExperimentColumnStatisticsID(ByVal experimentColumnStatisticsID As Integer) As String

        Return "DELETE " & _
               "FROM " & Storage_TableNameConst & " " & _
               "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnStatisticsID, False) & " = " & CStr(experimentColumnStatisticsID) & ")"

    End Function
#End Region


End Class
