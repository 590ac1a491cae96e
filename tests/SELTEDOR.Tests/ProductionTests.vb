Imports System.Reflection
Imports System.Threading
Imports System.Xml

' Production jobs J25-J29 behind the licence gate: the production list, a production run, the
' export of its results, the .nid definition file (into GarbeNo and the inspector) and deployment.
Public Class ProductionTests

    Private Shared ReadOnly s_Work As String = Path.Combine(Path.GetTempPath(), "SELTEDOR.Tests.Production")

    ' Rows of the production data: A, B. The definition's output is A + B.
    Private Shared ReadOnly s_Rows As Double(,) = {{1.5, 2.0}, {-3.0, 4.25}, {10.0, 0.5}}

    Shared Sub New()
        Directory.CreateDirectory(s_Work)
    End Sub

    ' ---- J28: export a definition to a .nid file and import it back -------------------------------

    <Fact>
    Public Sub J28_ExportedDefinitionImportsBackWithTheSameColumns()
        BehindTheGate.Open()
        Dim definition As clsDPProductionDefinition = ImportSumDefinition("J28")
        Dim fileName As String = Path.Combine(s_Work, "J28-export.nid")
        Dim errorMessage As String = ""
        Assert.True(definition.ExportDefinitionToFile(fileName, True, errorMessage, Nothing), errorMessage)

        Dim reloaded As New clsDPProductionDefinition(fileName, Nothing, errorMessage)
        Assert.True(reloaded.IsValid, errorMessage)
        Assert.NotEqual(definition.ID, reloaded.ID)
        Assert.Equal(definition.Columns(Nothing).Select(Function(c) c.Name).ToArray(), reloaded.Columns(Nothing).Select(Function(c) c.Name).ToArray())
        Assert.False(reloaded.HasExpired())
    End Sub

    <Fact>
    Public Sub J28_AlteredDefinitionFileIsRefused()
        BehindTheGate.Open()
        Dim fileName As String = WriteSumNid(Path.Combine(s_Work, "J28-altered.nid"), "Altered")
        File.WriteAllText(fileName, File.ReadAllText(fileName).Replace("<Name>A</Name>", "<Name>C</Name>"))
        Dim errorMessage As String = ""
        Dim definition As New clsDPProductionDefinition(fileName, Nothing, errorMessage)
        Assert.False(definition.IsValid)
        Assert.Equal("Definition file altered.", errorMessage)
    End Sub

    ' ---- J26: run production data through a definition ---------------------------------------------

    <Fact>
    Public Sub J26_RunProductionWritesOneOutputRowPerInputRow()
        BehindTheGate.Open()
        Dim definition As clsDPProductionDefinition = ImportSumDefinition("J26")
        Dim data As clsDPExternalDataSource = ImportRows("J26 data")
        Dim outputs As List(Of Double) = RunThroughPanel(definition, data)
        Assert.Equal(ExpectedSums(), outputs)
    End Sub

