' Drives a robotic total station over a serial link using the base class's SchnittstellenManager
' send and receive calls. Each public operation opens the interface, sends a CRLF-terminated ASCII
' command and reads the reply. Replies are parsed either by fixed character positions or by
' comma-separated fields. Measuring, aiming and settings are one request-and-reply exchange each.
' Prism search polls the instrument for up to a minute and can be cancelled through a flag.
' Tracking mode starts a background thread that keeps requesting measurements into the
' Trackingmodus_*_lokal values until Trackingmodus_ausschalten clears _Trackingmodus_aktiv and
' joins it.
Imports System.Windows.Forms
Imports NorbeTia.Basis

Public Class Sokkia_DX
    Inherits Tachymeter_Basis


    ''' <summary>
    ''' Receive timeout in milliseconds for the main replies to measuring, aiming and query
    ''' commands. Short acknowledgements use their own fixed timeouts.
    ''' </summary>
    Private _Timeout_ms As Integer = 30000
    ''' <summary>
    ''' Set by Messung_abbrechen, possibly while Messen is running, and reset at the start of each
    ''' Messen call. Messen checks it before sending, before receiving and once more before it
    ''' judges the result.
    ''' </summary>
    Private _Messung_abgebrochen As Boolean = False

    ''' <summary>
    ''' Both switch states are cached locally and never read back from the instrument. Each switch
    ''' method sets its own flag and clears the other one, so at most one of them is True.
    ''' </summary>
    Private _Laserpointer_Status As Boolean
    Private _Tracklight_Status As Boolean

    ''' <summary>
    ''' Guard for Trackingmodus_deaktivieren, so the stop sequence runs only once per tracking
    ''' session. The failure path in Trackingmodus_einschalten and the end of the background loop
    ''' both call it.
    ''' </summary>
    Private _Trackingmodus_deaktiviert As Boolean = False
    ''' <summary>
    ''' Loop condition of the background tracking thread. It is shared between the UI thread, which
    ''' sets and clears it, and the worker thread, which reads it on every pass.
    ''' </summary>
    Private _Trackingmodus_aktiv As Boolean = False
    Private _TrackingmodusThread As System.Threading.Thread

    ''' <summary>
    ''' Shared, so the display name is available without an instance. The constructor copies it into
    ''' Tachyname.
    ''' </summary>
    Public Shared Tachymetername As String = "Sokkia DX/IX"

    ''' <summary>
    ''' Registers the instrument type and its capabilities with the base class: aiming and tracking
    ''' are supported, and the serial speed is 9600 baud.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Tachytyp = eTachymetertypen.Sokkia_DX_IX
        Tachynummer = 404
        unterstützt_Anfahren_lokal = True
        unterstützt_Trackingmodus_lokal = True
        Tachyname = Tachymetername
        Baudrate = 9600
    End Sub

    ''' <summary>
    ''' Turns the telescope to the given direction and zenith. dZenit = 100 means "keep the current
    ''' vertical angle": the instrument's own zenith reading is used instead. If the interface
    ''' cannot be opened, the method returns without any dialog. Communication errors show a dialog
    ''' and are not raised to the caller.
    ''' </summary>
    Public Overrides Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double)
        'SOKKIA verson 1.x

        Try
            If SchnittstellenManager_Öffnen(True) = False Then Exit Sub
            Statusmeldung(eStatusmeldung.Punkt_anfahren)

            Dim bLesen As Boolean = True
            Dim Datenstring As String = ""
            Dim bAntwort1 As String = ""
            Dim bAntwort2 As String = ""
            Dim strRichtung As String
            Dim strZenit As String = Microsoft.VisualBasic.Right$(Str$(10000000 & Int(dZenit * 10000)), 7)

            ' Sends the same Chr(0) request that Messen uses for angle-only measuring. It takes
            ' the 7 characters at position 9 of the reply, which is the zenith field in Messen's
            ' layout, as the target zenith. A reply containing "E" clears bLesen, so no move
            ' command is sent.
            If dZenit = 100 Then
                bLesen = SchnittstellenManager_sende_Daten(vbNullChar & vbCrLf, 5000)
                If bLesen = True Then
                    bLesen = SchnittstellenManager_empfange_Daten(Datenstring, 10, _Timeout_ms)
                    If InStr(Datenstring, "E") = 0 Then
                        If bLesen = True Then strZenit = Mid$(Datenstring, 9, 7)
                    Else
                        bLesen = False
                    End If
                End If
            End If

            If bLesen = True Then
                ' Adding 10000000 and keeping the last 7 characters zero-pads the value to 7
                ' digits. For example, 12.5 becomes 125000, then 10125000, then " 10125000" from
                ' Str$, and finally "0125000".
                strRichtung = Microsoft.VisualBasic.Right$(Str$(10000000 + Int(dRichtung * 10000)), 7)

                ' Builds the move command from the padded direction after "DHA" and the zenith
                ' after "VA". The two reads below take the acknowledgement first and then the
                ' completion reply. Each read happens only if the step before it succeeded.
                bLesen = SchnittstellenManager_sende_Daten("*DHA" & strRichtung & "VA" & strZenit & vbCrLf, 5000)

                If bLesen = True Then
                    bLesen = SchnittstellenManager_empfange_Daten(bAntwort1, 6, _Timeout_ms) ' "0C" Empfangsbestätigung
                End If
                If bLesen = True Then
                    bLesen = SchnittstellenManager_empfange_Daten(bAntwort2, 10, _Timeout_ms)
                End If
            End If

        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
        End Try
    End Sub

    ''' <summary>
    ''' Measures one point and returns True only if the reply passes every plausibility check. The
    ''' ByRef outputs are zeroed first, so the caller sees zeros on an early False. A cancel request
    ''' sends "*Q" and returns False, even if valid data arrived.
    ''' </summary>
    Public Overrides Function Messen(ByVal Messmodus As Parameter.Messmodus, ByRef dRichtung As Double, ByRef dStrecke As Double, ByRef dZenit As Double) As Boolean
        Try
            _Messung_abgebrochen = False

            dRichtung = 0
            dStrecke = 0
            dZenit = 0

            If SchnittstellenManager_Öffnen(True) = False Then Return False

            Dim bLesen As Boolean = True
            Dim DummyString As String = ""

            Statusmeldung(eStatusmeldung.Messung_erfolgt)

            ' For IR and RL modes, "Xa" is sent before measuring. IR then applies the prism
            ' setting. RL first sends "*Q" if the instrument reports a lock, then sends "/C 2".
            ' Infrarotmessung_Prisma_einstellen treats a reported reflector mode of "2" as needing
            ' a prism setting.
            Select Case Messmodus
                Case NorbeTia.Tachymeter.Parameter.Messmodus.IR_Standard_I, NorbeTia.Tachymeter.Parameter.Messmodus.RL_Standard_R
                    bLesen = SchnittstellenManager_sende_Daten("Xa" & vbCrLf, 5000)
                    If bLesen = True Then SchnittstellenManager_empfange_Daten(DummyString, -1, 2500)
                    If Messmodus = NorbeTia.Tachymeter.Parameter.Messmodus.IR_Standard_I Then
                        Infrarotmessung_Prisma_einstellen()
                    ElseIf Messmodus = NorbeTia.Tachymeter.Parameter.Messmodus.RL_Standard_R Then
                        If Lockstatus() = True Then
                            If SchnittstellenManager_sende_Daten("*Q" & vbCrLf, 2500) Then
                                SchnittstellenManager_empfange_Daten(DummyString, 6, 10000)
                            End If
                        End If
                        bLesen = SchnittstellenManager_sende_Daten("/C 2" & vbCrLf, 5000)
                        ' bLesen is overwritten by this receive, so in RL mode only the receive
                        ' decides whether the measuring command is sent.
                        bLesen = SchnittstellenManager_empfange_Daten(DummyString, -1, 2500)
                    End If
            End Select

            Dim Datenstring As String = ""

            Dim MessBefehl As String
            ' Angle-only mode sends Chr(0) and leaves the distance at zero. All other modes send
            ' Chr(17), which the tracking loop also uses.
            If Messmodus = NorbeTia.Tachymeter.Parameter.Messmodus.Winkel_W Then
                MessBefehl = Chr(0)
            Else
                MessBefehl = Chr(17) '&H11
            End If

            If bLesen = True Then
                If _Messung_abgebrochen = False Then bLesen = SchnittstellenManager_sende_Daten(MessBefehl & vbCrLf, 5000)   '- Distanzmessung NM-Prisma
            End If

            If bLesen = True Then
                If _Messung_abgebrochen = False Then bLesen = SchnittstellenManager_empfange_Daten(Datenstring, 10, 30000)
            End If

            If Messmodus = NorbeTia.Tachymeter.Parameter.Messmodus.Winkel_W Then
                dStrecke = 0#
            Else
                ' The reply has fixed fields: characters 1–8 are distance in thousandths, 9–15 are
                ' zenith and 17–23 are direction, both in ten-thousandths. For example, "00012345"
                ' gives 12.345 and "1000000" gives 100. Val yields 0 for empty or non-numeric
                ' text.
                dStrecke = Val(Mid$(Datenstring, 1, 8)) / 1000#
            End If

            dRichtung = Val(Mid$(Datenstring, 17, 7)) / 10000#
            dZenit = Val(Mid$(Datenstring, 9, 7)) / 10000#

            Dim Check As Integer = 0

            'Serverstring
            If InStr(Datenstring, "E") = 0 Then
                If InStr(Datenstring, "!") = 0 Then
                    If bLesen = True Then
                        If dRichtung >= 0 AndAlso dRichtung <= 400 Then
                            If dZenit >= 0 AndAlso dZenit <= 400 Then
                                If dStrecke >= 0 AndAlso dStrecke < 10000 Then
                                    'Alles ok
                                    Check = 1
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If _Messung_abgebrochen = True Then
                'Messung abbrechen
                If SchnittstellenManager_sende_Daten("*Q" & vbCrLf, 5000) = True Then
                    SchnittstellenManager_empfange_Daten(DummyString, 6, 5000)
                End If

                Return False
            End If

            If Check = 0 Then
                ' On an invalid result, Chr(18) is sent before the message box appears. An empty
                ' reply gives a short message. Otherwise the first 30 characters of the reply are
                ' shown as the instrument's error code, together with possible causes.
                bLesen = SchnittstellenManager_sende_Daten(Chr(18) & vbCrLf, 5000)
                If Datenstring.Trim = String.Empty Then
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Ermittlung der Messwerte!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)
                Else
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Ermittlung der Messwerte!" & System.Environment.NewLine & System.Environment.NewLine & _
                        "SOKKIA-Fehlercode: " & System.Environment.NewLine & _
                        Left(Datenstring, 30) & System.Environment.NewLine & System.Environment.NewLine & _
                        "Mögliche Ursachen:" & System.Environment.NewLine & _
                        "- Prisma nicht gefunden" & System.Environment.NewLine & _
                        "- Neigungswinkel außerhalb der Toleranz" & System.Environment.NewLine & _
                        "- allgemeiner Messfehler", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)

                End If
                Return False
            End If

            Return True
        Catch ex As Exception

            ' A ThreadAbortException is not shown as an error dialog. It only makes the method
            ' return False.
            If TypeOf ex Is System.Threading.ThreadAbortException Then
            Else
                Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
            End If
            Return False
        End Try
    End Function

    Public Overrides Sub Messung_abbrechen()
        _Messung_abgebrochen = True
    End Sub

    ''' <summary>
    ''' Queries "*PG" and returns the reflector mode. Constant and aperture come back through the
    ''' ByRef parameters. For "=1*PG0,34.40,51.10!", the text from "PG" onwards splits into "PG0",
    ''' "34.40" and "51.10!". That gives mode "0", constant "34.40" and aperture "51.10!", with the
    ''' "!" kept. Any failure returns an empty string and leaves the outputs unchanged.
    ''' </summary>
    Public Function aktuell_eingestellter_Reflektormodus(Optional ByRef Prismenkonstante As String = "", Optional ByRef Prismenblende As String = "") As String
        Try
            If SchnittstellenManager_Öffnen(True) = False Then Return String.Empty

            Dim Antwort As String = String.Empty

            If SchnittstellenManager_sende_Daten("*PG" & vbCrLf, 5000) Then
                If SchnittstellenManager_empfange_Daten(Antwort, 10, _Timeout_ms) Then
                    'z.B.:
                    '=1*PG0,34.40,51.10!
                    If Antwort.Contains("PG") AndAlso Antwort.Contains(",") Then
                        Dim Werte = Antwort.Substring(Antwort.IndexOf("PG")).Split(","c)
                        If Werte.Length >= 3 Then
                            Prismenkonstante = Werte(1).Trim
                            Prismenblende = Werte(2).Trim

                            'PG0 --> 0
                            Return Werte(0).Replace("PG", "").Trim
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
        End Try
        Return String.Empty
    End Function

