' Drives a GNSS antenna over a serial or Bluetooth link with plain-text commands, sets it up as a
' rover, forwards NTRIP correction data to it, and collects the NMEA sentences it streams back.
' Antenne_verbinden opens the link, then VerbindungAufbauen sends the command sequence. It waits
' through Position_prüfen until a GGA reply holds a latitude, and then starts NMEA output, the
' background reader, the NTRIP controller and the correction handler, in that order. Every command
' goes through Schreibe_mit_Rückgabe, Schreibe, Lese_mit_Timeout and Lese, and the background
' thread also reads through Lese. For that reason AutoReceive(False) and StopNMEA run before any
' command exchange. NmeaLines is filled under a lock by the background thread and drained by
' Hole_NMEA_Daten, while the LeseNmea flag tells that thread when to stop.
Imports System.Text
Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen

Public Class GPS_Selvatro_GRIL
    Inherits GPS_Antenne_Basis

#Region "globale Deklarationen"
    ''' <summary>
    ''' Upper bound in milliseconds that Lese_mit_Timeout waits for a reply to each command sent
    ''' from this class. When no reply pattern is given, the wait ends as soon as any bytes arrive.
    ''' </summary>
    Private Const _Timeout As Integer = 2500
    Private Const MilliSecondsWait As Integer = 50 ' Wartezeit zwischen Befehl und Überprüfung rückgabe!
    ''' <summary>
    ''' Connection wrapper used whenever Verbindungsart is the serial interface. Lese, Schreibe and
    ''' Sende_aktuelle_Korrekturdaten bypass it and read or write its SerialPort directly.
    ''' </summary>
    Private WithEvents Serial As New Schnittstelle_Seriell
    ''' <summary>
    ''' wurde die Datenverbindung zum NTRIP Netzwerk aufgebaut?
    ''' </summary>
    ''' <remarks></remarks>
    Private _Echtzeitkorrekturen_verbunden As Boolean = False
    ''' <summary>
    ''' wird momentan im Hintergrund der seriellen Port ausgelesen?
    ''' </summary>
    ''' <remarks></remarks>
    Private LeseNmea As Boolean = False
    ''' <summary>
    ''' hier liegen momentan aktuelle Daten aus dem Hintergrundthread vor
    ''' </summary>
    ''' <remarks></remarks>
    Private NmeaLines As New List(Of String)
    ''' <summary>
    ''' aktuelle Signalstärke
    ''' </summary>
    ''' <remarks></remarks>
    Private _Signalstärke As Single = -1
    ''' <summary>
    ''' True only while Verbindungstest is running. A protected member whose name starts with an
    ''' underscore is not CLS-compliant, which the attribute declares.
    ''' </summary>
    <CLSCompliant(False)>
    Protected _Verbindungstest_läuft As Boolean = False
    ''' <summary>
    ''' wann wurde hier zuletzt der Batteriestatus geprüft?
    ''' </summary>
    ''' <remarks></remarks>
    Private _BatteryStatus_Prüfuhrzeit As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Batteriestatus in Prozent für den Akku 1
    ''' </summary>
    ''' <remarks></remarks>
    Private _BatteryStatus1 As Single = -1

#End Region

#Region "Antenne trennen"
    ''' <summary>
    ''' Unless only the device link is to be dropped, the NTRIP side is torn down first through
    ''' Echtzeitkorrekturen_trennen, which still sends commands over the open port, so the port must
    ''' close only afterwards. Connection kinds other than serial and Bluetooth are left untouched.
    ''' </summary>
    Overrides Sub Antenne_trennen(Optional nur_Geräteverbindung_trennen As Boolean = False)
        If nur_Geräteverbindung_trennen = False Then
            Echtzeitkorrekturen_trennen()
        End If
        Select Case Verbindungsart
            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                Serial.Schließen()
            Case mögliche_Verbindungsarten.Bluetooth
                Bluetooth_Verbindung_Schließen()
            Case Else
                'mache nix
        End Select
    End Sub
#End Region

#Region "Antenne konfigurieren"
    Overrides ReadOnly Property Unterstützt_Grundkonfiguration_durch_NorbeTia As Boolean
        Get
            Return True
        End Get
    End Property
    Overrides ReadOnly Property Grundkonfiguration_durch_NorbeTia_Abfragetext As String
        Get
            Return "Möchten Sie die GNSS-Antenne nun automatisch zur Verwendung mit NorbeTia konfigurieren lassen?" & Environment.NewLine & Environment.NewLine & "(nur notwendig bei der ersten Verwendung oder bei Problemen mit der Antenne)"
        End Get
    End Property
    ''' <summary>
    ''' The dialog is sized for three steps, matching the three PerformStep calls. Command mode is
    ''' set first so the following lines are read as commands, and NMEA output is stopped so the
    ''' init reply is not mixed with streamed sentences. The replies are not evaluated.
    ''' </summary>
    Public Overrides Sub Antenne_konfigurieren()
        NorbeTia.Basis.Funktionen.Cursor_Waitcursor()
        WarteDialogAnzeigen(ParentForm, 3, "konfiguriere Antenne", "Bitte warten...", False, False)
        Schreibe_mit_Rückgabe("%%set,cur/term/imode,cmd", _Timeout)
        WarteDialogPerformStep(1)
        System.Threading.Thread.Sleep(1000)
        StopNMEA()
        WarteDialogPerformStep(1)
        System.Threading.Thread.Sleep(1000)
        Schreibe_mit_Rückgabe("%%init,/setup/", _Timeout)
        WarteDialogPerformStep(1)
        System.Threading.Thread.Sleep(1000)


        WarteDialogSchließen()
        NorbeTia.Basis.Funktionen.Cursor_Default()
    End Sub
