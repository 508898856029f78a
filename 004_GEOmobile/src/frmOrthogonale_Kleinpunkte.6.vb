' Partial form part that shows and stores the new points of an orthogonal small-point calculation,
' and wires the point-number fields and point pickers of the detail view.
' Aktuellen_Neupunkt_anzeigen copies the entry at Position_aktuell from _Neupunkte into the
' fields, and Angezeigten_Neupunkt_in_Liste_aktualisieren rebuilds an entry from those fields,
' compares it with the old one via wurde_aktueller_Punkt_geändert and writes changes on to the
' point store. The flags _Neupunkt_Anzeige_wird_aufgebaut and _Verarbeite_Tastendruck are shared
' with the field handlers, so handlers skip their checks while the view is being filled or a
' picker dialog is open.
Partial Public Class frmOrthogonale_Kleinpunkte
    Inherits MideVo_Controls.Form

#Region "Membervariablen"

#End Region

#Region "Form Kontrolle und Steuerung der Oberfläche"

    Private Sub Aktuellen_Neupunkt_anzeigen()
        'Prüfen ob ein Neupunkt-Objekt in der aktuellen Position vorhanden ist und
        'die Detailview mit aktuellem Inhalt des Neupunktes initialisieren.

        'Wenn der Wert von "_Neupunkt_Anzeige_wird_aufgebaut" True ist, belgt dies den aktuellen Aufbau der Neupunkt-Felder.
        'In dieser Zeit finden diverse Event-Generierungen bei Feldänderungen der Detailview-Felder statt.
        'Um in dieser Zeit allzugroße Aktivitäten zu verhindern, wird der Wert von "_Neupunkt_Anzeige_wird_aufgebaut" auf True gesetzt.
        'Erst wenn der Anzeigeaufbau beendet ist, wird der Wert wieder auf False gesetzt.
        If _Neupunkte.Count - 1 >= Position_aktuell Then
            If _Neupunkte.Item(Position_aktuell) IsNot Nothing Then
                _Neupunkt_Anzeige_wird_aufgebaut = True
                Punktcode_in_Combobox = _Neupunkte.Item(Position_aktuell).Punktcode
                ' The point type may be changed in edit mode, on any entry before the last one, on
                ' an entry already tied to a calculation step, or when the parameter allows
                ' control points; for a new last entry with step ID 0 outside edit mode and the
                ' parameter off, the disabled combobox is hidden and the dummy is shown instead.
                cmbNeupunktArt.Enabled = _Bearbeiten_Modus OrElse Position_aktuell < _Neupunkte.Count - 1 OrElse _Neupunkte.Item(Position_aktuell).Berechnungsschritt_ID > 0 OrElse Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten
                cmbNeupunktArt.Visible = cmbNeupunktArt.Enabled
                cmbNeupunktArt_Dummy.Visible = Not cmbNeupunktArt.Visible
                ' _Berechnung_Läuft is True only while the two line measures are written, and is
                ' cleared before the remaining fields are filled.
                _Berechnung_Läuft = True
                txtLinie.Value = _Neupunkte.Item(Position_aktuell).Linie
                txtLinie_seitl.Value = _Neupunkte.Item(Position_aktuell).seitlich
                _Berechnung_Läuft = False
                txtSY.Value = _Neupunkte.Item(Position_aktuell).SY
                ' Empty stored strings are shown as Nothing rather than "", so the field appears
                ' empty.
                txtABM.Value = If(_Neupunkte.Item(Position_aktuell).ABM = "", Nothing, _Neupunkte.Item(Position_aktuell).ABM)
                txtGST.Value = If(_Neupunkte.Item(Position_aktuell).GST = "", Nothing, _Neupunkte.Item(Position_aktuell).GST)
                txtDES.Value = If(_Neupunkte.Item(Position_aktuell).DES = "", Nothing, _Neupunkte.Item(Position_aktuell).DES)
                txtKST.Value = If(_Neupunkte.Item(Position_aktuell).KST = "", Nothing, _Neupunkte.Item(Position_aktuell).KST)
                cmbOA.SelectedIndex = _Neupunkte.Item(Position_aktuell).OA_SelectedIndex
                txtPNR_N.Text = _Neupunkte.Item(Position_aktuell).PNR
                ' Coordinates are shown with three decimals, for example 1234.56789 becomes
                ' "1234.568".
                txtX.Value = _Neupunkte.Item(Position_aktuell).X.ToString("0.000")
                txtY.Value = _Neupunkte.Item(Position_aktuell).Y.ToString("0.000")
                txtZ.Value = _Neupunkte.Item(Position_aktuell).Z.ToString("0.000")
                ' The Tag of both number fields carries the old-point flag, which
                ' Angezeigten_Neupunkt_in_Liste_aktualisieren reads back with CBool.
                txtPNR_Absteckung.Tag = _Neupunkte.Item(Position_aktuell).Absteckung_ALT_Punkt
                txtPNR_N.Tag = _Neupunkte.Item(Position_aktuell).Absteckung_ALT_Punkt
                Neupunktnummer_vorhanden_prüfen()
                ' Recalculates from the freshly filled fields; this must come after all fields are
                ' set.
                Berechnen(False)
                ' Keeps the shown number as the reference for later autocompletion checks.
                _PNR_N_zuletzt_in_Vervollständigung = txtPNR_N.Value
                txtMass_A_seitl.Enabled = True
                txtMass_E_seitl.Enabled = True

                _Neupunkt_Anzeige_wird_aufgebaut = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a new Neupunkt from the fields, swaps it into _Neupunkte at Position_aktuell, and,
    ''' depending on what changed, posts coordinate differences, checks control points and saves to
    ''' the point store. alle_Punkte_Prüfen = False forces the difference and save steps even
    ''' without a change and skips the transaction here; Punktspeicher_updaten = False skips saving.
    ''' </summary>
    Private Sub Angezeigten_Neupunkt_in_Liste_aktualisieren(Optional ByVal alle_Punkte_Prüfen As Boolean = True, Optional ByVal Punktspeicher_updaten As Boolean = True)
        'Angezeigten Neupunktes (ausgenommen Absteckungspunkt) in der Liste an aktualisieren,
        'Anschließend erfolgt die Prüfung der Neupunktdaten beim Punktspeicher, ob eine Änderung des Punktes notwendig ist.
        'PNR des Neupunktes kann beim Wechsel einer Sorte zu einer anderen kann notwendig werden.
        Dim NP_aktuell As Neupunkt

        'Neupunkt-Objekt nach dem Anzeigeaufbau neu aus den Anzeigefelder entwickeln
        Dim NP_neu As New Neupunkt
        NP_neu.Punktcode = Punktcode_in_Combobox
        NP_neu.Linie = txtLinie.Value
        NP_neu.PNR = txtPNR_N.Text
        ' An empty number field yields Nothing, which is stored as "0", the value the save checks
        ' below treat as no number.
        If NP_neu.PNR Is Nothing Then NP_neu.PNR = "0"

        NP_neu.seitlich = txtLinie_seitl.Value
        NP_neu.SY = txtSY.Value
        NP_neu.ABM = txtABM.Value
        NP_neu.OA = cmbOA.Value
        NP_neu.OA_SelectedIndex = cmbOA.SelectedIndex
        NP_neu.GST = txtGST.Value
        NP_neu.DES = txtDES.Value
        NP_neu.KST = txtKST.Value

        ' Staking points take X and Y from the text fields; all other types take them from the
        ' calculation result, so they are not limited to the three decimals shown.
        NP_neu.X = If(NP_neu.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Absteckung, txtX.Value, _KP_Berechnung.m_Werte.X)
        NP_neu.Y = If(NP_neu.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Absteckung, txtY.Value, _KP_Berechnung.m_Werte.Y)

        If txtZ.Value IsNot Nothing Then
            NP_neu.Z = txtZ.Value
        Else
            NP_neu.Z = 0
        End If
        ' CBool of a Tag that was never set (Nothing) gives False, so such a point counts as not
        ' old.
        NP_neu.Absteckung_ALT_Punkt = If(NP_neu.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Absteckung, CBool(txtPNR_Absteckung.Tag), CBool(txtPNR_N.Tag))

        ' The step ID has no field in the view, so it is carried over from the entry being
        ' replaced.
        NP_neu.Berechnungsschritt_ID = _Neupunkte.Item(Position_aktuell).Berechnungsschritt_ID

        ' The old entry is kept in NP_aktuell before the swap, because every comparison below
        ' needs both versions.
        NP_aktuell = _Neupunkte.Item(Position_aktuell)
        _Neupunkte.Item(Position_aktuell) = NP_neu

        ' Full comparison, including the ALKIS attributes and coordinates; it decides whether
        ' saving and difference checks run.
        Dim Lage_geändert As Boolean = wurde_aktueller_Punkt_geändert(NP_aktuell, NP_neu, False)

        If NP_neu.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
            ' Only for newly determined points: when the averaging check fails and the point
            ' changed, the difference to its old position is posted. The coordinate-only change
            ' flag is passed only outside edit mode.
            If Not Funktionen.Mittelung_prüfen(NP_neu.PNR, NP_neu.Berechnungsschritt_ID, NP_neu.Y, NP_neu.X, NP_neu.Z, Not _Bearbeiten_Modus AndAlso wurde_aktueller_Punkt_geändert(NP_aktuell, NP_neu, True), False, False) Then
                If Lage_geändert OrElse Not alle_Punkte_Prüfen Then
                    ' Requires a real number (not empty, not "0"), no edit mode and at least one
                    ' nonzero coordinate.
                    If NP_neu.PNR <> "" AndAlso NP_neu.PNR <> "0" AndAlso NP_neu.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung AndAlso _
                                Not _Bearbeiten_Modus AndAlso (NP_neu.X <> 0 OrElse NP_neu.Y <> 0 OrElse NP_neu.Z <> 0) Then
                        Dim Punkt As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(NP_neu.PNR, -1)
                        If Punkt IsNot Nothing Then
                            Dim Lage_alt As Lage = Nothing
                            Dim Höhe_alt As Höhe = Nothing
                            ' Looks up only the old (ALT) position and height of the point for the
                            ' project's standard LST and HST.
                            Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt, Lage_alt, Höhe_alt, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, False, True, True)
                            If Lage_alt IsNot Nothing OrElse Höhe_alt IsNot Nothing Then
                                ' Each delta ends as old minus new after the sign flip below; for
                                ' new X 100.050 and old X 100.000, 0.050 becomes -0.050. Without
                                ' an old position, X and Y deltas are zero.
                                Dim Delta_X_neu_alt As Double = NP_neu.X
                                If Lage_alt IsNot Nothing Then Delta_X_neu_alt -= Lage_alt.X
                                Dim Delta_Y_neu_alt As Double = NP_neu.Y
                                If Lage_alt IsNot Nothing Then Delta_Y_neu_alt -= Lage_alt.Y
                                If Lage_alt Is Nothing Then Delta_X_neu_alt = 0 : Delta_Y_neu_alt = 0
                                Dim Delta_Z_neu_alt As Double = NP_neu.Z
                                If Höhe_alt IsNot Nothing Then Delta_Z_neu_alt -= Höhe_alt.ci
                                Delta_X_neu_alt *= -1 : Delta_Y_neu_alt *= -1 : Delta_Z_neu_alt *= -1
                                Funktionen.Differenzen(NP_neu.PNR, Delta_Y_neu_alt, Delta_X_neu_alt, Delta_Z_neu_alt, True)
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Control points are checked for differences only when number, type or line measures
        ' changed, and never in edit mode.
        If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt AndAlso Not _Bearbeiten_Modus AndAlso wurde_aktueller_Punkt_geändert(NP_aktuell, NP_neu, True) Then
            'Prüfen, ob der Kontrollpunkt nciht doch auch Differenzenpunkt sein könnte.
            Funktionen.Kontrollpunkt_Differenzen_prüfen(NP_neu.PNR, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, NP_neu.Y, NP_neu.X, NP_neu.Z, False)
        End If
        If Punktspeicher_updaten Then
            If Lage_geändert OrElse Not alle_Punkte_Prüfen Then
                If NP_neu.PNR <> "" AndAlso NP_neu.PNR <> "0" Then
                    ' When alle_Punkte_Prüfen is False, no transaction is opened or committed
                    ' here, so the save runs inside whatever transaction the caller holds, or
                    ' none.
                    If alle_Punkte_Prüfen Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
                    Punkt_im_Punktspeicher_speichern(NP_neu)
                    If alle_Punkte_Prüfen Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' With nur_Koordinatenrelevante_Daten_prüfen True, only number, point code, line and lateral
    ''' measure are compared; with False, the attribute and coordinate fields are compared as well.
    ''' VB string comparison treats Nothing and "" as equal, so a field emptied to Nothing does not
    ''' count as a change.
    ''' </summary>
    Private Shared Function wurde_aktueller_Punkt_geändert(ByVal NP_alt As Neupunkt, ByVal NP_neu As Neupunkt, ByVal nur_Koordinatenrelevante_Daten_prüfen As Boolean) As Boolean
        'Überprüfen ob an einem Punkt was verändert wurde.

        If Not nur_Koordinatenrelevante_Daten_prüfen Then
            'bei der Prüfung auf Veränderung zum Speichern, dürfen nur Punkte die Formation oder Koordinaten geändert haben
            '(SY, GST, KST, DES, ABM) und Koordinaten. KST = 1 ist nicht gleich Kontrolle!

            If NP_alt.ABM <> NP_neu.ABM Then Return True
            If NP_alt.DES <> NP_neu.DES Then Return True
            If NP_alt.GST <> NP_neu.GST Then Return True
            If NP_alt.KST <> NP_neu.KST Then Return True
            If NP_alt.OA_SelectedIndex <> NP_neu.OA_SelectedIndex Then Return True
            If NP_alt.SY <> NP_neu.SY Then Return True
            If NP_alt.X <> NP_neu.X Then Return True
            If NP_alt.Y <> NP_neu.Y Then Return True
            If NP_alt.Z <> NP_neu.Z Then Return True
        End If

        If NP_alt.PNR <> NP_neu.PNR Then Return True
        If NP_alt.Punktcode <> NP_neu.Punktcode Then Return True
        If NP_alt.Linie <> NP_neu.Linie Then Return True
        If NP_alt.seitlich <> NP_neu.seitlich Then Return True
        Return False
    End Function

    ''' <summary>
    ''' The calculation is stored first in every case; outside edit mode, a newly determined point
    ''' is then turned into a point object and updated globally. Other point codes only get the
    ''' calculation stored.
    ''' </summary>
    Private Sub Punkt_im_Punktspeicher_speichern(ByVal NP As Neupunkt)
        'Punkt im Punktspeicher neu anlegen/aktualisieren
        Berechnung_zu_aktuellem_Punkt_Speichern()
        If Not _Bearbeiten_Modus Then
            Select Case NP.Punktcode
                Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    Dim Punkt As Punkt = Neupunkt_zu_GeoIntPunkt(NP)
                    Funktionen.Punkt_Global_aktualisieren(Punkt, False, False, -1)
            End Select
        End If
    End Sub

#End Region

#Region "Detailview-Funktionen"

    ''' <summary>
    ''' Attached to the same LostFocus event as txtPNR_N_LostFocus. It first normalises the entry;
    ''' ordinary new points only get the existence check and black coordinates, while staking points
    ''' load coordinates and attributes of the chosen stored point.
    ''' </summary>
    Private Sub txtPNR_N_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_N.LostFocus
        'Wird eine neue PNR in "txtPNR_N" eingetragen, so sind je nach Eintrag diverse Anzeige-Updates notwendig:
        If cmbNeupunktArt.SelectedIndex = -1 Then Exit Sub
        ' Replaces Nothing with "" so the ToString calls below cannot fail on an empty field.
        If txtPNR_N.Value Is Nothing Then txtPNR_N.Value = ""

        Funktionen.Punktnummerneingabe_prüfen_und_korrigieren(txtPNR_N)
        If Punktcode_in_Combobox <> Berechnungsschritt.mögliche_Punktcodes.Absteckung Then
            If Not _Neupunkt_Anzeige_wird_aufgebaut Then Neupunktnummer_vorhanden_prüfen()
            txtX.TextForeColor = Color.Black
            txtY.TextForeColor = Color.Black
        Else
            'Absteckungspunkte
            Dim Punkt As New Punkt
            Dim Lage As New Lage
            Dim Höhe As New Höhe
            If txtPNR_N.Value.ToString <> "0" AndAlso txtPNR_N.Value.ToString <> "" Then
                Punkt = Funktionen.Ermittle_Punkt_zu_PNR(txtPNR_N.Value, -1)
            End If
            ' While the view is being filled, no position is looked up and no message is shown.
            If Not _Neupunkt_Anzeige_wird_aufgebaut AndAlso Punkt IsNot Nothing AndAlso Punkt.Punktnummer <> "" Then
                'Absteckungspunkt: Nur prüfen, ob eine Lage zum Standard_LST des Projektes und der Nivellementsskorrektion vorhanden ist.
                'Wenn nicht, so eine wählen. Sind Lage und Höhe aufgelöst, soll die Eingabeauswahl Anzeigen, wenn mehrer Lagen und Höhen vorhanden sind, um die gewünschte auszuwählen.
                Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt, Lage, Höhe, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, True, True, True)
                ' Without a position for the project's LSTs, the user is warned, the first stored
                ' position (if any) is used, the number is reset to "0" and focus returns to the
                ' number field.
                If Lage Is Nothing Then
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Der Punkt '" & txtPNR_N.Text & "' hat weder eine Lage mit " & Environment.NewLine & "dem Standard-LST des Projekts, noch mit einem der optionalen LSTs!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, -1)
                    If Punkt.Lagen.Count > 0 Then
                        Lage = Punkt.Lagen.Item(0)
                    Else
                        Lage = Nothing
                    End If
                    txtPNR_N.Value = "0"
                    DetailView1.SelectedItem = txtPNR_N
                    txtPNR_N.SetFocus()
                End If
            End If
            If Lage IsNot Nothing Then
                ' Old positions and heights are coloured with the old-coordinate colour, others
                ' with the new-coordinate colour.
                txtX.TextForeColor = If(Lage.ist_Alt_Lage, Globale_Objekte.Farbe_Koordinaten_ALT, Globale_Objekte.Farbe_Koordinaten_NEU)
                txtY.TextForeColor = txtX.TextForeColor
                txtX.Value = Lage.X.ToString("0.000")
                txtY.Value = Lage.Y.ToString("0.000")
            Else
                txtX.TextForeColor = Globale_Objekte.Farbe_Koordinaten_NEU
                txtY.TextForeColor = txtX.TextForeColor
                txtX.Value = 0.ToString("0.000")
                txtY.Value = 0.ToString("0.000")
            End If
            ' Without a height, the Z field keeps its previous value and colour.
            If Höhe IsNot Nothing Then
                txtZ.Value = Höhe.ci.ToString("0.000")
                txtZ.TextForeColor = If(Höhe.ist_Alt_Höhe, Globale_Objekte.Farbe_Koordinaten_ALT, Globale_Objekte.Farbe_Koordinaten_NEU)
            End If

            If Lage IsNot Nothing Then
                txtDES.Text = Lage.ALKIS_Description
                txtGST.Text = Lage.ALKIS_Genauigkeitsstufe
                txtKST.Text = Lage.ALKIS_Koordinatenstatus
            Else
                txtDES.Text = ""
                txtGST.Text = ""
                txtKST.Text = ""
            End If
            If Punkt IsNot Nothing Then
                txtABM.Text = Punkt.ALKIS_Abmarkung
                txtSY.Text = Punkt.Symbolcode
            Else
                txtABM.Text = ""
                txtSY.Text = ""
            End If

            ' A staking point has no line measures, so both are zeroed before recalculating.
            txtLinie.Value = 0
            txtLinie_seitl.Value = 0
            Berechnen(False)
        End If
    End Sub

    Private Sub txtPNR_N_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_N.LostFocus
        'Um Änderungen in bestimmten Controls nach Tastendruck sofort durchzuführen, können in
        'Transaktionskritischen Controls die "LostFocus"-Sub nur nach einem Tastendruck
        'wirklich durchgeführt werden. Hier wird bei Focusverlust der Detailview-Controls geprüft,
        'ob es sich um einen Verlust nach einem Tastendruck handelt.
        'In diesem Fall wird die Ausführung auf Grund des nochmaligen Überprung (dreifacher Aufruf der Sub)
        'nicht ausgeführt!
        If _Verarbeite_Tastendruck Then Exit Sub
        _Zuletzt_Selektiertes_Control = txtPNR_N
        Neupunktnummer_vorhanden_prüfen()
    End Sub

    ''' <summary>
    ''' Marks the number red when it already exists in the point store; staking points always stay
    ''' black, since they refer to existing points on purpose.
    ''' </summary>
    Private Sub Neupunktnummer_vorhanden_prüfen()
        'Neupunktnummer auf Existenz im Punktspeicher prüfen und Anzeige in "cmdPNR_N" entsprechend ändern
        Dim Neupunkt_vorhanden As Boolean = False
        If Punktcode_in_Combobox <> Berechnungsschritt.mögliche_Punktcodes.Absteckung Then
            If txtPNR_N.Text <> "" AndAlso txtPNR_N.Text <> "0" Then
                Neupunkt_vorhanden = Funktionen.ist_PNR_vorhanden(txtPNR_N.Text)
            End If
        Else
            Neupunkt_vorhanden = False
        End If

        If Neupunkt_vorhanden Then
            cmdPNR_N.TextForeColor = Color.Red
        Else
            cmdPNR_N.TextForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Opens the point picker for start and end point A and E. With no choice, focus goes back to
    ''' A; with one, A is filled and focus moves to E; with two, both are filled and focus moves to
    ''' the first measure.
    ''' </summary>
    Private Sub cmdPNR_A_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_A.Clicked
        Funktionen.Form_Dispose_x86(Globale_Objekte.myfrmPunktmatrix)
        ' A new picker is created only when the shared reference is Nothing after the dispose
        ' call.
        If Globale_Objekte.myfrmPunktmatrix Is Nothing Then Globale_Objekte.myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        ' Raised around ShowDialog so LostFocus handlers exit while the dialog has focus.
        _Verarbeite_Tastendruck = True
        Globale_Objekte.myfrmPunktmatrix.ReInit(Globale_Objekte.Punkte, 2, True, True, True, New String() {"A", "E"}, 0, Berechnung.Typdefinitionen.Dateibeginn)
        Globale_Objekte.myfrmPunktmatrix.ShowDialog()
        _Verarbeite_Tastendruck = False

        Dim gewählte_Punkte As List(Of frmPunktmatrix.Gewählter_Punkt) = Globale_Objekte.myfrmPunktmatrix.Punktwahl_Gewählte_Punkte()
        If gewählte_Punkte.Count = 0 Then
            DetailView1.Focus()
            DetailView1.SelectedItem = txtPNR_A
        Else
            If gewählte_Punkte.Count >= 1 Then
                txtPNR_A.Text = gewählte_Punkte.Item(0).Punkt.Punktnummer
                txtPNR_A.Tag = gewählte_Punkte.Item(0).ist_Altpunkt
                ' The LostFocus handler is called directly so a picked number runs the same
                ' follow-up as a typed one.
                txtPNR_LostFocus(txtPNR_A, Nothing)
                DetailView1.Focus()
                DetailView1.SelectedItem = txtPNR_E
            End If
            If gewählte_Punkte.Count >= 2 Then
                txtPNR_E.Text = gewählte_Punkte.Item(1).Punkt.Punktnummer
                txtPNR_E.Tag = gewählte_Punkte.Item(1).ist_Altpunkt
                txtPNR_LostFocus(txtPNR_E, Nothing)
                DetailView1.Focus()
                DetailView1.SelectedItem = txtMass_A
            End If
        End If
    End Sub

    ''' <summary>
    ''' Like cmdPNR_A_Clicked, but an existing A is preselected, and E if also present, so selection
    ''' continues at the second slot (start index 1).
    ''' </summary>
    Private Sub cmdPNR_E_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_E.Clicked
        Funktionen.Form_Dispose_x86(Globale_Objekte.myfrmPunktmatrix)
        If Globale_Objekte.myfrmPunktmatrix Is Nothing Then Globale_Objekte.myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        _Verarbeite_Tastendruck = True
        Dim pnr_A As String = txtPNR_A.Value
        Dim pnr_E As String = txtPNR_E.Value
        ' Nothing, "0" and "" all count as no start point.
        Dim pnr_A_vorhanden As Boolean = If(pnr_A Is Nothing OrElse pnr_A = "0" OrElse pnr_A = String.Empty, False, True)
        Globale_Objekte.myfrmPunktmatrix.ReInit(Globale_Objekte.Punkte, 2, True, True, True, New String() {"A", "E"}, If(pnr_A_vorhanden, 1, 0), Berechnung.Typdefinitionen.Dateibeginn)
        If pnr_A_vorhanden Then
            Globale_Objekte.myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(pnr_A)
            If pnr_E IsNot Nothing AndAlso pnr_E <> "0" AndAlso pnr_E <> String.Empty Then Globale_Objekte.myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(pnr_E)
            ' Redraws the picker so the preselected points are shown before it opens.
            Globale_Objekte.myfrmPunktmatrix.picGrafik.CtrlPunktmatrix1.Punktwahl_neu_zeichnen(1)
        End If
        Globale_Objekte.myfrmPunktmatrix.ShowDialog()
        _Verarbeite_Tastendruck = False

        Dim gewählte_Punkte As List(Of frmPunktmatrix.Gewählter_Punkt) = Globale_Objekte.myfrmPunktmatrix.Punktwahl_Gewählte_Punkte()
        If gewählte_Punkte.Count > 0 Then
            txtPNR_A.Text = gewählte_Punkte.Item(0).Punkt.Punktnummer
            txtPNR_A.Tag = gewählte_Punkte.Item(0).ist_Altpunkt
            txtPNR_LostFocus(txtPNR_A, Nothing)
            ' With only one choice, focus moves to E for the second point.
            If gewählte_Punkte.Count > 1 Then
                txtPNR_E.Text = gewählte_Punkte.Item(1).Punkt.Punktnummer
                txtPNR_E.Tag = gewählte_Punkte.Item(1).ist_Altpunkt
                txtPNR_LostFocus(txtPNR_E, Nothing)
                DetailView1.Focus()
                DetailView1.SelectedItem = txtMass_A
            Else
                DetailView1.Focus()
                DetailView1.SelectedItem = txtPNR_E
            End If
        Else
            DetailView1.Focus()
            DetailView1.SelectedItem = txtPNR_E
        End If
    End Sub

    ''' <summary>
    ''' Single-point picker for the staking point; after a choice, focus moves on to the next
    ''' control, otherwise it stays on the field.
    ''' </summary>
    Private Sub cmdPNR_Absteckung_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_Absteckung.Clicked
        Funktionen.Form_Dispose_x86(Globale_Objekte.myfrmPunktmatrix)
        If Globale_Objekte.myfrmPunktmatrix Is Nothing Then Globale_Objekte.myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        _Verarbeite_Tastendruck = True
        Globale_Objekte.myfrmPunktmatrix.ReInit(Globale_Objekte.Punkte, 1, True, False, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)
        ' The calculation zoom is set up after ReInit and before the dialog opens.
        Berechnungszoom_initialisieren()
        Globale_Objekte.myfrmPunktmatrix.ShowDialog()
        _Verarbeite_Tastendruck = False
        Dim gewählte_Punkte As List(Of frmPunktmatrix.Gewählter_Punkt) = Globale_Objekte.myfrmPunktmatrix.Punktwahl_Gewählte_Punkte()
        If gewählte_Punkte.Count > 0 Then
            txtPNR_Absteckung.Text = gewählte_Punkte.Item(0).Punkt.Punktnummer
            txtPNR_Absteckung.Tag = gewählte_Punkte.Item(0).ist_Altpunkt
            txtPNR_LostFocus(txtPNR_Absteckung, Nothing)
            DetailView1.Focus()
            DetailView1.SelectedItem = txtPNR_Absteckung
            Nächstes_Control()
        Else
            DetailView1.Focus()
            DetailView1.SelectedItem = txtPNR_Absteckung
        End If
    End Sub

#End Region

End Class
