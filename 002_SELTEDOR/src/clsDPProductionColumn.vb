' Declares the constants and fields shared by every part of this class, which builds on
' clsDPCalculationObject for its calculation methods. The fields hold what is stored for each
' column: its name, type, position, processing kind, outputs, lag and usage. They also hold data
' loaded on demand (inputs, parameters, weights), the in-memory row value, and the owning
' production definition. The string constants name the XML elements, and a few of them name
' database fields.
Imports System.IO
Imports System.Xml
Imports JALDATIX.DimensionReduction
Imports SELTEDOR
Imports VB = Microsoft.VisualBasic

Partial Friend Class clsDPProductionColumn
    Inherits clsDPCalculationObject

#Region " Properties and Variables"

    Public Const Object_ClassNameConst As String = "clsDPProductionColumn"
    Public Const Object_ClassFriendlyNameConst As String = "Production Column"
    Public Const Storage_TableNameConst As String = "ProductionColumns"
    Public Const XML_NODENAME As String = "Column"

    Protected m_Name As String
    Protected m_ValueType As clsDPProjectColumn.ValueTypeEnum
    Protected m_ProductionDefinitionID As Integer
    ''' <summary>
    ''' Column indexes start at 1; an index of 0 or less is how lookups in the production definition
    ''' signal that a column was not found.
    ''' </summary>
    Protected m_ColumnIndex As Integer
    Protected m_ProcessingType As clsDPProcessingDefinition.ProcessingTypeEnum
    ''' <summary>
    ''' Read according to the processing type: a function ID, a production support ID, or a network
    ''' ID.
    ''' </summary>
    Protected m_InternalID As Integer
    ''' <summary>
    ''' Holds the file name, then "|" and the encrypted password, for internal network DLLs.
    ''' </summary>
    Protected m_DLLName As String
    ''' <summary>
    ''' May hold two parts separated by "|", which the EncodedValue property returns separately.
    ''' </summary>
    Protected m_EncodedValue As String
    ''' <summary>
    ''' Output numbers start at 1, and only the column with output number 1 computes the results for
    ''' its whole set of sibling columns.
    ''' </summary>
    Protected m_OutputNumber As Integer
    Protected m_NumberOfOutputs As Integer
    Protected m_TemporalLag As Integer
    Protected m_Usage As ColumnUsageEnum

    Protected m_Value As Object 'This property is used just while the object is in memory and is not stored in the database

    'These values are pulled from the database only when needed
    Protected m_Inputs As List(Of clsDPProductionColumnInput)
    Protected m_Parameters As List(Of clsDPProductionColumnParameter)
    Protected m_ProjectColumnID As Integer
    Protected m_TaskID As Integer
    Protected m_ExperimentColumnID As Integer

    ' Storage used during calculation
    Protected m_ProductionDefinition As clsDPProductionDefinition

    ' These values are reloaded from the database only when needed
    Protected m_ColumnWeights As clsDPProductionColumnWeights

    ' Variables used for XML file storage
    Public Const s_Name As String = "Name"
    Public Const s_ValueType As String = "ValueType"
    Public Const s_ProductionDefinitionID As String = "ProductionDefinitionID"
    Public Const s_ColumnIndex As String = "ColumnIndex"
    Public Const s_ProcessingType As String = "ProcessingType"
    Public Const s_InternalID As String = "InternalID"
    ''' <summary>
    ''' The database field for the encoded value has a different name from the XML element
    ''' s_XML_EncodedValue.
    ''' </summary>
    Public Const s_DB_EncodedValue As String = "StringParameter"
    Public Const s_DLLName As String = "DLLName"
    Public Const s_OutputNumber As String = "OutputNumber"
    Public Const s_NumberOfOutputs As String = "NumberOfOutputs"
    Public Const s_TemporalLag As String = "TemporalLag"
    Public Const s_Usage As String = "Usage"

    Public Const s_XML_InternalFunction As String = "InternalFunction"
    Public Const s_XML_ProductionFunction As String = "ProductionFunction"
    Public Const s_XML_InternalNetwork As String = "InternalNetwork"
    Public Const s_XML_WeightString As String = "WeightString"
    Public Const s_XML_EncodedValue As String = "EncodedValue"

#End Region

End Class
