' Handles the parameter form's events for choosing position and height status entries, map
' projection settings, total station and GNSS connection options. Selecting an LST or HST looks up
' the matching entry in the project lists and fills the dependent fields. Edits to those fields
' are written back into the same entries. The shared flag _anzeige_wird_aufgebaut marks
' programmatic refills so the write-back handlers skip them. Total station type and interface
' choices drive which radio, Bluetooth and placeholder items are enabled or visible, and polar
' defaults are saved and restored through RegWrite_MIDEVO and RegRead_MIDEVO under one section.
Option Explicit On
Option Infer On

Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Tachymeter
Imports Resco.Controls.DetailView

Imports NorbeTia.Formeln
Imports NorbeTia.GlobaleTypen

Partial Public Class frmParameter
    Inherits MideVo_Controls.Form

#Region "Grundlegende Funktionen"
    ''' <summary>
    ''' Fills the projection fields from the project position status whose LST equals the combo's
    ''' selected item, then recalculates; it returns silently when nothing is selected or no entry
    ''' matches.
    ''' </summary>
    Private Sub LST_gewechselt()
        If cmbLST.SelectedIndex = -1 Then Return
        Dim myLage As Lagestatus = Nothing
        Dim i As Integer
        If _Lagestaten_Projekt.Count > 0 Then
            ' Linear search; the first entry with a matching LST wins, so duplicate LST names in
            ' the project list resolve to the earliest one.
            For i = 0 To _Lagestaten_Projekt.Count - 1
                If _Lagestaten_Projekt(i).LST = cmbLST.SelectedItem Then
                    myLage = _Lagestaten_Projekt(i)
                    Exit For
                End If
            Next
        End If
        If myLage Is Nothing Then Return
        cmbVorschrift.SelectedIndex = CInt(myLage.Abbildungsvorschrift)
        txtmittlRechtswert.Value = myLage.mittlerer_Rechtswert
        txtmittlGelHöhe.Value = myLage.mittlere_Gelände_Höhe
        txtErdradius.Value = myLage.Erdradius
        ' Index 0 is set before the lookup, so it stays selected if Combobox_FindeWert does not
        ' select a match and the previous status's value does not carry over.
        cmbFehlergrenze.SelectedIndex = 0
        Combobox_FindeWert(cmbFehlergrenze, myLage.Fehlergrenze)
        Berechnen()
    End Sub

    Private Sub cmbHST_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbHST.Changed
        ' While the list is open, intermediate selections are ignored; the refill runs once the
        ' combo is closed.
        If cmbHST.DroppedDown Then Return
        ' The flag makes Aktualisiere_Projekt_Höhenstatus return early while HST_gewechselt
        ' assigns cmbUndulationstabelle, so loading a status is not treated as a user edit of it.
        _anzeige_wird_aufgebaut = True
        HST_gewechselt()
        ' UpdateControl can move the view's selection, so the selected item is saved first and
        ' restored afterwards to keep the user's position.
        Dim altesSelectedItem = DetailView1.SelectedItem
        DetailView1.UpdateControl()
        DetailView1.SelectedItem = altesSelectedItem
        _anzeige_wird_aufgebaut = False
    End Sub

    Private Sub cmbHST_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbHST.LostFocus
        _anzeige_wird_aufgebaut = True
        HST_gewechselt()
        _anzeige_wird_aufgebaut = False
    End Sub

    ''' <summary>
    ''' Same lookup pattern as LST_gewechselt, but against the project height statuses; it also
    ''' shows the status description and locks the geoid table field for statuses taken from the XML
    ''' list.
    ''' </summary>
    Private Sub HST_gewechselt()
        If cmbHST.SelectedIndex = -1 Then Return
        Dim myHST As Höhenstatus = Nothing
        Dim i As Integer
        If _Höhenstaten_Projekt.Count > 0 Then
            For i = 0 To _Höhenstaten_Projekt.Count - 1
                If _Höhenstaten_Projekt(i).HST = cmbHST.SelectedItem Then
                    myHST = _Höhenstaten_Projekt(i)
                    Exit For
                End If
            Next
        End If
        If myHST Is Nothing Then Return
        ' Index 0 stands for "no table" (Aktualisiere_Projekt_Höhenstatus stores an empty string
        ' for it), so it is the selection unless the lookup finds the stored table name.
        cmbUndulationstabelle.SelectedIndex = 0
        Combobox_FindeWert(cmbUndulationstabelle, myHST.Undulationstabelle)
        itmHSTBeschreibung.Text = myHST.Bezeichner
        ' Statuses defined in the XML list keep their table fixed; only project-only statuses let
        ' the user pick one.
        cmbUndulationstabelle.Enabled = Not ist_HST_in_XML_definiert(myHST.HST)
        DetailView1.Update()
        DetailView1.Refresh()
        ' Update, Refresh and DoEvents force the new values to paint immediately instead of after
        ' the handler returns.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Returns True on the first XML height status whose HST name equals the argument; an empty XML
    ''' list gives False.
    ''' </summary>
    Private Function ist_HST_in_XML_definiert(ByVal HST As String) As Boolean
        Dim i As Integer
        For i = 0 To _Höhenstaten_aus_XML.Count - 1
            If _Höhenstaten_aus_XML(i).HST = HST Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Counterpart for position statuses; True only if some XML entry has exactly this LST name.
    ''' </summary>
    Private Function ist_LST_in_XML_definiert(ByVal LST As String) As Boolean
        Dim i As Integer
        For i = 0 To _Lagestaten_aus_XML.Count - 1
            If _Lagestaten_aus_XML(i).LST = LST Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes every projection field back into the selected project position status and
    ''' recalculates. It is skipped entirely during programmatic refills, including the Berechnen
    ''' call.
    ''' </summary>
    Private Sub Aktualisiere_Projekt_Lagestatus() Handles cmbVorschrift.Changed, cmbFehlergrenze.Changed, txtmittlGelHöhe.Changed, txtmittlRechtswert.Changed
        If _anzeige_wird_aufgebaut Then Return
        If cmbLST.SelectedIndex >= 0 Then
            If _Lagestaten_Projekt.Count > 0 Then
                Dim idxLage As Integer
                For idxLage = 0 To _Lagestaten_Projekt.Count - 1
                    If _Lagestaten_Projekt(idxLage).LST = cmbLST.SelectedItem Then
                        _Lagestaten_Projekt(idxLage).Abbildungsvorschrift = cmbVorschrift.SelectedIndex
                        _Lagestaten_Projekt(idxLage).Fehlergrenze = CStr(cmbFehlergrenze.SelectedItem)
                        _Lagestaten_Projekt(idxLage).mittlere_Gelände_Höhe = CDbl(txtmittlGelHöhe.Value)
                        _Lagestaten_Projekt(idxLage).mittlerer_Rechtswert = CDbl(txtmittlRechtswert.Value)
                        ' The radius is stored via CInt, so fractional input is rounded to a whole
                        ' number, e.g. 6380999.6 becomes 6381000.
                        _Lagestaten_Projekt(idxLage).Erdradius = CInt(txtErdradius.Value)
                        Exit For
                    End If
                Next
            End If
        End If
        Berechnen()
    End Sub

    ''' <summary>
    ''' Stores the chosen geoid table in the selected project height status; it is skipped during
    ''' programmatic refills.
    ''' </summary>
    Private Sub Aktualisiere_Projekt_Höhenstatus() Handles cmbUndulationstabelle.Changed
        If _anzeige_wird_aufgebaut Then Return
        If cmbHST.SelectedIndex >= 0 Then
            If _Höhenstaten_Projekt.Count > 0 Then
                Dim idxHöhen As Integer
                For idxHöhen = 0 To _Höhenstaten_Projekt.Count - 1
                    If _Höhenstaten_Projekt(idxHöhen).HST = cmbHST.SelectedItem Then
                        ' Index 0 is the "no table" entry and is stored as String.Empty rather
                        ' than its display text.
                        If cmbUndulationstabelle.SelectedIndex > 0 Then
                            _Höhenstaten_Projekt(idxHöhen).Undulationstabelle = CStr(cmbUndulationstabelle.SelectedItem)
                        Else
                            _Höhenstaten_Projekt(idxHöhen).Undulationstabelle = String.Empty
                        End If
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub cmbVorschrift_Changed() Handles cmbVorschrift.Changed
        ' Projection index 2 uses no mean easting or height, so both are zeroed and the scale
        ' factor header is fixed at 1.0000000. Portrait screens show the "Faktor: " label inside
        ' the header value.
        If cmbVorschrift.SelectedIndex = 2 Then
            txtmittlRechtswert.Value = 0
            txtmittlGelHöhe.Value = 0
            headerFakt.Value = "1.0000000"
            If ist_Hochformat_Bildschirm() Then
                headerFakt.Value = "Faktor: 1.0000000"
            End If
        End If
        ' CBool(If(cond, 0, 1)) yields False for index 2 and True otherwise, so these inputs are
        ' disabled only for that projection.
        txtmittlRechtswert.Enabled = CBool(If(cmbVorschrift.SelectedIndex = 2, 0, 1))
        cmdmittlRechtswert.Enabled = txtmittlRechtswert.Enabled
        txtmittlGelHöhe.Enabled = CBool(If(cmbVorschrift.SelectedIndex = 2, 0, 1))
        cmdmittlGelHöhe.Enabled = txtmittlGelHöhe.Enabled
        txtErdradius.Enabled = CBool(If(cmbVorschrift.SelectedIndex = 2, 0, 1))
        headerFakt.Enabled = CBool(If(cmbVorschrift.SelectedIndex = 2, 0, 1))
    End Sub

    ''' <summary>
    ''' Opens the multi-select helper for optional LSTs. It offers every project LST and preselects
    ''' the names currently in txtoptionale_LST.
    ''' </summary>
    Private Sub cmdAuswahl_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdAuswahl.Clicked
        Dim Werte As New List(Of String)
        If _Lagestaten_Projekt.Count > 0 Then
            For idx As Integer = 0 To _Lagestaten_Projekt.Count - 1
                Werte.Add(_Lagestaten_Projekt(idx).LST)
            Next
        End If
        ' The text is split at commas, so "A,B" preselects A and B.
        Dim akt_Werte As List(Of String) = Global.NorbeTia.Basis.Funktionen.String_zu_Generic_List(txtoptionale_LST.Text, ",")
        ' Records which item opened the shared selection helper before it is shown.
        _Auswahlhilfe_Item = cmdAuswahl
        _Auswahlhilfe_angezeigt = True
        Auswahlhilfe.init_eigene_Werteliste_Multiselect(Me, Werte, akt_Werte, "optionale LST")
        ' Show is non-modal, so this handler returns before the user has chosen anything.
        Auswahlhilfe.Show()
        Auswahlhilfe.BringToFront()
    End Sub

    ''' <summary>
    ''' The radius affects the calculation directly, so any change recalculates; this handler does
    ''' not write the radius back into the status.
    ''' </summary>
    Private Sub txtErdradius_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtErdradius.Changed
        Berechnen()
    End Sub

    ''' <summary>
    ''' Index 0 of the type combo means no instrument, and every connection control is disabled
    ''' then. The onboard type forces the TCP/IP interface and locks that combo.
    ''' </summary>
    Private Sub cmbTachymetertyp_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbTachymetertyp.Changed
        Dim bAlrinor_TPS_CTR_onboard As Boolean = False
        If cmbTachymetertyp.SelectedItem IsNot Nothing AndAlso cmbTachymetertyp.SelectedItem.ToString = Alrinor_TS_onboard.Tachymetername Then
            Combobox_FindeWert(cmbTachymeterSchnittstelle, Text_TCP_IP)
            bAlrinor_TPS_CTR_onboard = True
        End If

        ' Interface stays editable only when an instrument is chosen and it is not the onboard
        ' type; e.g. onboard selected gives If(... False, 1, 0) = 0, so disabled.
        cmbTachymeterSchnittstelle.Enabled = CBool(If(cmbTachymetertyp.SelectedIndex > 0 AndAlso bAlrinor_TPS_CTR_onboard = False, 1, 0))
        cmbSollwertabsteckung.Enabled = cmbTachymetertyp.SelectedIndex > 0
        cmbLinExzArt.Enabled = cmbTachymetertyp.SelectedIndex > 0
        chkVerbindungHalten.Enabled = cmbTachymetertyp.SelectedIndex > 0
        'Ob das Kombofeld "cmbFunkLinknummer" angezeigt wird oder nicht, 
        'entscheidet die Prozedur  " cmdTachymeterSchnittstelle_Changed"
        cmbFunkLinknummer.Enabled = (cmbTachymetertyp.SelectedIndex > 0)
        cmbFunkKanal.Enabled = (cmbTachymetertyp.SelectedIndex > 0)
        cmbFunkNetzwerkID.Enabled = (cmbTachymetertyp.SelectedIndex > 0)

        ' Enabling is touched only while the Bluetooth button is visible; its visibility is
        ' decided by the interface logic below.
        If cmdBluetooth.Visible = True Then
            cmdBluetooth.Enabled = cmbTachymetertyp.SelectedIndex > 0
        End If
        DetailView1.Refresh()
    End Sub

    ''' <summary>
    ''' On every page switch, the helper is called with the new page index to set the selection
    ''' there.
    ''' </summary>
    Private Sub DetailView1_PageChanging(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.PageChangeEventArgs) Handles DetailView1.PageChanging
        Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, False, e.NewPageIndex)
    End Sub

    ''' <summary>
    ''' Alt plus a letter on the OK or cancel button switches tabs; e.g. Alt+P gives KeyValue 80,
    ''' ChrW gives "P", lowercased to "p" for the lookup.
    ''' </summary>
    Private Sub cmdOK_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdOK.KeyDown, cmdAbbrechen.KeyDown
        If e.Alt Then
            e.Handled = True
            Dim Taste As String = ChrW(e.KeyValue).ToString.ToLower
            Detailview_Reiter_per_Tastendruck_wechseln(DetailView1, Taste)
        End If
    End Sub
