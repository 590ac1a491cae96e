Imports System.Globalization
Imports System.Xml
Imports GarbeNo

''' <summary>
''' GarbeNo's jobs (load a definition, score rows, list names) and the rules they rest on, on the
''' definition data\rowfunctions.nid: sources A, B (required), C (project input), D (original file
''' column); AbsA = Abs(A) (cleaned input), SumAB = A + B (calculated), PCA1 = PCA(A, B) (model
''' output), Ratio = SumAB / B and Total = Ratio + C (final outputs). The neural-network column is
''' tested on data\neural.nid. Each test loads a copy exported now (NidFiles.Export).
''' </summary>
Public Class ProductionModelTests
    Implements IDisposable

    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), "GarbeNo.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(m_Folder)
        Export(Path.Combine(DataFolder, "rowfunctions.nid"), Definition)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_Folder, True)
    End Sub

    Private ReadOnly Property Definition As String
        Get
            Return Path.Combine(m_Folder, "rowfunctions.nid")
        End Get
    End Property

    ''' <summary>
    ''' The test definition as exported hoursAgo hours ago.
    ''' </summary>
    Private Function ExportedDefinition(ByVal hoursAgo As Double, _
                                        Optional ByVal prepareModel As Action(Of XmlNode) = Nothing) As String
        Dim fileName As String = Path.Combine(m_Folder, Guid.NewGuid().ToString("N") & ".nid")
        Export(Path.Combine(DataFolder, "rowfunctions.nid"), fileName, hoursAgo, prepareModel)
        Return fileName
    End Function

    Private Shared Function Loaded(ByVal fileName As String) As ProductionModel
        Dim model As New ProductionModel()
        Assert.True(model.LoadDefinitionFile(fileName), model.GetLastErrorMessage())
        Return model
    End Function

    Private Shared Function Score(ByVal model As ProductionModel, ParamArray inputs() As Object) As String
        Dim outputs() As Object = Nothing
        Assert.True(model.GetResponse(inputs, outputs), model.GetLastErrorMessage())
        Return String.Join(";", outputs.Select(Function(value) If(value Is Nothing, "null", Convert.ToString(value, CultureInfo.InvariantCulture))))
    End Function

    <Theory>
    <InlineData(InputColumnGroupType.RequiredInputsOnly, OutputColumnGroupType.FinalOutputsOnly, "1.75;1.75")>
    <InlineData(InputColumnGroupType.RequiredInputsOnly, OutputColumnGroupType.ModelOutputsAndFinalOutputs, "2.8;1.75;1.75")>
    <InlineData(InputColumnGroupType.RequiredInputsOnly, OutputColumnGroupType.AllCalculatedValues, "7;2.8;1.75;1.75")>
    <InlineData(InputColumnGroupType.RequiredInputsOnly, OutputColumnGroupType.AdjustedInputsAndCalculatedValues, "3;7;2.8;1.75;1.75")>
    <InlineData(InputColumnGroupType.RequiredInputsOnly, OutputColumnGroupType.AllInputAndOutputValues, "3;4;3;7;2.8;1.75;1.75")>
    <InlineData(InputColumnGroupType.ProjectInputsOnly, OutputColumnGroupType.AllInputAndOutputValues, "3;4;10;3;7;2.8;1.75;11.75")>
    <InlineData(InputColumnGroupType.OriginalFileColumns, OutputColumnGroupType.AllInputAndOutputValues, "3;4;10;x;3;7;2.8;1.75;11.75")>
    Public Sub ScoresRowWithColumnGroups(ByVal inputGroup As InputColumnGroupType, ByVal outputGroup As OutputColumnGroupType, ByVal expected As String)
        Dim model As ProductionModel = Loaded(Definition)
        model.InputColumnGroup = inputGroup
        model.OutputColumnGroup = outputGroup
        Dim inputs() As Object = New Object() {"3", "4", "10", "x"}.Take(model.GetInputNameList().Length).ToArray()

        Assert.Equal(expected, Score(model, inputs))
    End Sub

    <Fact>
    Public Sub ListsInputAndOutputNames()
        Dim model As ProductionModel = Loaded(Definition)

        Assert.Equal({"A", "B"}, model.GetInputNameList())
        Assert.Equal({"Ratio", "Total"}, model.GetOutputNameList())
        model.InputColumnGroup = InputColumnGroupType.OriginalFileColumns
        model.OutputColumnGroup = OutputColumnGroupType.AllInputAndOutputValues
        Assert.Equal({"A", "B", "C", "D"}, model.GetInputNameList())
        Assert.Equal({"A", "B", "C", "D", "AbsA", "SumAB", "PCA1", "Ratio", "Total"}, model.GetOutputNameList())
    End Sub

    ' An export made without a deployment licence scores for 24 hours.
    <Theory>
    <InlineData(20.0, False)>
    <InlineData(30.0, True)>
    Public Sub ExportExpiresAfterADay(ByVal hoursAgo As Double, ByVal expired As Boolean)
        Dim model As ProductionModel = Loaded(ExportedDefinition(hoursAgo))
        Dim outputs() As Object = Nothing

        Assert.Equal(Not expired, model.GetResponse(New Object() {"3", "4"}, outputs))
        If expired Then
            Assert.Equal("Time-limited definition expired.", model.GetLastErrorMessage())
            Assert.Equal({"Ratio", "Total"}, model.GetOutputNameList())
        End If
    End Sub

    <Fact>
    Public Sub RejectsAlteredDefinition()
        Dim fileName As String = Definition
        Assert.True(New ProductionModel().LoadDefinitionFile(fileName))
        File.WriteAllText(fileName, File.ReadAllText(fileName).Replace("<InternalFunction>Div</InternalFunction>", "<InternalFunction>Prod</InternalFunction>"))
        Dim model As New ProductionModel()

        Assert.False(model.LoadDefinitionFile(fileName))
        Assert.Equal("Definition file altered.", model.GetLastErrorMessage())
        ' The stored definition, which has no key, is refused too.
        Assert.False(model.LoadDefinitionFile(Path.Combine(DataFolder, "rowfunctions.nid")))
    End Sub

    <Fact>
    Public Sub RowFunctionsPassNullsOn()
        Dim model As ProductionModel = Loaded(Definition)
        model.OutputColumnGroup = OutputColumnGroupType.AllCalculatedValues

        ' B = 0: the division gives null, and the sum of null and an unset C stays null.
        Assert.Equal("2;-1;null;null", Score(model, "2", "0"))
        ' With C given, the sum skips the null ratio.
        model.InputColumnGroup = InputColumnGroupType.ProjectInputsOnly
        Assert.Equal("2;-1;null;5", Score(model, "2", "0", "5"))
        ' A missing input value fails the row.
        Dim outputs() As Object = Nothing
        Assert.False(model.GetResponse(New Object() {"2", Nothing, "5"}, outputs))
    End Sub

    <Fact>
    Public Sub ProjectsInputsWithStoredWeights()
        Dim model As ProductionModel = Loaded(Definition)
        model.OutputColumnGroup = OutputColumnGroupType.ModelOutputsAndFinalOutputs

        ' PCA1 = (A - 1) * 0.6 + (B - 2) * 0.8
        Assert.Equal("2.8", Score(model, "3", "4").Split(";"c)(0))
        Assert.Equal("-1", Score(model, "2", "0").Split(";"c)(0))

        ' Without its weights the projection cannot start.
        Dim fileName As String = ExportedDefinition(0, Sub(definitionNode)
                                                           Dim weights As XmlNode = definitionNode.SelectSingleNode("Column[Name='PCA1']/WeightString")
                                                           weights.ParentNode.RemoveChild(weights)
                                                       End Sub)
        Dim unweighted As New ProductionModel()
        Assert.False(unweighted.LoadDefinitionFile(fileName))
        Assert.Contains("Weight string not available.", unweighted.GetLastErrorMessage())
    End Sub

    <Fact>
    Public Sub PrintsArrayByRows()
        Dim written As New StringWriter()
        Dim original As TextWriter = Console.Out
        Console.SetOut(written)
        Try
            SELTEDOR.clsJALDATIXUtility.OutputArrayToConsole(New Double() {1, 2, 3, 4, 5, 6}, 2, 3)
        Finally
            Console.SetOut(original)
        End Try

        Assert.Equal("1" & vbTab & "2" & vbTab & "3" & vbTab & vbLf & "4" & vbTab & "5" & vbTab & "6" & vbTab & vbLf, written.ToString())
    End Sub

    ''' <summary>
    ''' data\neural.nid: Model = MLP_1(A, B), 4 hidden PEs, whose best weights string the stand-in
    ''' network library gave after training on Y = A * B over A, B in {-1, -0.5, 0, 0.5, 1}. As the
    ''' deploy dialog does, the network library goes beside the definition, where GarbeNo looks.
    ''' </summary>
    <Fact>
    Public Sub RecallsNeuralNetworkColumn()
        Dim fileName As String = Path.Combine(m_Folder, "neural.nid")
        Export(Path.Combine(DataFolder, "neural.nid"), fileName)
        File.Copy(Path.Combine(TestFolder, "CSW DLLs", "64-Bit", "MLP_1.dll"), Path.Combine(m_Folder, "MLP_1.dll"))
        Dim model As ProductionModel = Loaded(fileName)

        Assert.Equal({"Model"}, model.GetOutputNameList())
        ' The trained network's own responses (targets 0.25 and -0.5).
        Assert.Equal(0.27627914248, Double.Parse(Score(model, "0.5", "0.5"), CultureInfo.InvariantCulture), 10)
        Assert.Equal(-0.54434484499, Double.Parse(Score(model, "-0.5", "1"), CultureInfo.InvariantCulture), 10)
    End Sub
End Class