#Region "Prismensuche"

    ''' <summary>
    ''' Asks "*PA" whether automatic aiming is on. The first comma field must not end in "0". For
    ''' "PA1,0,…" the first field is "PA1", so the result is True. A reply with fewer than two
    ''' fields, or any failure, returns False.
    ''' </summary>
    Public Overrides Function ATR_Anzielhilfe_Status() As Boolean
        Try
            SchnittstellenManager_Öffnen(True)
            If Me.Schnittstelle_wurde_geöffnet = False Then Return False

            Dim Antwort As String = ""
            Dim Erfolg As Boolean = SchnittstellenManager_sende_Daten("*PA" & vbCrLf, 5000)
            If Erfolg = True Then Erfolg = SchnittstellenManager_empfange_Daten(Antwort, 10, _Timeout_ms)

            If Erfolg = True Then
                'Antwort: 
                'PA1,0,1.5305,0.4680
                'bedeutet:
                '1 -> Autotracking an
                '0 -> derzeit auf 1. Messpunkt
                '1.5305 Sucharm H
                '0.4680 Sucharm V
                Dim Werte() As String = Split(Antwort, ",")
                If Werte.Length > 1 Then
                    Return Not Werte(0).Trim.EndsWith("0")
                End If
            End If

        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
        End Try
        Return False
    End Function

    Public Overrides Function ATR_Anzielhilfe_An_Aus(ByVal Einschalten As Boolean) As Integer
        Try
            SchnittstellenManager_Öffnen(True)
            If Me.Schnittstelle_wurde_geöffnet = False Then Return -1

            Dim Prismensuche_Sektor_H As Integer = Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Prismensuche_Sektor_H)
            Dim Prismensuche_Sektor_V As Integer = Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Prismensuche_Sektor_V)

            '*PA1,0,1.5,1.5!

            Dim antwort As String = "*/PA " & If(Einschalten, "1", "0") & ",0," & Prismensuche_Sektor_H & ".0000," & Prismensuche_Sektor_V & ".0000"
            If SchnittstellenManager_sende_Daten(antwort & vbCrLf, 5000) Then
                SchnittstellenManager_empfange_Daten(antwort, 6, 2500)
                Return 0
            End If
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Starts a prism search with "*SJ3". Loginparameter 1 is used for locking on after a
    ''' successful search. Return codes: -1 means the interface is closed, 0 means "OK" was
    ''' received, 2 means an "E" was received, 3 means the 60 s timeout ran out, 4 means cancelled,
    ''' and 1 means the command was not acknowledged or an exception occurred.
    ''' </summary>
    Private Function Prismensuche_SJ3(Optional ByVal Loginparameter As Integer = 0) As Integer
        'IX-Robotik
        '*SJ3 1,1,9999,,,,

        Try
            SchnittstellenManager_Öffnen(True)
            If Me.Schnittstelle_wurde_geöffnet = False Then Return -1

            Dim Suchmodus As Integer = 9999

            Dim Verfolgungsmodus As String = "0"
            ' The second-to-last command field is "1" only for that derived type and only when not
            ' locking on. In every other case it stays "0".
            If TypeOf Me Is Sokkia_IX_Robotik_mit_RC Then
                If Not Loginparameter = 1 Then
                    Verfolgungsmodus = "1"
                End If
            End If

            Dim Antwort As String = "*SJ3 " & Verfolgungsmodus & "," & Loginparameter & "," & Suchmodus & ",,,,"

            Dim Erfolg As Boolean = SchnittstellenManager_sende_Daten(Antwort & vbCrLf, 5000)
            If Erfolg = True Then Erfolg = SchnittstellenManager_empfange_Daten(Antwort, 6, 5000)

            If Erfolg = True Then
                Dim Stoppuhr = New Stopwatch
                Stoppuhr.Start()

                ' This flag is set only for the polling loop. The Finally block resets it, whether
                ' the loop returns, times out or throws.
                SchnittstellenManager_Schnittstelle_bei_Empfangsfehler_geöffnet_lassen = True
                Try

                    'Puffer
                    Dim CombinedAntwort As String = String.Empty

                    ' Polls in 500 ms reads for up to 60 s. Partial replies are collected in
                    ' CombinedAntwort, so "OK" or "E" is found even when it arrives split across
                    ' reads. "OK" is tested first.
                    While Stoppuhr.ElapsedMilliseconds < 60000
                        Dim neueAntwort As String = String.Empty
                        Erfolg = SchnittstellenManager_empfange_Daten(neueAntwort, -1, 500)
                        '9212 ROBOTIK: 3 Funktion nicht ausführbar.
                        If Erfolg = True Then
                            If neueAntwort <> String.Empty Then
                                CombinedAntwort += neueAntwort

                                If CombinedAntwort.Contains("OK") Then
                                    Return 0
                                ElseIf CombinedAntwort.Contains("E") Then
                                    Return 2
                                End If
                            End If
                        End If

                        ' DoEvents lets pending UI events run, so a cancel handler can set
                        ' Prismensuche_abbrechen_lokal while this loop is still running on the UI
                        ' thread.
                        Application.DoEvents()     '- für Abbrechen
                        If Prismensuche_abbrechen_lokal = True Then Exit While
                    End While

                    ' On timeout or cancel, "*Q" is sent to stop the search on the instrument
                    ' before the method returns 3 or 4.
                    If SchnittstellenManager_sende_Daten("*Q" & vbCrLf, 5000) = True Then
                        SchnittstellenManager_empfange_Daten(Antwort, 6, 5000)
                    End If

                    If Prismensuche_abbrechen_lokal = True Then Return 4

                    Return 3
                Catch
                    Throw
                Finally
                    SchnittstellenManager_Schnittstelle_bei_Empfangsfehler_geöffnet_lassen = False
                End Try
            End If
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Resets the cancel flag and marks a search as running. The Finally block clears the running
    ''' flag even when an exception is rethrown. The result codes are those of Prismensuche_SJ3.
    ''' </summary>
    Public Overrides Function Prismensuche(ByVal Modus As String) As Integer
        Prismensuche_abbrechen_lokal = False
        Prismensuche_läuft_lokal = True


        Try
            Statusmeldung(eStatusmeldung.Prisma_suchen)

            Dim Antwort As String = String.Empty
            Dim Dummy1 As String = String.Empty
            Dim Dummy2 As String = String.Empty
            Dim Reflektormodus As String = aktuell_eingestellter_Reflektormodus(Dummy1, Dummy2)
            ' If the reflector mode is not "0", it is switched with "/C 0" before searching. An
            ' empty mode, from a failed query, also triggers the switch.
            If Not Reflektormodus = "0" Then
                'Gerät in Prismenmodus
                If SchnittstellenManager_sende_Daten("/C 0" & vbCrLf, 5000) Then
                    Dim sAntwort As String = String.Empty
                    SchnittstellenManager_empfange_Daten(sAntwort, -1, _Timeout_ms)
                End If
            End If

            ' First searches with Loginparameter 0. Only after a successful search, and only if
            ' automatisch_Einloggen is set, does it run a second SJ3 with 1 to lock on. The caller
            ' then gets the result of that second call.
            Dim Ergebnis = Prismensuche_SJ3(0)
            If Ergebnis = 0 Then
                'Suche OK
                If automatisch_Einloggen = True Then
                    Return Prismensuche_SJ3(1)
                Else
                    Return Ergebnis
                End If
            Else
                Return Ergebnis
            End If

        Catch ex As Exception
            Throw
        Finally
            Prismensuche_läuft_lokal = False
        End Try
    End Function

#End Region

#Region "Joystick"

    Public Overrides Function Laserpointer_An_Aus(ByVal Einschalten As Boolean) As Integer
        Try
            SchnittstellenManager_Öffnen(True)
            If Me.Schnittstelle_wurde_geöffnet = False Then Return -1

            Dim Antwort As String = ""
            Dim Erfolg As Boolean = SchnittstellenManager_sende_Daten("*/PF 2,1" & vbCrLf, 5000)
            If Erfolg = True Then Erfolg = SchnittstellenManager_empfange_Daten(Antwort, 6, 5000)

            Erfolg = SchnittstellenManager_sende_Daten((If(Einschalten, "*GLON0", "*GLOFF")) & vbCrLf, 5000)
            If Erfolg = True Then Erfolg = SchnittstellenManager_empfange_Daten(Antwort, 6, 2500)

            _Laserpointer_Status = Einschalten
            _Tracklight_Status = False
            Return If(Erfolg = True, "0", "1")
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Returns the cached state from the last Laserpointer_An_Aus or Tracklight_An_Aus call, not a
    ''' live reading.
    ''' </summary>
    Public Overrides Function Laserpointer_Status() As Boolean
        Return _Laserpointer_Status
    End Function

    Public Overrides Function Tracklight_An_Aus(ByVal Einschalten As Boolean) As Integer
        Try
            SchnittstellenManager_Öffnen(True)
            If Me.Schnittstelle_wurde_geöffnet = False Then Return -1

            Dim Antwort As String = ""
            Dim Erfolg As Boolean = SchnittstellenManager_sende_Daten("*/PF 1,3" & vbCrLf, 5000)
            If Erfolg = True Then Erfolg = SchnittstellenManager_empfange_Daten(Antwort, 6, 5000)

            Erfolg = SchnittstellenManager_sende_Daten((If(Einschalten, "*GLON0", "*GLOFF")) & vbCrLf, 5000)
            If Erfolg = True Then Erfolg = SchnittstellenManager_empfange_Daten(Antwort, 6, 2500)

            _Tracklight_Status = Einschalten
            _Laserpointer_Status = False
            Return If(Erfolg = True, "0", "1")
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
            Return 1
        End Try
    End Function

    Public Overrides Function Tracklight_Status() As Boolean
        Return _Tracklight_Status
    End Function

#End Region

#Region "Neigungssensor"

    ''' <summary>
    ''' Reads the tilt sensor with "Ee" and needs at least 8 comma fields. Index 7 becomes the cross
    ''' tilt and index 6 the length tilt, both parsed with the invariant culture and then negated.
    ''' On any failure or exception the outputs stay 0 and the method returns False, with no dialog.
    ''' </summary>
    Public Overrides Function Neigungssensor_ermittle_Position(ByRef CrossIncline As Double, ByRef LengthIncline As Double) As Boolean
        Try
            SchnittstellenManager_Öffnen(True)
            If Me.Schnittstelle_wurde_geöffnet = False Then Return False

            Dim Antwort As String = ""
            CrossIncline = 0
            LengthIncline = 0

            If SchnittstellenManager_sende_Daten("Ee" & vbCrLf, 5000) Then
                If SchnittstellenManager_empfange_Daten(Antwort, 10, 2500) Then
                    'Beispiel
                    '>*004.01026,0145651.56,-003436.51,+00127.38,+00.0377,-00.2011!
                    Dim Werte = Antwort.Split(","c)
                    If Werte.Length >= 8 Then
                        CrossIncline = Convert.ToDouble(Werte(7), System.Globalization.CultureInfo.InvariantCulture)
                        LengthIncline = Convert.ToDouble(Werte(6), System.Globalization.CultureInfo.InvariantCulture)

                        'Sokkia invertiert scheinbar die vorzeichen bei auf-/abwärts hängen.
                        CrossIncline = -CrossIncline
                        LengthIncline = -LengthIncline

                        Return True
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Runs before IR measuring and when tracking starts. If the reflector mode is empty or "2", it
    ''' sends the configured standard prism with "/PG". If none is configured, it switches with "/C
    ''' 0". Other modes are left unchanged.
    ''' </summary>
    Protected Overridable Sub Infrarotmessung_Prisma_einstellen()
        Try
            'Prismenkonstante
            Dim Prismenkonstante As String = String.Empty
            Dim Prismenblende As String = String.Empty
            Dim Reflektormodus As String = aktuell_eingestellter_Reflektormodus(Prismenkonstante, Prismenblende)

            If Reflektormodus = String.Empty OrElse Reflektormodus = "2" Then
                'Messung mit Prisma erfolgt
                Dim SokkiaDX_Standardprisma As String = Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.SOKKIA_DX_Standardprisma)

                Dim inhalt As String = String.Empty
                If SokkiaDX_Standardprisma <> String.Empty Then
                    If SchnittstellenManager_sende_Daten("*/PG " & SokkiaDX_Standardprisma & vbCrLf, 5000) Then
                        SchnittstellenManager_empfange_Daten(inhalt, -1, _Timeout_ms)
                    End If
                Else
                    If SchnittstellenManager_sende_Daten("/C 0" & vbCrLf, 5000) Then
                        SchnittstellenManager_empfange_Daten(inhalt, -1, _Timeout_ms)
                    End If
                End If


                Exit Sub
            End If
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
        End Try
    End Sub

    ''' <summary>
    ''' Starts tracking and returns True only once the first nonzero distance has arrived. It
    ''' returns True at once if tracking is already active. If there is no lock, it runs a prism
    ''' search with automatic lock-on forced, then restores the caller's setting. A failed "*TBON"
    ''' acknowledgement runs the stop sequence and returns False.
    ''' </summary>
    Public Overrides Function Trackingmodus_einschalten() As Boolean
        Try
            If _Trackingmodus_aktiv = True Then Return True

            Trackingmodus_S_lokal = 0
            Trackingmodus_R_lokal = 0
            Trackingmodus_Z_lokal = 0
            _Trackingmodus_deaktiviert = False

            SchnittstellenManager_Öffnen(True)
            If Me.Schnittstelle_wurde_geöffnet = False Then Return False

            'Überprüfung ob Lockstatus
            Dim Datenstring As String = ""
            Dim Erfolg As Boolean

            Funktionen.WarteDialogAnzeigen(Parameter.ParentForm, 1, "Trackingmodus", "Prisma suchen / einloggen...", True, False)

            If Lockstatus() = False Then
                Dim aut As Boolean = automatisch_Einloggen
                automatisch_Einloggen = True
                Prismensuche("")
                automatisch_Einloggen = aut
            End If

            Erfolg = SchnittstellenManager_sende_Daten("Xe" & vbCrLf, 5000)
            If Erfolg = True Then Erfolg = SchnittstellenManager_empfange_Daten(Datenstring, 6, 5000)

            Infrarotmessung_Prisma_einstellen()

            Erfolg = SchnittstellenManager_sende_Daten("*TBON" & vbCrLf, 5000)
            If Erfolg = True Then Erfolg = SchnittstellenManager_empfange_Daten(Datenstring, 6, 30000)
            If Erfolg = False Then
                Trackingmodus_deaktivieren()
                Funktionen.WarteDialogSchließen()
                Return False
            End If
            Funktionen.WarteDialogSchließen()

            _Trackingmodus_aktiv = True

            ' The worker is a background thread, so it does not keep the process alive. Its
            ' reference is stored so that Trackingmodus_ausschalten can join it.
            Dim TrackingmodusThread = New System.Threading.Thread(AddressOf Trackingmodus)
            TrackingmodusThread.IsBackground = True
            TrackingmodusThread.Start()
            _TrackingmodusThread = TrackingmodusThread

            'Auf erste Antwort warten
            Dim Stoppuhr = New Stopwatch
            Stoppuhr.Start()

            ' Waits up to 30 s for the worker's first distance, in 50 ms steps with DoEvents so
            ' the UI stays responsive. It stops early if tracking was switched off meanwhile. If
            ' no distance arrives, tracking is switched off and False is returned.
            While Trackingmodus_S_lokal = 0
                Application.DoEvents()
                System.Threading.Thread.Sleep(50)

                If Stoppuhr.ElapsedMilliseconds > 30000 Then Exit While

                If _Trackingmodus_aktiv = False Then Exit While
            End While

            Stoppuhr.Stop()

            If Trackingmodus_S_lokal = 0 Then Trackingmodus_ausschalten()

            Return Not Trackingmodus_S_lokal = 0

        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
            Return False
        End Try
    End Function

    Public Overrides Function Trackingmodus_ausschalten() As Boolean
        ' The background loop sends *Q itself when it ends, through Trackingmodus_deaktivieren.
        ' Join waits until it has left the loop before the values are reset.
        If _Trackingmodus_aktiv = False Then Return True
        _Trackingmodus_aktiv = False
        If _TrackingmodusThread IsNot Nothing Then _TrackingmodusThread.Join()

        ' Zeroing the values lets the next start wait for a fresh first distance. Clearing the
        ' guard lets the next session's stop sequence send "*Q" again.
        Trackingmodus_S_lokal = 0
        Trackingmodus_R_lokal = 0
        Trackingmodus_Z_lokal = 0
        _Trackingmodus_deaktiviert = False

        Return True
    End Function

    ''' <summary>
    ''' Sends "*Q" once per session. The found-prism state is taken before stopping: if any distance
    ''' above 0 was seen, a lock-on search (Loginparameter 1) runs afterwards. If the interface
    ''' cannot be opened, the guard stays unset.
    ''' </summary>
    Private Sub Trackingmodus_deaktivieren()
        If _Trackingmodus_deaktiviert = True Then Exit Sub

        Dim hat_Prisma_gefunden = Trackingmodus_S_lokal > 0

        SchnittstellenManager_Öffnen(True)
        If Me.Schnittstelle_wurde_geöffnet = False Then Exit Sub

        If SchnittstellenManager_sende_Daten("*Q" & vbCrLf, 5000) Then
            Dim DummyAntwort As String = String.Empty
            SchnittstellenManager_empfange_Daten(DummyAntwort, 6, 5000)
        End If
        _Trackingmodus_deaktiviert = True

        If hat_Prisma_gefunden Then
            'Ball halten aktivieren
            Prismensuche_SJ3(1)
        End If
    End Sub

    ''' <summary>
    ''' Background loop. Each pass requests a measurement with Chr(17) and checks the active flag
    ''' again before reading, so a stop request between send and receive skips the read. Replies
    ''' shorter than 24 characters are ignored. With a debugger attached, exceptions break into it;
    ''' otherwise the loop just continues.
    ''' </summary>
    Private Sub Trackingmodus()
        Do While _Trackingmodus_aktiv = True
            Dim sDaten As String = String.Empty
            Try
                If SchnittstellenManager_sende_Daten(Chr(17) & vbCrLf, 5000) = True Then
                    If _Trackingmodus_aktiv = True Then
                        If SchnittstellenManager_empfange_Daten(sDaten, 10, _Timeout_ms) = True Then
                            If sDaten.Length >= 24 Then
                                ' Uses the same field layout as Messen. For "00012345" + "1000000"
                                ' + one separator + "2500000", the values are distance 12.345,
                                ' zenith 100 and direction 250.
                                Trackingmodus_S_lokal = Val(Mid$(sDaten, 1, 8)) / 1000
                                Trackingmodus_R_lokal = Val(Mid$(sDaten, 17, 7)) / 10000
                                Trackingmodus_Z_lokal = Val(Mid$(sDaten, 9, 7)) / 10000
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                If Diagnostics.Debugger.IsAttached Then
                    Diagnostics.Debugger.Break()
                End If
            End Try
        Loop
        ' Runs on the worker thread after the loop ends, so "*Q" is sent even when tracking was
        ' stopped from outside.
        Trackingmodus_deaktivieren()
    End Sub

