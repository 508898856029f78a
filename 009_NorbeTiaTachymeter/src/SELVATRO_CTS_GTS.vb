' Drives a family of total stations over a serial line using short ASCII commands. Each command
' ends in the three-digit XOR check of its preceding characters and is framed by ETX, mostly
' followed by CR LF. Three thin subclasses only set the model identity, the local-aiming flag and
' 1200 baud 7E1, then share Selvatro_CTS_GTS for aiming and measuring. SELVATRO_GPT9000
' reimplements both directly on Tachymeter_Basis. Measuring is a small state loop: one pass sends
' a trigger command and switches the mode to reading the display, and the next pass fetches,
' acknowledges and parses the record. Every exchange is a send followed by a receive through the
' inherited SchnittstellenManager methods, and most steps run only if the previous one succeeded.
Option Strict Off
Option Explicit On

Imports NorbeTia.Basis.Funktionen

' ========================================================================================
' Klasse : Selvatro_CTS_GTS
' --------
' Funktion: Implementierung der Tachymeter SELVATRO CTS, GTS, GPT9000
'           GRC-500 Protokoll
'
'           Covariant Übersicht der (kompatiblen) Tachymeter
'           CTS : TOP_CTS, CTS-3
'           GTS : GTS-250, 250R3
' Datum   : 12.01.2007
' Status  : OK
' --------
'
' ========================================================================================

Public Class SELVATRO_CTS

    Inherits Selvatro_CTS_GTS

    ''' <summary>
    ''' Shared display name, copied into Tachyname by the constructor; each model class declares its
    ''' own.
    ''' </summary>
    Public Shared Tachymetername As String = "SELVATRO CTS"

    ''' <summary>
    ''' Sets the identity the shared class branches on: Messen compares Tachynummer with
    ''' Num_SELVATRO_CTS to choose ETX-only framing and 3-character replies for this model.
    ''' </summary>
    Public Sub New()

        Me.Tachytyp = eTachymetertypen.SELVATRO_CTS
        Me.Tachynummer = Parameter.eTachymeterNummern.Num_SELVATRO_CTS
        ' False here and True for SELVATRO_GTS; Anfahren itself is inherited unchanged either way.
        unterstützt_Anfahren_lokal = False

        Tachyname = Tachymetername
        ' 1200 baud, even parity, 7 data bits, 1 stop bit, the same line settings as the other two
        ' Selvatro_CTS_GTS models.
        Baudrate = 1200
        Parität = IO.Ports.Parity.Even
        Datenbits = 7
        Stopbits = IO.Ports.StopBits.One

    End Sub

End Class

Public Class SELVATRO_GTS
    Inherits Selvatro_CTS_GTS

    Public Shared Tachymetername As String = "SELVATRO GTS"

    Public Sub New()

        ' Same line settings as SELVATRO_CTS, but Messen frames this model's commands with ETX CR
        ' LF and reads up to 10 reply characters.
        Me.Tachytyp = eTachymetertypen.SELVATRO_GTS
        Me.Tachynummer = Parameter.eTachymeterNummern.Num_SELVATRO_GTS
        unterstützt_Anfahren_lokal = True '! Softkey Menu "1R3"

        Tachyname = Tachymetername

        Baudrate = 1200
        Parität = IO.Ports.Parity.Even
        Datenbits = 7
        Stopbits = IO.Ports.StopBits.One

    End Sub

End Class

Public Class SELVATRO_GTS_3B

    Inherits Selvatro_CTS_GTS

    Public Shared Tachymetername As String = "SELVATRO GTS-3B"

    Public Sub New()
        ' Messen in the shared class performs one extra receive before and one after fetching the
        ' record when Tachymeternummer equals Num_SELVATRO_GTS_3B.
        Me.Tachytyp = eTachymetertypen.SELVATRO_GTS_3B
        Me.Tachynummer = Parameter.eTachymeterNummern.Num_SELVATRO_GTS_3B
        unterstützt_Anfahren_lokal = False

        Tachyname = Tachymetername

        Baudrate = 1200
        Parität = IO.Ports.Parity.Even
        Datenbits = 7
        Stopbits = IO.Ports.StopBits.One
    End Sub

