' Holds a license record that is stored as XML, signed with RSA, and loaded back only after its
' signature checks out. Laden reads a text file of name=value lines, takes the Base64 payload and
' signature through getWert, and verifies the signature over the SHA-1 hash of the payload bytes
' with the public key embedded below. Only if verification succeeds is the payload decoded as
' UTF-8 and deserialized through DeSerialisiereXMLObjekt; a missing file or a mismatching
' signature yields Nothing. Each module pairs a Modulstatus with a demo end date, and the Geoid
' extent is a bit mask read by five properties.
Imports Microsoft.VisualBasic
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports System.Text

<Serializable()> _
Public Class Lizenz

    ''' <summary>
    ''' The underlying values are keine_Lizenz = 0, Demoversion = 1 and Vollversion = 2, so each
    ''' alias below compares equal to one of these three.
    ''' </summary>
    Public Enum Modulstatus
        keine_Lizenz
        Demoversion
        Vollversion
        ' Names the callers (004, 010) give the same states: none, demo.
        Nicht_freigeschaltet = keine_Lizenz
        Nicht_lizenziert = keine_Lizenz
        Nicht_lizensiert = keine_Lizenz
        Nicht_vorhanden = keine_Lizenz
        Nicht_vorhanden_oder_abgelaufen = keine_Lizenz
        nicht_im_Lizenzumfang = keine_Lizenz
        Gesperrt = keine_Lizenz
        im_Demozugang = Demoversion
        Demo = Demoversion
    End Enum

    <Serializable()> _
    Public Class Softlock_Info
        Public DeviceID As String = String.Empty
        Public Seriennummer As String = String.Empty
        Public Gerätename As String = String.Empty
        Public BluetoothMAC As String = String.Empty
        Public OwnerName As String = String.Empty
    End Class
    Public Büroname As String = String.Empty
    Public Softlocks_nicht_prüfen As Boolean
    Public Softlocks As New List(Of Softlock_Info)
    ''' <summary>
    ''' Every date field defaults to Date.MaxValue, so a record that never sets a limit holds the
    ''' largest possible date.
    ''' </summary>
    Public UpdateLimit As Date = Date.MaxValue
    Public Modul_GEOINT As Modulstatus = Modulstatus.keine_Lizenz
    Public Modul_GEOINT_Demo_bis As Date = Date.MaxValue
    Public Modul_Kanalprisma As Modulstatus = Modulstatus.keine_Lizenz
    Public Modul_Kanalprisma_Demo_bis As Date = Date.MaxValue
    Public Modul_GPS_Punktaustausch As Modulstatus = Modulstatus.keine_Lizenz
    Public Modul_GPS_Punktaustausch_Demo_bis As Date = Date.MaxValue
    Public Modul_GPS_Erfassung As Modulstatus = Modulstatus.keine_Lizenz
    Public Modul_GPS_Erfassung_Demo_bis As Date = Date.MaxValue
    Public Modul_Telemetrietreiber As Modulstatus = Modulstatus.keine_Lizenz
    Public Modul_Telemetrietreiber_Demo_bis As Date = Date.MaxValue
    Public Modul_Geoid As Modulstatus = Modulstatus.keine_Lizenz
    Public Modul_Geoid_Demo_bis As Date = Date.MaxValue
    ''' <summary>
    ''' The five read-only properties below each test one bit of Modul_Geoid_Umfang. XmlSerializer
    ''' does not write read-only properties, so only the mask is stored in the license.
    ''' </summary>
    Public ReadOnly Property Modul_Geoid_NO As Boolean
        Get
            Return (Modul_Geoid_Umfang And 1) <> 0
        End Get
    End Property
    Public ReadOnly Property Modul_Geoid_NW As Boolean
        Get
            Return (Modul_Geoid_Umfang And 2) <> 0
        End Get
    End Property
    Public ReadOnly Property Modul_Geoid_SU As Boolean
        Get
            Return (Modul_Geoid_Umfang And 4) <> 0
        End Get
    End Property
    Public ReadOnly Property Modul_Geoid_WE As Boolean
        Get
            Return (Modul_Geoid_Umfang And 8) <> 0
        End Get
    End Property
    Public ReadOnly Property Modul_Geoid_KU As Boolean
        Get
            Return (Modul_Geoid_Umfang And 16) <> 0
        End Get
    End Property
    ''' <summary>
    ''' Bit mask of Geoid regions: 1 = NO, 2 = NW, 4 = SU, 8 = WE and 16 = KU. For example, 5 sets
    ''' NO and SU and clears the other three.
    ''' </summary>
    Public Modul_Geoid_Umfang As Integer = 0

    ''' <summary>
    ''' Returns Nothing when the file does not exist or the signature fails. Malformed Base64 or XML
    ''' is not caught, so those exceptions reach the caller.
    ''' </summary>
    Public Shared Function Laden(ByVal Dateiname As String) As Lizenz
        If Not File.Exists(Dateiname) Then Return Nothing
        Dim GeöffneteInhalte As String = String.Empty
        Dim DateiinHaltsliste As New List(Of String)

        Using Datei = New StreamReader(Dateiname, Encoding.UTF8)
            While Not Datei.EndOfStream
                DateiinHaltsliste.Add(Datei.ReadLine)
            End While
        End Using
        Dim Lizenz As String = getWert(DateiinHaltsliste, "Lizenz")
        Dim Signatur As String = getWert(DateiinHaltsliste, "Signatur")

        'Verdifizieren
        Using RSA = New RSACryptoServiceProvider
            ' The shared RSA.Create is called through the instance and produces a separate key
            ' object R. R is what receives the public key and is later given to the deformatter.
            Using R = RSA.Create()
                Using sha As New SHA1Managed
                    ' The deformatter is built on the provider, but SetKey(R) below replaces that
                    ' key, so verification uses the imported public key.
                    Dim RSAFormatter As New RSAPKCS1SignatureDeformatter(RSA)
                    RSAFormatter.SetHashAlgorithm("SHA1")
                    Dim RSAKey As New RSAParameters
                    ' Only the modulus and exponent are supplied, so this key can verify
                    ' signatures but not create them.
                    RSAKey.Modulus = Convert.FromBase64String(rsa_Modulus)
                    RSAKey.Exponent = Convert.FromBase64String(rsa_Exponent)
                    R.ImportParameters(RSAKey)
                    RSAFormatter.SetKey(R)

                    Dim Daten() As Byte = Convert.FromBase64String(Lizenz)
                    Dim Signieren() As Byte = Convert.FromBase64String(Signatur)

                    ' The hash is computed over the decoded payload bytes, which must be exactly
                    ' the UTF-8 bytes that Lizenz_Speichern signed. Any change to the Lizenz line
                    ' makes verification fail.
                    If RSAFormatter.VerifySignature(sha.ComputeHash(Daten), Signieren) Then
                        Dim L As Lizenz = DeSerialisiereXMLObjekt(GetType(Lizenz), Encoding.UTF8.GetString(Daten, 0, Daten.Length))
                        Return L
                    Else
                        Return Nothing
                    End If
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Matches the "name=" prefix without regard to case, and the first matching line wins. The
    ''' rest of the line is trimmed, so "signatur= abc " gives "abc". When no line matches, the
    ''' result is String.Empty.
    ''' </summary>
    Private Shared Function getWert(ByVal Ar As List(Of String), ByVal Wert As String) As Object
        Dim wertBez As String = Wert.ToLower & "="
        For Each zeile As String In Ar
            If zeile.ToLower.StartsWith(wertBez) Then
                Return zeile.Substring(wertBez.Length).Trim
            End If
        Next
        Return String.Empty
    End Function
    ''' <summary>
    ''' Errors from XmlSerializer on malformed or foreign XML are not caught here.
    ''' </summary>
    Public Shared Function DeSerialisiereXMLObjekt(ByVal Type As Type, _
     ByVal XMLText As String) As Object
        Using SReader As New StringReader(XMLText)
            Dim Serializer As New XmlSerializer(Type)
            Return Serializer.Deserialize(SReader)
        End Using
    End Function

    Private Const rsa_Modulus As String = "1TIrLAAPB8hv82xlGvPA9viEguO68Gwqt8s5IwBNee8pLdCOyNqz2yWhJSi0HVG86OSKqKD15J6V6B7uvVd9vsqnAq3Qv1ZtBSPRLVjBRW09R89wfNehs+Itzlgdn2STVFPxkmvxJpLMh71b8UPBIVeipYVCS+RfbYDqNTTVO0E="
    Private Const rsa_Exponent As String = "AQAB"

End Class
