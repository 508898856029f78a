' Handles input on a form whose title and calculation object are for a circle and line
' intersection. Three known point numbers are entered on the first page, and a new point with its
' property fields on the second. Point-number completion, next and previous focus moves, the
' selection helper for property fields, loading and clearing all share a DetailView and a set of
' flags. _Verarbeite_Tastendruck marks changes made by the code rather than by the user.
' _PNR_wird_vervollständigt and _txtPNR_LostFocus_läuft make txtPNR_LostFocus return early, so
' that changes of selection made during completion or during lookup do not start a second lookup.
Imports System.Math
Imports Resco.Controls.DetailView
Imports MideVo_Controls
Imports Softlock
Imports Microsoft.WindowsCE

Imports NorbeTia
Imports Nini.Config

Imports NorbeTia.Basis
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Schnittstellen

Imports NorbeTia.Formeln.Formeln

Imports NorbeTia.GPS
Imports NorbeTia.GPS.Funktionen
Imports NorbeTia.GPS.GPSParameter

Partial Public Class frmKreis_Geraden_Schnitt
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Works only while DetailView1 has focus and one of the four point-number items is selected.
    ''' For the new point it first tries automatic increment, based on the previous new point's
    ''' number or on 0 for the first point; when that succeeds, the similar-number lookup is skipped
    ''' and the code jumps straight to prefilling and moving focus.
    ''' </summary>
    Private Sub PNR_Vervollständigen(Optional ByVal Liste_erzwingen As Boolean = False, _
                                     Optional ByVal Neueingabe_erzwingen As Boolean = False, _
                                     Optional ByVal automatisch_Weiterspringen As Boolean = True, _
                                     Optional ByVal übereinstimmende_PNR_auch_ohne_passenden_LST_listen As Boolean = False)
        ' While this is set, txtPNR_LostFocus exits at once, so the changes of value and selection
        ' below do not trigger point lookups half way through.
        _PNR_wird_vervollständigt = True
        Try
            If DetailView1.Focused Then
                ' Commits the pending editor text so that Value and Text below hold what was
                ' typed.
                Aktualisiere_Detailview_Werte()
                Dim Item_Neupunktnummer As Resco.Controls.DetailView.Item = DetailView1.SelectedItem
                If Item_Neupunktnummer Is txtPNR_1 OrElse Item_Neupunktnummer Is txtPNR_2 OrElse Item_Neupunktnummer Is txtPNR_3 OrElse Item_Neupunktnummer Is txtPNR_N Then
                    If Item_Neupunktnummer Is txtPNR_N Then
                        'Bei Neupunkt die Punktnummer vervollständigen ==========================================================================
                        If Position_aktuell > 0 Then
                            ' Position_aktuell - 1 is the previous entry in _Neupunkte. At
                            ' position 2, for example, the increment starts from
                            ' _Neupunkte(1).PNR.
                            If PNR_Eingabefeld_Inkrement_und_OA_Automatik(txtPNR_N, cmbOA, _Neupunkte(Position_aktuell - 1).PNR) Then
                                GoTo Punktnummernvervollständigung_und_def
                            End If
                        Else
                            If PNR_Eingabefeld_Inkrement_und_OA_Automatik(txtPNR_N, cmbOA, 0) Then
                                GoTo Punktnummernvervollständigung_und_def
                            End If
                        End If
                    End If
                    If Item_Neupunktnummer Is txtPNR_N Then
                        ' The point code decides on lookup: Ignorieren always skips it, and
                        ' Neubestimmung skips it unless the caller asked to list matching numbers
                        ' even without a matching LST.
                        Select Case Punktcode_in_Combobox
                            Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                                GoTo Punktnummernvervollständigung_und_def
                            Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                                If übereinstimmende_PNR_auch_ohne_passenden_LST_listen = False Then
                                    GoTo Punktnummernvervollständigung_und_def
                                End If
                        End Select
                    End If
                    ' Marks the Value changes below as made by the code; outside edit mode,
                    ' txtPNR_LostFocus returns early while this is set.
                    _Verarbeite_Tastendruck = True
                    ' Empty or "0" means no number was entered, so no lookup is done.
                    If Not (Item_Neupunktnummer.Text = "" OrElse Item_Neupunktnummer.Text = "0") Then
                        If Not Neueingabe_erzwingen Then
                            If Item_Neupunktnummer Is txtPNR_N Then
                                ' New points pass the listing flag and False as the last argument.
                                ' Known points pass their Tag instead, which Leeren sets to False
                                ' and which txtPNR_LostFocus uses to choose between current and
                                ' ALT position data.
                                Item_Neupunktnummer.Value = Ermittle_Ähnliche_PNR(Item_Neupunktnummer.Value, Nothing, True, Liste_erzwingen, False, "", übereinstimmende_PNR_auch_ohne_passenden_LST_listen, False)
                            Else
                                Item_Neupunktnummer.Value = Ermittle_Ähnliche_PNR(Item_Neupunktnummer.Value, Nothing, True, Liste_erzwingen, True, "", False, Item_Neupunktnummer.Tag)
                            End If
                        End If
                        'Vervollständigen
                        If Item_Neupunktnummer.Text = "" Then
                            Item_Neupunktnummer.Value = "0"
                        End If
                    End If
                    _Verarbeite_Tastendruck = False
                    ' txtPNR_LostFocus returns early while either flag is set, so both are cleared
                    ' before the item's Changed and LostFocus events are raised by hand.
                    _PNR_wird_vervollständigt = False
                    Dim myE As New Resco.Controls.DetailView.ItemEventArgs
                    Item_Neupunktnummer.OnChanged(Item_Neupunktnummer, myE)
                    Item_Neupunktnummer.OnLostFocus(Item_Neupunktnummer, myE)

