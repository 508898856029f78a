' Drives the instrument by turning each public operation into one call of
' t_Selvatro_GTS_GPT_mit_RC with an OptionMod code; that method sends ASCII telegrams ended by
' ETX, CR, LF and reads the replies at fixed character positions. Composite operations call the
' same method recursively. Reading information chains lock-on, status, prism offset and
' tracklight-off. Pointing chains lock-on, a measurement of the current angles, tracklight-on and
' the turn telegram. The Int16 result mixes codes: 1 is success in most branches, -1 is an
' acknowledged command, 0 is an unusable reply, -2 is a failed send or receive and -999 is an
' abort. Readings about the instrument are kept in Shared properties of the nested class, so all
' instances see the same values.
Imports NorbeTia.Basis.Funktionen

''' <summary>
''' Driver for the robotic total station over a serial link; every public operation goes through
''' t_Selvatro_GTS_GPT_mit_RC, where OptionMod selects the telegram sequence to run.
''' </summary>
Public Class Selvatro_GPT9000_mit_RC
    Inherits Tachymeter_Basis

    ''' <summary>
    ''' Shared display name, copied into Tachyname by the constructor.
    ''' </summary>
    Public Shared Tachymetername As String = "SELVATRO GPT m. RC-2"
    ''' <summary>
    ''' Shared state written by the parsing branches: hBatt and nAdd by the information read
    ''' (OptionMod 10), and nLage by every successful measurement (OptionMod 30).
    ''' </summary>
    Public Class SELVATRO_GTS_GPT_mit_RC 'Angaben des zuletzt eingeschalteten Tachymeters
        ''' <summary>
        ''' -1 means unknown; the information read resets it to -1 before each status query and only
        ''' stores a reply value from 0 to 3.
        ''' </summary>
        Public Shared Property hBatt As Int32 = -1     'Batteriekapazität 0..3
        Public Shared Property nAdd As Int32 = 0 'aktuelle AxisDeviation
        Public Shared Property nPPM As Int32 = 0   'aktueller Meßbeiwert für das Kompensieren des Einflusses der Luft
        Public Shared Property nLage As Int32 = 1      '1=Lage I, 2=Lage II
        Public Shared Property Tracklight As Boolean
    End Class


    ''' <summary>
    ''' Timeout in milliseconds passed to nearly every send and receive call of the telegram method.
    ''' </summary>
    Private _Timeout_ms As Integer = 5000
    ''' <summary>
    ''' Fixes the instrument identity (type, number 506, name), declares that local pointing and
    ''' telemetry are supported, and sets the serial link to 4800 baud.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MyBase.Tachytyp = eTachymetertypen.SELVATRO_GPT9000_mit_RC
        MyBase.Tachynummer = 506
        MyBase.unterstützt_Anfahren_lokal = True
        MyBase.unterstützt_Telemetrie_lokal = True
        MyBase.Tachyname = Tachymetername
        Me.Baudrate = 4800
    End Sub

    Public Overrides Function Add_Lesen(ByRef Add As String) As Boolean
        ' These locals exist only to fill the ByRef parameters of the telegram method; their
        ' values are not read afterwards.
        Dim hPara As String = String.Empty : Dim Strecke, Richtung, Zenit As Double : Dim Add_Lage As String = String.Empty, PPM As String = String.Empty
        ' Results land in the shared SELVATRO_GTS_GPT_mit_RC properties. The return value is always
        ' True.
        Me.t_Selvatro_GTS_GPT_mit_RC(0, 10, 0, hPara, 0, Strecke, Richtung, Zenit, Add_Lage, PPM)
        Return True
    End Function


    ''' <summary>
    ''' Add is handed over as hPara; OptionMod 91 parses it with Val and encodes sign plus two
    ''' digits. The telegram result is discarded, so True is returned even if the instrument does
    ''' not acknowledge.
    ''' </summary>
    Public Overrides Function Add_Schreiben(ByVal Add As String) As Boolean
        Dim Strecke, Richtung, Zenit As Double : Dim Add_Lage As String = String.Empty, PPM As String = String.Empty
        Me.t_Selvatro_GTS_GPT_mit_RC(0, 91, 0, Add, 0, Strecke, Richtung, Zenit, Add_Lage, PPM)
        Return True
    End Function

    ''' <summary>
    ''' True sends the OptionMod 111 telegram (to face II), False sends OptionMod 110. Branches 110
    ''' and 111 do not touch the string arguments, so their differing order between the two calls
    ''' has no effect.
    ''' </summary>
    Public Overrides Function Lage_wechseln(ByVal Lage_1_2 As Boolean) As Boolean
        Dim Strecke, Richtung, Zenit As Double
        Dim Add_Lage, PPM, hPara As String
        If Lage_1_2 Then '=nach Lage2
            Me.t_Selvatro_GTS_GPT_mit_RC(0, 111, 0, hPara, 0, Strecke, Richtung, Zenit, Add_Lage, PPM)
        Else
            Me.t_Selvatro_GTS_GPT_mit_RC(0, 110, 0, Add_Lage, 0, Strecke, Richtung, Zenit, PPM, hPara)
        End If
        Return True
    End Function

    ''' <summary>
    ''' 81 switches the tracklight on, 80 switches it off. The acknowledgement code of the telegram
    ''' method is not passed on; 0 is always returned.
    ''' </summary>
    Public Overrides Function Tracklight_An_Aus(ByVal Einschalten As Boolean) As Int32
        Dim Strecke, Richtung, Zenit As Double
        Dim Add_Lage, PPM, hPara As String

        If Einschalten Then
            Me.t_Selvatro_GTS_GPT_mit_RC(0, 81, 0, hPara, 0, Strecke, Richtung, Zenit, Add_Lage, PPM)
        Else
            Me.t_Selvatro_GTS_GPT_mit_RC(0, 80, 0, Add_Lage, 0, Strecke, Richtung, Zenit, PPM, hPara)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' The target angles and distance go into the Strecke, Richtung and Zenit slots. OptionMod 50
    ''' first measures the current angles and then sends only the angle differences, so dStrecke is
    ''' not used for turning.
    ''' </summary>
    Public Overrides Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double)
        Statusmeldung(eStatusmeldung.Punkt_anfahren)
        Me.t_Selvatro_GTS_GPT_mit_RC(50, 50, 0, String.Empty, 0, dStrecke, dRichtung, dZenit, String.Empty, String.Empty)
    End Sub

    ''' <summary>
    ''' Winkel_W selects the angle-only telegram (MesMod 3). Every other mode uses MesMod 4, which
    ''' first switches to reflectorless distance measurement. Only a fully parsed reply yields a
    ''' positive result, so True means the ByRef values hold fresh readings.
    ''' </summary>
    Public Overrides Function Messen(ByVal Messmodus As Parameter.Messmodus, ByRef dRichtung As Double, ByRef dStrecke As Double, ByRef dZenit As Double) As Boolean
        Dim MesMod, Ergebnis As Int16
        Statusmeldung(eStatusmeldung.Messung_erfolgt)
        Select Case Messmodus
            Case Parameter.Messmodus.Winkel_W : MesMod = 3
            Case Else : MesMod = 4
        End Select

        Ergebnis = Me.t_Selvatro_GTS_GPT_mit_RC(0, 30, MesMod, String.Empty, 0, dStrecke, dRichtung, dZenit, String.Empty, String.Empty)

        Return Ergebnis > 0
    End Function

    ''' <summary>
    ''' Central telegram dispatcher. OptionMod selects the sequence, MesMod refines OptionMod 30,
    ''' and hPara, Strecke, Richtung, Zenit carry inputs or parsed outputs depending on the branch.
    ''' An OptionMod without a branch, or a port that cannot be opened, returns 0.
    ''' </summary>
    Private Function t_Selvatro_GTS_GPT_mit_RC(ByVal Typ As Int16, ByVal OptionMod As Int16, ByVal MesMod As Int16, ByRef hPara As String, ByVal ComSN As Int16, ByRef Strecke As Double, ByRef Richtung As Double, ByRef Zenit As Double, ByRef Add As String, ByRef PPM As String) As Int16
        Dim hDerReale, hDerAdd As Double, hString, hAntwort, hEndung As String
        Dim hDistanzmeßmodus As String = "", fino As String
        Dim Ergebnis, Teilergebnis, hPara_Int, hi As Int16
        Dim ok, Punktmessung_ausgeführt, Meß_Abbruch As Boolean

        ' Abort code. Lock-on loss and the 40 s measurement timeout set it, and the composite
        ' branches stop their chains when they see it.
        Const ErrorCode = -999
        hAntwort = "" : fino = ""
        Punktmessung_ausgeführt = False
        ' Opened on every call, including each recursive step of the composite sequences.
        ok = SchnittstellenManager_Öffnen(True)    'COM-Schnittstelle öffnen
        Ergebnis = 0
        If ok Then
            ' ETX, CR, LF terminates every outgoing telegram.
            Dim Meldung_end As String = Chr(3) & Chr(13) & Chr(10)
            Dim Timeout As Int16 = 10
            ' Sequence: lock onto the prism, read the status for the battery value, then read the
            ' prism offset and switch the tracklight off. The offset is stored only when branch 90
            ' answers -1, its acknowledged code.
            If OptionMod = 10 Then 'INFO Read Information Data
                Ergebnis = t_Selvatro_GTS_GPT_mit_RC(505, 70, 0, hPara, ComSN, Strecke, Richtung, Zenit, Add, PPM)
                SELVATRO_GTS_GPT_mit_RC.hBatt = -1
                Ergebnis = t_Selvatro_GTS_GPT_mit_RC(505, 60, 0, hPara, ComSN, Strecke, Richtung, Zenit, Add, PPM)
                If Ergebnis = 1 Then
                    ' Example: status character "2" gives hBatt 2; "7" or a non-digit leaves hBatt
                    ' at -1.
                    hDerReale = Val(hPara) : If hDerReale > -1 AndAlso hDerReale < 4 Then SELVATRO_GTS_GPT_mit_RC.hBatt = hDerReale
                End If

                If Ergebnis <> ErrorCode Then
                    Ergebnis = t_Selvatro_GTS_GPT_mit_RC(505, 90, 0, hPara, ComSN, Strecke, Richtung, Zenit, Add, PPM)
                    ' Example: a reply starting "Q-30" yields hPara "-30" and nAdd -30; any
                    ' unacknowledged read sets nAdd to 0.
                    If Ergebnis = -1 Then SELVATRO_GTS_GPT_mit_RC.nAdd = Val(hPara) Else SELVATRO_GTS_GPT_mit_RC.nAdd = 0 'Addwert
                    If SELVATRO_GTS_GPT_mit_RC.nLage = 0 AndAlso Ergebnis <> ErrorCode Then Ergebnis = t_Selvatro_GTS_GPT_mit_RC(505, 30, 103, hPara, ComSN, Strecke, Richtung, Zenit, Add, PPM)
                    If Ergebnis <> ErrorCode Then Ergebnis = t_Selvatro_GTS_GPT_mit_RC(505, 80, 0, hPara, ComSN, Strecke, Richtung, Zenit, Add, PPM) 'Tracklight aus
                End If

            ElseIf OptionMod = 30 Then 'READ MEASURED VALUES

                If MesMod <> 3 Then 'Distanz- und Winkelmessung
                    ' Lock-on (OptionMod 70) returns 2 once the prism is locked. With automatic
                    ' login disabled, 2 is assumed so that measuring proceeds without searching.
                    If Tachymeter_Basis.automatisch_Einloggen Then Teilergebnis = t_Selvatro_GTS_GPT_mit_RC(505, 70, 0, hPara, ComSN, Strecke, Richtung, Zenit, Add, PPM) Else Teilergebnis = 2
                    If Teilergebnis <> ErrorCode Then
                        ' Reflectorless mode is set only when MesMod is 4 and the prism is locked.
                        ' The half-second pause gives the instrument time before its reply is
                        ' read.
                        If MesMod = 4 AndAlso Teilergebnis = 2 Then
                            ok = SchnittstellenManager_sende_Daten("ZB24030" & Meldung_end, _Timeout_ms) 'Reflektorlose Laser-Distanzmessung
                            hDistanzmeßmodus = "F1mm"
                            TastInk(0.5)
                            ok = SchnittstellenManager_empfange_Daten(hString, Timeout, _Timeout_ms)
                            If ok Then Ergebnis = 1 Else Ergebnis = -2
                        End If
                        If Teilergebnis = 2 Then
                            Teilergebnis = 1 : Meß_Abbruch = False
                            Dim stpStartzeit As Stopwatch = New Stopwatch()
                            stpStartzeit.Start()
                            ' Polls with C10066 until a data reply arrives. After an ACK "006" the
                            ' next reply is read. A "*" at its third character means the
                            ' instrument is still busy (beep and poll again), and a leading "Q"
                            ' ends the loop. Failed receives do not end the loop; only the 40 s
                            ' stopwatch does, by setting ErrorCode.
                            Do
                                ok = SchnittstellenManager_sende_Daten("C10066" & Meldung_end, _Timeout_ms)
                                ok = SchnittstellenManager_empfange_Daten(hAntwort, Timeout, _Timeout_ms)
                                If ok Then Ergebnis = 1 Else Ergebnis = -2
                                If Ergebnis > 0 AndAlso hAntwort.Contains(Chr(6) & "006") Then
                                    ok = SchnittstellenManager_empfange_Daten(hEndung, Timeout, 8) 'weitere 8 Zeichen abholen
                                    If ok Then Ergebnis = 1 Else Ergebnis = -2
                                    If Ergebnis > 0 Then
                                        If Mid(hEndung, 3, 1) = "*" Then Beep() Else If Mid(hEndung, 1, 1) = "Q" Then Meß_Abbruch = True
                                    End If
                                Else
                                    ok = SchnittstellenManager_empfange_Daten(hAntwort, Timeout, _Timeout_ms)
                                    If ok Then Ergebnis = 1 Else Ergebnis = -2
                                End If
                                If stpStartzeit.ElapsedMilliseconds > 40000 Then Ergebnis = ErrorCode
                            Loop Until Meß_Abbruch OrElse Ergebnis = ErrorCode
                            Strecke = 0 : Richtung = 0 : Zenit = 0
                            Teilergebnis = 0
                            ' The reply is accepted only if it starts with "Q" and has the unit
                            ' markers "m" at character 12 and "g" at character 30; otherwise the
                            ' outputs stay 0 and Teilergebnis 0.
                            If Left(hEndung, 1) = "Q" AndAlso Ergebnis <> ErrorCode AndAlso Mid(hEndung, 12, 1) = "m" AndAlso Mid(hEndung, 30, 1) = "g" Then
                                ' Fixed-point fields: characters 2-11 of "0000123456" give
                                ' 12.3456, characters 13-20 of "01234567" give 123.4567, and
                                ' characters 21-29 are divided by 100000.
                                Strecke = Val(Mid(hEndung, 2, 10)) / 10000
                                Richtung = Val(Mid(hEndung, 13, 8)) / 10000
                                Zenit = Val(Mid(hEndung, 21, 9)) / 100000
                                hPara_Int = Val(Mid(hEndung, 54, 1))
                                hDistanzmeßmodus = "?"
                                ' Character 54 encodes the distance mode: 2, 3 and 4 map to the
                                ' labels shown, and any other value leaves "?".
                                If hPara_Int = 2 Then hDistanzmeßmodus = "C10mm" Else If hPara_Int = 3 Then hDistanzmeßmodus = "F0.2mm" Else If hPara_Int = 4 Then hDistanzmeßmodus = "F1mm"

                                ' Character 56 is the face flag: "1" means face II, and anything
                                ' else is recorded as face I.
                                If Mid(hEndung, 56, 1) = "1" Then SELVATRO_GTS_GPT_mit_RC.nLage = 2 Else SELVATRO_GTS_GPT_mit_RC.nLage = 1
                                fino = Mid(hEndung, 44, 5)
                                Teilergebnis = 1
                            End If
                        Else
                            ' Not locked onto a prism, so no measurement is attempted and the call
                            ' reports failure.
                            Teilergebnis = 0
                        End If
                    End If
                    Punktmessung_ausgeführt = True
                ElseIf MesMod = 3 Then 'Winkel
                    If MesMod = 3 Then Teilergebnis = 1
                    ' Angle-only measurement. The C30064 telegram is followed by two receives, an
                    ' acknowledgement and then the data line, each preceded by a short pause.
                    ok = SchnittstellenManager_sende_Daten("C30064" & Meldung_end, _Timeout_ms) 'Winkelmessung
                    If ok Then Ergebnis = 1 Else Ergebnis = -2

                    TastInk(0.1)
                    If Ergebnis > 0 Then ok = SchnittstellenManager_empfange_Daten(hAntwort, Timeout, _Timeout_ms)
                    If ok Then Ergebnis = 1 Else Ergebnis = -2

                    TastInk(0.1)
                    If Ergebnis > 0 Then ok = SchnittstellenManager_empfange_Daten(hEndung, Timeout, _Timeout_ms)
                    If ok Then Ergebnis = 1 Else Ergebnis = -2

                    Strecke = 0 : Richtung = 0 : Zenit = 0
                    Teilergebnis = 0
                    ' The angle reply must start with "Q" and carry "g" at character 25. Zenith is
                    ' characters 2-9 divided by 100000, direction is characters 10-18 divided by
                    ' 10000, and character 28 is the face flag.
                    If Left(hEndung, 1) = "Q" AndAlso Ergebnis <> 0 AndAlso Mid(hEndung, 25, 1) = "g" Then
                        Zenit = Val(Mid(hEndung, 2, 8)) / 100000
                        Richtung = Val(Mid(hEndung, 10, 9)) / 10000
                        If Mid(hEndung, 28, 1) = "1" Then SELVATRO_GTS_GPT_mit_RC.nLage = 2 Else SELVATRO_GTS_GPT_mit_RC.nLage = 1
                        Teilergebnis = 1
                    End If
                    Punktmessung_ausgeführt = True
                End If
                ' Transport codes are replaced by the parse result, so callers see 1 for a reading
                ' and 0 otherwise; -999 survives only when lock-on aborted.
                Ergebnis = Teilergebnis

            ElseIf OptionMod = 50 Then 'Anfahren
                Ergebnis = t_Selvatro_GTS_GPT_mit_RC(505, 70, 0, hPara, ComSN, Strecke, Richtung, Zenit, Add, PPM)
                If Ergebnis <> ErrorCode Then
                    'aktuelle Richtung und Zenit messen
                    Ergebnis = Me.t_Selvatro_GTS_GPT_mit_RC(0, 30, MesMod, String.Empty, 0, 0, hDerReale, hDerAdd, String.Empty, String.Empty)
                    If Ergebnis > 0 Then
                        Dim WDHRichtung, WDHZenit As Double, HZ1, HZ2, hInt_str As String
                        Dim hPrüfsumme As Int16
                        ' Direction difference is target minus current, but zenith difference is
                        ' current minus target, so the two fields of the turn telegram use
                        ' opposite sign conventions.
                        WDHRichtung = Richtung - hDerReale : WDHZenit = hDerAdd - Zenit
                        ' Example: target direction 100.0, current 98.7654, difference 1.2346,
                        ' scaled and rounded to 12346, padded to "0012346", signed to "+0012346".
                        hInt_str = LTrim(Str(Int(Math.Abs(WDHRichtung) * 10000 + 0.5)))
                        If hInt_str.Length > 7 Then hInt_str = Left(hInt_str, 7) Else hInt_str = hInt_str.PadLeft(7, "0"c) 'fehlende führende 0 ergänzen
                        If WDHRichtung < 0 Then hInt_str = "-" & hInt_str Else hInt_str = "+" & hInt_str
                        HZ1 = hInt_str
                        hInt_str = LTrim(Str(Int(Math.Abs(WDHZenit) * 10000 + 0.5))) : If hInt_str.Length > 7 Then hInt_str = Left(hInt_str, 7) Else hInt_str = hInt_str.PadLeft(7, "0"c) 'fehlende führende 0 ergänzen
                        If WDHZenit < 0 Then hInt_str = "-" & hInt_str Else hInt_str = "+" & hInt_str
                        HZ2 = hInt_str

                        ' Telegram layout: "T10", zenith field, direction field, "g", then the
                        ' checksum.
                        hString = "T10" & HZ2 & HZ1 & "g"
                        hPrüfsumme = 0
                        ' The checksum is the XOR of the ASCII codes of all characters. Str(1000 +
                        ' sum) has a leading space, so Right(…, 3) yields three digits; a sum of
                        ' 65 gives "065".
                        For hi = 1 To hString.Length
                            hPrüfsumme = Asc(Mid(hString, hi, 1)) Xor hPrüfsumme
                        Next
                        hString = hString & Right(Str(1000 + hPrüfsumme), 3)

                        ' The tracklight is switched on before the turn telegram. Its
                        ' acknowledgement code (-1 or 0) is never ErrorCode, so the turn is always
                        ' sent.
                        Ergebnis = t_Selvatro_GTS_GPT_mit_RC(505, 81, 0, hPara, ComSN, Strecke, Richtung, Zenit, Add, PPM)
                        If Ergebnis <> ErrorCode Then
                            ok = SchnittstellenManager_sende_Daten(hString & Meldung_end, _Timeout_ms)
                            TastInk(0.05)
                            ok = SchnittstellenManager_empfange_Daten(hAntwort, Timeout, _Timeout_ms)
                            If ok Then Ergebnis = 1 Else Ergebnis = -2
                        End If
                    End If
                End If
            ElseIf OptionMod = 60 Then 'STATUS - Suchparameter lesen
                Dim s_Antwort As String = ""
                ' Two pauses and two receives: first the acknowledgement, then the data line whose
                ' second character after "Q" is returned in hPara.
                ok = SchnittstellenManager_sende_Daten("C51071" & Meldung_end, _Timeout_ms)
                If ok Then Ergebnis = 1 Else Ergebnis = -2
                TastInk(0.25)
                If Ergebnis > 0 Then ok = SchnittstellenManager_empfange_Daten(hAntwort, Timeout, _Timeout_ms)
                If ok Then Ergebnis = 1 Else Ergebnis = -2
                TastInk(0.5)
                If Ergebnis > 0 Then ok = SchnittstellenManager_empfange_Daten(s_Antwort, Timeout, _Timeout_ms)
                If ok Then Ergebnis = 1 Else Ergebnis = -2
                If Left(s_Antwort, 1) = "Q" Then hPara = Mid(s_Antwort, 2, 1) : Ergebnis = 1 Else Ergebnis = 0
            ElseIf OptionMod = 70 Then 'LOCK ON / Prisma suchen

                Dim WDH_Nummer As Int16 : Dim hEsc As String : Dim hZ As String : Dim stpStartzeit As Stopwatch

                WDH_Nummer = 0 : hZ = ""
                hEsc = ""

                stpStartzeit = New Stopwatch()
                stpStartzeit.Start()
                ' Each round queries the status with STX "O81", reads two replies and confirms
                ' with STX, ACK, "08". Characters 3-4 of the second reply are the lock status, and
                ' 2 means locked.
                Do
                    ok = SchnittstellenManager_sende_Daten(Chr(2) & "O81" & Meldung_end, _Timeout_ms) 'Status lesen
                    If ok Then Ergebnis = 1 Else Ergebnis = -2
                    If Ergebnis > 0 Then ok = SchnittstellenManager_empfange_Daten(hAntwort, 3, _Timeout_ms)
                    If ok Then Ergebnis = 1 Else Ergebnis = -2
                    If Ergebnis > 0 Then ok = SchnittstellenManager_empfange_Daten(hZ, 3, _Timeout_ms)
                    If ok Then Ergebnis = 1 Else Ergebnis = -2
                    If Ergebnis > 0 Then ok = SchnittstellenManager_sende_Daten(Chr(2) & Chr(6) & "08" & Meldung_end, _Timeout_ms)
                    If ok Then Ergebnis = 1 Else Ergebnis = -2

                    ' Parsed before the transport check, so after a failed receive this value
                    ' comes from the previous round's reply.
                    Teilergebnis = Val(Mid(hZ, 3, 2))
                    If Ergebnis > 0 Then
                        If Teilergebnis <> 2 Then
                            TastInk(1)
                            ' The search telegram Kt93 is sent only on the first unlocked round;
                            ' later rounds just poll every second. The 3 s pause after it lets the
                            ' search start.
                            If WDH_Nummer = 0 Then
                                Statusmeldung(eStatusmeldung.Prisma_suchen)
                                ok = SchnittstellenManager_sende_Daten(Chr(2) & "Kt93" & Meldung_end, _Timeout_ms) 'Suche einschalten
                                ok = SchnittstellenManager_empfange_Daten(hAntwort, 3, 45)
                                ok = SchnittstellenManager_sende_Daten(Chr(2) & Chr(6) & "08" & Meldung_end, _Timeout_ms)
                                If ok Then Ergebnis = 1 Else Ergebnis = -2
                                WDH_Nummer = 1
                                TastInk(3)
                            End If
                        End If
                    Else 'Verbindung unterbrochen
                        ' ESC marks a lost connection, which is the only case that returns
                        ' ErrorCode.
                        hEsc = Chr(27) 'Esc=Abbruch, wenn die Verbindung verloren geht
                    End If

                Loop Until Teilergebnis = 2 OrElse hEsc = Chr(27) OrElse stpStartzeit.ElapsedMilliseconds > 60000
                stpStartzeit.Stop()
                ' After the 60 s timeout the last status value is returned, for example 0, which
                ' callers treat as not locked.
                If hEsc = Chr(27) Then Ergebnis = ErrorCode Else Ergebnis = Teilergebnis 'nur bei Abbruch Error zurückgeben
            ElseIf OptionMod = 80 OrElse OptionMod = 81 Then 'Tracklight an (81) / aus (80)

                If OptionMod = 81 Then ok = SchnittstellenManager_sende_Daten("ZD51026" & Meldung_end, _Timeout_ms) Else ok = SchnittstellenManager_sende_Daten("ZD50027" & Meldung_end, _Timeout_ms)
                If ok Then Ergebnis = 1 Else Ergebnis = -2
                TastInk(0.1)
                If Ergebnis > 0 Then ok = SchnittstellenManager_empfange_Daten(hAntwort, Timeout, _Timeout_ms)
                If ok Then Ergebnis = 1 Else Ergebnis = -2
                ' Acknowledgement is ACK, "006", ETX; success here is -1 rather than 1.
                If Left(hAntwort, 5) = Chr(6) & "006" & Chr(3) Then Ergebnis = -1 Else Ergebnis = 0
            ElseIf OptionMod = 90 Then 'Prism-Offset lesen
                hEndung = ""
                ok = SchnittstellenManager_sende_Daten("ZP2056" & Meldung_end, _Timeout_ms)
                If ok Then Ergebnis = 1 Else Ergebnis = -2
                TastInk(0.1)
                If Ergebnis > 0 Then ok = SchnittstellenManager_empfange_Daten(hAntwort, Timeout, _Timeout_ms)
                If ok Then Ergebnis = 1 Else Ergebnis = -2
                TastInk(0.1)
                If Ergebnis > 0 Then ok = SchnittstellenManager_empfange_Daten(hEndung, Timeout, _Timeout_ms)
                If ok Then Ergebnis = 1 Else Ergebnis = -2

                ' A reply starting with "Q" carries the offset in the next three characters,
                ' returned in hPara with -1 as success code.
                If Left(hEndung, 1) = "Q" Then hPara = Mid(hEndung, 2, 3) : Ergebnis = -1 Else Ergebnis = 0
            ElseIf OptionMod = 91 Then 'Prism-Offset schreiben
                Dim hPrism_Offset, hPrüfsumme As Double, hTelegramm As String

                ' Encodes sign plus two digits of the absolute value. "-5" becomes "ZP1-05", and
                ' "123" keeps only its last two digits, becoming "ZP1+23". The XOR checksum is
                ' appended as in the pointing telegram.
                hPrism_Offset = Val(hPara)
                hTelegramm = LTrim(Str(Math.Abs(hPrism_Offset)))
                If hTelegramm.Length > 2 Then hTelegramm = Right(hTelegramm, 2) Else If hTelegramm.Length < 2 Then hTelegramm = "0" & hTelegramm
                If hPrism_Offset < 0 Then hTelegramm = "ZP1-" & hTelegramm Else hTelegramm = "ZP1+" & hTelegramm
                hPrüfsumme = 0
                For hi = 1 To hTelegramm.Length
                    hPrüfsumme = Asc(Mid(hTelegramm, hi, 1)) Xor hPrüfsumme
                Next
                hTelegramm = hTelegramm & Right(Str(1000 + hPrüfsumme), 3)
                ok = SchnittstellenManager_sende_Daten(hTelegramm & Meldung_end, _Timeout_ms)
                If ok Then Ergebnis = 1 Else Ergebnis = -2
                TastInk(0.1)
                If Ergebnis > 0 Then ok = SchnittstellenManager_empfange_Daten(hAntwort, Timeout, _Timeout_ms)
                If ok Then Ergebnis = 1 Else Ergebnis = -2

                ' Same ACK "006" ETX check as the tracklight branch, so -1 means the instrument
                ' accepted the offset.
                If Left(hAntwort, 5) = Chr(6) & "006" & Chr(3) Then Ergebnis = -1 Else Ergebnis = 0
            ElseIf OptionMod = 110 OrElse OptionMod = 111 Then 'Lage wechseln

                ' 111 sends T200102 and 110 sends T201103. The reply is read but its content is
                ' not checked, so 1 only means the transport worked.
                If OptionMod = 111 Then ok = SchnittstellenManager_sende_Daten("T200102" & Meldung_end, _Timeout_ms) Else ok = SchnittstellenManager_sende_Daten("T201103" & Meldung_end, _Timeout_ms)
                If ok Then Ergebnis = 1 Else Ergebnis = -2
                TastInk(0.1)
                If Ergebnis > 0 Then ok = SchnittstellenManager_empfange_Daten(hAntwort, Timeout, _Timeout_ms)
                If ok Then Ergebnis = 1 Else Ergebnis = -2
            End If
        End If
        ' With OptionMod 30 and 60 the result means parse success. With 80, 81, 90 and 91 it is -1
        ' for acknowledged. With 70 it is the lock status (2 for locked).
        Return Ergebnis
    End Function
End Class