#End Region

#Region "Antenne verbinden"
    ''' <summary>
    ''' The result is Antenne_verbunden read again at the end, not Verbindungsstatus. A port that
    ''' opened and stays open therefore reports True even when the NTRIP setup inside
    ''' VerbindungAufbauen failed with an exception.
    ''' </summary>
    Public Overrides Function Antenne_verbinden(Optional nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean
        ' Antennenverbindung starten und öffnen
        Log_Verbindung.Verbindung_Start()
        Funktionen.Cursor_Waitcursor()
        Dim Verbindungsstatus As Boolean = False
        Select Case Verbindungsart
            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                ' 115200 baud, 8 data bits, no parity, one stop bit, no handshake.
                Verbindungsstatus = Serial.Öffnen(COMPort, 115200, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One, IO.Ports.Handshake.None, True)
            Case mögliche_Verbindungsarten.Bluetooth
                Verbindungsstatus = Bluetooth_Verbindung_Öffnen("default")
            Case Else
                'mache nix
        End Select
        If Verbindungsstatus = True Then
            Log_Verbindung.Log("Antennenverbindung OK", False)
        Else
            Log_Verbindung.Log("Antenne konnte nicht verbunden werden!", True)
        End If
        Log_Verbindung.Verbindung_Ende()
        If Verbindungsstatus = True Then
            System.Threading.Thread.Sleep(250)
            If nur_Geräteverbindung_initialisieren = False Then
                ' Passing both flags runs the connect logging and dialog and also calls StopNTRIP
                ' for any previous session, before the receiver is reconfigured and NTRIP started
                ' again.
                VerbindungAufbauen(True, True)
            End If
        End If
        NorbeTia.Basis.Funktionen.Cursor_Default()
        Return Antenne_verbunden
    End Function

    ''' <summary>
    ''' Reports the live state of the link on each read, so it turns False as soon as the port or
    ''' Bluetooth connection is closed, whichever path closed it.
    ''' </summary>
    Public Overrides ReadOnly Property Antenne_verbunden As Boolean
        Get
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
    Overrides ReadOnly Property Antennentyp As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.nicht_definiert
        End Get
    End Property

#End Region

#Region "Echtzeitkorrekturen trennen"
    ''' <summary>
    ''' The disconnect pass in VerbindungAufbauen already stops the reader. The second
    ''' AutoReceive(False) and the clear ensure that Hole_NMEA_Daten returns no lines left over from
    ''' the ended session.
    ''' </summary>
    Public Overrides Sub Echtzeitkorrekturen_trennen()
        VerbindungAufbauen(False, True)
        AutoReceive(False)
        SyncLock NmeaLines
            NmeaLines.Clear()
            NmeaLines.TrimExcess()
        End SyncLock

    End Sub
#End Region

#Region "Echtzeitkorrekturen verbinden"
    Overrides ReadOnly Property Unterstützt_Verbindungstest As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides Sub Echtzeitkorrekturen_verbinden()
        ' Connect only, with no StopNTRIP beforehand. The wait dialog gets 3 + 12 = 15 steps.
        VerbindungAufbauen(True, False)
    End Sub

    Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden As Boolean
        Get
            Return _Echtzeitkorrekturen_verbunden
        End Get
    End Property
#End Region

