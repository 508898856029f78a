' Drives an instrument of the Alrinor TPS1200 kind through a text protocol: each request is a line
' feed, a "%R1Q,<number>:<parameters>" body and CR LF, and each request is followed by reading one
' reply. Each method that talks to the instrument first calls SchnittstellenManager_Öffnen. It
' then pairs one send (5000 ms limit) with one receive (_Timeout_ms limit), and either turns the
' reply into a return code with Alrinor.RC_bilden or splits its comma fields. Messen sets the
' measuring program before it triggers the measurement, and it records prism and PPM data in
' Globale_Objekte. Only the laser pointer state is kept locally; the other status methods ask the
' instrument.
Imports NorbeTia.Tachymeter.Parameter
Imports NorbeTia.Tachymeter.Tachymeter_Basis

Public Class Alrinor_TPS_1200
    Inherits Alrinor_Basis

    ''' <summary>
    ''' Receive limit for every reply in this class, far longer than the 5000 ms used for sending.
    ''' </summary>
    Private _Timeout_ms As Integer = 25000
    ''' <summary>
    ''' Remembers the last requested laser pointer state, because Laserpointer_Status returns this
    ''' value instead of querying the instrument.
    ''' </summary>
    Private _Laserpointer_Status As Boolean

    ''' <summary>
    ''' Intensity levels whose underlying numbers 0 to 3 are sent as the parameter of request 1059.
    ''' </summary>
    Private Enum Tracklight_Stati
        OFF
        LOW
        MID
        HIGH
    End Enum

    ''' <summary>
    ''' Shared, so the name is available without an instance, and the constructor copies it into
    ''' Tachyname.
    ''' </summary>
    Public Shared Tachymetername As String = "Alrinor TPS1200/TS Serie"

    ''' <summary>
    ''' Sets the type, number, baud rate and display name, and enables local support for turning to
    ''' a point.
    ''' </summary>
    Public Sub New()
        Tachytyp = eTachymetertypen.Alrinor_TPS_1200_Serie
        Tachynummer = 607
        unterstützt_Anfahren_lokal = True
        Tachyname = Tachymetername
        Baudrate = 19200
    End Sub

    Public Overrides Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double)
        Dim sRC As String = ""
        Dim iRC As Integer
        Dim OK As Boolean = True
        ' Default zenith in radians (a quarter turn); it is kept whenever the current zenith
        ' cannot be read.
        Dim dZenitWinkel As Double = Math.PI / 2

        ' Without an open interface nothing is sent and the method returns silently.
        If Not SchnittstellenManager_Öffnen(True) Then Exit Sub

        Statusmeldung(eStatusmeldung.Punkt_anfahren)

        ' The value 100 is not converted like other zenith values; it makes the method read the
        ' current zenith from the instrument instead.
        If dZenit = 100 Then
            OK = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,2107:" & vbCrLf, 5000)
            If OK Then OK = SchnittstellenManager_empfange_Daten(sRC, 10, _Timeout_ms)
            If OK Then
                iRC = Alrinor.RC_bilden(sRC)
                ' On a nonzero code OK stays True, so the positioning request below still goes
                ' out, using the π/2 default.
                If iRC = 0 Then
                    Dim Felder() As String = sRC.Split(CChar(","))
                    ' The last comma field of the reply is taken as the zenith, already in
                    ' radians, so it is not converted.
                    dZenitWinkel = Val(Felder(Felder.Length - 1))
                End If
            End If
        Else
            dZenitWinkel = NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(dZenit)
        End If

        If OK Then
            ' Str formats with a period and puts a leading space before positive numbers, which
            ' LTrim removes; direction and zenith are sent in radians, followed by three fixed
            ' zero parameters.
            OK = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,9027:" & LTrim(Str(NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(dRichtung))) & "," & LTrim(Str(dZenitWinkel)) & ",0,0,0" & vbCrLf, 5000)
            If OK Then OK = SchnittstellenManager_empfange_Daten(sRC, 10, _Timeout_ms)
        End If

    End Sub

    Public Overrides Function Messen(ByVal Messmodus As Messmodus, ByRef dRichtung As Double, ByRef dStrecke As Double, ByRef dZenit As Double) As Boolean
        Dim OK As Boolean = False
        Dim sRC As String = ""
        Dim iRC As Integer
        ' Only the angle-only mode changes this to "1"; every other mode keeps "2", which means a
        ' distance is measured as well.
        Dim sIRTR_Messmodus As String = "2" '2: IR (8 Sekunden)
        Dim Fehlertext As String

        If Not SchnittstellenManager_Öffnen(True) Then Return False

        Dim RC As String = "0"
        Dim InfoRC As String = ""
        Dim OK_loc As Boolean = True

        'IR
        If Messmodus = Messmodus.IR_Standard_F OrElse Messmodus = Messmodus.IR_Standard_I Then
            ' Every mode not matched below keeps program "0", the same as the standard IR modes.
            RC = "0"
            If Messmodus = Messmodus.IR_Standard_I Then
                'IR mit Iscan (ATR) hat allgemeine Anzielhilfe An-Aus ein/aus zu schalten
                ATR_Anzielhilfe_An_Aus(ATR_automatisch_einschalten)
            End If
        ElseIf Messmodus = Messmodus.IR_Fast_G Then
            RC = "1"

            'WINKEL
        ElseIf Messmodus = Messmodus.Winkel_W Then
            sIRTR_Messmodus = "1" '1: Nur Winkel messen, do not measure any distance (0.5 sec)

            'RL
        ElseIf Messmodus = Messmodus.RL_Standard_R Then
            RC = "3"
        End If


        ' The measuring program (BAP_SetMeasPrg in the error text) is set only when a distance is
        ' measured, so angle-only measuring skips this exchange and OK_loc stays True.
        If sIRTR_Messmodus = "2" Then
            OK_loc = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,17019:" & RC & vbCrLf, 5000)
            If OK_loc Then OK_loc = SchnittstellenManager_empfange_Daten(InfoRC, 10, _Timeout_ms)
            If OK_loc Then
                iRC = Alrinor.RC_bilden(InfoRC)
            Else
                NorbeTia.Basis.Funktionen.Messagebox_mit_Standardbuttons_anzeigen("GEOCOM-Fehler!" & Environment.NewLine & Environment.NewLine & "BAP_SetMeasPrg", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button3)
                ' Marks the failed program setting; the measurement below is then skipped, because
                ' OK_loc is False.
                iRC = -1
            End If
        End If

        ' The prism data and PPM are recorded before the measurement is triggered, so they are
        ' stored even if the measurement reply later fails.
        If OK_loc Then
            'Messmodus speichern
            Select Case Messmodus
                Case Parameter.Messmodus.RL_Standard_R
                    ' Measuring without a reflector clears the recorded prism name and constant.
                    Globale_Objekte.Tachymeter_letzte_Messung_Prismenname = String.Empty
                    Globale_Objekte.Tachymeter_letzte_Messung_Prismenkonstante = 0
                Case Parameter.Messmodus.Winkel_W
                Case Else
                    ' When no prism is chosen, the values from the previous measurement stay in
                    ' Globale_Objekte.
                    Dim prisma As Parameter.Prisma_aus_XML = gewähltes_Prisma()
                    If Not prisma Is Nothing Then
                        Globale_Objekte.Tachymeter_letzte_Messung_Prismenname = prisma.Additionskonstante
                        Globale_Objekte.Tachymeter_letzte_Messung_Prismenkonstante = Convert.ToDouble(prisma.Bezeichnung.Replace(".", ","))
                    End If
            End Select

            Globale_Objekte.Tachymeter_letzte_Messung_PPM = PPM()
            Statusmeldung(eStatusmeldung.Messung_erfolgt)

            ' Angle-only measuring uses request 2003 instead of the distance-and-angle measurement
            ' named BAP_MeasDistanceAngle in the error text.
            If Messmodus = Messmodus.Winkel_W Then
                OK_loc = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,2003:1" & vbCrLf, 5000)
            Else
                OK_loc = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,17017:" & sIRTR_Messmodus & vbCrLf, 5000)
            End If

            If OK_loc Then OK_loc = SchnittstellenManager_empfange_Daten(sRC, 10, _Timeout_ms)
            If OK_loc Then
                ' Holds indexes 1 to 10; index 0 is never filled, because zähler is incremented
                ' before each store.
                Dim arrWerte(10) As Double
                Dim zähler, pos As Integer
                zähler = 0

                iRC = Alrinor.RC_bilden(sRC)
                If iRC = 0 Then
                    ' Values begin after the first comma that follows the colon. For example,
                    ' "%R1P,0,0:0,1.5,1.6,12.345" with a comma appended gives arrWerte(1)=1.5,
                    ' (2)=1.6 and (3)=12.345.
                    pos = InStr(sRC, ":")
                    If pos > 0 Then
                        ' The appended comma closes the last value, so it is stored like the
                        ' others.
                        sRC &= ","
                        pos = InStr(pos + 1, sRC, ",")
                        Do Until pos = 0
                            Dim pos_alt As Integer = pos
                            pos = InStr(pos + 1, sRC, ",")
                            ' Once no further comma is found, the loop ends, and no partial
                            ' segment is stored.
                            If pos > 0 Then
                                zähler += 1
                                arrWerte(zähler) = Val(Mid(sRC, pos_alt + 1, pos - pos_alt - 1))
                            End If
                        Loop
                    End If

                    ' The result is rounded to four decimals, for example a value of 1.0 gives
                    ' Int(636620.2724) / 10000 = 63.662 (radians to gon).
                    dRichtung = Int(arrWerte(1) * 636619.7724 + 0.5) / 10000
                    ' Same conversion as the direction, so the zenith is also in gon with four
                    ' decimals.
                    dZenit = Int(arrWerte(2) * 636619.7724 + 0.5) / 10000
                    If sIRTR_Messmodus = "0" OrElse sIRTR_Messmodus = "2" Then
                        ' The distance is rounded to three decimals, for example 12.34567 gives
                        ' Int(12346.17) / 1000 = 12.346.
                        dStrecke = Int(arrWerte(3) * 1000 + 0.5) / 1000
                    Else
                        ' Angle-only measuring reports a distance of zero.
                        dStrecke = 0
                    End If

                    ' OK becomes True only on this path, so every failure above returns False.
                    OK = True
                Else
                    ' If no text is known for the code, the generic GEOCOM text is shown, followed
                    ' by the numeric code.
                    Fehlertext = Alrinor.Text_zu_Fehlercode(iRC)
                    NorbeTia.Basis.Funktionen.Messagebox_mit_Standardbuttons_anzeigen( _
                     If(Fehlertext = "", "GEOCOM-Fehler!", Fehlertext) & _
                     Environment.NewLine & Environment.NewLine & "MW Übernahme: " & iRC, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button3)
                End If
            Else
                NorbeTia.Basis.Funktionen.Messagebox_mit_Standardbuttons_anzeigen("GEOCOM-Fehler!" & Environment.NewLine & Environment.NewLine & "BAP_MeasDistanceAngle", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button3)
            End If
        End If

        Return OK

    End Function

    ''' <summary>
    ''' ATR-Anzielhilfe ein- bzw. ausschalten
    ''' </summary>
    ''' <param name="Einschalten"></param>
    ''' <returns>
    ''' 0: alles ok 
    ''' -1: Fehler bei Verbindungsaufbau 
    ''' Andere: Fehler beim Senden des Befehls
    ''' </returns>
    ''' <remarks></remarks>
    Public Overrides Function ATR_Anzielhilfe_An_Aus(ByVal Einschalten As Boolean) As Integer
        SchnittstellenManager_Öffnen(True)
        ' Returns -1 when the interface could not be opened, and nothing is sent.
        If Not Schnittstelle_wurde_geöffnet Then Return -1

        Dim OK As Boolean
        Dim sRC As String = ""
        Dim RC As Integer
        OK = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,18005:" & If(Einschalten, "1", "0") & vbCrLf, 5000)
        If OK Then OK = SchnittstellenManager_empfange_Daten(sRC, 10, _Timeout_ms)

        ' RC starts at 0, so the result is just the code derived from the reply; a failed send or
        ' receive leaves sRC empty before it is passed on.
        RC += Alrinor.RC_bilden(sRC)

        Return RC
    End Function

    ''' <summary>
    ''' Liefert Wahr, wenn ATR-Anzielhilfe eingeschaltet ist. Andere Tachys geben 1 bzw 2 zurück. Bei TPS1200+ 0 oder 1. Die Abfrage, ob eine bestimmte Zahl ungleich 0 ist, funktioniert daher nicht. !!!
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ATR_Anzielhilfe_Status() As Boolean
        SchnittstellenManager_Öffnen(True)
        ' When the interface cannot be opened, the aiming aid is reported as on.
        If Not Schnittstelle_wurde_geöffnet Then Return True

        Dim OK As Boolean
        Dim sRC As String = ""
        OK = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,18006:" & vbCrLf, 5000)
        If OK Then OK = SchnittstellenManager_empfange_Daten(sRC, 10, _Timeout_ms)
        ' True only for a reply that contains reply code 0 followed by state 1; any other reply,
        ' including an empty one after a failed receive, gives False.
        If sRC.Trim.Contains(":0,1") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Laserpointer ein- bzw. ausschalten
    ''' </summary>
    ''' <param name="Einschalten"></param>
    ''' <returns>
    ''' 0: alles ok 
    ''' -1: Fehler bei Verbindungsaufbau 
    ''' Andere: Fehler beim Senden des Befehls
    ''' </returns>
    ''' <remarks></remarks>
    Public Overrides Function Laserpointer_An_Aus(ByVal Einschalten As Boolean) As Integer
        SchnittstellenManager_Öffnen(True)
        ' Returns -1 without changing the remembered state when the interface cannot be opened.
        If Not Schnittstelle_wurde_geöffnet Then Return -1

        Dim OK As Boolean
        Dim sRC As String = ""
        Dim RC As Integer
        OK = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,1004:" & If(Einschalten, "1", "0") & vbCrLf, 5000)
        If OK Then OK = SchnittstellenManager_empfange_Daten(sRC, 10, _Timeout_ms)

        RC += Alrinor.RC_bilden(sRC)
        ' The state is stored whatever code the instrument returned, so it reflects the request
        ' and not a confirmed state.
        _Laserpointer_Status = Einschalten
        Return RC
    End Function

    Public Overrides Function Laserpointer_Status() As Boolean
        Return _Laserpointer_Status
    End Function

    Public Overrides Function Tracklight_An_Aus(ByVal Einschalten As Boolean) As Integer
        SchnittstellenManager_Öffnen(True)
        If Not Schnittstelle_wurde_geöffnet Then Return -1

        Dim OK As Boolean
        Dim sRC As String = ""
        Dim RC As Integer

        If Einschalten Then
            ' The enum is concatenated as its number, so switching on sends intensity 2 (MID) and
            ' switching off sends 0 (OFF).
            OK = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,1059:" & Tracklight_Stati.MID & vbCrLf, 5000)
        Else
            OK = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,1059:" & Tracklight_Stati.OFF & vbCrLf, 5000)
        End If

        If OK Then OK = SchnittstellenManager_empfange_Daten(sRC, 10, _Timeout_ms)

        RC += Alrinor.RC_bilden(sRC)
        Return RC
    End Function

    Public Overrides Function Tracklight_Status() As Boolean
        SchnittstellenManager_Öffnen(True)
        If Not Schnittstelle_wurde_geöffnet Then Return False

        Dim OK As Boolean
        Dim sRC As String = ""
        OK = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,1058:" & vbCrLf, 5000)
        If OK Then OK = SchnittstellenManager_empfange_Daten(sRC, 10, _Timeout_ms)

        Try
            ' Only the last comma field is checked: a value starting with 0 means off, anything
            ' else means on. A reply without a comma makes LastIndexOf return -1, Substring then
            ' throws, and the result is False.
            If sRC.Substring(sRC.LastIndexOf(",")).StartsWith(",0") Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Overrides Function Neigungssensor_ermittle_Position(ByRef CrossIncline As Double, ByRef LengthIncline As Double) As Boolean
        SchnittstellenManager_Öffnen(True)
        If Not Schnittstelle_wurde_geöffnet Then Return False

        Dim OK As Boolean
        Dim sRC As String = ""
        ' The outputs are reset first, so any failure leaves both inclinations at zero.
        CrossIncline = 0.0
        LengthIncline = 0.0

        OK = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,2003:0" & vbCrLf, 5000)
        If OK Then OK = SchnittstellenManager_empfange_Daten(sRC, 10, _Timeout_ms)

        If OK Then
            ' Felder(2) is "0:0" only when both reply codes are 0. Fields 7 and 8 hold cross and
            ' length incline in radians, so at least nine fields are required.
            Dim Felder() As String = sRC.Split(CChar(","))

            ' At least nine fields are needed, because fields 7 and 8 are read.
            If Felder.Length > 8 Then
                If Felder(2) = "0:0" Then
                    ' Invariant culture parses the period decimal separator whatever the system
                    ' locale; the radian values are then converted with Bogenmaß_zu_Gradmaß.
                    CrossIncline = NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(Convert.ToDouble(Felder(7), System.Globalization.CultureInfo.InvariantCulture))
                    LengthIncline = NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(Convert.ToDouble(Felder(8), System.Globalization.CultureInfo.InvariantCulture))
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If

        ' Reached with OK False when the send or receive failed, with both outputs still zero.
        Return OK
    End Function

    Public Overrides Function Laserlot_Status() As Boolean
        SchnittstellenManager_Öffnen(True)
        If Not Schnittstelle_wurde_geöffnet Then Return False

        Dim OK As Boolean
        Dim sRC As String = ""
        OK = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,5042:" & vbCrLf, 5000)
        If OK Then OK = SchnittstellenManager_empfange_Daten(sRC, 10, _Timeout_ms)

        Try
            ' The status field (fourth comma field) is read; a reply with fewer fields throws, which
            ' reads as off.
            If sRC.Split(","c)(3).StartsWith("0") Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overrides Function Laserlot_An_Aus(ByVal Einschalten As Boolean) As Integer
        SchnittstellenManager_Öffnen(True)
        ' Returns -1 when the interface cannot be opened; otherwise the result is the code derived
        ' from the reply.
        If Not Schnittstelle_wurde_geöffnet Then Return -1

        Dim OK As Boolean
        Dim sRC As String = ""
        Dim RC As Integer
        OK = SchnittstellenManager_sende_Daten(vbLf & "%R1Q,5043:" & If(Einschalten, "1", "0") & vbCrLf, 5000)
        If OK Then OK = SchnittstellenManager_empfange_Daten(sRC, 10, _Timeout_ms)

        RC += Alrinor.RC_bilden(sRC)

        Return RC
    End Function

End Class
