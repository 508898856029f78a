Imports NorbeTia.Platforminfo
Imports Xunit

Public Class PlatforminfoTests

    ' On a machine without the Windows CE system call, the failure is caught and
    ' the device is reported as unknown with empty platform strings.
    <Fact>
    Public Sub Unbekanntes_Gerät_ohne_coredll()
        Assert.Equal(Platforminfo.mögliche_Gerätetypen.unbekannt, Platforminfo.Gerätetyp)
        Assert.Equal("", Platforminfo.OEM)
        Assert.Equal("", Platforminfo.PlatformName)
        Assert.Equal("", Platforminfo.Manufacturer)
    End Sub

End Class
