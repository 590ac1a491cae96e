' Represents one input mapping of a production column as a stored record, tying a production
' column ID to an input index and a column index. Instances come from a database row through the
' data-wrapper constructor, from an XML Input element through the XML constructor, or from
' explicit values. The XML and explicit-value constructors hand the new object to Storage_Add
' right away. The overridden Storage_ hooks read, write and verify the three integer columns under
' the same name constants. The shared query builders fetch one row by ID, or all inputs of a
' column in input-index order.
Imports System.Data.SqlClient

Friend Class clsDPProductionColumnInput
    Inherits clsDPObject

#Region "Registered Constants (Do NOT Change)"

    ''' <summary>
    ''' These names are returned by the class-name properties. The table name is used both by
    ''' Storage_TableName and by the shared query builders, so changing it moves where records are
    ''' stored and looked up.
    ''' </summary>
    Public Const Object_ClassNameConst As String = "clsDPProductionColumnInput"
    Public Const Object_ClassFriendlyNameConst As String = "Production Column Input"
    Public Const Storage_TableNameConst As String = "ProductionColumnInputs"

    ''' <summary>
    ''' Element name under which StoreDefinitionToXML writes each input.
    ''' </summary>
    Public Const XML_NODENAME As String = "Input"


#End Region


#Region "Member Variables"

    ''' <summary>
    ''' Link to the owning production column; it is never read from or written to XML, only taken
    ''' from the parent object, the constructor argument or the database row.
    ''' </summary>
    Protected m_ProductionColumnID As Integer
    Protected m_InputIndex As Integer
    Protected m_ColumnIndex As Integer

#End Region


#Region "Past Schema Constants"

#End Region

#Region "Constants And Strings"

    ''' <summary>
    ''' Column names in the table and value names in XML; the reload, write and table-verify hooks
    ''' all use these same constants, so the row read back matches the row written.
    ''' </summary>
    Public Const s_ProductionColumnID As String = "ProductionColumnID"
    Public Const s_InputIndex As String = "InputIndex"
    Public Const s_ColumnIndex As String = "ColumnIndex"

#End Region


