Option Strict On
Option Explicit On

Imports System.Xml

Friend Class clsDPProductionColumnParameter
    Inherits clsDPObject

    'Defines a user-defined production column "parameter" value.  Note
    'that this is not themore formally-defined version of a parameter
    'specific to the Schedule report, but simply a numeric value
    'associated with a production column.  The user can store these
    'values to keep a record of, for example, the percentage they
    'forecast for the "Yield" or "Bean %", and Infinity can make that
    'data available for users to copy and paste (this is a common use
    'case).

#Region "clsDPProductionColumnParameter Constants"
    Public Const Object_ClassNameConst As String = "clsDPProductionColumnParameter"
    Public Const Object_ClassFriendlyNameConst As String = "Production Column Parameter"

    Public Const Storage_TableNameConst As String = "ProductionColumnParameters"

    Public Const XML_NODENAME As String = "Parameter"

#End Region

#Region "clsDPProductionColumnParameter Object Members"

    'Basic data management

    Protected m_ProductionColumnID As Integer
    Protected m_Name As String
    Protected m_Value As Double

#End Region

#Region "clsDPProductionColumnParameter Constructors and CreateNew"
    'Constructors/Destructors/Initialization code

    Public Sub New()
        MyBase.New((False))

    End Sub


    Public Sub New(ByRef productionColumn As clsDPProductionColumn, _
                   ByRef xmlDocument As XmlDocument, _
                   ByRef parameterNode As XmlNode, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        MyBase.New((False))

        ' The production column ID comes from the owning column, since the stored fragment holds
        ' only Name and Value. A Nothing column throws before loading.
        m_ProductionColumnID = CInt(productionColumn.ID)

        ' A failed load still yields an object, but it is marked invalid. Callers must check the
        ' flag.
        If Not LoadDefinitionFromXML(xmlDocument, parameterNode, connection) Then
            m_IsValid = False
        End If

    End Sub

    Public Sub New(ByVal productionColumnID As Integer, _
                   ByVal name As String, _
                   ByVal value As Double, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        MyBase.New((False))

        m_ProductionColumnID = productionColumnID
        m_Name = name
        m_Value = value

    End Sub

    ''' <summary>
    ''' The base is cleared first and its result is returned. Name, column ID and value are reset
    ''' regardless.
    ''' </summary>
    Public Overrides Function Clear() As Boolean
        Dim success As Boolean

        success = Clear_Object()

        m_Name = ""
        m_ProductionColumnID = 0
        m_Value = 0

        Clear = success
    End Function

#End Region

#Region "clsDPProductionColumnParameter Public Properties"

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.ProductionColumnParameter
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
    ''' Only includeTypeForEmail matters. For example, "Yield" becomes "Production Column: Yield".
    ''' </summary>
    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
        Get
            Object_MessageSourceText = ReportString

            If includeTypeForEmail Then
                Object_MessageSourceText = "Production Column: " & Object_MessageSourceText
            End If

        End Get
    End Property

    Public Overrides ReadOnly Property ReportString() As String
        Get
            ' In VB a Nothing string compares equal to "", so a Nothing name also takes the
            ' fallback.
            If m_Name <> "" Then
                ReportString = m_Name
            Else
                ' The fallback uses the record's own m_ID, not the production column ID. Record 7
                ' gives "Production Column Parameter#7", with no space before the #.
                ReportString = "Production Column Parameter#" & m_ID
            End If
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Name = m_Name
        End Get
    End Property

    ''' <summary>
    ''' Any string is accepted, including "" or Nothing, and the result is always True. An empty
    ''' name makes ReportString fall back to the record ID.
    ''' </summary>
    Public Function SetName(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean

        success = True

        ' Because Nothing equals "" here, setting "" over a Nothing name leaves m_Name as Nothing.
        If Not (m_Name = value) Then
            m_Name = value
        End If

        SetName = success

    End Function

    Public ReadOnly Property Value() As Double
        Get
            Value = m_Value
        End Get
    End Property

#End Region


#Region "clsDPProductionColumnParameter Xml Operations"

    Public Const s_ProductionColumnID As String = "ProductionColumnID"
    Public Const s_Name As String = "Name"
    Public Const s_Value As String = "Value"

    'Load basic member variable values from xml.  Does NOT do any data access.
    'Should run within a try/catch block in case a data format issue causes an exception.

    Public Function LoadDefinitionFromXML(ByRef xmlDocument As XmlDocument, ByRef parameterNode As XmlNode, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        Try
            If Not xmlDocument Is Nothing AndAlso Not parameterNode Is Nothing Then

                ' Name defaults to "" and Value to 0 when the reader supplies no value, so such a
                ' node loads as an unnamed zero.
                m_Name = XML_GetValueAsString(parameterNode, s_Name, "")
                m_Value = XML_GetValueAsDouble(parameterNode, s_Value, 0)

            Else
                success = False
            End If

        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function


    'Store xml fragment to save basic member variable values to xml.  Does NOT do any data access.

    Public Function StoreDefinitionToXML(ByRef xmlDocument As XmlDocument, _
                                         ByRef parentNode As XmlNode, _
                                         Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing _
                                        ) As Boolean

        Dim success As Boolean = True

        Try
            ' Without both a document and a parent, nothing is written and False is returned.
            If Not xmlDocument Is Nothing AndAlso Not parentNode Is Nothing Then

                Dim parameterNode As System.Xml.XmlNode

                parameterNode = XML_CreateNewNode(xmlDocument, XML_NODENAME)

                XML_SetValue(xmlDocument, parameterNode, s_Name, m_Name)
                XML_SetValue(xmlDocument, parameterNode, s_Value, m_Value)

                ' The node is attached only once fully built. An exception while setting values
                ' leaves the parent unchanged.
                XML_AppendNode(parentNode, parameterNode)

            Else
                success = False
            End If

        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

#End Region


End Class