#End Region

#Region "Tachymeter"
    ''' <summary>
    ''' The Bluetooth dialog is created on first use and configured for the long-range variant or a
    ''' plain total station, depending on the selected interface text.
    ''' </summary>
    Private Sub cmdBluetooth_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdBluetooth.Clicked
        If myfrmParameter_Bluetooth Is Nothing Then myfrmParameter_Bluetooth = New frmParameter_Bluetooth
        If cmbTachymeterSchnittstelle.SelectedItem.ToString = Text_ALRINOR_LongRange_Bluetooth Then
            myfrmParameter_Bluetooth.init_Gerätetyp(frmParameter_Bluetooth.Gerätetyp.Tachymeter_per_ALRINOR_LongRangeBT)
        Else
            myfrmParameter_Bluetooth.init_Gerätetyp(frmParameter_Bluetooth.Gerätetyp.Tachymeter)
        End If
        ' ShowDialog is modal, so focus is restored to the button only after the dialog closes,
        ' and only then is the form passed to Form_Dispose_x86.
        myfrmParameter_Bluetooth.ShowDialog()
        DetailView1.SelectedItem = cmdBluetooth
        cmdBluetooth.SetFocus()
        Form_Dispose_x86(myfrmParameter_Bluetooth)
    End Sub

#End Region