' Also reached directly when automatic increment filled the number or the point code skips the
' lookup.
Punktnummernvervollständigung_und_def:
                    ' Property fields are prefilled only when the new-point number differs from
                    ' the one last prefilled. Completing the same number again therefore keeps the
                    ' user's edits in SY, ABM, OA, GST, KST and DES. Nothing covers the first run.
                    If Item_Neupunktnummer Is txtPNR_N AndAlso (_PNR_N_zuletzt_in_Vervollständigung Is Nothing OrElse Not _PNR_N_zuletzt_in_Vervollständigung = Item_Neupunktnummer.Value) Then
                        _PNR_N_zuletzt_in_Vervollständigung = Item_Neupunktnummer.Value
                        PNR_Eigenschaftsfelder_vorbelegen(Item_Neupunktnummer.Value, Item_Neupunktnummer.Tag, txtSY, txtABM, cmbOA, txtGST, txtKST, txtDES)
                    End If
                    ' Moves on only for a real number: PNR_1 to PNR_2, PNR_2 to PNR_3, PNR_3 to
                    ' the page-switch button, and the new point to the add button. Otherwise the
                    ' same item stays selected.
                    If automatisch_Weiterspringen Then
                        If Not (Item_Neupunktnummer.Text = "" OrElse Item_Neupunktnummer.Text = "0") Then
                            _Verarbeite_Tastendruck = False
                            If Item_Neupunktnummer Is txtPNR_1 Then
                                DetailView1.SelectedItem = txtPNR_2
                            ElseIf Item_Neupunktnummer Is txtPNR_2 Then
                                DetailView1.SelectedItem = txtPNR_3
                            ElseIf Item_Neupunktnummer Is txtPNR_3 Then
                                DetailView1.SelectedItem = cmdSeiteWechseln
                            ElseIf Item_Neupunktnummer Is txtPNR_N Then
                                cmdHinzu.Focus()
                            End If
                            _Verarbeite_Tastendruck = True
                        Else
                            DetailView1.SelectedItem = Item_Neupunktnummer
                        End If
                    Else
                        DetailView1.SelectedItem = Item_Neupunktnummer
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are shown to the user and are not rethrown.
            Fehlerdialog(ex, "Fehler beim Vervollständigen der PNR!")
        End Try
        ' Runs after the Try block as well, so the completion flag is cleared even when an
        ' exception was caught.
        _PNR_wird_vervollständigt = False
    End Sub

    ''' <summary>
    ''' Saves the selected item, commits editor values with UpdateControl and then selects the same
    ''' item again. With Events_ignorieren, _Verarbeite_Tastendruck is True during the update and
    ''' False afterwards.
    ''' </summary>
    Private Sub Aktualisiere_Detailview_Werte(Optional ByVal Events_ignorieren As Boolean = True)
        If Events_ignorieren = True Then _Verarbeite_Tastendruck = True
        Dim local_selected_Item As Object = DetailView1.SelectedItem
        DetailView1.UpdateControl()
        DetailView1.SelectedItem = local_selected_Item
        If Events_ignorieren = True Then _Verarbeite_Tastendruck = False
    End Sub

    ''' <summary>
    ''' Moves to the next input field, but not while the current point-number field (or, for PNR_1,
    ''' the last selected one) is empty or "0". From cmbOA, focus goes straight to the add button.
    ''' </summary>
    Private Sub Nächstes_Control()
        'Focus auf das erste leere Eingabefeld setzen
        Aktualisiere_Detailview_Werte()

        If DetailView1.SelectedItem Is txtPNR_1 OrElse _Zuletzt_Selektiertes_Control Is txtPNR_1 Then
            If txtPNR_1.Text.Trim = "0" Then Exit Sub 'Tritt ein, wenn zuerst Selektieren ausgelöst wurde, dann Vervollständigen, macht aber keinen Sinn!
            If txtPNR_1.Text.Trim = "" Then Exit Sub
        End If
        If DetailView1.SelectedItem Is txtPNR_2 Then
            If txtPNR_2.Text.Trim = "0" Then Exit Sub 'Tritt ein, wenn zuerst Selektieren ausgelöst wurde, dann Vervollständigen, macht aber keinen Sinn!
            If txtPNR_2.Text.Trim = "" Then Exit Sub
        End If
        If DetailView1.SelectedItem Is txtPNR_3 Then
            If txtPNR_3.Text.Trim = "0" Then Exit Sub 'Tritt ein, wenn zuerst Selektieren ausgelöst wurde, dann Vervollständigen, macht aber keinen Sinn!
            If txtPNR_3.Text.Trim = "" Then Exit Sub
        End If
        If DetailView1.SelectedItem Is txtPNR_N Then
            If txtPNR_N.Text.Trim = "0" Then Exit Sub 'Tritt ein, wenn zuerst Selektieren ausgelöst wurde, dann Vervollständigen, macht aber keinen Sinn!
            If txtPNR_N.Text.Trim = "" Then Exit Sub
        End If
        If DetailView1.SelectedItem Is cmbOA Then
            cmdHinzu.Focus()
            Exit Sub
        End If

        ' The second argument is False here and True in Vorheriges_Control, which selects the
        ' direction of the move. The result is not used.
        Dim gefunden As Boolean = Detailview_Focus_NächstesControl(DetailView1, False, True, False)
        'Zurücksetzen, falls Neupunktnummer VOR Rechtswinkel kein Focus erhalten sollte ...
        If _Zuletzt_Selektiertes_Control Is txtPNR_1 Then
            If txtPNR_1.Text.Trim = "0" OrElse txtPNR_1.Text.Trim = "" Then
                DetailView1.SelectedItem = txtPNR_1
                Exit Sub
            End If
        End If
        If _Zuletzt_Selektiertes_Control Is txtPNR_2 Then
            If txtPNR_2.Text.Trim = "0" OrElse txtPNR_2.Text.Trim = "" Then
                DetailView1.SelectedItem = txtPNR_2
                Exit Sub
            End If
        End If
        If _Zuletzt_Selektiertes_Control Is txtPNR_3 Then
            If txtPNR_3.Text.Trim = "0" OrElse txtPNR_3.Text.Trim = "" Then
                DetailView1.SelectedItem = txtPNR_3
                Exit Sub
            End If
        End If
        If _Zuletzt_Selektiertes_Control Is txtPNR_N Then
            If txtPNR_N.Text.Trim = "0" OrElse txtPNR_N.Text.Trim = "" Then
                DetailView1.SelectedItem = txtPNR_N
                Exit Sub
            End If
        End If
        ' Cleared so that later calls do not pull focus back to an old field.
        _Zuletzt_Selektiertes_Control = Nothing
    End Sub

    ''' <summary>
    ''' Moves to the previous field and clears the last-selected control, so Nächstes_Control will
    ''' not jump back to it.
    ''' </summary>
    Private Sub Vorheriges_Control()
        Dim gefunden As Boolean = Detailview_Focus_NächstesControl(DetailView1, True, True, False)
        _Zuletzt_Selektiertes_Control = Nothing
    End Sub


    ''' <summary>
    ''' Opens the selection helper for six property items, passing the helper type, the target item,
    ''' the current value and a caption. For any other item the flag is set back to False and
    ''' nothing is shown. _Auswahlhilfe_Item records the target for Auswahlhilfe_geschlossen.
    ''' </summary>
    Private Sub Auswahlhilfe_anzeigen()
        _Auswahlhilfe_angezeigt = False
        _Auswahlhilfe_Item = DetailView1.SelectedItem
        _Auswahlhilfe_angezeigt = True
        If _Auswahlhilfe_Item Is txtABM Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Abmarkungsarten, txtABM, Me, -1, txtABM.Value, "Abmarkungsart")
        ElseIf _Auswahlhilfe_Item Is cmbOA Then
            ' For the object type, the current value passed is the result of
            ' Objektart_OA_zu_ComboboxIndex applied to the combobox's selected index.
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.UnterstuetzeAlkisPunktObjekte, cmbOA, Me, -1, Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(cmbOA.SelectedIndex), "Objektart")
        ElseIf _Auswahlhilfe_Item Is txtSY Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, txtSY, Me, -1, txtSY.Value, "Symbolcode")
        ElseIf _Auswahlhilfe_Item Is txtGST Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe, txtGST, Me, -1, txtGST.Value, "Genauigkeit")
        ElseIf _Auswahlhilfe_Item Is txtKST Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Koordinatenstatus, txtKST, Me, -1, txtKST.Value, "Koord.-Status")
        ElseIf _Auswahlhilfe_Item Is txtDES Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Herkunft, txtDES, Me, -1, txtDES.Value, "Herkunft")
        Else
            _Auswahlhilfe_angezeigt = False
        End If
        If _Auswahlhilfe_angezeigt = True Then
            Auswahlhilfe.Show()
            Auswahlhilfe.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' On OK, Gewählte_Kennung is written into the text items, while for cmbOA Gewählte_Bezeichnung
    ''' is mapped back to a combobox index. Whatever the result, selection and focus return to the
    ''' item the helper was opened for.
    ''' </summary>
    Private Sub Auswahlhilfe_geschlossen() Handles Auswahlhilfe.Fenster_geschlossen
        If Auswahlhilfe.DialogResult = DialogResult.OK Then
            If _Auswahlhilfe_Item Is txtABM Then
                txtABM.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is cmbOA Then
                cmbOA.SelectedIndex = Objektart_ComboboxIndex_zu_OA(Auswahlhilfe.Gewählte_Bezeichnung)
            ElseIf _Auswahlhilfe_Item Is txtSY Then
                txtSY.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtGST Then
                txtGST.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtKST Then
                txtKST.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtDES Then
                txtDES.Value = Auswahlhilfe.Gewählte_Kennung
            End If
        End If
        DetailView1.SelectedItem = _Auswahlhilfe_Item
        If Not DetailView1.SelectedItem Is Nothing Then DetailView1.SelectedItem.SetFocus()
        DetailView1.Focus()
        _Auswahlhilfe_angezeigt = False
    End Sub


    ''' <summary>
    ''' KeyPreview lets the form see key presses before its controls do. In edit mode the save icons
    ''' are hidden and Leeren is not called, so the values already loaded are kept.
    ''' </summary>
    Private Sub frmGeraden_Parallelen_Schnitt_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.KeyPreview = True
        Skalieren(Me, 0, 0)
        'MDE drück Tasten ab... diese Routine kümmert sich drum.
        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

        ' Adds the optional point codes for the circle and line intersection step to the new-point
        ' type combobox.
        Combobox_optionale_Punktcodes_ergänzen(cmbNeupunktArt, Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt, 1)

        TABLET_numerische_Tastatur_anzeigen()
        Speichern_aktiv = Parameter.Vorwahl_BerechnungSpeichern_interpretiert

        ItemPicture_Speichern1.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern2.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern11.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern12.Visible = Not _Bearbeiten_Modus

        If Not Me._Bearbeiten_Modus Then
            ' Pads the title with one space per unit of the rounded X scale factor, in front of
            ' the seven fixed spaces. A factor of 2, for example, gives nine leading spaces; on
            ' portrait screens the padding is trimmed off again below.
            HeaderTitel.Label = String_anhand_Zeichen_und_Anzahl(" ", CInt(RoundAwayFromZero(Skalierungsfaktor_X, 0))) & "       Schnitt, Gerade-Kreis"
        Else
            HeaderTitel.Label = "Schnitt, Gerade-Kreis"
        End If
        'bei Hochformat nicht skalieren
        If ist_Hochformat_Bildschirm() Then
            HeaderTitel.Label = HeaderTitel.Label.Trim()
        End If
        ' The new-point page shows the same title as the first page.
        HeaderNeupunkte.Label = HeaderTitel.Label
        If Not Me._Bearbeiten_Modus Then Leeren()
    End Sub

    ''' <summary>
    ''' The known-point page is cleared when Nur_Seite_n is 0 or 1, and the new-point page when it
    ''' is 0 or 2, but Reset (True by default) clears both. To clear only one page, a caller must
    ''' pass Reset False, for example Leeren(False, 2). Reset also starts a fresh calculation and a
    ''' fresh new-point list.
    ''' </summary>
    Private Sub Leeren(Optional ByVal Reset As Boolean = True, Optional ByVal Nur_Seite_n As Integer = 0)
        _Neupunkt_Anzeige_wird_aufgebaut = True
        If Nur_Seite_n = 0 OrElse Nur_Seite_n = 1 OrElse Reset Then
            _Zuletzt_Selektiertes_Control = Nothing

            Header1Pkt_X.Label = ""
            Header1Pkt_Y.Label = ""
            Header2Pkt_X.Label = ""
            Header2Pkt_Y.Label = ""
            Header3Pkt_X.Label = ""
            Header3Pkt_Y.Label = ""

            Header1Pkt_X.LabelBackColor = Color.Transparent
            Header1Pkt_Y.LabelBackColor = Color.Transparent
            Header2Pkt_X.LabelBackColor = Color.Transparent
            Header2Pkt_Y.LabelBackColor = Color.Transparent
            Header3Pkt_X.LabelBackColor = Color.Transparent
            Header3Pkt_Y.LabelBackColor = Color.Transparent

            lbS_1_2.Text = ""
            lbDX.Text = ""
            lbDY.Text = ""

            txtPNR_1.Value = ""
            txtPNR_2.Value = ""
            txtPNR_3.Value = ""

            ' Tag False makes txtPNR_LostFocus read current position data, not ALT data.
            txtPNR_1.Tag = False
            txtPNR_2.Tag = False
            txtPNR_3.Tag = False

            _Punkt(0) = Nothing
            _Punkt(1) = Nothing
            _Punkt(2) = Nothing

            _Punkt_Höhen(0) = Nothing
            _Punkt_Höhen(1) = Nothing
            _Punkt_Höhen(2) = Nothing

            _Punkt_Lagen(0) = Nothing
            _Punkt_Lagen(1) = Nothing
            _Punkt_Lagen(2) = Nothing
        End If

        If (Nur_Seite_n = 2) OrElse (Nur_Seite_n = 0) OrElse Reset Then
            _Zuletzt_Selektiertes_Control = Nothing

            txtPNR_N.Value() = Nothing
            txtRaute1.Value() = Nothing
            txtRadius.Value() = Nothing
            txtSY.Value() = Nothing
            txtABM.Value() = Nothing
            txtDES.Value() = Nothing
            txtGST.Value() = Nothing
            txtKST.Value() = Nothing

            ' Object type falls back to the first combobox entry.
            cmbOA.SelectedIndex = 0
            lbYX.Text = ""
            lbZ.Text = ""
            txtPNR_N.LabelForeColor = Color.Black

        End If

        If Reset Then
            _Zuletzt_Selektiertes_Control = Nothing

            _Berechnung = New Global.NorbeTia.Formeln.Formeln.KreisGeradenschnitt
            DetailView1.CurrentPageIndex = 0
            ' The list is refilled with one empty Neupunkt, so that position 0 is valid when
            ' Aktuellen_Neupunkt_anzeigen runs.
            _Neupunkte.Clear()
            _Neupunkte.Add(New Neupunkt)
            Position_aktuell = 0
            DetailView1.SelectedItem = txtPNR_1
            txtPNR_1.SetFocus()

        End If
        Aktuellen_Neupunkt_anzeigen()
        _Neupunkt_Anzeige_wird_aufgebaut = False
    End Sub

#Region "PNR"
    ''' <summary>
    ''' Resolves a point-number item to a Punkt, Lage and Höhe, which are returned ByRef, and fills
    ''' the X/Y headers. Unknown numbers can be entered in the point dialog, and known points
    ''' without a position can get one. On cancel the field becomes "0" and gets focus back.
    ''' txtPNR_Control_nach_OK is the item focused after a new point is entered.
    ''' </summary>
    Private Sub txtPNR_LostFocus(ByVal txtPNR_Control As Resco.Controls.DetailView.Item, ByVal Header_X As Resco.Controls.DetailView.Item, ByVal Header_Y As Resco.Controls.DetailView.Item, ByVal txtPNR_Control_nach_OK As Resco.Controls.DetailView.Item, ByRef Punkt_Objekt As Punkt, ByRef Punkt_Objekt_Lage As Lage, ByRef Punkt_Objekt_Höhe As Höhe)

        ' Guards against running twice at once; every exit path below clears this flag again.
        If _txtPNR_LostFocus_läuft Then Exit Sub
        _txtPNR_LostFocus_läuft = True

        ' Outside edit mode, the handler skips changes made by the code, a hidden form and the
        ' case where Neue_Berechnung_beginnen_Abfrage returns True. The completion check below
        ' applies in both modes.
        If Not _Bearbeiten_Modus Then
            If _Verarbeite_Tastendruck Then
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            Else
                If Not Me.Visible Then
                    _txtPNR_LostFocus_läuft = False
                    Exit Sub
                End If
                If (Neue_Berechnung_beginnen_Abfrage()) Then
                    _txtPNR_LostFocus_läuft = False
                    Exit Sub
                End If
            End If
        End If
        If _PNR_wird_vervollständigt Then
            _txtPNR_LostFocus_läuft = False
            Exit Sub
        End If

        Header_X.Label = ""
        Header_Y.Label = ""

        Header_X.LabelBackColor = Color.Transparent
        Header_Y.LabelBackColor = Color.Transparent

        Dim pkt As Punkt
        Try
            ' A failure while storing the trimmed text is ignored and the current value kept.
            txtPNR_Control.Value = txtPNR_Control.Text.Trim
        Catch ex As Exception
        End Try
        ' Blank is turned into "0". "0" means no point, so the outputs stay Nothing and the
        ' headers stay empty.
        If txtPNR_Control.Text = "" Then
            txtPNR_Control.Value = "0"
        End If

        ' Outputs are cleared before the lookup, so a failed lookup never leaves the previous
        ' point in place.
        Punkt_Objekt = Nothing
        Punkt_Objekt_Lage = Nothing
        Punkt_Objekt_Höhe = Nothing

        If txtPNR_Control.Text.Trim = "0" Then
            _txtPNR_LostFocus_läuft = False
            Exit Sub
        End If

        Dim Punktobj As Punkt = Ermittle_Punkt_zu_PNR(txtPNR_Control.Value, -1)
        If Not Punktobj Is Nothing Then
            Punkt_Objekt = Punktobj
            'Lage.Lage_STP=.. ermitteln und prüfen, auf Status ...
            If Not txtPNR_Control.Tag Then
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
            Else
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
            End If
        End If

        If Punkt_Objekt Is Nothing Then
            If Abfrage_Punktdaten_jetzt_eingeben(txtPNR_Control.Value, Abfrage_Punktdaten_Art.Punkt, Nothing) = False Then
                'Focus wieder zurück
                txtPNR_Control.Value = "0"
                DetailView1.SelectedItem = txtPNR_Control
                txtPNR_Control.SetFocus()
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            Else
                ' Lagen.Item(0) is used without checking the count, so a new Punkt must already
                ' contain one position. Its status comes from the default LST, and HST is set only
                ' if a height exists.
                pkt = New Punkt
                pkt.Punktnummer = txtPNR_Control.Text
                pkt.Lagen.Item(0).Lagestatus = Parameter.LST
                If pkt.Höhen.Count > 0 Then pkt.Höhen.Item(0).Höhenstatus = Parameter.HST
                ' ReInit gets 0 here for a whole new point and 1 in the position-only branch.
                myfrmPunktBearbeitung.ReInit(pkt, 0, Nothing, False, False)
                If myfrmPunktBearbeitung.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Punkt_Objekt = myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog
                    Punkt_Objekt_Lage = Punkt_Objekt.Lagen.Item(0)
                    If Punkt_Objekt.Höhen.Count > 0 Then
                        Punkt_Objekt_Höhe = Punkt_Objekt.Höhen.Item(0)
                    Else
                        Punkt_Objekt_Höhe = Nothing
                    End If
                    ' Updates the global point list so that later lookups find the point just
                    ' entered.
                    Punkt_Global_aktualisieren(Punkt_Objekt, False, False, -1)
                    ' The move of selection is marked as made by the code, and focus then goes to
                    ' the item named by the caller.
                    _Verarbeite_Tastendruck = True
                    DetailView1.SelectedItem = txtPNR_Control_nach_OK
                    _Verarbeite_Tastendruck = False
                    txtPNR_Control_nach_OK.SetFocus()
                Else
                    'Focus wieder zurück
                    txtPNR_Control.Value = "0"
                    DetailView1.SelectedItem = txtPNR_Control
                    txtPNR_Control.SetFocus()
                End If
            End If

            'Lage hinzufügen
        ElseIf Punkt_Objekt_Lage Is Nothing Then

            If Abfrage_Punktdaten_jetzt_eingeben(txtPNR_Control.Value, Abfrage_Punktdaten_Art.Lage, Nothing) = False Then
                'Focus wieder zurück
                txtPNR_Control.Value = "0"
                DetailView1.SelectedItem = txtPNR_Control
                txtPNR_Control.SetFocus()
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            Else
                pkt = New Punkt
                pkt.Punktnummer = txtPNR_Control.Text
                pkt.Lagen.Item(0).Lagestatus = Parameter.LST
                If pkt.Höhen.Count > 0 Then pkt.Höhen.Item(0).Höhenstatus = Parameter.HST
                myfrmPunktBearbeitung.ReInit(pkt, 1, Nothing, False, False)

                If myfrmPunktBearbeitung.ShowDialog() = DialogResult.OK Then

                    ' The new position from the dialog is added to the existing point, and the
                    ' global list is refreshed.
                    Punkt_Objekt_Lage = myfrmPunktBearbeitung.EinzelLage_aus_Dialog
                    'Neue Lage des Punktes dem Punkt-Objekt zuweisen und die global mögliche Punktliste updaten
                    Punkt_Objekt.Lagen.Add(Punkt_Objekt_Lage)
                    Punkt_Global_aktualisieren(Punkt_Objekt, False, False, -1)
                Else
                    'Focus wieder zurück
                    txtPNR_Control.Value = "0"
                    DetailView1.SelectedItem = txtPNR_Control
                    txtPNR_Control.SetFocus()
                    _txtPNR_LostFocus_läuft = False
                    Exit Sub
                End If
            End If
        End If
        ' Writes back the number as stored on the point and fills the Y header, then the X header,
        ' limited to _XY_Maximale_Anzahl_Zeichen. After a cancelled new-point dialog Punkt_Objekt
        ' is Nothing, so both headers stay empty.
        If Not Punkt_Objekt Is Nothing Then
            txtPNR_Control.Value = Punkt_Objekt.Punktnummer
            PNR_Eingabefeld_PunktInfo(Header_Y, False, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
            PNR_Eingabefeld_PunktInfo(Header_X, True, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
        End If
        _txtPNR_LostFocus_läuft = False
    End Sub
#End Region
End Class
