' Writes the file that Lizenz.Laden reads. The Lizenz object is serialized to XML, the SHA-1 hash
' of its UTF-8 bytes is signed with an RSA private key given as an XML key string, and the result
' is written as two lines, "Lizenz=" with the Base64 payload and "Signatur=" with the Base64
' signature. The payload and the signature must come from the same bytes, or Laden rejects the
' file.
Imports System.IO
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml.Serialization
Imports Nini

Public Class Lizenz_Speichern

    Private Const PrivateKey As String = "<RSAKeyValue>RSA_PRIVATE_KEY_PLACEHOLDER</RSAKeyValue>"

    Public Shared Sub Lizenzspeichern(ByVal Dateiname As String, ByVal Liz As Lizenz)

        Dim s As String = SerialisiereObjektAlsXML(GetType(Lizenz), Liz)

        'Signature aufbereiten
        Using RSA = New RSACryptoServiceProvider()
            Using R = RSA.Create()
                Using sha As New SHA1Managed
                    Dim RSAFormatter As New RSAPKCS1SignatureFormatter(RSA)

                    RSAFormatter.SetHashAlgorithm("SHA1")

                    ' The private key is loaded into R, and SetKey(R) makes the formatter sign
                    ' with it rather than with the provider passed to its constructor.
                    R.FromXmlString(PrivateKey)
                    RSAFormatter.SetKey(R)

                    Dim enc As New System.Text.UTF8Encoding
                    Dim Bytes_zu_signieren() As Byte = System.Text.Encoding.UTF8.GetBytes(s)

                    Dim signatur() As Byte = RSAFormatter.CreateSignature(sha.ComputeHash(Bytes_zu_signieren))
                    Using Datei = New StreamWriter(Dateiname, False, Encoding.UTF8)
                        ' enc.GetBytes(s) produces the same UTF-8 bytes that were hashed, without
                        ' a byte-order mark, so the Base64 payload decodes to exactly the signed
                        ' data.
                        Datei.WriteLine("Lizenz=" & Convert.ToBase64String(enc.GetBytes(s)))
                        Datei.WriteLine("Signatur=" & Convert.ToBase64String(signatur))
                    End Using
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the XML as a string, which the caller then encodes as UTF-8 for signing and storage.
    ''' </summary>
    Private Shared Function SerialisiereObjektAlsXML(ByVal Type As Type, ByVal Objekt As Object) As String
        Dim Serializerr = New XmlSerializer(Type)
        Using StrW As New StringWriter
            Serializerr.Serialize(StrW, Objekt)
            StrW.Close()
            StrW.Flush()
            Return StrW.ToString
        End Using
    End Function

End Class
