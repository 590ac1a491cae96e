''' <summary>
''' Checks an e-mail address by whether .NET's MailAddress constructor accepts it; any exception
''' gives False.
''' </summary>
Module modNDValidation

    Public Function IsValidEmailAddress(ByVal emailAddress As String) As Boolean

        Dim ret As Boolean = True

        Try
            Dim mailAddress As New System.Net.Mail.MailAddress(emailAddress)
        Catch ex As Exception
            ret = False
        End Try

        Return ret

    End Function

End Module
