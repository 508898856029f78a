' Controls a GNSS receiver over a serial port or a Bluetooth link, using binary hex frames and
' text "SOUTH,..." commands, and manages its NTRIP or GSM correction link. Antenne_verbinden opens
' the transport. VerbindungAufbauen then runs a fixed command sequence: modem link, modem access,
' an optional CLOSE, optional connection setup with OPEN, and closing modem access, while it
' advances a progress dialog and the connection log. Commands go out through Schreibe, and replies
' are polled through Lese and Lese_mit_Timeout, which pump UI messages while they wait. After a
' connect, AutoReceive starts a background thread that cuts the incoming stream into NMEA
' sentences in NmeaLines, which Hole_NMEA_Daten drains. That thread runs while the shared lesen
' flag is True, so VerbindungAufbauen switches reception off before it reads replies itself.
Imports System.Collections.Generic
Imports System.Threading
Imports System.IO.Ports
Imports System.ComponentModel
Imports NorbeTia.GPS.clsLog_Verbindung
Imports NorbeTia.Basis.Einstellungen
Imports NorbeTia.Basis.Funktionen
Imports System.Globalization
Imports System.Text


Public MustInherit Class GPS_Stonex_S9_kompatibel
    Inherits GPS_Antenne_Basis

    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.nicht_definiert
        End Get
    End Property

    ''' <summary>
    ''' nur_Geräteverbindung_trennen= True, damit die Statusänderung nicht als gewollte Trennung erkannt wird und entsprechende Dialoge erscheinen
    ''' </summary>
    ''' <param name="nur_Geräteverbindung_trennen"></param>
    ''' <remarks></remarks>
    Public Overrides Sub Antenne_trennen(Optional ByVal nur_Geräteverbindung_trennen As Boolean = False)

        ' The default path first runs the full NTRIP disconnect sequence over the still-open
        ' transport, then closes the transport. With True, only the transport is closed.
        If nur_Geräteverbindung_trennen = False Then
            Echtzeitkorrekturen_trennen()
        End If

        ' Only the transport matching Verbindungsart is closed. Any other value leaves everything
        ' open.
        Select Case Verbindungsart

            Case mögliche_Verbindungsarten.serielle_Schnittstelle

                Serial.Schließen()

            Case mögliche_Verbindungsarten.Bluetooth

                Bluetooth_Verbindung_Schließen()

        End Select

    End Sub

    Public Overrides Sub Antenne_konfigurieren()

        ' Runs only the configuration branch of the command sequence, without opening or closing
        ' the correction link.
        VerbindungAufbauen(False, False, True)

    End Sub

    'wird von Antenne_konfigurieren() und Echtzeitkorrekturen_verbinden() aufgerufen
    Private Sub Antenne_Konfigurieren_intern(Optional ByVal nur_Verbindung As Boolean = False)

        Einstellungen.Laden()

        ' With nur_Verbindung False, the receiver settings frame is sent. With True, the
        ' correction-link settings are written and saved.
        If nur_Verbindung = False Then

            'Konfiguration einstellen (Antennenhöhe, Elevationswinkel, NMEA-Intervall)

            Dim s As String = getString_sonstige_Einstellungen(0, 1, Einstellungen.ElevationsMaske, 5)
            Dim s_hex As String = ""
            ' Turns the packed hex text into the "0x.. " token form that Schreibe expects in hex
            ' mode, e.g. "2429D6" becomes "0x24 0x29 0xD6 ".
            For t As Integer = 0 To s.Length - 1 Step 2
                s_hex &= "0x" + s.Substring(t, 2) + " "
            Next

            Schreibe(s_hex, 500, True)

        Else

            'Verbindung konfigurieren
            Dim antwort As String = String.Empty

            ' The Internet profile sets up the caster, credentials and APN. Any other profile goes
            ' to the GSM branch, which passes the NtripBenutzername setting to SETGSM. Each call
            ' waits until its reply pattern appears or its timeout ends, then the next command
            ' follows.
            If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Internet Then

                'Baseconfig setzen
                antwort = Schreibe_mit_Rückgabe("SOUTH,MODEGPRS", False, 500, "*modegprs*ok*")

                antwort = Schreibe_mit_Rückgabe("SOUTH,MODENTRIP", False, 500, "*modentrip*ok*")

                antwort = Schreibe_mit_Rückgabe("SOUTH,IPSET," + Einstellungen.NtripIpAdresse + "," + Einstellungen.NtripPort + "," + Einstellungen.NtripMountPoint + ",", False, 500, "*ipset*ok*")

                antwort = Schreibe_mit_Rückgabe("SOUTH,USER," + Einstellungen.NtripBenutzername + ":" + Einstellungen.NtripPasswort, False, 500, "*user*ok*")

                antwort = Schreibe_mit_Rückgabe("SOUTH,APN," + Einstellungen.APN + "," + Einstellungen.APN_Benutzername + "," + Einstellungen.APN_Kennwort + ",", False, 500, "*apn*ok*")

                antwort = Schreibe_mit_Rückgabe("SOUTH,USEDNS,OFF", False, 500, "*usedns*ok*")

            Else

                antwort = Schreibe_mit_Rückgabe("SOUTH,AUTOCONNECT,OFF", False, 2500, "*connect*ok*")

                antwort = Schreibe_mit_Rückgabe("SOUTH,MODEGSM", False, 2500, "*modegsm*ok*")

                antwort = Schreibe_mit_Rückgabe("SOUTH,SETGSM,1," + Einstellungen.NtripBenutzername, False, 2500, "*setgsm*ok*")

            End If

            ' SAVECONFIG runs after either branch, so the settings written above are stored by the
            ' receiver.
            antwort = Schreibe_mit_Rückgabe("SOUTH,SAVECONFIG", False, 500, "*saveconfig*ok*")  'warte auf bestimmte Rückgabe einstellen

        End If

    End Sub

    Public Overrides Function Antenne_verbinden(Optional ByVal nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean

        Log_Verbindung.Verbindung_Start()

        Cursor_Waitcursor()

        Dim ErfolgreicheVerbindung As Boolean = False

        Select Case Verbindungsart

            Case mögliche_Verbindungsarten.serielle_Schnittstelle

                'Öffne Verbindung zur Antenne
                'Konnte die Verbindung hergestellt werden?
                ErfolgreicheVerbindung = Serial.Öffnen(COMPort, 115200, Parity.None, 8, StopBits.One, Handshake.None, True)

            Case mögliche_Verbindungsarten.Bluetooth

                ErfolgreicheVerbindung = Bluetooth_Verbindung_Öffnen("default")

        End Select

        If ErfolgreicheVerbindung Then
            Log_Verbindung.Log("Antennenverbindung OK", False)
        Else
            Log_Verbindung.Log("Antenne konnte nicht verbunden werden!", True)
        End If

        Log_Verbindung.Verbindung_Ende()

        ' The 250 ms pause comes before any command is sent over the fresh link.
        If ErfolgreicheVerbindung Then

            Thread.Sleep(250)

            If nur_Geräteverbindung_initialisieren = False Then
                ' Connect and Disconnect are both passed, so the sequence sends CLOSE before it
                ' sets up the link and sends OPEN again.
                VerbindungAufbauen(True, True, False)
            End If

        End If

        Cursor_Default()

        ' The result is the live transport state from Antenne_verbunden, not the local success
        ' flag.
        Return Antenne_verbunden

    End Function

    Public Overrides Function Mountpointliste_ermitteln() As List(Of String)

        Log_Verbindung.Mountpointliste_Start()

        Dim antwort As String

        Dim tmp As New List(Of String)

        ' A connected receiver is first disconnected completely, including the correction link, so
        ' the lookup starts from a closed state.
        If Antenne_verbunden = True Then Antenne_trennen()

        Try

            Cursor_Waitcursor()

            ' The dialog has 10 steps, matching the ten WarteDialogPerformStep calls below.
            WarteDialogAnzeigen(ParentForm, 10, Mountpointliste_ermitteln_Text_frmProgress, "Bitte warten...", False, False)

            ' True opens only the transport. No NTRIP sequence runs and AutoReceive stays off, so
            ' the replies below are read here.
            Antenne_verbinden(True)

            WarteDialogPerformStep(1)

            antwort = Schreibe_mit_Rückgabe("0x24 0x3B 0xC4 0x01 0x00 0x04 0xDE", True, 2500)  'OK, modem data link

            antwort = Schreibe_mit_Rückgabe("0x24 0x35 0xCA 0x01 0x00 0x02 0xD8", True, 2500)  'OK, "access to modem unit"

            WarteDialogPerformStep(1)

            ' The caster address and port come from the lookup settings. The mountpoint field is
            ' left empty.
            antwort = Schreibe_mit_Rückgabe("SOUTH,IPSET," + Einstellungen.Mountpointliste_ermitteln_NtripIpAdresse + "," + Einstellungen.Mountpointliste_ermitteln_NtripPort + ",,", False, 2500, "*ipset*ok*")

            WarteDialogPerformStep(1)

            antwort = Schreibe_mit_Rückgabe("SOUTH,CLOSE", False, 15000, "*ok*")

            WarteDialogPerformStep(1)

            antwort = Schreibe_mit_Rückgabe("SOUTH,OPEN", False, 15000, "*ok*")

            WarteDialogPerformStep(1)

            Dim tmp_Antwort As String = ""
            Dim vergangene_Zeit As New Stopwatch
            vergangene_Zeit.Start()
            ' Collects all text for up to 30 s, polling every MilliSecondsWait ms. It stops early
            ' once "endsourcetable" shows up in any chunk, checked case-insensitively. Any
            ' exception during a read also ends the loop and keeps what was collected.
            While vergangene_Zeit.ElapsedMilliseconds < 30000L
                Try
                    Thread.Sleep(MilliSecondsWait)
                    Dim z As String
                    z = Lese()
                    tmp_Antwort &= z
                    If z.ToLower.Contains("endsourcetable") Then Exit While
                Catch ex As Exception
                    If Debugger.IsAttached Then Debugger.Break()
                    Exit While
                End Try
            End While
            vergangene_Zeit.Stop()

            WarteDialogPerformStep(1)

            ' The collected text is handed over as a whole, so a table cut off by the 30 s limit
            ' is parsed as far as it arrived.
            tmp = NTRIP_Sourcetable_ermittle_Mountpoints(tmp_Antwort)

            WarteDialogPerformStep(1)

            antwort = Schreibe_mit_Rückgabe("SOUTH,CLOSE", False, 15000, "*ok*")

            WarteDialogPerformStep(1)

            Schreibe("0x24 0x35 0xCA 0x01 0x00 0x00 0xDA", 2500, True)  'close "access to modem unit"

            WarteDialogPerformStep(1)

            ' Antenne_trennen with no argument again runs the NTRIP disconnect sequence before the
            ' transport closes.
            Antenne_trennen()

            WarteDialogPerformStep(1)

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Abfrage der Mountpointliste!")
            ' After an error only the transport is closed. The list returned is whatever had been
            ' collected before the failure.
            If Antenne_verbunden Then Antenne_trennen(True)
        Finally
            WarteDialogSchließen()
        End Try

        Log_Verbindung.Mountpointliste_Ende()

        Return tmp

    End Function

    ''' <summary>
    ''' Each KANN_ property reports a fixed True for its NMEA sentence type.
    ''' </summary>
    Public Overrides ReadOnly Property KANN_GSV() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GSA() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GGA() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GST() As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' The serial transport read by Lese and written by Schreibe when Verbindungsart is serial. It
    ''' is opened in Antenne_verbinden.
    ''' </summary>
    Private WithEvents Serial As New Schnittstellen.Schnittstelle_Seriell

    Public Overrides ReadOnly Property Antenne_verbunden() As Boolean
        Get
            ' Reports the state of the transport chosen by Verbindungsart. Any other value counts
            ' as not connected.
            Select Case Verbindungsart
                Case mögliche_Verbindungsarten.serielle_Schnittstelle
                    Return Serial.Offen
                Case mögliche_Verbindungsarten.Bluetooth
                    Return Bluetooth_ist_verbunden()
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public Overrides Sub Echtzeitkorrekturen_trennen()

        ' Runs the disconnect sequence, then makes sure reception is off and drops sentences not
        ' yet fetched, so Hole_NMEA_Daten returns nothing stale.
        VerbindungAufbauen(False, True, False)
        AutoReceive(False, False)

        SyncLock NmeaLines
            NmeaLines.Clear()
            NmeaLines.TrimExcess()
        End SyncLock

    End Sub

    Public Overrides ReadOnly Property Unterstützt_Verbindungstest() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub Verbindungstest()

        ' Starts from a closed receiver and an empty log, so the log shown at the end holds only
        ' this test.
        If Antenne_verbunden() Then Antenne_trennen()
        Log_Verbindung.Logeinträge.Clear()

        Log_Verbindung.Init_Verbindungstest()

        ' The flag is on only during this connect. It makes VerbindungAufbauen check the reply to
        ' OPEN through Prüfe_Rückgabe, instead of querying signal strength first.
        _Prüfe_Rückgabe_bei_Connect = True

        Antenne_verbinden()

        _Prüfe_Rückgabe_bei_Connect = False

        If Antenne_verbunden() Then

            Antenne_trennen()

            If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Internet Then

                Thread.Sleep(2500)

                ' The internet test counts as passed when at least one mountpoint comes back. An
                ' empty list, including one left after an error, counts as failed.
                If Mountpointliste_ermitteln().Count > 0 Then
                    Log_Verbindung.Log("Antennenverbindung OK", False)
                    Log_Verbindung.Log("Internetverbindung OK", False)
                Else
                    Log_Verbindung.Log("Antennenverbindung OK", False)
                    Log_Verbindung.Log("Internetverbindung fehlgeschlagen!", True)
                End If

                If Antenne_verbunden() Then Antenne_trennen()

            End If

        End If

        Log_Verbindung.Log_anzeigen()


    End Sub

    'Aufbau der NTRIP-Verbindung
    Private Sub VerbindungAufbauen(ByVal Connect As Boolean, ByVal Disconnect As Boolean, ByVal Konfigurieren As Boolean)

        Cursor_Waitcursor()

        ' Signal strength is reset to unknown (-1) on every run. It is set again only when a CSQ
        ' query succeeds.
        _Signalstärke = -1.0

        Dim alle_Befehle_gesendet As Boolean = False

        Try

            ' Six steps always run, plus one for each requested part: Connect, Disconnect,
            ' Konfigurieren. For example, Connect and Disconnect together give 8.
            Dim Anzahl_Schritte As Integer = 6

            If Connect Then Anzahl_Schritte += 1

            If Disconnect Then Anzahl_Schritte += 1

            If Konfigurieren Then Anzahl_Schritte += 1

            ' The dialog and the start logs follow the first true flag in the order Connect,
            ' Disconnect, Konfigurieren. With Connect and Disconnect both set, only the connect
            ' logs are written.
            If Connect Then
                Einstellungen.Laden()
                Log_Verbindung.Verbindung_Internet_Start()
                Log_Verbindung.Verbindung_RTK_Start()
                If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Internet Then
                    WarteDialogAnzeigen(ParentForm, Anzahl_Schritte, "verbinde NTRIP", "Bitte warten...", False, False)
                Else
                    WarteDialogAnzeigen(ParentForm, Anzahl_Schritte, "wähle '" + Einstellungen.NtripBenutzername + "'", "Bitte warten...", False, False)
                End If
            ElseIf Disconnect Then
                Log_Verbindung.Verbindung_RTK_trennen_Start()
                Log_Verbindung.Verbindung_Internet_trennen_Start()
                WarteDialogAnzeigen(ParentForm, Anzahl_Schritte, "trenne NTRIP", "Bitte warten...", False, False)
            ElseIf Konfigurieren Then
                Log_Verbindung.Konfigurieren_Start()
                WarteDialogAnzeigen(ParentForm, Anzahl_Schritte, "konfiguriere Antenne", "Bitte warten...", False, False)
            End If

            WarteDialogPerformStep(1)

            ' Stops the background reader so the replies read below are not taken by the NMEA
            ' thread.
            AutoReceive(False, False)

            WarteDialogPerformStep(1)

            If Konfigurieren Then

                Antenne_Konfigurieren_intern()

                WarteDialogPerformStep(1)

            End If

            Log_Verbindung.Log("Change to modem data link...", False)
            If Schreibe("0x24 0x3B 0xC4 0x01 0x00 0x04 0xDE", 500, True) Then
                Log_Verbindung.Log("OK!", False)
            Else
                Log_Verbindung.Log("Befehl konnte nicht gesendet werden!", True)
                ' Exit Try jumps past the rest of the steps and the end logs. The dialog still
                ' closes and the flag below is set to False.
                Exit Try
            End If

            WarteDialogPerformStep(1)

            Log_Verbindung.Log("Access to modem unit...", False)
            If Schreibe("0x24 0x35 0xCA 0x01 0x00 0x02 0xD8", 500, True) Then
                Log_Verbindung.Log("OK!", False)
            Else
                Log_Verbindung.Log("Befehl konnte nicht gesendet werden!", True)
                Exit Try
            End If

            WarteDialogPerformStep(1)

            ' After CLOSE, Prüfe_Rückgabe is called without SOUTH_OPEN, which leads to no reply
            ' check or log entry.
            If Disconnect Then

                Log_Verbindung.Log("deinitialisiere alle Verbindungen...", False)
                If Schreibe("SOUTH,CLOSE", 500, False) Then
                    Log_Verbindung.Log("OK!", False)
                Else
                    Log_Verbindung.Log("Befehl konnte nicht gesendet werden!", True)
                    Exit Try
                End If

                Prüfe_Rückgabe(False, True)

                WarteDialogPerformStep(1)

            End If

            If Connect Then

                ' The phone profile gets an extra CLOSE before setup. Its send result is not
                ' checked.
                If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Telefon Then
                    Schreibe("SOUTH,CLOSE", 500, False)
                End If

                _Echtzeitkorrekturen_verbunden = False

                Log_Verbindung.Log("initialisiere alle Verbindungen...", False)

                ' Without the configuration step, the connection settings and SAVECONFIG are
                ' written here before OPEN.
                If Konfigurieren = False Then Antenne_Konfigurieren_intern(True)

                If _Prüfe_Rückgabe_bei_Connect = False Then
                    'Signalstärke abfragen
                    Signalstärke_abfragen()
                End If

                ' OPEN is followed by a 2100 ms wait before any reply check or further command.
                If Schreibe("SOUTH,OPEN", 2100, False) Then
                    Log_Verbindung.Log("OK!", False)
                Else
                    Log_Verbindung.Log("Befehl konnte nicht gesendet werden!", True)
                    Exit Try
                End If

                If _Prüfe_Rückgabe_bei_Connect Then Prüfe_Rückgabe(True, False)

                WarteDialogPerformStep(1)

            End If

            ' Time 0 means no pause after this command.
            If Schreibe("0x24 0x35 0xCA 0x01 0x00 0x00 0xDA", 0, True) Then
                Log_Verbindung.Log("OK!", False)
            Else
                Log_Verbindung.Log("Befehl konnte nicht gesendet werden!", True)
                Exit Try
            End If

            WarteDialogPerformStep(1)

            If Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then Bluetooth_Flushbuffer()

            ' Only a connect leaves reception running. Disconnect and configure end with reception
            ' off and the line buffer cleared.
            If Connect Then
                AutoReceive(True, False)
            Else
                AutoReceive(False, False)
            End If

            WarteDialogPerformStep(1)

            If Connect Then

                Log_Verbindung.Verbindung_Internet_Ende()
                Log_Verbindung.Verbindung_RTK_Ende()

            ElseIf Disconnect Then

                Log_Verbindung.Verbindung_RTK_trennen_Ende()
                Log_Verbindung.Verbindung_Internet_trennen_Ende()

            ElseIf Konfigurieren Then

                Log_Verbindung.Konfigurieren_Ende()

            End If

            alle_Befehle_gesendet = True

        Catch ex As Exception

            Fehlerdialog(ex, "Fehler bei Antennenverbindung!")

        End Try

        WarteDialogSchließen()
        Cursor_Default()
        ' The flag follows the requested Connect value if all commands were sent, not a reply
        ' from the receiver.
        _Echtzeitkorrekturen_verbunden = Connect AndAlso alle_Befehle_gesendet

    End Sub


    ''' <summary>
    ''' Builds the settings frame as hex text: fixed leading bytes, then height, interval, elevation
    ''' and PDOP, then a one-byte XOR checksum over all preceding bytes. Hex rounds each Double to a
    ''' whole number first.
    ''' </summary>
    Private Shared Function getString_sonstige_Einstellungen(ByVal Antennenhöhe As Double, ByVal NMEA_Intervall As Integer, ByVal Elevationswinkel As Double, ByVal max_PDOP As Double) As String

        Dim Antennenhöhe_hex As String

        'Hex-Werte können negativ sein, 4 Stellen belegen
        Antennenhöhe_hex = Hex(Antennenhöhe * 1000).PadLeft(4, "0")

        ' Swaps the two bytes of the height so the low byte comes first. For example, 1.234 m
        ' gives 1234 = "04D2", which is sent as "D204".
        Antennenhöhe_hex = Antennenhöhe_hex.Substring(2) + Antennenhöhe_hex.Substring(0, 2) 'Stonex will das so

        Dim NMEA_Intervall_hex As String = Hex(NMEA_Intervall).PadLeft(2, "0")

        Dim Elevationswinkel_hex As String= Hex(Elevationswinkel).PadLeft(2, "0")

        ' PDOP is scaled by 10, so 5 becomes 50 = "32".
        Dim max_PDOP_hex As String= Hex(max_PDOP * 10).PadLeft(2, "0")

        Dim getSonstigeEinstellungen_String As String= ""

        getSonstigeEinstellungen_String &= "24"

        getSonstigeEinstellungen_String &= "29D6"

        getSonstigeEinstellungen_String &= "0900"

        getSonstigeEinstellungen_String &= "61626364"

        getSonstigeEinstellungen_String &= Antennenhöhe_hex '[Antennenhöhe]

        getSonstigeEinstellungen_String &= NMEA_Intervall_hex '[NMEA_Intervall] = 01...14 (0,01...20 seconds)

        getSonstigeEinstellungen_String &= Elevationswinkel_hex '[Elevationswinkel] = 0...4D (0...77 degree)

        getSonstigeEinstellungen_String &= max_PDOP_hex '[max_PDOP] = 01...32 (0,1...5)

        Dim getSonstigeEinstellungen_Bytearray As New List(Of Byte)

        For i As Integer = 0 To getSonstigeEinstellungen_String.Length - 1 Step 2
            getSonstigeEinstellungen_Bytearray.Add(Byte.Parse(getSonstigeEinstellungen_String.Substring(i, 2), NumberStyles.HexNumber))
        Next

        ' The checksum starts from the first byte, so every byte of the frame, including the
        ' leading 0x24, is XORed into it.
        Dim newChecksum As Byte = getSonstigeEinstellungen_Bytearray(0)

        For i As Integer = 1 To getSonstigeEinstellungen_Bytearray.Count - 1
            newChecksum = newChecksum Xor getSonstigeEinstellungen_Bytearray.Item(i)
        Next

        Dim newChecksum_hex As String= Hex(newChecksum).PadLeft(2, "0")

        getSonstigeEinstellungen_String &= newChecksum_hex

        Return getSonstigeEinstellungen_String

    End Function

    ''' <summary>
    ''' The pause between reads in the sourcetable loop of Mountpointliste_ermitteln.
    ''' </summary>
    Private Const MilliSecondsWait As Integer = 50

