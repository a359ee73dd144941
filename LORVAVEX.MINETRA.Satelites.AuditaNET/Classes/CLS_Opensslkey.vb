Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Security

Namespace Global.AuditaNET.Classes

    ''' <summary>
    ''' Signs text with a FIEL: the SAT .key file (PKCS#8 DER, encrypted with the key's password).
    ''' </summary>
    Public Class CLS_Opensslkey

        ''' <summary>
        ''' RSA signature (SHA-1) of the UTF-8 text, in Base64, as the SAT portal's FIEL login
        ''' expects. A wrong password or a file that is no SAT key throws.
        ''' </summary>
        Public Function SignString(keyPath As String, password As String, text As String) As String
            Dim key As AsymmetricKeyParameter
            Try
                key = PrivateKeyFactory.DecryptKey(password.ToCharArray(), System.IO.File.ReadAllBytes(keyPath))
            Catch ex As System.IO.IOException
                Throw
            Catch ex As Exception
                Throw New Exception("No fue posible abrir la llave privada: contraseña incorrecta o archivo .key no válido.")
            End Try
            Dim signer As ISigner = SignerUtilities.GetSigner("SHA1withRSA")
            signer.Init(True, key)
            Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(text)
            signer.BlockUpdate(data, 0, data.Length)
            Return Convert.ToBase64String(signer.GenerateSignature())
        End Function

    End Class

End Namespace
