Imports System.Globalization
Imports System.Xml

''' <summary>
''' The definitions in data\ are stored without a version key. A test gives its copy the key that
''' SELTEDOR's export gives without a deployment licence (clsDPProductionDefinition.DeploymentLevel
''' with forExportOnly): level InfinityExport and the time of the export, in the .nid file format: the
''' element VersionKey holds Encrypt("checksum|level|date", checksum &amp; mask), the checksum being
''' ChecksumForString of the ProductionDefinition node's text (modNDEncryption, linked from 001).
''' </summary>
Public Module NidFiles
    Public Const VersionKeyMask As String = "VERSION-KEY-MASK-PLACEHOLDER"
    ''' <summary>clsDPProductionDefinition.DeploymentLevelEnum.InfinityExport, valid for 24 hours.</summary>
    Private Const InfinityExport As Integer = 1

    ''' <summary>
    ''' The folder the tests were built into (not the runner's shadow copy), which also holds
    ''' GarbeNoInspector.exe.
    ''' </summary>
    Public ReadOnly Property TestFolder As String
        Get
            Return Path.GetDirectoryName(New Uri(GetType(NidFiles).Assembly.CodeBase).LocalPath)
        End Get
    End Property

    Public ReadOnly Property DataFolder As String
        Get
            Return Path.Combine(TestFolder, "data")
        End Get
    End Property

    ''' <summary>
    ''' Writes the definition of sourceFile to targetFile with the key of an export made hoursAgo
    ''' hours ago. prepareModel, when given, changes the definition before the key is made.
    ''' </summary>
    Public Sub Export(ByVal sourceFile As String, ByVal targetFile As String, Optional ByVal hoursAgo As Double = 0, _
                      Optional ByVal prepareModel As Action(Of XmlNode) = Nothing)
        Dim document As New XmlDocument()
        document.Load(sourceFile)
        Dim root As XmlNode = document.DocumentElement

        Dim model As XmlNode = root.Item("ProductionDefinition")
        If prepareModel IsNot Nothing Then prepareModel(model)
        Dim checkSum As Integer = ChecksumForString(model.InnerText)
        Dim key As String = checkSum.ToString() & "|" & InfinityExport.ToString() & "|" & _
                            Date.Now.AddHours(-hoursAgo).ToString("yyyy-MM-dd hh:mm:ss tt", CultureInfo.InvariantCulture)

        Dim keyNode As XmlNode = document.CreateElement("VersionKey")
        Dim valueNode As XmlNode = document.CreateElement("VersionKey")
        valueNode.InnerText = Encrypt(key, checkSum.ToString() & VersionKeyMask)
        keyNode.AppendChild(valueNode)
        root.AppendChild(keyNode)

        document.Save(targetFile)
    End Sub
End Module