#Region "Höhenkorrektur"
    ''' <summary>
    ''' No height offset is applied for this antenna.
    ''' </summary>
    Public Overrides ReadOnly Property Höhenoffset As Double
        Get
            Return 0
        End Get
    End Property
#End Region

#Region "mögliche Ein- & Ausgaben"
    'nur GNGSV------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property KANN_GSV As Boolean
        Get
            Return True
        End Get
    End Property
    'nur GNGSA------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property KANN_GSA As Boolean
        Get
            Return True
        End Get
    End Property
    'nur GNGGA------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property KANN_GGA As Boolean
        Get
            Return True
        End Get
    End Property
    'nur GPGST------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property KANN_GST As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property GGA_Geoidundulation_addieren As Boolean
        Get
            Return True
        End Get
    End Property
#End Region

#Region "NMEA-Daten"
    Private Sub StopNMEA()
        ' Turns off message output on the current terminal, so command replies read afterwards are
        ' not interleaved with streamed NMEA sentences.
        Schreibe_mit_Rückgabe("%%dm,/cur/term", _Timeout)
    End Sub
    Private Sub StartNMEA()
        ' Enables exactly the four sentence types the KANN_ properties above report as available.
        Schreibe_mit_Rückgabe("%%em,,nmea/{GGA,GSV,GST,GSA}:1", _Timeout)
    End Sub
    ''' <summary>
    ''' Runs on each CorrectionsUpdate of the NTRIP controller while connected. It wraps
    ''' MostRecentCorrections into one frame: "&gt;&gt;", three hex digits of length, "c", the raw
    ''' bytes, then a two-digit checksum and ".".
    ''' </summary>
    Private Sub Sende_aktuelle_Korrekturdaten()
        Try
            '>>023c.01:00:0D:0A:3C:40:13:22.
            Dim out As New List(Of Byte)
            ' The length counts the payload plus the three bytes that follow it: two checksum
            ' characters and the period. For 57 correction bytes, 57 + 3 = 60 is written as "03C",
            ' giving the header ">>03Cc".
            Dim Startzeichen As String = ">>" & (ControllerNTRIP.MostRecentCorrections.Length + 3).ToString("X3") & "c"
            out.AddRange(Encoding.UTF8.GetBytes(Startzeichen))
            out.AddRange(ControllerNTRIP.MostRecentCorrections)
            ' The checksum covers the header and payload bytes only, not the trailing checksum and
            ' period.
            Dim Prüfsumme As String = Checksum8Bit(out.ToArray)
            out.AddRange(Encoding.UTF8.GetBytes(Prüfsumme & "."))
            ' Frames go out over the active connection; Bluetooth sends use a 400 ms timeout.
            If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
                Serial.SerialPort.Write(out.ToArray, 0, out.Count)
            Else
                Bluetooth_sende_Daten(out.ToArray, 400, True)
            End If
        Catch ex As Exception
            ' Any failure drops this frame. A debugger break happens only when one is attached;
            ' the next correction update simply builds a new frame.
            If Debugger.IsAttached = True Then Debugger.Break()
        End Try
    End Sub
#End Region

