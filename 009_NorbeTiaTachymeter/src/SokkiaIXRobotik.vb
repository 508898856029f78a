' Provides drivers for several total stations: a robotic Sokkia IX with an RC variant, the Sokkia
' SET A/B, C and F models built on a shared abstract base, and a Stonex R9. Each constructor
' chains to its base and then sets the model's type, number, display name, baud rate and
' capability flags. The IX driver overrides prism setup: it reads the instrument's current
' reflector mode, sends a new prism command only when the settings differ, and may then start a
' prism search. The SET base runs a measurement as a sequence: open the interface, optionally
' switch mode, send the trigger bytes, then parse a fixed-column reply. A shared flag tells the
' abort routine whether a measurement is in progress.
Imports NorbeTia.Basis
Imports System.Globalization

Public Class Sokkia_IX_Robotik
    Inherits Sokkia_DX

    ''' <summary>
    ''' Receive timeout for the replies to prism commands. Sends in this class use their own fixed
    ''' 5000 ms.
    ''' </summary>
    Private _Timeout_ms As Integer = 25000

    ''' <summary>
    ''' Subclasses shadow this shared name, so each constructor assigns its own model name to
    ''' Tachyname.
    ''' </summary>
    Public Shared Tachymetername As String = "Sokkia IX Robotik"

    Public Sub New()
        MyBase.New()

        Tachytyp = Tachymeter_Basis.eTachymetertypen.Sokkia_IX_Robotik
        Tachynummer = 405
        Tachyname = Tachymetername
        Baudrate = 9600

        unterstützt_Telemetrie_lokal = True
        unterstützt_Anfahren_lokal = True
        unterstützt_ATR_Automatik_lokal = True
        unterstützt_Auto_einloggen_lokal = True
        unterstützt_Laserpointer_lokal = True
        unterstützt_Powersearch_lokal = True
        unterstützt_Prisma_einloggen_lokal = True
        unterstützt_Tracklight_lokal = True
        unterstützt_Trackingmodus_lokal = True
        unterstützt_Libelle_lokal = True
        unterstützt_Batteriestatus_lokal = True
    End Sub

    Protected Overrides Sub Infrarotmessung_Prisma_einstellen()
        Dim eingestellte_Additionskonstante = String.Empty
        Dim eingestellter_Zusatzwert = String.Empty
        Dim Reflektormodus As String = String.Empty

        ' The call returns the reflector mode, and the later comparison reads the two strings
        ' passed in as the instrument's current additive constant and extra value.
        Reflektormodus = aktuell_eingestellter_Reflektormodus(eingestellte_Additionskonstante, eingestellter_Zusatzwert)

        Dim Prisma = MyBase.gewähltes_Prisma()

        Dim Additionskonstante_in_mm = "0"

        If Prisma IsNot Nothing AndAlso IsNumeric(Prisma.Additionskonstante) Then
            Try
                ' Converts metres to millimetres, e.g. "0.0175" gives "17.5". The value is
                ' parsed and written with a point as decimal separator, whatever the system
                ' settings. If parsing fails, the constant stays "0".
                Additionskonstante_in_mm = (Double.Parse(Prisma.Additionskonstante.Replace(",", "."), CultureInfo.InvariantCulture) * 1000.0).ToString(CultureInfo.InvariantCulture)
            Catch ex As Exception

            End Try
        End If

        ' A command is sent only if the mode is non-zero or the constant differs. The ".0" form
        ' also counts as equal, e.g. an instrument value "30.0" against a computed "30" sends
        ' nothing.
        If CDbl(Reflektormodus) <> 0.0 OrElse (eingestellte_Additionskonstante <> Additionskonstante_in_mm AndAlso eingestellte_Additionskonstante <> Additionskonstante_in_mm & ".0") Then

            Dim Antwort = String.Empty

            ' With no prism selected, "/C 0" is sent instead of a prism command.
            If Prisma Is Nothing Then
                ' Rundprisma einstellen
                If SchnittstellenManager_sende_Daten("/C 0" & ControlChars.NewLine, 5000) = True Then
                    SchnittstellenManager_empfange_Daten(Antwort, -1, _Timeout_ms)
                End If
            Else
                ' Prisma einstellen
                If CDbl(Reflektormodus) = 0.0 Then
                    Joystick_Geschwindigkeit_ändern(0.0, 0.0)
                End If
                If SchnittstellenManager_sende_Daten("*/PG 0," & Additionskonstante_in_mm & "," & ControlChars.NewLine, 5000) = True Then
                    SchnittstellenManager_empfange_Daten(Antwort, -1, _Timeout_ms)
                End If
            End If

        End If

        ' Runs whether or not a command was sent above, so an unlocked instrument is searched for
        ' on every call while automatic login is on.
        If automatisch_Einloggen AndAlso Lockstatus() = False Then
            Prismensuche("")
        End If

    End Sub

