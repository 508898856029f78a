' Drives the instrument through two kinds of request/reply lines. GSI-style commands (GET, SET,
' PASSWORD, POSIT) are used for pointing and measuring, and "%R1Q" requests for the tilt sensor
' and the laser plummet. Every public method first opens the interface manager and then runs
' send/receive pairs in a fixed order. In Anfahren and Messen, each pair is guarded by the Erfolg
' flag, so the first failed step skips all later ones. Replies are read as text. In Messen and
' Anfahren, an "@" in the reply marks an error, and values are cut out at fixed character
' positions. Alrinor_TPS_1100 only sets the type number, the remote pointing flag and the baud
' rate taken from a special setting.
Imports NorbeTia.Basis
Imports NorbeTia.Tachymeter.Parameter
Imports System.Windows.Forms
Imports NorbeTia.Tachymeter.Tachymeter_Basis

Public MustInherit Class Alrinor_TPS_1100_kompatibel
    Inherits Tachymeter_Basis

    '' Allgemeine Alrinor-Kommunikationsdaten
    ''=======================================

    '' Standard Timeout für Messungen in ms
    ''---------------------------------------
    Dim _Timeout_ms As Integer = 25000

    ''' <summary>
    ''' Winkel Anfahren und Komponentenmessung
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double)

        '' lokale Variablen
        Dim Erfolg As Boolean = True

        '' Prüfungen
        '' ----------------------------------------------------------------
        '' Tachymeter_verbinden
        If Not SchnittstellenManager_Öffnen(True) Then Exit Sub
        ' The status message is raised before the interface is used, so it appears even if a later
        ' step fails.
        Statusmeldung(eStatusmeldung.Punkt_anfahren)

        Dim Meldung As String = ""
        Dim Meldung2 As String = ""

        '' gefahrene Zenitdistanz nicht übernehmen,
        '' da diese nicht exakt stimmen kann
        '' ---------------------------------------------

        ' ggf. letzte Zenitdistanz ermitteln
        ' ---------------------------------------------
        If dZenit = 100 Then
            ' A zenith of exactly 100 means "keep the current zenith": it is read with GET//WI22
            ' and the pointing step reuses it.
            Erfolg = SchnittstellenManager_sende_Daten("GET//WI22" & vbCrLf, 5000)

            If Erfolg Then
                Erfolg = SchnittstellenManager_empfange_Daten(Meldung, 10, _Timeout_ms)
            End If
            ' If the send or receive failed, Erfolg is False and the PASSWORD and POSIT steps are
            ' skipped, whatever dZenit becomes here.
            If InStr(Meldung, "@") = 0 Then ''wenn OK
                If Left(Meldung, 1) = "*" Then
                    ' A reply starting with "*" carries 16-digit words, and the value is read from
                    ' position 9. Otherwise it is read as 8 characters from position 8. Both are
                    ' divided by 100000, so "+10000000" gives 100.
                    dZenit = Val(Mid(Meldung, 9, 16)) / 100000 ' TC kompatibel mit Seriennr < 102323
                Else
                    dZenit = Val(Mid(Meldung, 8, 8)) / 100000
                End If
            Else
                dZenit = 100
            End If
        End If


        '' Tachymeter Passwort übergeben
        ''----------------------------------------------------------------
        If Erfolg Then
            ' PASSWORD is sent and its reply read before POSIT, which only follows if this
            ' exchange succeeded.
            Erfolg = SchnittstellenManager_sende_Daten("PASSWORD" & vbCrLf, 5000)
        End If
        If Erfolg Then
            Erfolg = SchnittstellenManager_empfange_Daten(Meldung2, 10, _Timeout_ms)
        End If

        '' Tachymeter anfahren
        ''----------------------------------------------------------------

        If Erfolg Then
            ' Str always writes a dot as decimal separator and a leading space for positive
            ' numbers, which LTrim removes. Example: dRichtung 123.4567 and dZenit 100 give
            ' "POSIT/A/123.4567/100".
            Erfolg = SchnittstellenManager_sende_Daten("POSIT/A/" & LTrim(Str(dRichtung)) & "/" & LTrim(Str(dZenit)) & vbCrLf, 5000)
        End If
        If Erfolg Then
            Erfolg = SchnittstellenManager_empfange_Daten(Meldung2, 10, _Timeout_ms)
        End If
    End Sub

    Public Overrides Function Messen( _
        Messmodus As Messmodus, _
        ByRef dRichtung As Double, _
        ByRef dStrecke As Double, _
        ByRef dZenit As Double _
        ) As Boolean

        Dim StreckeStart As Integer
        Dim Erfolg As Boolean = True
        '' Prüfungen
        '' ----------------------------------------------------------------
        '' Tachymeter_verbinden
        If Not SchnittstellenManager_Öffnen(True) Then Return False
        Statusmeldung(eStatusmeldung.Messung_erfolgt)

        Dim Meldung As String = ""
        Dim Meldung2 As String = ""

        If Messmodus = Messmodus.IR_Standard_I OrElse Messmodus = Messmodus.RL_Standard_R Then
            If Messmodus = Messmodus.IR_Standard_I Then
                '' Einstellung der Standardprismenkonstante
                ''mit kleiner Reflektorfolie oder Dreifachprisma
                Erfolg = SchnittstellenManager_sende_Daten("SET/161/0" & vbCrLf, 5000)

                If Erfolg Then
                    Try
                        Dim wert As String = Spezielle_Einstellung(eSpezielle_Einstellung.GSI_StandardPrisma)
                        If wert IsNot Nothing AndAlso
                                IsNumeric(wert) AndAlso
                                CInt(wert) >= 0 Then
                            ' When the special setting holds a number of 0 or more, the reply to
                            ' SET/161 is read here. SET/130 is then sent with that number, and its
                            ' reply is read below. Without the setting, the reply read below is
                            ' the one to SET/161.
                            Erfolg = SchnittstellenManager_empfange_Daten(Meldung2, 10, _Timeout_ms)
                            '' zunächst mal Standard-Prisma auswählen
                            Erfolg = SchnittstellenManager_sende_Daten("SET/130/" & wert & vbCrLf, 5000)
                        End If
                    Catch ex As Exception
                        If Debugger.IsAttached Then Debugger.Break()
                    End Try
                End If
            Else
                '' Einstellung der Standardprismenkonstante
                ''mit kein Prisma
                Erfolg = SchnittstellenManager_sende_Daten("SET/161/7" & vbCrLf, 5000)

            End If

            If Erfolg Then
                Erfolg = SchnittstellenManager_empfange_Daten(Meldung2, 10, _Timeout_ms)
            End If

            ' For this one instrument type, the code waits one second after the settings before
            ' triggering.
            If Tachymetertyp = eTachymetertypen.GeoMax_Zoom_30_35 Then
                Threading.Thread.Sleep(1000)
            End If

            '' falls Strecke gesucht, dann diese auch messen
            Messmodus = Messmodus.IR_Standard_F

        End If

        Dim sSTX As String
        ' Relies on the enum order: modes below Winkel_W measure distance (WI31), while the others
        ' request only the horizontal and vertical angles.
        If Messmodus < Messmodus.Winkel_W Then
            sSTX = "GET/M/WI21/WI22/WI31" & vbCrLf
        Else
            sSTX = "GET//WI21/WI22" & vbCrLf
        End If

        ' Tachymeter fern-auslösen
        ' ----------------------------------------------------------------
        If Erfolg Then
            Erfolg = SchnittstellenManager_sende_Daten(sSTX, 5000)
        End If

        '------------------------------
        '' ERgebnis ausgeben
        '------------------------------
        If Erfolg Then
            Erfolg = SchnittstellenManager_empfange_Daten(Meldung, 10, _Timeout_ms)

        End If

        '------------------------------
        '' ggf. Zielpunktadresse anpassen
        '------------------------------
        If Erfolg Then
            ' Register 160 is set to 0 after each measurement. Its reply goes into Meldung2, so
            ' the measurement reply in Meldung stays intact.
            Erfolg = SchnittstellenManager_sende_Daten("SET/160/0" & vbCrLf, 5000)
            If Erfolg Then
                Erfolg = SchnittstellenManager_empfange_Daten(Meldung2, 10, _Timeout_ms)
            End If
        End If

        ' Any "@" in the measurement reply fails the call and shows the raw reply to the user.
        If InStr(Meldung, "@") > 0 Then
            Beep()
            Erfolg = False ' Fehler
            Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Ermittlung der Messwerte!" & Environment.NewLine &
                Environment.NewLine & Meldung, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)
        End If

        '' falls ok, die Werte analysieren/auslesen
        '' ------------------------------------------------
        If Erfolg Then
            Dim RichtungStart, ZenitStart, Feldlänge As Integer
            Dim devisor As Integer

            '' Ausgabe : 1. Buchstabe = Beobachtungszustand
            '' 1. Buchstabe = "*" -> ohne Dreh- und Redressierfehler gemessen
            '' 1. Buchstabe = "?" -> mit    Dreh- und Redressierfehler gemessen
            '' 2. Buchstabe = "N" oder " " -> kein Schrägdistanzmakro
            '' 2. Buchstabe = "M"          -> Schrägdistanzmakro aktiv

            If Left(Meldung, 1) = "*" Then
                '' Winkel und Distanz okay, kein Dreh- und Redressierfehler
                If Messmodus < Messmodus.Winkel_W Then
                    ' In the "*" format, each word is 24 characters apart. Hz is read from
                    ' position 8, V from 32 and distance from 56, each 17 characters including the
                    ' sign.
                    ZenitStart = 32
                    RichtungStart = 8
                    StreckeStart = 56
                    devisor = 7
                Else
                    ZenitStart = 32
                    RichtungStart = 8
                    StreckeStart = 0
                    devisor = 0
                End If
                ''HZ ->  ## = Vorlauf
                '' 1 + Z (16 DIG) +
                '' 1 + HZ (16 DIG)
                '' 1 + ZPA (16 DIG)
                '' 1 + ll  (03 DIG) + [CR/LF]
                Feldlänge = 17
            Else
                If Messmodus < Messmodus.Winkel_W Then
                    ' In the other format, words are 16 characters apart: Hz is read from 7, V
                    ' from 23 and distance from 39, each 9 characters.
                    RichtungStart = 7
                    ZenitStart = 23
                    StreckeStart = 23 + 16
                    devisor = 7
                Else
                    RichtungStart = 7
                    ZenitStart = 23
                    StreckeStart = 0
                    devisor = 0
                End If
                ''wenn NOK
                Feldlänge = 9
            End If


            '' Strecken- und Winkelmessung
            '' ----------------------------------
            If StreckeStart > 0 Then
                Dim RDNFaktor As Double
                ' The character just before the distance value selects the divisor. "6" means
                ' 10000, anything else means 1000. Example: "+00012345" gives 12.345, or 1.2345
                ' with "6".
                If Mid(Meldung, StreckeStart - 1, 1) = "6" Then
                    '' bei "Strecken in 10erMM" allgemein in einer Zeile zusammengefasst
                    RDNFaktor = 10000.0
                Else
                    RDNFaktor = 1000.0 ' nur für uns hier , da keine ":" als Trennzeichen verfügbar sind
                End If

                ''Strecke einfügen
                '' -----------------
                dStrecke = Val(Mid(Meldung, StreckeStart, Feldlänge)) / RDNFaktor

                ' A distance of zero or less fails the call. The angles below are still written to
                ' the ByRef arguments.
                If dStrecke <= 0 Then
                    Beep()
                    Erfolg = False ' Fehler
                    Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Ermittlung der Messwerte!" & Environment.NewLine &
                       Environment.NewLine & "Strecke <= 0", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)

                End If
            Else
                dStrecke = 0
            End If

            ' Winkeleinbauen
            '---------------
            dRichtung = Val(Mid(Meldung, RichtungStart, Feldlänge)) / 100000
            ' Angles are divided by 100000. Example: "+12345678" gives 123.45678.
            dZenit = Val(Mid(Meldung, ZenitStart, Feldlänge)) / 100000

        Else
            Return False
        End If
        Return Erfolg
    End Function

    ''' <summary>
    ''' The result of opening is ignored, and the method checks Schnittstelle_wurde_geöffnet
    ''' instead. Both inclines are reset to 0 first, so they stay 0 on every failure path.
    ''' </summary>
    Public Overrides Function Neigungssensor_ermittle_Position(ByRef CrossIncline As Double, ByRef LengthIncline As Double) As Boolean
        SchnittstellenManager_Öffnen(True)
        If Not Schnittstelle_wurde_geöffnet Then Return False

        Dim Meldung As String = ""
        CrossIncline = 0
        LengthIncline = 0

        Dim Erfolg As Boolean = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,2003:0" & vbCrLf, 5000)
        If Erfolg Then
            Erfolg = SchnittstellenManager_empfange_Daten(Meldung, 10, _Timeout_ms)
        End If
        If Erfolg Then
            Dim Felder() As String = Meldung.Split(",")
            ''%R1P,0,0:del_Index,def_Index,abr_Index,sen_Index,raw_Count,cal_Count,
            '' bat_1_Charge,bat_2_Charge,cliStat,cliMode,cliRng,liaH,liaV,lilLevel,bliLevel,
            '' klinoActive,klinoSinH,klinoSinV,klinoCosH,klinoCosV,klinoSinL,klinoCosL,
            '' klinoSinB,klinoCosB,temp_Sensor,mess_Offs,comp_Index
            If Felder.Length > 8 Then
                ' With the reply "%R1P,0,0:RC,...", field 2 is "0:RC", so "0:0" requires return
                ' code 0.
                If Felder(2) <> "0:0" Then
                    Return False
                End If
                ' Fields 7 and 8 are parsed with the invariant culture, because the reply uses a
                ' dot, and are converted from radians to degrees.
                CrossIncline = Bogenmaß_zu_Gradmaß(Convert.ToDouble(Felder(7), System.Globalization.CultureInfo.InvariantCulture))
                LengthIncline = Bogenmaß_zu_Gradmaß(Convert.ToDouble(Felder(8), System.Globalization.CultureInfo.InvariantCulture))
            Else
                Return False
            End If
        End If
        Return Erfolg
    End Function

    Public Overrides Function Laserlot_Status() As Boolean
        SchnittstellenManager_Öffnen(True)
        If Not Schnittstelle_wurde_geöffnet Then Return False

        Dim Meldung As String = ""

        ' Request 5042 reads the laser plummet state. A failed exchange leaves Meldung empty, and
        ' the field access below then ends in False.
        Dim Erfolg As Boolean = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,5042:" & vbCrLf, 5000)
        If Erfolg Then
            Erfolg = SchnittstellenManager_empfange_Daten(Meldung, 10, _Timeout_ms)
        End If

        '%R1P,0,0:<RC>,<bur_status_dia>,,,<aut_onoff>
        'RC = Return Code
        'bur_status_dia = Status: 0=Aus, 1=Ein
        'aut_onoff = Automatisches abschalten: 0=Aus, 1=Ein
        'Wir gehen davon aus dass von 0 verschiedene Werte wie 2,3 nichts grundlegend anderes bedeuten wie 1, also Ein
        Try
            ' Only the status field (fourth comma field) is checked: "0" means off and anything else
            ' means on. A reply with fewer fields throws, which returns False.
            If Meldung.Split(","c)(3).StartsWith("0") Then Return False Else Return True
        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Returns -1 when the interface is not open. Otherwise it returns the return code that
    ''' Alrinor.RC_bilden takes from the reply, so 0 means the switch succeeded.
    ''' </summary>
    Public Overrides Function Laserlot_An_Aus(ByVal Einschalten As Boolean) As Integer
        SchnittstellenManager_Öffnen(True)
        If Not Schnittstelle_wurde_geöffnet Then Return -1

        Dim Meldung As String = ""

        ' Request 5043 takes 1 to switch on and 0 to switch off.
        Dim Erfolg As Boolean = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,5043:" & If(Einschalten, "1", "0") & vbCrLf, 5000)
        If Erfolg Then
            Erfolg = SchnittstellenManager_empfange_Daten(Meldung, 10, _Timeout_ms)
        End If

        Return Alrinor.RC_bilden(Meldung)

    End Function

End Class

''' <summary>
'''  Klasse für Alrinor TPS1100-Serie
'''  arbeitet aktuell genauso wie Alrinor TPS xxxx Serie
''' </summary>
''' 
Public Class Alrinor_TPS_1100
    Inherits Alrinor_TPS_1100_kompatibel

    Public Shared Tachymetername As String = "Alrinor TPS1100 Serie"
    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.Tachytyp = eTachymetertypen.Alrinor_TPS_1100_Serie
        MyBase.Tachynummer = 604 ' GSI-Tachymeter für NorbeTia eintragen
        ' This type allows pointing from this program (Anfahren), which the GSI-only types in this
        ' project do not.
        MyBase.unterstützt_Anfahren_lokal = True
        '' Daten nur zur Vollständigkeit eintragen
        MyBase.Tachyname = Tachymetername
        ' The baud rate comes from the special setting TPS1100_BR. CInt throws if that setting is
        ' not numeric, so the constructor then fails.
        MyBase.Baudrate = CInt(Spezielle_Einstellung(eSpezielle_Einstellung.TPS1100_BR))
    End Sub


End Class