End Class

''' <summary>
''' Shared protocol for the 1200-baud models; the subclasses only set identity and line settings
''' before these methods run.
''' </summary>
Public Class Selvatro_CTS_GTS
    Inherits Tachymeter_Basis

    ''' <summary>
    ''' Receive timeout of 25 s used for every reply; sends use a fixed 5000 ms instead.
    ''' </summary>
    Private _Timeout_ms As Integer = 25 * 1000
    ''' <summary>
    ''' Sends the target distance as one LS3 command, preceded by a probe exchange and followed by a
    ''' Z41 exchange; each exchange runs only if the previous one succeeded, and no result is
    ''' returned.
    ''' </summary>
    Public Overrides Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double)

        Dim strAnfahr As String
        Dim drLen As Double
        Dim strLen As String
        Dim strBCC As Integer
        Dim i As Integer
        Dim iCR As Integer

        Dim bErfolg As Boolean
        Dim strEmpfang As String = ""

        ' Gives up silently when the interface cannot be opened.
        If Not SchnittstellenManager_Öffnen(True) Then Exit Sub

        Statusmeldung(eStatusmeldung.Punkt_anfahren)

        ' ETX CR LF frames each command, and iCR limits each reply to 10 characters.
        Dim Trennzeichen As String = Chr(3) & Chr(13) & Chr(10)

        iCR = 10

        'BCC-Prüfzeichenüberprüfung
        strBCC = 0
        ' Distance is scaled by 10000 and truncated: 12.345 gives 123450. Str puts a blank before
        ' positive numbers, which LTrim removes.
        drLen = Int(dStrecke * 10000)
        strLen = LTrim(Str(drLen))

        ' A single digit, 9 minus the digit count, is placed before the digits: 123450 has 6
        ' digits, so the command is LS3+3123450mh.
        strAnfahr = "LS3+" & (9 - strLen.Length).ToString("0") & strLen & "mh"
        ' Block check: XOR of the ASCII codes of every command character, appended as three
        ' zero-padded decimal digits. The fixed probe follows the same rule: L (76) xor S (83) xor
        ' 3 (51) gives 44, hence LS3044.
        For i = 1 To strAnfahr.Length
            strBCC = Asc(Mid$(strAnfahr, i, 1)) Xor strBCC
        Next

        'BCC-Prüfzeichen
        strAnfahr &= Format(strBCC, "000")
        'CR -Abfrage
        bErfolg = SchnittstellenManager_sende_Daten("LS3044" + Trennzeichen, 5000)
        ' Each receive waits up to _Timeout_ms for at most iCR characters; the reply text in
        ' strEmpfang is not examined.
        If bErfolg Then bErfolg = SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)
        'Stecken IN
        If bErfolg Then bErfolg = SchnittstellenManager_sende_Daten(strAnfahr & Trennzeichen, 5000)
        If bErfolg Then bErfolg = SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)

        'Fernrohrlage einlesen
        If bErfolg Then bErfolg = SchnittstellenManager_sende_Daten("Z41095" + Trennzeichen, 5000)
        If bErfolg Then bErfolg = SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)

    End Sub

    ''' <summary>
    ''' Repeats until a record is read or the mode is unsupported. Trigger modes send a measuring
    ''' command and set Messmodus to aktueller_Modus, so the next pass fetches, acknowledges and
    ''' parses the displayed record. The three outputs are written only on that reading pass.
    ''' </summary>
    Public Overrides Function Messen(ByVal Messmodus As Parameter.Messmodus, ByRef dRichtung As Double, ByRef dStrecke As Double, ByRef dZenit As Double) As Boolean
        Dim strEmpfang As String
        Dim strEmpfSave As String
        Dim sTrennzeichen As String
        Dim iCR As Integer
        Dim bErfolg As Boolean

        'Tachymeterwerte einlesen. Senden für Neumeß-EINSTAND. 

        While True

            strEmpfang = ""
            strEmpfSave = ""

            ' The interface is reopened on every pass, and a failure to open returns False at
            ' once.
            If Not SchnittstellenManager_Öffnen(True) Then Return False

            Statusmeldung(eStatusmeldung.Messung_erfolgt)

            ' For the CTS, IR_Standard_F and IR_Fast_G are turned into a plain read of the current
            ' display, so no trigger is sent for them.
            If Tachynummer = Parameter.eTachymeterNummern.Num_SELVATRO_CTS Then
                ' "Selvatro CTS" im Modus RL m Laser.

                Select Case Messmodus
                    Case Parameter.Messmodus.IR_Standard_F, _
                    Parameter.Messmodus.IR_Fast_G
                        Messmodus = Parameter.Messmodus.aktueller_Modus
                End Select

                sTrennzeichen = Chr(3)
                iCR = 3
            Else
                sTrennzeichen = Chr(3) & Chr(13) & Chr(10)
                iCR = 10
            End If

            Select Case Messmodus

                Case Parameter.Messmodus.aktueller_Modus
                    'Modus nach Eingabe auf dem Display abrufen.
                    'CR-Abfrage um zu sehen, ob Tachye noch spricht
                    bErfolg = SchnittstellenManager_sende_Daten("C067" & sTrennzeichen, 5000)
                    If bErfolg Then SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)

                    ' The GTS-3B sends one more reply before the record, and this receive's result
                    ' replaces bErfolg.
                    If Tachymeternummer = Parameter.eTachymeterNummern.Num_SELVATRO_GTS_3B Then
                        bErfolg = SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)
                    End If

                    'Messdaten abholen
                    If bErfolg Then bErfolg = SchnittstellenManager_empfange_Daten(strEmpfSave, iCR, _Timeout_ms)
                    ' Acknowledges the record with ACK followed by 006, its XOR check, in the same
                    ' framing as every other command.
                    If bErfolg Then bErfolg = SchnittstellenManager_sende_Daten(Chr(6) & "006" & sTrennzeichen, 5000)

                    ' The GTS-3B answers the acknowledgement once more; that reply is drained
                    ' here.
                    If Tachymeternummer = Parameter.eTachymeterNummern.Num_SELVATRO_GTS_3B Then
                        If bErfolg Then bErfolg = SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)
                    End If

                    ' Reset before parsing so that a failed exchange or an unrecognised record
                    ' leaves zeros.
                    dStrecke = 0.0
                    dRichtung = 0.0
                    dZenit = 0.0
                    ' bErfolg is False when the record was not received or the ACK not sent.
                    If bErfolg = True Then

                        ' Fixed-column record: characters 2–10 divided by 1000 give the distance,
                        ' and 12–18 (zenith) and 20–26 (direction) are divided by 10000. For
                        ' example, 001234567 in columns 2–10 gives 1234.567.
                        If Left$(strEmpfSave, 1) = "?" Then
                            dStrecke = Val(Mid$(strEmpfSave, 2, 9)) / 1000.0
                            dRichtung = Val(Mid$(strEmpfSave, 20, 7)) / 10000.0
                            dZenit = Val(Mid$(strEmpfSave, 12, 7)) / 10000.0
                        ElseIf Left$(strEmpfSave, 1) = "<" Then
                            ' Angles-only record: zenith in characters 2–8, direction in 10–16,
                            ' and the distance stays 0.
                            dRichtung = Val(Mid$(strEmpfSave, 10, 7)) / 10000.0
                            dZenit = Val(Mid$(strEmpfSave, 2, 7)) / 10000.0
                        End If

                        ' True for any received record, even one whose first character matches
                        ' neither format.
                        Return True
                    Else
                        Return False
                    End If

                ' For the CTS only IR_Standard_I reaches this branch, since IR_Standard_F was
                ' remapped above. After Z34093 the mode switch makes the next pass read the
                ' result.
                Case Parameter.Messmodus.IR_Standard_F, _
                Parameter.Messmodus.IR_Standard_I


                    'Infrarot-Standardmessung mit Winkel und Strecke
                    bErfolg = SchnittstellenManager_sende_Daten("Z34093" & sTrennzeichen, 5000)
                    TastInk(0.1)
                    If bErfolg Then SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)

                    'Backward to Modus?
                    Messmodus = Parameter.Messmodus.aktueller_Modus

                Case Parameter.Messmodus.IR_Fast_G

                    'Infrarot-Standardmessung mit Winkel und Strecke
                    bErfolg = SchnittstellenManager_sende_Daten("Z32091" & sTrennzeichen, 5000)
                    TastInk(0.1)
                    If bErfolg Then SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)

                    'Backward to Modus?
                    Messmodus = Parameter.Messmodus.aktueller_Modus

                Case Parameter.Messmodus.Winkel_W

                    'Winkelmessung ohne Zielung
                    bErfolg = SchnittstellenManager_sende_Daten("Z10091" & sTrennzeichen, 5000)
                    TastInk(0.1)
                    If bErfolg Then SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)

                    'Backward to Modus?
                    Messmodus = Parameter.Messmodus.aktueller_Modus

                ' Modes without a branch, such as RL_Standard_R, leave the loop and return False.
                Case Else
                    Exit While

            End Select

        End While

        Return False

    End Function

End Class

''' <summary>
''' The GPT9000 does not derive from Selvatro_CTS_GTS. It uses the same command set but always
''' frames with ETX CR LF and runs at 9600 baud.
''' </summary>
Public Class SELVATRO_GPT9000
    Inherits Tachymeter_Basis

    ''' <summary>
    ''' Shared display name, copied into Tachyname by the constructor.
    ''' </summary>
    Public Shared Tachymetername As String = "SELVATRO GPT9000"

    Private Const sTrennzeichen As String = Chr(3) & Chr(13) & Chr(10)
    Private Const iCR As Integer = 10 'Anzahl der maximal einzulesenden Antwortzeichen

    ''' <summary>
    ''' Same 25 s receive timeout as Selvatro_CTS_GTS; sends use 5000 ms.
    ''' </summary>
    Private _Timeout_ms As Integer = 25000
    ''' <summary>
    ''' Only the baud rate is set here; parity, data bits and stop bits stay as Tachymeter_Basis
    ''' leaves them.
    ''' </summary>
    Sub New()
        Tachytyp = eTachymetertypen.SELVATRO_GPT9000
        Tachynummer = Parameter.eTachymeterNummern.Num_SELVATRO_GPT9000
        unterstützt_Anfahren_lokal = True '! Softkey Menu "1R3"

        Tachyname = Tachymetername

        Baudrate = 9600

    End Sub

    ''' <summary>
    ''' Aims the instrument with one TFA command built from zenith and direction, then waits for one
    ''' reply.
    ''' </summary>
    Public Overrides Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double)


        If Not SchnittstellenManager_Öffnen(True) Then Exit Sub

        Dim strEmpfang As String = ""

        Statusmeldung(eStatusmeldung.Punkt_anfahren)

        ' A zenith below 50 or above 150 is replaced by 100 before sending, so 0 or 180 both
        ' become 100.
        If dZenit < 50 OrElse dZenit > 150 Then
            dZenit = 100 'Topkon: Nach Punkt anfahren wird ein im Tachymeter angezeigter Zähler gleich 0. 
        End If

        ' Each angle is sent as exactly 7 digits in units of 1/10000. Adding 1.0E+8 gives Str a
        ' fixed width, and the right 7 characters are kept: zenith 100 gives 101000000 and so
        ' 1000000, and direction 12.5 gives 100125000 and so 0125000.
        Dim strAnfahr As String = "TFA+" & Right(Str(1.0E+008 + Int(dZenit * 10000)), 7) & "+" & Right(Str(1.0E+008 + Int(dRichtung * 10000)), 7) & "g"
        Dim strBCC As Integer = 0
        ' XOR of all character codes. Adding 10000 before Str and keeping 3 characters zero-pads
        ' the result, so 44 becomes 044.
        For i As Integer = 1 To strAnfahr.Length
            strBCC = Asc(Mid(strAnfahr, i, 1)) Xor strBCC
        Next
        'BCC-Prüfzeichen
        strAnfahr &= Right(Str(10000 + strBCC), 3)

        Dim bErfolg As Boolean = SchnittstellenManager_sende_Daten(strAnfahr & sTrennzeichen, 5000)
        If bErfolg Then bErfolg = SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)

    End Sub

    ''' <summary>
    ''' Same pass structure as the shared class, but a failed trigger send ends the loop with False.
    ''' IR_Standard_I and RL_Standard_R chain through IR_Standard_F: first ZB0040 or ZB1041, then
    ''' Z34093 on the next pass, then the read, so three passes in all.
    ''' </summary>
    Public Overrides Function Messen(ByVal Messmodus As Parameter.Messmodus, ByRef dRichtung As Double, ByRef dStrecke As Double, ByRef dZenit As Double) As Boolean

        ' Keeps its value between passes. When a trigger's receive fails, the aktueller_Modus pass
        ' that follows skips all of its I/O and returns False.
        Dim bErfolg As Boolean = True
        Dim strEmpfang As String
        Dim strEmpfSave As String
        Dim iGelesen As Integer
        Dim Messstatus As Integer

        ' Opened once here; unlike Selvatro_CTS_GTS, the passes below do not reopen it.
        If Not SchnittstellenManager_Öffnen(True) Then Return False

        While True

            iGelesen = 0
            Messstatus = 0
            strEmpfang = "" : strEmpfSave = ""

            Statusmeldung(eStatusmeldung.Messung_erfolgt)

            Select Case Messmodus

                Case Parameter.Messmodus.aktueller_Modus

                    'Zwischentest ob eine Infrarot Standmessung vorher war
                    If iGelesen = 1 Then
                        bErfolg = SchnittstellenManager_sende_Daten("AIM069" & sTrennzeichen, 5000)
                        If bErfolg Then bErfolg = SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)
                    End If

                    'Abfrage der vorgegebenen Kette auf dem Bildschirm, kann sein dass Protokoll und Listenmodi nicht stimmen. siehe Bedienungsanleitung
                    '20.20.05.5
                    If bErfolg Then bErfolg = SchnittstellenManager_sende_Daten("C067" & sTrennzeichen, 5000)
                    If bErfolg Then bErfolg = SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)

                    If bErfolg Then bErfolg = SchnittstellenManager_empfange_Daten(strEmpfSave, iCR, _Timeout_ms)
                    If bErfolg Then bErfolg = SchnittstellenManager_sende_Daten(Chr(6) & "006" & sTrennzeichen, 5000)

                    dStrecke = 0.0
                    dRichtung = 0.0
                    dZenit = 0.0
                    Messstatus = 0

                    ' As in Selvatro_CTS_GTS, "?" records carry distance and angles, while "<"
                    ' records carry angles only.
                    If Left$(strEmpfSave, 1) = "?" Then
                        dStrecke = Val(Mid$(strEmpfSave, 2, 9)) / 1000.0
                        dRichtung = Val(Mid$(strEmpfSave, 20, 7)) / 10000.0
                        dZenit = Val(Mid$(strEmpfSave, 12, 7)) / 10000.0

                        Messstatus = 1
                    ElseIf Left$(strEmpfSave, 1) = "<" Then
                        dRichtung = Val(Mid$(strEmpfSave, 10, 7)) / 10000.0
                        dZenit = Val(Mid$(strEmpfSave, 2, 7)) / 10000.0
                        Messstatus = 1
                    End If
                    ' Returns False when a send or receive failed. A received but unrecognised
                    ' record returns True and leaves all three values at 0.
                    Return bErfolg

                ' Triggers with Z34093. After reading the reply, the next pass reads the display;
                ' a failed send ends the loop with False.
                Case Parameter.Messmodus.IR_Standard_F
                    'Infrarot Standmessung mit Neigungsmessung
                    bErfolg = SchnittstellenManager_sende_Daten("Z34093" & sTrennzeichen, 5000)
                    If bErfolg Then
                        TastInk(0.1)
                        bErfolg = SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)

                        'Zurückstellen in den ursprünglichen Modus
                        Messmodus = Parameter.Messmodus.aktueller_Modus

                        iGelesen = 0
                    Else
                        Exit While
                    End If

                ' Same flow as IR_Standard_F, but with the Z32091 command.
                Case Parameter.Messmodus.IR_Fast_G 'Taste: Taste "GSI" und 1 drücken
                    'Winkel und Strecke messen aber weniger präzise
                    'Infrarot-Fastmessung mit Winkelnessung ala TR
                    bErfolg = SchnittstellenManager_sende_Daten("Z32091" & sTrennzeichen, 5000)
                    If bErfolg Then
                        TastInk(0.1)
                        bErfolg = SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)

                        'Zurückstellen in den ursprünglichen Modus
                        Messmodus = Parameter.Messmodus.aktueller_Modus

                        iGelesen = 0
                    Else
                        Exit While
                    End If

                ' Same flow again, but with Z10091.
                Case Parameter.Messmodus.Winkel_W
                    'Winkelmessung ohne Zielung
                    bErfolg = SchnittstellenManager_sende_Daten("Z10091" & sTrennzeichen, 5000)
                    If bErfolg Then
                        TastInk(0.1)
                        bErfolg = SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)

                        'Zurückstellen in den ursprünglichen Modus
                        Messmodus = Parameter.Messmodus.aktueller_Modus

                        iGelesen = 0
                    Else
                        Exit While
                    End If

                ' Sends ZB0040 and then continues with IR_Standard_F, so Z34093 follows before the
                ' record is read.
                Case Parameter.Messmodus.IR_Standard_I
                    'Infrarot-Standardmessung mit Winkel und Strecke
                    bErfolg = SchnittstellenManager_sende_Daten("ZB0040" & sTrennzeichen, 5000)
                    If bErfolg Then
                        TastInk(0.1)
                        bErfolg = SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)

                        'Zurückstellen in den ursprünglichen Modus
                        Messmodus = Parameter.Messmodus.IR_Standard_F 'Aus wMode := 3 wird wMode := 1 eingestellt,
                        iGelesen = 1
                    Else
                        Exit While
                    End If

                ' Same chain as IR_Standard_I, but starting with ZB1041.
                Case Parameter.Messmodus.RL_Standard_R
                    'Infrarot-Standardmessung mit Winkel und Strecke Reflektorlos
                    bErfolg = SchnittstellenManager_sende_Daten("ZB1041" & sTrennzeichen, 5000)
                    If bErfolg Then
                        TastInk(0.1)
                        bErfolg = SchnittstellenManager_empfange_Daten(strEmpfang, iCR, _Timeout_ms)

                        'Zurückstellen in den ursprünglichen Modus
                        Messmodus = Parameter.Messmodus.IR_Standard_F 'Aus wMode := 7 wird wMode := 1 eingestellt
                        iGelesen = 0
                    Else
                        Exit While
                    End If

                ' Unhandled modes leave the loop, after which the function returns False.
                Case Else
                    Exit While
            End Select

        End While

        Return False

    End Function

End Class
