' Manages a two-reference-point intersection form. Two reference points are picked on page one and
' radii are entered for a list of new points on page two. Each radius change recalculates, and the
' displayed point's fields are copied back into the in-memory list at Position_aktuell before any
' move, add or page change. Saving writes the point to the point store, turning a Neupunkt into a
' Punkt with fallbacks taken from the reference positions. Initialisiere_Berechnung rebuilds the
' whole form from stored calculation steps for edit mode, and Berechnung_Ausgangswerte_Speichern
' creates the parent calculation on demand before storing the reference point numbers as their own
' step.
Option Explicit On
Imports System.Windows.Forms
Imports Resco.Controls
Imports Resco.Controls.DetailView

Partial Public Class frmBogenschnitt
     Inherits MideVo_Controls.Form

    ''' <summary>
    ''' The constructor raises this limit from 7 to 12 characters on portrait screens.
    ''' </summary>
    Private _XY_Maximale_Anzahl_Zeichen As Short = 7
    ''' <summary>
    ''' Index 0 belongs to txtPNR_1 and index 1 to txtPNR_2. A Nothing entry means the reference is
    ''' not chosen yet: Initialisiere_Berechnung then moves focus to that field, and
    ''' Berechnung_Ausgangswerte_Speichern stores "0" for it.
    ''' </summary>
    Private _Punkt(1) As Punkt 'Wird als fester Referenzpunkt benutzt ausgewählt vom Benutzer aus dem Punktspeicher(egal ob AP oder NP)
    ''' <summary>
    ''' Positions of the two reference points; Neupunkt_zu_MideVoPunkt derives a default GST from
    ''' the entries that are not Nothing.
    ''' </summary>
    Private _Punkt_Lagen(1) As Lage
    Private _Punkt_Höhen(1) As Höhe
    ''' <summary>
    ''' Indexed by Position_aktuell. cmdLöschen_Click and Initialisiere_Berechnung add an empty
    ''' Neupunkt whenever the list would otherwise be empty, so that index stays valid.
    ''' </summary>
    Private _Neupunkte As New List(Of Neupunkt) ' Enthält alle erzeugten Neupunkte - mindestens 1! Array bei Systemstart

    Private _Speichern_aktiv As Boolean = True 'In den Haupteinstellungen ist eine Funktion zum schnellen Speichern aktiviert worden
    Private _Speichern_Status_initialisiert As Boolean = False
    Private _PNR_N_zuletzt_in_Vervollständigung As String = ""
    Private _PNR_wird_vervollständigt As Boolean = False

    Private WithEvents Auswahlhilfe As ctrlAuswahlhilfe = New ctrlAuswahlhilfe
    Private _Auswahlhilfe_angezeigt As Boolean = False
    Private _Auswahlhilfe_Item As Item = Nothing

    ''' <summary>
    ''' Set to True only while Initialisiere_Berechnung shows the loaded point and moves the
    ''' selection, then reset right after.
    ''' </summary>
    Private _txtPNR_LostFocus_läuft As Boolean = False

    ''' <summary>
    ''' While True, the radius Changed handler does not call Berechnen, so filling the radius fields
    ''' from code does not trigger a recalculation.
    ''' </summary>
    Private _Neupunkt_Anzeige_wird_aufgebaut As Boolean = False
    Private _Berechnung_Läuft As Boolean = False
    Private _Wechsle_zu_Neupunkt_Button_geklickt As Boolean = False 'Im Action Event des Buttons wird der Mausklick auf den Button registriert - das Verhalten nach Druck der Entertaste ändert sich dann in der PNR N TextBox Lost Focus Routine

    ''' <summary>
    ''' Initialisiere_Berechnung resets this to False after loading the stored start values, because
    ''' those values count as already saved.
    ''' </summary>
    Private _Seite1_dirty As Boolean = False 'Zeigt an, das auf Seite 1 untereinander abhängige Werte geändert worden sind, die nach dem Speichern dann die Freigabe des Wechselns auf die Seite 2 erteilen

    ''' <summary>
    ''' Fills the OA combobox, then on portrait screens rearranges the detail view: headers are
    ''' centred, the XY items and the second radius go on their own lines, and label and item widths
    ''' are set.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' Filled here, before any point is shown, because each point's OA_SelectedIndex refers to
        ' the entries of this list.
        Funktionen.Combobox_Liste_OA_Füllen(cmbOA)

        If Funktionen.ist_Hochformat_Bildschirm() Then
            _XY_Maximale_Anzahl_Zeichen = 12
            HeaderTitel.LabelAlignment = HorizontalAlignment.Center
            HeaderTitel2.NewLine = True
            HeaderTitel2.ItemWidth = -1
            HeaderTitel2.LabelAlignment = HorizontalAlignment.Center
            cmdPNR_1.ItemWidth = 70
            txtPNR_1.ItemWidth = -1
            Item1_XY.NewLine = True
            Item1_XY.ItemWidth = 60
            Item1_XY.Visible = True
            Header1Pkt_Y.LabelAlignment = HorizontalAlignment.Center
            Header1Pkt_Y.LabelWidth = 85
            Header1Pkt_Y.ItemWidth = 90
            Header1Pkt_X.LabelAlignment = HorizontalAlignment.Center
            Header1Pkt_X.LabelWidth = 85
            Header1Pkt_X.ItemWidth = 90
            cmdPNR_2.ItemWidth = 70
            txtPNR_2.ItemWidth = -1
            Item2_XY.NewLine = True
            Item2_XY.ItemWidth = 60
            Item2_XY.Visible = True
            Header2Pkt_Y.LabelAlignment = HorizontalAlignment.Center
            Header2Pkt_Y.LabelWidth = 85
            Header2Pkt_Y.ItemWidth = 90
            Header2Pkt_X.LabelAlignment = HorizontalAlignment.Center
            Header2Pkt_X.LabelWidth = 85
            Header2Pkt_X.ItemWidth = 90
            Item3.Height = 24
            Item10.Height = 24
            HeaderNeupunkte.LabelAlignment = HorizontalAlignment.Center
            cmdNeupunktposition.NewLine = True
            cmdNeupunktposition.ItemWidth = -1
            ' The four navigation buttons are each 36 by 29 and sit 60 pixels apart on one row at
            ' y 250: x 12, 72, 132 and 192.
            cmdLinksNeu.Size = New Size(36, 29)
            cmdLinksNeu.Location = New Point(12, 250)
            cmdRechtsNeu.Size = New Size(36, 29)
            cmdRechtsNeu.Location = New Point(72, 250)
            cmdHinzu.Size = New Size(36, 29)
            cmdHinzu.Location = New Point(132, 250)
            cmdLöschen.Size = New Size(36, 29)
            cmdLöschen.Location = New Point(192, 250)
            cmbNeupunktArt_Dummy.ItemWidth = -1
            cmbNeupunktArt.ItemWidth = -1
            txtPNR_N.ItemWidth = -1
            txtRadius2.NewLine = True
            ' Copies the label layout of the first radius so both radius rows line up when the
            ' second one starts a new line.
            txtRadius2.LabelWidth = txtRadius1.LabelWidth
            txtRadius2.LabelAlignment = txtRadius1.LabelAlignment
            txtSY.LabelWidth = 35
            txtSY.ItemWidth = 110
            txtGST.LabelWidth = 35
            txtGST.ItemWidth = 110
            txtKST.LabelWidth = 35
            txtKST.ItemWidth = 110
            txtABM.LabelWidth = 40
            txtDES.LabelWidth = 40
            cmbOA.LabelWidth = 40
            Item2.Height += 4
            Item12.Height += 4
            Item5.Height += 4
        End If
    End Sub

    ''' <summary>
    ''' Übernimmt den im Detailview angezeigten aktuellen Neupunkt in die Inmemory Neupunktliste - sodass man später wieder zu dem Punkt navigieren kann
    ''' </summary>
    ''' <param name="alle_Punkte_Prüfen"></param>
    ''' <param name="Punktspeicher_updaten"></param>
    ''' <remarks></remarks>
    Private Sub Angezeigten_Neupunkt_in_Liste_aktualisieren(Optional ByVal alle_Punkte_Prüfen As Boolean = True, Optional ByVal Punktspeicher_updaten As Boolean = True)
        ' Builds a Neupunkt from the current field values and the current calculation result, puts
        ' it at Position_aktuell, and compares it with the entry it replaces. With
        ' alle_Punkte_Prüfen True, saving happens only if the point changed, inside a transaction
        ' opened here. With False, saving happens even when nothing changed, and no transaction is
        ' opened, so the caller controls one.
        Dim Dirty As Boolean
        Dim alter_Neupunkt As Neupunkt
        Dim aktuell_angezeigter_Neupunkt As New Neupunkt

        With aktuell_angezeigter_Neupunkt
            .Punktcode = Punktcode_in_Combobox
            .PNR = CStr(txtPNR_N.Value)
            ' An empty number field becomes "0". The checks below treat "0" like "" as "no point
            ' number", so such a point is neither compared nor saved.
            If .PNR Is Nothing Then
                .PNR = "0"
            End If
            ' CDbl turns an empty (Nothing) value into 0. Non-numeric text would throw an
            ' InvalidCastException.
            .Radius1 = CDbl(txtRadius1.Value)
            .Radius2 = CDbl(txtRadius2.Value)
            .SY = CStr(txtSY.Value)
            .ABM = CStr(txtABM.Value)
            .OA = CStr(cmbOA.Value)
            .OA_SelectedIndex = cmbOA.SelectedIndex
            .GST = CStr(txtGST.Value)
            .DES = CStr(txtDES.Value)
            .KST = CStr(txtKST.Value)
            ' Without a calculation result the coordinates are all 0, which the difference check
            ' further down treats as "nothing computed".
            If _Berechnung.Werte IsNot Nothing Then
                .X = _Berechnung.Werte.X
                .Y = _Berechnung.Werte.Y
                .Z = _Berechnung.Werte.Z
            Else
                .X = 0
                .Y = 0
                .Z = 0
            End If
            ' The fields do not hold the step ID, so it is carried over from the list entry; this
            ' keeps a saved point tied to its existing calculation step.
            .Berechnungsschritt_ID = _Neupunkte(Position_aktuell).Berechnungsschritt_ID
        End With

        ' The old entry must be read before it is overwritten, because both change checks compare
        ' it with the new one.
        alter_Neupunkt = _Neupunkte(Position_aktuell)
        _Neupunkte(Position_aktuell) = aktuell_angezeigter_Neupunkt

        ' Dirty decides about saving and the difference check. The second comparison, with True as
        ' the third argument, decides about the averaging dialog and the control-point check.
        Dirty = wurde_aktueller_Punkt_geändert(alter_Neupunkt, aktuell_angezeigter_Neupunkt, False)
        If aktuell_angezeigter_Neupunkt.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
            Dim vorhandener_Punkt As Punkt
            ' The averaging dialog may only appear outside edit mode and only when the point
            ' changed under the stricter comparison.
            Dim Mittelungsdialog_anzeigen As Boolean = _Bearbeiten_Modus = False AndAlso wurde_aktueller_Punkt_geändert(alter_Neupunkt, aktuell_angezeigter_Neupunkt, True) = True
            ' The difference to an existing stored point is only computed when Mittelung_prüfen
            ' returns False.
            If Funktionen.Mittelung_prüfen(aktuell_angezeigter_Neupunkt.PNR, aktuell_angezeigter_Neupunkt.Berechnungsschritt_ID, aktuell_angezeigter_Neupunkt.Y, aktuell_angezeigter_Neupunkt.X, aktuell_angezeigter_Neupunkt.Z, Mittelungsdialog_anzeigen, False, False) = False Then
                If Dirty = True OrElse alle_Punkte_Prüfen = False Then
                    If aktuell_angezeigter_Neupunkt.PNR <> "" AndAlso aktuell_angezeigter_Neupunkt.PNR <> "0" Then
                        If aktuell_angezeigter_Neupunkt.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung AndAlso _Bearbeiten_Modus = False Then
                            ' Coordinates of exactly 0, 0, 0 mean no result was computed (see
                            ' above), so there is nothing to compare.
                            If aktuell_angezeigter_Neupunkt.X <> 0 OrElse aktuell_angezeigter_Neupunkt.Y <> 0 OrElse aktuell_angezeigter_Neupunkt.Z <> 0 Then
                                'Differenzen zu vorhandenem Altpunkt - aber nur bei Neubestimmungen ohne Modus aufrufen!
                                vorhandener_Punkt = Funktionen.Ermittle_Punkt_zu_PNR(aktuell_angezeigter_Neupunkt.PNR, -1)
                                If vorhandener_Punkt IsNot Nothing Then
                                    Dim AP_Lage As Lage = Nothing
                                    Dim AP_Höhe As Höhe = Nothing
                                    ' Fetches the existing point's standard position and height
                                    ' for the configured position and height status. Either one
                                    ' may come back as Nothing.
                                    Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(vorhandener_Punkt, AP_Lage, AP_Höhe, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, False, True, True)
                                    If AP_Lage IsNot Nothing OrElse AP_Höhe IsNot Nothing Then
                                        Dim DifferenzX As Double
                                        Dim DifferenzY As Double
                                        Dim DifferenzZ As Double

                                        ' Each difference is first new minus stored, then negated,
                                        ' so stored minus new is passed on. Example: new X 100.00,
                                        ' stored X 100.03, passed 0.03. Without a stored position,
                                        ' X and Y are 0.
                                        DifferenzX = aktuell_angezeigter_Neupunkt.X
                                        If AP_Lage IsNot Nothing Then
                                            DifferenzX += -AP_Lage.X
                                        End If
                                        DifferenzY = aktuell_angezeigter_Neupunkt.Y
                                        If AP_Lage IsNot Nothing Then
                                            DifferenzY += -AP_Lage.Y
                                        End If
                                        DifferenzZ = aktuell_angezeigter_Neupunkt.Z
                                        If AP_Höhe IsNot Nothing Then
                                            DifferenzZ += -AP_Höhe.ci
                                        End If
                                        If AP_Lage Is Nothing Then DifferenzX = 0 : DifferenzY = 0
                                        DifferenzX *= -1
                                        DifferenzY *= -1
                                        DifferenzZ *= -1
                                        ' Differences are passed in Y, X, Z order, matching the
                                        ' other Funktionen calls in this method.
                                        Funktionen.Differenzen(aktuell_angezeigter_Neupunkt.PNR, DifferenzY, DifferenzX, DifferenzZ, True)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Control points are compared against the point store only outside edit mode and only when
        ' the point really changed.
        If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt AndAlso _Bearbeiten_Modus = False AndAlso wurde_aktueller_Punkt_geändert(alter_Neupunkt, aktuell_angezeigter_Neupunkt, True) = True Then
            Funktionen.Kontrollpunkt_Differenzen_prüfen(aktuell_angezeigter_Neupunkt.PNR, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, aktuell_angezeigter_Neupunkt.Y, aktuell_angezeigter_Neupunkt.X, aktuell_angezeigter_Neupunkt.Z, False)
        End If
        If Punktspeicher_updaten = True Then
            If Dirty = True OrElse alle_Punkte_Prüfen = False Then 'Nur wenn der aktuelle Punkt sich unterscheidet vom aktuell angezeigtn Punkt
                If aktuell_angezeigter_Neupunkt.PNR <> "" AndAlso aktuell_angezeigter_Neupunkt.PNR <> "0" Then
                    ' Begin and commit are only issued when alle_Punkte_Prüfen is True; with
                    ' False, the write joins whatever transaction the caller holds.
                    If alle_Punkte_Prüfen Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()

                    Punkt_im_Punktspeicher_speichern(aktuell_angezeigter_Neupunkt)

                    If alle_Punkte_Prüfen Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts a Neupunkt into a Punkt for the point store. A symbol code starting with "-" is
    ''' stored without the dash and blocks writing the height. For example, SY "-12" gives symbol
    ''' "12" and no height, and SY "-" gives an empty symbol.
    ''' </summary>
    Private Function Neupunkt_zu_MideVoPunkt(ByVal NP As Neupunkt) As Punkt
        Dim exportieren As Boolean = True
        Dim Symbolcode As String = NP.SY
        Dim neues_Objekt As Punkt

        ' A Nothing SY skips this branch, so the point is exported and its symbol code stays
        ' Nothing.
        If NP.SY IsNot Nothing AndAlso NP.SY.StartsWith("-") = True Then
            exportieren = False
            If Symbolcode.Length > 1 Then
                Symbolcode = Symbolcode.Substring(1)
            Else
                Symbolcode = String.Empty
            End If
        End If

        neues_Objekt = New Punkt
        neues_Objekt.Punktnummer = NP.PNR
        neues_Objekt.Symbolcode = Symbolcode
        neues_Objekt.ALKIS_Abmarkung = NP.ABM
        neues_Objekt.Lagen(0).Lagestatus = Globale_Objekte.Parameter.LST
        neues_Objekt.Lagen(0).ALKIS_Genauigkeitsstufe = NP.GST
        neues_Objekt.Lagen(0).ALKIS_Description = NP.DES
        neues_Objekt.Lagen(0).ALKIS_Koordinatenstatus = NP.KST
        neues_Objekt.Lagen(0).X = NP.X
        neues_Objekt.Lagen(0).Y = NP.Y
        neues_Objekt.Lagen(0).entstanden_bei_BerechnungsschrittID = NP.Berechnungsschritt_ID
        If exportieren = True Then
            ' A height entry is only created when Z is not 0. For example, with Z 0 and no
            ' existing height entry, the Punkt gets no height at all.
            If neues_Objekt.Höhen.Count = 0 AndAlso NP.Z <> 0 Then neues_Objekt.Höhen.Add(New Höhe)
            If neues_Objekt.Höhen.Count > 0 Then
                neues_Objekt.Höhen(0).ci = NP.Z
                neues_Objekt.Höhen(0).Höhenstatus = Globale_Objekte.Parameter.HST
                neues_Objekt.Höhen(0).entstanden_bei_BerechnungsschrittID = NP.Berechnungsschritt_ID
            End If
        End If

        ' The object type is taken from the combobox index, not from the OA text.
        neues_Objekt.ALKIS_Objektart = Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(NP.OA_SelectedIndex)

        'Evtl. vorhandenen Altpunkt suchen und die angezeigte Lage/Höhe mit diesen Altpunktwerten vergleichen. Wenn nichts geändert, dann wurden die Neupunkt Lagen-/höhenwerte durch den AP ersetzt.
        Dim vorhandener_Altpunkt As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(NP.PNR, -1)
        Funktionen.Neupunkt_zu_MIDEVO_Punkt_Lagen_und_Höhen_Beibehalten(vorhandener_Altpunkt, neues_Objekt, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST)

        'Fallback GST falls leer - das ist eigentlich ein Fehler! Wir können damit aber Daten retten
        If neues_Objekt.Lagen(0).ALKIS_Genauigkeitsstufe = "" OrElse neues_Objekt.Lagen(0).ALKIS_Genauigkeitsstufe = "0" Then
            Dim Lagen As New List(Of Lage)
            If _Punkt_Lagen(0) IsNot Nothing Then Lagen.Add(_Punkt_Lagen(0))
            If _Punkt_Lagen(1) IsNot Nothing Then Lagen.Add(_Punkt_Lagen(1))
            neues_Objekt.Lagen(0).ALKIS_Genauigkeitsstufe = CStr(Funktionen.Ermittle_Default_GST(Lagen))
        End If

        Return neues_Objekt
    End Function

    Private Sub cmdLinksNeu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLinksNeu.Click
        ' Already at the first point, so nothing happens.
        If Position_aktuell <= 0 Then Exit Sub

        ' The displayed values must be stored before Position_aktuell changes, because the update
        ' writes to the current index; in the other order the edits would land on the neighbouring
        ' point.
        Angezeigten_Neupunkt_in_Liste_aktualisieren(True)
        Position_aktuell -= 1
        Aktuellen_Neupunkt_anzeigen()
    End Sub

    Private Sub cmdRechtsNeu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRechtsNeu.Click
        ' Already at the last point, so nothing happens.
        If Position_aktuell >= _Neupunkte.Count - 1 Then Exit Sub

        Angezeigten_Neupunkt_in_Liste_aktualisieren(True)
        Position_aktuell += 1
        Aktuellen_Neupunkt_anzeigen()
    End Sub

    ''' <summary>
    ''' Adds a new empty point at the end of the list. First it enforces the demo limit, requires a
    ''' point number for the displayed point and stores it. In edit mode it also asks for
    ''' confirmation; a refusal jumps to the last existing point instead.
    ''' </summary>
    Private Sub cmdHinzu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHinzu.Click
        Dim Neupunkt As Neupunkt

        If Globale_Objekte.Demomodus = True AndAlso _Neupunkte.Count >= Globale_Objekte.Demomodus_Berechnungspunkte_maximal Then
            Beep()
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & CStr(Globale_Objekte.Demomodus_Berechnungspunkte_maximal) & " Punkten je Berechnung in der Demoversion wurde erreicht!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Exit Sub
        End If

        Aktualisiere_Detailview_Werte(True)
        ' A value that is Nothing, blank or "0" after trimming counts as having no point number,
        ' the same rule the update method uses.
        If txtPNR_N.Value Is Nothing OrElse txtPNR_N.Value.ToString.Trim = "0" OrElse txtPNR_N.Value.ToString.Trim = "" Then
            Beep()
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte erst eine Punktnummer für diesen Neupunkt eingeben.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            txtPNR_N.SetFocus()
            Exit Sub
        End If

        ' The current point is stored before the new one is appended, so its values are not lost
        ' when the display switches.
        Angezeigten_Neupunkt_in_Liste_aktualisieren(True)
        If _Bearbeiten_Modus Then
            Dim ergebnis As MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Neuen Punkt anhängen?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If ergebnis <> MsgBoxResult.Ok Then
                'Neupunkt nicht anhängen
                Position_aktuell = _Neupunkte.Count - 1
                Aktuellen_Neupunkt_anzeigen()
                cmdHinzu.Focus()
                Exit Sub
            End If
        End If
        Neupunkt = New Neupunkt

        _Neupunkte.Add(Neupunkt)
        ' The new point is always last, so the position moves to Count - 1 before it is shown.
        Position_aktuell = _Neupunkte.Count - 1
        Aktuellen_Neupunkt_anzeigen()

        txtRadius1.SetFocus()
    End Sub

    Private Sub cmdLöschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLöschen.Click
        ' After the confirmation, the previous point becomes current. For example, deleting index
        ' 2 of 3 shows index 1, while deleting index 0 stays at 0 and shows the point that moved
        ' up. Deleting the only point leaves one fresh empty point.
        If Funktionen.Berechnung_Punkt_löschen_Abfrage(_Neupunkte(Position_aktuell).PNR, _Neupunkte(Position_aktuell).Berechnungsschritt_ID) Then
            _Neupunkte.RemoveAt(Position_aktuell)
            Position_aktuell -= 1
            If Position_aktuell < 0 Then Position_aktuell = 0
            If _Neupunkte.Count = 0 Then
                _Neupunkte.Add(New Neupunkt)
                Position_aktuell = 0
                txtRadius1.SetFocus()
            End If
            Aktuellen_Neupunkt_anzeigen()
        End If
    End Sub

    ''' <summary>
    ''' Switches to the new-point page by selecting the first radius, and records that the button
    ''' caused the switch.
    ''' </summary>
    Private Sub cmdSeiteWechseln_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdSeiteWechseln.Clicked
        'da ja kein Event getriggert wird, wenn ein Button geklickt wird
        _Wechsle_zu_Neupunkt_Button_geklickt = True
        DetailView1.SelectedItem = txtRadius1
    End Sub

    ''' <summary>
    ''' A change to either radius recalculates at once, except while the display is being filled
    ''' from code.
    ''' </summary>
    Private Sub txtRaute1_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles _
      txtRadius1.Changed, txtRadius2.Changed
        If _Neupunkt_Anzeige_wird_aufgebaut = False Then
            Berechnen()
        End If
    End Sub

    Private Sub txtPNR_N_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_N.LostFocus
        If _Verarbeite_Tastendruck = True Then Exit Sub 'Es hat entweder ein Tastendruck stattgefunden - INhalt wird nicht umgeschrieben / oder beendet

        ' Remembers the point-number field as the last selected control, then corrects the entered
        ' number before checking whether it already exists.
        _Zuletzt_Selektiertes_Control = txtPNR_N

        Funktionen.Punktnummerneingabe_prüfen_und_korrigieren(txtPNR_N)
        Neupunktnummer_vorhanden_prüfen()

    End Sub

    ''' <summary>
    ''' Switches the form to edit mode and rebuilds it from the calculation's stored steps. The
    ''' start-value step fills both reference fields; each calculation step becomes one Neupunkt. It
    ''' then chooses the point to show and puts focus on the first missing reference, or on the add
    ''' button when both are set.
    ''' </summary>
    Public Sub Initialisiere_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung, Optional ByVal springe_zu_PNR As String = "")
        Funktionen.Cursor_Waitcursor()

        _Bearbeiten_Modus = True
        _Berechnung_zum_Bearbeiten = Berechnung_zum_Bearbeiten
        DetailView1.BackgroundImage = Globale_Objekte.Image_Korrekturmodus

        Funktionen.Combobox_optionale_Punktcodes_ergänzen(cmbNeupunktArt, Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt, 1)
        ' The form is cleared before the list, so no old point stays on display while the steps
        ' are loaded.
        Leeren(True, 0)
        _Neupunkte.Clear()
        Dim Schritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)
        If Schritte.Count > 0 Then
            For i = 0 To Schritte.Count - 1
                If Schritte(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt_Ausgangswerte Then
                    txtPNR_1.Value = Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                    ' Tag holds the stored "is existing point" flag for the reference;
                    ' Berechnung_Ausgangswerte_Speichern later writes it back as text.
                    txtPNR_1.Tag = Schritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)
                    txtPNR_1.OnLostFocus(txtPNR_1, New Resco.Controls.DetailView.ItemEventArgs) 'Objekt suchen und aufbauen
                    ' Writes the stored number again after the lost-focus handler ran, so the
                    ' field shows it exactly as saved, whatever the handler left there.
                    txtPNR_1.Value = Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                    txtPNR_2.Value = Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)
                    txtPNR_2.Tag = Schritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt)
                    txtPNR_2.OnLostFocus(txtPNR_2, New Resco.Controls.DetailView.ItemEventArgs) 'Objekt suchen und aufbauen
                    txtPNR_2.Value = Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)
                    _Berechnung_Ausgangswerte = Schritte(i)
                    _Seite1_dirty = False
                ElseIf Schritte(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt Then
                    Dim Neupunkt As New Neupunkt
                    ' CInt and CDbl turn missing values into 0 but throw on non-numeric text.
                    ' Coordinates are not read from the step.
                    Neupunkt.Punktcode = CInt(Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index))
                    Neupunkt.PNR = Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                    Neupunkt.ABM = Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)
                    Neupunkt.DES = Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)
                    Neupunkt.GST = Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)
                    Neupunkt.KST = Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)
                    Neupunkt.OA = Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)
                    Neupunkt.OA_SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(Neupunkt.OA)
                    Neupunkt.SY = Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)
                    Neupunkt.Radius1 = CDbl(Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Radius1))
                    Neupunkt.Radius2 = CDbl(Schritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Radius2))
                    ' Keeping the step ID lets later saves update this same step instead of adding
                    ' a new one.
                    Neupunkt.Berechnungsschritt_ID = Schritte(i).ID
                    _Neupunkte.Add(Neupunkt)
                End If
            Next
        End If
        ' Shows the last point by default. With springe_zu_PNR, the first point whose number
        ' matches exactly is shown instead. For example, with points "10", "11", "10" and jump
        ' target "10", index 0 is shown.
        If _Neupunkte.Count > 0 Then
            Position_aktuell = _Neupunkte.Count - 1
            If springe_zu_PNR <> "" Then
                For i = 0 To _Neupunkte.Count - 1
                    If _Neupunkte(i).PNR = springe_zu_PNR Then
                        Position_aktuell = i
                        Exit For
                    End If
                Next
            End If
        Else
            _Neupunkte.Add(New Neupunkt)
            Position_aktuell = 0
        End If
        _txtPNR_LostFocus_läuft = True
        Aktuellen_Neupunkt_anzeigen()
        If _Punkt(0) Is Nothing Then
            DetailView1.SelectedItem = txtPNR_1
        ElseIf _Punkt(1) Is Nothing Then
            DetailView1.SelectedItem = txtPNR_2
        Else
            ' Both references are set, so the form goes straight to the second page with the add
            ' button focused.
            DetailView1.CurrentPageIndex = 1
            cmdHinzu.Focus()
        End If
        _txtPNR_LostFocus_läuft = False

        Funktionen.Cursor_Default()
    End Sub

    ''' <summary>
    ''' Alt plus a key on the navigation buttons switches the detail view tab. The key code is
    ''' turned into a lower-case character, for example Alt+N gives "n".
    ''' </summary>
    Private Sub cmdOK_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdLöschen.KeyDown, cmdHinzu.KeyDown, cmdRechtsNeu.KeyDown, cmdLinksNeu.KeyDown
        If e.Alt = True Then
            e.Handled = True
            Dim KEY As String = ChrW(e.KeyValue).ToString.ToLower
            Funktionen.Detailview_Reiter_per_Tastendruck_wechseln(DetailView1, KEY)
        End If
    End Sub

    Private Sub Berechnung_Anlegen()
        ' A calculation is created only when none exists and the global stack index is above 0;
        ' that index, as text, becomes the calculation's first constructor argument.
        If _Berechnung_zum_Bearbeiten Is Nothing AndAlso Globale_Objekte.MeßstapelIndex > 0 Then
            _Berechnung_zum_Bearbeiten = New Berechnung(CStr(Globale_Objekte.MeßstapelIndex), Berechnung.Typdefinitionen.Bogenschnitt)
            _Berechnung_zum_Bearbeiten.Speichern()
        End If
    End Sub

    ''' <summary>
    ''' Stores the two reference point numbers as the start-value step, creating the calculation
    ''' first if needed. Without a calculation it stores nothing. An existing step is reused, so
    ''' repeated saves update it rather than adding more.
    ''' </summary>
    Private Sub Berechnung_Ausgangswerte_Speichern()
        If _Berechnung_zum_Bearbeiten Is Nothing Then
            Berechnung_Anlegen()
            If _Berechnung_zum_Bearbeiten Is Nothing Then Exit Sub
        End If

        Dim Schritt As Berechnungsschritt = _Berechnung_Ausgangswerte
        If _Berechnung_Ausgangswerte Is Nothing Then
            Schritt = New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt_Ausgangswerte)
        End If

        ' For a missing reference only the number "0" is written; its existing-point flag is left
        ' untouched.
        If _Punkt(0) IsNot Nothing Then
            Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, _Punkt(0).Punktnummer)
            Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, CStr(txtPNR_1.Tag))
        Else
            Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, "0")
        End If

        If _Punkt(1) IsNot Nothing Then
            Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2, _Punkt(1).Punktnummer)
            Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt, CStr(txtPNR_2.Tag))
        Else
            Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2, "0")
        End If

        Schritt.Speichern(Nothing)
        ' Keeping the saved step means the next call updates it instead of creating a second
        ' start-value step.
        _Berechnung_Ausgangswerte = Schritt
    End Sub

End Class