#Region "Lage bzw. Höhe - Mittelwerte berechnen"
    ''' <summary>
    ''' Asks for the mean terrain height of the selected HST. anzahl starts at 0, and if it is still
    ''' 0 afterwards, the "no heights found" message is shown instead of a value.
    ''' </summary>
    Private Sub cmdmittlGelHöhe_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdmittlGelHöhe.Clicked
        Dim anzahl As Integer = 0
        Dim berechneter_Wert As Double = Mittlere_Geländehöhe_zu_HST(CStr(cmbHST.SelectedItem), anzahl, Nothing)

        If anzahl > 0 Then
            ' Plausibility window from -999 to 9999 m; e.g. 10500 is reported and not offered for
            ' use.
            If berechneter_Wert < -999 OrElse berechneter_Wert > 9999 Then
                Messagebox_mit_Standardbuttons_anzeigen("Die berechnete mittlere Geländehöhe ist nicht plausibel!" & _
                                                        Environment.NewLine & Environment.NewLine & _
                                                        "Ergebnis: " & CStr(berechneter_Wert), _
                                                        Windows.Forms.MessageBoxButtons.OK, _
                                                        Windows.Forms.MessageBoxDefaultButton.Button1, _
                                                        Windows.Forms.MessageBoxIcon.Information, _
                                                        CType(-1, Windows.Forms.MessageBoxDefaultButton))
                Return
            End If
            ' The value is shown and stored with at most two decimals via "0.##", e.g. 123.456
            ' becomes 123.46.
            Dim Antwort As MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen("mittlere Geländehöhe: " & berechneter_Wert.ToString("0.##") & " m" & Environment.NewLine & Environment.NewLine & "Übernehmen?", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button2)
            If Antwort = MsgBoxResult.Yes Then txtmittlGelHöhe.Value = berechneter_Wert.ToString("0.##")
        Else
            Messagebox_mit_Standardbuttons_anzeigen("Keine Höhen zum aktuell gewählten HST gefunden.", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxIcon.None, CType(-1, Windows.Forms.MessageBoxDefaultButton))
        End If
        DetailView1.Focus()
        txtmittlGelHöhe.SetFocus()
    End Sub

    Private Sub cmdmittlRechtswert_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdmittlRechtswert.Clicked
        Dim anzahl As Integer = 0
        Dim abstand_max As Integer = 0
        ' Combines the selected LST with the optional LST list. The helper returns the mean
        ' easting already as text, and abstand_max as the largest deviation.
        Dim berechneter_Wert As String = Mittlerer_Rechtswert_zu_LST(CStr(cmbLST.SelectedItem), txtoptionale_LST.Text, anzahl, Nothing, abstand_max)
        If anzahl > 0 Then
            Dim txt As String = ""
            ' Deviations above 5 km add a warning and change the prompt to "Trotzdem übernehmen?";
            ' e.g. abstand_max 7 warns, 5 does not.
            If abstand_max > 5 Then
                txt = "ACHTUNG: der KM-Wert weicht um bis zu " & CStr(abstand_max) & " km ab!" & Environment.NewLine & Environment.NewLine
            End If
            Dim Antwort As MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen("mittlerer Rechtswert: " & berechneter_Wert & " km" & Environment.NewLine & Environment.NewLine & txt & If(txt = "", "Übernehmen?", "Trotzdem übernehmen?"), Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button2)
            If Antwort = MsgBoxResult.Yes Then txtmittlRechtswert.Value = berechneter_Wert
        Else
            Messagebox_mit_Standardbuttons_anzeigen("Keine Lagen zu den aktuell gewählten LSTs gefunden.", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxIcon.None, CType(-1, Windows.Forms.MessageBoxDefaultButton))
        End If
        DetailView1.Focus()
        txtmittlRechtswert.SetFocus()
    End Sub