End Class

Public Class Sokkia_IX_Robotik_mit_RC
    Inherits Sokkia_IX_Robotik

    ''' <summary>
    ''' Only type and name change, so the Tachynummer 405, baud rate and capability flags come from
    ''' Sokkia_IX_Robotik.
    ''' </summary>
    Public Shared Shadows Tachymetername As String = "Sokkia IX Robotik m. RC"

    Public Sub New()
        MyBase.New()

        Tachytyp = Tachymeter_Basis.eTachymetertypen.Sokkia_IX_Robotik_mit_RC
        Tachyname = Tachymetername

    End Sub
End Class

Public Class Sokkia_Set_AB
    Inherits Sokkia_Set_ABCF

    Public Shared Shadows Tachymetername As String = "Sokkia SET A/B"

    Public Sub New()
        MyBase.New()

        Tachytyp = Tachymeter_Basis.eTachymetertypen.Sokkia_Set_AB
        Tachynummer = 401
        ' Turning to a target is switched off for this model. The inherited Anfahren does nothing
        ' in any case.
        unterstützt_Anfahren_lokal = False
        Tachyname = Tachymetername
        Baudrate = 1200

    End Sub

End Class

Public Class Sokkia_Set_C
    Inherits Sokkia_Set_ABCF

    Public Shared Shadows Tachymetername As String = "Sokkia SET C"

    Public Sub New()
        MyBase.New()

        Tachytyp = Tachymeter_Basis.eTachymetertypen.Sokkia_Set_C
        Tachynummer = 402
        unterstützt_Anfahren_lokal = False
        Tachyname = Tachymetername
        Baudrate = 1200

    End Sub

End Class

Public Class Sokkia_Set_F
    Inherits Sokkia_Set_ABCF

    Public Shared Shadows Tachymetername As String = "Sokkia SET F"

    Public Sub New()
        MyBase.New()

        Tachytyp = Tachymeter_Basis.eTachymetertypen.Sokkia_Set_F
        Tachynummer = 403
        unterstützt_Anfahren_lokal = False
        Tachyname = Tachymetername
        Baudrate = 1200

    End Sub

End Class

