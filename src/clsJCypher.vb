''' <summary>
''' The password cipher. Encrypt gives the same result for the same text and passphrase every
''' time, so a password is checked by encrypting the one typed and comparing it with the stored one.
''' </summary>
Public Class clsJCypher
    Public Class StringCipher
        Private Shared ReadOnly Salt As Byte() = Text.Encoding.UTF8.GetBytes("clsJCypher.StringCipher")

        Public Shared Function Encrypt(ByVal plainText As String, ByVal passPhrase As String) As String
            Dim data As Byte() = Text.Encoding.UTF8.GetBytes(plainText)
            Using keys As New Security.Cryptography.Rfc2898DeriveBytes(passPhrase, Salt, 1000)
                Using cipher As Security.Cryptography.Aes = Security.Cryptography.Aes.Create()
                    cipher.Key = keys.GetBytes(32)
                    cipher.IV = keys.GetBytes(16)
                    Using encryptor As Security.Cryptography.ICryptoTransform = cipher.CreateEncryptor()
                        Return Convert.ToBase64String(encryptor.TransformFinalBlock(data, 0, data.Length))
                    End Using
                End Using
            End Using
        End Function
    End Class
End Class
