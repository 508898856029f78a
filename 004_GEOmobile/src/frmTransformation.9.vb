' Drives the point-number fields of a transformation form, checks the old point number against the
' stored points, and saves or reloads the transformation as a Berechnung made of
' Berechnungsschritt records. Typing in a number field recolours its link, and leaving it runs the
' check, which can open myfrmPunktBearbeitung to create a missing point or position. Saving goes
' in a fixed order: Berechnung_Anlegen, then one Transformation_Ausgangswerte step built from the
' Grid_Paßpunkte rows, then one Transformation step per Neupunkt in _Neupunkte.
' Initialisiere_Berechnung reverses this by rebuilding the grid and _Neupunkte from the stored
' steps before calling Berechnen. The saving and recompute methods do nothing while
' _Polarpunkt_Transformation is set.
Option Explicit On
Imports System.Resources
Imports NorbeTia
Imports NorbeTia.Basis
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Berechnungen

Partial Public Class frmTransformation
    Inherits MideVo_Controls.Form


    ''' <summary>
    ''' Colours the link red when Ermittle_Punkt_zu_PNR returns a point for the number and black
    ''' when it returns Nothing, so red marks a number that already exists.
    ''' </summary>
    Private Shared Sub PNR_vorhanden_Markierung(ByRef cmd_Control As ItemLink_MideVo, ByVal PNR As String)
        Dim prüfp As Punkt = Ermittle_Punkt_zu_PNR(PNR, -1)
        If prüfp IsNot Nothing Then
            cmd_Control.TextForeColor = Color.Red
        Else
            cmd_Control.TextForeColor = Color.Black
        End If
    End Sub
    ''' <summary>
    ''' Sets _txt_PNR_alt_geändert so the LostFocus handler can tell an actual edit from merely
    ''' entering and leaving the field.
    ''' </summary>
    Private Sub txtPNR_alt_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_alt.Changed
        PNR_vorhanden_Markierung(cmdPNR_alt, CStr(txtPNR_alt.Value))
        _txt_PNR_alt_geändert = True
    End Sub
    Private Sub txtPNR_alt_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_alt.LostFocus
        ' At cmbEinzel_oder_Gruppe index 0 the field is marked, checked and marked again, because
        ' the check may reset the value to "0" or create the point, and either changes the colour.
        If cmbEinzel_oder_Gruppe.SelectedIndex = 0 Then
            PNR_vorhanden_Markierung(cmdPNR_alt, CStr(txtPNR_alt.Value))
            txtPNR_alt_Prüfe_PNR()
            PNR_vorhanden_Markierung(cmdPNR_alt, CStr(txtPNR_alt.Value))
            ' The old number is copied into txtPNR_neu only after a real edit, so tabbing through
            ' the field leaves a separately typed new number alone.
            If _txt_PNR_alt_geändert Then
                txtPNR_neu.Value = txtPNR_alt.Value
            End If
        Else
            Neupunktseite_Anzahl_gefundene_Punkte_aktualisieren()
        End If
        ' The flag is cleared on every focus loss in both branches, so the next copy needs a fresh
        ' edit.
        _txt_PNR_alt_geändert = False
    End Sub
    Private Sub txtPNR_neu_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_neu.Changed
        PNR_vorhanden_Markierung(cmdPNR_neu, CStr(txtPNR_neu.Value))
    End Sub
    Private Sub txtPNR_neu_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_neu.LostFocus
        ' The input is corrected before marking, so the colour reflects the corrected number and
        ' not the raw text.
        Punktnummerneingabe_prüfen_und_korrigieren(txtPNR_neu)
        PNR_vorhanden_Markierung(cmdPNR_neu, CStr(txtPNR_neu.Value))
        Neupunktseite_Anzahl_gefundene_Punkte_aktualisieren()
    End Sub
    ''' <summary>
    ''' _txtPNR_alt_Prüfung_läuft guards against re-entry while the dialogs below are open; every
    ''' early exit clears it, and if one path left it set, every later check would return at once.
    ''' </summary>
    Private Sub txtPNR_alt_Prüfe_PNR()
        If _txtPNR_alt_Prüfung_läuft = True Then Exit Sub
        _txtPNR_alt_Prüfung_läuft = True
        ' These two early exits apply only outside _Bearbeiten_Modus; Initialisiere_Berechnung
        ' sets that mode, and then the check runs even while a keystroke is being handled or the
        ' form is hidden.
        If _Bearbeiten_Modus = False Then
            If _Verarbeite_Tastendruck Then
                _txtPNR_alt_Prüfung_läuft = False
                Exit Sub
            End If
            If Not Me.Visible Then
                _txtPNR_alt_Prüfung_läuft = False
                Exit Sub
            End If
        End If

        'Prüfen, ob der Einfachheit halber LST, HST und Geständeanschluß auch gleich abgefragt werden sollen.
        Dim Einzelpunkt As Punkt = Nothing
        Dim Einzelhöhe As Höhe = Nothing
        Dim Einzellage As Lage = Nothing
        ' Any exception from assigning the trimmed text is ignored, and the check goes on with
        ' whatever value the field holds.
        Try
            txtPNR_alt.Value = txtPNR_alt.Text.Trim
        Catch ex As Exception
        End Try
        ' An empty field becomes "0", and "0" means no point, so the method ends here without a
        ' lookup or dialog.
        If txtPNR_alt.Text = "" Then
            txtPNR_alt.Value = "0"
        End If
        If txtPNR_alt.Text.Trim = "0" Then
            _txtPNR_alt_Prüfung_läuft = False
            Exit Sub
        End If

        Einzelpunkt = Ermittle_Punkt_zu_PNR(txtPNR_alt.Text, -1)
        If Einzelpunkt IsNot Nothing Then
            ' The Tag flag picks the current-only or the ALT-only lookup; the same Tag is later
            ' stored as PNR1_istAltpunkt. If Einzellage is still Nothing after this call, the
            ' ElseIf below treats the point as lacking a position with cmbLST_alt's status.
            If Not txtPNR_alt.Tag Then
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Einzelpunkt, Einzellage, Einzelhöhe, cmbLST_alt.Text, "", False, True, True)
            Else
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Einzelpunkt, Einzellage, Einzelhöhe, cmbLST_alt.Text, "", False, True, True)
            End If
        End If

        If Einzelpunkt Is Nothing Then
            ' Unknown number: the user is asked whether to enter the point now; a refusal resets
            ' the field to "0", reselects it and clears the guard.
            If Abfrage_Punktdaten_jetzt_eingeben(txtPNR_alt.Text, Abfrage_Punktdaten_Art.Punkt, Nothing) = False Then
                txtPNR_alt.Value = "0"
                Me.DetailView1.SelectedItem = txtPNR_alt
                txtPNR_alt.SetFocus()
                _txtPNR_alt_Prüfung_läuft = False
                Exit Sub
            End If
            Dim Prüfpunkt As New Punkt
            Prüfpunkt.Punktnummer = txtPNR_alt.Text
            ' The new Punkt is used as if it already holds one Lage, while Höhen may be empty,
            ' hence the Count check only for heights.
            Prüfpunkt.Lagen.Item(0).Lagestatus = cmbLST_alt.Text
            If Prüfpunkt.Höhen.Count > 0 Then
                Prüfpunkt.Höhen.Item(0).Höhenstatus = Parameter.HST
            End If

            ' The dialog opens with 0 as the second ReInit argument here, and with 1 in the
            ' position-only branch below.
            myfrmPunktBearbeitung.ReInit(Prüfpunkt, 0, Nothing, False, False)
            If myfrmPunktBearbeitung.ShowDialog = DialogResult.OK Then
                ' On OK the dialog's point, its first Lage and its first Höhe (or Nothing if it
                ' has none) are taken and published through Punkt_Global_aktualisieren. Cancel
                ' resets the field and falls through to the guard reset at the end.
                Einzelpunkt = myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog()
                Einzellage = Einzelpunkt.Lagen.Item(0)
                If Einzelpunkt.Höhen.Count > 0 Then
                    Einzelhöhe = Einzelpunkt.Höhen.Item(0)
                Else
                    Einzelhöhe = Nothing
                End If
                Punkt_Global_aktualisieren(Einzelpunkt, False, False, -1)
            Else
                'Abbrechen wurde gedrückt. Das Textbox-Feld soll als aktiv markiert werden.
                txtPNR_alt.Value = "0"
                Me.DetailView1.SelectedItem = txtPNR_alt
                txtPNR_alt.SetFocus()
            End If
        ElseIf Einzellage Is Nothing Then
            ' The point exists but no fitting position was found: the same question is asked for a
            ' Lage with the status from cmbLST_alt.
            If Abfrage_Punktdaten_jetzt_eingeben(txtPNR_alt.Text, Abfrage_Punktdaten_Art.Lage, cmbLST_alt.Text) = False Then
                txtPNR_alt.Value = "0"
                Me.DetailView1.SelectedItem = txtPNR_alt
                txtPNR_alt.SetFocus()
                _txtPNR_alt_Prüfung_läuft = False
                Exit Sub
            End If
            Dim Prüfpunkt As New Punkt
            Prüfpunkt.Punktnummer = txtPNR_alt.Text
            Prüfpunkt.Lagen.Item(0).Lagestatus = cmbLST_alt.Text
            If Prüfpunkt.Höhen.Count > 0 Then
                Prüfpunkt.Höhen.Item(0).Höhenstatus = Parameter.HST
            End If

            myfrmPunktBearbeitung.ReInit(Prüfpunkt, 1, Nothing, False, False)
            If myfrmPunktBearbeitung.ShowDialog = DialogResult.OK Then
                Einzellage = myfrmPunktBearbeitung.EinzelLage_aus_Dialog()
                ' On OK only the new Lage is appended to the existing point, and the point is
                ' published again, so its other data stays as it was.
                Einzelpunkt.Lagen.Add(Einzellage)
                Punkt_Global_aktualisieren(Einzelpunkt, False, False, -1)
            Else
                'Abbrechen wurde gedrückt. Das Textbox-Feld soll als aktiv markiert werden.
                txtPNR_alt.Value = "0"
                Me.DetailView1.SelectedItem = txtPNR_alt
                txtPNR_alt.SetFocus()
                _txtPNR_alt_Prüfung_läuft = False
                Exit Sub
            End If
        End If

        _txtPNR_alt_Prüfung_läuft = False
    End Sub

    Private Sub Berechnung_Anlegen()
        ' Creates and saves a Berechnung only once, and only for MeßstapelIndex > 0; with index 0
        ' or less, _Berechnung_zum_Bearbeiten stays Nothing.
        If _Berechnung_zum_Bearbeiten Is Nothing AndAlso MeßstapelIndex > 0 Then
            _Berechnung_zum_Bearbeiten = New Berechnung(CStr(MeßstapelIndex), Berechnung.Typdefinitionen.Transformation)
            _Berechnung_zum_Bearbeiten.Speichern()
        End If
    End Sub
    Private Sub Berechnung_Ausgangswerte_Punktlisten_initialisieren()
        ' The three lists are cleared first and then filled in step, so index i of each list
        ' always describes the same grid row.
        _PNR_Liste_Ursprung.Clear()
        _PNR_Liste_Ziel.Clear()
        _PNR_Liste_Aktiv.Clear()

        'Paßpunkteliste
        If Grid_Paßpunkte.Rows.Count > 0 Then
            Dim X2 As Integer
            Dim Y2 As Integer
            ' The active cell is moved to (0,0) and back to its saved row and column, and the grid
            ' refreshed, before the rows are read; the user's cell position is the same
            ' afterwards.
            X2 = Grid_Paßpunkte.ActiveRowIndex
            Y2 = Grid_Paßpunkte.ActiveColumnIndex
            Grid_Paßpunkte.ActivateCell(0, 0)
            Grid_Paßpunkte.ActivateCell(X2, Y2)
            Grid_Paßpunkte.Refresh()

            For X = 0 To Grid_Paßpunkte.Rows.Count - 1
                ' A row is dropped only when both column 1 and column 2 are "" or "0": ("0","12")
                ' is kept, ("","0") is dropped.
                If Grid_Paßpunkte.Rows(X).Item(1) = "" OrElse Grid_Paßpunkte.Rows(X).Item(1) = "0" Then
                    If Grid_Paßpunkte.Rows(X).Item(2) = "" Then Continue For
                    If Grid_Paßpunkte.Rows(X).Item(2) = "0" Then Continue For
                End If
                _PNR_Liste_Ursprung.Add(CStr(Grid_Paßpunkte.Rows(X).Item(1)))
                _PNR_Liste_Ziel.Add(CStr(Grid_Paßpunkte.Rows(X).Item(2)))
                ' Column 3 counts as active only for the exact text "True"; any other value is
                ' stored as "0".
                If Grid_Paßpunkte.Rows(X).Item(3) = "True" Then
                    _PNR_Liste_Aktiv.Add("1")
                Else
                    _PNR_Liste_Aktiv.Add("0")
                End If
            Next
        End If

    End Sub
    Private Sub Berechnung_Ausgangswerte_Speichern()
        ' The step in _Berechnung_Ausgangswerte is reused when it exists, so repeated saves update
        ' one step instead of adding new ones; a new step is built only the first time.
        If _Polarpunkt_Transformation Then Exit Sub

        'zuerst die Trafo-Ausgangswerte eintragen
        If _Berechnung_zum_Bearbeiten Is Nothing Then Berechnung_Anlegen()

        Dim BS As Berechnungsschritt
        BS = _Berechnung_Ausgangswerte
        If _Berechnung_Ausgangswerte Is Nothing Then
            BS = New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.Transformation_Ausgangswerte)
        End If

        Berechnung_Ausgangswerte_Punktlisten_initialisieren()
        ' The lists are joined with ", " here, and Initialisiere_Berechnung splits them again on
        ' ",".
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ursprung_Liste, Generic_List_zu_String(_PNR_Liste_Ursprung, ", "))
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ziel_Liste, Generic_List_zu_String(_PNR_Liste_Ziel, ", "))
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_aktiv_Liste, Generic_List_zu_String(_PNR_Liste_Aktiv, ", "))

        ' The Altpunkt flags come from _ist_Altpunkt_Ursprung and _ist_Altpunkt_Ziel, not from the
        ' grid, so their length follows those lists and not the rows kept by the filter above.
        Dim _PNR_Liste_Ursprung_ist_Altpunkt As New List(Of String)
        For X = 0 To _ist_Altpunkt_Ursprung.Count - 1
            _PNR_Liste_Ursprung_ist_Altpunkt.Add(If(_ist_Altpunkt_Ursprung.Item(X), "1", "0"))
        Next
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ursprung_ist_Altpunkt_Liste, Generic_List_zu_String(_PNR_Liste_Ursprung_ist_Altpunkt, ", "))
        Dim _PNR_Liste_Ziel_ist_Altpunkt As New List(Of String)
        For X = 0 To _ist_Altpunkt_Ziel.Count - 1
            _PNR_Liste_Ziel_ist_Altpunkt.Add(If(_ist_Altpunkt_Ziel.Item(X), "1", "0"))
        Next
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ziel_ist_Altpunkt_Liste, Generic_List_zu_String(_PNR_Liste_Ziel_ist_Altpunkt, ", "))
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.LST_Lagestatus, cmbLST_alt.Text)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.LST_Lagestatus_Ziel, Parameter.LST)
        ' Restklaffen is stored as the combobox index and Maßstab as its text; the reload sets the
        ' index directly and looks up the text.
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_Restklaffen_verteilen, CStr(cmbRestklaffenVerteilen.SelectedIndex))
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_Maßstab, cmbMaßstab.Text)
        BS.Speichern(Nothing)
        ' The saved step is cached, which is what makes later calls reuse it.
        _Berechnung_Ausgangswerte = BS

    End Sub
    Private Sub Berechnung_zu_aktuellem_Punkt_Speichern()
        If _Polarpunkt_Transformation Then Exit Sub
        ' The order is the Berechnung, then the Ausgangswerte step, then the point step, because
        ' each step needs _Berechnung_zum_Bearbeiten.ID.
        If _Berechnung_zum_Bearbeiten Is Nothing Then Berechnung_Anlegen()
        If _Berechnung_Ausgangswerte Is Nothing Then Berechnung_Ausgangswerte_Speichern()

        Dim TP As Neupunkt = _Neupunkte(Position_aktuell)
        Dim BS As Berechnungsschritt
        BS = New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.Transformation)
        ' The Neupunkt's stored step ID is reused, and after saving BS.ID is written back into
        ' _Neupunkte, so the next save of the same point carries that ID.
        BS.ID = TP.Berechnungsschritt_ID
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Datum, CStr(Now))
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Einzelpunkt_oder_Punktgruppe, CStr(TP.Einzel_oder_Gruppe_SelectedIndex))
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, CStr(CInt(TP.Punktcode)))
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, TP.PNR_alt)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2, TP.PNR_neu)
        ' The Altpunkt flag is read from the txtPNR_alt control's Tag, not from the Neupunkt, so
        ' it reflects what is currently on screen.
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, CStr(txtPNR_alt.Tag))
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart, TP.ABM)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description, TP.DES)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit, TP.GST)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus, TP.KST)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart, TP.OA)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode, TP.SY)
        BS.Speichern(Nothing)
        _Neupunkte(Position_aktuell).Berechnungsschritt_ID = BS.ID

        BS.Speichern(Nothing)


    End Sub
    ''' <summary>
    ''' Loads a stored Berechnung for editing: setting _Bearbeiten_Modus first makes the old-number
    ''' check run during the reload, and the method ends by calling Berechnen and showing either the
    ''' results page or the current Neupunkt.
    ''' </summary>
    Public Sub Initialisiere_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung, Optional ByVal Automatikmodus_nur_Ergebnisse_anzeigen As Boolean = False)
        Cursor_Waitcursor()
        _Bearbeiten_Modus = True
        _Berechnung_zum_Bearbeiten = Berechnung_zum_Bearbeiten

        Me.DetailView1.BackgroundImage = Image_Korrekturmodus

        Combobox_optionale_Punktcodes_ergänzen(cmbNeupunkt_Art, Berechnungsschritt.Typdefinitionen_BS.Transformation, 1)
        Leeren()
        Me.DetailView1.Pages(0).Show()

        _Neupunkte.Clear()
        _Neupunkte.TrimExcess()

        'LST-Combobox
        LST_Combobox_füllen()

        'Höhen-Anschlüsse der Pages sollen noch nicht skaliert werden
        If Skalierungsfaktor_Y = 1 AndAlso _itmFüller_Seite_2_Ausgangshöhe = -1 Then
            _itmFüller_Seite_2_Ausgangshöhe = Me.itmFüller_Seite2.Height
            _GridPaßpunkte_Start_Location_Y = Grid_Paßpunkte.Location.Y
        End If

        Dim BSe = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)

        Dim BS As Integer

        Dim Liste_PNR_Ursprung As List(Of String)
        Dim Liste_PNR_Ziel As List(Of String)
        Dim Liste_PNR_aktiv As List(Of String)
        Dim Liste_PNR_Ursprung_ist_Altpunkt As List(Of String)
        Dim Liste_PNR_Ziel_ist_Altpunkt As List(Of String)


        Dim Punkt_Index As Integer
        Dim Gefundener_Neupunkt As Neupunkt

        ' Steps are handled in the order getBerechnungsschritte returns them: an Ausgangswerte
        ' step refills the grid, and each Transformation step appends one Neupunkt in that order.
        If BSe.Count > 0 Then
            For BS = 0 To BSe.Count - 1
                If BSe(BS).Typ = Berechnungsschritt.Typdefinitionen_BS.Transformation_Ausgangswerte Then
                    _Berechnung_Ausgangswerte = BSe(BS)
                    Liste_PNR_Ursprung = String_zu_Generic_List(BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ursprung_Liste), ",")
                    Liste_PNR_Ziel = String_zu_Generic_List(BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ziel_Liste), ",")
                    Liste_PNR_aktiv = String_zu_Generic_List(BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_aktiv_Liste), ",")
                    Liste_PNR_Ursprung_ist_Altpunkt = String_zu_Generic_List(BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ursprung_ist_Altpunkt_Liste), ",")
                    Liste_PNR_Ziel_ist_Altpunkt = String_zu_Generic_List(BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ziel_ist_Altpunkt_Liste), ",")

                    ' The flag is raised while code sets the LST combobox; if the stored status is
                    ' not in the list and the list has items, the first item is selected.
                    _LST_Combobox_wird_per_Code_geändert = True
                    If Combobox_FindeWert(cmbLST_alt, BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.LST_Lagestatus)) = False Then
                        If cmbLST_alt.Items.Length > 0 Then
                            cmbLST_alt.SelectedIndex = 0
                        End If
                    End If

                    _LST_Combobox_wird_per_Code_geändert = False


                    'Paßpunkteliste aktualisieren
                    If Liste_PNR_Ursprung.Count > 0 Then
                        'Paßpunkteliste
                        For Punkt_Index = 0 To Liste_PNR_Ursprung.Count - 1
                            ' Each stored pair appends one grid row at Rows.Count - 1. The
                            ' Altpunkt flags are looked up by that row number, not by Punkt_Index,
                            ' and only when the stored list is long enough; otherwise they keep
                            ' the values set when the row was added.
                            Neue_Paßpunkteingabe_hinzufügen()
                            If Liste_PNR_Ursprung_ist_Altpunkt.Count > Grid_Paßpunkte.Rows.Count - 1 Then
                                _ist_Altpunkt_Ursprung.Item(Grid_Paßpunkte.Rows.Count - 1) = If(Liste_PNR_Ursprung_ist_Altpunkt(Grid_Paßpunkte.Rows.Count - 1) <> "1", False, True)
                            End If
                            If Liste_PNR_Ziel_ist_Altpunkt.Count > Grid_Paßpunkte.Rows.Count - 1 Then
                                _ist_Altpunkt_Ziel.Item(Grid_Paßpunkte.Rows.Count - 1) = If(Liste_PNR_Ziel_ist_Altpunkt(Grid_Paßpunkte.Rows.Count - 1) <> "1", False, True)
                            End If
                            ' Each value is written into the row data and the editing text box
                            ' with the cursor at the end, and then
                            ' Grid_Paßpunkte_SelectionChanging is called directly. This runs the
                            ' same handling as manual entry, first for the origin column and then
                            ' for the target column.
                            Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.Rows.Count - 1, 0)
                            Grid_Paßpunkte.Rows(Grid_Paßpunkte.ActiveRowIndex).StringData(1) = Liste_PNR_Ursprung(Punkt_Index)
                            Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.Rows.Count - 1, 1)
                            Grid_Paßpunkte.Rows(Grid_Paßpunkte.ActiveRowIndex).StringData(1) = Liste_PNR_Ursprung(Punkt_Index)
                            Grid_Paßpunkte.EditingTextBox.Text = Liste_PNR_Ursprung(Punkt_Index)
                            Grid_Paßpunkte.EditingTextBox.SelectionStart = Grid_Paßpunkte.EditingTextBox.TextLength
                            Grid_Paßpunkte_SelectionChanging(Grid_Paßpunkte, New System.EventArgs)
                            Grid_Paßpunkte.Rows(Grid_Paßpunkte.ActiveRowIndex).StringData(2) = Liste_PNR_Ziel(Punkt_Index)
                            Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.Rows.Count - 1, 2)
                            Grid_Paßpunkte.Rows(Grid_Paßpunkte.ActiveRowIndex).StringData(2) = Liste_PNR_Ziel(Punkt_Index)
                            Grid_Paßpunkte.EditingTextBox.Text = Liste_PNR_Ziel(Punkt_Index)
                            Grid_Paßpunkte.EditingTextBox.SelectionStart = Grid_Paßpunkte.EditingTextBox.TextLength
                            Grid_Paßpunkte_SelectionChanging(Grid_Paßpunkte, New System.EventArgs)
                            ' Only "0" restores an inactive row; any other stored value, including
                            ' a missing entry's text, becomes "True".
                            Grid_Paßpunkte.Rows(Grid_Paßpunkte.ActiveRowIndex).StringData(3) = If(Liste_PNR_aktiv(Punkt_Index) = "0", "False", "True")
                        Next Punkt_Index
                    End If
                    ' After the loop the last row's target cell is activated and put into edit
                    ' mode, leaving the grid ready for further input.
                    Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.Rows.Count - 1, 1)
                    Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.Rows.Count - 1, 2)
                    Grid_Paßpunkte.EditSelectedCell()
                    Grid_Paßpunkte.Refresh()

                    cmbRestklaffenVerteilen.SelectedIndex = CInt(BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_Restklaffen_verteilen))
                    Combobox_FindeWert(cmbMaßstab, BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_Maßstab))
                    _Seite1_dirty = False
                ElseIf BSe(BS).Typ = Berechnungsschritt.Typdefinitionen_BS.Transformation Then
                    Gefundener_Neupunkt = New Neupunkt
                    ' The Neupunkt is rebuilt field by field from the step. Its step ID is kept,
                    ' so saving this point again targets the same step.
                    Gefundener_Neupunkt.Punktcode = CType(BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index), Berechnungsschritt.mögliche_Punktcodes)
                    Gefundener_Neupunkt.PNR_alt = BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                    Gefundener_Neupunkt.PNR_neu = BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)
                    Gefundener_Neupunkt.ABM = BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)
                    Gefundener_Neupunkt.DES = BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)
                    Gefundener_Neupunkt.GST = BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)
                    Gefundener_Neupunkt.HST = BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.HST_Höhenstatus)
                    Gefundener_Neupunkt.KST = BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)
                    Gefundener_Neupunkt.LST = BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.LST_Lagestatus)
                    Gefundener_Neupunkt.OA = BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)
                    Gefundener_Neupunkt.OA_SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(Gefundener_Neupunkt.OA)
                    Gefundener_Neupunkt.SY = BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)
                    Gefundener_Neupunkt.Einzel_oder_Gruppe_SelectedIndex = CInt(BSe(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Einzelpunkt_oder_Punktgruppe))
                    Gefundener_Neupunkt.Berechnungsschritt_ID = BSe(BS).ID

                    _Neupunkte.Add(Gefundener_Neupunkt)
                End If
            Next
        End If


        ' At least one Neupunkt always exists after loading: the last loaded one becomes current,
        ' or a blank one is added at position 0.
        If _Neupunkte.Count > 0 Then
            Position_aktuell = _Neupunkte.Count - 1
        Else
            _Neupunkte.Add(New Neupunkt)
            Position_aktuell = 0
        End If

        Me.DetailView1.Focus()
        _Seite1_dirty = False
        Berechnen()
        ' In automatic mode only the results page is shown, and pages 0 and 2 plus the parameters
        ' are locked through Trafo_nur_Ergebnisse_anzeigen.
        If Automatikmodus_nur_Ergebnisse_anzeigen Then
            Trafo_nur_Ergebnisse_anzeigen(True)
            Me.DetailView1.Pages(1).Show()
            Me.cmdTransformation.SetFocus()
        Else
            Aktuellen_Neupunkt_anzeigen()
            Me.DetailView1.Pages(2).Show()
            Me.cmdHinzu.Focus()
        End If
        Cursor_Default()
    End Sub
    Private Sub Trafo_nur_Ergebnisse_anzeigen(ByVal nur_Ergebnisse As Boolean)
        ' Hides the paging items of pages 0 and 2 and disables Maßstab and Restklaffen, so the
        ' parameters behind the shown results cannot be changed; False undoes all of it.
        _Trafo_nur_Ergebnisse_anzeigen = nur_Ergebnisse
        Me.DetailView1.Pages(0).PagingItem.Visible = Not nur_Ergebnisse
        Me.DetailView1.Pages(2).PagingItem.Visible = Not nur_Ergebnisse
        Me.cmbMaßstab.Enabled = Not nur_Ergebnisse
        Me.cmbRestklaffenVerteilen.Enabled = Not nur_Ergebnisse
    End Sub

    Private Sub Punkte_neu_berechnen()
        If _Polarpunkt_Transformation Then Exit Sub
        ' Does nothing for the polar variant or an empty list. Otherwise it first takes over edits
        ' from the displayed point, so they are not lost when other points are shown.
        If _Neupunkte.Count <= 0 Then Exit Sub
        Cursor_Waitcursor()

        'zuerst eventuell änderung der Koordinaten übernehmen
        Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)

        ' The transformation is computed once, and then each Neubestimmung point is made current,
        ' shown, recomputed and written back. Points with other codes are left untouched, and
        ' Position_aktuell ends on the last recomputed point.
        Berechnen()

        Dim TP_Index As Integer
        For TP_Index = 0 To _Neupunkte.Count - 1
            'Punkte neu bestimmen
            Select Case _Neupunkte(TP_Index).Punktcode
                Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    Position_aktuell = TP_Index
                    Aktuellen_Neupunkt_anzeigen()
                    Berechnung_Neupunkt_Koordinaten(Nothing)
                    Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
            End Select


        Next TP_Index


        Cursor_Default()


    End Sub

End Class