#Region "Batterie / Firmware / Kamera"

    ''' <summary>
    ''' Sends "Ej" and returns the third comma field, converted to Double. It returns -1 if the
    ''' interface is closed, the reply has fewer than three fields or an error occurs.
    ''' </summary>
    Public Overrides Function Batteriestatus() As Double
        Try
            SchnittstellenManager_Öffnen(True)
            If Me.Schnittstelle_wurde_geöffnet = False Then Return -1

            If SchnittstellenManager_sende_Daten("Ej" & vbCrLf, 5000) Then
                Dim Antwort As String = String.Empty
                If SchnittstellenManager_empfange_Daten(Antwort, 13, 2500) Then
                    Dim Werte() As String = Split(Antwort, ",")
                    If Werte.Length > 2 Then
                        Return Werte(2)
                    End If
                End If
            End If
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
        End Try
        Return -1
    End Function

#End Region

    ''' <summary>
    ''' Reports success without contacting the instrument.
    ''' </summary>
    Public Overrides Function Motorsteuerung_An_Aus(ByVal Einschalten As Boolean) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Joystick mode is mapped to the tracklight. The tracklight result is ignored, so 0 is always
    ''' returned.
    ''' </summary>
    Public Overrides Function Joystick_An_Aus(ByVal Einschalten As Boolean) As Integer
        Tracklight_An_Aus(Einschalten)
        Return 0
    End Function

    ''' <summary>
    ''' H = V = 0 sends "*R". Otherwise both speeds are multiplied by the floored setting
    ''' (non-numeric or "0" means 1), clamped to ±16 and sent as signed two-digit values. With
    ''' multiplier 2, H = 2.5 and V = -1, the command is "*JH+05V-02". A closed interface returns 0,
    ''' not -1.
    ''' </summary>
    Public Overrides Function Joystick_Geschwindigkeit_ändern(ByVal H As Double, ByVal V As Double) As Integer
        Try
            SchnittstellenManager_Öffnen(True)
            If Me.Schnittstelle_wurde_geöffnet = False Then Return 0

            If H = 0 AndAlso V = 0 Then
                If SchnittstellenManager_sende_Daten("*R" & vbCrLf, 5000) = True Then
                    Dim Datenstring As String = ""
                    SchnittstellenManager_empfange_Daten(Datenstring, 6, 5000)
                Else
                    'Fehler
                End If
            Else
                'Geschwindigkeit vom Joystick beeinflussen
                Dim Multiplikator As String = Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Joystick_Geschwindigkeit_SOKKIA)
                If Not IsNumeric(Multiplikator) OrElse Multiplikator = "0" Then Multiplikator = "1"

                ' Replacing "." with "," before CDbl assumes a culture whose decimal separator is
                ' a comma.
                V *= Math.Floor(CDbl(Multiplikator.Replace(".", ",")))
                If V > 16 Then V = 16
                If V < -16 Then V = -16

                H *= Math.Floor(CDbl(Multiplikator.Replace(".", ",")))
                If H > 16 Then H = 16
                If H < -16 Then H = -16

                ' CInt rounds half to even, so with multiplier 1 an H of 2.5 is sent as "+02".
                If SchnittstellenManager_sende_Daten("*JH" & If(H >= 0, "+", "-") & Math.Abs(CInt(H)).ToString.PadLeft(2, "0"c) & "V" & If(V >= 0, "+", "-") & Math.Abs(CInt(V)).ToString.PadLeft(2, "0"c) & vbCrLf, 5000) Then
                    Dim Antwort As String = String.Empty
                    SchnittstellenManager_empfange_Daten(Antwort, 6, 5000)
                End If
            End If
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
            Return 1
        End Try
        Return 0
    End Function

#Region "RL / PPM / MM"

    ''' <summary>
    ''' Returns 0 when the read fails, so a failed read looks like a correction of zero.
    ''' </summary>
    Public Overrides Function PPM() As Double
        Dim Temperatur, Luftdruck, lPPM As Double
        If GetAtmCorrAndPPM(Temperatur, Luftdruck, lPPM) Then
            Return lPPM
        End If

        Return 0
    End Function

    Public Overrides Function GetAtmCorr(ByRef Temperatur As Double, ByRef Luftdruck As Double) As Boolean
        Dim lTemperatur, lLuftdruck, lPPM As Double
        If GetAtmCorrAndPPM(lTemperatur, lLuftdruck, lPPM) Then
            Temperatur = lTemperatur
            Luftdruck = lLuftdruck
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads "Di", removes the "Di" prefix and needs at least four comma fields. For
    ''' "Di000.0,1013.25,50,000,+00.0!" this gives temperature 0 from field 0, pressure 1013.25 from
    ''' field 1 and PPM 0 from field 3. Field 2 is skipped. The ByRef outputs change only on
    ''' success.
    ''' </summary>
    Private Function GetAtmCorrAndPPM(ByRef Temperatur As Double, ByRef Luftdruck As Double, ByRef PPM As Double) As Boolean
        Try
            SchnittstellenManager_Öffnen(True)
            If Me.Schnittstelle_wurde_geöffnet = False Then Return False

            If SchnittstellenManager_sende_Daten("Di" & vbCrLf, 5000) Then
                Dim Antwort As String = String.Empty
                If SchnittstellenManager_empfange_Daten(Antwort, 10, 2500) Then
                    Antwort = Antwort.Replace("Di", "").Trim

                    'z.B. Di000.0,1013.25,50,000,+00.0!
                    Dim Werte() As String = Split(Antwort, ",")
                    If Werte.Length >= 4 Then
                        Temperatur = Convert.ToDouble(Werte(0), System.Globalization.CultureInfo.InvariantCulture)
                        Luftdruck = Convert.ToDouble(Werte(1), System.Globalization.CultureInfo.InvariantCulture)
                        PPM = Convert.ToDouble(Werte(3), System.Globalization.CultureInfo.InvariantCulture)
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
        End Try

        Return False
    End Function

    Public Overrides Function SetAtmCorr(ByVal Temperatur As Double, ByVal Luftdruck As Double) As Boolean
        Try
            SchnittstellenManager_Öffnen(True)
            If Me.Schnittstelle_wurde_geöffnet = False Then Return False

            ' ToString uses the current culture, so commas are replaced with dots: 12,5 °C and
            ' 1013,2 become "/Di 12.5,1013.2,50". The third value is fixed at 50, matching the
            ' third field of the "Di" reply. True means only that the command was sent.
            If SchnittstellenManager_sende_Daten("/Di " & Temperatur.ToString.Replace(",", ".") & "," & Luftdruck.ToString.Replace(",", ".") & ",50" & vbCrLf, 5000) Then
                Dim Antwort As String = String.Empty
                SchnittstellenManager_empfange_Daten(Antwort, 6, 2500)
                Return True
            End If
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
        End Try

        Return False
    End Function