#Region "antwort-prüfen"

    Private Sub Prüfe_Rückgabe(Optional ByVal SOUTH_OPEN As Boolean = False, Optional ByVal SOUTH_CLOSE As Boolean = False)

        ' This local name hides the base member of the same name and holds only the text used in
        ' log messages. It stays empty for profiles other than Internet and Telefon.
        Dim Verbindungsart As String = String.Empty

        Select Case Einstellungen_ReadOnly.Verbindungsart

            Case RTK_Profil.mögliche_Profilarten.Internet

                Verbindungsart = "GPRS"

            Case RTK_Profil.mögliche_Profilarten.Telefon

                Verbindungsart = "GSM"

        End Select

        If SOUTH_OPEN Then

            Dim ConnectAntwort As String = ""

            ' Waits up to 5 s for any text that contains OPEN. An empty result means the receiver
            ' gave no reply, which leads to the message box below.
            ConnectAntwort = Lese_mit_Timeout(5000, "*OPEN*")

            If ConnectAntwort <> "" Then

                If ConnectAntwort.Contains("SOUTH") Then

                    ' Parsing starts at the first "SOUTH", and the third comma field is taken as
                    ' the status. For example, "SOUTH,OPEN,3" gives "3" and an error log, while
                    ' "SOUTH,OPEN,OK" gives a success log.
                    Dim tmp As String() = Split(ConnectAntwort.Substring(ConnectAntwort.IndexOf("SOUTH")), ",")

                    If tmp.Length >= 3 Then

                        Dim Fehlercode As String = tmp(2)

                        If tmp(2).Contains(" ") Then

                            Try
                                ' When the field has a space, only the first character before that
                                ' space is kept. For example, "OK xyz" becomes "O", which then
                                ' logs neither an error nor a success.
                                Fehlercode = CStr((tmp(2).Substring(0, tmp(2).IndexOf(" ")))(0))
                            Catch ex As Exception
                            End Try

                        End If

                        If Fehlercode.ToLower.Trim <> "ok" Then

                            If Fehlercode <> "0" AndAlso Fehlercode <> "O" Then 'manchmal wird das O mit dem Buchstaben O übertragen, manchmal mit der Null --> vereinfache :-)
                                Log_Verbindung.Log("FEHLERCODE " + Fehlercode + " beim Aufbau der " + Verbindungsart + "-Verbindung!", True)
                            End If

                        Else

                            Log_Verbindung.Log(Verbindungsart + "-Verbindung OK!", False)

                        End If

                    End If

                Else

                    Log_Verbindung.Log("Keine Rückmeldung zum Status der " + Verbindungsart + "-Verbindung erhalten!", True)

                End If

                ' The signal strength is queried after any reply that was received, whether or not
                ' it contained SOUTH.
                Signalstärke_abfragen()

            Else

                Log_Verbindung.Log("Keine Rückmeldung zum Status der " + Verbindungsart + "-Verbindung erhalten!", True)

                Messagebox_mit_Standardbuttons_anzeigen("Keine Rückmeldung der Antenne zum Status der " + Verbindungsart + "-Verbindung erhalten!" + Environment.NewLine + Environment.NewLine + "Bitte stellen Sie die Verbindung ggf. erneut her oder starten die Antenne neu.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Set to True only around the connect inside Verbindungstest.
    ''' </summary>
    Private _Prüfe_Rückgabe_bei_Connect As Boolean = False

#End Region

    Private Sub Signalstärke_abfragen()

        Dim antwort As String

        ' Waits up to 5 s for text matching "*south,csq,*", case-insensitively. The third comma
        ' field is read as the raw value, and at least four fields are required.
        antwort = Schreibe_mit_Rückgabe("SOUTH,CSQ", False, 5000, "*south,csq,*")

        Dim tmp As String()

        Try

            tmp = antwort.Split(",")

            If tmp.Length >= 4 Then

                Dim SignalstärkeString As String = tmp(2)

                If IsNumeric(SignalstärkeString) AndAlso CInt(SignalstärkeString) >= 0 AndAlso CInt(SignalstärkeString) <= 31 Then

                    'Ist der Wert zwischen 0 und 31, geht die Solldämpfung von -113dBm bis -51dBm
                    'Umrechnung in Prozent: 0...31 --> 0...100%

                    Dim Prozent As Integer = CInt(100 / 31 * CInt(SignalstärkeString))

                    ' Strengths of 33% or less are written to the log as errors.
                    Log_Verbindung.Log("Signalstärke: " + CStr(Prozent) + "%", (Prozent <= 33))

                    ' Stored as a fraction, e.g. 48% becomes 0.48.
                    _Signalstärke = Prozent / 100

                End If

            End If

        Catch ex As Exception
        End Try

    End Sub

    Public Overrides Sub Echtzeitkorrekturen_verbinden()

        VerbindungAufbauen(True, False, False)

    End Sub

    ''' <summary>
    ''' Set from VerbindungAufbauen's result. The background thread can also set it when it sees
    ''' "ICY 200 OK".
    ''' </summary>
    Private _Echtzeitkorrekturen_verbunden As Boolean = False
    Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden() As Boolean
        Get
            Return _Echtzeitkorrekturen_verbunden
        End Get
    End Property

    ''' <summary>
    ''' Shared by the background reader, which appends, and the callers that copy or clear it. Every
    ''' access in this class locks on the list itself.
    ''' </summary>
    Private NmeaLines As New List(Of String)

    Public Overrides Function Hole_NMEA_Daten() As List(Of String)

        ' Copies and clears under one lock, so a sentence added by the reader goes either into
        ' this batch or into the next one, never both.
        Dim lst As New List(Of String)

        SyncLock NmeaLines
            lst.AddRange(NmeaLines)
            NmeaLines.Clear()
            NmeaLines.TrimExcess()
        End SyncLock

        Return lst

    End Function

    ''' <summary>
    ''' Loop condition of the background reader. Setting it False makes the thread leave its loop at
    ''' the next check.
    ''' </summary>
    Private lesen As Boolean = True
    Private LeseNmea As Boolean = False
    Private LeseICY200OK As Boolean = False

    'AutoReceive starten
    Private Sub AutoReceive(ByVal NMEA As Boolean, ByVal ICY200OK As Boolean)

        Try

            LeseNmea = NMEA
            LeseICY200OK = ICY200OK
            ' Reception runs if either mode is requested. Each call replaces both modes.
            lesen = NMEA Or ICY200OK

            If lesen = True Then

                'Alle Daten auslesen, die können weg
                Lese()

                Dim NewThread As New Thread(AddressOf AutoReceive2)
                NewThread.IsBackground = True
                NewThread.Start()


            Else

                ' Waits 100 ms after clearing the flag, then empties the sentence buffer.
                Thread.Sleep(100)

                SyncLock NmeaLines
                    NmeaLines.Clear()
                    NmeaLines.TrimExcess()
                End SyncLock

            End If

        Catch ex As Exception
        End Try

    End Sub

    Private Sub AutoReceive2()

        Dim strLast As String

        Dim strNew As String = ""

        While lesen

            Try

                'übernehmen des letzte Fragmente der letzten Leserunde
                strNew &= Lese()

                If LeseNmea Then

                    'vollständige NMEA-Sätze abarbeiten, bis sich nichts mehr ändert
                    strLast = ""
                    ' Each GetNmeaString call removes at most one sentence, so the call repeats
                    ' until the text no longer changes.
                    Do While strLast <> strNew
                        strLast = strNew
                        strNew = GetNmeaString(strNew)
                    Loop

                ElseIf LeseICY200OK AndAlso strNew.Contains("ICY 200 OK") Then

                    _Echtzeitkorrekturen_verbunden = True
                    lesen = False
                    Exit While

                End If

                If LeseNmea Then
                    Thread.Sleep(200)
                Else
                    Thread.Sleep(100)
                End If

            Catch ex As Exception
                ' Any error other than a thread abort stops reception and is written to the error
                ' log file.
                If Not TypeOf ex Is System.Threading.ThreadAbortException Then
                    lesen = False
                    Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung der Antennendaten!", False)
                End If
            End Try

        End While

    End Sub

    Private Function Lese() As String

        Dim strNew As String = ""

        Try

            If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then

                ' Reads only the bytes already waiting and returns at once when there are none.
                ' The bytes are decoded as ASCII.
                Dim BytesToRead As Integer = Serial.SerialPort.BytesToRead

                If BytesToRead <= 0 Then Exit Try
                Dim ByteBuffer(0 To BytesToRead) As Byte
                Serial.SerialPort.ReadTimeout = 5000
                BytesToRead = Serial.SerialPort.Read(ByteBuffer, 0, BytesToRead)
                strNew &= System.Text.Encoding.ASCII.GetString(ByteBuffer, 0, BytesToRead)

            ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then

                Dim vergangene_Zeit_Read As New Stopwatch
                vergangene_Zeit_Read.Start()

                ' Bluetooth reads continue while data keeps arriving, for up to 100 ms per call.
                While Schnittstelle_Bluetooth.getBasisStream.DataAvailable AndAlso (vergangene_Zeit_Read.ElapsedMilliseconds < 100)
                    Dim Bytes_to_read As Integer = Schnittstelle_Bluetooth.BluetoothClient.Client.Available

                    If Bytes_to_read > 0 Then
                        Dim ByteBuffer(0 To Bytes_to_read) As Byte
                        Bytes_to_read = Schnittstelle_Bluetooth.getBasisStream.Read(ByteBuffer, 0, Bytes_to_read)
                        strNew &= System.Text.Encoding.ASCII.GetString(ByteBuffer, 0, Bytes_to_read)
                    End If
                End While

                vergangene_Zeit_Read.Stop()

            End If

        Catch ex As Exception
        End Try

        ' Errors are swallowed, so a failed read returns whatever was collected before it, often
        ' an empty string.
        Return strNew

    End Function

    Private Function GetNmeaString(ByVal strNMEA As String) As String

        ' Line breaks are removed first, so sentences are separated only by their leading "$".
        strNMEA = strNMEA.Replace("" + vbLf + "", "").Replace("" + vbCr + "", "")
        Dim i As Integer = strNMEA.IndexOf("$")
        ' Without a "$", or with "$" as the second-to-last character, the text is returned
        ' unchanged and no sentence is taken.
        If i < 0 OrElse i = strNMEA.Length - 2 Then Return strNMEA
        Dim j As Integer = strNMEA.IndexOf("$", i + 1)
        If j > -1 Then
            ' The text between two "$" signs is a candidate. It is accepted only if it has a "*"
            ' third from the end, leaving room for a two-character checksum. Anything before the
            ' first "$" is dropped.
            Dim t As String = strNMEA.Substring(i, j - i).Trim
            If t.Length > 3 AndAlso t.StartsWith("$") AndAlso t(t.Length - 3) = "*" Then
                SyncLock NmeaLines
                    NmeaLines.Add(t)
                End SyncLock
            End If
            ' For example, "x$GPGGA,1*4F$GPG" stores "$GPGGA,1*4F" and returns "$GPG", which waits
            ' for more data.
            Return strNMEA.Substring(j)
        Else
            ' A single sentence is accepted only when it starts at position 0 and already ends in
            ' "*" plus two characters. Otherwise it is kept for the next read.
            If i = 0 AndAlso strNMEA.Length > 3 AndAlso strNMEA(strNMEA.Length - 3) = "*" Then
                SyncLock NmeaLines
                    NmeaLines.Add(strNMEA)
                End SyncLock
                Return String.Empty
            Else
                Return strNMEA
            End If
        End If

    End Function

    ''' <summary>
    ''' INTERN: Wird direkt zur Übertragung an die Antenne verwendet --> WICHTIG!!!
    ''' </summary>
    ''' <param name="HexString"></param>
    ''' <param name="alsHexString"></param>
    ''' <remarks></remarks>
    Private Function Schreibe(ByVal HexString As String, ByVal Time As Integer, ByVal alsHexString As Boolean) As Boolean

        'Zugangsdaten nicht ins Protokoll schreiben
        Dim Logtext As String = HexString
        ' USER and APN commands are written to the log with their values masked.
        If HexString.StartsWith("SOUTH,USER,") Then
            Logtext = "SOUTH,USER,***"
        ElseIf HexString.StartsWith("SOUTH,APN,") Then
            Logtext = "SOUTH,APN,***"
        End If

        Log_Verbindung.Sende_Befehl(Logtext)

        Dim Daten As Byte()

        Dim ErfolgreichGesendet As Boolean

        ErfolgreichGesendet = False

        ' Hex mode converts the "0x.. " token text into raw bytes. Text mode sends UTF-8 with
        ' Environment.NewLine appended.
        If alsHexString Then

            Daten = ConvertHexStringToByteArray(HexString)

        Else

            Daten = System.Text.Encoding.UTF8.GetBytes(HexString + Environment.NewLine)

        End If

        If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then

            ' For serial, success means Write did not throw. Write errors reach the caller as
            ' exceptions.
            If Daten.Length > 0 Then
                Serial.SerialPort.WriteTimeout = 5000
                Serial.SerialPort.Write(Daten, 0, Daten.Length)
            End If

            ErfolgreichGesendet = True

        ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then

            ' Bluetooth clears pending input before sending, and the result of the send is
            ' returned.
            Bluetooth_Flushbuffer()
            ErfolgreichGesendet = Bluetooth_sende_Daten(Daten, 5000, True)

        End If

        ' The wait happens after the send, so the next command or read follows at least Time ms
        ' later.
        If Time > 0 Then System.Threading.Thread.Sleep(Time)

        Return ErfolgreichGesendet

    End Function

    ''' <summary>
    ''' EXTERN: versendet BYTE-Daten und überprüft das Ergebnis
    ''' </summary>
    ''' <param name="HexString"></param>
    ''' <remarks></remarks>
    Private Function Schreibe_mit_Rückgabe(ByVal HexString As String, ByVal alsHexString As Boolean, ByVal TimeOut As Integer, Optional ByVal warte_auf_bestimmte_Rückgabe As String = "") As String

        ' Replies are read only when the send succeeded. Otherwise an empty string is returned
        ' without waiting.
        If Schreibe(HexString, 0, alsHexString) Then
            Return Lese_mit_Timeout(TimeOut, warte_auf_bestimmte_Rückgabe)
        End If

        Return String.Empty

    End Function


    Private Function Lese_mit_Timeout(ByVal TimeOut As Integer, Optional ByVal warte_auf_bestimmte_Rückgabe As String = "") As String

        Dim allData As String = ""

        Dim vergangene_Zeit As New Stopwatch

        vergangene_Zeit.Start()

        ' Without a pattern, the loop returns at the first non-empty read. With one, it waits
        ' until all text received matches the Like pattern, compared in lower case, then reads
        ' once more before returning.
        While vergangene_Zeit.ElapsedMilliseconds <= TimeOut

            allData &= Lese()

            If warte_auf_bestimmte_Rückgabe = "" Then

                'Via Serial, Bluetooth wird durchgängig empfangen, Abbrechen ausreichend.
                If allData <> "" Then Exit While

            ElseIf allData.ToLower Like warte_auf_bestimmte_Rückgabe.ToLower Then

                'Via Serial, Bluetooth wird durchgängig empfangen, Abbrechen ausreichend.
                allData &= Lese()
                Exit While

            End If

            ' Keeps the UI responsive during waits of up to 15 s.
            Application.DoEvents()

        End While

        ' An empty reply is still logged when a timeout was set, so a missing answer shows up in
        ' the log.
        If allData <> "" OrElse TimeOut <> 0 Then Log_Verbindung.Empfange_Rückgabe(allData)

        Return allData

    End Function

    ''' <summary>
    ''' -1 means unknown. Otherwise it holds a fraction from 0 to 1 set by Signalstärke_abfragen.
    ''' </summary>
    Private _Signalstärke As Single = -1
    Public Overrides ReadOnly Property Signalstärke() As Single
        Get
            Return _Signalstärke
        End Get
    End Property

End Class
