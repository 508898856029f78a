Imports System.IO
Imports System.Text
Imports Softlock
Imports Xunit

Public Class SoftlockTests

    ' The device ID as the licence check builds it (Funktionen.Prüfe_Lizenz): 20 bytes
    ' from the device and the application data (the resource when none is given), as a string and its MD5.
    <Fact>
    Public Sub Geräte_ID_und_MD5_wie_die_Lizenzprüfung_sie_vergleicht()
        Dim implementiert As Boolean
        Dim ID() As Byte = Geräteinformationen.GetDevice_ID(implementiert, "")
        Assert.True(implementiert)
        Assert.Equal(20, ID.Length)
        Dim DeviceID As String = Geräteinformationen.ByteArrayToString(ID)
        Assert.Equal(DeviceID, Geräteinformationen.ByteArrayToString(Geräteinformationen.GetDevice_ID(implementiert, "")))
        Assert.NotEqual(DeviceID, Geräteinformationen.ByteArrayToString(Geräteinformationen.GetDevice_ID(implementiert, "andere Anwendung")))
        Assert.Matches("^[0-9a-f]{32}$", Geräteinformationen.GetMD5(DeviceID))
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", Geräteinformationen.GetMD5("abc"))
    End Sub

    ' A device type the list does not know gets no compass, brightness control or DBX access.
    <Fact>
    Public Sub Unbekanntes_Gerät_hat_keine_Sonderfunktionen()
        Assert.True(Geräteinformationen.unterstützt_WaitCursor)
        Assert.False(Geräteinformationen.unterstützt_Kompass)
        Assert.Equal(0, Geräteinformationen.Kompass_Richtung)
        Assert.False(Geräteinformationen.unterstützt_Helligkeitsregelung)
        Assert.False(Geräteinformationen.unterstützt_DBX_Zugriff)
    End Sub

    <Fact>
    Public Sub Laden_ohne_Datei_liefert_Nothing()
        Assert.Null(Lizenz.Laden(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".gslic")))
    End Sub

    ' A Lizenz line whose Signatur is not the vendor's is refused before it is read.
    <Fact>
    Public Sub Laden_mit_falscher_Signatur_liefert_Nothing()
        Dim datei As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".gslic")
        Dim xml As String = "<Lizenz><Büroname>Test</Büroname><Softlocks_nicht_prüfen>true</Softlocks_nicht_prüfen><Modul_GEOINT>Vollversion</Modul_GEOINT></Lizenz>"
        File.WriteAllLines(datei, {"Lizenz=" & Convert.ToBase64String(Encoding.UTF8.GetBytes(xml)),
                                   "Signatur=" & Convert.ToBase64String(Encoding.UTF8.GetBytes("keine Signatur"))})
        Try
            Assert.Null(Lizenz.Laden(datei))
        Finally
            File.Delete(datei)
        End Try
    End Sub

    ' The status names that 010 writes into the licence XML are the states that 004 reads.
    <Fact>
    Public Sub Modulstatus_von_010_ist_der_von_004()
        Dim L As Lizenz = Lizenz.DeSerialisiereXMLObjekt(GetType(Lizenz),
            "<Lizenz><Modul_GEOINT>Demoversion</Modul_GEOINT><Modul_GPS_Erfassung>keine_Lizenz</Modul_GPS_Erfassung><Modul_Geoid>Nicht_freigeschaltet</Modul_Geoid></Lizenz>")
        Assert.Equal(Lizenz.Modulstatus.im_Demozugang, L.Modul_GEOINT)
        Assert.Equal(Lizenz.Modulstatus.Gesperrt, L.Modul_GPS_Erfassung)
        Assert.Equal(Lizenz.Modulstatus.keine_Lizenz, L.Modul_Geoid)
    End Sub

End Class
