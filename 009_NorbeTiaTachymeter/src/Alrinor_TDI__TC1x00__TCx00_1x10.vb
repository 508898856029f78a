Imports NorbeTia.Basis
Imports NorbeTia.Tachymeter.Parameter
Imports System.Windows.Forms
Imports System.IO.Ports
Imports NorbeTia.Tachymeter.Tachymeter_Basis

''' <summary>
''' Shared measuring for T/DI (601), TC1x00 (602) and TCx00/1x10 (603). Tachynummer, set by each
''' subclass constructor, selects the trigger command and the reply offsets.
''' </summary>
Public MustInherit Class Alrinor_TDI_TC1_TCX
    Inherits Tachymeter_Basis
    '' Allgemeine Alrinor-Kommunikationsdaten
    ''=======================================


    '' Standard Timeout für Messungen in ms
    ''---------------------------------------
    Dim _Timeout_ms As Integer = 25000

    ''' <summary>
    ''' These models cannot be turned remotely, so turning is a no-op.
    ''' </summary>
    Public Overrides Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double)
    End Sub

    Public Overrides Function Messen( _
     Messmodus As Messmodus, _
     ByRef dRichtung As Double, _
     ByRef dStrecke As Double, _
     ByRef dZenit As Double _
     ) As Boolean


        '' lokale Variablen
        '' ---------------------
        Dim Erfolg As Boolean = True

        '' Prüfungen
        '' ----------------------------------------------------------------
        '' Tachymeter_verbinden
        If Not SchnittstellenManager_Öffnen(True) Then Return False


        Dim Meldung As String = "", sSTX As String = ""
        Dim dHRS As Integer, dHz As Integer, dZ As Integer


        ' ALL drücken
        ' -------------------------------------
        If Tachynummer = 601 Then 'Alrinor TDI
            '" STX 0 + ENTFERNUNG + Hz + Zenit ETX
            If Spezielle_Einstellung(eSpezielle_Einstellung.Statusmeldungen_ausgeben) = "1" Then
                Funktionen.StatusMeldung("Bitte ALL-Taste drücken")
            Else
                Messagebox_mit_Standardbuttons_anzeigen("Bitte ALL-Taste drücken", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
            End If
        End If

        ' ggf. Messmodus anpassen
        ' -------------------------------------
        Select Case Messmodus
            ' The next Select groups the same modes, so this mapping does not change the offsets
            ' chosen. It only records that the T/DI cannot be switched to a mode.
            Case Messmodus.aktueller_Modus, Messmodus.IR_Fast_G, Messmodus.IR_Standard_F,
                Messmodus.IR_Standard_I, Messmodus.manuelle_Eingabe, Messmodus.RL_Standard_R
                If Tachynummer = 601 Then 'Alrinor TDI
                    '   "& STX 0 ETX" existiert nicht
                    Messmodus = Messmodus.aktueller_Modus
                End If
        End Select


        ' Tachymeter fern-auslösen
        ' ----------------------------------------------------------------
        Select Case Messmodus
            Case Messmodus.aktueller_Modus, Messmodus.IR_Fast_G, Messmodus.IR_Standard_F,
                Messmodus.IR_Standard_I, Messmodus.manuelle_Eingabe, Messmodus.RL_Standard_R
                If Tachynummer = 601 Then 'Alrinor TDI
                    '   "& STX 0 ETX" existiert nicht
                    sSTX = ""
                    dZ = 40     'Zenitdistanz
                    dHz = 24    'Horizontalrichtung
                    dHRS = 56   'Strecke
                ElseIf Tachynummer = 602 Then 'Alrinor TC1x00
                    '   "& STX 0 ETX" existiert nicht
                    sSTX = "u" 'bei alten Versionen Returncode 20 (ohne Speicheraktivierung)
                    dZ = 40     'Zenitdistanz
                    dHz = 24    'Horizontalrichtung
                    dHRS = 56   'Strecke
                Else ' 603
                    '   "&-Kommando mit Antwort "@EC EC = Error Code
                    sSTX = "GET/M/WI21/WI22/WI31"
                    dZ = 24     'Zenitdistanz
                    dHz = 8    'Horizontalrichtung
                    dHRS = 40   'Strecke
                End If
            ' In angle-only modes dHRS stays 0, which makes the distance 0 below. Horizontal
            ' direction starts at character 8 and zenith at 24 for every model here.
            Case Else
                If Tachynummer = 601 Then 'Alrinor TDI
                    sSTX = ""
                ElseIf Tachynummer = 602 Then 'Alrinor TC1x00
                    sSTX = "p" 'für Winkelmessung immer mit Speicheraktivierung
                Else ' 603
                    sSTX = "GET/M/WI21/WI22"
                End If
                dHRS = 0
                dHz = 8                '' HZ-Richtung
                dZ = 24                '' Zenitdistanz
        End Select

        ' starten
        '---------------------------------------
        If Tachynummer > 601 Then
            Erfolg = SchnittstellenManager_sende_Daten(sSTX & vbCrLf, 5000)
        End If

        ' Rückgabewert abwarten und verwerfen
        '---------------------------------------
        If Erfolg Then
            Erfolg = SchnittstellenManager_empfange_Daten(Meldung, 10, _Timeout_ms)
        End If

        '' Ergebnis abfragen
        '' -----------------------------------
        If Tachynummer < 603 Then
            If Erfolg Then
                Erfolg = SchnittstellenManager_sende_Daten("?" & vbCrLf, 5000)
            End If

        ElseIf Tachynummer = 603 Then
            If Erfolg Then
                Erfolg = SchnittstellenManager_sende_Daten("SET/160/0" & vbCrLf, 5000)
            End If
            If Erfolg Then
                Erfolg = SchnittstellenManager_empfange_Daten(sSTX, 10, _Timeout_ms)
            End If
        End If

        ' Any "@" in the reply marks an instrument error. The method then returns False and leaves
        ' the ByRef outputs untouched.
        If InStr(Meldung, "@") > 0 Then
            Beep()
            Erfolg = False ' Fehler
        End If

        '' falls ok, die Werte auslesen
        If Erfolg Then

            ''Strecke einfügen
            '' -----------------
            If dHRS > 0 Then
                ' HRS
                dStrecke = Val(Mid(Meldung, dHRS, 8)) / 1000
            Else
                dStrecke = 0
            End If


            ' Winkeleinbauen
            '---------------
            dRichtung = Val(Mid(Meldung, dHz, 8)) / 100000
            dZenit = Val(Mid(Meldung, dZ, 8)) / 100000
            Return True
        Else
            Return False
        End If

    End Function

End Class

''' <summary>
''' Alrinor-Klasse für Alrinor T/DI
''' </summary>
''' <remarks></remarks>
Public Class Alrinor_TDI
    Inherits Alrinor_TDI_TC1_TCX

    Public Shared Tachymetername As String = "Alrinor T/DI"
    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.Tachytyp = eTachymetertypen.Alrinor_TDI
        MyBase.Tachynummer = 601 ' GSI-Tachymeter für NorbeTia eintragen
        MyBase.unterstützt_Anfahren_lokal = False
        '' Daten nur zur Vollständigkeit eintragen
        MyBase.Tachyname = Tachymetername
        MyBase.Baudrate = 2400
        MyBase.Parität = Parity.Even
        MyBase.Datenbits = 7
        MyBase.Stopbits = StopBits.One

    End Sub
End Class

''' <summary>
''' Alrinor-Klasse für Alrinor TC1000, TC1100, TC1600, TC2000
''' </summary>
''' <remarks></remarks>
Public Class Alrinor_TC1x00
    Inherits Alrinor_TDI_TC1_TCX

    Public Shared Tachymetername As String = "Alrinor TC1x00"
    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.Tachytyp = eTachymetertypen.Alrinor_TC1x00
        MyBase.Tachynummer = 602 ' GSI-Tachymeter für NorbeTia eintragen
        MyBase.unterstützt_Anfahren_lokal = False
        '' Daten nur zur Vollständigkeit eintragen
        MyBase.Tachyname = Tachymetername
        MyBase.Baudrate = 2400
        MyBase.Parität = Parity.Even
        MyBase.Datenbits = 7
        MyBase.Stopbits = StopBits.One

    End Sub
End Class

''' <summary>
''' Alrinor-Klasse für Alrinor TCx00-Serie und TC1x10-Serie
''' </summary>
''' <remarks></remarks>
Public Class Alrinor_TCx00_1x10
    Inherits Alrinor_TDI_TC1_TCX

    Public Shared Tachymetername As String = "Alrinor TCx00/1x10"
    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.Tachytyp = eTachymetertypen.Alrinor_TCx00_1x10
        MyBase.Tachynummer = 603 ' GSI-Tachymeter für NorbeTia eintragen
        MyBase.unterstützt_Anfahren_lokal = False
        '' Daten nur zur Vollständigkeit eintragen
        MyBase.Tachyname = Tachymetername
        MyBase.Baudrate = 2400
        MyBase.Parität = Parity.Even
        MyBase.Datenbits = 7
        MyBase.Stopbits = StopBits.One

    End Sub
End Class
