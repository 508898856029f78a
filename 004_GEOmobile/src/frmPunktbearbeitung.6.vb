' Shows the current point of a point list and its positions (Lagen) and heights (Höhen) on three
' DetailView pages, and handles the form's keyboard input. Punkt_anzeigen fills page 0 from the
' first Lage and first Höhe of the current point, then calls Lage_anzeigen and Höhe_anzeigen to
' fill pages 1 and 2 from Position_Lagen and Position_Höhen. Each display method falls back to
' empty texts, zero values and the ALT colour when there is nothing to show. The shared state
' (Punkte, Position_Punkt, Punkt_aktuell and the Lagen and Höhen lists of the current point) must
' be set before these methods run. KeyPress handles Escape, Enter, stepping of the point number,
' letter shortcuts and the decimal point. KeyDown maps device keys and arrows to navigation
' between the DetailView and toolbar items 13 and 15.
Imports System.Globalization
Imports MideVo_Controls
Imports Resco.Controls.DetailView

Partial Public Class frmPunktbearbeitung
    Inherits MideVo_Controls.Form

    ' --------- MODULVARIABLEN ----------------------------------------------------------------

    ' --------- PROZEDUREN --------------------------------------------------------------------


    '''<summary> Zeigt den markierten Punkt an ''' </summary>
    Private Sub Punkt_anzeigen(Optional ByVal Neu_Hinweis As Boolean = False)
        If Punkte.Count > 0 Then
            ' The DetailView is editable only in single-point mode; in list mode it is made
            ' read-only.
            If _Einzelpunktmodus Then
                Funktionen.Detailview_ReadOnly(DetailView1, False)
            Else
                Funktionen.Detailview_ReadOnly(DetailView1, True)
            End If
            ' PNR, ABM und OA anzeigen
            With Punkt_aktuell
                ' The jump button appears only when the point number exists both as an old and as
                ' a new point. Its caption names the counterpart: if the current point's first
                ' Lage is an old Lage, the target is the new point, otherwise the old one.
                If Punkt_als_ALT_und_NEU_Punkt_vorhanden(.Punktnummer) Then
                    If .Lagen(0).ist_Alt_Lage Then
                        cmdSpringe_zu_NeuAlt_Punkt.Text = "zu Neupu&nkt"
                    Else
                        cmdSpringe_zu_NeuAlt_Punkt.Text = "zu Altpu&nkt"
                    End If
                    cmdSpringe_zu_NeuAlt_Punkt.Visible = True
                Else
                    cmdSpringe_zu_NeuAlt_Punkt.Visible = False
                End If
                txtPNR.Text = .Punktnummer
                txtSY.Value = .Symbolcode
                txtALKIS_ABM.Text = .ALKIS_Abmarkung
                ' The object type is turned into a combobox index rather than selected by its
                ' value.
                cmbALKIS_OA.SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(.ALKIS_Objektart)
                ' Old heights are drawn in the ALT colour and new ones in the NEU colour. A point
                ' without heights gets an empty status, 0 and the ALT colour.
                If _Höhen_aktueller_Punkt.Count > 0 Then  ' zuerst die Höhe anzeigen
                    With _Höhen_aktueller_Punkt(0)
                        cmbHST.SelectedItem = .Höhenstatus
                        txtZ.Value = .ci
                        txtZ.TextForeColor = If(.ist_Alt_Höhe, Farbe_Koordinaten_ALT, Farbe_Koordinaten_NEU)
                    End With
                Else
                    cmbHST.SelectedItem = ""
                    txtZ.Value = 0
                    txtZ.TextForeColor = Farbe_Koordinaten_ALT
                End If
                ' Same pattern for the position: the first Lage fills status, ALKIS fields and
                ' X/Y, and both coordinates share one colour taken from ist_Alt_Lage.
                If _Lagen_aktueller_Punkt.Count > 0 Then
                    With _Lagen_aktueller_Punkt(0)
                        cmbLST.SelectedItem = .Lagestatus
                        txtALKIS_Genauigkeit.Text = .ALKIS_Genauigkeitsstufe
                        txtALKIS_Description.Text = .ALKIS_Description
                        txtALKIS_Koordstatus.Text = .ALKIS_Koordinatenstatus
                        txtX.Value = .X
                        txtY.Value = .Y
                        txtX.TextForeColor = If(.ist_Alt_Lage, Farbe_Koordinaten_ALT, Farbe_Koordinaten_NEU)
                        txtY.TextForeColor = txtX.TextForeColor
                    End With
                Else
                    cmbLST.SelectedItem = ""
                    txtALKIS_Genauigkeit.Text = ""
                    txtALKIS_Description.Text = ""
                    txtALKIS_Koordstatus.Text = ""
                    txtX.Value = 0
                    txtY.Value = 0
                    txtX.TextForeColor = Farbe_Koordinaten_ALT
                    txtY.TextForeColor = txtX.TextForeColor
                End If
            End With


            ' Position is shown 1-based. Example: Position_Punkt 4 with 120 points and filter on
            ' gives "Punkt 5 von 120 [F]".
            HeaderPunktePosition.Label = "Punkt " & Position_Punkt + 1 & " von " & Punkte.Count & " " &
                                            If(Neu_Hinweis, "(N)", "") & If(Filter_Modus, "[F]", "")

            ' Only exactly one uses the singular, so an empty list reads "0 Lagen" and "0 Höhen".
            HeaderLagenAnzahl.Label = If(_Lagen_aktueller_Punkt.Count = 1, "1 Lage", _Lagen_aktueller_Punkt.Count & " Lagen")
            HeaderHöhenAnzahl.Label = If(_Höhen_aktueller_Punkt.Count = 1, "1 Höhe", _Höhen_aktueller_Punkt.Count & " Höhen")
            ' On portrait screens with 1000 or more points, the label is rebuilt with the shorter
            ' "Pkt", e.g. "Pkt 1000 von 1250 ".
            If ist_Hochformat_Bildschirm() AndAlso Punkte.Count >= 1000 Then
                HeaderPunktePosition.Label = "Pkt " & Position_Punkt + 1 & " von " & Punkte.Count & " " &
                                            If(Neu_Hinweis, "(N)", "") & If(Filter_Modus, "[F]", "")
            End If
            ' Im Bearbeitungsmodus gibt es keine Navigationsreiter mehr, da die Bearbeitung eines
            ' Punktes sowieso Koord., Sobo und Höhe einschließt.
            DetailView1.Pages(3).PagingItem.Visible = (Not _Bearbeiten_Modus)
        Else
            ' With an empty list, every field is reset, the view is made read-only and the tab of
            ' page 3 is hidden, regardless of edit or single-point mode.
            cmdSpringe_zu_NeuAlt_Punkt.Visible = False
            txtPNR.Text = ""
            txtSY.Value = ""
            txtALKIS_ABM.Text = ""
            cmbALKIS_OA.SelectedItem = ""
            cmbHST.SelectedItem = ""
            cmbLST.SelectedItem = ""
            txtALKIS_Genauigkeit.Text = ""
            txtALKIS_Description.Text = ""
            txtALKIS_Koordstatus.Text = ""
            txtX.Value = 0
            txtY.Value = 0
            txtX.TextForeColor = Farbe_Koordinaten_ALT
            txtY.TextForeColor = txtX.TextForeColor
            txtZ.Value = 0
            txtZ.TextForeColor = Farbe_Koordinaten_ALT
            HeaderPunktePosition.Label = "Punkt 0 von 0"
            HeaderLagenAnzahl.Label = "0 Lagen"
            HeaderHöhenAnzahl.Label = "0 Höhen"
            Funktionen.Detailview_ReadOnly(DetailView1, True)
            DetailView1.Pages.Item(3).PagingItem.Visible = False
        End If

        ' Called in both branches so pages 1 and 2 follow the same state; they handle the empty
        ' list themselves.
        Lage_anzeigen()
        Höhe_anzeigen()

        Eingabefelder_Sperren(True)
    End Sub

    '''<summary> letzte / nächste Lage dieses Punktes anzeigen ''' </summary>
    Private Sub Lage_anzeigen(Optional ByVal Neu_Hinweis As Boolean = False)
        ' Shows the Lage at Position_Lagen, which must lie within 0..Count-1; unlike
        ' Höhe_anzeigen, no index is corrected here. Example: Position_Lagen 1 of 3 Lagen gives
        ' "Lage 2 von 3", plus " (N)" when Neu_Hinweis is set.
        Dim keine_Lage As Boolean = False
        If Punkte.Count > 0 Then
            If _Lagen_aktueller_Punkt.Count > 0 Then
                With _Lagen_aktueller_Punkt(Position_Lagen)
                    cmbLagen_LST.SelectedItem = .Lagestatus
                    txtLagenALKIS_Description.Text = .ALKIS_Description
                    txtLagenALKIS_Genauigkeit.Text = .ALKIS_Genauigkeitsstufe
                    txtLagenALKIS_Koordstatus.Text = .ALKIS_Koordinatenstatus
                    txtLagen_X.Value = .X
                    txtLagen_Y.Value = .Y
                    txtLagen_X.TextForeColor = If(.ist_Alt_Lage, Farbe_Koordinaten_ALT, Farbe_Koordinaten_NEU)
                    txtLagen_Y.TextForeColor = txtLagen_X.TextForeColor
                    HeaderLagenPosition.Label = "Lage " & Position_Lagen + 1 & " von " & _Lagen_aktueller_Punkt.Count &
                                                    If(Neu_Hinweis, " (N)", "")
                    HeaderLagenPNR.Label = "zu PNR " & Punkt_aktuell.Punktnummer
                End With
            Else
                ' Both empty cases (no points, or a point without Lage) set keine_Lage, so the
                ' reset code below exists only once.
                keine_Lage = True  ' Punkt hat keine Lage, ist nur Höhenpunkt
            End If
        Else
            keine_Lage = True
        End If
        If keine_Lage Then
            cmbLagen_LST.SelectedItem = ""
            txtLagenALKIS_Description.Text = ""
            txtLagenALKIS_Genauigkeit.Text = ""
            txtLagenALKIS_Koordstatus.Text = ""
            txtLagen_X.Value = 0
            txtLagen_Y.Value = 0
            txtLagen_X.TextForeColor = Farbe_Koordinaten_ALT
            txtLagen_Y.TextForeColor = txtLagen_X.TextForeColor
            HeaderLagenPosition.Label = "keine Lage vorhanden"
            ' This label reads Punkt_aktuell.Punktnummer even when Punkte is empty, so
            ' Punkt_aktuell has to be set in that case too.
            HeaderLagenPNR.Label = "zu PNR " & Punkt_aktuell.Punktnummer
        End If
    End Sub

    '''<summary> letzte / nächste Höhe dieses Punktes anzeigen ''' </summary>
    Private Sub Höhe_anzeigen(Optional ByVal Neu_Hinweis As Boolean = False)
        ' Shows the Höhe at Position_Höhen on page 2, with the same empty handling and colour rule
        ' as Lage_anzeigen.
        Dim keine_Höhe As Boolean = False
        If Punkte.Count > 0 Then
            If _Höhen_aktueller_Punkt.Count > 0 Then
                ' A negative position is raised to 0 before indexing; a position past the end of
                ' the list is not corrected.
                If Position_Höhen < 0 Then Position_Höhen = 0
                With _Höhen_aktueller_Punkt(Position_Höhen)
                    cmbHöhen_HST.SelectedItem = .Höhenstatus
                    txtHöhen_Z.Value = .ci
                    txtHöhen_Z.TextForeColor = If(.ist_Alt_Höhe, Farbe_Koordinaten_ALT, Farbe_Koordinaten_NEU)
                    HeaderHöhenPosition.Label = "Höhe " & Position_Höhen + 1 & " von " & _Höhen_aktueller_Punkt.Count &
                                                        If(Neu_Hinweis, " (N)", "")
                    HeaderHöhenPNR.Label = "zu PNR " & Punkt_aktuell.Punktnummer
                End With
            Else
                keine_Höhe = True ' Punkt hat keine Höhe, ist nur Lagepunkt
            End If
        Else
            keine_Höhe = True
        End If
        If keine_Höhe Then
            cmbHöhen_HST.SelectedItem = ""
            txtHöhen_Z.Value = 0
            txtHöhen_Z.TextForeColor = Farbe_Koordinaten_ALT
            HeaderHöhenPosition.Label = "keine Höhe vorhanden"
            HeaderHöhenPNR.Label = "zu PNR " & Punkt_aktuell.Punktnummer
        End If
    End Sub


    ' --------- EVENTS DER FORM UND  DER CONTROLS ----------------------------------------------


    Private Sub frmPunktbearbeitung_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' On closing, the Lagestatus cache is dropped, filter mode is reset only outside
        ' single-point mode, and the default cursor is restored if a wait cursor was active when
        ' the form was called.
        _Projekt_Lagestati_Cache = Nothing
        If Not _Einzelpunktmodus Then Filter_Modus = False
        If _Waitcursor_beim_Aufruf Then
            Cursor_Default()
            _Waitcursor_beim_Aufruf = False
        End If
    End Sub

    ' Überprüft, ob ESC - Taste etc. gedrückt wurde / nur für bisherige Nummernfelder, 
    ' die neueren Felder haben eigene Tastenverarbeitung über die Controls
    Private Sub frmPunktbearbeitung_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        ' While the selection help is shown, all key handling of this form is skipped.
        If _Auswahlhilfe_angezeigt Then Exit Sub

        ' In edit mode Escape activates toolbar item 15 instead of closing the form.
        If e.KeyChar = Chr(Keys.Escape) Then
            e.Handled = True
            If _Bearbeiten_Modus Then
                ToolbarControl1.ItemEnter(15)
            Else
                Me.Close()
            End If
        End If

        ' Anstatt Enter-Taste wird Tab simuliert
        If e.KeyChar = Chr(Keys.Enter) AndAlso
            DetailView1.Focused Then
            ' Abbruch, wenn eine zugeklappte Combobox selektiert ist
            If Detailview_Combobox_selektiert(DetailView1) Then
                ' A collapsed combobox keeps Enter for itself, so it can open. Only an open one
                ' lets Enter move on to the next field.
                If Not DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    Exit Sub
                End If
            End If
            ' In edit mode Enter moves to the next DetailView field; past the last one, focus goes
            ' to toolbar item 13. Outside edit mode Enter is not marked handled.
            If _Bearbeiten_Modus Then
                If Not Detailview_Focus_NächstesControl(DetailView1, False, True, False) Then
                    ToolbarControl1.SelectedIndex = 13
                    ToolbarControl1.Focus()
                End If
                e.Handled = True
            End If  ' Eingabe aktiv?
        End If  ' Enter

        ' In edit mode on the point-number field, + and - step the number. An empty or "0" field
        ' takes a neighbour's number: the second-to-last point if the last point is current,
        ' otherwise the last point. Example: last point "1005", another point current, "+" gives
        ' "1006".
        If e.KeyChar = "+" OrElse e.KeyChar = "-" Then
            If _Bearbeiten_Modus AndAlso
                DetailView1.SelectedItem Is txtPNR Then
                Try
                    If txtPNR.Text = "" OrElse
                    txtPNR.Text = "0" Then
                        If Punkte.Count > 1 Then
                            If Position_Punkt = Punkte.Count - 1 Then
                                ' Letzter Punkt markiert
                                If IsNumeric(Punkte.Item(Punkte.Count - 2).Punktnummer) Then
                                    ' Point numbers use "." as decimal mark, so it is swapped to
                                    ' "," before Convert.ToDecimal and back after. This suits a
                                    ' culture with "," as decimal separator, e.g. "12.5" plus one
                                    ' gives "13.5".
                                    Dim Wert_PNR As Decimal = Convert.ToDecimal(Punkte.Item(Punkte.Count - 2).Punktnummer.Replace(".", ","))
                                    Wert_PNR = Wert_PNR + If(e.KeyChar = "+", 1, -1)
                                    txtPNR.Value = Wert_PNR.ToString.Replace(",", ".")
                                End If
                            Else
                                If IsNumeric(Punkte.Item(Punkte.Count - 1).Punktnummer) Then
                                    Dim Wert_PNR As Decimal = Convert.ToDecimal(Punkte.Item(Punkte.Count - 1).Punktnummer.Replace(".", ","))
                                    Wert_PNR = Wert_PNR + If(e.KeyChar = "+", 1, -1)
                                    txtPNR.Value = Wert_PNR.ToString.Replace(",", ".")
                                End If
                            End If
                        End If
                    Else
                        If IsNumeric(txtPNR.Text) Then
                            Dim Wert_PNR As Decimal = Convert.ToDecimal(txtPNR.Text.Replace(".", ","))
                            Wert_PNR = Wert_PNR + If(e.KeyChar = "+", 1, -1)
                            ' A typed number is only replaced if the result stays above zero, so
                            ' "-" on "1" leaves the field unchanged. The neighbour-based branch
                            ' above has no such check.
                            If (Wert_PNR > 0) Then
                                txtPNR.Value = Wert_PNR.ToString.Replace(",", ".")
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
                ' Handled is set even when nothing changed or conversion failed, so + and - are
                ' never typed into the point-number field in edit mode.
                e.Handled = True
            End If
        End If

        ' "x" opens the jump-to-point dialog on any page and in any mode. The key is not marked
        ' handled, so on page 0 in edit mode it also reaches the X shortcut below.
        If Char.ToLower(e.KeyChar) = "x" Then
            Dialog_Springe_zu_PNR_anzeigen()
        End If
        ' "n" acts like a click on the jump button, but only on page 0 and while that button is
        ' visible.
        If Char.ToLower(e.KeyChar) = "n" Then
            If DetailView1.CurrentPageIndex = 0 AndAlso
               cmdSpringe_zu_NeuAlt_Punkt.Visible Then
                cmdSpringe_zu_NeuAlt_Punkt_Clicked(cmdSpringe_zu_NeuAlt_Punkt, New ItemEventArgs())
            End If
        End If

        ' Letter shortcuts work only in edit mode on pages 0 to 2. Status comboboxes are focused
        ' only when enabled; otherwise the key stays unhandled.
        If _Bearbeiten_Modus Then
            If DetailView1.CurrentPageIndex >= 0 AndAlso
                DetailView1.CurrentPageIndex <= 2 Then
                Select Case DetailView1.CurrentPageIndex
                    Case 0 ' Reiter Koordinaten Sobo und Höhen
                        ' Shortcuts apply only when nothing or one of these seven items is
                        ' selected. With focus in another field, such as txtSY, letters pass
                        ' through as input.
                        If DetailView1.SelectedItem Is Nothing OrElse
                            DetailView1.SelectedItem Is txtPNR OrElse
                            DetailView1.SelectedItem Is txtY OrElse
                            DetailView1.SelectedItem Is txtX OrElse
                            DetailView1.SelectedItem Is txtZ OrElse
                            DetailView1.SelectedItem Is cmbLST OrElse
                            DetailView1.SelectedItem Is cmbHST Then
                            ' Nur wenn noch nicht im Edit-Control, sondern noch im Control-Auswahl-Modus
                            Select Case Char.ToLower(e.KeyChar)
                                Case "p"c ' Punktnummer
                                    txtPNR.SetFocus()
                                    e.Handled = True
                                Case "s"c ' Symbolcode
                                    txtSY.SetFocus()
                                    e.Handled = True
                                Case "a"c ' ALKIS OBJ Combobox
                                    cmbALKIS_OA.SetFocus()
                                    e.Handled = True
                                Case "m"c ' ALKIS ABM
                                    txtALKIS_ABM.SetFocus()
                                    e.Handled = True
                                Case "l"c ' Lagestatus
                                    If cmbLST.Enabled Then
                                        cmbLST.SetFocus()
                                        e.Handled = True
                                    End If
                                Case "t"c ' Genauigkeitsstufe
                                    txtALKIS_Genauigkeit.SetFocus()
                                    e.Handled = True
                                Case "k"c ' Koordinatenstatus
                                    txtALKIS_Koordstatus.SetFocus()
                                    e.Handled = True
                                Case "d"c ' Description
                                    txtALKIS_Description.SetFocus()
                                    e.Handled = True
                                Case "y"c ' Gauss-Y
                                    txtY.SetFocus()
                                    e.Handled = True
                                Case "x"c ' Gauss-X
                                    txtX.SetFocus()
                                    e.Handled = True
                                Case "h"c ' Höhenstatus
                                    If cmbHST.Enabled Then
                                        cmbHST.SetFocus()
                                        e.Handled = True
                                    End If
                                Case "z"c ' Höhe
                                    txtZ.SetFocus()
                                    e.Handled = True
                            End Select
                        End If
                    ' The Lagen page offers only status, Y and X as targets.
                    Case 1 ' Seite "Lagen"
                        If DetailView1.SelectedItem Is Nothing OrElse
                            DetailView1.SelectedItem Is cmbLagen_LST OrElse
                            DetailView1.SelectedItem Is txtLagen_Y OrElse
                            DetailView1.SelectedItem Is txtLagen_X Then
                            Select Case Char.ToLower(e.KeyChar)
                                Case "l"c ' Lagenstatus Lage
                                    If cmbLagen_LST.Enabled Then
                                        cmbLagen_LST.SetFocus()
                                        e.Handled = True
                                    End If
                                Case "y"c ' Gauss-Y Lage
                                    txtLagen_Y.SetFocus()
                                    e.Handled = True
                                Case "x"c ' Gauss-X Lage
                                    txtLagen_X.SetFocus()
                                    e.Handled = True
                            End Select
                        End If
                    ' The Höhen page offers only status and height.
                    Case 2 ' Seite "Höhen"
                        If DetailView1.SelectedItem Is Nothing OrElse
                            DetailView1.SelectedItem Is cmbHöhen_HST OrElse
                            DetailView1.SelectedItem Is txtHöhen_Z Then
                            Select Case Char.ToLower(e.KeyChar)
                                Case "h"c ' Höhenstatus
                                    If cmbHöhen_HST.Enabled Then
                                        cmbHöhen_HST.SetFocus()
                                        e.Handled = True
                                    End If
                                Case "z"c ' Höhe
                                    txtHöhen_Z.SetFocus()
                                    e.Handled = True
                            End Select
                        End If
                End Select
            End If
        End If

        ' The point-number field gets its own key processing with fixed options. Other fields turn
        ' "." into "," in comma cultures by swallowing the key and sending ",", so typing "12.3"
        ' yields "12,3".
        If DetailView1.SelectedItem Is txtPNR Then
            Funktionen.PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, txtPNR, e.Handled, True, False, False, 1)
        Else
            If e.KeyChar = "." AndAlso
                NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
                e.Handled = True
                Funktionen.SendKeys(",")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles navigation keys before KeyPress sees them. Every branch that acts exits early, so
    ''' the stopwatch at the end only runs for keys not consumed here.
    ''' </summary>
    Private Sub frmPunktbearbeitung_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If _Auswahlhilfe_angezeigt Then Exit Sub

        ' [Tab] bei PDA und Einhandsteuerung (Touch) simulieren 
        If e.KeyCode <> Keys.Tab AndAlso
            Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            ' A device key mapped to the TAB function, other than the real Tab, is replaced by a
            ' sent Tab. With Shift held, the "+" prefix makes it Shift+Tab.
            e.Handled = True
            Funktionen.SendKeys((If(e.Shift, "+", "")) & "{TAB}")
            Exit Sub

        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
            e.Handled = True
            ' F6 opens the telemetry tachymeter menu for this form.
            Funktionen.Zeige_TelemetrieTachymeter_Menü(Me, False, False) ' falls TMT vorhanden.
            Exit Sub

        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F8 Then
            e.Handled = True
            ' F8 and F9 switch DetailView pages and differ only in the Boolean passed.
            Detailview_Reiter_per_F_Taste_wechseln(DetailView1, False)
            Exit Sub

        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F9 Then
            e.Handled = True
            Detailview_Reiter_per_F_Taste_wechseln(DetailView1, True)
            Exit Sub

        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            ' F10 acts as OK only while the OK button is both visible and enabled.
            If cmdOK.Visible AndAlso
                cmdOK.Enabled Then
                Toolbar_ok()
            End If
            Exit Sub

        ' Wenn [Pfeil oder Tab runter]
        ElseIf (e.KeyCode = Keys.Down) OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then
            ' Wenn [Pfeil unten] oder [Tab], dann:
            If DetailView1.Focused Then
                ' erst mal innerhalb des Detailviews versuchen ' True, wenn einen Schritt weiter möglich war
                If e.KeyCode = Keys.Down AndAlso Detailview_Combobox_selektiert(DetailView1) AndAlso
                    DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    ' Abbruch, wenn eine Combobox aufgeklappt ist, Klappen und Pfeilrunter-Eingabe erlauben!
                    ' ==> Die Combo muss vorher wieder zugeklappt werden durch Enter oder Escape
                Else
                    ' Keine Combobox oder Combo zugeklappt
                    e.Handled = True
                    ' Down or Tab moves forward in the DetailView and, after the last field, to
                    ' toolbar item 13. With an open combobox the key is left unhandled, so it
                    ' moves within the list.
                    If Not Detailview_Focus_NächstesControl(DetailView1, False, True, False) Then
                        ToolbarControl1.SelectedIndex = 13
                        ToolbarControl1.Focus()
                    End If
                End If
                Exit Sub
            ElseIf ToolbarControl1.Focused AndAlso _Bearbeiten_Modus Then
                ' In edit mode Down in the toolbar moves from item 13 to 15; other items are left
                ' alone.
                If ToolbarControl1.SelectedIndex = 13 Then
                    ToolbarControl1.SelectedIndex = 15
                End If
                Exit Sub
            End If

            ' Wenn [Pfeil oder Tab hoch]
        ElseIf (e.KeyCode = Keys.Up) OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
            ' Wenn [Pfeil hoch] oder [Shift-Tab], dann:
            If DetailView1.Focused Then
                ' Up or Shift+Tab mirrors this, but moving backward never leaves the DetailView,
                ' since the return value is ignored.
                If e.KeyCode = Keys.Up AndAlso Detailview_Combobox_selektiert(DetailView1) AndAlso
                    DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    ' Abbruch, wenn eine Combobox aufgeklappt ist, Klappen und Pfeilhoch-Eingabe erlauben!
                    ' ==> Die Combo muss vorher wieder zugeklappt werden durch Enter oder Escape
                Else
                    ' Keine Combobox oder Combo zugeklappt
                    e.Handled = True
                    Detailview_Focus_NächstesControl(DetailView1, True, True, False)
                End If
                Exit Sub
            ElseIf ToolbarControl1.Focused AndAlso _Bearbeiten_Modus Then
                ' From toolbar item 13, Up returns into the DetailView at txtZ; from 15 it goes
                ' back to 13. This forms a chain of txtZ, item 13 and item 15.
                If ToolbarControl1.SelectedIndex = 13 Then
                    DetailView1.Focus()
                    DetailView1.SelectedItem = txtZ
                    txtZ.SetFocus()
                ElseIf ToolbarControl1.SelectedIndex = 15 Then
                    ToolbarControl1.SelectedIndex = 13
                End If
                Exit Sub
            End If

        ElseIf e.KeyCode = Keys.End Then
            ' End jumps to toolbar item 13 in edit mode only when no input field is selected.
            ' Inside an input field End is left to the field and the stopwatch below is skipped.
            If Not Funktionen.DetailView_Eingabefeld_selektiert(DetailView1) Then
                If _Bearbeiten_Modus Then
                    ToolbarControl1.SelectedIndex = 13
                    ToolbarControl1.Focus()
                    e.Handled = True
                End If
            Else
                Exit Sub
            End If
        End If

        ' The stopwatch is restarted only when not running, so it times from the first unconsumed
        ' key down since it was last stopped.
        If Not _StopWatch_KeyDown.IsRunning Then
            _StopWatch_KeyDown.Reset()
            _StopWatch_KeyDown.Start()
        End If

    End Sub

End Class
