Imports System.Globalization
Imports System.Xml

''' <summary>
''' Gives a definition in data\ a new version key, as the .nid file format has it: the element
''' VersionKey holds Encrypt("checksum|deployment level|date", checksum &amp; mask), the checksum being
''' ChecksumForString of the ProductionDefinition node's text (modNDEncryption, linked from 001).
''' </summary>
Public Module NidFiles
    Public Const VersionKeyMask As String = "VERSION-KEY-MASK-PLACEHOLDER"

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
    ''' Writes the definition of sourceFile with a key for deploymentLevel and deploymentDate to
    ''' targetFile. prepareModel, when given, changes the definition before the key is made.
    ''' </summary>
    Public Sub Stamp(ByVal sourceFile As String, ByVal targetFile As String, ByVal deploymentLevel As Integer, _
                     ByVal deploymentDate As Date, Optional ByVal prepareModel As Action(Of XmlNode) = Nothing)
        Dim document As New XmlDocument()
        document.Load(sourceFile)
        Dim root As XmlNode = document.DocumentElement
        Dim oldKey As XmlNode = root.Item("VersionKey")
        If oldKey IsNot Nothing Then root.RemoveChild(oldKey)

        Dim model As XmlNode = root.Item("ProductionDefinition")
        If prepareModel IsNot Nothing Then prepareModel(model)
        Dim checkSum As Integer = ChecksumForString(model.InnerText)
        Dim key As String = checkSum.ToString() & "|" & deploymentLevel.ToString() & "|" & _
                            deploymentDate.ToString("yyyy-MM-dd hh:mm:ss tt", CultureInfo.InvariantCulture)

        Dim keyNode As XmlNode = document.CreateElement("VersionKey")
        Dim valueNode As XmlNode = document.CreateElement("VersionKey")
        valueNode.InnerText = Encrypt(key, checkSum.ToString() & VersionKeyMask)
        keyNode.AppendChild(valueNode)
        root.AppendChild(keyNode)

        document.Save(targetFile)
    End Sub
End Module
