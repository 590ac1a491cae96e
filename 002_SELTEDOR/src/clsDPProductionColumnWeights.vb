' Stores a weight string for a production column as a table row, with no XML form. An instance is
' either reloaded from a database row through the data-wrapper constructor, or created from a
' column ID and an optional initial string and passed to Storage_Add at once. Later edits go
' through SetWeightString, which calls HandleChange only when the text differs. The Storage_
' overrides map the two fields to an integer column and a memo column.
Imports System.Data.SqlClient

Friend Class clsDPProductionColumnWeights
    Inherits clsDPObject

#Region "Registered Constants (Do NOT Change)"

    ''' <summary>
    ''' The table name feeds both Storage_TableName and the shared query builders, so changing it
    ''' moves where weights are stored and looked up.
    ''' </summary>
    Public Const Object_ClassNameConst As String = "clsDPProductionColumnWeights"
    Public Const Object_ClassFriendlyNameConst As String = "Production Column Weights"
    Public Const Storage_TableNameConst As String = "ProductionColumnWeights"

#End Region


#Region "Member Variables"

    Protected m_ProductionColumnID As Integer
    ''' <summary>
    ''' Treated as opaque text: this class never parses it, only stores, compares and returns it.
    ''' </summary>
    Protected m_WeightString As String

#End Region

#Region "Constants And Strings"

    Public Const s_ProductionColumnID As String = "ProductionColumnID"
    Public Const s_WeightString As String = "WeightString"

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New(False)

    End Sub

    'Constructor given data wrapper:
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)

        MyBase.New(False)

        Me.Storage_Reload(dataWrapper, "")

    End Sub

    'New object constructor:
    Public Sub New(ByVal productionColumnID As Integer, _
                   Optional ByVal initialWeightString As String = "", _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        MyBase.New(False)

        ' initialWeightString defaults to an empty string, so a record can be created before any
        ' weights are known.
        Me.m_ProductionColumnID = productionColumnID
        Me.m_WeightString = initialWeightString

        Me.Storage_Add(connection, "")

    End Sub

#End Region


#Region "Clear"

    ''' <summary>
    ''' Resets the base state through Clear_Object, then blanks both fields; only the base result is
    ''' returned.
    ''' </summary>
    Public Overrides Function Clear() As Boolean

        Dim returnValue As Boolean

        Dim myBaseResult As Boolean

        '  clear the base object
        myBaseResult = Me.Clear_Object()

        m_ProductionColumnID = 0
        m_WeightString = ""

        returnValue = myBaseResult

        Return returnValue

    End Function

#End Region

#Region "Object-Specific Property Functions"


#End Region

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Return clsDPObject.ObjectClassIDEnum.ProductionColumnWeights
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

    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, _
                                                                Optional ByVal includeTypeForEmail As Boolean = False, _
                                                                Optional ByVal includeParents As Boolean = False) As String
        Get
            Dim returnString As String

            returnString = Me.ReportString
            If includeTypeForEmail Then returnString = "Production Column: " & returnString
            Object_MessageSourceText = returnString
        End Get
    End Property

    Public Overrides ReadOnly Property ReportString() As String
        Get
            ' Identifies the record by its column alone, for example "Production Column #4" for
            ' column 4.
            Return "Production Column #" & m_ProductionColumnID
        End Get
    End Property

#Region "Properties"

    Public ReadOnly Property ProductionColumnID() As Integer
        Get
            Return Me.m_ProductionColumnID
        End Get
    End Property

    Public ReadOnly Property WeightString() As String
        Get
            Return Me.m_WeightString
        End Get
    End Property

#End Region

#Region "Set Functions"
    ''' <summary>
    ''' Returns True without calling HandleChange when the text is unchanged; because VB treats
    ''' Nothing and an empty string as equal here, replacing one with the other is no change.
    ''' Otherwise the field is updated first and HandleChange's result is returned.
    ''' </summary>
    Public Function SetWeightString(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean

        returnValue = True

        If value <> Me.m_WeightString Then
            Me.m_WeightString = value
            returnValue = Me.HandleChange(connection)
        End If

        SetWeightString = returnValue
    End Function
#End Region

#Region "Record Management"
    ''' <summary>
    ''' Relies on implicit conversion of the wrapper values into Integer and String; always returns
    ''' True and leaves errorMessage as passed.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Dim returnValue As Boolean

        returnValue = True
        Me.m_ProductionColumnID = dataWrapper.Value(Me.s_ProductionColumnID)
        Me.m_WeightString = dataWrapper.Value(Me.s_WeightString)

        Storage_Reload_ClassSpecific = returnValue
    End Function


    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            Storage_TableName = Storage_TableNameConst
        End Get
    End Property

    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim returnValue As Boolean

        returnValue = True

        ' Index on ProductionColumnID, the column QueryStringForProductionColumnID filters on.
        Database_VerifyIndexWithCheck(returnValue, 1, Me.Storage_TableName, connection, errorMessage, s_ProductionColumnID)

        Storage_VerifyIndices_ClassSpecific = returnValue

    End Function


    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)


        Storage_VerifyColumn_Integer(success, connection, s_ProductionColumnID, errorMessage, tableChanged, 0)
        ' Declared as a memo column with no length argument, unlike the 255-character parameter
        ' name, and the write below assigns it without a limit.
        Storage_VerifyColumn_Memo(success, connection, s_WeightString, errorMessage, tableChanged, "")

    End Sub

    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim returnValue As Boolean

        returnValue = True
        ' Writes the same two columns that Storage_Reload_ClassSpecific reads back.
        dataWrapper.Value(Me.s_ProductionColumnID) = Me.m_ProductionColumnID
        dataWrapper.Value(Me.s_WeightString) = Me.m_WeightString

        Storage_Write_ClassSpecific = returnValue

    End Function

    Public Shared Function QueryStringForID(ByVal id As Integer) As String
        ' For id 5 this builds "SELECT * FROM ProductionColumnWeights WHERE " followed by the ID
        ' column name and " = 5".
        Return "SELECT * FROM " & Storage_TableNameConst & " WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID) & " = " & id
    End Function

    Public Shared Function QueryStringForProductionColumnID(ByVal columnID As Integer) As String
        ' Filters on the owning column ID only, with no ORDER BY, so the database decides the row
        ' order.
        Return "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProductionColumnID) & " = " & columnID & ")"
    End Function

#End Region

End Class
