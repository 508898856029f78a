' Computes a coordinate transformation between the source position system chosen in cmbLST_alt and
' the target system Parameter.LST, using the control-point pairs in Grid_Paßpunkte and the height
' tie points in _Polarpunkte_Höhenanschluss. Page changes in DetailView1 write back page 2 edits
' and re-save after a source-system change. They then require at least two active control points
' and call Berechnen, which fills the shared _Paßpunkte and _Berechnung, runs TrafoRech and fills
' the result items and Grid_Ergebnisse. Berechnung_Neupunkt_Koordinaten reuses that state for
' TrafoNeu, so Berechnen must have run first. A popup lists the sorted distance differences that
' Berechnen builds.
Imports NorbeTia.Basis

Partial Class frmTransformation
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Disables DetailView1 and Grid_Ergebnisse so only the popup takes input;
    ''' _ctrlStrecken_Fenster_geschlossen re-enables them when the popup reports it has closed.
    ''' </summary>
    Private Sub cmdStreckendifferenz_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdStreckendifferenz.Clicked
        DetailView1.Enabled = False
        Grid_Ergebnisse.Enabled = False

        _ctrlStrecken_angezeigt = True

        ' Berechnen sorts _Berechnung_Strecken by ascending difference, so the last entry, used as
        ' the heading, is the pair with the largest distance difference.
        Dim Überschrift As String = _Berechnung_Strecken(_Berechnung_Strecken.Count - 1)
        ' The base width is scaled per device; portrait screens get a narrower popup. For example,
        ' with Skalierungsfaktor_X = 2 the width is 590 in landscape and 460 in portrait.
        _ctrlStrecken.Width = 295 * Skalierungsfaktor_X
        If (ist_Hochformat_Bildschirm()) Then _ctrlStrecken.Width = 230 * Skalierungsfaktor_X
        _ctrlStrecken.init_eigene_Werteliste(Me, _Berechnung_Strecken, Überschrift, "Streckendifferenzen (alt/neu)", True, Nothing, Nothing, Nothing, "", "", "", "")
        _ctrlStrecken.Show()
        _ctrlStrecken.BringToFront()
    End Sub

    ''' <summary>
    ''' Undoes what cmdStreckendifferenz_Clicked set. Selecting cmdStreckendifferenz again puts the
    ''' cursor back on the item that opened the popup.
    ''' </summary>
    Private Sub _ctrlStrecken_Fenster_geschlossen() Handles _ctrlStrecken.Fenster_geschlossen
        _ctrlStrecken_angezeigt = False
        DetailView1.Enabled = True                                   'Detailview reaktivieren
        Grid_Ergebnisse.Enabled = True                               'Grid_Ergebnisse  reaktivieren
        DetailView1.Focus()

        DetailView1.SelectedItem = cmdStreckendifferenz
    End Sub

    ''' <summary>
    ''' Counts grid rows whose source and target points are both set. With nur_gewählte (the
    ''' default), only rows whose column 3 reads "True" count. Row index i indexes _Punkte_Ursprung
    ''' and _Punkte_Ziel directly, so both lists must line up with the grid rows. Unlike AnzPP in
    ''' Berechnen, it does not check for a found position, so it can be higher than the count shown
    ''' in itmAnzahlPP.
    ''' </summary>
    Public Function Anzahl_Passpunkte(Optional ByVal nur_gewählte As Boolean = True) As Integer
        Dim AnzPP As Integer = 0
        If (Grid_Paßpunkte.Rows.Count > 0) Then
            For i As Integer = 0 To Grid_Paßpunkte.Rows.Count - 1
                ' For example, rows flagged "True", "False", "True" with all points set give 2 by
                ' default and 3 when called with False.
                If (Not nur_gewählte OrElse (nur_gewählte AndAlso Grid_Paßpunkte.Rows(i)(3) = "True")) Then
                    If (Not _Punkte_Ursprung(i) Is Nothing) AndAlso (Not _Punkte_Ziel(i) Is Nothing) Then
                        AnzPP += 1
                    End If
                End If
            Next
        End If
        Return AnzPP
    End Function

    ''' <summary>
    ''' The order matters: page 2 edits are stored first, a changed source system is saved and
    ''' recomputed next, and only then is the point count checked and Berechnen run for the page
    ''' that will actually be shown.
    ''' </summary>
    Private Sub DetailView1_PageChanging(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.PageChangeEventArgs) Handles DetailView1.PageChanging   'Seitenwechsel: Test auf alles fertig
        Dim Anzahl_Punkte As Integer                    'die Anzahl der betrachteten Paßpunkte zählen:

        If e.OldPageIndex = 2 Then
            'Koordinaten des neubestimmten Punktes zurückberechnen und in Liste speichern
            Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
        End If

        ' Only cmbLST_alt.Changed sets this flag, through Seite1_dirty. It is cleared after saving
        ' and recomputing, so later page changes do not repeat that work.
        If (_Seite1_dirty) Then
            Berechnung_Ausgangswerte_Speichern()
            Punkte_neu_berechnen()
            _Seite1_dirty = False
        End If

        ' Any page after index 0 needs two active points. The message and the cancel both sit
        ' behind the Me.Visible check, so while the form is hidden the page change is not blocked.
        If (e.NewPageIndex > 0) Then
            Anzahl_Punkte = Anzahl_Passpunkte()
            If (Anzahl_Punkte < 2 AndAlso Me.Visible) Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte geben Sie mindestens zwei aktive Paßpunkte ein.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                e.Cancel = True
            End If
        End If

        ' If the change was cancelled, the old page stays, so recalculation and visibility follow
        ' it. For example, moving from 0 to 1 with one active point cancels, the shown page stays
        ' 0, Berechnen is skipped and the control-point grid stays visible.
        Dim angezeigte_Seite As Integer
        If e.Cancel Then
            angezeigte_Seite = e.OldPageIndex
        Else
            angezeigte_Seite = e.NewPageIndex
        End If
        If angezeigte_Seite >= 1 Then Berechnen()

        Controls_sichtbarkeit_steuern(angezeigte_Seite)
    End Sub

    ''' <summary>
    ''' -1 means "use DetailView1.CurrentPageIndex". PageChanging passes its decided index instead,
    ''' so the controls follow the page that will be shown.
    ''' </summary>
    Private Sub Controls_sichtbarkeit_steuern(Optional ByVal angezeigte_Seite As Integer = -1)
        If angezeigte_Seite = -1 Then angezeigte_Seite = DetailView1.CurrentPageIndex

        Grid_Paßpunkte.Visible = (angezeigte_Seite = 0)                         'Grid_Paßpunkte sichtbar, falls angezeigte_Seite = 0
        ' _mehr_als_zwei_Passpunkte is set at the end of Berechnen, so the flag is only current if
        ' Berechnen ran before this call, which PageChanging ensures.
        Grid_Ergebnisse.Visible = (angezeigte_Seite = 1 AndAlso _mehr_als_zwei_Passpunkte)                          'Grid_Ergebnisse sichtbar, falls angezeigte_Seite = 1  und  mehr als 2 Paßpunkte aktiv
        cmdLinksNeu.Visible = (angezeigte_Seite = 2)                            'cmdLinksNeu sichtbar, falls angezeigte_Seite = 2
        cmdRechtsNeu.Visible = (angezeigte_Seite = 2)                           'cmdRechtsNeu sichtbar, falls angezeigte_Seite = 2
        cmdLöschen.Visible = (angezeigte_Seite = 2)                             'cmdLöschen sichtbar, falls angezeigte_Seite = 2
        cmdHinzu.Visible = (angezeigte_Seite = 2)                               'cmdHinzu sichtbar, falls angezeigte_Seite = 2
    End Sub

    ''' <summary>
    ''' Only a change of the source system marks the first page dirty; the next page change then
    ''' saves and recomputes.
    ''' </summary>
    Private Sub Seite1_dirty() Handles cmbLST_alt.Changed
        _Seite1_dirty = True
    End Sub

    ''' <summary>
    ''' Switches between two layouts. With True, the single-distance items (itmStrecke, itmDS,
    ''' itmDS_erlaubt and two separators) are shown, and the results grid, the distance-difference
    ''' button and the residual-distribution choice are hidden. False does the reverse. Berechnen
    ''' passes Not _mehr_als_zwei_Passpunkte, so 0 or 1 counted points also get the two-point
    ''' layout.
    ''' </summary>
    Private Sub Seite2_aufbauen(ByVal nur_2_Passpunkte As Boolean)
        ' Redraw is suspended so that all visibility and height changes are drawn once at
        ' ResumeRedraw.
        DetailView1.SuspendRedraw()

        'nicht benötigte Eintragszeilen verstecken
        Grid_Ergebnisse.Visible = Not nur_2_Passpunkte
        cmdStreckendifferenz.Visible = Not nur_2_Passpunkte
        cmbRestklaffenVerteilen.Visible = Not nur_2_Passpunkte

        itm_DS_Trenner.Visible = nur_2_Passpunkte
        itmStrecke.Visible = nur_2_Passpunkte
        itm_DS_Trenner_2.Visible = nur_2_Passpunkte
        itmDS.Visible = nur_2_Passpunkte

        itmDS_erlaubt.Visible = nur_2_Passpunkte

        'DetailView_Füller_Item die neu gewonnene (nicht sichtbare) Höhe wegnehmen, damit die Ansichten gleich bleiben
        Seite2_FüllItem_Größe_aktualisieren(nur_2_Passpunkte)

        DetailView1.ResumeRedraw()
    End Sub

    ''' <summary>
    ''' -1 means no start height was stored, and the filler keeps its current height. The height is
    ''' always reset to the start value before subtracting, so repeated calls never shrink it
    ''' cumulatively.
    ''' </summary>
    Private Sub Seite2_FüllItem_Größe_aktualisieren(ByVal nur_2_Passpunkte As Boolean)
        If _itmFüller_Seite_2_Ausgangshöhe = -1 Then Exit Sub       'nichts gefunden? - dann bleibt alles beim Alten

        itmFüller_Seite2.Height = _itmFüller_Seite_2_Ausgangshöhe
        ' Only the taller of itmDS and itmDS_erlaubt is subtracted. Example: start 100, separators
        ' 5 each, itmStrecke 20, itmDS 18, itmDS_erlaubt 22 gives 100 − (5 + 20 + 5 + 22) = 48.
        If nur_2_Passpunkte Then itmFüller_Seite2.Height -= (itm_DS_Trenner.Height + itmStrecke.Height + itm_DS_Trenner_2.Height + If(itmDS.Height >= itmDS_erlaubt.Height, itmDS.Height, itmDS_erlaubt.Height))
    End Sub

    ''' <summary>
    ''' Rebuilds all transformation results from scratch: it fills the TrafoVar from the grid and
    ''' the height tie points, runs TrafoRech, builds the sorted distance-difference list, then
    ''' fills the count, scale, height, rotation and residual displays.
    ''' </summary>
    Private Sub Berechnen()
        Dim Maßstab As Double, Lauf1 As Integer, Lauf2 As Integer
        Dim Teilred As Double, Richtungswinkel_1 As Double, Richtungswinkel_2 As Double
        Dim Lauf1_Startneupunkt As Integer
        Dim Lage_gefunden_Ursprung As Boolean, Höhe_gefunden_Ursprung As Boolean, Lage_gefunden_Ziel As Boolean, Höhe_gefunden_Ziel As Boolean
        Dim STP_Hv_OK As Boolean

        ' Guards against nested runs. For example, setting cmbMaßstab.SelectedIndex further down
        ' may raise cmbMaßstab.Changed, which calls Berechnen again; that inner call returns at
        ' once.
        If _Berechnung_läuft Then Exit Sub

        _Berechnung_läuft = True

        'Startbedingung überprüfen
        Teilred = 0.0

        'neue Berechnungsvariablen initialisieren
        _Berechnung = New Polarpunktberechnung_MideVo
        ' New objects are created before the scale check. An early exit therefore leaves
        ' _Paßpunkte as an empty TrafoVar while the displays keep their previous values.
        _Paßpunkte = New Polarpunktberechnung_MideVo.TrafoVar

        If Not IsNumeric(cmbMaßstab.Text) OrElse (cmbMaßstab.Text = "") Then            'wenn kein Maßstab eingegeben -> keine Berechnung möglich
            _Berechnung_läuft = False
            Exit Sub
        End If

        Maßstab = CDbl(cmbMaßstab.Text)             'den Maßstab merken
        ' A scale of exactly 1 sets Mass to 0; any other value sets it to 1. The scale combo
        ' selection is restored later by the same rule.
        _Paßpunkte.Mass = If(Maßstab = 1, 0, 1)

        'AnfangsWerte festlegen
        _Paßpunkte.RestVert = (cmbRestklaffenVerteilen.SelectedIndex = 0)        'welches Item ist selektiert?
        _Paßpunkte.LST_Quellsystem = cmbLST_alt.Text                                           'Quellsystem festlegen
        _Paßpunkte.LST_Zielsystem = Parameter.LST                                              'Zielsystem festlegen

        'übergebe den bestimmten  Quellpunkt an die Transformation
        If Grid_Paßpunkte.Rows.Count > 0 Then
            ' Index aP ties together the grid row, _Punkte_Ursprung, _Punkte_Ziel and the ASys,
            ' NSys and PPAktiv slots. Rows without both points leave their slots empty, which the
            ' deactivated-point count checks for.
            For aP As Integer = 0 To Grid_Paßpunkte.Rows.Count - 1
                If (Not _Punkte_Ursprung(aP) Is Nothing) AndAlso (Not _Punkte_Ziel(aP) Is Nothing) Then
                    ' The source point is read in the cmbLST_alt system and the target in
                    ' Parameter.LST. The ByRef flags report whether a position and a height were
                    ' found.
                    _Paßpunkte.ASys(aP) = Polarpunktberechnung_MideVo.Punkt_zu_PktVar(_Punkte_Ursprung(aP), cmbLST_alt.Text, Parameter.HST, False, False, Lage_gefunden_Ursprung, Höhe_gefunden_Ursprung)
                    _Paßpunkte.NSys(aP) = Polarpunktberechnung_MideVo.Punkt_zu_PktVar(_Punkte_Ziel(aP), Parameter.LST, Parameter.HST, True, _ist_Altpunkt_Ziel(aP), Lage_gefunden_Ziel, Höhe_gefunden_Ziel)

                    ' A source whose first position is exactly 0,0 is treated as having no old
                    ' position. Both sides are flagged, so the point is not counted in AnzPP
                    ' below.
                    If _Punkte_Ursprung(aP).Lagen.Count > 0 AndAlso _Punkte_Ursprung(aP).Lagen(0).X = 0.0 AndAlso _Punkte_Ursprung(aP).Lagen(0).Y = 0.0 Then
                        'Punkt hat keine altlage
                        _Paßpunkte.ASys(aP).xy_vorhanden = False
                        _Paßpunkte.NSys(aP).xy_vorhanden = False
                    End If

                    ' A checked row whose target has no position is unchecked in the grid itself,
                    ' with a message. The check just after then makes it inactive, and later calls
                    ' to Anzahl_Passpunkte no longer count it.
                    If Not Lage_gefunden_Ziel AndAlso Grid_Paßpunkte.Rows(aP)(3) = "True" Then
                        Grid_Paßpunkte.Rows(aP)(3) = "False"
                        Grid_Paßpunkte.Refresh()
                        Messagebox_mit_Standardbuttons_anzeigen("Transformation: keine Lage für PNR " & _Punkte_Ziel(aP).Punktnummer & "!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    End If

                    If (Grid_Paßpunkte.Rows(aP)(3) = "True") Then
                        _Paßpunkte.PPAktiv(aP) = True
                        ' PPAktiv is set for every checked row, but AnzPP counts only those with a
                        ' found source position and xy present, so an active slot can stay
                        ' uncounted.
                        If Lage_gefunden_Ursprung AndAlso _Paßpunkte.ASys(aP).xy_vorhanden Then _Paßpunkte.AnzPP += 1      'Neuer aktiver, vorhandener Paßpunkt: ++Anzahl aktive Paßpunkte
                    Else : _Paßpunkte.PPAktiv(aP) = False
                    End If
                End If
            Next
        End If

        ' Height tie points are appended after the grid rows; with 4 rows, hP 0 lands at slot 4.
        ' They are always active, carry only heights and are never added to AnzPP. The later loops
        ' scan slots 0 to 49 only.
        For hP As Integer = 0 To _Polarpunkte_Höhenanschluss.Count - 1
            Dim aP As Integer = hP + Grid_Paßpunkte.Rows.Count

            _Paßpunkte.PPAktiv(aP) = True

            _Paßpunkte.ASys(aP) = New Polarpunktberechnung_MideVo.PktVar
            _Paßpunkte.NSys(aP) = New Polarpunktberechnung_MideVo.PktVar

            _Paßpunkte.ASys(aP).xy_vorhanden = False
            _Paßpunkte.NSys(aP).xy_vorhanden = False

            _Paßpunkte.ASys(aP).z_vorhanden = True
            _Paßpunkte.NSys(aP).z_vorhanden = True

            ' "." is replaced by "," before CDbl, which reads by the current culture. Output swaps
            ' "," back to "." when point numbers are shown.
            _Paßpunkte.ASys(aP).pn = CDbl(_Polarpunkte_Höhenanschluss(hP).PNR.Replace(".", ","))

            _Paßpunkte.NSys(aP).pn = _Paßpunkte.ASys(aP).pn
            ' The target height comes from HP_aus_Bemerkung on the point's Bemerkung text, and the
            ' source height from its Z_Koordinate.
            _Paßpunkte.NSys(aP).z = HP_aus_Bemerkung(_Polarpunkte_Höhenanschluss(hP).Bemerkung)

            _Paßpunkte.ASys(aP).z = _Polarpunkte_Höhenanschluss(hP).Z_Koordinate

            _Paßpunkte.ASys(aP).Höhenanschluss_aus_Bemerkung = True
            _Paßpunkte.NSys(aP).Höhenanschluss_aus_Bemerkung = True

            ' The result loop looks up _Polarpunkte_Punktcodes by the same slot index aP used for
            ' ASys.
            _Polarpunkte_Punktcodes.Add(Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z)
        Next

        'Transformationsberechnung
        If _Paßpunkte.AnzPP >= 2 Then                                                                                'Bei weniger als 2 Paßpunkten ist keine Transformation möglich
            ' With fewer than two counted points, TrafoRech is not called and Teilred keeps its
            ' initial 0, which later shows as "<o.Hv>".
            _Berechnung.TrafoRech(_Paßpunkte, Teilred)
        End If

        'Paßpunktstreckendifferenzen berechnen und die größte Streckendifferenz anzeigen
        _Berechnung_Strecken.Clear()
        _Berechnung_dStrDiff.Clear()
        ' The QStr default comes from Rechenparameter. If the source system is set, is not "polar"
        ' (checked ignoring case and outer spaces) and differs from the target, the QStr of the
        ' matching Parameter.Lagestati entry is used after Berechne_Faktoren. With no match, the
        ' default stays.
        If _Paßpunkte.AnzPP > 2 Then
            Dim _Strecken_sotiert As List(Of String), Fehlergrenze As Double, QStr As Double

            QStr = Global.NorbeTia.Formeln.Rechenparameter.QStr
            If _Paßpunkte.LST_Quellsystem <> "" AndAlso _Paßpunkte.LST_Quellsystem.ToLower.Trim <> "polar" AndAlso _Paßpunkte.LST_Quellsystem <> _Paßpunkte.LST_Zielsystem Then
                For iLSt As Integer = 0 To Parameter.Lagestati.Count - 1
                    If Parameter.Lagestati(iLSt).LST = _Paßpunkte.LST_Quellsystem Then
                        Parameter.Lagestati(iLSt).Berechne_Faktoren()
                        QStr = Parameter.Lagestati(iLSt).Faktoren.QStr
                        Exit For
                    End If
                Next
            End If

            ' Visits every pair of slots i < j where both are active and the source slot has a
            ' position. For example, active slots 0, 1 and 3 give pairs 0-1, 0-3 and 1-3. The
            ' source side is computed with QStr, the target side with Double.MaxValue.
            For Lauf1_Startneupunkt = 0 To 49
                For Lauf1 = Lauf1_Startneupunkt + 1 To 49                        'Strecke zwischen allen gewählten Punkten berechnen (Potenz(Paßpunkte/2))
                    If _Paßpunkte.PPAktiv(Lauf1_Startneupunkt) AndAlso _Paßpunkte.PPAktiv(Lauf1) Then                    'Strecke nur berechnen, wenn beide Paßpunkte Verwendung finden
                        If _Paßpunkte.ASys(Lauf1_Startneupunkt).x <> 0.0 OrElse _Paßpunkte.ASys(Lauf1_Startneupunkt).y <> 0.0 OrElse _Paßpunkte.ASys(Lauf1_Startneupunkt).xy_vorhanden Then
                            If _Paßpunkte.ASys(Lauf1).x <> 0.0 OrElse _Paßpunkte.ASys(Lauf1).y <> 0.0 OrElse _Paßpunkte.ASys(Lauf1).xy_vorhanden Then
                                'Strecken berechnen
                                Richtungswinkel(Richtungswinkel_2, Fehlergrenze, _Paßpunkte.ASys(Lauf1_Startneupunkt).y, _Paßpunkte.ASys(Lauf1_Startneupunkt).x, _Paßpunkte.ASys(Lauf1).y, _Paßpunkte.ASys(Lauf1).x, True, QStr)
                                Richtungswinkel(Richtungswinkel_1, Fehlergrenze, _Paßpunkte.NSys(Lauf1_Startneupunkt).y, _Paßpunkte.NSys(Lauf1_Startneupunkt).x, _Paßpunkte.NSys(Lauf1).y, _Paßpunkte.NSys(Lauf1).x, True, Double.MaxValue)

                                'Streckendifferenz anhängen
                                _Berechnung_dStrDiff.Add(Math.Abs(Richtungswinkel_2 * _Paßpunkte.Mass - Richtungswinkel_1))

                                'Strecken vergleichen und neue Strecke anhängen
                                _Berechnung_Strecken.Add(Global.NorbeTia.Basis.Funktionen.fns(_Berechnung_dStrDiff(_Berechnung_dStrDiff.Count - 1)).ToString("0.000") & " = " & _Paßpunkte.ASys(Lauf1_Startneupunkt).pn.ToString.Replace(",", ".") & " - " & _Paßpunkte.ASys(Lauf1).pn.ToString.Replace(",", "."))
                            End If
                        End If
                    End If
                Next
            Next

            ' The numbers are sorted ascending. For each sorted value, the first remaining text
            ' starting with the same formatted value is moved over and removed, so equal values
            ' are each matched once. Example: differences 0.020 and 0.005 give texts ordered 0.005
            ' first, then 0.020.
            _Berechnung_dStrDiff.Sort()

            _Strecken_sotiert = New List(Of String)
            _Strecken_sotiert.AddRange(_Berechnung_Strecken)
            _Berechnung_Strecken.Clear()
            For Lauf1 = 0 To _Berechnung_dStrDiff.Count - 1
                For Lauf2 = 0 To _Strecken_sotiert.Count - 1
                    Dim _Strecke As String = _Strecken_sotiert(Lauf2)
                    If _Strecke.StartsWith(Global.NorbeTia.Basis.Funktionen.fns(_Berechnung_dStrDiff(Lauf1)).ToString("0.000")) Then
                        _Berechnung_Strecken.Add(_Strecken_sotiert(Lauf2))
                        _Strecken_sotiert.RemoveAt(Lauf2)
                        Exit For
                    End If
                Next
            Next
        End If

        'und in den Controlls anzeigen
        itmAnzahlPP.Text = _Paßpunkte.AnzPP

        ' Counts slots with both sides filled but inactive. Height tie points are always active
        ' and never counted. Example: AnzPP 3 and one unchecked row shows "3 (1 deakt.)".
        Dim AnzDeakPP As Integer = 0
        For Lauf1 = 0 To 49
            If (Not _Paßpunkte.ASys(Lauf1) Is Nothing) AndAlso (Not _Paßpunkte.NSys(Lauf1) Is Nothing) AndAlso Not _Paßpunkte.PPAktiv(Lauf1) Then
                AnzDeakPP += 1
            End If
        Next
        If AnzDeakPP > 0 Then itmAnzahlPP.Text &= " (" & AnzDeakPP & " deakt.)"

        ' The scale list is rebuilt with exactly two entries: 1 and Mass_berechnet rounded to six
        ' decimals. A typed scale other than 1 is therefore replaced by selecting the computed
        ' entry.
        cmbMaßstab.Clear()
        cmbMaßstab.Add(1.ToString("0.000000"))
        cmbMaßstab.Add(Global.NorbeTia.Basis.Funktionen.Runden(_Paßpunkte.Mass_berechnet, 6).ToString("0.000000"))
        cmbMaßstab.SelectedIndex = If(Maßstab = 1, 0, 1)

        'maximale Höhendifferenz anzeigen (muß hier angezeigt werden, da auch der Einfluß von Z0 berücksichtigt werden muß, der erst in der TrafoRech gebildet wird)
        If (Teilred = 0) Then
            ' Teilred is also 0 when TrafoRech did not run because fewer than two points were
            ' counted.
            itmMaxDH.Text = "<o.Hv>"
        Else
            itmMaxDH.Text = Global.NorbeTia.Basis.Funktionen.fnr(Teilred).ToString("0.000")
        End If

        'Polarpunktbestimmung: Standpunkthöhe des STP berechnen
        STP_Hv_OK = False
        ' Only for a polar transformation with height computation. Beob_aktiv gets one "1" or "0"
        ' per grid row, skipping rows whose columns 1 and 2 are both empty or "0". If no station
        ' height comes back, the stored _Standpunkthöhe is shown instead.
        If (_Polarpunkt_Transformation AndAlso _Polar_mit_Höhenberechnung) Then
            Dim Beob_aktiv As List(Of String), Standpunkthöhe As Double

            Beob_aktiv = New List(Of String)()
            For aP As Integer = 0 To Grid_Paßpunkte.Rows.Count - 1
                If (Grid_Paßpunkte.Rows(aP)(1) = "" OrElse Grid_Paßpunkte.Rows(aP)(1) = "0") AndAlso (Grid_Paßpunkte.Rows(aP)(2) = "" OrElse Grid_Paßpunkte.Rows(aP)(2) = "0") Then Continue For

                Beob_aktiv.Add(If(Grid_Paßpunkte.Rows(aP)(3) = "True", "1", "0"))
            Next

            Standpunkthöhe = Globale_Objekte.myfrmPolarPunktBerechnung.Berechne_Standpunkthöhe_aus_Anschlusszielen(STP_Hv_OK, True, Beob_aktiv)
            If STP_Hv_OK Then
                itmStandpunkthöhe.Text = Standpunkthöhe.ToString("0.000")
            Else
                itmStandpunkthöhe.Text = _Standpunkthöhe.ToString("0.000")
            End If

            itmStandpunkthöhe.Visible = True
        Else
            itmStandpunkthöhe.Visible = False
        End If

        ' Verdr is converted from radians to degrees and shown with four decimals.
        itmVerdrehung.Text = Global.NorbeTia.Basis.Funktionen.fnr(Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(_Paßpunkte.Verdr)).ToString("0.0000")

        'Prüfung: Wieviele Passpunkte sind übrig?
        _mehr_als_zwei_Passpunkte = (_Paßpunkte.AnzPP > 2)    'Merker setzen, ob mehr als zwei Paßpunkte vorhanden sind

        ' The flag is set before Seite2_aufbauen, which uses it to choose the layout.
        ' Controls_sichtbarkeit_steuern reads it later to decide whether Grid_Ergebnisse is
        ' visible.
        Seite2_aufbauen(Not _mehr_als_zwei_Passpunkte)


        ' With exactly two counted points, entries 0 and 1 of RestY are read as a distance and its
        ' comparison value. The permitted limit comes from Fehlergrenzen, using RestY(0) for a
        ' Streckenvergleich.
        If _Paßpunkte.AnzPP = 2 Then
            'nur 2 Paßpunkte -> gesamte Klaffe auszugeben
            itmStrecke.Text = Global.NorbeTia.Basis.Funktionen.fns(_Paßpunkte.RestY(0)).ToString("0.000")
            itmDS.Text = Global.NorbeTia.Basis.Funktionen.fns(_Paßpunkte.RestY(1) - _Paßpunkte.RestY(0)).ToString("0.000")
            itmDS_erlaubt.Text = Global.NorbeTia.Basis.Funktionen.fns(Fehlergrenzen.ermittle_Fehlergrenze(_Paßpunkte.RestY(0), Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich, Fehlergrenzen.mögliche_Fehlergrenzen.nicht_definiert)).ToString("0.000")
        Else
            Dim Pkt_Residuum_Zeile As Resco.Controls.SmartGrid.Row

            ' The result grid is rebuilt from scratch on every run with more or fewer than two
            ' counted points.
            Grid_Ergebnisse.Rows.Clear()

            Grid_Ergebnisse.SuspendLayout()

            ' Starting from Double.MinValue, the first active slot always sets the maximum.
            ' Example: values −0.004, 0.010 and −0.012 give 0.012, and that row gets the "! "
            ' mark.
            Dim Position_Höhenverpunktung As String, Restklaffe_HP As Double, max_absHch_A As Double = Double.MinValue
            For aP As Integer = 0 To 49
                If (_Paßpunkte.PPAktiv(aP)) Then
                    If Math.Abs(_Paßpunkte.HoehenverPkt(aP)) > max_absHch_A Then max_absHch_A = Math.Abs(_Paßpunkte.HoehenverPkt(aP))
                End If
            Next

            'direkt die Ergebnisse in die Ergebnistabelle schreiben
            For aP As Integer = 0 To 49
                If (_Paßpunkte.PPAktiv(aP)) Then
                    If (_Paßpunkte.ASys(aP).x <> 0.0 OrElse _Paßpunkte.ASys(aP).y <> 0.0 OrElse _Paßpunkte.ASys(aP).xy_vorhanden) Then
                        'Residuum in Format umwandeln

                        Position_Höhenverpunktung = "-"
                        ' Only polar tie points coded Anschluss_YXZ or Anschluss_Z get a height
                        ' value; others show "-". Because Restklaffe_HP is 0, the shown value
                        ' equals HoehenverPkt.
                        If _Polarpunkt_Transformation Then          'Welche Punkte sind Anschlußpunkte ? - nur die hier auswerten!
                            Select Case _Polarpunkte_Punktcodes(aP)
                                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                                    'nach Durchrechnung sollte die Höhe des Neupunktes Null ergeben
                                    Restklaffe_HP = 0
                                    Position_Höhenverpunktung = Global.NorbeTia.Basis.Funktionen.fns(-(Restklaffe_HP - _Paßpunkte.HoehenverPkt(aP))).ToString("0.000")
                                    If Math.Abs(_Paßpunkte.HoehenverPkt(aP)) = max_absHch_A Then Position_Höhenverpunktung = "! " & Position_Höhenverpunktung
                            End Select
                        End If

                        Pkt_Residuum_Zeile = New Resco.Controls.SmartGrid.Row
                        With Pkt_Residuum_Zeile
                            ' The columns are: point number, positional residual √(RestY² +
                            ' RestX²), RestM1, the slot's Teilred, and the height value. Example:
                            ' RestY 0.003 and RestX 0.004 give 0.005 before formatting. The row
                            ' height matches the point grid's editing box.
                            .StringData = {_Paßpunkte.ASys(aP).pn.ToString.Replace(",", "."), Global.NorbeTia.Basis.Funktionen.fns(Math.Sqrt((_Paßpunkte.RestY(aP) ^ 2) + (_Paßpunkte.RestX(aP) ^ 2))).ToString("0.000"), Global.NorbeTia.Basis.Funktionen.fns(_Paßpunkte.RestM1(aP)).ToString("0.000"), Global.NorbeTia.Basis.Funktionen.fns(_Paßpunkte.Teilred(aP)).ToString("0.000"), Position_Höhenverpunktung}
                            .Height = Grid_Paßpunkte.EditingTextBox.Height
                        End With
                        Grid_Ergebnisse.Rows.Add(Pkt_Residuum_Zeile)
                    Else
                        ' Slots without a position appear only as polar height-only tie points,
                        ' with "-" in columns 2 to 4.
                        If _Polarpunkt_Transformation AndAlso _Paßpunkte.ASys(aP).z_vorhanden AndAlso _Polarpunkte_Punktcodes(aP) = Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z Then
                            Dim Restklaffe_HP_Text As String
                            'Punkt besteht nur als Höhenpaßpunkt
                            'nach Durchrechnung sollte die Höhe des Neupunktes Null ergeben
                            Restklaffe_HP = 0 'Spalte5
                            Restklaffe_HP_Text = Global.NorbeTia.Basis.Funktionen.fns(-(Restklaffe_HP - _Paßpunkte.HoehenverPkt(aP))).ToString("0.000")
                            If Math.Abs(_Paßpunkte.HoehenverPkt(aP)) = max_absHch_A Then Restklaffe_HP_Text = "! " & Restklaffe_HP_Text

                            Pkt_Residuum_Zeile = New Resco.Controls.SmartGrid.Row
                            With Pkt_Residuum_Zeile
                                .StringData = {_Paßpunkte.ASys(aP).pn.ToString.Replace(",", "."), "-", "-", "-", Restklaffe_HP_Text}
                                .Height = Grid_Paßpunkte.EditingTextBox.Height
                            End With
                            Grid_Ergebnisse.Rows.Add(Pkt_Residuum_Zeile)
                        End If
                    End If
                End If
            Next

            'Falls ein Maßstab verändert wird: die Spalte mit dem Residuum neu berechnen
            If (Maßstab <> 1) Then
                ' With a scale other than 1, a second TrafoRech runs with Mass 0, and only column
                ' 2 (RestM1) of the position rows is rewritten. The clone taken first is used to
                ' restore _Paßpunkte afterwards.
                Dim Paßpunkte_im_Verbesserungsmaßstab As New Polarpunktberechnung_MideVo.TrafoVar, Lauf As Integer

                'zusätzliche Sicherungsvariable (Werte im Klaffenmaßstab)
                Paßpunkte_im_Verbesserungsmaßstab = CType(_Paßpunkte.Clone, Polarpunktberechnung_MideVo.TrafoVar)

                Lauf = 0 'fürs vertikale Durchlaufen in der Gridanzeige

                'die Werte spalte im Grid_Erg ausfüllen
                'Transformationsberechnung im Verbesserungsmaßstab

                _Paßpunkte.Mass = 0 'Streckenmaßstabkorrektur auf 0-Werte
                _Berechnung.TrafoRech(_Paßpunkte, Teilred)

                For aP As Integer = 0 To 49
                    If (_Paßpunkte.PPAktiv(aP)) Then
                        If (_Paßpunkte.ASys(aP).x <> 0.0 OrElse _Paßpunkte.ASys(aP).y <> 0.0 OrElse _Paßpunkte.ASys(aP).xy_vorhanden) Then 'kein Höhenanschlußpunkt
                            ' Lauf advances only for position rows, in the same slot order as the
                            ' loop that added them.
                            With Grid_Ergebnisse.Rows(Lauf)
                                'nachdem der Verbesserungsmaßstab abgezogen war, stimmen die Spalten nicht mehr
                                .StringData(2) = Global.NorbeTia.Basis.Funktionen.fns(_Paßpunkte.RestM1(aP)).ToString("0.000")
                                Lauf += 1
                            End With
                        End If
                    End If
                Next
                ' _Paßpunkte is restored and recomputed with the original Mass.
                ' Berechnung_Neupunkt_Koordinaten therefore works with the state for the chosen
                ' scale.
                _Paßpunkte = CType(Paßpunkte_im_Verbesserungsmaßstab.Clone, Polarpunktberechnung_MideVo.TrafoVar)
                _Berechnung.TrafoRech(_Paßpunkte, Teilred)
            End If

            ' With a valid station height in polar mode, ColDZ is shown and ColR collapsed to
            ' width 0; otherwise the reverse. The minimum width scales with the device, e.g. 24 at
            ' a factor of 1.5.
            If STP_Hv_OK AndAlso _Polarpunkt_Transformation Then
                ColDZ.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.AllCells
                ColDZ.MinimumWidth = 16 * Skalierungsfaktor_X
                ColDZ.Width = 16 * Skalierungsfaktor_X
                ColR.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                ColR.MinimumWidth = 0
                ColR.Width = 0
            Else
                ColDZ.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                ColDZ.MinimumWidth = 0
                ColDZ.Width = 0
                ColR.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.AllCells
                ColR.MinimumWidth = 16 * Skalierungsfaktor_X
                ColR.Width = 16 * Skalierungsfaktor_X
            End If

            Grid_Ergebnisse.ResumeLayout()
        End If

        ' The flag is reset only here and at the early exit for a missing scale.
        _Berechnung_läuft = False
    End Sub

    ''' <summary>
    ''' Without an argument, the new point at Position_aktuell is used. Selection index 0 maps one
    ''' point from PNR_alt to PNR_neu; otherwise each number in PNR_Liste is mapped onto itself.
    ''' </summary>
    Private Sub Berechnung_Neupunkt_Koordinaten(Optional ByRef NP As Neupunkt = Nothing)
        If (NP Is Nothing) Then NP = _Neupunkte(Position_aktuell)
        If (NP.Einzel_oder_Gruppe_SelectedIndex = 0) Then           'Einzelpunktberechnung?
            Berechnung_Neupunkt_Koordinaten_2(NP, NP.PNR_alt, NP.PNR_neu)
        Else                                                        'oder Berechnung der Punktgruppe:
            For iP As Integer = 0 To NP.PNR_Liste().Count - 1
                Berechnung_Neupunkt_Koordinaten_2(NP, NP.PNR_Liste()(iP), NP.PNR_Liste()(iP))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Looks up the source point by number and takes its current standard position and height in
    ''' the cmbLST_alt system. The coordinates are passed to TrafoNeu with the _Paßpunkte and
    ''' _Berechnung left by Berechnen, then stored on NP under the target number. Points that are
    ''' not found, or have no position, are skipped without a message.
    ''' </summary>
    Private Sub Berechnung_Neupunkt_Koordinaten_2(ByRef NP As Neupunkt, ByVal PNR_Urspung As String, ByVal PNR_Ziel As String)
        Dim PNR As String = PNR_Urspung, Punkt_Alt As Punkt, StandardHöhe As Höhe, Standard_Lage As Lage, Neupunkt_Koordinaten As Neupunkt.Koordinaten, Index_der_PNR As Integer = -1

        Punkt_Alt = Ermittle_Punkt_zu_PNR(PNR, Index_der_PNR)
        If (Not Punkt_Alt Is Nothing) Then
            'Standardlage und Standardhöhe zu dem jeweiligen Punkt im Neusystem finden
            Standard_Lage = Nothing
            StandardHöhe = Nothing
            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt_Alt, Standard_Lage, StandardHöhe, cmbLST_alt.Text, Parameter.HST, False, True, True)

            If (Not Standard_Lage Is Nothing) Then
                'Neupunktkoordinaten an NP weiterleiten
                Neupunkt_Koordinaten = New Neupunkt.Koordinaten
                With Neupunkt_Koordinaten
                    .PNR = PNR_Ziel
                    .X = Standard_Lage.X
                    .Y = Standard_Lage.Y
                    ' Z is set only when a standard height exists.
                    If (Not StandardHöhe Is Nothing) Then .Z = StandardHöhe.ci
                End With
                _Berechnung.TrafoNeu(Neupunkt_Koordinaten.Y, Neupunkt_Koordinaten.X, Neupunkt_Koordinaten.Z, _Paßpunkte.RestVert, _Paßpunkte, True)
                NP(PNR_Ziel) = Neupunkt_Koordinaten
            End If
        End If
    End Sub

    Private Sub cmbMaßstab_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbMaßstab.Changed
        ' Every scale change recomputes. The _Berechnung_läuft guard stops this from nesting when
        ' Berechnen itself changes the selection.
        Berechnen()
    End Sub

    Private Sub Grid_Ergebnisse_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Ergebnisse.GotFocus
        ' Getting focus selects the last result row, and losing focus clears the selection with
        ' -1.
        If Grid_Ergebnisse.Rows.Count > 0 Then Grid_Ergebnisse.ActiveRowIndex = Grid_Ergebnisse.Rows.Count - 1
    End Sub

    Private Sub Grid_Ergebnisse_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Ergebnisse.LostFocus
        Grid_Ergebnisse.ActiveRowIndex = -1
    End Sub

End Class
