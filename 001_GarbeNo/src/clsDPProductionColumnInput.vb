' Represents one input of a production column. It pairs the input's index with a column index,
' which the field comment says points into the maximum offsets table for the column's pump column.
' An instance is built either directly from three numbers or from an XML "Input" node read under a
' parent production column. StoreDefinitionToXML writes the two indexes back as a new "Input"
' child of a given parent node. The production column ID is never read from or written to the
' node; only the constructors and Clear set it, so a reload must take it from the enclosing
' column.
Option Strict On
Option Explicit On

Imports System.Xml

Friend Class clsDPProductionColumnInput
    Inherits clsDPObject

    'Defines an input for a particular production column.

#Region "clsDPProductionColumnInput Constants"
    Public Const Object_ClassNameConst As String = "clsDPProductionColumnInput"
    Public Const Object_ClassFriendlyNameConst As String = "Production Column Input"

    Public Const Storage_TableNameConst As String = "ProductionColumnInputs"

    Public Const XML_NODENAME As String = "Input"

#End Region

#Region "clsDPProductionColumnInput Object Members"

    'Basic data management

    Protected m_ProductionColumnID As Integer
    Protected m_InputIndex As Integer
    ''' <summary>
    ''' Zero after the parameterless constructor or Clear, and also after a load whose node supplies
    ''' no value when the reader falls back to the 0 passed to it.
    ''' </summary>
    Protected m_ColumnIndex As Integer 'Column in the maximum offsets table, for the associated production column's pump column

#End Region

#Region "clsDPProductionColumnInput Constructors and Initialization"
    'Constructors/Destructors/Initialization code

    Public Sub New()
        MyBase.New((False))

    End Sub

    ''' <summary>
    ''' The ID is copied before loading so the link to the owning column survives a failed load. A
    ''' Nothing column, or an ID that CInt cannot convert to Integer, throws here before any XML is
    ''' read. A failed load only marks the object invalid and does not throw.
    ''' </summary>
    Public Sub New(ByRef productionColumn As clsDPProductionColumn, _
                   ByRef xmlDocument As XmlDocument, _
                   ByRef inputNode As XmlNode, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New((False))

        m_ProductionColumnID = CInt(productionColumn.ID)

        If Not LoadDefinitionFromXML(xmlDocument, inputNode, connection) Then
            m_IsValid = False
        End If

    End Sub

    Public Sub New(ByVal productionColumnID As Integer, _
                   ByVal inputIndex As Integer, _
                   ByVal columnIndex As Integer, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New((False))

        m_ProductionColumnID = productionColumnID
        m_InputIndex = inputIndex
        m_ColumnIndex = columnIndex
    End Sub

    ''' <summary>
    ''' Runs the base Clear_Object first and then zeroes all three fields regardless of its outcome.
    ''' The returned flag therefore reports only the base clear.
    ''' </summary>
    Public Overrides Function Clear() As Boolean
        Dim success As Boolean

        success = Clear_Object()

        m_ProductionColumnID = 0
        m_InputIndex = 0
        m_ColumnIndex = 0

        Clear = success
    End Function

#End Region

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.ProductionColumnInput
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
    ''' Only includeTypeForEmail changes the result. For column 12, input 3, it turns "Production
    ''' Column #12 Input #3" into "Production Column: Production Column #12 Input #3".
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
            ReportString = "Production Column #" & m_ProductionColumnID & " Input #" & m_InputIndex
        End Get
    End Property

    Public ReadOnly Property ColumnIndex() As Integer
        Get
            ColumnIndex = m_ColumnIndex
        End Get
    End Property

    Public ReadOnly Property InputIndex() As Integer
        Get
            InputIndex = m_InputIndex
        End Get
    End Property

    Public ReadOnly Property ProductionColumnID() As Integer
        Get
            ProductionColumnID = m_ProductionColumnID
        End Get
    End Property

#Region "clsDPProductionColumnInput Xml Operations"

    Public Const s_ProductionColumnID As String = "ProductionColumnID"
    Public Const s_InputIndex As String = "InputIndex"
    Public Const s_ColumnIndex As String = "ColumnIndex" 'Column in the maximum offsets table, for the associated production column's pump column

    'Load basic member variable values from xml.  Does NOT do any data access.
    'Should run within a try/catch block in case a data format issue causes an exception.

    Public Function LoadDefinitionFromXML(ByRef xmlDocument As XmlDocument, ByRef inputNode As XmlNode, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        Try
            ' Both arguments must be non-Nothing. Otherwise the function returns False and the
            ' indexes keep their previous values.
            If Not xmlDocument Is Nothing AndAlso Not inputNode Is Nothing Then

                ' 0 is passed as each value's default. If reading ColumnIndex throws, InputIndex
                ' has already been overwritten, so a False result can leave the object half
                ' loaded.
                m_InputIndex = XML_GetValueAsInteger(inputNode, s_InputIndex, 0)
                m_ColumnIndex = XML_GetValueAsInteger(inputNode, s_ColumnIndex, 0)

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
            If Not xmlDocument Is Nothing AndAlso Not parentNode Is Nothing Then

                Dim inputNode As System.Xml.XmlNode

                inputNode = XML_CreateNewNode(xmlDocument, XML_NODENAME)

                ' The indexes are widened with CLng for the call. ProductionColumnID is not
                ' written, matching the load side, which takes the ID from the parent column
                ' instead.
                XML_SetValue(xmlDocument, inputNode, s_InputIndex, CLng(m_InputIndex))
                XML_SetValue(xmlDocument, inputNode, s_ColumnIndex, CLng(m_ColumnIndex))

                ' The new node is attached only after both values are set. If either set call
                ' throws, nothing is appended to the parent and False is returned.
                XML_AppendNode(parentNode, inputNode)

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
