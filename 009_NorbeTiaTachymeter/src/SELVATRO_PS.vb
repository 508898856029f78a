' Controls a total station over a serial link by building command strings, mostly through
' SELVATRO.Generiere_Befehl, sending them with SchnittstellenManager_sende_Daten and reading
' fixed-layout replies with SchnittstellenManager_empfange_Daten. A reply holding Chr(6) & "006"
' is treated as acknowledgement, and a reply starting with "Q" carries values at fixed character
' positions, scaled down by powers of ten. Most public methods first call
' SchnittstellenManager_Öffnen and give up if it fails. Anfahren, Messen and tracking start rely
' on auf_Prisma_einloggen, which polls Lockstatus until the target is locked, cancelled or 45 s
' pass. Tracking runs on a background thread that writes the shared Trackingmodus_*_lokal values
' while _Trackingmodus_aktiv stays True, and switching off clears that flag and joins the thread.
Imports NorbeTia.Basis.Funktionen
Imports System.Threading

''' <summary>
''' Driver for SELVATRO GPT/PS instruments with remote control over a serial link at 4800 baud.
''' </summary>
Public Class SELVATRO_PS

    Inherits Tachymeter_Basis

    ''' <summary>
    ''' Shared so it can be read without an instance; the constructor also copies it into Tachyname.
    ''' </summary>
    Public Shared Tachymetername As String = "SELVATRO GPT/PS m. RC"
    ''' <summary>
    ''' Default receive timeout for most replies, while some calls pass their own: 8000 ms for a
    ''' measurement result, 45000 ms for the lock search and 500 ms in tracking.
    ''' </summary>
    Private _Timeout_ms As Integer = 5000
    ''' <summary>
    ''' Terminator for the commands built by hand with a leading Chr(2) (ETX followed by CR LF),
    ''' used in Lockstatus, auf_Prisma_einloggen and Trackingmodus.
    ''' </summary>
    Private hEndzS As String = Chr(3) & vbCrLf
    ''' <summary>
    ''' Second argument of SchnittstellenManager_empfange_Daten for most replies, whereas
    ''' Lockstatus, ATR_Lock_An_Aus and the lock search pass 3 there instead.
    ''' </summary>
    Private nEndzE As Integer = 10

    ''' <summary>
    ''' Lets Messen send the ZBA0 or ZBA1 switch only when the mode changes; as it starts at
    ''' aktueller_Modus, the first IR or laser measurement always sends it.
    ''' </summary>
    Private _letzter_Messmodus As Parameter.Messmodus = Parameter.Messmodus.aktueller_Modus '...f. Add Schreiben & Lesen für IR- (Ir_Standard_I) bzw. Laserdistanzmessung (RL_Standard_R)

    ''' <summary>
    ''' Shared between the caller's thread and the tracking thread, whose loop runs only while it is
    ''' True.
    ''' </summary>
    Private _Trackingmodus_aktiv As Boolean = False

    ''' <summary>
    ''' Kept so that Trackingmodus_ausschalten can join the thread it did not start.
    ''' </summary>
    Private _Trackingthread As Thread

    ''' <summary>
    ''' Sets the instrument identity, 4800 baud and the capability flags the base class reads.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        Tachytyp = Tachymeter_Basis.eTachymetertypen.SELVATRO_PS
        Tachynummer = 510
        Tachyname = Tachymetername

        Baudrate = 4800

        unterstützt_Telemetrie_lokal = True
        unterstützt_Anfahren_lokal = True

        unterstützt_Batteriestatus_lokal = True

        unterstützt_Laserpointer_lokal = True

        unterstützt_Prisma_einloggen_lokal = True

        unterstützt_Tracklight_lokal = True

        unterstützt_Trackingmodus_lokal = True

    End Sub

    ''' <summary>
    ''' Locks onto the prism, reads the current angles with Messen, then sends the angle differences
    ''' as a T10 command; any failed step just ends the method, and the final reply is read but not
    ''' evaluated.
    ''' </summary>
    Public Overrides Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double)

        If SchnittstellenManager_Öffnen(True) = False Then Return

        Statusmeldung(eStatusmeldung.Punkt_anfahren)

        'Einloggen ohne anfliegen
        Dim bErfolg As Boolean
        ' auf_Prisma_einloggen returns 0 only on a successful lock.
        bErfolg = auf_Prisma_einloggen() = 0
        If bErfolg = True Then

            Dim dRichtung_aktuell, dStrecke_aktuell, dZenit_aktuell As Double
            ' Messen fills its ByRef arguments as direction, distance, zenith, so dRichtung_aktuell
            ' holds the current direction and dZenit_aktuell the current zenith.
            bErfolg = Messen(Parameter.Messmodus.Winkel_W, dRichtung_aktuell, dStrecke_aktuell, dZenit_aktuell)

            If bErfolg = True Then

                ' In Hz_anfahren mode the target zenith is replaced by the current one, so z_d
                ' becomes 0 and only the horizontal difference moves the instrument.
                If Parameter.Sollwertabsteckung_Interpretiert = Parameter.eSollwertabsteckung.Hz_anfahren Then
                    dZenit = dZenit_aktuell
                End If

                Dim r_d, z_d As Double
                ' Signs differ on purpose per axis: direction is target minus current, zenith is
                ' current minus target.
                r_d = dRichtung - dRichtung_aktuell
                z_d = dZenit_aktuell - dZenit

                '...Datenstream nach TOTAL (1Gon = 10000 Digits)
                Dim sR, sV As String
                ' Encodes the difference as 7 digits in units of 1/10000 plus a sign, e.g. r_d =
                ' -12.34567 gives 123456.7 + 0.5 = 123457.2, Int 123457, padded to "0123457", then
                ' "-0123457".
                sR = LTrim(Str(Int(System.Math.Abs(r_d) * 10000 + 0.5)))
                If sR.Length > 7 Then
                    sR = Left(sR, 7)
                Else
                    sR = String_anhand_Zeichen_und_Anzahl("0", 7 - sR.Length) & sR
                End If
                If r_d < 0 Then
                    sR = "-" & sR
                Else
                    sR = "+" & sR
                End If
                ' Same encoding for the zenith difference, e.g. z_d = 0.5 gives "+0005000".
                sV = LTrim(Str(Int(System.Math.Abs(z_d) * 10000 + 0.5)))
                If sV.Length > 7 Then
                    sV = Left(sV, 7)
                Else
                    sV = String_anhand_Zeichen_und_Anzahl("0", 7 - sV.Length) & sV
                End If
                If z_d < 0 Then
                    sV = "-" & sV
                Else
                    sV = "+" & sV
                End If

                'Anfahrfunktion
                bErfolg = (Tracklight_An_Aus(True) = 0)
                ' The turn command is sent only if switching the tracklight on was acknowledged
                ' with 0.
                If bErfolg = True Then

                    ' Vertical value comes before horizontal in the T10 command.
                    bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("T10" & sV & sR & "g"), 5000)
                    TastInk(0.05)
                    Dim s As String = String.Empty
                    bErfolg = SchnittstellenManager_empfange_Daten(s, nEndzE, _Timeout_ms)

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' IR and laser modes optionally write the prism constant, switch mode, lock on (IR), then
    ''' repeat C10 until a "Q" result arrives or 60 s pass; Winkel_W sends C30 once and parses
    ''' angles only. Any other mode leaves the ByRef values untouched and returns False.
    ''' </summary>
    Public Overrides Function Messen(ByVal Messmodus As Parameter.Messmodus, ByRef dRichtung As Double, ByRef dStrecke As Double, ByRef dZenit As Double) As Boolean

        Dim Messstatus As Integer = 0
        Dim MesswertOK As Boolean = False

        '...Definitionen Schnittstellendaten
        Dim rec, r As String
        rec = String.Empty
        r = String.Empty

        If SchnittstellenManager_Öffnen(True) = False Then Return False

        Statusmeldung(eStatusmeldung.Messung_erfolgt)

        Dim bErfolg As Boolean
        '...Messen je nach Messmodus
        Select Case Messmodus

            Case Parameter.Messmodus.IR_Standard_I, Parameter.Messmodus.RL_Standard_R

                '...Vorbereitungen

                If Messmodus = Parameter.Messmodus.IR_Standard_I Then

                    If Me.gewähltes_Prisma IsNot Nothing Then

                        Try

                            Dim sAdd As String = gewähltes_Prisma.Additionskonstante
                            ' The text is given a comma decimal separator and multiplied by 1000
                            ' through implicit conversion, then rounded, e.g. "-0.0344" becomes
                            ' -34.4 and then -34 when the culture reads commas as decimals.
                            Dim additionskonstante_Requested As String = Funktionen.Runden(sAdd.Replace(".", ",") * 1000, 0)

                            Me.Add_Schreiben(additionskonstante_Requested)

                            Globale_Objekte.Tachymeter_letzte_Messung_Prismenname = gewähltes_Prisma.Bezeichnung
                            Try
                                ' Parsed from the unchanged text; a failed parse is swallowed so
                                ' the prism name stays recorded.
                                Globale_Objekte.Tachymeter_letzte_Messung_Prismenkonstante = CDbl(sAdd)
                            Catch ex As Exception

                            End Try

                        Catch ex As Exception
                            ' Breaks only when a debugger is attached.
                            If Debugger.IsAttached = True Then Stop
                            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Der Wert für die Prismenkonstante konnte nicht gesetzt werden!" & Environment.NewLine & "Bitte überprüfen Sie das im Programm ausgewählte Prisma." & Environment.NewLine & Environment.NewLine & "Fehler: " & ex.Message, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
                            ' Jumps to the label returning False, leaving the ByRef values and
                            ' _letzter_Messmodus unchanged.
                            bErfolg = False
                            GoTo Fehlerbehandlung
                        End Try

                    End If

                    ' Mode command is sent only on change; its result is overwritten later and not
                    ' checked.
                    If _letzter_Messmodus <> Parameter.Messmodus.IR_Standard_I Then
                        bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("ZBA0"), 5000)
                    End If

                    'nach IR-Messmodus - Prisma einloggen
                    If automatisch_Einloggen = True Then
                        Messstatus = auf_Prisma_einloggen()
                        ' Inverts the lock result: 0 (locked) becomes 2 so the loop runs, anything
                        ' else becomes 0 so Messen returns False without measuring.
                        If Messstatus = 0 Then Messstatus = 2 Else Messstatus = 0
                    Else
                        Messstatus = 2
                    End If

                Else

                    ' Laser mode sends ZBA1 only on change and needs no lock.
                    If _letzter_Messmodus <> Parameter.Messmodus.RL_Standard_R Then
                        bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("ZBA1"), 5000)
                    End If

                    ' A laser measurement records prism constant 0.
                    Globale_Objekte.Tachymeter_letzte_Messung_Prismenkonstante = 0

                    Messstatus = 2

                End If

                ' Messstatus 2 means ready to measure, 1 means a valid result was decoded, 0 means
                ' none. The measuring loop runs only for 2.
                If Messstatus = 2 Then

                    ' Bounds the whole retry loop to 60 s.
                    Dim sw As New System.Diagnostics.Stopwatch
                    sw.Start()

                    Do

                        'Messung starten
                        bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("C10"), 5000)

                        'positive Bestätigung auswerten
                        bErfolg = SchnittstellenManager_empfange_Daten(rec, nEndzE, _Timeout_ms)
                        ' Only after an acknowledgement does the result get awaited; otherwise one
                        ' more reply is read and C10 is sent again on the next pass.
                        If bErfolg = True AndAlso InStr(rec, Chr(6) & "006", CompareMethod.Binary) > 0 Then

                            'erst nach pos. Rückmeldung warten
                            bErfolg = SchnittstellenManager_empfange_Daten(r, nEndzE, 8000)

                            If bErfolg = True Then

                                ' A "*" at position 3 beeps and keeps looping; a leading "Q" ends
                                ' the loop.
                                If Mid(r, 3, 1) = "*" Then
                                    Beep()
                                ElseIf Mid(r, 1, 1) = "Q" Then
                                    MesswertOK = True
                                End If

                            End If

                        Else
                            bErfolg = SchnittstellenManager_empfange_Daten(rec, nEndzE, _Timeout_ms)
                        End If

                    Loop Until MesswertOK = True OrElse sw.ElapsedMilliseconds > 60000

                    sw.Stop()
                    ' Outputs are zeroed first so any failed parse leaves 0 in all three.
                    dStrecke = 0
                    dRichtung = 0
                    dZenit = 0
                    Messstatus = 0

                    If Left(r, 1) = "Q" Then
                        ' Layout: distance in 2-11, "m" at 12, zenith in 13-20, direction in
                        ' 21-29, "g" at 30, e.g. "Q" & "0000123456" & "m" & "09876543" &
                        ' "012345678" & "g" gives 12.3456, 98.76543 and 123.45678.
                        If MesswertOK = True AndAlso (Mid(r, 12, 1) = "m" And Mid(r, 30, 1) = "g") Then
                            dStrecke = Val(Mid(r, 2, 10)) / 10000
                            dZenit = Val(Mid(r, 13, 8)) / 100000
                            dRichtung = Val(Mid(r, 21, 9)) / 100000
                            Messstatus = 1
                        End If
                    End If

                End If

                ' Updated even when the measurement failed, so the next call skips the mode
                ' command.
                _letzter_Messmodus = Messmodus

            ' The first reply is only read, never checked; the second is parsed with zenith in
            ' 2-9, direction in 10-18 and "g" at 25.
            Case Parameter.Messmodus.Winkel_W

                'Winkel messen Befehl senden
                bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("C30"), 5000)
                TastInk(0.1)

                'positive Bestätigung auswerten
                If bErfolg Then bErfolg = SchnittstellenManager_empfange_Daten(rec, nEndzE, _Timeout_ms)
                TastInk(0.1)

                'Antwort auswerten
                If bErfolg Then bErfolg = SchnittstellenManager_empfange_Daten(r, nEndzE, _Timeout_ms)

                dStrecke = 0
                dRichtung = 0
                dZenit = 0
                Messstatus = 0

                If Left(r, 1) = "Q" Then
                    If bErfolg = True AndAlso Mid(r, 25, 1) = "g" Then
                        dZenit = Val(Mid(r, 2, 8)) / 100000
                        dRichtung = Val(Mid(r, 10, 9)) / 100000
                        Messstatus = 1
                    End If
                End If

        End Select

        ' Messstatus is only 0 or 1 here, so True means a reply was decoded.
        Messen = Messstatus > 0

        Exit Function

' Reached only from the prism-constant failure path.
Fehlerbehandlung:
        Messen = bErfolg

    End Function

    ''' <summary>
    ''' The literal 0 for the distance is passed ByRef through a temporary, so the measured distance
    ''' is discarded; an exception zeroes both outputs and returns False.
    ''' </summary>
    Public Overrides Function Richtung_und_Zenitwinkel_messen(ByRef Richtung As Double, ByRef Zenit As Double) As Boolean
        SchnittstellenManager_Öffnen(True)
        If Schnittstelle_wurde_geöffnet = False Then Return False
        Try
            Return Messen(Parameter.Messmodus.Winkel_W, Richtung, 0, Zenit)
        Catch ex As Exception
            If Debugger.IsAttached = True Then Stop
        End Try
        Richtung = 0
        Zenit = 0
        Return False
    End Function

    ''' <summary>
    ''' Sends O81, reads two replies, acknowledges with Chr(6) &amp; "08" whatever happened, and
    ''' reports a lock when characters 3-4 of the second reply read as 2.
    ''' </summary>
    Public Overrides Function Lockstatus() As Boolean
        'Funktion liest ab, ob ein Ziel verrigelt ist oder nicht

        '...Abfragen ob Schnittstelle geöffnet ist
        If SchnittstellenManager_Öffnen(True) = False Then Return False

        '...Definitionen Schnittstellendaten
        Dim r, r2 As String
        r = String.Empty
        r2 = String.Empty

        'Lockstatus abrufen
        Dim bErfolg As Boolean
        bErfolg = SchnittstellenManager_sende_Daten(Chr(2) & "O81" & hEndzS, 5000)
        If bErfolg = True Then bErfolg = SchnittstellenManager_empfange_Daten(r, 3, _Timeout_ms)
        If bErfolg = True Then bErfolg = SchnittstellenManager_empfange_Daten(r2, 3, _Timeout_ms)
        ' The acknowledgement goes out even if the reads failed.
        bErfolg = SchnittstellenManager_sende_Daten(Chr(2) & Chr(6) & "08" & hEndzS, 5000)

        ' Val gives a Double compared with "2" numerically, e.g. r2 "xx02" gives True, while an
        ' empty r2 gives Val 0 and False.
        Return Val(Mid(r2, 3, 2)) = "2"

    End Function

    ''' <summary>
    ''' Only switching off sends T30 and then returns -1 whatever the reply; switching on returns 0
    ''' without sending.
    ''' </summary>
    Public Overrides Function ATR_Lock_An_Aus(ByVal Einschalten As Boolean) As Integer

        If Einschalten = False Then 'vermutlich einloggen

            If SchnittstellenManager_Öffnen(True) = False Then Return 0

            '...Definitionen Schnittstellendaten
            Dim r As String
            r = String.Empty

            'ATRLock abrufen
            Dim bErfolg As Boolean
            bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("T30"), 5000)
            If bErfolg = True Then bErfolg = SchnittstellenManager_empfange_Daten(r, 3, _Timeout_ms)

            Return -1

        Else
            'kein Einloggerkennung
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Loops until Lockstatus reports a lock, cancellation is requested or 45 s pass; timeOut holds
    ''' 1 while searching, 2 on lock and -2 on cancel, so callers get 0, -2 or 1 after a timeout.
    ''' </summary>
    Public Overrides Function auf_Prisma_einloggen() As Integer

        If SchnittstellenManager_Öffnen(True) = False Then Return 0

        '...Definitionen Schnittstellendaten
        Dim r As String
        r = String.Empty

        Dim timeOut As Integer = 1
        Dim ATR_Spitzenzahl As Integer

        Dim sw As New System.Diagnostics.Stopwatch
        sw.Start()
        Do

            'ATRLock abrufen
            If Lockstatus() Then
                timeOut = 2
            End If

            If timeOut = 2 Then
                Prismensuche_läuft_lokal = False
            Else

                Prismensuche_läuft_lokal = True

                ' Each unlocked pass waits before polling again.
                TastInk(1.0)

                Statusmeldung(eStatusmeldung.Prisma_suchen)

                'ATRLock einschalten (wird gedrückt)
                Dim bErfolg As Boolean
                ' Kt93 is sent once per call, with up to 45 s for its reply, then acknowledged.
                If ATR_Spitzenzahl = 0 Then
                    bErfolg = SchnittstellenManager_sende_Daten(Chr(2) & "Kt93" & hEndzS, 5000)
                    If bErfolg = True Then bErfolg = SchnittstellenManager_empfange_Daten(r, 3, 45000)
                    If bErfolg = True Then bErfolg = SchnittstellenManager_sende_Daten(Chr(2) & Chr(6) & "08" & hEndzS, 5000)
                    ATR_Spitzenzahl = 1
                    TastInk(3.0)
                End If

                'permanente Abfrage - ob das Display wieder umgeschaltet wurde
                Application.DoEvents()

            End If

            ' Prismensuche("cancel") sets this flag; T30 is sent and the loop ends with -2.
            If Prismensuche_abbrechen_lokal Then
                'ATRLock ausschalten
                Dim bErfolg As Boolean
                bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("T30"), 5000)
                timeOut = -2
                Exit Do
            End If

        Loop Until timeOut = 2 OrElse sw.ElapsedMilliseconds > 45000
        ' After the loop the search flag is cleared on every exit path.
        sw.Stop()

        Prismensuche_läuft_lokal = False

        'Auswertung Displayumschaltung aufgetreten!
        If timeOut = 2 Then
            ' A lock maps to 0, matching the success value callers test for.
            Return 0
        Else
            Return timeOut
        End If

    End Function

    ''' <summary>
    ''' Sends C51, reads an acknowledgement and then the value reply; digit 2 of a "Q" reply maps 0
    ''' to 1.0, 1 to 0.75, 2 to 0.5, 3 to 0.25 and other digits to 0.
    ''' </summary>
    Public Overrides Function Batteriestatus() As Double

        If SchnittstellenManager_Öffnen(True) = False Then Return 0

        '...Definitionen Schnittstellendaten
        Dim r, r2 As String
        r = String.Empty
        r2 = String.Empty

        Dim bErfolg As Boolean
        bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("C51"), 5000)
        TastInk(0.05)

        If bErfolg = True Then bErfolg = SchnittstellenManager_empfange_Daten(r, nEndzE, _Timeout_ms)
        TastInk(0.5)

        If bErfolg = True Then bErfolg = SchnittstellenManager_empfange_Daten(r2, nEndzE, _Timeout_ms)

        Dim wert As String

        ' A failed read leaves r2 empty, so the method falls through to 0.
        If Left(r2, 1) = "Q" Then

            wert = Mid(r2, 2, 1)

            If IsNumeric(wert) = True Then

                Select Case wert
                    Case "0"
                        Return 1.0#
                    Case "1"
                        Return 0.75
                    Case "2"
                        Return 0.5
                    Case "3"
                        Return 0.25
                    Case Else
                        Return 0.0#
                End Select

            End If

        End If

        Return 0.0#

    End Function

    ''' <summary>
    ''' Sends ZD51 or ZD50 and returns 0 only when the reply starts with ACK, "006", ETX, otherwise
    ''' -1.
    ''' </summary>
    Public Overrides Function Tracklight_An_Aus(ByVal Einschalten As Boolean) As Integer

        '...Abfragen ob Schnittstelle geöffnet ist
        If SchnittstellenManager_Öffnen(True) = False Then Return 0

        Dim bErfolg As Boolean
        '...Definitionen Schnittstellendaten
        If Einschalten = True Then
            bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("ZD51"), 5000)
        Else
            bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("ZD50"), 5000)
        End If
        TastInk(0.05)

        Dim rec As String = String.Empty

        If bErfolg = True Then
            bErfolg = SchnittstellenManager_empfange_Daten(rec, nEndzE, _Timeout_ms)
        End If

        If Left(rec, 5) = Chr(6) & "006" & Chr(3) Then
            Return 0
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Returns at once if tracking already runs; otherwise it locks if needed, starts the
    ''' background thread and waits up to 5 s for the first distance to appear.
    ''' </summary>
    Public Overrides Function Trackingmodus_einschalten() As Boolean

        If _Trackingmodus_aktiv = True Then Return True

        Trackingmodus_S_lokal = 0
        Trackingmodus_R_lokal = 0
        Trackingmodus_Z_lokal = 0

        'Prisma einloggen
        If Lockstatus() = False Then

            ' The dialog is shown only while locking is needed and closed on both outcomes.
            WarteDialogAnzeigen(Parameter.ParentForm, 1, "Trackingmodus", "Prisma suchen / einloggen...", True, False)

            If auf_Prisma_einloggen() <> 0 Then
                WarteDialogSchließen()
                Return False
            End If

            WarteDialogSchließen()

        End If

        _Trackingmodus_aktiv = True

        Dim trThread As Thread
        trThread = New Thread(AddressOf Trackingmodus)
        trThread.IsBackground = True
        _Trackingthread = trThread
        trThread.Start()

        Dim sw As New Stopwatch
        sw.Start()

        ' Start is detected by a non-zero distance, so a frame with distance exactly 0 counts as
        ' not started.
        Do While Trackingmodus_S_lokal = 0
            Application.DoEvents()
            Thread.Sleep(50)
            If sw.ElapsedMilliseconds > 5000 Then Exit Do
        Loop

        sw.Stop()

        Dim bGestartet As Boolean = Trackingmodus_S_lokal <> 0
        If bGestartet = False Then
            _Trackingmodus_aktiv = False
            ' Joining after clearing the flag lets the thread leave its loop and send its stop
            ' command before returning False.
            trThread.Join()
        End If

        Return bGestartet

    End Function

    ''' <summary>
    ''' Returns True both when tracking was not active and after stopping it.
    ''' </summary>
    Public Overrides Function Trackingmodus_ausschalten() As Boolean

        If _Trackingmodus_aktiv = False Then Return True

        _Trackingmodus_aktiv = False
        ' Waits for the tracking thread to end before the values are reset.
        If _Trackingthread IsNot Nothing Then _Trackingthread.Join()

        ' Reset after Join, so no late frame from the thread can overwrite these zeros.
        Trackingmodus_S_lokal = 0
        Trackingmodus_R_lokal = 0
        Trackingmodus_Z_lokal = 0

        Return True

    End Function

    ''' <summary>
    ''' Starts continuous measurement with C66 and, if acknowledged within 500 ms, reads and
    ''' acknowledges each frame while the flag stays True, parsing the same layout as an IR or laser
    ''' result; it always sends N078 on exit.
    ''' </summary>
    Private Sub Trackingmodus()

        Dim s, r, z As Double

        '...Definitionen Schnittstellendaten
        Dim rec As String = String.Empty

        Dim bErfolg As Boolean
        bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("C66"), 5000)
        If bErfolg = True Then bErfolg = SchnittstellenManager_empfange_Daten(rec, nEndzE, 500)

        If bErfolg = True AndAlso InStr(rec, Chr(6) & "006", CompareMethod.Binary) > 0 Then

            Dim rec_r As String

            Do While _Trackingmodus_aktiv = True

                rec_r = String.Empty

                Try

                    bErfolg = SchnittstellenManager_empfange_Daten(rec_r, nEndzE, 500)
                    ' Every pass is acknowledged, even when the read failed.
                    bErfolg = SchnittstellenManager_sende_Daten(Chr(6) & "006" & hEndzS, 500)

                    If Left(rec_r, 1) = "Q" AndAlso (Mid(rec_r, 12, 1) = "m" And Mid(rec_r, 30, 1) = "g") Then

                        s = Val(Mid(rec_r, 2, 10)) / 10000
                        z = Val(Mid(rec_r, 13, 8)) / 100000
                        r = Val(Mid(rec_r, 21, 9)) / 100000

                        ' Checked again so a frame parsed after switch-off does not overwrite the
                        ' reset values.
                        If _Trackingmodus_aktiv = True Then

                            Trackingmodus_S_lokal = s
                            Trackingmodus_R_lokal = r
                            Trackingmodus_Z_lokal = z

                        End If

                    End If

                Catch ex As Exception
                    ' Exceptions are swallowed so the loop continues; it breaks only when
                    ' debugging.
                    If Debugger.IsAttached = True Then Stop
                End Try

            Loop

        End If

        'Schnittstelle freigeben, indem Messung gestoppt wird.
        SchnittstellenManager_sende_Daten("N078" & hEndzS, _Timeout_ms)

    End Sub

    ''' <summary>
    ''' Always False, with no instrument query.
    ''' </summary>
    Public Overrides Function Tracklight_Status() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Same pattern as Tracklight_An_Aus with ZH01 or ZH00.
    ''' </summary>
    Public Overrides Function Laserpointer_An_Aus(ByVal Einschalten As Boolean) As Integer

        '...Abfragen ob Schnittstelle geöffnet ist
        If SchnittstellenManager_Öffnen(True) = False Then Return 0

        Dim bErfolg As Boolean
        '...Definitionen Schnittstellendaten
        If Einschalten = True Then
            bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("ZH01"), 5000)
        Else
            bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("ZH00"), 5000)
        End If
        TastInk(0.05)

        Dim rec As String = String.Empty

        If bErfolg = True Then bErfolg = SchnittstellenManager_empfange_Daten(rec, nEndzE, _Timeout_ms)

        If Left(rec, 5) = Chr(6) & "006" & Chr(3) Then
            Return 0
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Always False, with no instrument query.
    ''' </summary>
    Public Overrides Function Laserpointer_Status() As Boolean

        Return False

    End Function

    ''' <summary>
    ''' Sends ZP2; on a "Q" second reply Add gets characters 2-4, otherwise it stays empty and False
    ''' is returned.
    ''' </summary>
    Public Overrides Function Add_Lesen(ByRef Add As String) As Boolean

        Add = String.Empty

        '...Abfragen ob Schnittstelle geöffnet ist
        If SchnittstellenManager_Öffnen(True) = False Then Return False

        '...Definitionen Schnittstellendaten
        Dim r, r2 As String
        r = String.Empty
        r2 = String.Empty

        Dim bErfolg As Boolean
        bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("ZP2"), 5000)
        TastInk(0.05)

        If bErfolg = True Then bErfolg = SchnittstellenManager_empfange_Daten(r, nEndzE, _Timeout_ms)
        TastInk(0.05)

        If bErfolg = True Then bErfolg = SchnittstellenManager_empfange_Daten(r2, nEndzE, _Timeout_ms)

        If Left(r2, 1) = "Q" Then
            Add = Mid(r2, 2, 3)
            Return True
        Else
            Return False
        End If

    End Function

    Public Overrides Function Add_Schreiben(ByVal Add As String) As Boolean

        '...Abfragen ob Schnittstelle geöffnet ist
        If SchnittstellenManager_Öffnen(True) = False Then Return False

        '...Definitionen Schnittstellendaten
        Dim r As String
        ' Val then CInt rounds to an integer, e.g. "34.6" gives 35; only the last two digits of
        ' its magnitude are kept.
        Dim add_int As Integer = CInt(Val(Add))
        Dim add_str As String = LTrim(Str(Math.Abs(add_int)))
        ' Examples: "-34" becomes "ZP1-34", "7" becomes "ZP1+07", "123" becomes "ZP1+23".
        If add_str.Length > 2 Then
            add_str = Right(add_str, 2)
        Else
            If add_str.Length < 2 Then
                add_str = "0" & add_str
            End If
        End If
        If add_int < 0 Then
            add_str = "ZP1-" & add_str
        Else
            add_str = "ZP1+" & add_str
        End If
        r = String.Empty

        Dim bErfolg As Boolean
        bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl(add_str), 5000)
        TastInk(0.05)

        If bErfolg = True Then
            bErfolg = SchnittstellenManager_empfange_Daten(r, nEndzE, _Timeout_ms)
        End If

        ' True only for a reply starting with ACK, "006", ETX.
        If Left(r, 5) = Chr(6) & "006" & Chr(3) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Any mode other than "cancel" sends T31 and runs the lock search; "cancel" only sets the flag
    ''' that the running search loop polls, and returns 0.
    ''' </summary>
    Public Overrides Function Prismensuche(ByVal Modus As String) As Integer

        SchnittstellenManager_Öffnen(True)
        If Schnittstelle_wurde_geöffnet = False Then Return -1

        If Modus <> "cancel" Then

            'ATRLock einschalten (wird gedrückt)
            Dim bErfolg As Boolean
            ' Returns -1 if the port is not open or the command could not be sent, otherwise the
            ' result of auf_Prisma_einloggen.
            bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("T31"), 5000)
            If bErfolg = True Then
                'auf Prisma einloggen
                Return auf_Prisma_einloggen()
            Else
                Return -1
            End If

        Else
            Prismensuche_abbrechen_lokal = True
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Sends T20* and returns True in every case, including a closed port, without evaluating the
    ''' result.
    ''' </summary>
    Public Overrides Function Lage_wechseln(ByVal Lage_1_2 As Boolean) As Boolean

        SchnittstellenManager_Öffnen(True)
        If Schnittstelle_wurde_geöffnet = False Then Return True

        Dim bErfolg As Boolean
        bErfolg = SchnittstellenManager_sende_Daten(SELVATRO.Generiere_Befehl("T20*"), 5000)
        Return True

    End Function

End Class