#End Region

#Region "Der Button für BT-Setup schaltet sich einen Sekundenbruchteil zu früh ein. Deshalb den Button beim Verlassen der CmB_Schnittstelle einschalten."
    ''' <summary>
    ''' Shared by the type and interface combos. Once the sending combo is closed, it runs the same
    ''' visibility logic as leaving the field.
    ''' </summary>
    Private Sub cmbTachymeterSchnittstelle_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbTachymetertyp.Changed, cmbTachymeterSchnittstelle.Changed
        If TypeOf sender Is ItemCombobox_MideVo Then
            If CType(sender, ItemCombobox_MideVo).DroppedDown = False Then
                cmbTachymeterSchnittstelle_LostFocus(sender, New Resco.Controls.DetailView.ItemEventArgs)
            End If
        End If
    End Sub

    Private Sub cmbTachymeterSchnittstelle_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbTachymetertyp.LostFocus, cmbTachymeterSchnittstelle.LostFocus
        ' Each branch below assigns visibilities directly; none depends on an earlier state.
        If cmbTachymeterSchnittstelle.SelectedItem IsNot Nothing Then
            ' Five interface texts keep the connection open by default; any other interface clears
            ' the checkbox.
            If cmbTachymeterSchnittstelle.SelectedItem = Text_Bluetooth OrElse cmbTachymeterSchnittstelle.SelectedItem = Text_Funk OrElse cmbTachymeterSchnittstelle.SelectedItem = Text_TCP_IP OrElse cmbTachymeterSchnittstelle.SelectedItem = Text_USB OrElse cmbTachymeterSchnittstelle.SelectedItem = Text_ALRINOR_LongRange_Bluetooth Then
                chkVerbindungHalten.Checked = True
            Else
                chkVerbindungHalten.Checked = False
            End If

            ' The Bluetooth setup button appears only for the two Bluetooth interfaces, and is
            ' usable only when an instrument type is chosen.
            If cmbTachymeterSchnittstelle.SelectedItem = Text_Bluetooth OrElse cmbTachymeterSchnittstelle.SelectedItem = Text_ALRINOR_LongRange_Bluetooth Then
                ItemcmdBluetooth_Platzhalter.Visible = True
                cmdBluetooth.Visible = True
                cmdBluetooth.Enabled = cmbTachymetertyp.SelectedIndex > 0
            Else
                ItemcmdBluetooth_Platzhalter.Visible = True
                cmdBluetooth.Visible = False
            End If

            If cmbTachymeterSchnittstelle.SelectedItem = Text_Funk AndAlso cmbTachymetertyp.SelectedIndex > 0 Then
                ' The link number is shown only for radio with a type name starting with "alrinor",
                ' after trimming and ignoring case.
                cmbFunkLinknummer.Visible = cmbTachymetertyp.Text.Trim.ToLower.StartsWith("alrinor")
            Else
                cmbFunkLinknummer.Visible = False
            End If

            If cmbTachymeterSchnittstelle.SelectedItem = Text_Funk AndAlso cmbTachymetertyp.SelectedIndex > 0 Then
                ' The channel is shown only for radio with a chosen type whose trimmed, lowercased
                ' name starts with a second fixed prefix; the network ID always follows the
                ' channel's visibility.
                cmbFunkKanal.Visible = cmbTachymetertyp.Text.Trim.ToLower.StartsWith("trimble")
            Else
                cmbFunkKanal.Visible = False
            End If
            cmbFunkNetzwerkID.Visible = cmbFunkKanal.Visible

            ' The placeholder fills the slot when neither radio field is shown, and this overrides
            ' the value set in the Bluetooth branch above.
            ItemcmdBluetooth_Platzhalter.Visible = Not (cmbFunkKanal.Visible OrElse cmbFunkLinknummer.Visible)
        Else
            ItemcmdBluetooth_Platzhalter.Visible = True
            cmdBluetooth.Visible = False
            cmbFunkLinknummer.Visible = False
        End If
    End Sub
