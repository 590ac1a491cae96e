' Reads and writes typed values as named children of XML nodes, and compares in-memory values with
' those stored under a node while building a text report of mismatches. Writers always append a
' new element that holds the value as text. Readers take a child element of that name first, then
' an attribute, and return a default only when both are absent. The comparers are meant to run in
' a series over the fields of one node, sharing one allValuesMatch flag, which they only ever
' clear, and one report string they extend line by line.
Imports System.Globalization

Module modNDXML

#Region "Constants"
    ''' <summary>
    ''' CompareValueToXML_Double rounds both sides to this many decimals before comparing. So
    ''' 1.0000001 and 1.0000004 both become 1 and match, while 1.000001 and 1.000002 do not.
    ''' </summary>
    Public Const COMPARE_DOUBLE_DECIMALS As Integer = 6
#End Region

#Region "XML I/O Utilities"
    '--- XML Utilities

    Public Sub XML_AppendNode(ByRef parentNode As System.Xml.XmlNode, ByRef childNode As System.Xml.XmlNode)
        '****************************************************************************
        'XML_AppendNode()
        '
        '****************************************************************************
        parentNode.AppendChild(childNode)
    End Sub

    ''' <summary>
    ''' The element is created but not attached; the caller must append it, for instance with
    ''' XML_AppendNode. parentNode must be the document that owns the intended parent, because
    ''' System.Xml rejects appending a node created by another document.
    ''' </summary>
    Public Function XML_CreateNewNode(ByRef parentNode As System.Xml.XmlDocument, ByVal name As String) As System.Xml.XmlNode
        '****************************************************************************
        'XML_CreateNewNode()
        '
        '****************************************************************************
        Dim newNode As System.Xml.XmlNode

        newNode = parentNode.CreateElement(name)
        Return newNode
    End Function

    ''' <summary>
    ''' Looks only at direct children, so a matching grandchild is not counted. Text and comment
    ''' nodes are named #text or #comment and so never match an element name; no matches gives 0.
    ''' </summary>
    Public Function XML_GetChildNodeNameCount(ByRef parentNode As System.Xml.XmlNode, ByVal name As String) As Integer
        '****************************************************************************
        'XML_GetChildNodeNameCount()
        '
        '****************************************************************************
        Dim count As Integer = 0
        Dim node As System.Xml.XmlNode

        For Each node In parentNode.ChildNodes
            If node.Name = name Then
                count += 1
            End If
        Next

        Return count
    End Function

    ''' <summary>
    ''' occurance counts from 1. A value of 0 or less returns the first child element named name via
    ''' Item, and n of 1 or more returns the n-th matching direct child, so 0 and 1 give the same
    ''' node. Fewer than n matches returns Nothing; for example, occurance 3 counts down to 2, 1,
    ''' then 0 at the third match.
    ''' </summary>
    Public Function XML_GetChildNode(ByRef parentNode As System.Xml.XmlNode, ByVal name As String, Optional ByVal occurance As Integer = 0) As System.Xml.XmlNode
        '****************************************************************************
        'XML_GetChildNode()
        '
        '****************************************************************************
        If occurance < 1 Then
            Return parentNode.Item(name)
        Else
            For Each node As System.Xml.XmlNode In parentNode.ChildNodes
                If node.Name = name Then
                    occurance -= 1
                    If occurance = 0 Then Return node
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' A document's only element child is its root, so the first lookup succeeds only when name is
    ''' the root's own name. Any other name is searched among the root's direct children, which
    ''' requires the document to have a root element.
    ''' </summary>
    Public Function XML_GetChildNodeFromDocument(ByRef parentDoc As System.Xml.XmlDocument, ByVal name As String) As System.Xml.XmlNode
        '****************************************************************************
        'XML_GetChildNodeFromDocument()
        '
        '****************************************************************************
        Dim node As System.Xml.XmlNode

        node = parentDoc.Item(name)
        ' Falls back to searching one level below the document's root element.
        If node Is Nothing Then node = parentDoc.DocumentElement.Item(name)

        Return node
    End Function

    ''' <summary>
    ''' An element of that name takes precedence over an attribute of that name. CBool reads True or
    ''' False in any letter case and reads numeric text as True when nonzero. Other text, including
    ''' an empty element, throws instead of returning defaultValue, which applies only when neither
    ''' element nor attribute exists.
    ''' </summary>
    Public Function XML_GetValueAsBoolean(ByRef parentNode As System.Xml.XmlNode, ByVal name As String, Optional ByVal defaultValue As Boolean = False) As Boolean
        '****************************************************************************
        'XML_GetValueAsBoolean()
        'Extracts the value of a Boolean XML element/attribute.
        '****************************************************************************
        Dim child As System.Xml.XmlNode

        child = parentNode.Item(name)
        ' Attributes is Nothing for nodes that are not elements, such as a document. Such a
        ' parentNode therefore works here, and in the other readers, only when the child element
        ' exists.
        If child Is Nothing Then child = parentNode.Attributes.GetNamedItem(name)

        If Not (child Is Nothing) Then
            Return CBool(child.InnerText)
        Else
            Return defaultValue
        End If

    End Function
    ''' <summary>
    ''' Unlike the other readers, this never throws on bad text and takes no default. An absent node
    ''' and unreadable text both yield Date.FromOADate(0), the OLE Automation zero date at midnight.
    ''' </summary>
    Public Function XML_GetValueAsDate(ByRef parentNode As System.Xml.XmlNode, ByVal name As String, Optional ByVal correctTimeOnlyValues As Boolean = True) As Date
        '****************************************************************************
        'XML_GetValueAsDate()
        'Extracts the value of a DateTime XML element/attribute.

        'NOTE: Somehow dates that are time only (3:43 PM 1/1/1900) disappear when
        'round-tripped through here. I've tried doing all sorts of double reads from 
        'the XML file to try and verify where the problem is coming from, but it seems
        'to arise here. Anyway, if you set correctTimeOnlyValues to true (default is true)
        'then time only dates will be returned correctly
        '****************************************************************************
        Dim value As Date
        Dim node As System.Xml.XmlNode

        node = parentNode.Item(name)
        If node Is Nothing Then node = parentNode.Attributes.GetNamedItem(name)

        If Not (node Is Nothing) Then
            value = Date.FromOADate(0)
            If Not Date.TryParse(node.InnerText, CultureInfo.InvariantCulture, DateTimeStyles.None, value) Then
                ' TryParse leaves Date.MinValue in value when it fails, so the zero OLE date is
                ' restored here. Without this, unreadable text would come back as Date.MinValue
                ' whenever correctTimeOnlyValues is False.
                value = Date.FromOADate(0)
            End If

            ' A time-only Date is written by XML_SetValue on Date.MinValue's day, and such a value
            ' keeps its time but moves to the OLE zero day: MinValue's day at 15:43 becomes
            ' FromOADate(0) plus 15:43. Text holding a time alone does not reach this branch,
            ' because TryParse gives it today's date.
            If correctTimeOnlyValues AndAlso (value.Date = Date.MinValue.Date) Then
                value = Date.FromOADate(0) + value.TimeOfDay
            End If
        Else
            value = Date.FromOADate(0)
        End If

        Return value
    End Function
    ''' <summary>
    ''' Parsing uses the invariant culture, matching the Double writer, so stored text 1.5 reads
    ''' back as 1.5 under any regional setting. Empty or non-numeric text throws rather than falling
    ''' back to defaultValue.
    ''' </summary>
    Public Function XML_GetValueAsDouble(ByRef parentNode As System.Xml.XmlNode, ByVal name As String, Optional ByVal defaultValue As Double = 0.0) As Double
        '****************************************************************************
        'XML_GetValueAsDouble()
        'Extracts the value of a Double XML element/attribute.
        '****************************************************************************
        Dim child As System.Xml.XmlNode

        child = parentNode.Item(name)
        If child Is Nothing Then child = parentNode.Attributes.GetNamedItem(name)

        If Not (child Is Nothing) Then
            Return Double.Parse(child.InnerText, CultureInfo.InvariantCulture)
        Else
            Return defaultValue
        End If

    End Function
    ''' <summary>
    ''' CInt rounds fractional text half to even, so 2.5 reads as 2 and 3.5 as 4; non-numeric text
    ''' or text outside the Integer range throws. Integers are written through the Long overload of
    ''' XML_SetValue by widening, so a stored Long reads back here only if it fits in an Integer.
    ''' </summary>
    Public Function XML_GetValueAsInteger(ByRef parentNode As System.Xml.XmlNode, ByVal name As String, Optional ByVal defaultValue As Integer = 0) As Integer
        '****************************************************************************
        'XML_GetValueAsInteger()
        'Extracts the value of an Integer XML element/attribute.
        '****************************************************************************
        Dim child As System.Xml.XmlNode

        child = parentNode.Item(name)
        If child Is Nothing Then child = parentNode.Attributes.GetNamedItem(name)

        If Not (child Is Nothing) Then
            Return CInt(child.InnerText)
        Else
            Return defaultValue
        End If

    End Function
    ''' <summary>
    ''' An element that exists but is empty returns an empty string, not defaultValue, and nested
    ''' markup is flattened into its concatenated text.
    ''' </summary>
    Public Function XML_GetValueAsString(ByRef parentNode As System.Xml.XmlNode, ByVal name As String, Optional ByVal defaultValue As String = "") As String
        '****************************************************************************
        'XML_GetValueAsString()
        'Extracts the value of a String XML element/attribute.
        '****************************************************************************
        Dim child As System.Xml.XmlNode

        child = parentNode.Item(name)
        If child Is Nothing Then child = parentNode.Attributes.GetNamedItem(name)

        If Not (child Is Nothing) Then
            Return child.InnerText
        Else
            Return defaultValue
        End If

    End Function

    ''' <summary>
    ''' Like every XML_SetValue overload, this appends a new element and never updates an existing
    ''' one. Writing the same name twice leaves two children, and the readers, which use Item,
    ''' return the first. xmlState must own parentNode, and the value is written as True or False.
    ''' </summary>
    Public Sub XML_SetValue(ByRef xmlState As System.Xml.XmlDocument, ByRef parentNode As System.Xml.XmlNode, _
                            ByVal name As String, ByVal booleanValue As Boolean)
        '****************************************************************************
        'XML_SetValue()
        'Sets the value of a Boolean XML element/attribute.
        '****************************************************************************
        Dim childNode As System.Xml.XmlNode

        childNode = xmlState.CreateElement(name)
        childNode.InnerText = booleanValue.ToString(CultureInfo.InvariantCulture)
        parentNode.AppendChild(childNode)
    End Sub
    ''' <summary>
    ''' The invariant format writes month/day/year and a 24-hour time in whole seconds, which the
    ''' invariant TryParse in XML_GetValueAsDate reads back. Fractions of a second are not written,
    ''' so they do not survive a round trip.
    ''' </summary>
    Public Sub XML_SetValue(ByRef xmlState As System.Xml.XmlDocument, ByRef parentNode As System.Xml.XmlNode, _
                            ByVal name As String, ByVal dateValue As Date)
        '****************************************************************************
        'XML_SetValue()
        'Sets the value of a Date XML element/attribute.
        '****************************************************************************
        Dim childNode As System.Xml.XmlNode
 
        childNode = xmlState.CreateElement(name)
        childNode.InnerText = dateValue.ToString(CultureInfo.InvariantCulture)
        parentNode.AppendChild(childNode)
    End Sub
    ''' <summary>
    ''' The invariant culture always writes a period as the decimal separator, which
    ''' XML_GetValueAsDouble and CompareValueToXML_Double parse the same way.
    ''' </summary>
    Public Sub XML_SetValue(ByRef xmlState As System.Xml.XmlDocument, ByRef parentNode As System.Xml.XmlNode, _
                            ByVal name As String, ByVal doubleValue As Double)
        '****************************************************************************
        'XML_SetValue()
        'Sets the value of a Double XML element/attribute.
        '****************************************************************************
        Dim childNode As System.Xml.XmlNode

        childNode = xmlState.CreateElement(name)
        childNode.InnerText = doubleValue.ToString(CultureInfo.InvariantCulture)
        parentNode.AppendChild(childNode)

    End Sub
    Public Sub XML_SetValue(ByRef xmlState As System.Xml.XmlDocument, ByRef parentNode As System.Xml.XmlNode, _
                                                 ByVal name As String, ByVal longValue As Long)
        '****************************************************************************
        'XML_SetValue()
        'Sets the value of an Long XML element/attribute.
        '****************************************************************************
        Dim childNode As System.Xml.XmlNode

        childNode = xmlState.CreateElement(name)
        childNode.InnerText = longValue.ToString(CultureInfo.InvariantCulture)
        parentNode.AppendChild(childNode)
    End Sub
    ''' <summary>
    ''' Setting InnerText escapes markup characters, so text containing &lt; or &amp; is stored as
    ''' text and read back unchanged by XML_GetValueAsString.
    ''' </summary>
    Public Sub XML_SetValue(ByRef xmlState As System.Xml.XmlDocument, ByRef parentNode As System.Xml.XmlNode, _
                            ByVal name As String, ByVal stringValue As String)
        '****************************************************************************
        'XML_SetValue()
        'Sets the value of a String XML element/attribute.
        '****************************************************************************
        Dim childNode As System.Xml.XmlNode

        childNode = xmlState.CreateElement(name)
        childNode.InnerText = stringValue
        parentNode.AppendChild(childNode)
    End Sub