#Region "Helfer-Routinen"
    ''' <summary>
    ''' Returns the trimmed text after the first space of a reply that starts with "RE", for example
    ''' "RE 87.5" gives "87.5". Any other input, or an "RE" reply without a space, yields an empty
    ''' string, which IsNumeric then rejects.
    ''' </summary>
    Private Function getValue(Eingabe As String) As String
        If Eingabe.StartsWith("RE") Then
            If Eingabe.Contains(" ") Then
                Eingabe = Eingabe.Substring(Eingabe.IndexOf(" ")).Trim
                Return Eingabe
            End If
        End If
        Return String.Empty
    End Function
#End Region

#Region "Verbindung aufbauen"
    ''' <summary>
    ''' baut die Verbindung zwischen NorbeTia und der Antenne auf bzw. trennt diese
    ''' </summary>
    ''' <param name="Connect">soll die Verbindung aufgebaut werden?</param>
    ''' <param name="Disconnect">soll eine bestehende Verbindung getrennt werden?</param>
    ''' <remarks>
    ''' ---> Achtung bei Arbeiten in dieser Routine sowohl Disconnect als auch Connect berücksichten!
    ''' </remarks>
    Private Sub VerbindungAufbauen(Connect As Boolean, Disconnect As Boolean)

#Region "Start"
        ' Shared by connect and disconnect: both stop the reader, put the terminal into command
        ' mode and detach the correction handler. Only Connect waits for a position, configures
        ' and restarts everything, while Disconnect stops the NTRIP controller. Connect is reused
        ' as the final result and ends up in _Echtzeitkorrekturen_verbunden.
        Funktionen.Cursor_Waitcursor()
        ' Signal strength is reset to unknown on every connect or disconnect pass.
        _Signalstärke = -1

        ' The count matches the PerformStep calls on each path. Two steps always run at the start
        ' and one at the end; Disconnect adds one; Connect adds one for the position check plus
        ' eleven in the configuration block. Connect only gives 3 + 12 = 15, disconnect only 3 + 1
        ' = 4, and both 16.
        Dim AnzahlSchritte As Integer = 3
        If Connect = True Then
            AnzahlSchritte += 12
        End If
        If Disconnect = True Then
            AnzahlSchritte += 1
        End If

#End Region
#Region "Hauptroutine"
        Try
            Dim returnStr As String = String.Empty

            If Connect = True Then
                ' Verbindung aufbauen
                Einstellungen.Laden()
                Log_Verbindung.Verbindung_Internet_Start()
                Log_Verbindung.Verbindung_RTK_Start()
                WarteDialogAnzeigen(ParentForm, AnzahlSchritte, "verbinde NTRIP", "Bitte warten...", False, True)

            ElseIf Disconnect = True Then
                ' Verbindung trennen
                Log_Verbindung.Verbindung_RTK_trennen_Start()
                Log_Verbindung.Verbindung_Internet_trennen_Start()
                WarteDialogAnzeigen(ParentForm, AnzahlSchritte, "trenne NTRIP", "Bitte warten...", False, False)
            End If
            ' The reader thread is stopped right after this step, so the command replies below are
            ' collected by Lese_mit_Timeout rather than consumed by AutoReceive2.
            WarteDialogPerformStep(1)
            ' Onboard Message stoppen am seriellen Port
            AutoReceive(False)
            WarteDialogPerformStep(1)
            'Set echo on and switch to cmd interpreter (if not done by Init)
            returnStr = Schreibe_mit_Rückgabe("%%set,cur/term/imode,cmd", _Timeout)

            'auf NMEA-Streaming und Rover einstellen
            returnStr = Schreibe_mit_Rückgabe("%%set,/par/pos/mode/cur,sp", _Timeout)
            ' Detaching before any reconfiguration means no correction frame is written while
            ' commands are exchanged. Because the handler is removed first, a later AddHandler on
            ' reconnect never registers it twice.
            RemoveHandler clsControllerNTRIP.CorrectionsUpdate, AddressOf Sende_aktuelle_Korrekturdaten

            ' NMEA output is stopped before the battery query and the GGA polling, so their
            ' replies arrive without streamed sentences in between.
            StopNMEA()
            If Unterstützt_Akkuabfrage = True Then
                ' The charge level is stored only when the reply starts with "RE" and its value is
                ' numeric. Otherwise the previous value and check time remain.
                Dim AntwortZeile As String = Schreibe_mit_Rückgabe("print,/par/pwr/charge/level", _Timeout)
                If AntwortZeile.StartsWith("RE") = True Then
                    Dim Prozentzahl As String = getValue(AntwortZeile)
                    If IsNumeric(Prozentzahl) = True Then
                        _BatteryStatus_Prüfuhrzeit = Now
                        ' The value is parsed with the invariant culture, so a period is the
                        ' decimal separator regardless of the current culture.
                        ' Dividing by 100 stores a fraction, for example "87.5" becomes 0.875.
                        _BatteryStatus1 = Convert.ToSingle(Prozentzahl, Globalization.CultureInfo.InvariantCulture) / 100
                    End If
                End If
            End If
            If Disconnect = True Then
                Log_Verbindung.Verbindung_RTK_trennen_Start()
                Log_Verbindung.Verbindung_Internet_trennen_Start()
                Log_Verbindung.Log("deinitialisiere alle Verbindungen...", False)
                ' Stops the controller that raises CorrectionsUpdate. With both flags set, this
                ' ends an earlier session before the new one is started further below.
                ControllerNTRIP.StopNTRIP()
                WarteDialogPerformStep(1)
            End If
            If Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
                Bluetooth_Flushbuffer()
            End If
            If Connect = True Then
                ' Connect is passed by reference, so a cancelled position wait clears it here. The
                ' configuration block below is then skipped and the Else branch only stops
                ' reading.
                Position_prüfen(Connect:=Connect)
                WarteDialogPerformStep(1)
            End If

            If Connect = True Then
                ' Connect-Part
                ' Version abfragen und abspeichern für später
                returnStr = Schreibe_mit_Rückgabe("print,/par/rcv/ver/main", _Timeout)

                returnStr = Schreibe_mit_Rückgabe("%%set,/par/rover/base/ant/cur,got", _Timeout)
                WarteDialogPerformStep(1)
                ' The elevation mask from the settings is appended to the command text as is.
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/lock/elm," & Einstellungen_ReadOnly.ElevationsMaske, _Timeout) 'Elevationsmaske, 10 ist default
                WarteDialogPerformStep(1)
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/pos/sys,{on,on}", _Timeout) 'Positionsberechnung ein
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/pos/navsys/beidou,off", _Timeout)
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/pos/navsys/sbas,off", _Timeout)
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/pos/navsys/qzss,off", _Timeout)
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/pos/navsys/galileo,off", _Timeout)
                WarteDialogPerformStep(1)
                returnStr = Schreibe_mit_Rückgabe("%%set,lock/glo/fcn,y", _Timeout)
                returnStr = Schreibe_mit_Rückgabe("%%set,pos/glo/fcn,on", _Timeout)
                returnStr = Schreibe_mit_Rückgabe("%%set,pos/glo/sat,on", _Timeout)
                returnStr = Schreibe_mit_Rückgabe("%%set,lock/gps/sat,y", _Timeout)
                returnStr = Schreibe_mit_Rückgabe("%%set,pos/gps/sat,on", _Timeout)
                WarteDialogPerformStep(1)
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/pos/pd/port,any", _Timeout) 'automatische Portauswahl
                returnStr = Schreibe_mit_Rückgabe("%%set,pos/dion/mode,off", _Timeout) 'lock ionosphere free off
                returnStr = Schreibe_mit_Rückgabe("%%set,pos/mode/cur,pd", _Timeout) 'Positionsmodus auf Point Displacement stellen
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/rover/base/pos/cur,got", _Timeout) 'ohne Basis, Höhe aus NMEA-Ausgabe
                WarteDialogPerformStep(1)
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/pos/pd/mode,extrap", _Timeout)
                WarteDialogPerformStep(1)
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/pos/pd/textr,10", _Timeout)
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/pos/pd/vrs,off", _Timeout)
                WarteDialogPerformStep(1)
                ' A non-empty reference-antenna setting pins the base receiver to that id.
                ' Otherwise the receiver takes the base from the incoming data, as in the base
                ' antenna and position commands above.
                If ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.SOKKIA_GRIL_Referenzantenne) <> "" Then
                    returnStr = Schreibe_mit_Rückgabe("%%set,rover/base/rcv/fix/id," & ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.SOKKIA_GRIL_Referenzantenne), _Timeout)
                    returnStr = Schreibe_mit_Rückgabe("%%set,rover/base/rcv/cur,fix", _Timeout)
                Else
                    returnStr = Schreibe_mit_Rückgabe("%%set,rover/base/rcv/cur,got", _Timeout)
                End If
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/rover/mode/cmr,off", _Timeout)
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/rtcm/rover/reset,y", _Timeout) 'ntrip connection reset?
                returnStr = Schreibe_mit_Rückgabe("%%set,/par/pos/pd/inuse,-1", _Timeout) 'Der Empfänger wird im Position-Sharing-Modus konfiguriert.
                WarteDialogPerformStep(1)
                ' serielle Eingabe definieren
                returnStr = Schreibe_mit_Rückgabe("%%set,cur/term/jps/0,{nscmd,37,n,""""}", _Timeout)
                ' serielle Ausgabe definieren
                returnStr = Schreibe_mit_Rückgabe("%%set,cur/term/jps/1,{rtcm3,-1,y,/dev/ntrip/a}", _Timeout)
                returnStr = Schreibe_mit_Rückgabe("%%set,dev/ntrip/a/imode,rtcm3", _Timeout)
                ' serielle Eingabe definieren
                returnStr = Schreibe_mit_Rückgabe("%%set,cur/term/jps/2,{none,-1,y,""""}", _Timeout)
                ' seriellen Port aktivieren
                returnStr = Schreibe_mit_Rückgabe("%%set,cur/term/imode,jps", _Timeout)
                ' From here the order is fixed: NMEA output, then the background reader, then the
                ' NTRIP controller, and last the handler. No correction frame can be written
                ' before every configuration command above has been sent.
                WarteDialogPerformStep(1)
                StartNMEA()
                WarteDialogPerformStep(1)
                AutoReceive(True)
                WarteDialogPerformStep(1)
                ControllerNTRIP.StartNTRIP()
                AddHandler clsControllerNTRIP.CorrectionsUpdate, AddressOf Sende_aktuelle_Korrekturdaten
            Else
                ' Disconnect-Part
                AutoReceive(False)
            End If
            WarteDialogPerformStep(1)
            If Connect = True Then
                Log_Verbindung.Verbindung_Internet_Ende()
                Log_Verbindung.Verbindung_RTK_Ende()
            ElseIf Disconnect = True Then
                Log_Verbindung.Verbindung_RTK_trennen_Ende()
                Log_Verbindung.Verbindung_Internet_trennen_Ende()
            End If

        Catch ex As Exception
            ' Any exception leaves the connection flag False. The wait dialog and cursor are still
            ' reset below.
            Connect = False
            Fehlerdialog(ex, "Fehler bei Antennenverbindung!")
        End Try
#End Region

        ' A cancel in the wait dialog also leads to the full Antenne_trennen. That re-enters
        ' VerbindungAufbauen for a disconnect pass before the link closes.
        If WarteDialogAbgebrochen() = True Then
            Messagebox_mit_Standardbuttons_anzeigen("Verbindungsaufbau durch Benutzer abgebrochen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
            Connect = False
            Antenne_trennen()
        End If
        WarteDialogSchließen()
        Cursor_Default()
        ' Set last, so it reflects success only if neither an exception nor a cancel cleared
        ' Connect.
        _Echtzeitkorrekturen_verbunden = Connect
    End Sub

    ''' <summary>
    ''' Polls single GGA sentences until one holds a latitude that is neither empty nor "0". On a
    ''' cancel from either the wait dialog or the 30-second prompt, it clears the caller's Connect
    ''' and closes only the device link.
    ''' </summary>
    Protected Function Position_prüfen(ByRef Connect As Boolean) As Boolean
        Dim PositionOK As Boolean = False
        Dim Uhr As New Stopwatch
        Uhr.Start()
        Do Until PositionOK = True
            If WarteDialogAbgebrochen() = True Then
                Connect = False
                Antenne_trennen(True)
                Exit Do
            End If
            ' Each poll waits up to _Timeout but returns at the first received bytes, so a reply
            ' can be partial. The latitude check then fails and the loop polls again.
            Dim AntwortZeile As String = Schreibe_mit_Rückgabe("out,,nmea/GGA", _Timeout)
            If AntwortZeile.Trim <> String.Empty Then
                Dim GPSDatensatz As New GPS_Datensatz(AntwortZeile, True)
                'Zeile prüfen wenn ok aktuelle Zeile prüfen sonst hinzufügen
                If String.IsNullOrEmpty(GPSDatensatz.Daten_GGA.Breite) = False AndAlso GPSDatensatz.Daten_GGA.Breite <> "0" Then
                    ' Position ist ok! :-)
                    PositionOK = True
                End If
            End If
            If PositionOK = False Then
                ' After 30 s without a position the user is asked. A result of 1 aborts; any other
                ' answer restarts the stopwatch for another 30 s.
                If Uhr.ElapsedMilliseconds > 30000 Then
                    Dim Result As Integer = Messagebox_mit_Auswahlliste_anzeigen(
                        "Die Antenne hat noch keine aktuelle Position ermittelt!" & Environment.NewLine &
                        "Dies ist jedoch erforderlich, damit die NTRIP-Verbindung aufgebaut werden kann." &
                        Environment.NewLine &
                        Environment.NewLine &
                        "Möchten Sie nun weiter warten oder den Vorgang abbrechen?",
                    1, {"Warten", "Abbrechen"}, 1)
                    If Result = 1 Then
                        ' Abbruch
                        Connect = False
                        Antenne_trennen(True)
                        Exit Do
                    Else
                        ' mach weiter!
                        Uhr.Stop()
                        Uhr.Reset()
                        Uhr.Start()
                    End If
                End If
            Else
                ' This one-second pause and DoEvents run only once the position is found, just
                ' before the loop exits. Failed polls repeat at once, paced only by the reply
                ' wait.
                System.Threading.Thread.Sleep(1000)
                Application.DoEvents()
            End If
        Loop
        Return PositionOK
    End Function
