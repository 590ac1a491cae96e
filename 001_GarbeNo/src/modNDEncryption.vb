Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypt and Decrypt are a pair: Decrypt(Encrypt(text, key), key) gives text back. The .nid
''' version key and the stored passwords use them, so SELTEDOR and GarbeNo must share this file.
''' Encrypt gives Base64 text of a random 16-byte IV followed by the AES-256-CBC cipher text, with
''' the AES key being the SHA-256 hash of the UTF-8 key string.
''' </summary>
Module modNDEncryption

    Public Function Encrypt(ByVal text As String, ByVal key As String) As String
        If String.IsNullOrEmpty(text) Then Return ""

        Using aes As Aes = System.Security.Cryptography.Aes.Create()
            aes.Key = KeyBytes(key)
            aes.GenerateIV()
            Using encryptor As ICryptoTransform = aes.CreateEncryptor()
                Dim plain As Byte() = Encoding.UTF8.GetBytes(text)
                Dim cipher As Byte() = encryptor.TransformFinalBlock(plain, 0, plain.Length)
                Dim result(aes.IV.Length + cipher.Length - 1) As Byte
                Array.Copy(aes.IV, 0, result, 0, aes.IV.Length)
                Array.Copy(cipher, 0, result, aes.IV.Length, cipher.Length)
                Return Convert.ToBase64String(result)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Text that Encrypt did not make with this key gives "".
    ''' </summary>
    Public Function Decrypt(ByVal text As String, ByVal key As String) As String
        If String.IsNullOrEmpty(text) Then Return ""

        Try
            Dim data As Byte() = Convert.FromBase64String(text)
            If data.Length <= 16 Then Return ""
            Using aes As Aes = System.Security.Cryptography.Aes.Create()
                aes.Key = KeyBytes(key)
                Dim iv(15) As Byte
                Array.Copy(data, 0, iv, 0, 16)
                aes.IV = iv
                Using decryptor As ICryptoTransform = aes.CreateDecryptor()
                    Dim plain As Byte() = decryptor.TransformFinalBlock(data, 16, data.Length - 16)
                    Return Encoding.UTF8.GetString(plain)
                End Using
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The CRC-32 of the UTF-8 text, kept to 16 bits: the dashboards add the checksums of all
    ''' projects and experiments into one Integer.
    ''' </summary>
    Public Function ChecksumForString(ByVal text As String) As Integer
        Dim crc As UInteger = &HFFFFFFFFUI
        For Each b As Byte In Encoding.UTF8.GetBytes(If(text, ""))
            crc = crc Xor b
            For bit As Integer = 0 To 7
                If (crc And 1UI) <> 0UI Then
                    crc = (crc >> 1) Xor &HEDB88320UI
                Else
                    crc = crc >> 1
                End If
            Next
        Next
        crc = crc Xor &HFFFFFFFFUI
        Return CInt(crc And &HFFFFUI)
    End Function

    Private Function KeyBytes(ByVal key As String) As Byte()
        Using sha As SHA256 = SHA256.Create()
            Return sha.ComputeHash(Encoding.UTF8.GetBytes(If(key, "")))
        End Using
    End Function

End Module