MustInherit Public Class Sokkia_Set_ABCF
    Inherits Tachymeter_Basis

    Private _Timeout_ms As Integer = 2500
    ''' <summary>
    ''' Set true while a trigger is outstanding and cleared in the Finally. Messung_abbrechen reads
    ''' it to decide whether to send the stop byte.
    ''' </summary>
    Private _Messung_aktiv As Boolean = False

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Does nothing: these models are not driven to a direction.
    ''' </summary>
    Public Overrides Sub Anfahren(dZenit As Double, dRichtung As Double, dStrecke As Double)

    End Sub

    Public Overrides Function Messen(Messmodus As Parameter.Messmodus, ByRef dRichtung As Double, ByRef dStrecke As Double, ByRef dZenit As Double) As Boolean
        Dim Antwort = String.Empty
        Dim erg_Messung = True

        If SchnittstellenManager_Öffnen(True) = False Then
            Return False
        End If

        Statusmeldung(eStatusmeldung.Messung_erfolgt)

        Antwort = ""

        ' For models 401 and 403, modes below IR_Standard_I fall back to the current mode, while
        ' model 402 keeps them.
        If Messmodus < Parameter.Messmodus.IR_Standard_I Then
            ' nicht möglich
            If Tachynummer = 401 OrElse Tachynummer = 403 Then
                Messmodus = Parameter.Messmodus.aktueller_Modus
            End If
        End If

        ' Mode switching relies on enum ordering and happens only on model 402 for modes above
        ' aktueller_Modus. The reply to "Xf" is read but not evaluated.
        If Messmodus > Parameter.Messmodus.aktueller_Modus AndAlso Tachynummer = 402 Then
            ' gewünschten Messmodus einstellen

            erg_Messung = SchnittstellenManager_sende_Daten("Xf" & ControlChars.NewLine, 5000) ' Messmodus abfragen
            erg_Messung = SchnittstellenManager_empfange_Daten(Antwort, -1, _Timeout_ms)

            Funktionen.TastInk(0.1)
            ' Each send and receive overwrites erg_Messung, so only the last step's result is
            ' kept. Infrared uses "Xa" then "/C 0", reflectorless uses "Xa" then "/C 2", and
            ' angle-only uses "Xg".
            If Messmodus = Parameter.Messmodus.IR_Standard_I Then
                erg_Messung = SchnittstellenManager_sende_Daten("Xa" & ControlChars.NewLine, 5000)
                erg_Messung = SchnittstellenManager_empfange_Daten(Antwort, -1, _Timeout_ms)
                erg_Messung = SchnittstellenManager_sende_Daten("/C 0" & ControlChars.NewLine, 5000)
                erg_Messung = SchnittstellenManager_empfange_Daten(Antwort, -1, _Timeout_ms)
            ElseIf Messmodus = Parameter.Messmodus.Winkel_W Then
                erg_Messung = SchnittstellenManager_sende_Daten("Xg" & ControlChars.NewLine, 5000)
                erg_Messung = SchnittstellenManager_empfange_Daten(Antwort, -1, _Timeout_ms)
            ElseIf Messmodus = Parameter.Messmodus.RL_Standard_R Then
                erg_Messung = SchnittstellenManager_sende_Daten("Xa" & ControlChars.NewLine, 5000)
                erg_Messung = SchnittstellenManager_empfange_Daten(Antwort, -1, _Timeout_ms)
                erg_Messung = SchnittstellenManager_sende_Daten("/C 2" & ControlChars.NewLine, 5000)
                erg_Messung = SchnittstellenManager_empfange_Daten(Antwort, -1, _Timeout_ms)
            End If
            Funktionen.TastInk(0.1)
        End If

        ' Angle-only mode sends a single zero byte, and any "E" in the reply fails the call.
        ' Example: digits "2345678" at the direction column give 234.5678, and Strecke is set to
        ' 0.
        If Messmodus = Parameter.Messmodus.Winkel_W Then
            erg_Messung = SchnittstellenManager_sende_Daten(Chr(0), 5000) ' Nullanzeige
            If erg_Messung = True Then
                erg_Messung = SchnittstellenManager_empfange_Daten(Antwort, 10, _Timeout_ms)
            End If
            ' Antwort: Zenit ab Stelle 9, Richtung ab Stelle 17
            If erg_Messung = True AndAlso String.IsNullOrEmpty(Antwort) = False AndAlso InStr(Antwort, "E") = 0 Then
                dStrecke = 0.0
                dRichtung = Val(Mid(Antwort, 17, 7)) / 10000
                dZenit = Val(Mid(Antwort, 9, 7)) / 10000
                Return True
            Else
                Return False
            End If
        End If

        Dim messbefehl = ""

        ' Model 403 gets the byte 17 once, the other models get it twice.
        If Tachynummer = 403 Then
            messbefehl = Chr(17)
        Else
            messbefehl = Chr(17) & Chr(17)
        End If

        Try
            _Messung_aktiv = True

            erg_Messung = SchnittstellenManager_sende_Daten(messbefehl & ControlChars.NewLine, 5000)

            ' If Messung_abbrechen cleared the flag after the send, the receive and the byte 18
            ' are skipped, and the method returns False.
            If _Messung_aktiv = True Then
                If erg_Messung = True Then
                    ' This receive waits a fixed 25000 ms instead of _Timeout_ms.
                    SchnittstellenManager_empfange_Daten(Antwort, 10, 25000)
                End If
            End If

            If _Messung_aktiv = True Then
                If erg_Messung = True Then
                    SchnittstellenManager_sende_Daten(Chr(18) & ControlChars.NewLine, 5000)
                End If
            End If

            If _Messung_aktiv = False Then
                Return False
            End If

        Catch ex As Exception
            Return False
        Finally
            ' Resetting here on every exit path means a later Messung_abbrechen sends nothing.
            _Messung_aktiv = False
        End Try

        If erg_Messung = True AndAlso String.IsNullOrEmpty(Antwort) = False AndAlso Antwort.Contains("E") = False Then
            ' Distance comes from the first 8 characters divided by 1000, e.g. "00012345" gives
            ' 12.345. Val stops at the first non-numeric character.
            dStrecke = Val(Mid(Antwort, 1, 8)) / 1000
            dRichtung = Val(Mid(Antwort, 17, 7)) / 10000
            dZenit = Val(Mid(Antwort, 9, 7)) / 10000
            Return True
        End If

        '
        ' Error  (Bsp.: ,3,E13,)
        '
        If String.IsNullOrEmpty(Antwort) = False AndAlso Antwort.Contains("E") = True Then
            Dim sFehlermeldung As String = String.Empty

            Try
                ' Only space-separated tokens that start with "E" are collected. A reply like
                ' ",3,E13," contains no space, so the whole reply is shown instead.
                If Antwort.Contains(" ") = True Then
                    Dim sAntwort = Antwort.Split(" "c)
                    For Each sName As String In sAntwort
                        If sName.StartsWith("E") Then
                            sFehlermeldung = sFehlermeldung & sName & Environment.NewLine
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try

            If String.IsNullOrEmpty(sFehlermeldung) Then
                sFehlermeldung = Antwort
            End If

            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Ermittlung der Messwerte!" & Environment.NewLine &
                                                       Environment.NewLine & sFehlermeldung, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)
        End If

        ' Also reached for an empty reply, with no message shown.
        Return False

    End Function

    Public Overrides Sub Messung_abbrechen()
        ' Acts only during a running measurement on an initialised connection. It sends the byte
        ' 18, waits for a reply, and clears the flag even if an exception is thrown.
        If _Messung_aktiv = True Then
            If SchnittstellenManager_Verbindung_wurde_initialisiert() = True Then
                Try
                    SchnittstellenManager_sende_Daten(Chr(18) & ControlChars.NewLine, 5000)
                    Dim Antwort As String = Nothing
                    SchnittstellenManager_empfange_Daten(Antwort, -1, _Timeout_ms)
                Catch ex As Exception

                Finally
                    _Messung_aktiv = False
                End Try
            End If
        End If
    End Sub

End Class

''' <summary>
''' Uses the inherited Alrinor_TPS_TS_kompatibel protocol and sets only this model's identity,
''' 115200 baud and two capability flags.
''' </summary>
Public Class Stonex_R9
    Inherits Alrinor_TPS_TS_kompatibel

    Public Shared Shadows Tachymetername As String = "Stonex R9"

    Public Sub New()
        MyBase.New()

        Tachytyp = Tachymeter_Basis.eTachymetertypen.Stonex_R9
        Tachynummer = 800
        unterstützt_Anfahren_lokal = True
        Tachyname = Tachymetername
        unterstützt_Telemetrie_lokal = True
        Baudrate = 115200

    End Sub

End Class