#End Region

#Region "RTKHelfer"
    ''' <summary>
    ''' Moves all lines gathered since the previous call out of the shared list under its lock. Each
    ''' sentence is therefore returned once, and an empty list means nothing new arrived.
    ''' </summary>
    Public Overrides Function Hole_NMEA_Daten() As List(Of String)
        'all NMEA data are collected by a second thread
        'here they are being accessed
        Dim tmpNMEA As New List(Of String)
        SyncLock NmeaLines
            tmpNMEA.AddRange(NmeaLines)
            NmeaLines.Clear()
            NmeaLines.TrimExcess()
        End SyncLock
        Return tmpNMEA
    End Function
    Private Sub AutoReceive(NMEA As Boolean)
        Try
            ' The flag is the only stop signal for AutoReceive2, which checks it on each pass of
            ' its loop.
            LeseNmea = NMEA
            'Again on a separate thread, it's necessary to have the user-interface thread free for interaction, all the time.
            If LeseNmea = True Then
                ' One read before the thread starts takes whatever is already buffered and
                ' discards it, so the new thread starts on fresh data.
                Lese()
                ' primary buffer
                Dim thr As New System.Threading.Thread(AddressOf AutoReceive2)
                thr.IsBackground = True
                thr.Start()
            Else
                ' The 100 ms pause gives a running reader time to leave its current pass before
                ' the list is cleared. Lines it adds after that can still remain.
                System.Threading.Thread.Sleep(100)
                SyncLock NmeaLines
                    NmeaLines.Clear()
                    NmeaLines.TrimExcess()
                End SyncLock
            End If
        Catch ex As Exception
            ' failed to start AutoReceive thread
        End Try
    End Sub
    ''' <summary>
    ''' Appends each read to a carry-over buffer, cuts complete sentences off its front into
    ''' NmeaLines, and keeps the unfinished tail for the next pass every 200 ms. A failure other
    ''' than a thread abort stops reading and is logged.
    ''' </summary>
    Private Sub AutoReceive2()
        Dim Empfangen As String = ""
        While LeseNmea = True
            Try
                Empfangen += Lese()
                If LeseNmea = True Then
                    Dim oldStr As String = ""
                    ' GetNmeaString removes at most one sentence per call, so it is repeated until
                    ' the buffer stops changing. For "$A*11$B*22$C" the first call stores "$A*11"
                    ' and the second "$B*22"; "$C" has no checksum yet, so it comes back
                    ' unchanged.
                    While oldStr <> Empfangen
                        oldStr = Empfangen
                        Empfangen = GetNmeaString(Empfangen)
                    End While
                    ' wait for next line(s)
                    System.Threading.Thread.Sleep(200)
                Else
                    System.Threading.Thread.Sleep(100)
                End If
            Catch ex As Exception
                If Not TypeOf ex Is System.Threading.ThreadAbortException Then
                    LeseNmea = False
                    Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung der Antennendaten!", False)
                End If
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Returns what is available right now and never waits for data, so an empty string means
    ''' nothing was pending. Read failures are swallowed, and any text gathered before the failure
    ''' is still returned.
    ''' </summary>
    Private Function Lese() As String
        Dim Empfangen As String = ""
        Try
            If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
                Dim Anzahl As Integer = Serial.SerialPort.BytesToRead
                If Anzahl > 0 Then


                    ' A VB array bound gives Anzahl + 1 elements, but only the count actually read
                    ' is decoded.
                    Dim BufferReceived(Anzahl) As Byte
                    Serial.SerialPort.ReadTimeout = 5000
                    Anzahl = Serial.SerialPort.Read(BufferReceived, 0, Anzahl)
                    Empfangen += Encoding.ASCII.GetString(BufferReceived, 0, Anzahl)
                End If

            ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
                Dim Uhr As New Stopwatch
                Uhr.Start()
                ' solange bytes da sind, cachen
                ' max 0,1 Sekunden lesen, dann Schleife in neuen Durchgang abbrechen -> wichtig!!!
                While (Schnittstelle_Bluetooth.getBasisStream.DataAvailable = True) AndAlso (Uhr.ElapsedMilliseconds < 100)
                    Dim AnzahlVerfügbar As Integer = Schnittstelle_Bluetooth.BluetoothClient.Client.Available
                    If AnzahlVerfügbar > 0 Then
                        Dim Byteerhalten(AnzahlVerfügbar) As Byte
                        AnzahlVerfügbar = Schnittstelle_Bluetooth.getBasisStream.Read(Byteerhalten, 0, AnzahlVerfügbar)
                        Empfangen += Encoding.ASCII.GetString(Byteerhalten, 0, AnzahlVerfügbar)
                    End If
                End While
                Uhr.Stop()
            End If
        Catch ex As Exception

        End Try
        Return Empfangen
    End Function

    ''' <summary>
    ''' Line breaks are removed first, so sentences are framed only by "$" and the "*hh" checksum
    ''' ending. Text before the first "$" is dropped once a second "$" exists, and a candidate
    ''' without the ending is discarded. For "xx$GPGGA,1*4F$GPGSA" it stores "$GPGGA,1*4F" and
    ''' returns "$GPGSA".
    ''' </summary>
    Private Function GetNmeaString(strNMEA As String) As String
        strNMEA = strNMEA.Replace(vbLf, "").Replace(vbCr, "")
        Dim intPos As Integer = strNMEA.IndexOf("$")
        ' A "$" in the second-to-last position leaves the buffer untouched until more data
        ' arrives.
        If intPos >= 0 AndAlso intPos <> strNMEA.Length - 2 Then
            Dim intPos2 As Integer = strNMEA.IndexOf("$", intPos + 1)
            If intPos2 > -1 Then
                Dim tmp As String = strNMEA.Substring(intPos, intPos2 - intPos).Trim
                ' Character Length - 3 being "*" means the sentence ends in a two-character
                ' checksum, as in "*4F".
                If tmp.Length > 3 AndAlso tmp.StartsWith("$") AndAlso tmp(tmp.Length - 3) = "*" Then
                    SyncLock NmeaLines
                        NmeaLines.Add(tmp)
                    End SyncLock
                End If
                Return strNMEA.Substring(intPos2)
            Else
                ' With no following "$", the whole buffer counts as one sentence only if it starts
                ' with "$" and already ends in "*hh". Otherwise it is kept for the next read.
                If intPos = 0 AndAlso strNMEA.Length > 3 AndAlso strNMEA(strNMEA.Length - 3) = "*" Then
                    SyncLock NmeaLines
                        NmeaLines.Add(strNMEA)
                    End SyncLock
                    Return String.Empty
                End If
            End If
        End If
        Return strNMEA
    End Function

    ''' <summary>
    ''' Text commands are sent as UTF-8 followed by Environment.NewLine; with alsHexString the
    ''' string is converted to raw bytes instead. The result is False only on a failed Bluetooth
    ''' send or an unknown connection kind.
    ''' </summary>
    Private Function Schreibe(HexString As String, Time As Integer, alsHexString As Boolean) As Boolean
        Log_Verbindung.Sende_Befehl(HexString)
        Dim SendBuffer() As Byte
        Dim Gesendet As Boolean = False
        If alsHexString = True Then
            SendBuffer = Funktionen.ConvertHexStringToByteArray(HexString)
        Else
            SendBuffer = Encoding.UTF8.GetBytes(HexString & Environment.NewLine)
        End If
        If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
            If SendBuffer.Length > 0 Then
                Serial.SerialPort.WriteTimeout = 5000
                Serial.SerialPort.Write(SendBuffer, 0, SendBuffer.Length)
            End If
            Gesendet = True ' immer true, da es sonst zu lange dauert
        ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
            ' Pending Bluetooth input is flushed before each send, so the reply read next belongs
            ' to this command.
            Bluetooth_Flushbuffer()
            Gesendet = Bluetooth_sende_Daten(SendBuffer, 5000, True)
        End If
        If Time > 0 Then
            ' Callers in this class pass 0, so no pause follows the send.
            System.Threading.Thread.Sleep(Time)
        End If
        Return Gesendet
    End Function
    ''' <summary>
    ''' Sends one command and returns the raw reply, or an empty string when sending failed. With
    ''' mitChecksumme, "@" and the checksum of the text including "@" are appended before sending.
    ''' </summary>
    Private Function Schreibe_mit_Rückgabe(HexString As String, TimeOut As Integer, Optional warte_auf_bestimmte_Rückgabe As String = "", Optional mitChecksumme As Boolean = False) As String
        If mitChecksumme = True Then
            HexString &= "@"
            HexString &= Checksum8Bit(HexString)
        End If

        If Schreibe(HexString, 0, False) = True Then
            Return Lese_mit_Timeout(TimeOut, warte_auf_bestimmte_Rückgabe)
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Without a pattern it returns at the first non-empty read, so multi-part replies may be cut
    ''' short. With a pattern, the lowercased buffer is matched with Like, which allows * and ?
    ''' wildcards, and one more read is added once it matches.
    ''' </summary>
    Private Function Lese_mit_Timeout(TimeOut As Integer, Optional warte_auf_bestimmte_Rückgabe As String = "") As String
        Dim Empfangen As String = ""
        Dim Uhr As New Stopwatch
        Uhr.Start()
        Do While Uhr.ElapsedMilliseconds <= TimeOut
            Empfangen += Lese()
            If warte_auf_bestimmte_Rückgabe = "" Then
                If Empfangen <> "" Then
                    Exit Do
                End If
            ElseIf Empfangen.ToLower Like warte_auf_bestimmte_Rückgabe.ToLower Then
                ' warte, bis die zeile mit dem Teilstring gefunden wurde, damit die zeile auch vollständig empfangen wurde
                Empfangen += Lese()
                Exit Do
            End If
            Application.DoEvents()
        Loop
        ' Any non-zero timeout logs the reply even when it is empty, so an unanswered command
        ' still shows in the connection log.
        If Empfangen <> "" OrElse TimeOut <> 0 Then
            Log_Verbindung.Empfange_Rückgabe(Empfangen)
        End If
        Return Empfangen
    End Function

