Imports System.IO
Imports System.Threading
Imports GnssReceiver
Imports NorbeTia.GPS

''' <summary>
''' A pty pair from socat: A is the driver's end, B the receiver stand-in's end.
''' </summary>
Friend Class PtyPaar
    Implements IDisposable

    Private ReadOnly _Ordner As String = Path.Combine(Path.GetTempPath(), "pty_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _socat As Process

    Public ReadOnly Property A As String
        Get
            Return Path.Combine(_Ordner, "a")
        End Get
    End Property

    Public ReadOnly Property B As String
        Get
            Return Path.Combine(_Ordner, "b")
        End Get
    End Property

    Public Sub New()
        Directory.CreateDirectory(_Ordner)
        _socat = Process.Start(New ProcessStartInfo("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", A, B)) With {.UseShellExecute = False})
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While Not (File.Exists(A) AndAlso File.Exists(B))
            If sw.ElapsedMilliseconds > 5000 Then Throw New TimeoutException("socat")
            Thread.Sleep(20)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _socat.HasExited Then _socat.Kill()
        _socat.WaitForExit(2000)
        Directory.Delete(_Ordner, True)
    End Sub
End Class

''' <summary>
''' Runs a driver against the receiver stand-in the way the program does: connect, then collect
''' Hole_NMEA_Daten into the record cache and take the newest complete epoch.
''' </summary>
Friend Module Ablauf

    Public Function Über_Pty(ByVal Antenne As GPS_Antenne_Basis, ByVal Dialekt As Dialect, ByVal pty As PtyPaar) As Receiver
        Dim r As Receiver = Receiver.OnPty(pty.B, Dialekt)
        Antenne.Verbindungsart = GPS_Antenne_Basis.mögliche_Verbindungsarten.serielle_Schnittstelle
        Antenne.COMPort = pty.A
        Globale_Objekte.GPS_Antenne = Antenne
        Return r
    End Function

    Public Function Über_Bluetooth(ByVal Antenne As GPS_Antenne_Basis, ByVal Dialekt As Dialect) As Receiver
        Dim r As Receiver = Receiver.Listening(Dialekt)
        Environment.SetEnvironmentVariable("INTHEHAND_BLUETOOTH_DEVICES", r.BluetoothSetting("00A0F0123456", "GNSS"))
        ParameterGPS.Verbindung.Verbindungsart = ParameterGPS.Verbindung.eVerbindungsart.Bluetooth
        ParameterGPS.Verbindung.Bluetooth_DeviceAddress = CStr(&HA0F0123456L)
        ParameterGPS.Verbindung.Bluetooth_DeviceName = "GNSS"
        Antenne.Verbindungsart = GPS_Antenne_Basis.mögliche_Verbindungsarten.Bluetooth
        Globale_Objekte.GPS_Antenne = Antenne
        Return r
    End Function

    ''' <summary>Waits up to Sekunden for a complete epoch from the driver.</summary>
    Public Function Epoche(ByVal Antenne As GPS_Antenne_Basis, Optional ByVal Sekunden As Integer = 10) As GPS_Epoche
        Dim Cache As New List(Of GPS_Datensatz)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While sw.Elapsed.TotalSeconds < Sekunden
            For Each Zeile As String In Antenne.Hole_NMEA_Daten()
                Dim d As New GPS_Datensatz(Zeile)
                If d.Datensatz_ok Then Cache.Add(d)
            Next
            Dim e As GPS_Epoche = Funktionen.Hole_aktuellste_Epoche_aus_Cache(Cache)
            If e IsNot Nothing AndAlso e.GGA IsNot Nothing Then Return e
            Thread.Sleep(100)
        End While
        Return Nothing
    End Function

    ''' <summary>The position and quality figures the stand-in sent arrive through the driver.</summary>
    Public Sub Prüfe_Position(ByVal e As GPS_Epoche, ByVal r As Receiver)
        Xunit.Assert.NotNull(e)
        Xunit.Assert.Equal(r.Latitude, Funktionen.Breite_ToDouble(e.GGA.Daten_GGA.Breite), 7)
        Xunit.Assert.Equal(r.Longitude, Funktionen.Länge_ToDouble(e.GGA.Daten_GGA.Länge), 7)
        Xunit.Assert.Equal(r.Height, e.GGA.Daten_GGA.Höhe_über_bzw_unter_Meeresspiegel, 3)
        Dim Sätze As New List(Of GPS_Datensatz)(e.GSA)
        If e.GST IsNot Nothing Then
            Sätze.Add(e.GST)
            Xunit.Assert.Equal(Math.Sqrt(r.SigmaLat ^ 2 + r.SigmaLon ^ 2), Funktionen.Genauigkeit_Lage(Sätze), 3)
        End If
        If e.GSA.Count > 0 Then Xunit.Assert.Equal(r.Hdop, Funktionen.DOP(Sätze, Funktionen.unterstützte_DOP_Werte.HDOP), 1)
    End Sub

    ''' <summary>Caster stand-in on 127.0.0.1 with mount point VRS; the RTK profile points at it.</summary>
    Public Function Caster_starten(Optional ByVal Controller_Internet As Boolean = False) As NtripCaster.Caster
        Dim c As New NtripCaster.Caster("127.0.0.1", 0) With {.User = "nutzer", .Password = "geheim"}
        c.MountPoints.Add("VRS")
        c.Start()
        Globale_Objekte.GPS_RTK_Profil = New RTK_Profil With {.IP_Adresse = "127.0.0.1", .Port = CStr(c.Port), .Mountpoint = "VRS",
            .Benutzername = "nutzer", .Kennwort = "geheim", .Korrektursignal = GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V3}
        Globale_Objekte.GPS_Internetprofil = New Internetprofil With {.APN = "internet", .Profilname = If(Controller_Internet, Internetprofil.Profilname_ControllerInternet, "SIM")}
        Return c
    End Function

    ''' <summary>
    ''' Mount point list over a serial line, asked for as the settings screen does (caster named for
    ''' the list): the receiver's modem fetches the source table, the list equals its mount points.
    ''' </summary>
    Public Sub Prüfe_Mountpointliste(ByVal Antenne As GPS_Antenne_Basis, ByVal Dialekt As Dialect)
        Dim c As NtripCaster.Caster = Caster_starten()
        c.MountPoints.AddRange({"MAC", "FKP"})
        Using pty As New PtyPaar(), r As Receiver = Über_Pty(Antenne, Dialekt, pty)
            Antenne.Einstellungen_ReadOnly.Mountpointliste_ermitteln_NtripIpAdresse = "127.0.0.1"
            Antenne.Einstellungen_ReadOnly.Mountpointliste_ermitteln_NtripPort = CStr(c.Port)
            Xunit.Assert.Equal(c.MountPoints, Antenne.Mountpointliste_ermitteln())
        End Using
        c.Stop()
    End Sub

    Public ReadOnly Korrektur As Byte() = {&HD3, &H0, &H13, &H3E, &HD0, &H0, &H3, &H8A, &H2D, &H6F, &H1C}

    ''' <summary>The caster sends Korrektur to its clients every 300 ms for a minute.</summary>
    Public Sub Korrekturen_senden(ByVal c As NtripCaster.Caster)
        Dim t As New Thread(Sub()
                                For i As Integer = 1 To 200
                                    c.SendCorrections("VRS", Korrektur)
                                    Thread.Sleep(300)
                                Next
                            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    ''' <summary>Waits up to 10 s until Ziel holds Muster.</summary>
    Public Function Angekommen(ByVal Ziel As Func(Of Byte()), ByVal Muster As Byte()) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While sw.Elapsed.TotalSeconds < 10
            If Enthält(Ziel(), Muster) Then Return True
            Thread.Sleep(200)
        End While
        Return False
    End Function

    Public Function Enthält(ByVal Daten As Byte(), ByVal Teil As Byte()) As Boolean
        For i As Integer = 0 To Daten.Length - Teil.Length
            Dim j As Integer = 0
            While j < Teil.Length AndAlso Daten(i + j) = Teil(j)
                j += 1
            End While
            If j = Teil.Length Then Return True
        Next
        Return False
    End Function

End Module
