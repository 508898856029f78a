' Edits survey points in a tabbed detail view, either as a whole list or as a single point,
' position (Lage) or height (Höhe), depending on how ReInit is called. ReInit picks the mode and
' fills the shared Punkte list. In list mode, points that carry both old (ist_Alt_Lage) and new
' positions are first split into two entries with the same point number;
' cmdSpringe_zu_NeuAlt_Punkt_Clicked later jumps between those two entries. The duplicate checks
' only report conflicts while _Bearbeiten_Modus is set. The *_aus_Dialog functions copy the field
' values back into Punkt_aktuell, Lage_aktuell or Höhe_aktuell, mark them as old data and return
' them. Tab 3 never stays selected: choosing it opens the point matrix dialog, and the view then
' returns to the previous tab.
Option Strict Off

Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Formeln
Imports NorbeTia.Basis

Partial Public Class frmPunktbearbeitung
    Inherits MideVo_Controls.Form

#Region "Variablen"

#Region "Einzeleingabemodus"
#End Region

#Region "Fenstergrafik"
#End Region

#End Region

#Region "Initialisierung"
    ''' <summary>
    ''' Dialog aus Eingabe starten
    ''' </summary>
    ''' <param name="Punkt_Einzelpunktmodus">Wird in den Modus Einzelpunktbearbeitung gewechselt? Wenn nein, leer lassen oder Nothing angeben.</param>
    ''' <param name="Einzeleingabemodus_P_L_H">
    ''' Soll Punkt, Lage oder Höhe bearbeitet werden?
    ''' Enumeration für Einzelmodus:
    ''' Punkt = 0
    ''' Lage = 1
    ''' Hoehe = 2
    ''' </param>
    Public Sub ReInit(Optional ByVal Punkt_Einzelpunktmodus As Punkt = Nothing, _
                       Optional ByVal Einzeleingabemodus_P_L_H As Integer = 0, _
                       Optional ByVal Punktliste As List(Of Punkt) = Nothing, _
     Optional ByVal Punkt_Einzelpunktmodus_Fokus_auf_PNR As Boolean = False, _
     Optional ByVal Punkt_Einzelpunktmodus_LST_HST_änderbar As Boolean = False)

        ' Layout scaling runs first, before either branch sets enabled states, borders or labels.
        Skalieren(Me, 0, 0)

        ' A Nothing point means list mode, and the mode selector is reset to 0. Any other point
        ' means single mode, where Punkte holds only that point.
        If Punkt_Einzelpunktmodus Is Nothing Then
            _Einzelmodus_P_L_H = 0  'wenn nicht Einzelmodus, übernehme Punkt...

            ' An explicit list is used if one is passed; otherwise the global point list is used.
            If Punktliste IsNot Nothing Then
                Initialisiere_Punktliste(Punktliste)
            Else
                Initialisiere_Punktliste(Globale_Objekte.Punkte)
            End If

            ' Punkte aufteilen, falls noch nicht geschehen!
            Punkte_in_ALT_und_NEU_auftrennen(Punkte)

            ' List mode enables every key field and restores the labels and counters that single
            ' mode hides or renames. Running ReInit again in list mode therefore undoes an earlier
            ' single-mode setup.
            _Einzelpunktmodus = False

            Me.txtPNR.Enabled = True
            Me.cmbLST.Enabled = True
            Me.cmbHST.Enabled = True

            Me.txtPNR.ItemBorder = CType(1, Resco.Controls.DetailView.ItemBorder)
            Me.cmbLST.ItemBorder = CType(2, Resco.Controls.DetailView.ItemBorder)
            Me.cmbHST.ItemBorder = CType(2, Resco.Controls.DetailView.ItemBorder)

            Me.HeaderPunkteVerwalten1.Label = "Punkte verwalten"

            Me.HeaderLagenAnzahl.Visible = True
            Me.HeaderHöhenAnzahl.Visible = True

            Me.cmbLagen_LST.Enabled = True
            Me.cmbLagen_LST.ItemBorder = CType(2, Resco.Controls.DetailView.ItemBorder)

            Me.HeaderPunkteverwalten2.Label = "Lagen verwalten"

            Me.HeaderLagenPosition.Visible = True
            Me.HeaderLagenAnzahl.Visible = True

            Me.cmbHöhen_HST.Enabled = True
            Me.cmbHöhen_HST.ItemBorder = CType(2, Resco.Controls.DetailView.ItemBorder)

            Me.HeaderPunkteverwalten3.Label = "Höhen verwalten"

            Me.HeaderHöhenPosition.Visible = True
            Me.HeaderHöhenAnzahl.Visible = True

            ' The graphic tab (page 3) is only offered when there is at least one point to show.
            ' IIf returns Object, which Option Strict Off converts to Boolean.
            Me.DetailView1.Pages(3).PagingItem.Visible = IIf(Punkte.Count > 0, True, False)
            Me.DetailView1.CurrentPageIndex = 0

        Else  'Einzelpunktmodus
            ' Single mode replaces Punkte with a new one-element list, so navigation in this mode
            ' can only reach the passed point.
            Punkte = New List(Of Punkt)
            Punkte.Add(Punkt_Einzelpunktmodus)

            _Einzelpunktmodus = True
            _Einzelmodus_P_L_H = Einzeleingabemodus_P_L_H

            ' 1 opens the position tab, 2 opens the height tab, and 0 or any other value opens the
            ' point tab. The enabled states of txtPNR, cmbLST and cmbHST are only changed in the
            ' point-tab branch.
            Select Case Einzeleingabemodus_P_L_H

                Case 1  'Lage
                    Me.cmbLagen_LST.Enabled = False
                    Me.cmbLagen_LST.ItemBorder = CType(2, Resco.Controls.DetailView.ItemBorder)
                    Me.HeaderPunkteverwalten2.Label = "Lagedaten eingeben"
                    Me.HeaderLagenPosition.Visible = False
                    Me.HeaderLagenAnzahl.Visible = False
                    Me.DetailView1.CurrentPageIndex = 1
                    Me.DetailView1.SelectedItem = Me.txtLagenALKIS_Genauigkeit
                    Me.txtLagenALKIS_Genauigkeit.SetFocus()

                Case 2  'Höhe
                    Me.cmbHöhen_HST.Enabled = False
                    Me.cmbHöhen_HST.ItemBorder = CType(2, Resco.Controls.DetailView.ItemBorder)
                    Me.HeaderPunkteverwalten3.Label = "Höhendaten eingeben"
                    Me.HeaderHöhenPosition.Visible = False
                    Me.HeaderHöhenAnzahl.Visible = False
                    Me.DetailView1.CurrentPageIndex = 2
                    Me.DetailView1.SelectedItem = Me.txtHöhen_Z
                    Me.txtHöhen_Z.SetFocus()

                ' Point-tab single mode hides the graphic tab. It enables the number and status
                ' fields only when the caller allows it, keeps both flags in fields for later use,
                ' and puts the cursor on the symbol code.
                Case Else
                    Me.DetailView1.Pages(3).PagingItem.Visible = False

                    If Not Punkt_Einzelpunktmodus_Fokus_auf_PNR Then
                        Me.txtPNR.Enabled = False
                    Else
                        Me.txtPNR.Enabled = True
                    End If

                    If Not Punkt_Einzelpunktmodus_LST_HST_änderbar Then
                        Me.cmbLST.Enabled = False
                        Me.cmbHST.Enabled = False
                    Else
                        Me.cmbLST.Enabled = True
                        Me.cmbHST.Enabled = True
                    End If

                    Me.cmbLST.ItemBorder = CType(2, Resco.Controls.DetailView.ItemBorder)
                    Me.cmbHST.ItemBorder = CType(2, Resco.Controls.DetailView.ItemBorder)

                    'neu 07/04/2013
                    Me.HeaderPunkteVerwalten1.Label = "Punktdaten eingeben"
                    Me.DetailView1.CurrentPageIndex = 0
                    _Punkt_Einzelpunktmodus_Fokus_auf_PNR = Punkt_Einzelpunktmodus_Fokus_auf_PNR
                    _Punkt_Einzelpunktmodus_LST_HST_änderbar = Punkt_Einzelpunktmodus_LST_HST_änderbar
                    Me.DetailView1.SelectedItem = Me.txtSY
                    Me.txtSY.SetFocus()
            End Select

            '24/10/2013
            Me.ToolbarControl1.ItemEnter(9)

        End If
    End Sub
#End Region

#Region "Punktnavigation"
    ''' <summary>
    ''' Both a click on the header label and a click on the header item open the jump-to-number
    ''' dialog.
    ''' </summary>
    Private Sub cmdPunktePosition_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles HeaderPunktePosition.LabelClicked, HeaderPunktePosition.Clicked
        Dialog_Springe_zu_PNR_anzeigen()
    End Sub

    ''' <summary>
    ''' Jumping is blocked while a record is being edited, so that unsaved input is not replaced by
    ''' another point.
    ''' </summary>
    Private Sub Dialog_Springe_zu_PNR_anzeigen()
        If Not _Bearbeiten_Modus Then
            ' The dialog works with 1-based positions and Position_Punkt is 0-based. For example,
            ' Position_Punkt 4 is shown as 5; if the user picks 7, Position_Punkt becomes 6. If
            ' the pick is unchanged, nothing is redisplayed.
            Dim Anwahl = Messwerte_Punktnavigation_Dialog(Position_Punkt + 1, Punkte.Count, Punkte_in_aktueller_Berechnung, False)
            If Anwahl <> Position_Punkt + 1 Then
                Position_Punkt = Anwahl - 1
                Punkt_anzeigen(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one search entry per point in Punkte, in list order, for the navigation dialog.
    ''' </summary>
    Private Function Punkte_in_aktueller_Berechnung() As List(Of ctrlPunktnavigation.PNR_Suche_Daten)
        Dim mypunkte As New List(Of ctrlPunktnavigation.PNR_Suche_Daten)

        Dim I As Integer
        Dim Suchdatum As ctrlPunktnavigation.PNR_Suche_Daten
        Dim ist_Lageobjekt As Boolean

        For I = 0 To Punkte.Count - 1
            With Punkte(I)
                ' Only the first position decides old or new. After the split in list mode, each
                ' entry holds only one kind of position. Every point must have at least one Lage,
                ' or Lagen(0) fails.
                ist_Lageobjekt = .Lagen(0).ist_Alt_Lage
                Suchdatum = New ctrlPunktnavigation.PNR_Suche_Daten()
                ' An old point numbered 100 becomes "A 100" and a new one becomes "N 100". Index
                ' is I + 1, so it matches the 1-based position the dialog returns. Only new points
                ' get the code "N".
                Suchdatum.PNR = IIf(ist_Lageobjekt, "A ", "N ") & .Punktnummer
                Suchdatum.Index = I + 1
                If Not ist_Lageobjekt Then Suchdatum.Punktcode = "N"

                mypunkte.Add(Suchdatum)
            End With
        Next


        Return mypunkte
    End Function

