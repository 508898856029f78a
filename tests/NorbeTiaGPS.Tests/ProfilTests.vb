Imports System.IO
Imports NorbeTia.GPS
Imports Xunit

''' <summary>
''' These tests write the shared files RTK.ini and Inet.ini. xUnit runs the tests of one named
''' collection one after another, so no two of them write those files at once.
''' </summary>
<Collection("Profile")>
Public Class ProfilTests

    ' RTK profiles are written to RTK.ini and read back in order; a second save keeps a .bak.
    <Fact>
    Public Sub RTK_Profile_speichern_und_laden()
        Dim a As New RTK_Profil With {.Profilname = "SAPOS", .Benutzername = "nutzer", .Kennwort = "geheim",
            .Mountpoint = "VRS_3_3G", .IP_Adresse = "127.0.0.1", .Port = "2101",
            .Korrektursignal = GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V3}
        Dim b As New RTK_Profil With {.Profilname = "Telefon", .Profilart = RTK_Profil.mögliche_Profilarten.Telefon, .Benutzername = "0123456"}
        ' The second save finds the RTK.ini written by the first, which is the case where a .bak
        ' copy is kept.
        RTK_Profil.RTK_Profile_in_INI_speichern(New List(Of RTK_Profil) From {a, b})
        RTK_Profil.RTK_Profile_in_INI_speichern(New List(Of RTK_Profil) From {a, b})
        Dim l As List(Of RTK_Profil) = RTK_Profil.RTK_Profile_aus_INI_laden()
        ' The profiles come back in the order they were saved, keeping the password, the port as a
        ' string and the correction signal.
        Assert.Equal(2, l.Count)
        Assert.Equal("SAPOS", l(0).Profilname)
        Assert.Equal("VRS_3_3G", l(0).Mountpoint)
        Assert.Equal("geheim", l(0).Kennwort)
        Assert.Equal("2101", l(0).Port)
        Assert.Equal(GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V3, l(0).Korrektursignal)
        Assert.Equal(RTK_Profil.mögliche_Profilarten.Telefon, l(1).Profilart)
        Assert.True(File.Exists(RTK_Profil.RTK_INI_Pfad & ".bak"))
    End Sub

    ' Internet profiles go to Inet.ini; the controller's own internet access is not stored.
    <Fact>
    Public Sub Internetprofile_speichern_und_laden()
        Dim a As New Internetprofil With {.Profilname = "Telekom", .APN = "internet.telekom", .PIN = "1234", .Benutzername = "t", .Kennwort = "k"}
        Dim lokal As New Internetprofil With {.Profilname = Internetprofil.Profilname_ControllerInternet}
        ' The controller profile is listed first but is not stored, so the count of 1 and l(0)
        ' both refer to the Telekom profile.
        Internetprofil.Internetprofile_in_INI_speichern(New List(Of Internetprofil) From {lokal, a})
        Dim l As List(Of Internetprofil) = Internetprofil.Internetprofile_aus_INI_laden()
        Assert.Equal(1, l.Count)
        Assert.Equal("internet.telekom", l(0).APN)
        Assert.Equal("1234", l(0).PIN)
    End Sub

End Class