#End Region

#Region "Signalstärke"
    ''' <summary>
    ''' aktuelle Signalstärke
    ''' </summary>
    ''' <remarks></remarks>
    Overrides ReadOnly Property Signalstärke As Single
        Get
            ' -1 stands for no reading. VerbindungAufbauen resets it to that on every pass.
            Return _Signalstärke
        End Get
    End Property
#End Region

#Region "HelferFunktionen"

    ''' <summary>
    ''' Rotates the running byte left by two bits before XOR-ing each character, then rotates once
    ''' more. For "A": 0 rotated is 0, XOR 0x41 gives 0x41, and the final rotation gives 0x04 Or
    ''' 0x01 = 0x05. Hex() returns "5" without a leading zero.
    ''' </summary>
    Private Shared Function Checksum8Bit(txt As String) As String
        Try
            Dim bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(txt)
            Dim i As Integer
            Dim mySum As Byte = 0
            For i = 0 To bytes.Length - 1
                mySum = (mySum << 2) Or (mySum >> 6)
                mySum = mySum Xor bytes(i)
            Next i
            mySum = (mySum << 2) Or (mySum >> 6)
            Checksum8Bit = Hex(mySum)
        Catch ex As Exception
            Checksum8Bit = String.Empty
        End Try
    End Function
    Private Shared Function Checksum8Bit(bytes As Byte()) As String
        Try
            Dim i As Integer
            Dim mySum As Byte = 0
            For i = 0 To bytes.Length - 1
                mySum = (mySum << 2) Or (mySum >> 6)
                mySum = mySum Xor bytes(i)
            Next i
            mySum = (mySum << 2) Or (mySum >> 6)
            ' Same rotation and XOR as the string overload, but formatted with two digits, so "A"
            ' gives "05". Sende_aktuelle_Korrekturdaten relies on this fixed width for its +3
            ' length.
            Checksum8Bit = mySum.ToString("X2")
        Catch ex As Exception
            Checksum8Bit = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' testet die Verbindung zur Antenne. Die Ausgabe erfolgt über Log_Verbindung.Log()... und kann später abgeholt werden
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Verbindungstest()
        ' Any open connection is closed first so the test runs a full connect from scratch. The
        ' log is cleared so only this run's entries are shown afterwards.
        _Verbindungstest_läuft = True
        If Antenne_verbunden = True Then Antenne_trennen()

        Log_Verbindung.Logeinträge.Clear()

        Log_Verbindung.Init_Verbindungstest()

        Try
            Antenne_verbinden()
            If Antenne_verbunden = True Then Antenne_trennen()
        Catch ex As Exception
            ' A failure is written to the error log file instead of being raised. The collected
            ' connection log is shown in either case.
            Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler beim Verbindungstest!", False)
        End Try
        Log_Verbindung.Log_anzeigen()
        _Verbindungstest_läuft = False
    End Sub

#End Region

#Region "Batterie-Anzeige"
    ''' <summary>
    ''' Wann wurde der Batteriestatus der Antenne zuletzt überprüft?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Akkuabfrage_Prüfuhrzeit As DateTime
        Get
            ' The check time is set only by a successful battery reply during VerbindungAufbauen.
            ' DateTime.MinValue means no reading yet or no support.
            If Unterstützt_Akkuabfrage = True Then
                Return _BatteryStatus_Prüfuhrzeit
            Else
                Return DateTime.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Stromstatus der Batterien der GPS-Antenne abfragen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property AkkuStatus As Single
        Get
            If Unterstützt_Akkuabfrage = True Then
                ' The stored fraction is returned unclamped, for example 0.875 for 87.5 percent,
                ' and -1 means unknown.
                Return _BatteryStatus1
            Else
                Return -1
            End If
        End Get
    End Property
    ''' <summary>
    ''' Stromstatus der Batterien der GPS-Antenne abfragen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property AkkuStatus1 As Single
        Get
            ' Values above 1 are clamped in the field itself, so AkkuStatus also returns the
            ' clamped value after this property has been read once.
            If _BatteryStatus1 > 1 Then _BatteryStatus1 = 1
            Return _BatteryStatus1
        End Get
    End Property
#End Region

#Region "NTRIP"

    Public Overrides ReadOnly Property Unterstützt_ControllerNTRIP() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property ControllerNTRIPErforderlich As Boolean
        Get
            Return True
        End Get
    End Property
#End Region

#Region "Mountpointliste"

    ''' <summary>
    ''' The list is returned empty, with only start and end markers written to the connection log.
    ''' </summary>
    Public Overrides Function Mountpointliste_ermitteln() As List(Of String)
        Log_Verbindung.Mountpointliste_Start()


        Dim Mountpoints As New List(Of String)

        Log_Verbindung.Mountpointliste_Ende()

        Return Mountpoints
    End Function
#End Region
End Class
