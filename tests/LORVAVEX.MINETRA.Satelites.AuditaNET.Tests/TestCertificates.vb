Imports System.IO
Imports Org.BouncyCastle.Asn1.Pkcs
Imports Org.BouncyCastle.Asn1.X509
Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Crypto.Generators
Imports Org.BouncyCastle.Crypto.Operators
Imports Org.BouncyCastle.Math
Imports Org.BouncyCastle.Pkcs
Imports Org.BouncyCastle.Security
Imports Org.BouncyCastle.X509

''' <summary>SAT test certificates made with BouncyCastle.</summary>
Public Module TestCertificates

    ''' <summary>
    ''' Writes a SAT-style certificate (.cer, DER; serial = the ASCII digits of serialDigits) valid
    ''' from..until, and its private key (.key, PKCS#8 encrypted with password); returns both paths.
    ''' </summary>
    Public Function MakeCertificate(serialDigits As String, validFrom As Date, validTo As Date, password As String) As (Cer As String, Key As String)
        ' Each call generates a new 2048-bit RSA pair, so no two certificates share a key, even
        ' when they have the same serial.
        Dim generator As New RsaKeyPairGenerator()
        generator.Init(New KeyGenerationParameters(New SecureRandom(), 2048))
        Dim pair As AsymmetricCipherKeyPair = generator.GenerateKeyPair()
        Dim cert As New X509V3CertificateGenerator()
        ' Sign 1 reads the ASCII bytes as a positive big-endian magnitude. For example, "12" gives
        ' bytes 49 and 50, so the serial is 49*256+50 = 12594.
        cert.SetSerialNumber(New BigInteger(1, Text.Encoding.ASCII.GetBytes(serialDigits)))
        cert.SetIssuerDN(New X509Name("CN=AC de pruebas"))
        cert.SetSubjectDN(New X509Name("CN=Contribuyente de pruebas"))
        ' Both bounds go through ToUniversalTime, so a Date of Unspecified kind is treated as
        ' local time before it is stored.
        cert.SetNotBefore(validFrom.ToUniversalTime())
        cert.SetNotAfter(validTo.ToUniversalTime())
        cert.SetPublicKey(pair.Public)
        ' The certificate is signed with the subject's own private key, even though the issuer
        ' name differs from the subject name.
        Dim certificate = cert.Generate(New Asn1SignatureFactory("SHA256WITHRSA", pair.Private))
        ' Each call gets its own GUID-named temp folder. Two certificates with the same serial
        ' therefore never overwrite each other's .cer or .key.
        Dim folder = Path.Combine(Path.GetTempPath(), "audita-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim cerPath = Path.Combine(folder, serialDigits & ".cer")
        Dim keyPath = Path.Combine(folder, serialDigits & ".key")
        File.WriteAllBytes(cerPath, certificate.GetEncoded())
        ' The key uses an 8-byte random salt and 2048 PBE iterations. A Nothing password fails at
        ' ToCharArray.
        Dim salt(7) As Byte
        Call New SecureRandom().NextBytes(salt)
        File.WriteAllBytes(keyPath, PrivateKeyFactory.EncryptKey(PkcsObjectIdentifiers.PbeWithShaAnd3KeyTripleDesCbc.Id, password.ToCharArray(), salt, 2048, pair.Private))
        Return (cerPath, keyPath)
    End Function

End Module