#End Region

#Region "XML-to-Value Comparers"
    '-------------------------------------------------------------------------------------
    'XML-to-Value Comparers
    '-------------------------------------------------------------------------------------
    Public Function CompareValueToXML_Date(ByVal node As System.Xml.XmlNode, ByVal name As String, ByVal value As Date, ByRef nodeFound As Boolean, ByRef nodeValuesMatch As Boolean, ByRef allValuesMatch As Boolean, _
                                              ByRef reportString As String, ByVal reportStringLabel As String, Optional ByVal compareDateOnly As Boolean = False) As Boolean

        ' Returns False only when node is Nothing; a missing child or a mismatch still returns
        ' True. Those outcomes are reported through nodeFound and nodeValuesMatch, which each call
        ' resets. allValuesMatch is only ever set to False, so the caller sets it True before a
        ' series of comparisons. Unlike the readers, the comparers look only at child elements,
        ' never attributes.
        Dim child As System.Xml.XmlNode

        'Set defaults
        Dim bRet As Boolean = True
        nodeFound = False
        nodeValuesMatch = False

        If Not node Is Nothing Then
            child = node.Item(name)

            If Not (child Is Nothing) Then
                nodeFound = True
                Dim sValueFromXML As Date
                ' Parsing is invariant to match the writer and throws on text it cannot read as a date.
                sValueFromXML = Date.Parse(child.InnerText, CultureInfo.InvariantCulture)

                ' With compareDateOnly, only the days are compared, so 10:00 and 18:30 on the same
                ' day match. Otherwise the whole value must be equal, including any fraction of a
                ' second, which the Date writer does not store.
                If ((Not compareDateOnly) AndAlso sValueFromXML = value) OrElse _
                    (compareDateOnly AndAlso (sValueFromXML.Date = value.Date)) Then
                    nodeValuesMatch = True
                Else
                    allValuesMatch = False
                    If reportString <> "" Then reportString &= vbNewLine
                    ' CStr formats both dates with the current culture, so the report text depends
                    ' on regional settings even though the XML is parsed invariantly.
                    reportString &= reportStringLabel & ": " & name & " is " & CStr(value) & ", server value is " & CStr(sValueFromXML)
                End If
            End If
        Else
            bRet = False
        End If

        Return bRet
    End Function

    Public Function CompareValueToXML_Double(ByVal node As System.Xml.XmlNode, ByVal name As String, ByVal value As Double, ByRef nodeFound As Boolean, ByRef nodeValuesMatch As Boolean, ByRef allValuesMatch As Boolean, _
                                                ByRef reportString As String, ByVal reportStringLabel As String, Optional ByVal allowScaling As Double = 0.0, _
                                                Optional ByVal suppressReport As Boolean = False) As Boolean

        ' Same return and flag rules as the Date comparer. Stored text is parsed with the
        ' invariant culture and throws if it is not a number, and both sides are rounded to
        ' COMPARE_DOUBLE_DECIMALS places before the test.
        Dim child As System.Xml.XmlNode

        'Set defaults
        Dim bRet As Boolean = True
        nodeFound = False
        nodeValuesMatch = False

        If Not node Is Nothing Then
            child = node.Item(name)

            If Not (child Is Nothing) Then
                nodeFound = True
                Dim sVal_XML As Double
                sVal_XML = Double.Parse(child.InnerText, CultureInfo.InvariantCulture)

                If Math.Round(sVal_XML, COMPARE_DOUBLE_DECIMALS) = Math.Round(value, COMPARE_DOUBLE_DECIMALS) Then
                    nodeValuesMatch = True
                ElseIf allowScaling > 0.0 Then
                    ' When the direct test fails and allowScaling is above zero, value divided by
                    ' allowScaling is tried instead: value 2500 with allowScaling 1000 matches a
                    ' stored 2.5. Zero or a negative allowScaling skips this test.
                    If Math.Round(sVal_XML, COMPARE_DOUBLE_DECIMALS) = Math.Round(value / allowScaling, COMPARE_DOUBLE_DECIMALS) Then
                        nodeValuesMatch = True
                    End If
                End If

                If Not nodeValuesMatch Then
                    allValuesMatch = False
                    ' suppressReport keeps the entry out of the report, but allValuesMatch is
                    ' still cleared.
                    If Not suppressReport Then
                        If reportString <> "" Then reportString &= vbNewLine
                        ' The difference is value minus the stored number, ignoring allowScaling:
                        ' value 2600 with scaling 1000 and a stored 2.5 reports 2597.5.
                        reportString &= reportStringLabel & ": " & name & " is " & CStr(Math.Round(value, COMPARE_DOUBLE_DECIMALS)) & ", server value is " & CStr(Math.Round(sVal_XML, COMPARE_DOUBLE_DECIMALS)) & ", difference is " & CStr(Math.Round(value - sVal_XML, COMPARE_DOUBLE_DECIMALS))
                    End If
                End If
            End If
        Else
            bRet = False
        End If

        Return bRet
    End Function

    Public Function CompareValueToXML_Integer(ByVal node As System.Xml.XmlNode, ByVal name As String, ByVal value As Integer, ByRef nodeFound As Boolean, ByRef nodeValuesMatch As Boolean, ByRef allValuesMatch As Boolean, _
                                                ByRef reportString As String, ByVal reportStringLabel As String) As Boolean

        ' Same return and flag rules as the Date comparer. CInt rounds stored fractional text half
        ' to even, so 7.0 equals 7 and 2.5 equals 2. Non-numeric text throws rather than counting
        ' as a mismatch.
        Dim child As System.Xml.XmlNode

        'Set defaults
        Dim bRet As Boolean = True
        nodeFound = False
        nodeValuesMatch = False

        If Not node Is Nothing Then
            child = node.Item(name)

            If Not (child Is Nothing) Then
                nodeFound = True
                Dim sValue_XML As Integer
                sValue_XML = CInt(child.InnerText)

                If sValue_XML = value Then
                    nodeValuesMatch = True
                Else
                    allValuesMatch = False
                    If reportString <> "" Then reportString &= vbNewLine
                    reportString &= reportStringLabel & ": " & name & " is " & CStr(value) & ", server value is " & CStr(sValue_XML)
                End If
            End If
        Else
            bRet = False
        End If

        Return bRet
    End Function

    Public Function CompareValueToXML_String(ByVal node As System.Xml.XmlNode, ByVal name As String, ByVal value As String, ByRef nodeFound As Boolean, ByRef nodeValuesMatch As Boolean, ByRef allValuesMatch As Boolean, _
                                                ByRef reportString As String, ByVal reportStringLabel As String) As Boolean

        ' Same return and flag rules as the Date comparer, with exact text equality, so a stored
        ' value with extra spaces differs. Visual Basic string equality treats Nothing as empty,
        ' so a Nothing value matches an empty element.
        Dim child As System.Xml.XmlNode

        'Set defaults
        Dim bRet As Boolean = True
        nodeFound = False
        nodeValuesMatch = False

        If Not node Is Nothing Then
            child = node.Item(name)

            If Not (child Is Nothing) Then
                nodeFound = True
                Dim sValue_XML As String
                sValue_XML = child.InnerText

                If sValue_XML = value Then
                    nodeValuesMatch = True
                Else
                    allValuesMatch = False
                    If reportString <> "" Then reportString &= vbNewLine
                    reportString &= reportStringLabel & ": " & name & " is " & value & ", server value is " & sValue_XML
                End If
            End If
        Else
            bRet = False
        End If

        Return bRet
    End Function


#End Region

End Module
