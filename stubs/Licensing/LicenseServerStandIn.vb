' STAND-IN for the SoftwareKey SOLO licence server that the vendor SDK's web services
' (com.softwarekey.Client.WebService.*) talk to. The real SDK and server are served by no registry.
' This stand-in answers in-process, contacts no address, and REFUSES every request: it grants no
' activation, no evaluation and no licence status.

Imports System.Xml.Linq

Namespace com.softwarekey.Client.WebService

    ''' <summary>
    ''' Reads a request addressed to the licence server and writes the server's answer, which is
    ''' always a refusal. The answer is an element named after the operation with Response appended,
    ''' holding ResultCode and ErrorMessage.
    ''' </summary>
    Friend Module LicenseServerStandIn

        Public Const RESULT_REFUSED As Integer = 1
        Public Const RESULT_REQUESTINVALID As Integer = 2

        Public Function Answer(ByVal operation As String, ByVal xmlRequest As String) As String
            Dim request As XElement
            Try
                request = XElement.Parse(xmlRequest)
            Catch ex As Exception
                Return Response(operation, RESULT_REQUESTINVALID, "The licence server could not read the " & operation & " request: " & ex.Message)
            End Try

            If request.Name.LocalName <> operation Then
                Return Response(operation, RESULT_REQUESTINVALID, "The licence server expected a " & operation & " request, not " & request.Name.LocalName & ".")
            End If

            ' The refusal names what was asked for, so the user sees which licence was refused.
            Dim subject As String = ""
            For Each name As String In New String() {"ProductID", "LicenseID", "InstallationID"}
                Dim value As String = CStr(request.Element(name))
                If Not String.IsNullOrEmpty(value) Then
                    subject &= If(subject = "", "", ", ") & name & " " & value
                End If
            Next
            If subject = "" Then subject = "no licence named"

            Return Response(operation, RESULT_REFUSED, "The licence server refused " & operation & " (" & subject & "): this server grants no licence.")
        End Function

        Private Function Response(ByVal operation As String, ByVal resultCode As Integer, ByVal errorMessage As String) As String
            Return New XElement(operation & "Response",
                                New XElement("ResultCode", resultCode),
                                New XElement("ErrorMessage", errorMessage)).ToString()
        End Function

    End Module

End Namespace