#End Region

#Region "Bei Polar-, bzw. Tacheonauswahl alle entsprechenden Parameter als Default eintragen und lesen"
    ''' <summary>
    ''' Stores the seven current polar settings under the "Polar_Einstellungen_Default" section so
    ''' Polare_Einstellungen_mit_Standardeinstellungen_vorbelegen can reapply them.
    ''' </summary>
    Private Sub cmdPolar_als_Standard_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPolar_als_Standard.Clicked
        ' Werte abspeichern als Default 
        RegWrite_MIDEVO("Polar_Einstellungen_Default", "Tachymeter", cmbTachymetertyp.SelectedItem)
        RegWrite_MIDEVO("Polar_Einstellungen_Default", "Schnittstelle", cmbTachymeterSchnittstelle.SelectedItem)
        RegWrite_MIDEVO("Polar_Einstellungen_Default", "Funk_Linknummer", cmbFunkLinknummer.SelectedItem)
        RegWrite_MIDEVO("Polar_Einstellungen_Default", "Funk_Kanal", cmbFunkKanal.SelectedItem)
        RegWrite_MIDEVO("Polar_Einstellungen_Default", "Funk_NetzwerkID", cmbFunkNetzwerkID.SelectedItem)
        RegWrite_MIDEVO("Polar_Einstellungen_Default", "LinExzArt", cmbLinExzArt.SelectedItem)
        RegWrite_MIDEVO("Polar_Einstellungen_Default", "Sollwertabsteckung", cmbSollwertabsteckung.SelectedItem)
        Messagebox_mit_Standardbuttons_anzeigen("Standardwerte für die polaren Einstellungen gespeichert!", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxIcon.None, CType(-1, Windows.Forms.MessageBoxDefaultButton))
        DetailView1.SelectedItem = cmdPolar_als_Standard
        DetailView1.Focus()
    End Sub

    ''' <summary>
    ''' Each combo falls back to its first item when nothing is stored, so every combo needs at
    ''' least one item or Items(0) fails.
    ''' </summary>
    Private Sub Polare_Einstellungen_mit_Standardeinstellungen_vorbelegen()
        ' Defaultwerte nun lesen 
        Dim Standardwert As String = RegRead_MIDEVO("Polar_Einstellungen_Default", "Tachymeter", CStr(cmbTachymetertyp.Items(0)))
        ' The type is applied before the interface, so the type-change logic runs before the
        ' stored interface is selected.
        Combobox_FindeWert(cmbTachymetertyp, Standardwert)
        Standardwert = RegRead_MIDEVO("Polar_Einstellungen_Default", "Schnittstelle", CStr(cmbTachymeterSchnittstelle.Items(0)))
        ' A stored value equal to Text_ALRINOR_CTR16_Bluetooth_ALT is mapped to the long-range
        ' Bluetooth text, because the lookup must find an entry that the interface combo lists.
        If Standardwert = Text_ALRINOR_CTR16_Bluetooth_ALT Then
            Standardwert = Text_ALRINOR_LongRange_Bluetooth
        End If
        Combobox_FindeWert(cmbTachymeterSchnittstelle, Standardwert)
        Standardwert = RegRead_MIDEVO("Polar_Einstellungen_Default", "Funk_Linknummer", CStr(cmbFunkLinknummer.Items(0)))
        Combobox_FindeWert(cmbFunkLinknummer, Standardwert)
        Standardwert = RegRead_MIDEVO("Polar_Einstellungen_Default", "Funk_Kanal", CStr(cmbFunkKanal.Items(0)))
        Combobox_FindeWert(cmbFunkKanal, Standardwert)
        Standardwert = RegRead_MIDEVO("Polar_Einstellungen_Default", "Funk_NetzwerkID", CStr(cmbFunkNetzwerkID.Items(0)))
        Combobox_FindeWert(cmbFunkNetzwerkID, Standardwert)
        Standardwert = RegRead_MIDEVO("Polar_Einstellungen_Default", "LinExzArt", CStr(cmbLinExzArt.Items(0)))
        Combobox_FindeWert(cmbLinExzArt, Standardwert)
        Standardwert = RegRead_MIDEVO("Polar_Einstellungen_Default", "Sollwertabsteckung", CStr(cmbSollwertabsteckung.Items(0)))
        Combobox_FindeWert(cmbSollwertabsteckung, Standardwert)
    End Sub
#End Region

#Region "GPS-Verbdindungseinstellungen"
    ''' <summary>
    ''' The form is disabled and repainted via DoEvents while the GNSS settings are open, so it
    ''' takes no input in the meantime.
    ''' </summary>
    Private Sub cmdGNSS_Verbindung_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdGNSS_Verbindung.Clicked
        Enabled = False
        Application.DoEvents()
        Try
            ' GPS-Empfänger laden
            GPS_Antenne_initialisieren()

            ' Übergeben des ParentForm-Handle und auslösen der Verbindungseinstellungen
            Globale_Objekte.GPS_Antenne.ParentForm = Me
            Globale_Objekte.GPS_Antenne.Verbindungseinstellungen_anzeigen(Me.Handle)
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Anzeige der Antennen-Einstellungen!")
        End Try
        Enabled = True
        ' BringToFront and Activate pull the form back in front, and the selection and focus
        ' return to the GNSS button.
        BringToFront()
        Activate()

        DetailView1.SelectedItem = cmdGNSS_Verbindung
        DetailView1.Focus()
        cmdGNSS_Verbindung.SetFocus()
    End Sub
#End Region

End Class
