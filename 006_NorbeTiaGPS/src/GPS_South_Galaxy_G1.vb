' Drives a GNSS receiver over a serial port or Bluetooth by sending text commands that begin with
' "#sic" and scanning the replies for a key word. It sets the receiver up as a rover with an NTRIP
' or GSM correction link, queries battery level and mobile signal, calibrates the tilt and compass
' sensors and fetches an NTRIP sourcetable. A background thread splits incoming text into lines,
' queues GSA/GGA/GST/GSV sentences for Hole_NMEA_Daten and parses tilt and heading from PSIC
' sentences. Command replies and NMEA come in on the same stream, so every command sequence first
' stops that thread with AutoReceive(False) and restarts it afterwards.
Imports System.Text
Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen
Imports System.Threading
Imports System.IO.Ports
Imports InTheHand.Net

''' <summary>
''' Receiver-specific subclass of GPS_Antenne_Basis: the capability properties all return fixed
''' values, and the connection, NMEA and sensor members work on the serial wrapper below or on the
''' base class Bluetooth helpers.
''' </summary>
Public Class GPS_South_Galaxy_G1
    Inherits GPS_Antenne_Basis

#Region " Variablen "

    ''' <summary>
    ''' The one serial wrapper used by command writes, by Lese and by the reader thread; the
    ''' Bluetooth path goes through the base class helpers instead.
    ''' </summary>
    Private WithEvents Serial As New Schnittstelle_Seriell

    Const MilliSecondsWait As Integer = 50

    Private _Verbindungstest_läuft As Boolean = False
    Private _Echtzeitkorrekturen_verbunden As Boolean = False

    ''' <summary>
    ''' Stays at MinValue, with the level at -1, until a battery reply has been parsed, so callers
    ''' can tell that no reading exists yet.
    ''' </summary>
    Private _BatteryStatus_Prüfuhrzeit As DateTime = DateTime.MinValue
    Private _BatteryStatus As Single = -1
    ''' <summary>
    ''' When True, Akkuabfrage stops NMEA output before its query and restarts it afterwards. It
    ''' starts False, and VerbindungAufbauen sets it True only after its own battery query, which
    ''' runs while NMEA is already stopped.
    ''' </summary>
    Private _CheckbatteryStatus_STOP_START_NMEA As Boolean = False

    ''' <summary>
    ''' Default reply wait in milliseconds for most commands; VerbindungAufbauen doubles it for
    ''' cur_datalink and network.init.
    ''' </summary>
    Private Timeout As Integer = 30000

    ''' <summary>
    ''' Shared between the calling thread and the reader thread. AutoReceive sets it, AutoReceive2
    ''' loops while it is True and clears it itself after a read error.
    ''' </summary>
    Private lesen As Boolean = True
    Private Lesethread As Threading.Thread


    ''' <summary>
    ''' Filled by GetNmeaString on the reader thread and drained by Hole_NMEA_Daten; both touch it
    ''' only inside SyncLock on the list itself.
    ''' </summary>
    Private NmeaLines As New List(Of String)

    ''' <summary>
    ''' Write timeout in milliseconds for the serial port and for Bluetooth sends in Schreibe.
    ''' </summary>
    Private _Timeout_schreiben As Integer = 2500

    ''' <summary>
    ''' -1 means unknown; otherwise a fraction from 0 to 1 set by Signalstärke_abfragen.
    ''' </summary>
    Private _Signalstärke As Single = -1

#Region "Libelle"

    ''' <summary>
    ''' NaN until a PSIC sentence has been parsed, and reset to NaN by Antenne_trennen so readers
    ''' don't get values from a closed connection.
    ''' </summary>
    Private _Libelle_Winkel_X As Double = Double.NaN
    Private _Libelle_Winkel_Y As Double = Double.NaN

    Private _Richtungswinkel As Double = Double.NaN

#End Region ' Libelle

#End Region ' Variablen

