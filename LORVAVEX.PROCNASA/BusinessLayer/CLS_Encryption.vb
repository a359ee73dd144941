Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace BusinessLayer

    ''' <summary>
    ''' The program's own reversible encryption of values it stores (passwords in settings,
    ''' published resources): AES-256 in CBC mode with PKCS7 padding, text as UTF-8, result as
    ''' Base64 holding a fresh 16-byte IV followed by the cipher text.
    ''' </summary>
    Public Class CLS_Encryption

        Private Shared ReadOnly Salt As Byte() = Encoding.ASCII.GetBytes("LORVAVEX.PROCNASA")
        Private Const Passphrase As String = "PROCNASA-CLS_Encryption-AES256"
        Private Shared ReadOnly Key As Byte() = New Rfc2898DeriveBytes(Passphrase, Salt, 1000).GetBytes(32)

        ''' <summary>Encrypts the text; Nothing or an empty text gives an empty text.</summary>
        Public Shared Function Encrypt(plainText As String) As String
            If String.IsNullOrEmpty(plainText) Then Return String.Empty
            Using aes As Aes = CreateAes()
                aes.GenerateIV()
                Using output As New MemoryStream()
                    output.Write(aes.IV, 0, aes.IV.Length)
                    Using crypto As New CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write)
                        Dim data = Encoding.UTF8.GetBytes(plainText)
                        crypto.Write(data, 0, data.Length)
                    End Using
                    Return Convert.ToBase64String(output.ToArray())
                End Using
            End Using
        End Function

        ''' <summary>Gives back the text Encrypt was given; an empty text gives an empty text.</summary>
        Public Shared Function Decrypt(cipherText As String) As String
            Return AES256_Decrypt(cipherText)
        End Function

        ''' <summary>Decrypts a Base64 value made by Encrypt. A value that is not one throws.</summary>
        Public Shared Function AES256_Decrypt(cipherText As String) As String
            If String.IsNullOrWhiteSpace(cipherText) Then Return String.Empty
            Dim data = Convert.FromBase64String(cipherText.Trim())
            If data.Length <= 16 Then Throw New CryptographicException("El valor cifrado no es válido.")
            Using aes As Aes = CreateAes()
                Dim iv(15) As Byte
                Array.Copy(data, iv, 16)
                aes.IV = iv
                Using input As New MemoryStream(data, 16, data.Length - 16)
                    Using crypto As New CryptoStream(input, aes.CreateDecryptor(), CryptoStreamMode.Read)
                        Using reader As New StreamReader(crypto, Encoding.UTF8)
                            Return reader.ReadToEnd()
                        End Using
                    End Using
                End Using
            End Using
        End Function

        Private Shared Function CreateAes() As Aes
            Dim aes As Aes = Aes.Create()
            aes.KeySize = 256
            aes.Mode = CipherMode.CBC
            aes.Padding = PaddingMode.PKCS7
            aes.Key = Key
            Return aes
        End Function

    End Class

End Namespace
