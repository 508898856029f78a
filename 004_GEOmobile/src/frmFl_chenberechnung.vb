''' <summary>
''' Area calculation (Flächenberechnung): the corner points are taken in order, by number or
''' from the map, and the area is computed with the Formeln area calculation from their
''' current positions. A new calculation is saved to the current measurement stack, one step per
''' corner; an opened calculation is saved over its old steps.
''' </summary>
Public Class frmFlächenberechnung
    Inherits MideVo_Controls.Form

    Private _Eckpunkte As New List(Of Punkt)
    Private _Berechnung_zum_Bearbeiten As Berechnung = Nothing
    Private _Default_LST As String = ""
    Private _Default_HST As String = ""
    Private _Infos_ausgeben As Boolean = True
    Private _Fläche As Double = Double.NaN

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        _Default_LST = Globale_Objekte.Parameter.LST
        _Default_HST = Globale_Objekte.Parameter.HST
    End Sub

    Private Sub frmFlächenberechnung_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.KeyPreview = True 'Taste SHIFT + ESC für Form schließen benötigt dies
        Call Funktionen.Skalieren(Me, 0, 0)
        Call Funktionen.Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
        Call Funktionen.TABLET_numerische_Tastatur_anzeigen()
        Liste_anzeigen()
        Me.DetailView1.SelectedItem = txtPNR
    End Sub

    Private Sub frmFlächenberechnung_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then e.Handled = True : Me.Close()
    End Sub

    ''' <summary>
    ''' Opens a saved calculation: its corner steps become the corner list. With Automatik the
    ''' area is computed at once and shown while Infos_Ausgeben is set; choosing the second button
    ''' switches the boxes off for the remaining calculations.
    ''' </summary>
    Public Sub Initialisiere_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung, ByVal Automatik As Boolean,
                                        ByVal Default_LST As String, ByVal Default_HST As String, ByRef Infos_Ausgeben As Boolean)
        _Berechnung_zum_Bearbeiten = Berechnung_zum_Bearbeiten
        _Default_LST = Default_LST
        _Default_HST = Default_HST
        _Infos_ausgeben = Infos_Ausgeben
        _Eckpunkte.Clear()
        For Each Schritt As Berechnungsschritt In Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)
            If Schritt.Typ <> Berechnungsschritt.Typdefinitionen_BS.Flächenberechnung Then Continue For
            Dim P As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1), -1)
            If P IsNot Nothing Then _Eckpunkte.Add(P)
        Next
        Liste_anzeigen()
        If Automatik Then
            Berechnen()
            If _Infos_ausgeben AndAlso Not Double.IsNaN(_Fläche) Then
                Dim i As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen("Flächenberechnung" & Environment.NewLine & Environment.NewLine & lbFläche.Value,
                                                                                 0, New String() {frmMesswerte_Editieren.msgtxt_Button_OK, frmMesswerte_Editieren.msgtxt_Button_OK_ohne_weitere_Abfragen}, -1)
                If i <> 0 Then _Infos_ausgeben = False
            End If
            Infos_Ausgeben = _Infos_ausgeben
        End If
    End Sub

    ''' <summary>
    ''' Shows the corners in the map's computation zoom; with Fläche_schließen the last corner is
    ''' joined back to the first.
    ''' </summary>
    Public Sub Berechnungszoom_initialisieren(ByVal Fläche_schließen As Boolean)
        Dim PNR As New List(Of String)
        For Each P As Punkt In _Eckpunkte
            PNR.Add(P.Punktnummer)
        Next
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        myfrmPunktmatrix.Berechnungszoom_initialisiere_Punkte(PNR)
        Dim Linien As New List(Of Punktmatrix.Linie)
        For i As Integer = 0 To PNR.Count - 2
            Linien.Add(New Punktmatrix.Linie(PNR(i), PNR(i + 1)))
        Next
        If Fläche_schließen AndAlso PNR.Count > 2 Then Linien.Add(New Punktmatrix.Linie(PNR(PNR.Count - 1), PNR(0)))
        myfrmPunktmatrix.Berechnungszoom_initialisiere_Linien(Linien, Berechnung.Typdefinitionen.Flächenberechnung, Nothing)
    End Sub

    Private Sub Liste_anzeigen()
        Dim PNR As New List(Of String)
        For Each P As Punkt In _Eckpunkte
            PNR.Add(P.Punktnummer)
        Next
        lbEckpunkte.Value = String.Join(" - ", PNR.ToArray)
        _Fläche = Double.NaN
        lbFläche.Value = ""
    End Sub

    ''' <summary>Area of the listed corners from their current positions; NaN below three corners.</summary>
    Private Sub Berechnen()
        _Fläche = Double.NaN
        lbFläche.Value = ""
        If _Eckpunkte.Count < 3 Then
            lbFläche.Value = "Bitte geben Sie mindestens 3 Eckpunkte an!"
            Exit Sub
        End If
        Dim FB As New Global.NorbeTia.Formeln.Formeln.Flächenberechnung(_Eckpunkte.Count)
        For i As Integer = 0 To _Eckpunkte.Count - 1
            Dim Lage As Lage = Nothing
            Dim Höhe As Höhe = Nothing
            Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(_Eckpunkte(i), Lage, Höhe, _Default_LST, _Default_HST, True, True, False)
            If Lage Is Nothing Then
                lbFläche.Value = "Punkt " & _Eckpunkte(i).Punktnummer & " hat keine Lage"
                Exit Sub
            End If
            FB.Eckpunkte(i) = New Global.NorbeTia.Formeln.Formeln.EckpunktFLFormeln
            FB.Eckpunkte(i).Punkt = New Global.NorbeTia.Formeln.Ortho(Lage.Y, Lage.X, 0)
        Next
        FB.FlächeRechnen()
        _Fläche = Math.Abs(FB.Fläche)
        lbFläche.Value = _Fläche.ToString("0.00") & " m²"
    End Sub

    Private Sub Berechnung_Speichern()
        If _Eckpunkte.Count < 3 Then Exit Sub
        Dim ID As Integer
        If _Berechnung_zum_Bearbeiten Is Nothing Then
            If MeßstapelIndex <= 0 Then Exit Sub
            Dim neue_Berechnung As New Berechnung(MeßstapelIndex, Berechnung.Typdefinitionen.Flächenberechnung)
            neue_Berechnung.Speichern()
            If neue_Berechnung.ID < 0 Then Exit Sub
            _Berechnung_zum_Bearbeiten = neue_Berechnung
            ID = neue_Berechnung.ID
        Else
            ID = _Berechnung_zum_Bearbeiten.ID
            Globale_Objekte.SQL_Datenbankzugriff.deleteBerechnungsschritte(ID)
        End If
        For Each P As Punkt In _Eckpunkte
            Dim Schritt As New Berechnungsschritt(ID, Berechnungsschritt.Typdefinitionen_BS.Flächenberechnung)
            Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, P.Punktnummer)
            Schritt.Speichern(Nothing)
        Next
    End Sub

    ''' <summary>
    ''' A number typed into the corner field is looked up and appended when the field is left.
    ''' </summary>
    Private Sub txtPNR_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR.LostFocus
        Dim PNR As String = txtPNR.Text.Trim
        If PNR = "" OrElse PNR = "0" Then Exit Sub
        txtPNR.Value = ""
        Dim P As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(PNR, -1)
        If P Is Nothing Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Punkt " & PNR & " nicht vorhanden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Exit Sub
        End If
        _Eckpunkte.Add(P)
        Liste_anzeigen()
    End Sub

    Private Sub cmdGrafik_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdGrafik.Clicked
        For Each G As frmPunktmatrix.Gewählter_Punkt In Funktionen.Punkte_aus_Grafik_wählen(100, New String() {"Eckpunkt"}, True, True)
            If G IsNot Nothing AndAlso G.Punkt IsNot Nothing Then _Eckpunkte.Add(G.Punkt)
        Next
        Liste_anzeigen()
    End Sub

    Private Sub cmdEntfernen_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdEntfernen.Clicked
        If _Eckpunkte.Count = 0 Then Exit Sub
        _Eckpunkte.RemoveAt(_Eckpunkte.Count - 1)
        Liste_anzeigen()
    End Sub

    ''' <summary>Computes the area and saves the calculation; the corner list stays for a change.</summary>
    Private Sub cmdOK_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdOK.Clicked
        Berechnen()
        If Double.IsNaN(_Fläche) Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen(lbFläche.Value, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        Else
            Berechnung_Speichern()
        End If
    End Sub

End Class
