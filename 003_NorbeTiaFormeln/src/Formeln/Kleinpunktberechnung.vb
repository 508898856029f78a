Option Strict On

Imports System.Math
Imports NorbeTia.Formeln.Formeln
Namespace Formeln
''' <summary>
''' Handles small points along baseline PA–PE. Rechnen turns measured station/offset values (X, Y)
''' into coordinates, and Abstecken turns coordinates back. Init must run first; AM and EM come from
''' PAY/PAX and PEY/PEX.
''' </summary>
Public NotInheritable Class Kleinpunktberechnung
#Region "Felder"
   Public PAY As Double  'die Verschiebung der Punkte (PA) für die Berechnung
   Public PAX As Double  'die Verschiebung der Punkte (PA) für die Berechnung
   Public PEY As Double  'die Verschiebung der Punkte (PE) für die Berechnung
   Public PEX As Double  'die Verschiebung der Punkte (PE) für die Berechnung
   Public LinienmaßbeiseitlAnlegern As Boolean  'Bedingung für beiseitlAnlegern
#End Region

#Region "öffentliche Variablen"
   Public PA As Ortho  'der Anfangspunkt
   Public PE As Ortho  'der Endpunkt
   Public AM As Ortho  'AnfangsMaß
   Public EM As Ortho  'EndMaß
   'Die nachfolgenden Variablen werden benötigt wenn Bedingungen tatsächlich vorhanden sind.
   Public PAGrafisch As Ortho 'die Verschiebung des Punktes PA für die Grafik 
   Public PEGrafisch As Ortho 'die Verschiebung des Punktes PE für die Grafik
   Public EndmaßGer As New Polar  'Endmaß, das für die Geradenberechnung benötigt wird.
   Public StreckeGer As New Polar  'Strecke zwischen den Punkten A und E (Poll) (Geradengeschützt, Grafisch bis zur Linie, Kleinpunktbes. bis zu den Punkten) 
   Public StreckeGem As New Polar  'Strecke zwischen den Maßen AM und EM
   Public qMFaktor As Double 'Faktor beim Vergleich der Strecke (Geradengeschützt) und Strecke gemessen 
   Public e As Double 'Winkel zwischen Pol AE und Maß AM,EM
   Public aNeu As Double 'Verschiebung (Parälle zu AM,EM) Berechnung
   Public oNeu As Double 'Verschiebung (senkrecht zu AM,EM) Berechnung
   Public aAbsteckung As Double 'Abstecken
   Public oAbsteckung As Double 'Abstecken
   Public aAbsteckungOhneVerteilung As Double 'Abstecken
   Public oAbsteckungOhneverteilung As Double 'Abstecken

   Public Höhen As Boolean
   Public PD As Ortho  'Verschobene AM(GS)
   Public PO As Ortho  'Verschobene Punktliste(GS)
   Public YAB As Double 'vertikale Strecke
   Public Y As Double  'Absteckung der Linie
   Public X As Double  'Absteckung der Strecke
   Public Altpunkt As Ortho

   Public ListenBBSGem As Double  'die spätere BBS_gem Länge, wird aber als HilfsVariable verwendet 
   Public ListenBBSGer As Double  'die spätere BBS_ger Länge, wird aber als HilfsVariable verwendet 
#End Region

#Region "enum"
   Public Enum Sonderfälle As Byte
      Normal = 0
      KundePils = 1
   End Enum
#End Region

#Region "Initialisieren"

   ''' <summary>
   ''' Without Y distribution the helper runs first, but only its aAbsteckungOhneVerteilung and
   ''' oAbsteckungOhneverteilung results are kept. Every other field it writes is recomputed below.
   ''' </summary>
   Public Sub Init()
      If Not Rechenparameter.YVerteilung Then
         InitKeineVerteilungInOrdinaten()
      End If

      Dim Grafisch As Boolean
      Dim Sonderfall As Sonderfälle
      ' NaN marks a missing end measure unless a branch below sets it.
      EndmaßGer.Strecke = Double.NaN
      PAGrafisch = Nothing
      PEGrafisch = Nothing

      ' All Variables
      AM = New Ortho(PAY, PAX, Double.NaN)
      EM = New Ortho(PEY, PEX, Double.NaN)


      Dim Delta As Ortho
      ' Overall Delta
      Delta = PA.Delta(PE)

      ' EndMaß unter 0 dann umdrehen
      If ((Not EM.X = 0) And (Not AM.X = 0)) Then
         If (AM.X > EM.X) Then
            Delta = PE.Delta(PA)
         End If
      End If

      StreckeGer = New Polar(Delta)

      ' Grafisch
      ' EndMaß vorhanden Grafisch
      If ((Not AM.Y = 0) Or (Not EM.Y = 0)) Then
         Grafisch = True         ' Grafisch vorhanden
         ' EndMaß
         ' EndmaßOrt im Graphischen System
         EndmaßGer.Strecke = AM.X + Math.Sqrt(Math.Abs((StreckeGer.Strecke ^ 2) - ((EM.Y - AM.Y) ^ 2)))
         ' Kunde Pils Fall
         If (EM.X = 0) Then
            EM.X = EndmaßGer.Strecke
            Sonderfall = Sonderfälle.KundePils
         End If
         ' EndMaß bezüglich 0
      ElseIf (AM.Y = EM.Y) Then
         EndmaßGer = New Polar
         EndmaßGer.Strecke = AM.X + Delta.StreckeOert
      End If

      ' Rest Stop
      If StreckeGer.Strecke <= 0 Then
         Exit Sub
      End If

      Dim Grad As Ortho
      ' wenn vorhanden
      If Not (EM.X = 0) Then 'KundePils fall
         Grad = AM.Delta(EM)  'muss auf jeden fall Grad sein
         StreckeGem = New Polar(Grad)  'darf nicht GON sein
         StreckeGem.StrOertlich()
      Else
         StreckeGem = StreckeGer
         Grad = New Ortho()
      End If

      ' A zero measured length falls back to the computed one, which makes qMFaktor 1.
      If StreckeGem.Strecke = 0 Then StreckeGem = StreckeGer

      ' Vergleichs Strecke
      qMFaktor = StreckeGem.Strecke / StreckeGer.Strecke

      ' e Winkel korrektur
      e = StreckeGem.Richtung - StreckeGer.Richtung

      ' Verschiebung d. AM-EM wegen Prüfziffern. Berechnung neue x,y halbe vert. A-Anteil
      If (Grad.X = 0) Or (Grad.Y = 0) Then
         oNeu = Delta.Y / StreckeGem.Strecke
         aNeu = Delta.X / StreckeGem.Strecke
      Else
         oNeu = ((Grad.X * Delta.Y) - (Grad.Y * Delta.X)) / (StreckeGem.Strecke ^ 2)
         aNeu = ((Grad.Y * Delta.Y) + (Grad.X * Delta.X)) / (StreckeGem.Strecke ^ 2)
      End If

      ' Abstecken
      aAbsteckung = (aNeu) / ((aNeu ^ 2) + (oNeu ^ 2))
      oAbsteckung = (-oNeu) / ((aNeu ^ 2) + (oNeu ^ 2))

      ' gegebenenfalls EM.X = 0 setzen
      If (Sonderfall = Sonderfälle.KundePils) Then EM.X = 0

      ' Beiseitlanlegern Linien senkrecht vs. gemessene Strecke
      If (Grafisch AndAlso (LinienmaßbeiseitlAnlegern)) Then
         StreckeGem.Strecke = Math.Sqrt(Math.Abs((StreckeGem.Strecke ^ 2) - ((EM.Y - AM.Y) ^ 2)))
         StreckeGer.Strecke = Math.Sqrt(Math.Abs((StreckeGer.Strecke * StreckeGer.Strecke) - ((EM.Y - AM.Y) ^ 2)))
      End If

      ' Abstand der Bezugsstrecke vom Aufnahmepunkt
      ListenBBSGem = Math.Sqrt(Math.Abs((StreckeGem.Strecke ^ 2) - ((EM.Y - AM.Y) ^ 2)))
      ListenBBSGer = Math.Sqrt(Math.Abs((StreckeGer.Strecke * StreckeGer.Strecke) - ((EM.Y - AM.Y) ^ 2)))

      If ((Not AM.Y = 0) Or (Not EM.Y = 0)) Then
         RechneGrafisch("A")
         RechneGrafisch("E")
      End If
   End Sub

   ''' <summary>
   ''' Follows the same steps as Init, except that EM.X is forced to the computed end station, so
   ''' measured and computed lengths agree. Only the OhneVerteilung factors are kept.
   ''' </summary>
   Private Sub InitKeineVerteilungInOrdinaten()
      Dim Grafisch As Boolean
      Dim Sonderfall As Sonderfälle
      EndmaßGer.Strecke = Double.NaN
      PAGrafisch = Nothing
      PEGrafisch = Nothing

      ' All Variables
      AM = New Ortho(PAY, PAX, Double.NaN)
      EM = New Ortho(PEY, PEX, Double.NaN)


      Dim Delta As Ortho
      ' Overall Delta
      Delta = PA.Delta(PE)

      ' EndMaß unter 0 dann umdrehen
      If ((Not EM.X = 0) And (Not AM.X = 0)) Then
         If (AM.X > EM.X) Then
            Delta = PE.Delta(PA)
         End If
      End If

      StreckeGer = New Polar(Delta)

      ' Grafisch
      ' EndMaß vorhanden Grafisch
      If ((Not AM.Y = 0) Or (Not EM.Y = 0)) Then
         Grafisch = True         ' Grafisch vorhanden
         ' EndMaß
         ' EndmaßOrt im Graphischen System
         EndmaßGer.Strecke = AM.X + Math.Sqrt(Math.Abs((StreckeGer.Strecke ^ 2) - ((EM.Y - AM.Y) ^ 2)))
         ' Kunde Pils Fall
         If (EM.X = 0) Then
            EM.X = EndmaßGer.Strecke
            Sonderfall = Sonderfälle.KundePils
         End If
         ' EndMaß bezüglich 0
      ElseIf (AM.Y = EM.Y) Then
         EndmaßGer = New Polar
         EndmaßGer.Strecke = AM.X + Delta.StreckeOert
      End If

      ' Rest Stop
      If StreckeGer.Strecke <= 0 Then
         Exit Sub
      End If

      EM.X = EndmaßGer.Strecke

      Dim Grad As Ortho
      ' wenn vorhanden
      If Not (EM.X = 0) Then 'KundePils fall
         Grad = AM.Delta(EM)  'muss auf jeden fall Grad sein
         StreckeGem = New Polar(Grad)  'darf nicht GON sein
         StreckeGem.StrOertlich()
      Else
         StreckeGem = StreckeGer
         Grad = New Ortho()
      End If

      If StreckeGem.Strecke = 0 Then StreckeGem = StreckeGer

      ' Vergleichs Strecke
      qMFaktor = StreckeGem.Strecke / StreckeGer.Strecke

      ' e Winkel korrektur
      e = StreckeGem.Richtung - StreckeGer.Richtung

      ' Verschiebung d. AM-EM wegen Prüfziffern. Berechnung neue x,y halbe vert. A-Anteil
      If (Grad.X = 0) Or (Grad.Y = 0) Then
         oNeu = Delta.Y / StreckeGem.Strecke
         aNeu = Delta.X / StreckeGem.Strecke
      Else
         oNeu = ((Grad.X * Delta.Y) - (Grad.Y * Delta.X)) / (StreckeGem.Strecke ^ 2)
         aNeu = ((Grad.Y * Delta.Y) + (Grad.X * Delta.X)) / (StreckeGem.Strecke ^ 2)
      End If

      ' Abstecken
      aAbsteckungOhneVerteilung = (aNeu) / ((aNeu ^ 2) + (oNeu ^ 2))
      oAbsteckungOhneverteilung = (-oNeu) / ((aNeu ^ 2) + (oNeu ^ 2))

      ' gegebenenfalls EM.X = 0 setzen
      If (Sonderfall = Sonderfälle.KundePils) Then EM.X = 0

      ' Beiseitlanlegern Linien senkrecht vs. gemessene Strecke
      If (Grafisch AndAlso (LinienmaßbeiseitlAnlegern)) Then
         StreckeGem.Strecke = Math.Sqrt(Math.Abs((StreckeGem.Strecke ^ 2) - ((EM.Y - AM.Y) ^ 2)))
         StreckeGer.Strecke = Math.Sqrt(Math.Abs((StreckeGer.Strecke * StreckeGer.Strecke) - ((EM.Y - AM.Y) ^ 2)))
      End If

      ' Abstand der Bezugsstrecke vom Aufnahmepunkt
      ListenBBSGem = Math.Sqrt(Math.Abs((StreckeGem.Strecke ^ 2) - ((EM.Y - AM.Y) ^ 2)))
      ListenBBSGer = Math.Sqrt(Math.Abs((StreckeGer.Strecke * StreckeGer.Strecke) - ((EM.Y - AM.Y) ^ 2)))

      If ((Not AM.Y = 0) Or (Not EM.Y = 0)) Then
         RechneGrafisch("A")
         RechneGrafisch("E")
      End If
   End Sub


#End Region

#Region "Rechnen"
   ' Raus werden Werte
   Public m_Werte As New Ortho
   ' rein werden X, Y
   Public Sub Rechnen()

      ' Start Point
      Dim PAO As New Ortho(Y, X, Double.NaN)
      Dim PPos As Ortho = AM.Delta(PAO)

      If Not Rechenparameter.YVerteilung Then
         ' multiplizieren mit Unteres System/ Oberes System(Y-Verteilung)
         PPos.Y = PPos.Y * qMFaktor
      End If

      m_Werte = New Ortho

      ' Abstecken
      m_Werte.Y = PA.Y + (oNeu * PPos.X) + (aNeu * PPos.Y)
      m_Werte.X = PA.X + (aNeu * PPos.X) - (oNeu * PPos.Y)
      ' The height is interpolated over station X − PAX along StreckeGem.Strecke, which Init may
      ' already have reduced to its along-line part.
      If Höhen Then m_Werte.Z = Geradenschnitt.InterpolHoehe(PA.Z, PE.Z, StreckeGem.Strecke, X - PAX)
   End Sub


   ''' <summary>
   ''' Maps the measuring-line point at offset 0 and station AM.X or EM.X to coordinates. A missing
   ''' EM.X uses the computed length instead.
   ''' </summary>
   Private Sub RechneGrafisch(WelcherPunkt As String)
      Dim dX As Double
      Dim PAO As Ortho
      Dim PPos As Ortho
      Select Case WelcherPunkt
         Case "A"
            PAO = New Ortho(0, AM.X, Double.NaN)
            PPos = AM.Delta(PAO)

            If Not Rechenparameter.YVerteilung Then
               ' multiplizieren mit Unteres System/ Oberes System(Y-Verteilung)
               PPos.Y = PPos.Y * qMFaktor
            End If
            PAGrafisch = New Ortho
            PAGrafisch.Y = PA.Y + (oNeu * PPos.X) + (aNeu * PPos.Y)
            PAGrafisch.X = PA.X + (aNeu * PPos.X) - (oNeu * PPos.Y)
         Case "E"
            dX = EM.X
            If dX = 0 Then dX = StreckeGer.Strecke

            PAO = New Ortho(0, dX, Double.NaN)
            PPos = AM.Delta(PAO)

            If Not Rechenparameter.YVerteilung Then
               ' multiplizieren mit Unteres System/ Oberes System(Y-Verteilung)
               PPos.Y = PPos.Y * qMFaktor
            End If
            PEGrafisch = New Ortho
            PEGrafisch.Y = PA.Y + (oNeu * PPos.X) + (aNeu * PPos.Y)
            PEGrafisch.X = PA.X + (aNeu * PPos.X) - (oNeu * PPos.Y)
      End Select
   End Sub
 
   ' Benötigt: PA, Physich Greko Y, X
   ' Kleinpunktabstecken
   Public Sub Abstecken()
      Dim PPos As Ortho
      Dim PP_0 As New Ortho

      If (PA Is Nothing) Then Exit Sub

      PPos = PA.Delta(Altpunkt)
      PP_0.Y = AM.Y + (oAbsteckung * PPos.X) + (aAbsteckung * PPos.Y)
      PP_0.X = AM.X + (aAbsteckung * PPos.X) - (oAbsteckung * PPos.Y)

      If Not Rechenparameter.YVerteilung Then
         PP_0.Y = AM.Y + (oAbsteckungOhneverteilung * PPos.X) + (aAbsteckungOhneVerteilung * PPos.Y)
      End If

      Y = PP_0.Y
      X = PP_0.X

      ' KreisAus3Punkten reads YAB as the signed offset of Altpunkt from the baseline.
      YAB = Y
   End Sub

#End Region
End Class
End Namespace