#End Region

#Region "Prüfungen"

    ''' <summary>
    ''' Prüfung, ob Punktnummer bereits vorhanden
    ''' </summary>
    ''' <remarks>
    ''' Rückgabewert:
    ''' True wenn OK,
    ''' False wenn Fehler
    ''' </remarks>
    Private Function Punktnummer_doppelt_Prüfung() As Boolean

        ' Outside edit mode, and for an empty point number, the check always passes.
        If _Bearbeiten_Modus Then
            Dim PNR = Me.txtPNR.Text.Trim
            Dim nur_Alt As Boolean

            ' The number is checked against the global list, not against the possibly filtered or
            ' single-point Punkte list.
            If PNR <> "" Then
                If Globale_Objekte.Punkte.Count > 0 Then 'Wichtig: Bei Einzelpunktmodus wird vor Einfügen des Punktes in Punkteliste geprüft, ob PNR schon vorhanden sind => kann dann bei Punkten > 0 nicht funzen!

                    For i = 0 To Globale_Objekte.Punkte.Count - 1
                        ' The record with the same ID as the current point is skipped, so saving a
                        ' point under its own number is not reported.
                        If Not Punkt_aktuell.ID = Globale_Objekte.Punkte(i).ID AndAlso Globale_Objekte.Punkte(i).Punktnummer = PNR Then 'Wenn die ID identisch ist, dann nicht prüfen!

                            ' The message appears only when the other point with this number has
                            ' at least one position flagged ist_Alt_Lage. A match whose positions
                            ' are all new is ignored, and the loop moves on to the next point.
                            nur_Alt = True
                            For j = 0 To Globale_Objekte.Punkte(i).Lagen.Count - 1
                                If Globale_Objekte.Punkte(i).Lagen(j).ist_Alt_Lage Then
                                    nur_Alt = False
                                    Exit For
                                End If
                            Next

                            If Not nur_Alt Then
                                Messagebox_mit_Standardbuttons_anzeigen("Die Punktnummer ist bereits vorhanden." & Environment.NewLine & _
                                "Bitte geben Sie eine andere Nummer ein.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, -1)

                                Me.DetailView1.SelectedItem = Me.txtPNR
                                Me.txtPNR.SetFocus()

                                Return False
                            End If
                        End If
                    Next
                Else
                    Return True

                End If

            End If
        End If

        ' Reached when no conflicting point was found or the checks did not apply.
        Return True

    End Function


    ''' <summary>
    ''' Prüfung, ob Lage bereits vorhanden
    ''' </summary>
    ''' <remarks>
    ''' Rückgabewert:
    ''' True wenn OK,
    ''' False wenn Fehler
    ''' </remarks>
    Private Function LST_doppelt_Prüfung() As Boolean

        ' Duplicate position statuses are only checked in edit mode and when a status is selected.
        If _Bearbeiten_Modus Then
            If Me.cmbLagen_LST.SelectedItem IsNot Nothing AndAlso Me.cmbLagen_LST.SelectedItem.ToString.Trim <> "" Then

                With _Punkt_aktuell.Lagen
                    For i = 0 To .Count - 1
                        ' The entry at Position_Lagen is the one being edited and is skipped. For
                        ' example, with statuses "A" and "B" at indexes 0 and 1, editing index 1
                        ' and choosing "A" is refused. Both sides are trimmed before comparing.
                        If i <> Position_Lagen AndAlso .Item(i).Lagestatus.Trim = Me.cmbLagen_LST.SelectedItem.ToString.Trim Then
                            Messagebox_mit_Standardbuttons_anzeigen("Eine Lage mit identischem Lagestatus ist bei diesem Punkt bereits vorhanden!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, -1)
                            Me.cmbLagen_LST.SetFocus()
                            Return False
                        End If
                    Next
                End With

            End If
        End If

        Return True

    End Function


    ''' <summary>
    ''' Prüfung, ob Höhe bereits vorhanden
    ''' </summary>
    ''' <remarks>
    ''' Rückgabewert:
    ''' True wenn OK,
    ''' False wenn Fehler
    ''' </remarks>
    Private Function HST_doppelt_Prüfung() As Boolean

        ' Works like LST_doppelt_Prüfung but for heights. It compares the combo text rather than
        ' the selected item, and it skips the check when the point has no heights yet.
        If _Bearbeiten_Modus Then
            ' With no heights there is nothing to collide with, so the check passes.
            If Me.cmbHöhen_HST.Text.Trim <> "" AndAlso _Höhen_aktueller_Punkt.Count > 0 Then
                With _Höhen_aktueller_Punkt
                    For i = 0 To .Count - 1
                        If i <> Position_Höhen AndAlso .Item(i).Höhenstatus.Trim = Me.cmbHöhen_HST.Text.Trim Then
                            Messagebox_mit_Standardbuttons_anzeigen("Eine Höhe mit identischem Höhenstatus ist bei diesem Punkt bereits vorhanden!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, -1)
                            Me.cmbHöhen_HST.SetFocus()
                            Return False
                        End If
                    Next
                End With

            End If
        End If

        Return True

    End Function
#End Region

#Region "Funktion 'Erfassung weiterer Höhen' in add_and_update aufgerufen"
    ''' <summary>
    ''' Objekte aus Dialog auslesen und für Rückgabe in Globale Liste übertragen
    ''' </summary>
    Public Function Einzelpunkt_aus_Dialog() As Punkt

        '
        'Einzelpunkt
        '
        With Punkt_aktuell
            ' The dialog fields are written straight into Punkt_aktuell, so the returned object is
            ' that same instance, not a copy.
            .Symbolcode = Me.txtSY.Text

            .ALKIS_Abmarkung = Me.txtALKIS_ABM.Text
            .ALKIS_Objektart = Objektart_OA_zu_ComboboxIndex(cmbALKIS_OA.SelectedIndex)

            .Punktnummer = Me.txtPNR.Text

            'hier erfolgt die Einzelpunktverwaltung
            'nur Lage mit ist_Alt_Lage = True
            '                        
            With _Lagen_aktueller_Punkt(0)   'also Lage 0
                ' Position data goes into the first entry of _Lagen_aktueller_Punkt, which must
                ' exist before this call.
                .Lagestatus = CStr(cmbLST.SelectedItem)
                .ALKIS_Genauigkeitsstufe = Me.txtALKIS_Genauigkeit.Text
                .ALKIS_Description = Me.txtALKIS_Description.Text
                .ALKIS_Koordinatenstatus = Me.txtALKIS_Koordstatus.Text
                ' CDbl relies on the numeric fields holding a value that converts to Double;
                ' otherwise the conversion throws.
                .X = CDbl(Me.txtX.Value)
                .Y = CDbl(Me.txtY.Value)
                .ist_Alt_Lage = True  'Voraussetzung für Punkteliste, die an Berechnung zu übergeben ist!
            End With

            ' A height is written when the point already has heights or a height status is chosen.
            ' If the point has no height yet, an empty one is added first, and only Höhen(0) is
            ' filled.
            If ((_Höhen_aktueller_Punkt.Count > 0 OrElse cmbHST.SelectedItem <> "")) Then

                'nur Höhe mit ist_Alt_Höhe = True
                If (.Höhen.Count = 0) Then
                    .Höhen.Add(New Höhe)
                End If
                ' Only the first height is overwritten. Any other heights of the point are left as
                ' they are.
                With .Höhen(0)
                    .Höhenstatus = CStr(cmbHST.SelectedItem)
                    .ci = CDbl(Me.txtZ.Value)
                    .ist_Alt_Höhe = True 'Voraussetzung für Punkteliste, die an Berechnung zu übergeben ist!
                End With
            End If

            '
            'eventuell vorhandene Lagen aus vorher angezeigtem Punkt müssen berücksichtigt werden!
            '--> gucken ob Punktnummer neu schon vorhanden!
            '
            Dim PNR As String = .Punktnummer
            Dim I As Integer
            ' Searches for another point with the number just entered, so that its positions and
            ' heights can be merged in.
            Dim Punkt_vorhanden As Punkt = Ermittle_Punkt_zu_PNR(PNR, -1)

            ' If no point with this number exists, Punkt_aktuell is returned as filled above.
            If Not Punkt_vorhanden Is Nothing Then
                With Punkt_vorhanden
                    'Wenn LSt. bereits vorhanden, dann hier andere Behandlung erforderlich (noch nicht vorgesehen)
                    For I = 0 To .Lagen.Count - 1
                        ' If the found point already has an old position, nothing is merged and
                        ' the current point is returned unchanged. A merge happens only when all
                        ' of its positions are new.
                        If .Lagen(I).ist_Alt_Lage Then
                            Return Punkt_aktuell
                        End If
                    Next


                    ' Lagen und Höhen in Punkt_neu eintragen
                    ' (bereits aus obiger Prüfung i.o. Lage vorhanden und alle Lagen neu, so können Lagen dazugefügt werden!)
                    Punkt_aktuell.ID = Punkt_vorhanden.ID
                    ' The current point takes over the ID of the found point, and that point's
                    ' positions and heights are appended after the current point's own entries.
                    Punkt_aktuell.Lagen.AddRange(.Lagen)
                    Punkt_aktuell.Höhen.AddRange(.Höhen)

                End With
            End If
        End With
        Return Punkt_aktuell
    End Function

    ''' <summary>
    ''' Objekte aus Dialog auslesen und für Rückgabe in Globale Liste übertragen,
    ''' bei dieser Funktion gibt es keine Felder für Höhenstatus und Höhe,
    ''' demzufolge bleiben die Felder unbearbeitet!!!
    ''' </summary>
    Public Function EinzelLage_aus_Dialog() As Lage
        '
        'Einzellage
        '

        With Lage_aktuell
            ' Every field on the position tab is copied onto Lage_aktuell. The object is flagged
            ' as old data and returned.
            .Lagestatus = CStr(cmbLagen_LST.SelectedItem)
            .ALKIS_Genauigkeitsstufe = Me.txtLagenALKIS_Genauigkeit.Text
            .ALKIS_Description = Me.txtLagenALKIS_Description.Text
            .ALKIS_Koordinatenstatus = Me.txtLagenALKIS_Koordstatus.Text
            .X = CDbl(Me.txtLagen_X.Value)
            .Y = CDbl(Me.txtLagen_Y.Value)
            .ist_Alt_Lage = True  'Voraussetzung für Punkteliste, die an Berechnung zu übergeben ist!
        End With
        Return Lage_aktuell
    End Function

    ''' <summary>
    ''' Objekte aus Dialog auslesen und für Rückgabe in Globale Liste übertragen
    ''' </summary>
    Public Function EinzelHöhe_aus_Dialog() As Höhe
        '
        'Feld IstpunktH wird nur für Dialog Eingabe benötigt, hier erfolgt Einzelverwaltung!!!
        'nur Höhe mit ist_Alt_Höhe = True
        '

        With Höhe_aktuell
            ' Only the status and the height value come from the dialog. The object is flagged as
            ' old data and returned.
            .Höhenstatus = CStr(cmbHöhen_HST.SelectedItem)
            .ci = CDbl(Me.txtHöhen_Z.Value)
            .ist_Alt_Höhe = True ' Voraussetzung für Punkteliste, die an Berechnung zu übergeben ist!
        End With
        Return Höhe_aktuell
    End Function


#End Region

#Region "Feldprüfungen"

    ''' <summary>
    '''Prüfungen der Felder, die noch nicht geprüft sind 
    ''' </summary>
    Private Sub txtPNR_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR.LostFocus
        ' The check is skipped while the form is hidden or after the toolbar reported a cancel, so
        ' leaving the field by closing or cancelling shows no duplicate message.
        If Me.Visible AndAlso Not _Toolbar_Abgebrochen Then
            ' On failure the number field is selected and focused again, so the user stays on it
            ' until the number is unique.
            If Not Punktnummer_doppelt_Prüfung() Then
                Me.DetailView1.SelectedItem = Me.txtPNR
                Me.txtPNR.SetFocus()
                Exit Sub
            End If
        End If
    End Sub

#End Region

#Region "Pagingitem"
    Private Sub DetailView1_ItemChanged(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemChanged
        Dim Schreibgeschützt As Boolean

        ' The read-only flag is read from whichever of the three item kinds was changed; any other
        ' item type counts as writable.
        If TypeOf e.item Is ItemTextBox_MideVo Then
            Schreibgeschützt = DirectCast(e.item, ItemTextBox_MideVo).ReadOnly
        ElseIf TypeOf e.item Is ItemNumeric_MideVo Then
            Schreibgeschützt = DirectCast(e.item, ItemNumeric_MideVo).ReadOnly
        ElseIf TypeOf e.item Is ItemLink_MideVo Then
            Schreibgeschützt = DirectCast(e.item, Resco.Controls.DetailView.ItemTextBox).ReadOnly
        End If

        ' Clearing the selection keeps read-only items from staying selected.
        If Schreibgeschützt Then Me.DetailView1.SelectedItem = Nothing
    End Sub

    Private Sub DetailView1_PageChanging(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.PageChangeEventArgs) Handles DetailView1.PageChanging
        ' Page 3 acts as a button. The page it was left from is remembered, and the point matrix
        ' is then opened as a modal dialog.
        If e.NewPageIndex = 3 Then
            _Reiter_vor_Grafik = e.OldPageIndex

            Form_Dispose_x86(myfrmPunktmatrix)
            If myfrmPunktmatrix Is Nothing Then
                myfrmPunktmatrix = New GEO_mobile.frmPunktmatrix(Nothing, 0)
            End If

            ' The matrix shows the filter result in filter mode and otherwise the global list. It
            ' does not use the local Punkte list.
            myfrmPunktmatrix.ReInit(If(Filter_Modus, Filter_Punkte, Globale_Objekte.Punkte), 0, True, False, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)

            myfrmPunktmatrix.ShowDialog()

            Form_Dispose_x86(myfrmPunktmatrix)
        End If

    End Sub

    Private Sub DetailView1_PageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailView1.PageChanged
        ' A value of -1 means no return is pending. Otherwise the view goes back to the tab that
        ' was active before the graphic tab, and the marker is cleared.
        If _Reiter_vor_Grafik >= 0 Then
            Me.DetailView1.CurrentPageIndex = _Reiter_vor_Grafik
            _Reiter_vor_Grafik = -1
        End If
    End Sub

#End Region

#Region "P_Liste aufteilen"

    ''' <summary>
    ''' Punkte in ALT und NEU auftrennen
    ''' </summary>
    ''' <param name="Punkteliste">Punkteliste</param>
    Private Shared Sub Punkte_in_ALT_und_NEU_auftrennen(ByRef Punkteliste As List(Of Punkt))
        ' The list is emptied and rebuilt in place from a snapshot, so the caller's list object
        ' keeps its identity and the point order is kept.
        Dim myPunkte_gesamt As New List(Of Punkt)
        Dim myPunkte_Alt As Punkt
        Dim myPunkte_NEU As Punkt

        ' The snapshot is needed because Punkteliste is cleared on the next line and refilled
        ' while myPunkte_gesamt is read.
        myPunkte_gesamt.AddRange(Punkteliste)
        Punkteliste.Clear()
        Punkteliste.TrimExcess()

        'Prüfen, ob noch alle Punkte als Einzelpunkte vorliegen, dann aus globaler Variable Punkte löschen und Einzelpunkte in diese Liste aufnehmen (Punkteliste ist bereits vorher geleert worden)
        Dim Punkt_vorhanden As Boolean
        Dim Punkt_fehlt As Boolean

        ' Each point is classified by its positions: whether it has any old ones and whether it
        ' has any new ones.
        For i = 0 To myPunkte_gesamt.Count - 1

            Punkt_vorhanden = False
            Punkt_fehlt = False
            For j = 0 To myPunkte_gesamt.Item(i).Lagen.Count - 1
                If myPunkte_gesamt.Item(i).Lagen.Item(j).ist_Alt_Lage Then
                    Punkt_vorhanden = True
                Else
                    Punkt_fehlt = True
                End If
            Next

            ' Only mixed points are split. Points with only old positions, only new positions, or
            ' no positions are kept as they are. Because split entries are never mixed, a second
            ' run changes nothing.
            If Punkt_vorhanden AndAlso Punkt_fehlt Then  'Punkt muss aufgesplittet werden, es sind ALT und NEU vorhanden

                ' Both halves start as copies of the original, then lose all positions and heights
                ' before being refilled by flag.
                myPunkte_Alt = myPunkte_gesamt(i).Kopie
                myPunkte_NEU = myPunkte_gesamt(i).Kopie
                myPunkte_Alt.Lagen.Clear()
                myPunkte_Alt.Lagen.TrimExcess()
                myPunkte_Alt.Höhen.Clear()
                myPunkte_Alt.Höhen.TrimExcess()
                myPunkte_NEU.Lagen.Clear()
                myPunkte_NEU.Lagen.TrimExcess()
                myPunkte_NEU.Höhen.Clear()
                myPunkte_NEU.Höhen.TrimExcess()

                '
                'Lagen auftrennen
                '
                For j = 0 To myPunkte_gesamt.Item(i).Lagen.Count - 1
                    ' For example, point 100 with positions [old, new] and heights [old] becomes
                    ' an old entry with one position and one height, and a new entry with one
                    ' position and no heights.
                    If myPunkte_gesamt.Item(i).Lagen.Item(j).ist_Alt_Lage Then
                        myPunkte_Alt.Lagen.Add(myPunkte_gesamt.Item(i).Lagen.Item(j))
                    Else
                        myPunkte_NEU.Lagen.Add(myPunkte_gesamt.Item(i).Lagen.Item(j))
                    End If
                Next

                '
                'Höhen auftrennen
                '
                For j = 0 To myPunkte_gesamt.Item(i).Höhen.Count - 1
                    ' Heights are split by their own ist_Alt_Höhe flag, separately from how the
                    ' positions were split.
                    If myPunkte_gesamt.Item(i).Höhen.Item(j).ist_Alt_Höhe Then
                        myPunkte_Alt.Höhen.Add(myPunkte_gesamt.Item(i).Höhen.Item(j))
                    Else
                        myPunkte_NEU.Höhen.Add(myPunkte_gesamt.Item(i).Höhen.Item(j))
                    End If
                Next

                ' The old half is inserted directly before the new half, where the original point
                ' stood.
                Punkteliste.Add(myPunkte_Alt)
                Punkteliste.Add(myPunkte_NEU)
            Else
                ' Points that are not split are re-added unchanged, in their original order.
                Punkteliste.Add(myPunkte_gesamt(i))
            End If
        Next

    End Sub

#End Region


    ''' <summary>
    ''' Zum anderen Punkt (Alt bzw. Neu) mit gleicher Punktnummer springen
    ''' </summary>
    Private Sub cmdSpringe_zu_NeuAlt_Punkt_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdSpringe_zu_NeuAlt_Punkt.Clicked
        ' Finds the first other entry with the same point number. After the split, that is the old
        ' or new counterpart of the current point.
        For i = 0 To Punkte.Count - 1
            ' For example, with A 100 at index 0 and N 100 at index 1, pressing the button on
            ' index 0 moves to index 1, and pressing it again moves back. If no other entry has
            ' this number, nothing happens.
            If Punkte.Item(i).Punktnummer = Punkt_aktuell.Punktnummer AndAlso i <> Position_Punkt Then
                Position_Punkt = i
                Me.Punkt_anzeigen(False)
                Exit For
            End If
        Next
    End Sub

End Class
