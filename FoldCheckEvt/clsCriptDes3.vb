''' <summary>
''' Triple DES for the program's own stored texts (License.dat, mail and folder passwords). The
''' cipher is kept as clsBase64 text; a text that cannot be decrypted gives "".
''' </summary>
Public Class clsCriptDes3
    Public Shared Function CryptDesStrs(ByVal str As String, ByVal encrypt As Boolean, ByVal key As String) As String
        Try
            Dim des As New System.Security.Cryptography.TripleDESCryptoServiceProvider
            Dim hash() As Byte = New System.Security.Cryptography.MD5CryptoServiceProvider().ComputeHash(System.Text.Encoding.UTF8.GetBytes(key))
            Dim iv(7) As Byte
            Array.Copy(hash, iv, iv.Length)
            des.Key = hash
            des.IV = iv
            If encrypt Then
                Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(str)
                Return clsBase64.Base64Encode(des.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
            End If
            Dim cipher() As Byte = clsBase64.Base64Decode(str)
            Return System.Text.Encoding.UTF8.GetString(des.CreateDecryptor().TransformFinalBlock(cipher, 0, cipher.Length))
        Catch ex As Exception
            Return ""
        End Try
    End Function
End Class
