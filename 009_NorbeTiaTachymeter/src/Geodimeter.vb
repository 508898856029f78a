' Drives a Geodimeter instrument through the base class's interface manager, exchanging plain-text
' commands ended by CRLF. Anfahren sends a target direction, then a distance, then a final WS
' command, and each step runs only if the previous send succeeded. Messen first primes distance
' modes with RGD polls and a TG command, then polls RGD until a reply parses. The reply is read as
' CRLF-separated lines of status, direction, zenith and distance. Sends wait up to 5000 ms, and
' receives wait up to _Timeout_ms.
Imports NorbeTia.Basis.Funktionen
Public Class Geodimeter
  Inherits Tachymeter_Basis
  Public Shared Tachymetername As String = "Geodimeter AUS"
  ''' <summary>
  ''' Receive timeout used by Messen; it is much longer than the 5000 ms that each send is given.
  ''' </summary>
  Private _Timeout_ms As Integer = 25000

  Public Sub New()
    Me.Tachytyp = eTachymetertypen.Geodimeter
    Me.Tachynummer = 103
    Me.unterstützt_Anfahren_lokal = True
    Me.Tachyname = Tachymetername
    Me.Baudrate = 9600
  End Sub 'New

  Public Overrides Sub Anfahren(ByVal dZenit As Double, _
                                ByVal dRichtung As Double, _
                                ByVal dStrecke As Double)
    Dim Statt_Ok As Boolean

    If Not SchnittstellenManager_Öffnen(True) Then
      Exit Sub
    End If
    Call Statusmeldung(eStatusmeldung.Punkt_anfahren)
    Call TastInk(0.1)
    ' Str puts a leading space before non-negative numbers, and LTrim removes it so the value
    ' directly follows "=".
    Statt_Ok = SchnittstellenManager_sende_Daten("WG,27=" + LTrim(Str(fnr(dRichtung))) + vbCrLf, 5000)
    If Statt_Ok Then
      Call TastInk(0.1)
      Statt_Ok = SchnittstellenManager_sende_Daten("WG,28=" + LTrim(Str(fns(dStrecke))) + vbCrLf, 5000)
    End If
    If Statt_Ok Then
      Call TastInk(0.1)
      Statt_Ok = SchnittstellenManager_sende_Daten("WS=PH05" & vbCrLf, 5000)
    End If

  End Sub 'Anfahren

  Public Overrides Function Messen(ByVal Messmodus As Parameter.Messmodus, _
                                    ByRef dRichtung As Double, _
                                    ByRef dStrecke As Double, _
                                    ByRef dZenit As Double) As Boolean
    Dim Fertig As Boolean
    Dim Abbruch As Boolean
    Dim Statt_Ok As Boolean
    Dim hText As String = ""
    Dim hStreckenmessung As Boolean
    Dim ink_anz As Double

    Messen = False
    If Not SchnittstellenManager_Öffnen(True) Then 'eingeben stimmt nicht
      Exit Function
    End If

    Call TastInk(0.2)
    Call Statusmeldung(eStatusmeldung.Messung_erfolgt)

    hStreckenmessung = False

    Select Case Messmodus

      Case Parameter.Messmodus.IR_Standard_F, Parameter.Messmodus.IR_Fast_G, Parameter.Messmodus.IR_Standard_I

        hStreckenmessung = True

        'Prüfung ob immer noch mit Reflektor gemessen werden soll
        'Dazu vormessen (RGD) bis Streckenmessung gültig wird(vormessen=0)
        Dim i As Integer = 0
        ' Runs at most twice: it repeats only while the reply starts with "0" and stops once i
        ' reaches 2.
        Do
          Statt_Ok = SchnittstellenManager_sende_Daten("RGD" & vbCrLf, 5000)
          If Statt_Ok Then Statt_Ok = SchnittstellenManager_empfange_Daten(hText, 62, _Timeout_ms)
          Call TastInk(0.1)
          i = i + 1
        Loop While (Left(hText, 1) = "0") AndAlso i <> 2
        'Echtmessung (TG = TrackingModus)
        Statt_Ok = SchnittstellenManager_sende_Daten("TG" & vbCrLf, 5000)
        hText = Space(80)
        If Statt_Ok Then Statt_Ok = SchnittstellenManager_empfange_Daten(hText, 62, _Timeout_ms)
        ' Argument for the TastInk call made when the status line is not "0"; in non-distance
        ' modes it stays 0.
        ink_anz = 1.0
        Call TastInk(4.0)

    End Select

    Do
      Statt_Ok = SchnittstellenManager_sende_Daten("RGD" & vbCrLf, 5000)
      hText = Space(80)
      If Statt_Ok Then Statt_Ok = SchnittstellenManager_empfange_Daten(hText, 62, _Timeout_ms)

      If Statt_Ok Then 'eingeben stimmt
        Dim hZ, hS As Integer
        Dim hZeile As Integer = 0
        hS = 1
        dStrecke = 0.0 : dRichtung = 0.0 : dZenit = 0.0
        Do
          hZ = InStr(hS, hText, vbCrLf)
          If hZ > 0 Then 'eingeben stimmt
            hZeile = hZeile + 1
            Dim hMid As String = Mid(hText, hS, hZ - hS)
            hS = hZ + 2
            ' A non-"0" status in a distance mode ends parsing before direction, zenith and
            ' distance are read, so dStrecke stays 0 and the check below forces another RGD poll.
            If hZeile = 1 AndAlso hMid <> "0" AndAlso hStreckenmessung <> False Then
              Call TastInk(ink_anz)
              Fertig = True 'neue Vormessung (nur bei Strecke!)
            ElseIf hZeile = 2 Then 'Richtungen
              ' Val reads only a period as the decimal separator, whatever the culture.
              dRichtung = Val(hMid)
            ElseIf hZeile = 3 Then 'Zenit 
              dZenit = Val(hMid)
            ElseIf hZeile = 4 Then 'Strecke
              If hStreckenmessung Then
                dStrecke = Val(hMid)
              End If
            End If
          Else
            ' No further CRLF means the reply is used up. Example:
            ' "0",CRLF,"123.456",CRLF,"98.765",CRLF,"45.321",CRLF gives direction 123.456, zenith
            ' 98.765 and distance 45.321.
            Fertig = True
          End If
        Loop While Fertig = False
      Else
        Abbruch = True 'Abbruch wegen Empfangsfehlers
      End If 'eingeben stimmt
      ' In distance modes a zero distance means the measurement did not complete, so the outer
      ' loop polls again; in other modes the distance is forced to 0 and one parsed reply ends the
      ' loop.
      If hStreckenmessung AndAlso Fertig Then
        If dStrecke = 0.0 Then   'Messung abgebrochen
          Fertig = False
        End If
      Else
        dStrecke = 0.0
      End If
    Loop Until Fertig Or Abbruch 'Abbruch wegen Empfangsfehlers

    If (Abbruch) Then 'Empfangsfehler
      dStrecke = 0.0 : dRichtung = 0.0 : dZenit = 0.0
      Exit Function
    End If

    Messen = True 'alles OK

  End Function 'Messen

End Class 'Geodimeter