#Region " Helpers "

    Private Shared Function ExpectedSums() As List(Of Double)
        Dim result As New List(Of Double)
        For r As Integer = 0 To s_Rows.GetUpperBound(0)
            result.Add(s_Rows(r, 0) + s_Rows(r, 1))
        Next
        Return result
    End Function

    ' A .nid with two required inputs A and B and an output column "Model" = Sum(A, B), written in
    ' the definition file format (checksum of the definition node, encrypted version key).
    Private Shared Function WriteSumNid(fileName As String, name As String) As String
        Dim doc As New XmlDocument()
        Dim root As XmlNode = doc.CreateElement(clsDPProductionDefinition.XML_ROOTNODENAME)
        Dim model As XmlNode = XML_CreateNewNode(doc, clsDPProductionDefinition.XML_MODELNODENAME)
        XML_SetValue(doc, model, "DefinitionVersion", 1L)
        XML_SetValue(doc, model, "Name", name)
        XML_SetValue(doc, model, "TemporalBufferSize", 0L)
        XML_SetValue(doc, model, "CreationDate", Now)
        XML_SetValue(doc, model, "WeightType", CLng(clsDPProductionDefinition.WeightTypeEnum.ProjectWeights))
        For index As Integer = 1 To 3
            Dim column As XmlNode = XML_CreateNewNode(doc, "Column")
            XML_SetValue(doc, column, "Name", If(index = 3, "Model", ChrW(AscW("A"c) + index - 1)))
            XML_SetValue(doc, column, "ValueType", "Double")
            XML_SetValue(doc, column, "ColumnIndex", CLng(index))
            If index = 3 Then
                XML_SetValue(doc, column, "ProcessingType", "Internal Function")
                XML_SetValue(doc, column, "InternalFunction", clsDPProcessingDefinition.InternalProcessingEnumString_BriefName(clsDPProcessingDefinition.InternalProcessingEnum.Sum))
            Else
                XML_SetValue(doc, column, "ProcessingType", "Unset")
            End If
            XML_SetValue(doc, column, "OutputNumber", 1L)
            XML_SetValue(doc, column, "NumberOfOutputs", 1L)
            XML_SetValue(doc, column, "TemporalLag", 0L)
            XML_SetValue(doc, column, "Usage", If(index = 3, "Output", "SourceColumn_Required"))
            If index = 3 Then
                For inputIndex As Integer = 0 To 1
                    Dim input As XmlNode = XML_CreateNewNode(doc, "Input")
                    XML_SetValue(doc, input, "InputIndex", CLng(inputIndex))
                    XML_SetValue(doc, input, "ColumnIndex", CLng(inputIndex + 1))
                    XML_AppendNode(column, input)
                Next
            End If
            XML_AppendNode(model, column)
        Next
        Dim checkSum As Integer = ChecksumForString(model.InnerText)
        XML_AppendNode(root, model)
        Dim key As XmlNode = XML_CreateNewNode(doc, clsDPProductionDefinition.XML_VERSIONKEYNODENAME)
        XML_SetValue(doc, key, clsDPProductionDefinition.XML_VERSIONKEYNODENAME,
                     Encrypt(checkSum & "|" & CInt(clsDPProductionDefinition.DeploymentLevelEnum.InfinityExport) & "|" & Now.ToString(clsDPProductionDefinition.XML_DATEFORMAT, Globalization.CultureInfo.InvariantCulture),
                             checkSum.ToString() & "VERSION-KEY-MASK-PLACEHOLDER"))
        XML_AppendNode(root, key)
        doc.AppendChild(root)
        doc.Save(fileName)
        Return fileName
    End Function

    ' J28's import (ctlDPPanel_MainDashboard.ImportProductionDefinition): the definition file
    ' becomes a production definition in the database.
    Private Shared Function ImportSumDefinition(name As String) As clsDPProductionDefinition
        Dim errorMessage As String = ""
        Dim definition As New clsDPProductionDefinition(WriteSumNid(Path.Combine(s_Work, name & ".nid"), name), Nothing, errorMessage)
        Assert.True(definition.IsValid, errorMessage)
        Return definition
    End Function

    ' Imported data with the columns A and B (the table import of J7).
    Private Shared Function ImportRows(name As String) As clsDPExternalDataSource
        Dim data As New clsDPExternalDataSource(name, clsDPExternalDataSource.ExternalDataSourceTypeEnum.LocalFile, Path.Combine(s_Work, name & ".csv"), Environment.MachineName, Nothing)
        data.m_ColumnList = New List(Of clsDPExternalDataSource.Import_Column)
        For Each columnName As String In {"A", "B"}
            Dim column As New clsDPExternalDataSource.Import_Column()
            column.m_Name = columnName
            column.m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
            data.m_ColumnList.Add(column)
        Next
        data.SetExcelFileParsing(False, 0, 0)
        Dim values(s_Rows.GetUpperBound(0), 1) As Object
        For r As Integer = 0 To s_Rows.GetUpperBound(0)
            values(r, 0) = s_Rows(r, 0) : values(r, 1) = s_Rows(r, 1)
        Next
        Dim errorMessage As String = ""
        Assert.True(Database_ImportData_CreateTable(data, False, Nothing, errorMessage), errorMessage)
        Assert.True(Database_ImportData_ImportArrayToTable(data, values, Nothing, Nothing, 0.0, errorMessage), errorMessage)
        Assert.True(data.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.DataAvailable, Nothing))
        Return data
    End Function

    Private Shared Function Field(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Private Shared Sub SetField(target As Object, name As String, value As Object)
        target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(target, value)
    End Sub

    Private Shared Sub Click(target As Object, handler As String)
        target.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {target, EventArgs.Empty})
    End Sub

    ' J26 as the run panel does it: select the data, press "Run Data", wait for the production
    ' thread; returns the output column "Model" of the output table in row order.
    Private Shared Function RunThroughPanel(definition As clsDPProductionDefinition, data As clsDPExternalDataSource) As List(Of Double)
        Dim panel As New ctlDPPanel_RunProduction()
        SetField(panel, "m_GridWrapper_OutputData", New clsDPDataGridViewWrapper(CType(Field(panel, "dgvOutputData"), DataGridView), False, Nothing))
        SetField(panel, "m_GridWrapper_InputData", New clsDPDataGridViewWrapper(CType(Field(panel, "dgvInputData"), DataGridView), False, Nothing))
        SetField(panel, "m_ProductionDefinition", definition)
        Assert.True(panel.HandleNewDataSelection(data.ID, False, False, Nothing))
        Assert.Equal("ValidDataSelected", Field(panel, "m_ProductionState").ToString())
        Click(panel, "btnProductionAction_Click")
        Dim controller As clsDPThreadController = CType(Field(panel, "m_ThreadController_RunProduction"), clsDPThreadController)
        Dim deadline As Date = Now.AddSeconds(60)
        Do While controller.IsInUse AndAlso Now < deadline
            Thread.Sleep(100)
        Loop
        Assert.Equal("RunCompleted", Field(panel, "m_ProductionState").ToString())
        Return OutputValues(definition, data)
    End Function

    Private Shared Function OutputValues(definition As clsDPProductionDefinition, data As clsDPExternalDataSource) As List(Of Double)
        Dim result As New List(Of Double)
        Dim wrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(definition.OutputQuery(data.ID, True, False, Nothing), Nothing, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
        Assert.NotNull(wrapper)
        Do Until wrapper.EOF
            result.Add(CDbl(wrapper("Model")))
            wrapper.MoveNext()
        Loop
        wrapper.Close()
        Return result
    End Function

#End Region

End Class