#Region " Generelle Eigenschaften der Antenne "
    ' Inhalt siehe Interface

    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.SOUTH_GALAXY_G1
        End Get
    End Property
    Public Overrides ReadOnly Property GGA_Geoidundulation_addieren() As Boolean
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
    Public Overrides ReadOnly Property Unterstützt_Verbindungstest() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property Unterstützt_GSM_Telefonverbindung() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Connects with the full correction setup, then disconnects again. For an internet profile it
    ''' then fetches the mountpoint list as a check of the internet side. The result only goes to
    ''' Log_Verbindung, which is cleared at the start and shown at the end.
    ''' </summary>
    Public Overrides Sub Verbindungstest()
        _Verbindungstest_läuft = True

        ' Verbindungen schließen
        If Antenne_verbunden Then
            Antenne_trennen()
        End If

        ' Log leeren
        Log_Verbindung.Logeinträge.Clear()

        ' Log initialisieren
        Log_Verbindung.Init_Verbindungstest()

        ' Verbindung zur Antenne herstellen
        Antenne_verbinden()

        ' Nur weiter, wenn Verbindung zur Antenne zustande kam 
        If Antenne_verbunden Then

            ' ' NTRIP kann nur getestet werden, wenn Serial-Verbindung an Antenne auch getrennt wird!!!
            Antenne_trennen()

            ' Sourcetable checken, nur wenn Verbindungsart Internet
            If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Internet Then
                ' Waits 2.5 s between closing the device connection and the reopening done inside
                ' Mountpointliste_ermitteln.
                System.Threading.Thread.Sleep(2500)

                ' A nonempty mountpoint list counts as a working internet link. The antenna line
                ' is logged as OK in both branches, because this point is only reached after the
                ' device connection succeeded.
                If Mountpointliste_ermitteln.Count > 0 Then
                    Log_Verbindung.Log("Antennenverbindung OK", False)
                    Log_Verbindung.Log("Internetverbindung OK", False)
                Else
                    Log_Verbindung.Log("Antennenverbindung OK", False)
                    Log_Verbindung.Log("Internetverbindung fehlgeschlagen!", True)
                End If

                ' Mountpointliste_ermitteln closes the connection itself at its end; this only
                ' closes one that is still open.
                If Antenne_verbunden Then
                    Antenne_trennen()
                End If

            End If
        End If

        ' Log anzeigen
        Log_Verbindung.Log_anzeigen()

        _Verbindungstest_läuft = False
    End Sub
    ''' <summary>
    ''' With True only the reader thread is stopped before the port closes. Otherwise
    ''' Echtzeitkorrekturen_trennen runs first and sends network.close while the port is still open;
    ''' it also stops the reader, because VerbindungAufbauen calls AutoReceive(False).
    ''' </summary>
    Public Overrides Sub Antenne_trennen(Optional ByVal nur_Geräteverbindung_trennen As Boolean = False)
        Log_Verbindung.Verbindung_trennen_Start()

        ' Nicht nur die Geräteverbindung, sondern auch NTRIP trennen
        If nur_Geräteverbindung_trennen Then
            AutoReceive(False)
        Else
            Echtzeitkorrekturen_trennen()
        End If

        ' Connection kinds other than serial and Bluetooth have nothing to close here.
        Select Case Verbindungsart
            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                Serial.Schließen()
            Case mögliche_Verbindungsarten.Bluetooth
                Bluetooth_Verbindung_Schließen()
        End Select

        ' Devices trennen für alle Fehler zurücksetzen
        _Libelle_Winkel_X = Double.NaN
        _Libelle_Winkel_Y = Double.NaN

        _Richtungswinkel = Double.NaN

        Log_Verbindung.Verbindung_trennen_Ende()
    End Sub
    ''' <summary>
    ''' Opens the port or Bluetooth link and, unless only the device connection is wanted, runs the
    ''' full rover and correction setup through VerbindungAufbauen.
    ''' </summary>
    Public Overrides Function Antenne_verbinden(Optional ByVal nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean
        Log_Verbindung.Verbindung_Start()

        Funktionen.Cursor_Waitcursor()


        Dim Verbindung_erfolgreich As Boolean = False

        ' neue Verbindung aufbauen
        Select Case Verbindungsart
            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                ' Fixed line settings of 115200 baud, 8 data bits, no parity, one stop bit and no
                ' handshake; COMPort comes from the base class.
                Verbindung_erfolgreich = Serial.Öffnen(COMPort, 115200, Parity.None, 8, StopBits.One, Handshake.None, True)
            Case mögliche_Verbindungsarten.Bluetooth
                Verbindung_erfolgreich = Bluetooth_Verbindung_Öffnen("default")
        End Select

        If Verbindung_erfolgreich Then
            Log_Verbindung.Log("Antennenverbindung OK", False)
        Else
            Log_Verbindung.Log("Antenne konnte nicht verbunden werden!", True)
        End If

        Log_Verbindung.Verbindung_Ende()

        If Verbindung_erfolgreich Then
            ' Waits 250 ms after the port opens before the first setup commands are sent.
            Thread.Sleep(250)
            If Not nur_Geräteverbindung_initialisieren Then
                VerbindungAufbauen(True, False)
            End If
        End If

        Funktionen.Cursor_Default()


        ' Returns the live state of the port rather than Verbindung_erfolgreich, so a setup that
        ' closed the device again through Antenne_trennen(True) is reported as not connected.
        Return Antenne_verbunden
    End Function
    Public Overrides ReadOnly Property Antenne_verbunden() As Boolean
        Get
            ' Asks the open transport each time, so the value follows the actual port or Bluetooth
            ' state.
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
    ''' <summary>
    ''' Both calls go through VerbindungAufbauen, which shows its own wait dialog and sets the flag
    ''' read by Echtzeitkorrekturen_verbunden.
    ''' </summary>
    Public Overrides Sub Echtzeitkorrekturen_trennen()
        VerbindungAufbauen(False, True)
    End Sub
    Public Overrides Sub Echtzeitkorrekturen_verbinden()
        VerbindungAufbauen(True, False)
    End Sub
    Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden() As Boolean
        Get
            ' Not queried from the receiver: it holds the outcome of the last VerbindungAufbauen
            ' run.
            Return _Echtzeitkorrekturen_verbunden
        End Get
    End Property
    ''' <summary>
    ''' Each call returns the lines queued since the previous call and empties the queue.
    ''' </summary>
    Public Overrides Function Hole_NMEA_Daten() As System.Collections.Generic.List(Of String)
        Dim Liste As New List(Of String)

        ' Locks on the same list object that GetNmeaString locks, so copying and clearing can't
        ' interleave with an Add from the reader thread; TrimExcess releases capacity after long
        ' runs.
        SyncLock NmeaLines
            Liste.AddRange(NmeaLines)
            NmeaLines.Clear()
            NmeaLines.TrimExcess()
        End SyncLock

        Return Liste
    End Function
#End Region ' Generelle Eigenschaften der Antenne


#Region " Spezielle Eigenschaften der Antenne "
    Public Overrides ReadOnly Property Akkuabfrage_Prüfuhrzeit() As Date
        Get
            Return _BatteryStatus_Prüfuhrzeit
        End Get
    End Property
    Public Overrides ReadOnly Property AkkuStatus() As Single
        Get
            Return _BatteryStatus
        End Get
    End Property
    ''' <summary>
    ''' Returns the same value as AkkuStatus.
    ''' </summary>
    Public Overrides ReadOnly Property AkkuStatus1() As Single
        Get
            Return AkkuStatus
        End Get
    End Property
    ''' <summary>
    ''' Sends the power_level query and stores the level as a fraction with the time of the reading.
    ''' A reply that can't be parsed leaves the previous level and time in place.
    ''' </summary>
    Public Overrides Sub Akkuabfrage(Optional ByVal mit_Progressbar As Boolean = False)
        ' The reader thread is stopped only when NMEA is also paused here and the reader is
        ' running, so that it resumes in exactly that case at the end.
        Dim Leser_aktiv As Boolean = _CheckbatteryStatus_STOP_START_NMEA AndAlso lesen
        If Leser_aktiv Then AutoReceive(False)
        ' NMEA aus
        If _CheckbatteryStatus_STOP_START_NMEA Then
            Stop_NMEA()
        End If


        ' Waits up to Timeout (30 s) for a reply containing "power_level", matched without regard
        ' to case.
        Dim strBatterie As String = Schreibe_mit_Rückgabe("#sic,,get,device.power_level", Timeout, "power_level")
        ' Antworten mit "@SIC" wie "$SIC" behandeln
        strBatterie = strBatterie.Replace("@SIC", "$SIC")

        If Not strBatterie.StartsWith("$SIC") Then
            ' Antwort nach Fehlermeldung wie CMR-error bei Rover-Genauigkeitseinstellung aufbereiten
            Try
                ' If "$SIC" is missing, IndexOf returns -1 and Substring throws. The empty
                ' Catch then leaves the reply unchanged, the check below fails and no value is
                ' stored.
                strBatterie = strBatterie.Substring(strBatterie.IndexOf("$SIC"))
                ' Converting the two-character line break to Char keeps only the carriage return,
                ' so everything after the first carriage return is dropped.
                If strBatterie.Contains(Environment.NewLine) Then
                    strBatterie = strBatterie.Split(CType(Environment.NewLine, Char))(0)
                End If
            Catch ex As Exception

            End Try
        End If


        ' Worked example for the other layout: "@SIC,,GET,DEVICE.POWER_LEVEL,OK,80*hh" becomes
        ' "$SIC…"; field 4 is "OK", so the 80 before the asterisk is used and 0.8 is stored.
        If strBatterie.StartsWith("$SIC") Then

            ' 6 Teile: ";SIC,,get,device.power_level,66,20*30\r\n"
            ' Beispiel: $SIC,,get,device.power_level,65,-1*57
            ' $SIC, , get, device.power_level, 65% , extern|intern*CHKSUM
            Dim SICBat() = strBatterie.Split(","c)
            ' Only a reply with exactly six comma fields is used. The number in the fifth
            ' field is divided by 100, so 65 becomes 0.65.
            If SICBat.Length = 6 AndAlso SICBat(5).Contains("*") Then

                '' Prozentwert aus dem fünften Feld
                Dim strBatterieStatus As String = SICBat(4).Trim
                ' "@SIC,,GET,DEVICE.POWER_LEVEL,OK,80*hh": Prozentwert vor dem Sternchen im sechsten Feld
                If Not IsNumeric(strBatterieStatus) Then strBatterieStatus = SICBat(5).Substring(0, SICBat(5).IndexOf("*"))

                If IsNumeric(strBatterieStatus) Then
                    _BatteryStatus = Convert.ToSingle(strBatterieStatus) / 100
                    _BatteryStatus_Prüfuhrzeit = Now
                End If

            End If
        End If
        ' NMEA an
        If _CheckbatteryStatus_STOP_START_NMEA Then
            Start_NMEA()
        End If
        If Leser_aktiv Then AutoReceive(True)
    End Sub
    Public Overrides ReadOnly Property Unterstützt_Akkuabfrage() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Queries the mobile signal level and stores it as a fraction. It starts from -1, so a missing
    ''' or unreadable reply, or any exception (which is swallowed), leaves "unknown".
    ''' </summary>
    Private Sub Signalstärke_abfragen()
        _Signalstärke = -1

        ' Kommando senden
        Dim strSignalstärke As String
        Try
            strSignalstärke = Schreibe_mit_Rückgabe("#sic,,get,network.csq", 2500, "csq")

            If strSignalstärke.ToUpper.Contains("CSQ") Then

                ' Teilstrings zerlegen
                Dim Teile() As String = strSignalstärke.Split(Environment.NewLine)

                ' zeilenweise durchsuchen
                For i As Integer = 0 To Teile.Length - 1
                    ' The reply text may also hold other lines, so only a line from the receiver
                    ' that also contains CSQ is used.
                    If (Teile(i).Contains("$SIC") OrElse Teile(i).Contains("@SIC")) AndAlso Teile(i).ToUpper.Contains("CSQ") Then

                        ' Antwort gefunden - "anzeigen"
                        Log_Verbindung.Log(Teile(i), False)

                        ' Teile filtern
                        Dim strTeile() As String = Teile(i).Split(","c)
                        ' Field 5 holds the level; its asterisk and checksum are cut off before
                        ' the number check.
                        If strTeile.Length >= 6 Then
                            Dim Str As String = strTeile(5)

                            ' Sternchen danach löschen
                            If Str.Contains("*") Then
                                Str = Str.Substring(0, Str.IndexOf("*")).Trim
                            End If

                            If IsNumeric(Str) Then
                                Dim Value As Integer = CType(Str, Integer)
                                ' gültiger Bereich: 0-31 und 99
                                If Value >= 0 AndAlso Value <= 31 Then
                                    ' Umrechnen auf Prozent 0-31 => 0-100%
                                    Dim Prozent As Integer = CType(3.225806451612903 * Value, Integer)
                                    Log_Verbindung.Log("Signalstärke: " & Prozent & "%", Prozent <= 33)
                                    _Signalstärke = Prozent / 100.0
                                ElseIf Value >= 99 Then
                                    _Signalstärke = 0
                                Else
                                    _Signalstärke = -1
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides ReadOnly Property Unterstützt_Grundkonfiguration_durch_NorbeTia() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property Grundkonfiguration_durch_NorbeTia_Abfragetext() As String
        Get
            Return "Möchten Sie die Sensoren der G1 nun kalibrieren?"
        End Get
    End Property
    ''' <summary>
    ''' Offers two calibrations one after the other, first the accelerometer and then the
    ''' magnetometer. Each one stops NMEA output, switches PSIC sentences to on-change output,
    ''' starts the calibration and then polls PSIC sentences for a progress value until it reaches
    ''' 100, the time runs out or the user cancels.
    ''' </summary>
    Public Overrides Sub Antenne_konfigurieren()
        If Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Beschleunigungssensor kalibrieren?" & Environment.NewLine & Environment.NewLine & "HINWEIS: bitte die G1 vorab exakt gerade fixieren und während der Kalibrierung nicht bewegen.",
                                                              MessageBoxButtons.YesNo,
                                                              MessageBoxDefaultButton.Button1,
                                                              MessageBoxIcon.Question,
                                                              MessageBoxDefaultButton.Button2) = MsgBoxResult.Yes Then


            ' 13 dialog steps: three for the command sends plus ten for progress 0 to 100 in steps
            ' of ten.
            Funktionen.WarteDialogAnzeigen(Me.ParentForm, 13, "kalibriere Beschleunigung...", "Bitte warten...", False, True)
            Stop_NMEA()

            Funktionen.WarteDialogPerformStep(1)
            ' PSIC output must be on, because the calibration progress is read from PSIC sentences
            ' below.
            Schreibe_mit_Rückgabe("#sic,,set,gnss.psic.sicaat,onchanged", Me.Timeout, "sicaat")

            Funktionen.WarteDialogPerformStep(1)
            Schreibe_mit_Rückgabe("#sic,,set,sensor.acc", Me.Timeout, "acc")
            Funktionen.WarteDialogPerformStep(1)

            Dim strReturns As String
            Dim sw As New Stopwatch
            sw.Start()

            strReturns = String.Empty

            Dim AccStatus As Integer = 0
            Dim AccStatus_Letzter_Wert As Integer = 0

            ' Polls for up to 60 s, reading every 250 ms and calling DoEvents so the wait dialog
            ' and its cancel button stay responsive.
            While sw.ElapsedMilliseconds < 60000

                strReturns &= Lese()

                Dim lines = strReturns.Split(Environment.NewLine)
                If lines.Length > 0 Then
                    ' Scans from the newest line backwards; a line with a numeric field 13 clears
                    ' the collected text, so later polls don't count the same sentence again.
                    For i As Integer = lines.Length - 1 To 0 Step -1
                        Dim line = lines(i)
                        If line.Trim.StartsWith("$" & "PSIC") Then
                            Dim lineparts = line.Split(",")
                            If lineparts.Length > 13 AndAlso IsNumeric(lineparts(13)) Then
                                strReturns = String.Empty

                                AccStatus_Letzter_Wert = AccStatus
                                AccStatus = CType(lineparts(13), Integer)

                                ' Advances the dialog by the progress change in tens: going from
                                ' 30 to 60 adds CInt(3) = 3 steps. Halves use banker's rounding,
                                ' so a change of 25 adds 2.
                                Funktionen.WarteDialogPerformStep(CInt((AccStatus - AccStatus_Letzter_Wert) / 10))

                                If AccStatus = 100 Then Exit While
                            End If
                        End If
                    Next
                End If

                Thread.Sleep(250)
                Application.DoEvents()
                ' Cancelling leaves the whole method, so the magnetometer calibration is not
                ' offered.
                If Funktionen.WarteDialogAbgebrochen Then
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Kalibrierung abgebrochen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
                    Funktionen.WarteDialogSchließen()
                    Exit Sub
                End If
            End While

            sw.Stop()

            ' Only a timeout gets a message here; a finished accelerometer calibration goes on
            ' without one.
            If AccStatus <> 100 Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Die Kalibrierung konnte nicht innerhalb der üblichen Zeit abgeschlossen werden." & Environment.NewLine & Environment.NewLine &
                                                                   "Bitte stellen Sie sicher, dass die G1 genügend Satelliten empfängt und während des gesamten Vorgangs nicht bewegt wird.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)
            End If

            Funktionen.WarteDialogSchließen()
        End If


        '########################################################''
        '   Magnetometer
        '########################################################''
        If Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Magnetsensor kalibrieren?" & Environment.NewLine & Environment.NewLine &
                                                              "HINWEIS: bitte die G1 während der gesamten Kalibrierung langsam und wiederholt um alle drei Achsen drehen und bewegen.", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = MsgBoxResult.Yes Then

            ' The magnetometer run has the same structure, but its progress is in PSIC field 14
            ' and it may take up to 120 s.
            Funktionen.WarteDialogAnzeigen(Me.ParentForm, 13, "kalibriere Magnetsensor...", "bitte G1 um alle Achsen drehen", False, True)
            Stop_NMEA()

            Funktionen.WarteDialogPerformStep(1)
            Schreibe_mit_Rückgabe("#sic,,set,gnss.psic.sicaat,onchanged", Me.Timeout, "sicaat")

            Funktionen.WarteDialogPerformStep(1)
            Schreibe_mit_Rückgabe("#sic,,set,sensor.mag", Me.Timeout, "mag")
            Funktionen.WarteDialogPerformStep(1)

            ' The cancel button is checked once before polling starts, so a cancel during the
            ' command sends takes effect before the 120 s wait.
            If Funktionen.WarteDialogAbgebrochen Then
                Funktionen.WarteDialogSchließen()
                Exit Sub
            End If

            Dim strReturns As String
            Dim sw As New Stopwatch
            sw.Start()

            strReturns = String.Empty

            Dim MagStatus As Integer = 0
            Dim MagStatus_Letzter_Wert As Integer = 0

            While sw.ElapsedMilliseconds < 120000

                strReturns &= Lese()
                Dim lines = strReturns.Split(Environment.NewLine)
                If lines.Length > 0 Then

                    For i As Integer = lines.Length - 1 To 0 Step -1
                        Dim line = lines(i)
                        If line.Trim.StartsWith("$" & "PSIC") Then
                            Dim lineparts = line.Split(",")
                            ' Needs at least 15 fields and a numeric field 14; the step and clear
                            ' logic matches the accelerometer loop.
                            If lineparts.Length > 14 AndAlso IsNumeric(lineparts(14)) Then
                                strReturns = String.Empty

                                MagStatus_Letzter_Wert = MagStatus
                                MagStatus = CType(lineparts(14), Integer)

                                Funktionen.WarteDialogPerformStep(CInt((MagStatus - MagStatus_Letzter_Wert) / 10))

                                If MagStatus = 100 Then Exit While
                            End If
                        End If
                    Next
                End If

                Thread.Sleep(250)
                Application.DoEvents()
                If Funktionen.WarteDialogAbgebrochen Then
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Kalibrierung abgebrochen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
                    Funktionen.WarteDialogSchließen()
                    Exit Sub
                End If
            End While
            sw.Stop()

            If MagStatus <> 100 Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Die Kalibrierung konnte nicht innerhalb der üblichen Zeit abgeschlossen werden." & Environment.NewLine & Environment.NewLine &
                                                                   "Bitte stellen Sie sicher, dass die G1 genügend Satelliten empfängt und wiederholt um alle drei Achsen gedreht wird.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)
            Else
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Kalibrierung erfolgreich abgeschlossen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
            End If
            Funktionen.WarteDialogSchließen()

        End If

    End Sub
