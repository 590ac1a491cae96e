''' <summary>
''' Accepts an address exactly when a System.Net.Mail.MailAddress can be built from it; any
''' exception rejects it.
''' </summary>
Module modNDValidation

    Public Function IsValidEmailAddress(ByVal emailAddress As String) As Boolean

        Dim bRet As Boolean = True

        Try
            Dim eA As New System.Net.Mail.MailAddress(emailAddress)
        Catch ex As Exception
            bRet = False
        End Try

        Return bRet

    End Function

End Module