#End Region

    ''' <summary>
    ''' Sends "*ST1", strips "ST1" and "*", and reports a lock only if there are more than two
    ''' fields and the first one is "5". "*ST0" is sent afterwards whenever "*ST1" was sent,
    ''' whatever the reply was. A closed interface or an exception returns False.
    ''' </summary>
    Public Overrides Function Lockstatus() As Boolean
        Dim Ist_eingeloggt As Boolean
        Try
            SchnittstellenManager_Öffnen(True)

            If Me.Schnittstelle_wurde_geöffnet = False Then Return False

            If SchnittstellenManager_sende_Daten("*ST1" & vbCrLf, 5000) Then
                Dim Antwort As String = String.Empty
                If SchnittstellenManager_empfange_Daten(Antwort, 13, 2500) Then
                    Antwort = Antwort.Replace("ST1", "").Replace("*", "").Trim
                    Dim Werte() As String = Split(Antwort, ",")
                    If Werte.Length > 2 Then
                        'Statusumschlüsselung:
                        '0:kein Signal
                        '4:IR-Messung im Modulationsalgorithmus IR-PSM
                        '5:IR lock
                        Ist_eingeloggt = Werte(0) = "5"
                    End If
                End If

                If SchnittstellenManager_sende_Daten("*ST0" & vbCrLf, 5000) Then
                    SchnittstellenManager_empfange_Daten(Antwort, 6, 5000)
                End If
            End If

            Return Ist_eingeloggt
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verbindung oder im SOKKIA-Datensatz!")
            Return False
        End Try
    End Function


End Class