#End Region ' Spezielle Eigenschaften der Antenne


#Region " weitere Funktionen und Methoden "
    ''' <summary>
    ''' Verbindet bzw. Trennt die Echtzeit-Korrektur-Verbindung
    ''' </summary>
    ''' <param name="Connect">Verbindung aufbauen</param>
    ''' <param name="Disconnect">Verbindung trennen</param>
    ''' <remarks></remarks>
    Private Sub VerbindungAufbauen(ByVal Connect As Boolean, ByVal Disconnect As Boolean)
        ' Runs the whole setup or teardown of the correction link as one command sequence behind a
        ' wait dialog. Whatever the outcome, it closes the dialog at Ende and sets
        ' _Echtzeitkorrekturen_verbunden from Connect.
        Funktionen.Cursor_Waitcursor()
        'Anzahl der Schritte setzen
        Try

            ' The dialog step total depends on the direction: 10 for connect, 3 for disconnect,
            ' and 2 when neither flag is set, in which case no dialog is shown.
            Dim warteDialogSchritt As Integer = 2
            If Connect Then
                ' Einstellungen laden
                Einstellungen.Laden()
                warteDialogSchritt += 8
                If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Telefon Then
                    ' For a phone profile the value in NtripBenutzername is the number being
                    ' dialled, and it is also the value used in the allpara command below.
                    Funktionen.WarteDialogAnzeigen(Me.ParentForm, warteDialogSchritt, "wähle '" & Einstellungen.NtripBenutzername & "'", "Bitte warten...", False, False)
                Else
                    Funktionen.WarteDialogAnzeigen(Me.ParentForm, warteDialogSchritt, "verbinde NTRIP", "Bitte warten...", False, False)
                End If
            ElseIf Disconnect Then
                warteDialogSchritt += 1
                Funktionen.WarteDialogAnzeigen(Me.ParentForm, warteDialogSchritt, "trenne NTRIP", "Bitte warten...", False, False)
            End If

            Funktionen.WarteDialogPerformStep(1)

            ' Stops and joins the reader thread, so the command replies below aren't consumed by
            ' it.
            AutoReceive(False) ' NMEA-Auswertung ausschalten

            ' Sets the command syntax version and waits up to 1 s for "sic"; the reply is not
            ' checked.
            Dim str As String = Schreibe_mit_Rückgabe("#sic,,set,device.sic_version,sic_1.2", 1000, "sic")


            ' Einmal die NMEA beenden
            If Not Stop_NMEA() Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Keine Rückmeldung von der Antenne erhalten - bitte Verbindung prüfen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3)
                ' Passing True closes only the device connection. The normal path would call
                ' Echtzeitkorrekturen_trennen and so run this method again.
                Antenne_trennen(True)
                Connect = False
                GoTo Ende
            End If

            ' beim Abrufen der Akkuanzeige NMEA-Stop und Start ausschalten
            _CheckbatteryStatus_STOP_START_NMEA = False
            ' Akkuladung prüfen
            Akkuabfrage()
            ' From here on, Akkuabfrage calls from elsewhere pause and resume NMEA themselves.
            _CheckbatteryStatus_STOP_START_NMEA = True

            ' ##########################################


            If Connect Then
                '' Einstellungen übertragen
                '' Achtung: Bei CMR-Verbindung !!!

                ' Einstellungen laden
                Einstellungen.Laden()

                ' Puts the receiver into rover mode before the data link and correction settings
                ' are sent.
                str = Schreibe_mit_Rückgabe("#sic,,set,device.sys_mode,rover", Timeout, "sys_mode")
                ' NMEA-Auswertung
                Funktionen.WarteDialogPerformStep(1)

                ' NMEA output is stopped again after the mode switch, before the remaining
                ' settings are sent.
                Stop_NMEA()
                Funktionen.WarteDialogPerformStep(1)

                ' CMR / RTCM2.3  (NTRIP-GSM)
                ' Mesa8: P ort = A Default =1: Netwok und Com3
                ' $SIC.NETWORK.ALLPARA = 1 | < DialNumb> | < Login > | < Passwd > | <AuthType> |  | < IP: Port> |GSM_MODE | < NtripVer> | Flag1 | Flag2;  

                ' BT304 - no NTR-Version?????
                ' $SIC.NETWORK.ALLPARA = 1 | < DialNumb> | < Login > | < Passwd > | <AuthType> |  |  |  | GSM_MODE | < NtripVer> | Flag1 | Flag2;   

                str = Schreibe_mit_Rückgabe("#sic,,set,device.cur_datalink,network", Timeout * 2, "cur_datalink")
                Funktionen.WarteDialogPerformStep(1)

                ' Correction format from the profile, mapped by
                ' Diff_Type_String_aus_Einstellungen.
                str = Schreibe_mit_Rückgabe("#sic,,set,gnss.rover.diff_type," & Diff_Type_String_aus_Einstellungen(), Timeout, "diff_type")
                Funktionen.WarteDialogPerformStep(1)

                ' The profile's elevation mask is passed on as the cut-off angle without
                ' conversion.
                str = Schreibe_mit_Rückgabe("#sic,,set,gnss.rover.cutangle," & Einstellungen.ElevationsMaske, Timeout, "cutangle")
                Funktionen.WarteDialogPerformStep(1)


                ' Verbindung aufbauen
                If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Telefon Then
                    ' The phone variant carries only the dial number and the GSM and NTRIP mode
                    ' words; all other pipe-separated fields are left empty.
                    str = Schreibe_mit_Rückgabe("#sic,,set,network.allpara,||1|" & Einstellungen.NtripBenutzername & "|MODEGSM|MODENTRIP||||:|||", Timeout, "allpara")
                Else
                    ' The internet variant carries caster address, port, mountpoint,
                    ' "user:password" and the APN settings in fixed pipe positions. The log hides
                    ' this command because Schreibe_mit_Rückgabe masks allpara.
                    str = Schreibe_mit_Rückgabe("#sic,,set,network.allpara,||||MODEGPRS|MODENTRIP|" & Einstellungen.NtripIpAdresse & "|" & Einstellungen.NtripPort & "|" & Einstellungen.NtripMountPoint & "|" & Einstellungen.NtripBenutzername & ":" & Einstellungen.NtripPasswort & "|" & Einstellungen.APN & "|" & Einstellungen.APN_Benutzername & "|" & Einstellungen.APN_Kennwort & "||OFF|OFF||", Timeout, "allpara")
                End If
                Funktionen.WarteDialogPerformStep(1)

                ' RTK Verbindung init
                Log_Verbindung.Verbindung_Internet_Start()
                Log_Verbindung.Verbindung_RTK_Start()
                ' network.init starts the link with a doubled timeout (60 s), and the signal query
                ' follows once init has answered or timed out.
                str = Schreibe_mit_Rückgabe("#sic,,set,network.init", Timeout * 2, "init")
                Funktionen.WarteDialogPerformStep(1)
                Signalstärke_abfragen()
                Funktionen.WarteDialogPerformStep(1)
                Log_Verbindung.Verbindung_RTK_Ende()
                Log_Verbindung.Verbindung_Internet_Ende()

                ' NMEA output and the reader thread are switched back on only on the connect path;
                ' after a disconnect both stay off.
                Start_NMEA()

                Funktionen.WarteDialogPerformStep(1)
                AutoReceive(True) ' NMEA-Auswertung einschalten

            ElseIf Disconnect Then

                ' Verbindung trennen
                Log_Verbindung.Verbindung_RTK_trennen_Start()
                Log_Verbindung.Verbindung_Internet_trennen_Start()

                ' Waits for "network" in the reply; network.close itself already contains that
                ' word, so a command echo would match as well.
                Dim result As String = Schreibe_mit_Rückgabe("#sic,,set,network.close", Me.Timeout, "network")

                Funktionen.WarteDialogPerformStep(1)

                Log_Verbindung.Verbindung_RTK_trennen_Ende()
                Log_Verbindung.Verbindung_Internet_trennen_Ende()
            End If

            ' NMEA
            Funktionen.WarteDialogPerformStep(1)

        Catch ex As Exception
            ' Any exception in the sequence counts as a failed connection and is shown in an error
            ' dialog before the cleanup at Ende.
            Connect = False
            Funktionen.Fehlerdialog(ex, "Fehler bei Antennenverbindung!")
        End Try

