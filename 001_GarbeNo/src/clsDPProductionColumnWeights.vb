' Holds a single free-form weight string tied to a production column by its ID. Callers create it
' with the column ID and an optional initial string, read the string through WeightString and
' replace it with SetWeightString. Clear resets both fields. The XML key constants at the end name
' the ID and the string.
Option Strict On
Option Explicit On

Imports System.Xml

Friend Class clsDPProductionColumnWeights
    Inherits clsDPObject


#Region "clsDPProductionColumnWeights Constants"
    Public Const Object_ClassNameConst As String = "clsDPProductionColumnWeights"
    Public Const Object_ClassFriendlyNameConst As String = "Production Column Weights"

    Public Const Storage_TableNameConst As String = "ProductionColumnWeights"

#End Region

#Region "clsDPProductionColumnWeights Object Members"

    'Basic data management

    Protected m_ProductionColumnID As Integer

    ''' <summary>
    ''' Stays Nothing after the parameterless constructor until Clear or SetWeightString assigns it.
    ''' The other constructor defaults it to an empty string.
    ''' </summary>
    Protected m_WeightString As String

#End Region

#Region "clsDPProductionColumnWeights Constructors and CreateNew"
    'Constructors/Destructors/Initialization code

    Public Sub New()
        MyBase.New((False))

    End Sub

    ''' <summary>
    ''' The ID is stored exactly as given, with no check that it is nonzero or refers to an existing
    ''' column.
    ''' </summary>
    Public Sub New(ByVal productionColumnID As Integer, _
                   Optional ByVal initialWeightString As String = "", _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        MyBase.New((False))

        m_ProductionColumnID = productionColumnID
        m_WeightString = initialWeightString

    End Sub

    ''' <summary>
    ''' Calls the base Clear_Object, then resets the ID to 0 and the string to empty whatever the
    ''' base returned. Only the base result is passed back.
    ''' </summary>
    Public Overrides Function Clear() As Boolean
        Dim success As Boolean

        success = Clear_Object()

        m_ProductionColumnID = 0
        m_WeightString = ""

        Clear = success
    End Function

#End Region

#Region "clsDPProductionColumnWeights Public Properties"

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.ProductionColumnWeights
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
            Object_MessageSourceText = ReportString

            If includeTypeForEmail Then
                Object_MessageSourceText = "Production Column: " & Object_MessageSourceText
            End If

        End Get
    End Property

    ''' <summary>
    ''' Only the ID appears in the text, for example "Production Column #7".
    ''' Object_MessageSourceText builds on it and adds a "Production Column: " prefix for email.
    ''' </summary>
    Public Overrides ReadOnly Property ReportString() As String
        Get
            ReportString = "Production Column #" & m_ProductionColumnID
        End Get
    End Property

    Public ReadOnly Property ProductionColumnID() As Integer
        Get
            ProductionColumnID = m_ProductionColumnID
        End Get
    End Property

    Public ReadOnly Property WeightString() As String
        Get
            WeightString = m_WeightString
        End Get
    End Property

    ''' <summary>
    ''' Always returns True. VB's &lt;&gt; treats Nothing and "" as equal, so passing "" to an
    ''' object made with New() leaves the field Nothing rather than setting it to "".
    ''' </summary>
    Public Function SetWeightString(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean

        success = True

        If value <> m_WeightString Then
            m_WeightString = value
        End If

        SetWeightString = success

    End Function


#End Region

#Region "clsDPProductionColumnWeights Xml Operations"

    Public Const s_ProductionColumnID As String = "ProductionColumnID"
    Public Const s_WeightString As String = "WeightString"

#End Region


End Class