#Region "Constructors"

    Public Sub New()
        MyBase.New(False)

    End Sub

    'Constructor given data wrapper:
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)

        ' Unlike the XML and explicit-value constructors, this one does not call Storage_Add; the
        ' empty string is passed as the error-message argument.
        MyBase.New(False)

        Me.Storage_Reload(dataWrapper, "")

    End Sub

    'New object constructor (from xml node)
    Public Sub New(ByRef productionColumn As clsDPProductionColumn, _
                   ByRef xmlDocument As System.Xml.XmlDocument, _
                   ByRef inputNode As System.Xml.XmlNode, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        MyBase.New(False)

        ' The parent ID is set before loading because the XML holds only the two indices;
        ' productionColumn must not be Nothing or this line throws before any validity check.
        Me.m_ProductionColumnID = productionColumn.ID
        ' A load failure (Nothing document or node, or an exception while reading) marks the
        ' object invalid, and the check below then skips Storage_Add for bad XML.
        If Not Me.LoadDefinitionFromXML(xmlDocument, inputNode, connection) Then
            Me.m_IsValid = False
        End If
        If Me.m_IsValid Then
            Me.Storage_Add(connection, "")
        End If

    End Sub

    'New object constructor:
    Public Sub New(ByVal productionColumnID As Integer, _
                   ByVal inputIndex As Integer, _
                   ByVal columnIndex As Integer, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        MyBase.New(False)

        ' No range checks are made: any integers, including zero or negatives, are accepted and
        ' passed on to Storage_Add.
        Me.m_ProductionColumnID = productionColumnID
        Me.m_InputIndex = inputIndex
        Me.m_ColumnIndex = columnIndex

        Me.Storage_Add(connection, "")

    End Sub

#End Region


#Region "Load from XML and Store to XML"


#End Region


#Region "Clear"

    ''' <summary>
    ''' Resets the base state through Clear_Object, then zeroes the three fields; the returned
    ''' result reflects only the base clear.
    ''' </summary>
    Public Overrides Function Clear() As Boolean

        Dim returnValue As Boolean

        Dim myBaseResult As Boolean

        '  clear the base object
        myBaseResult = Me.Clear_Object()

        m_ProductionColumnID = 0
        m_InputIndex = 0
        m_ColumnIndex = 0

        returnValue = myBaseResult

        Return returnValue

    End Function

#End Region

#Region "Object-Specific Property Functions"

#End Region

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Return clsDPObject.ObjectClassIDEnum.ProductionColumnInput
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

    ''' <summary>
    ''' Only includeTypeForEmail changes the text: for column 7, input 2 it yields "Production
    ''' Column: Production Column #7 Input #2", otherwise just the report string.
    ''' </summary>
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
            Return "Production Column #" & Me.m_ProductionColumnID & " Input #" & Me.m_InputIndex
        End Get
    End Property

    Public ReadOnly Property ColumnIndex() As Integer
        Get
            Return Me.m_ColumnIndex
        End Get
    End Property

    Public ReadOnly Property InputIndex() As Integer
        Get
            Return Me.m_InputIndex
        End Get
    End Property

    Public ReadOnly Property ProductionColumnID() As Integer
        Get
            Return Me.m_ProductionColumnID
        End Get
    End Property

#Region "Parent Record Management"
    ''' <summary>
    ''' Missing InputIndex or ColumnIndex values fall back to 0 through the XML_GetValueAsInteger
    ''' default, so a bare Input element still loads as input 0 mapped to column 0. Only a Nothing
    ''' document or node, or an exception, returns False.
    ''' </summary>
    Public Function LoadDefinitionFromXML(ByRef xmlDocument As System.Xml.XmlDocument, ByRef inputNode As System.Xml.XmlNode, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean

        returnValue = True
        Try
            If xmlDocument IsNot Nothing AndAlso inputNode IsNot Nothing Then
                m_InputIndex = XML_GetValueAsInteger(inputNode, s_InputIndex, 0)
                m_ColumnIndex = XML_GetValueAsInteger(inputNode, s_ColumnIndex, 0)


            Else
                returnValue = False
            End If
        Catch ex As System.Exception
            returnValue = False
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Builds one Input element with the two indices and appends it to parentNode; the production
    ''' column ID is left out because the XML constructor takes it from the parent object instead.
    ''' Returns False when either argument is Nothing or anything throws.
    ''' </summary>
    Public Function StoreDefinitionToXML(ByRef xmlDocument As System.Xml.XmlDocument, ByRef parentNode As System.Xml.XmlNode, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean

        returnValue = True
        Try
            If xmlDocument IsNot Nothing AndAlso parentNode IsNot Nothing Then


                Dim thisNode As System.Xml.XmlNode

                thisNode = XML_CreateNewNode(xmlDocument, XML_NODENAME)
                XML_SetValue(xmlDocument, thisNode, s_InputIndex, m_InputIndex)
                XML_SetValue(xmlDocument, thisNode, s_ColumnIndex, m_ColumnIndex)

                XML_AppendNode(parentNode, thisNode)
            Else
                returnValue = False
            End If
        Catch ex As Exception
            returnValue = False
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Always reports True; a value that CType cannot turn into an Integer raises an exception
    ''' instead of producing False, and errorMessage is left as passed.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Dim returnValue As Boolean

        returnValue = True
        Me.m_ProductionColumnID = CType(dataWrapper.Value(Me.s_ProductionColumnID), Integer)
        Me.m_InputIndex = CType(dataWrapper.Value(Me.s_InputIndex), Integer)
        Me.m_ColumnIndex = CType(dataWrapper.Value(Me.s_ColumnIndex), Integer)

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

        ' Index over the pair ProductionColumnID and InputIndex, the same columns
        ' QueryStringForProductionColumnID filters and sorts on.
        Database_VerifyIndexWithCheck(returnValue, 1, Me.Storage_TableName, connection, errorMessage, s_ProductionColumnID, s_InputIndex)

        Storage_VerifyIndices_ClassSpecific = returnValue

    End Function


    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

        ' Each call checks one integer column with default 0, passing success and tableChanged
        ' along by reference.
        Storage_VerifyColumn_Integer(success, connection, s_ProductionColumnID, errorMessage, tableChanged, 0)
        Storage_VerifyColumn_Integer(success, connection, s_InputIndex, errorMessage, tableChanged, 0)
        Storage_VerifyColumn_Integer(success, connection, s_ColumnIndex, errorMessage, tableChanged, 0)

    End Sub

    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim returnValue As Boolean

        returnValue = True

        ' Writes the same three columns that Storage_Reload_ClassSpecific reads, so a write
        ' followed by a reload returns the same values.
        dataWrapper.Value(Me.s_ProductionColumnID) = Me.m_ProductionColumnID
        dataWrapper.Value(Me.s_InputIndex) = Me.m_InputIndex
        dataWrapper.Value(Me.s_ColumnIndex) = Me.m_ColumnIndex


        Storage_Write_ClassSpecific = returnValue

    End Function

    Public Shared Function QueryStringForID(ByVal id As Integer) As String
        ' For id 5 this gives "SELECT * FROM ProductionColumnInputs WHERE " followed by the name
        ' ConstructColumnNameForQuery returns for s_ID and then " = 5"; the integer is
        ' concatenated directly into the text.
        Return "SELECT * FROM " & Storage_TableNameConst & " WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID) & " = " & id
    End Function

    Public Shared Function QueryStringForProductionColumnID(ByVal columnID As Integer) As String
        ' Returns every input of one production column sorted by InputIndex, so callers receive
        ' inputs in index order; for columnID 3 the filter is ProductionColumnID = 3.
        Return "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProductionColumnID) & " = " & columnID & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_InputIndex)
    End Function

#End Region


End Class