Ende:

        ' Runs on success, on failure and after the GoTo from a failed Stop_NMEA.
        Funktionen.WarteDialogSchließen()

        ' Cursor verwenden
        Funktionen.Cursor_Default()

        ' Connect is forced to False when Stop_NMEA gets no reply or a step throws, and a disconnect passes
        ' False, so in both cases the flag reports no correction link.
        _Echtzeitkorrekturen_verbunden = Connect
    End Sub
    ''' <summary>
    ''' Turns off all logged NMEA output and PSIC sentences. Success depends only on the unlog reply
    ''' not being blank; the sicaat reply is not checked.
    ''' </summary>
    Private Function Stop_NMEA() As Boolean
        ' gesamt
        Dim strErgebnis As String = Schreibe_mit_Rückgabe("#sic,,unlog,all", 3000, "unlog,all")
        Dim strSicaat As String = Schreibe_mit_Rückgabe("#sic,,set,gnss.psic.sicaat,off", 5000, "sicaat")

        Return (strErgebnis.Trim <> String.Empty)
    End Function
    ''' <summary>
    ''' Requests GGA, GST, GSA and GSV with period argument 1 and PSIC on change, then sends
    ''' "log,nmea". Each reply is read up to its key word, but none is checked.
    ''' </summary>
    Private Sub Start_NMEA()

        ' GGA
        Dim strErgebnis As String = Schreibe_mit_Rückgabe("#sic,,log,gga,ontime,1", 5000, "gga")
        ' GST
        strErgebnis = Schreibe_mit_Rückgabe("#sic,,log,gst,ontime,1", 5000, "gst")
        ' GSA
        strErgebnis = Schreibe_mit_Rückgabe("#sic,,log,gsa,ontime,1", 5000, "gsa")
        ' GSV
        strErgebnis = Schreibe_mit_Rückgabe("#sic,,log,gsv,ontime,1", 5000, "gsv")

        ' PSIC
        strErgebnis = Schreibe_mit_Rückgabe("#sic,,set,gnss.psic.sicaat,onchanged", 5000, "sicaat")

        ' grundsätzlich Align starten
        strErgebnis = Schreibe_mit_Rückgabe("#sic,,log,nmea", 5000, "nmea")

    End Sub
    ''' <summary>
    ''' CMR and CMR+ both map to "CMR"; RTCM 3 and any other setting map to "RTCM30".
    ''' </summary>
    Private Function Diff_Type_String_aus_Einstellungen() As String
        Select Case Einstellungen.KorrekturSignal
            Case GPS_Antenne_Einstellungen.eKorrekturSignal.CMR, GPS_Antenne_Einstellungen.eKorrekturSignal.CMRplus
                Return "CMR"
            Case GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V2_3
                Return "RTCM23"
            Case GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V3
                Return "RTCM30"
        End Select
        Return "RTCM30"
    End Function

    ''' <summary>
    ''' Starting creates a new background thread for each call with True; stopping clears the flag
    ''' and waits for that thread to leave its loop.
    ''' </summary>
    Private Sub AutoReceive(ByVal NMEA As Boolean)
        Try
            lesen = NMEA

            'Nur beim 1. Aufruf einen Timer starten
            If lesen Then
                ' Auswertung als Thread starten
                Dim thr As New System.Threading.Thread(AddressOf AutoReceive2)
                ' As a background thread, the reader doesn't keep the process alive on exit.
                thr.IsBackground = True
                thr.Start()
                Lesethread = thr
            Else
                ' Join blocks until the reader finishes its current pass. That pass can include a
                ' Lese with its 5 s serial timeout and the 200 ms sleep.
                If Lesethread IsNot Nothing Then Lesethread.Join()
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Collects received text and hands complete lines to GetNmeaString, keeping any unfinished
    ''' last line for the next read.
    ''' </summary>
    Private Sub AutoReceive2()
        Dim strReturn As String = ""

        Do While lesen
            Try

                strReturn &= Lese()
                Dim vorherStrReturn As String = ""

                ' Repeats until GetNmeaString returns its input unchanged, which happens once only
                ' a fragment without a carriage return is left; in practice this usually takes two
                ' passes.
                Do While vorherStrReturn <> strReturn
                    vorherStrReturn = strReturn
                    strReturn = GetNmeaString(strReturn)
                Loop

                Thread.Sleep(200)

            Catch ex As Exception
                ' Any error other than a thread abort stops the reader and is written to the error
                ' log file without a dialog.
                If Not TypeOf ex Is ThreadAbortException Then
                    'Abschalten, wenn kein Abort angefordert wurde
                    lesen = False

                    'Fehler melden
                    Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung der Antennendaten!", False)
                End If
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Returns whatever text is waiting right now, or an empty string; read errors are swallowed
    ''' and give back what was read before the error.
    ''' </summary>
    Private Function Lese() As String
        Dim strReturn As String = String.Empty

        Try
            If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
                ' serielle Schnittstelle auslesen
                Dim anzahl As Integer = Serial.SerialPort.BytesToRead
                If anzahl > 0 Then
                    ' A VB array bound is the upper index, so the buffer has one byte more than
                    ' requested; only anzahl bytes are read and decoded as ASCII.
                    Dim readBuffer() As Byte = New Byte(anzahl) {}
                    Serial.SerialPort.ReadTimeout = 5000
                    anzahl = Serial.SerialPort.Read(readBuffer, 0, anzahl)
                    strReturn &= Encoding.ASCII.GetString(readBuffer, 0, anzahl)
                End If

            ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then

                ' Bluetooth
                ' Bluetooth kann nicht auf Inhalt prüfen sondern nur auf Schreib-Fehler
                Dim sw As New Stopwatch : sw.Start()

                ' Bluetooth kann nicht getrennt werden - es sei denn, über Schließen!
                While (Schnittstelle_Bluetooth.getBasisStream.DataAvailable AndAlso (sw.ElapsedMilliseconds < 100))
                    ' Bluetooth reads continue while the stream reports data, but for at most 100
                    ' ms per call.
                    Dim anzahl As Integer = Schnittstelle_Bluetooth.BluetoothClient.Client.Available
                    If anzahl > 0 Then
                        Dim readBuffer(anzahl) As Byte
                        anzahl = Schnittstelle_Bluetooth.getBasisStream.Read(readBuffer, 0, anzahl)
                        strReturn &= Encoding.ASCII.GetString(readBuffer, 0, anzahl)
                    End If
                End While
            End If

        Catch ex As Exception

        End Try

        ' Debugging: NMEA-Daten der Antenne loggen!
        If System.Diagnostics.Debugger.IsAttached AndAlso strReturn.Trim <> String.Empty Then

            ' With a debugger attached, every non-blank chunk is appended to South_Galaxy.txt in
            ' the program folder.
            Dim strLogFile = IO.Path.Combine(Globale_Objekte.ProgrammPfad, "South_Galaxy.txt")
            Using objWriter As New System.IO.StreamWriter(strLogFile, True, System.Text.Encoding.Default)
                If Not strReturn.Contains(Environment.NewLine) Then
                    objWriter.Write(strReturn)
                Else
                    ' Lines are split at the carriage return and each non-blank one is stamped
                    ' with the current time; text without a line break is written as it is.
                    For Each EinzelZeile As String In strReturn.Split(CType(Environment.NewLine, Char))
                        If EinzelZeile.Trim <> String.Empty Then
                            objWriter.WriteLine(Now.ToString("dd.MM.yyyy HH:mm:ss") & ": " & EinzelZeile)
                        End If
                    Next
                End If
            End Using

        End If

        Return strReturn
    End Function
    ''' <summary>
    ''' Splits at carriage returns and handles every element except the last, which is returned as
    ''' the unfinished rest. Example: "A\r\nB\r\nC" handles "A" and "\nB" and returns "\nC".
    ''' </summary>
    Private Function GetNmeaString(ByVal strNMEA As String) As String
        Dim lines() As String = strNMEA.Split(CType(Environment.NewLine, Char))

        ' With no carriage return there is no complete line yet, so the text is handed back
        ' unchanged.
        If lines.Length < 2 Then Return strNMEA

        For i As Integer = 0 To lines.Length - 2
            If lines(i).Trim <> String.Empty Then
                Dim line = lines(i).Trim
                If line.StartsWith("$") Then

                    ' Matching is by substring anywhere in the trimmed line, so any talker prefix
                    ' is accepted for these four types except BDGSV.
                    If line.Contains("GSA") OrElse
                       line.Contains("GGA") OrElse
                       line.Contains("GST") OrElse
                       line.Contains("GSV") Then
                        'Zeile behalten und Auswertung durchführen
                        If line.Contains("BDGSV") Then
                            'Für BDSGV (China Satellitennavigation) gibts keine verwertbaren Daten
                        Else
                            'Daten übernehmen
                            SyncLock NmeaLines
                                ' The untrimmed element is queued, so it can still begin with the
                                ' line feed left over from the split.
                                NmeaLines.Add(lines(i))
                            End SyncLock
                        End If

                    ElseIf line.Contains("PSIC") Then
                        Try
                            ' Zeile speichern und auswerten
                            Dim strParts() As String = line.Split(CType(",", Char))
                            ' Needs at least 6 fields. Fields 3 and 4 are negated into Y and X and
                            ' field 5 is the heading, all read with invariant culture. Example:
                            ' "…,1.5,-0.2,87.3,…" gives Y -1.5, X 0.2 and heading 87.3. A parse
                            ' error keeps the earlier values.
                            If strParts.Length > 5 Then

                                ' horizontaler Winkel X: Sensor 4
                                _Libelle_Winkel_Y = -Convert.ToDouble(strParts(3), System.Globalization.CultureInfo.InvariantCulture)

                                ' vertikaler Winkel Y: Sensor 4
                                _Libelle_Winkel_X = -Convert.ToDouble(strParts(4), System.Globalization.CultureInfo.InvariantCulture)

                                ' Richtungswinkel: Sensor 10= Tilt-Compensated-Compass
                                _Richtungswinkel = Convert.ToDouble(strParts(5), System.Globalization.CultureInfo.InvariantCulture)

                            End If
                        Catch ex As Exception

                        End Try

                    End If
                End If
                line = Nothing
            End If
        Next

        ' The last element is the unfinished line, or empty when the text ended with a line break.
        Return lines(lines.Length - 1)
    End Function
    ''' <summary>
    ''' Sends one command over the active transport; empty text is ignored.
    ''' </summary>
    Private Sub Schreibe(ByVal text As String, ByVal Time As Integer)
        If text.Length <= 0 Then Exit Sub

        If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
            Serial.SerialPort.WriteTimeout = _Timeout_schreiben
            Serial.SerialPort.WriteLine(text & Environment.NewLine)
        ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
            ' On Bluetooth, pending input is flushed and read off before sending, so stale data is
            ' dropped before the reply arrives.
            Bluetooth_Flushbuffer()
            Lese()
            Bluetooth_sende_Daten(text & Environment.NewLine, _Timeout_schreiben)
        End If

        ' Schreibe_mit_Rückgabe passes 0, so there is no pause here on that path.
        If Time > 0 Then Thread.Sleep(Time)
    End Sub
    '  Befehl an GPS senden und Echo zurücklesen 
    Private Function Schreibe_mit_Rückgabe(ByVal text As String, ByVal TimeOut As Integer, Optional ByVal WaitFor As String = "") As String
        ' Zugangsdaten nicht ins Log schreiben
        Dim Zugangsdaten_enthalten As Boolean = text.StartsWith("#sic,,set,network.allpara")
        ' Commands that start with network.allpara carry caller credentials, so both the logged
        ' command and the logged reply are masked.
        Log_Verbindung.Sende_Befehl(If(Zugangsdaten_enthalten, "#sic,,set,network.allpara,***", text))

        ' Line break added before the text goes to Schreibe.
        text &= Environment.NewLine
        'Text an die GPS-Antenne senden. Mit CRLF abschliessen!
        Schreibe(text, 0)

        Dim strReturn As String = String.Empty

        ' Without a key word the reply is read until its first asterisk; otherwise text is
        ' collected until the key word appears, compared without regard to case.
        If WaitFor Is Nothing OrElse WaitFor = String.Empty Then
            strReturn = Lese_mit_Timeout(TimeOut)
        Else
            Dim sw As New Stopwatch
            sw.Start()

            Do While sw.ElapsedMilliseconds < TimeOut
                strReturn &= Lese()

                ' Like with "*" on both sides is a substring test. The result is whatever has
                ' arrived by then, which may include NMEA lines or be empty after a timeout.
                If strReturn.ToLower Like "*" & WaitFor.ToLower & "*" Then
                    Exit Do
                End If

                Thread.Sleep(20)
                Application.DoEvents()
            Loop
            sw.Stop()
        End If

        ' Logs the reply when one arrived or when a nonzero wait was given.
        If strReturn <> "" OrElse TimeOut <> 0 Then
            Log_Verbindung.Empfange_Rückgabe(If(Zugangsdaten_enthalten, "***", strReturn))
        End If

        ' Pauses 100 ms before the next command.
        Thread.Sleep(100)

        Return strReturn
    End Function
    '
    'Antwort von der GPS-Antenne im Timeout-Intervall einlesen 
    Private Function Lese_mit_Timeout(ByVal TimeOut As Integer) As String
        ' Reads until a "*" has been received, which in these replies comes before the checksum,
        ' or until TimeOut milliseconds have passed.
        Dim strReturn As String = ""
        Dim sw As New Stopwatch
        sw.Start()

        While sw.ElapsedMilliseconds <= TimeOut
            strReturn &= Lese()

            ' Auf * durchsuchen
            If strReturn.Contains("*") Then Exit While

            Thread.Sleep(20)
            Application.DoEvents()
        End While

        Return strReturn
    End Function

    ''' <summary>
    ''' Disconnects, reopens only the device link, points the receiver's network settings at the
    ''' caster from the profile and requests the sourcetable. The collected text is then reduced to
    ''' mountpoint names by the base class, after a full disconnect.
    ''' </summary>
    Public Overrides Function Mountpointliste_ermitteln() As System.Collections.Generic.List(Of String)
        Log_Verbindung.Mountpointliste_Start()

        ' Wenn Antenne verbunden: Verbindungen trennen. 
        If Antenne_verbunden Then Antenne_trennen()

        ' Form vorbereiten
        Funktionen.WarteDialogAnzeigen(Me.ParentForm, 6, Mountpointliste_ermitteln_Text_frmProgress, "Bitte warten...", False, False)

        ' True skips VerbindungAufbauen, so no NTRIP login runs here and the reader thread stays
        ' off while commands are sent.
        Antenne_verbinden(True)
        Funktionen.WarteDialogPerformStep(1)

        ' Same version command and NMEA stop as in VerbindungAufbauen, without checking either
        ' reply.
        Schreibe_mit_Rückgabe("#sic,,set,device.sic_version,sic_1.2", 1000, "sic")

        ' Einmal die NMEA beenden
        Stop_NMEA()
        Funktionen.WarteDialogPerformStep(1)

        ' Verbindung in GSM umstellen
        ' Einstellungen übertragen
        '#sic,,set,device.cur_datalink,network
        '$SIC,,set,device.cur_datalink,network,ok*6C
        '
        '#sic,,set,network.addr,192.168.5.13
        '$SIC,,set,network.addr,192.168.5.13,gen_ok*5D
        '
        '#sic,,set,network.port,2101
        '$SIC,,set,network.port,2101,gen_ok*4A
        '

        Schreibe_mit_Rückgabe("#sic,,set,device.cur_datalink,network", 5000, "cur_datalink")
        ' Only the caster address and port from the profile are set; mountpoint and credentials
        ' are not sent for the sourcetable request.
        Schreibe_mit_Rückgabe("#sic,,set,network.addr," & Einstellungen.Mountpointliste_ermitteln_NtripIpAdresse, 5000, "addr")
        Schreibe_mit_Rückgabe("#sic,,set,network.port," & Einstellungen.Mountpointliste_ermitteln_NtripPort, 5000, "port")
        ' The link is initialised and then closed again before the sourcetable request.
        Schreibe_mit_Rückgabe("#sic,,set,network.init", 5000, "init")


        ' Verbindung trennen
        Schreibe_mit_Rückgabe("#sic,,set,network.close", 5000, "network")

        Funktionen.WarteDialogPerformStep(1)

        Dim Lines As String
        ' An empty key word makes this wait only up to the first asterisk, so the table itself is
        ' read in the loops below.
        Lines = Schreibe_mit_Rückgabe("#sic,,get,network.sourcetable", Me.Timeout, "")

        Dim sw As New Stopwatch
        sw.Start()
        ' Bis sourcetable gefunden oder 10 Sekunden Warten
        Do Until Lines.Contains("SOURCETABLE")
            ' Waits up to 10 s for the header. "ENDSOURCETABLE" also contains "SOURCETABLE", so a
            ' table that arrived complete ends this wait as well.
            Lines &= Lese()
            If sw.ElapsedMilliseconds > 10000 Then Exit Do
            Thread.Sleep(200)
        Loop
        sw.Stop()

        Funktionen.WarteDialogPerformStep(1)

        ' Was mit der Kopfzeile kam, gehört schon zur Tabelle
        Dim Sourcetable As String = Lines
        ' Without a header the text collected so far is still parsed, which normally yields an
        ' empty list.
        If Lines.Contains("SOURCETABLE") Then
            ' Wenn Anfang gefunden gefunden, Auswerten bis Ende gefunden
            sw = New Stopwatch : sw.Start()
            ' Keeps reading for up to 90 s until the end marker arrives.
            Do While sw.ElapsedMilliseconds <= 90000
                Sourcetable &= Lese()
                If Sourcetable.Contains("ENDSOURCETABLE") Then Exit Do
                Thread.Sleep(200)
            Loop
            sw.Stop()
        End If

        Funktionen.WarteDialogPerformStep(1)

        ' False also sends network.close through Echtzeitkorrekturen_trennen before the port
        ' closes.
        Antenne_trennen(False)

        ' Parsing runs after the connection is closed, on the text collected so far.
        Dim Liste As List(Of String) = GPS_Antenne_Basis.NTRIP_Sourcetable_ermittle_Mountpoints(Sourcetable)

        Funktionen.WarteDialogPerformStep(1)

        Funktionen.WarteDialogSchließen()

        Log_Verbindung.Mountpointliste_Ende()

        Return Liste
    End Function
#End Region ' weitere Eigenschaften und Methoden


#Region " weitere Eigenschaften "

    ''' <summary>
    ''' Holds the value from the last Signalstärke_abfragen, which runs during connection setup; -1
    ''' if it failed or has not run.
    ''' </summary>
    Public Overrides ReadOnly Property Signalstärke() As Single
        Get
            Return _Signalstärke
        End Get
    End Property

    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0.1095
        End Get
    End Property

#Region "Libelle"

    Public Overrides ReadOnly Property Unterstützt_Libelle() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_Richtungswinkel() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' X and Y are the negated PSIC fields 4 and 3; both are NaN before the first PSIC sentence and
    ''' after a disconnect.
    ''' </summary>
    Public Overrides ReadOnly Property Libelle_Winkel_X() As Double
        Get
            Return _Libelle_Winkel_X
        End Get
    End Property

    Public Overrides ReadOnly Property Libelle_Winkel_Y() As Double
        Get
            Return _Libelle_Winkel_Y
        End Get
    End Property

    Public Overrides ReadOnly Property Richtungswinkel() As Double
        Get
            Return _Richtungswinkel
        End Get
    End Property

#End Region ' Libelle

#End Region ' weitere Eigenschaften
End Class
