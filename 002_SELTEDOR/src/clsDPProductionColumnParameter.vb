' Represents a named numeric parameter attached to a production column, stored one row per
' parameter. Like the input records, instances are built from a database row, from an XML
' Parameter element, or from explicit values. The XML and explicit-value constructors hand
' themselves to Storage_Add at once. The name can be changed later through SetName, which routes
' the change to HandleChange, while the value has no setter. The Storage_ overrides map Name,
' ProductionColumnID and Value to table columns, with 255 passed as the name's length on both
' verify and write.
Imports System.Data.SqlClient

Friend Class clsDPProductionColumnParameter
    Inherits clsDPObject

#Region "Registered Constants (Do NOT Change)"

    ''' <summary>
    ''' The table name feeds both Storage_TableName and the shared query builders, so changing it
    ''' moves where parameters are stored and looked up.
    ''' </summary>
    Public Const Object_ClassNameConst As String = "clsDPProductionColumnParameter"
    Public Const Object_ClassFriendlyNameConst As String = "Production Column Parameter"
    Public Const Storage_TableNameConst As String = "ProductionColumnParameters"

    Public Const XML_NODENAME As String = "Parameter"


#End Region


#Region "Member Variables"

    ''' <summary>
    ''' Owner link taken from the parent object, the constructor argument or the database row, never
    ''' from XML.
    ''' </summary>
    Protected m_ProductionColumnID As Integer
    ''' <summary>
    ''' Shown by ReportString when not empty; the column is declared with length 255.
    ''' </summary>
    Protected m_Name As String
    Protected m_Value As Double

#End Region


#Region "Past Schema Constants"

#End Region

#Region "Constants And Strings"

    Public Const s_ProductionColumnID As String = "ProductionColumnID"
    Public Const s_Name As String = "Name"
    Public Const s_Value As String = "Value"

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

    'New object constructor (from xml node)
    Public Sub New(ByRef productionColumn As clsDPProductionColumn, _
                   ByRef xmlDocument As System.Xml.XmlDocument, _
                   ByRef parameterNode As System.Xml.XmlNode, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        MyBase.New(False)

        ' The parent ID comes from the passed object, not the XML, so productionColumn must not be
        ' Nothing or this line throws.
        Me.m_ProductionColumnID = productionColumn.ID
        ' A failed load marks the object invalid, and the check below then skips Storage_Add.
        If Not Me.LoadDefinitionFromXML(xmlDocument, parameterNode, connection) Then
            Me.m_IsValid = False
        End If
        If Me.m_IsValid Then
            Me.Storage_Add(connection, "")
        End If

    End Sub

    'New object constructor:
    Public Sub New(ByVal productionColumnID As Integer, _
                   ByVal name As String, _
                   ByVal value As Double, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        MyBase.New(False)

        Me.m_ProductionColumnID = productionColumnID
        ' No length check here; the 255 passed to SetStringValue on write is the only limit this
        ' class applies to the name.
        Me.m_Name = name
        Me.m_Value = value


        Me.Storage_Add(connection, "")

    End Sub

#End Region


#Region "Load from XML and Store to XML"


#End Region


#Region "Clear"

    ''' <summary>
    ''' Name becomes empty, so ReportString afterwards falls back to the ID text; the result comes
    ''' only from Clear_Object.
    ''' </summary>
    Public Overrides Function Clear() As Boolean

        Dim returnValue As Boolean

        Dim myBaseResult As Boolean

        '  clear the base object
        myBaseResult = Me.Clear_Object()

        m_Name = ""
        m_ProductionColumnID = 0
        m_Value = 0


        returnValue = myBaseResult

        Return returnValue

    End Function

#End Region

#Region "Object-Specific Property Functions"

    'Simple Name:
    Public ReadOnly Property Name() As String
        Get
            Name = Me.m_Name
        End Get
    End Property

    ''' <summary>
    ''' Returns True without calling HandleChange when the name is unchanged; otherwise the field is
    ''' updated first and HandleChange's result is returned. VB string comparison treats Nothing and
    ''' an empty string as equal, so switching between them counts as no change.
    ''' </summary>
    Public Function SetName(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean

        returnValue = True

        If Me.m_Name <> value Then
            Me.m_Name = value
            returnValue = Me.HandleChange(connection)
        End If

        SetName = returnValue

    End Function

    ''' <summary>
    ''' Read-only; the value is set only by a constructor, an XML load or a reload.
    ''' </summary>
    Public ReadOnly Property Value() As Double
        Get
            Value = Me.m_Value
        End Get
    End Property

#End Region

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Return clsDPObject.ObjectClassIDEnum.ProductionColumnParameter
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
    ''' Only includeTypeForEmail changes the text, and the prefix reads "Production Column: " for
    ''' parameters too, giving for example "Production Column: Rate".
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

    ''' <summary>
    ''' Falls back to the record ID when no name is set: with m_ID 12 and an empty name the text is
    ''' "Production Column Parameter#12".
    ''' </summary>
    Public Overrides ReadOnly Property ReportString() As String
        Get
            If Me.m_Name <> "" Then
                ReportString = Me.m_Name
            Else
                ReportString = "Production Column Parameter#" & Me.m_ID
            End If
        End Get
    End Property

#Region "Parent Record Management"
    ''' <summary>
    ''' A missing Name gives an empty string and a missing Value gives 0 through the getter
    ''' defaults; False comes only from a Nothing document or node, or an exception.
    ''' </summary>
    Public Function LoadDefinitionFromXML(ByRef xmlDocument As System.Xml.XmlDocument, ByRef parameterNode As System.Xml.XmlNode, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean

        returnValue = True
        Try
            If xmlDocument IsNot Nothing AndAlso parameterNode IsNot Nothing Then
                Me.m_Name = XML_GetValueAsString(parameterNode, s_Name, "")
                Me.m_Value = XML_GetValueAsDouble(parameterNode, s_Value, 0)


            Else
                returnValue = False
            End If
        Catch ex As System.Exception
            returnValue = False
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Writes Name and Value into a new Parameter element appended under parentNode;
    ''' ProductionColumnID is omitted because the XML constructor takes it from the parent object.
    ''' </summary>
    Public Function StoreDefinitionToXML(ByRef xmlDocument As System.Xml.XmlDocument, ByRef parentNode As System.Xml.XmlNode, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean

        returnValue = True
        Try
            If xmlDocument IsNot Nothing AndAlso parentNode IsNot Nothing Then


                Dim thisNode As System.Xml.XmlNode

                thisNode = XML_CreateNewNode(xmlDocument, XML_NODENAME)
                XML_SetValue(xmlDocument, thisNode, s_Name, Me.m_Name)
                XML_SetValue(xmlDocument, thisNode, s_Value, Me.m_Value)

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
    ''' Relies on implicit conversion of the wrapper values into String, Integer and Double; always
    ''' returns True and leaves errorMessage as passed.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Dim returnValue As Boolean

        returnValue = True
        Me.m_Name = dataWrapper.Value(Me.s_Name)
        Me.m_ProductionColumnID = dataWrapper.Value(Me.s_ProductionColumnID)
        Me.m_Value = dataWrapper.Value(Me.s_Value)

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

        ' Index on ProductionColumnID alone, the single column QueryStringForProductionColumnID
        ' filters on.
        Database_VerifyIndexWithCheck(returnValue, 1, Me.Storage_TableName, connection, errorMessage, s_ProductionColumnID)

        Storage_VerifyIndices_ClassSpecific = returnValue

    End Function


    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)


        ' The name column is a 255-character string with an empty default; the integer and double
        ' columns default to 0.
        Storage_VerifyColumn_String(success, connection, s_Name, 255, errorMessage, tableChanged, "")
        Storage_VerifyColumn_Integer(success, connection, s_ProductionColumnID, errorMessage, tableChanged, 0)
        Storage_VerifyColumn_Double(success, connection, s_Value, errorMessage, tableChanged, 0)

    End Sub

    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim returnValue As Boolean

        returnValue = True
        ' The name goes through SetStringValue with the same 255 as the column definition, while
        ' the numeric fields are assigned directly.
        dataWrapper.SetStringValue(s_Name, Me.m_Name, 255)

        dataWrapper.Value(Me.s_ProductionColumnID) = Me.m_ProductionColumnID
        dataWrapper.Value(Me.s_Value) = Me.m_Value


        Storage_Write_ClassSpecific = returnValue

    End Function

    Public Shared Function QueryStringForID(ByVal id As Integer) As String
        ' For id 5 this builds "SELECT * FROM ProductionColumnParameters WHERE " followed by the
        ' ID column name and " = 5".
        Return "SELECT * FROM " & Storage_TableNameConst & " WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID) & " = " & id
    End Function

    Public Shared Function QueryStringForProductionColumnID(ByVal columnID As Integer) As String
        ' No ORDER BY, so the database decides the order of the returned parameters, unlike the
        ' input query that sorts by InputIndex.
        Return "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProductionColumnID) & " = " & columnID & ")"
    End Function

#End Region


End Class
