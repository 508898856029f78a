' Handles the point-matrix form's keyboard shortcuts, its reactions to point and line picks in the
' graphic, the multi-point selection workflow, the scale bar and the settings panel. In
' point-selection mode, the Punkt_gewählt handler stores each picked point in
' _Punktwahl_Gewählte_Punkte and in the graphic control's Punktwahl_bisher_selektiert_IDs. Both
' lists use the same 0-based index, which is _Punktwahl_Aktuelle_Position - 1. cmdOK_Click moves
' the 1-based position forward and cmdAbbrechen_Click moves it back, both through
' Punktwahl_Wähle_nächsten_Punkt. Display options are checkboxes that are saved with
' Einstellungen_speichern, pushed to the graphic with Einstellungen_auf_Grafik_anwenden and
' restored by Einstellungen_laden, while the visibility of PanelEinstellungen decides which keys
' KeyPress handles.
Partial Public Class frmPunktmatrix
    Inherits MideVo_Controls.Form

#Region "Form-Events P Z"

    ''' <summary>
    ''' Keys are routed by whether PanelEinstellungen is shown: when it is hidden they act as
    ''' shortcuts on the graphic, and when it is shown ESC and Enter drive the settings dialog and
    ''' typed characters go to the search field. Each display toggle saves the settings before
    ''' applying them, so a later Einstellungen_laden (for example on cancel) returns the toggled
    ''' state.
    ''' </summary>
    Private Sub frmPunktmatrix_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        If Not PanelEinstellungen.Visible Then
            ' keine Konfiguration
            If e.KeyChar = Chr(27) Then ' ESC
                ' Outside point-selection mode ESC just closes the form. In point-selection mode
                ' the chosen points are discarded before closing, unless one of the two
                ' area-calculation special modes is active, in which case the list is left as it
                ' is.
                If Not _Punktwahl_Modus Then
                    e.Handled = True
                    Me.Close()
                Else
                    If Not Spezialmodus_Flächenberechnung_Einzelpunkt AndAlso _
                        Not Spezialmodus_Flächenberechnung_mehrere_Punkte Then
                        'weder Spezialmodus_Flächenberechnung_Einzelpunkt noch Spezialmodus_Flächenberechnung_mehrere_Punkte
                        ' bisherige Selektion rückgängig machen (da Abbruch)
                        _Punktwahl_Gewählte_Punkte.Clear()
                    End If
                    Me.Close()
                End If
            End If

            ' Enter acts like cmdHinzu only while that button is enabled, so it cannot accept a
            ' position for which no point is stored yet.
            If e.KeyChar = Chr(13) Then ' Enter-Taste
                ' cmdOK_Click is called directly, but only while cmdHinzu is enabled.
                If _Punktwahl_Modus AndAlso Me.cmdHinzu.Enabled Then
                    'Punktwahl-Modus
                    ' Punkt auswählen = "Hinzu"-Button drücken
                    cmdOK_Click(Me.cmdHinzu, Nothing)
                End If
            End If

            ' The + and - keys call the zoom button handlers directly, so keyboard zoom and button
            ' zoom share one code path.
            If e.KeyChar = "+"c Then cmdZoomPlus_Click(Me.cmdZoomPlus, New System.EventArgs)
            If e.KeyChar = "-" Then cmdZoomMinus_Click(Me.cmdZoomMinus, New System.EventArgs)

            ' The "a" key toggles old points and the "n" key below toggles new points, both only
            ' outside calculation zoom. The early exit refuses to uncheck the last checked one of
            ' the two, which is the same rule cmdEinstellungen_OK_Click enforces with a message.
            ' For example, with only chkAnzeigen_Alt checked, pressing "a" does nothing.
            If Char.ToLower(e.KeyChar) = "a" Then
                e.Handled = True
                ' nur möglich, wenn nicht in Berechnungszoom-Modus
                If Not Me.cmdBerechnungszoom.Checked Then
                    ' Sicherstellen, dass nicht beide Anzeige-Haken weggenommen werden
                    If chkAnzeigen_Alt.Checked AndAlso Not chkAnzeigen_Neu.Checked Then Exit Sub
                    ' Checkbox toggeln
                    chkAnzeigen_Alt.Checked = Not chkAnzeigen_Alt.Checked
                    Einstellungen_speichern()
                    Einstellungen_auf_Grafik_anwenden(True)
                End If
            End If

            If Char.ToLower(e.KeyChar) = "n" Then
                e.Handled = True
                ' nur möglich, wenn nicht in Berechnungszoom-Modus
                If Not Me.cmdBerechnungszoom.Checked Then
                    ' Sicherstellen, dass nicht beide Anzeige-Haken weggenommen werden
                    If chkAnzeigen_Neu.Checked AndAlso Not chkAnzeigen_Alt.Checked Then Exit Sub
                    ' Checkbox toggeln
                    chkAnzeigen_Neu.Checked = Not chkAnzeigen_Neu.Checked
                    Einstellungen_speichern()
                    Einstellungen_auf_Grafik_anwenden(True)
                End If
            End If

            ' The l, b, f and p keys toggle lines, labels, areas and point numbers without any
            ' further condition, and each change is saved and applied at once.
            If Char.ToLower(e.KeyChar) = "l" Then
                e.Handled = True
                chkLinien_Anzeigen.Checked = Not chkLinien_Anzeigen.Checked
                Einstellungen_speichern()
                Einstellungen_auf_Grafik_anwenden(True)
            End If
            If Char.ToLower(e.KeyChar) = "b" Then
                e.Handled = True
                chkBeschriftungen_Anzeigen.Checked = Not chkBeschriftungen_Anzeigen.Checked
                Einstellungen_speichern()
                Einstellungen_auf_Grafik_anwenden(True)
            End If
            If Char.ToLower(e.KeyChar) = "f" Then
                e.Handled = True
                chkFlächen_Anzeigen.Checked = Not chkFlächen_Anzeigen.Checked
                Einstellungen_speichern()
                Einstellungen_auf_Grafik_anwenden(True)
            End If
            If Char.ToLower(e.KeyChar) = "p" Then
                e.Handled = True
                chkPNR_Anzeigen.Checked = Not chkPNR_Anzeigen.Checked
                Einstellungen_speichern()
                Einstellungen_auf_Grafik_anwenden(True)
            End If

        Else
            ' Konfiguration
            If e.KeyChar = Chr(27) Then ' ESC
                ' In the settings panel ESC behaves like the cancel button: it reloads the saved
                ' settings and hides the panel.
                cmdEinstellungen_Abbrechen_Click(Me.cmdEinstellungen_Abbrechen, Nothing)
            End If
            If e.KeyChar = Chr(13) Then ' Enter-Taste
                ' Enter in the detail view moves focus to the next field. When the selected item
                ' is a combobox that is not dropped down, the handler returns without moving focus
                ' and without marking the key handled.
                If Me.DetailView1.Focused Then
                    If Funktionen.Detailview_Combobox_selektiert(Me.DetailView1) Then
                        If Not DirectCast(Me.DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                            Exit Sub
                        End If
                    End If
                    ' When the detail view has no next field, focus goes to the search result list
                    ' if it is enabled, otherwise to the OK button. From the result list, a
                    ' further Enter moves focus to OK.
                    If Not Funktionen.Detailview_Focus_NächstesControl(Me.DetailView1, False, True, False) Then
                        If lvPNR_Suche.Enabled Then
                            lvPNR_Suche.Focus()
                        Else
                            Me.cmdEinstellungen_OK.Focus()
                        End If
                    End If
                    e.Handled = True
                ElseIf lvPNR_Suche.Focused Then
                    Me.cmdEinstellungen_OK.Focus()
                End If
            End If

            ' Eingabe in Suchfeld verarbeiten
            If Me.DetailView1.Focused AndAlso Me.DetailView1.SelectedItem Is Me.txtPNR_Suche Then
                ' While the search field is the selected detail-view item, each keystroke is
                ' passed together with that item to the shared point-number input routine.
                Call Funktionen.PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, Me.DetailView1.SelectedItem, e.Handled, True, False, False, 1)
            Else
                ' Elsewhere in the panel, when the current culture uses a comma as decimal
                ' separator, a typed "." is swallowed and a "," is sent instead, so decimals can
                ' be entered with the point key.
                If e.KeyChar = "." AndAlso Me.DetailView1.SelectedItem IsNot Me.txtPNR_Suche AndAlso System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
                    e.Handled = True
                    Funktionen.SendKeys(",")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' F1 is matched after normalising the key code through Tastaturbelegung, and it flips
    ''' point-number display directly on the graphic control. Unlike the "p" shortcut, it neither
    ''' changes chkPNR_Anzeigen nor saves settings. Update_alles is set before Invalidate so the
    ''' coming repaint is flagged as a full update.
    ''' </summary>
    Private Sub frmPunktmatrix_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
            ' Punktnummern an/abschalten, diese Eigenschaft soll auch bei Geräteänderungen optional einstellbar bleiben
            Me.picGrafik.CtrlPunktmatrix1.Punktnummern_anzeigen = Not Me.picGrafik.CtrlPunktmatrix1.Punktnummern_anzeigen
            Me.Punktnummernanzeige_Button_aktualisieren()
            Me.picGrafik.CtrlPunktmatrix1.Update_alles = True
            Me.picGrafik.CtrlPunktmatrix1.Invalidate()
        End If
    End Sub

#End Region

#Region "Grafik-Events P Z"

    ''' <summary>
    ''' Shows the end point numbers of the selected line in green. For a tangent intersection line
    ''' the label uses Punkt_1 and Punkt_4 (for example "PNR: 100 - 104"); for every other line kind
    ''' it uses Punkt_1 and Punkt_2.
    ''' </summary>
    Private Sub picGrafik_Linie_gewählt(ByVal L As GEO_mobile.Punktmatrix.Linie) Handles picGrafik.Linie_gewählt
        Me.LabelPNR.Visible = True
        Me.LabelPNR.ForeColor = Color.Green

        Select Case L.LinienArt
            Case Punktmatrix.Linie.mögliche_Linienarten.Tangentenschnitt_PA1PA2_PE1PE2
                Me.LabelPNR.Text = "PNR: " & L.Punkt_1_Nummer & " - " & L.Punkt_4_Nummer
            Case Else
                Me.LabelPNR.Text = "PNR: " & L.Punkt_1_Nummer & " - " & L.Punkt_2_Nummer
        End Select

    End Sub

    ''' <summary>
    ''' Deselecting a line only hides the label; its text stays until the next selection overwrites
    ''' it.
    ''' </summary>
    Private Sub picGrafik_Linie_abgewählt(ByVal L As Punktmatrix.Linie) Handles picGrafik.Linie_abgewählt
        Me.LabelPNR.Visible = False
    End Sub

    ''' <summary>
    ''' In point-selection mode, the picked point goes into the slot for the 1-based
    ''' _Punktwahl_Aktuelle_Position, and Punktwahl_bisher_selektiert_IDs is kept parallel at the
    ''' same index. In every mode the handler then remembers the point and its neighbours for later
    ''' use, and fills LabelPNR with the old/new status, the number, extra info and a marker when
    ''' several points lie in the pick radius.
    ''' </summary>
    Private Sub picGrafik_Punkt_gewählt(ByVal P As Punktmatrix.Punkt, ByVal Punkte_im_Umkreis As Generic.List(Of Punktmatrix.Punkt)) Handles picGrafik.Punkt_gewählt
        ' PNR-Einblendung setzen
        If _Punktwahl_Modus Then
            'Punktwahl-Modus
            ' Punkt speichern, nachsehen ob der Button "Hinzu" aktuell sein muss

            Dim Pkt As New Gewählter_Punkt
            Pkt.Punkt = P.GeoInt_Punkt
            Pkt.ist_Altpunkt = P.ist_ALT_Punkt

            ' The first branch applies when the current slot is already filled (count equals
            ' position), in single-point area mode, or when a one-point selection continues right
            ' after its start position. For example, position 2 with 2 points stored replaces
            ' index 1, while position 3 with 2 points stored appends in either branch, giving a
            ' count of 3.
            If _Punktwahl_Gewählte_Punkte.Count = _Punktwahl_Aktuelle_Position OrElse _
                    Spezialmodus_Flächenberechnung_Einzelpunkt OrElse _
                    (_Punktwahl_Anzahl = 1 AndAlso _
                     _Punktwahl_StartPosition > 0 AndAlso _
                     _Punktwahl_StartPosition = _Punktwahl_Aktuelle_Position - 1) Then
                ' neuer Punkt
                Pkt.neu_gewählt = True
                If _Punktwahl_Aktuelle_Position <= _Punktwahl_Gewählte_Punkte.Count Then
                    ' Ersetzen des bereits vorhandenen Punktes
                    _Punktwahl_Gewählte_Punkte(_Punktwahl_Aktuelle_Position - 1) = Pkt
                    picGrafik.CtrlPunktmatrix1.Punktwahl_bisher_selektiert_IDs(_Punktwahl_Aktuelle_Position - 1) = P.GeoInt_Punkt.ID
                Else
                    ' Hinzufügen als neuer Punkt
                    _Punktwahl_Gewählte_Punkte.Add(Pkt)
                    picGrafik.CtrlPunktmatrix1.Punktwahl_bisher_selektiert_IDs.Add(P.GeoInt_Punkt.ID)
                End If
            Else
                ' neuer Punkt
                _Punktwahl_Gewählte_Punkte.Add(Pkt)
                picGrafik.CtrlPunktmatrix1.Punktwahl_bisher_selektiert_IDs.Add(P.GeoInt_Punkt.ID)
            End If
            ' In this mode every pick enables cmdHinzu, so the current position can then be
            ' accepted by button or Enter.
            Me.cmdHinzu.Enabled = True
        End If

        Me._zuletzt_gewählter_Punkt = P
        Me._Punktwahl_Punkte_im_Umkreis = Punkte_im_Umkreis
        Dim Text_mehrere_Punkte As String = ""
        ' When more than one point lies in the pick radius, the label is drawn boxed in light gray
        ' with a trailing " ... "; otherwise it is transparent and unboxed.
        If Not Punkte_im_Umkreis Is Nothing AndAlso Punkte_im_Umkreis.Count > 1 Then
            Me.LabelPNR.BackColor = Color.LightGray
            Me.LabelPNR.BorderStyle = BorderStyle.FixedSingle
            Text_mehrere_Punkte = " ... "
        Else
            Me.LabelPNR.BackColor = Color.Transparent
            Me.LabelPNR.BorderStyle = BorderStyle.None
        End If

        Me.LabelPNR.Visible = True

        Dim Text_PNR_A_N As String = String.Empty
        Dim Text_PNR As String = String.Empty

        ' Colour and prefix show the point's state: green "A/N" when it has both an old and a new
        ' position, black "A" for an old-only point, and red "N" otherwise.
        If P.hat_ALT_und_NEU_Lage Then
            Me.LabelPNR.ForeColor = Color.Green
            Text_PNR_A_N = "PNR: A/N "
        ElseIf P.ist_ALT_Punkt Then
            Me.LabelPNR.ForeColor = Color.Black
            Text_PNR_A_N = "PNR: A "
        Else
            Me.LabelPNR.ForeColor = Color.Red
            Text_PNR_A_N = "PNR: N "
        End If
        Text_PNR = P.Punktnummer

        Me.LabelPNR.Text = Text_PNR_A_N & Text_PNR & getPunktInfo(P) & Text_mehrere_Punkte

        ' In portrait, numbers longer than 8 characters are shortened only if the full text is
        ' wider than the screen, and the label is updated before its Width is read. The shortened
        ' form keeps the last 6 characters, so "123456789012" becomes "...789012".
        If ist_Hochformat_Bildschirm() AndAlso Text_PNR.Length > 8 Then
            ' gekürzte PNR bei Hochformat
            Me.LabelPNR.Update()
            If Me.LabelPNR.Width > Bildschirm_width() Then
                ' zu breite Punktnummer
                Text_PNR = "..." & Text_PNR.Substring(Text_PNR.Length - 6, 6)
                Me.LabelPNR.Text = Text_PNR_A_N & Text_PNR & getPunktInfo(P) & Text_mehrere_Punkte
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the extra text that follows the point number, chosen by the interpreted info type,
    ''' and leaves out any value that is empty or "0". For example, type ABM_GST with ABM "12" and
    ''' GST "0" gives " (ABM: 12)".
    ''' </summary>
    Private Function getPunktInfo(ByVal P As Punktmatrix.Punkt) As String
        Dim PI As String = String.Empty
        Dim OA_verwenden As Boolean = False

        Select Case Funktionen.PNR_Eingabefeld_PunktInfo_Typ_interpretiert
            Case Funktionen.ePNR_Eingabefeld_PunktInfo_Typ.ABM_GST
                PI &= If(P.ABM = "" OrElse P.ABM = "0", "", " (ABM: " & P.ABM & ")")
                PI &= If(P.GST = "" OrElse P.GST = "0", "", " (GST: " & P.GST & ")")
            Case Funktionen.ePNR_Eingabefeld_PunktInfo_Typ.ABM_OA
                PI &= If(P.ABM = "" OrElse P.ABM = "0", "", " (ABM: " & P.ABM & ")")
                OA_verwenden = True
            Case Funktionen.ePNR_Eingabefeld_PunktInfo_Typ.DES_OA
                PI &= If(P.DES = "" OrElse P.DES = "0", "", " (DES: " & P.DES & ")")
                OA_verwenden = True
            Case Funktionen.ePNR_Eingabefeld_PunktInfo_Typ.GST_OA
                PI &= If(P.GST = "" OrElse P.GST = "0", "", " (GST: " & P.GST & ")")
                OA_verwenden = True
            ' For the remaining type only GST or DES is shown, selected by _Farbe_anhand_DES, and
            ' no OA is appended because OA_verwenden stays False.
            Case Else ' PN_OA 
                If Not _Farbe_anhand_DES Then
                    PI = If(P.GST = "" OrElse P.GST = "0", "", " (GST: " & P.GST & ")")
                Else
                    PI = If(P.DES = "" OrElse P.DES = "0", "", " (DES: " & P.DES & ")")
                End If
        End Select

        ' The OA code is translated to its combobox display text through its list index. If that
        ' lookup throws, the raw code is kept, so an unlisted code still appears as " (OA: code)".
        If OA_verwenden Then
            If P.OA <> String.Empty AndAlso P.OA <> "0" Then
                Dim ObjA As String = P.OA
                Try
                    ObjA = Global.NorbeTia.Basis.Funktionen.Combobox_Liste_OA_Objektarten()(Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(P.OA))
                Catch ex As Exception
                End Try
                PI &= " (OA: " & ObjA & ")"
            End If
        End If

        Return PI

    End Function

    ''' <summary>
    ''' Clearing _zuletzt_gewählter_Punkt makes a later Alt_oder_Neupunkt_Abfrage skip the old/new
    ''' question.
    ''' </summary>
    Private Sub picGrafik_Punkt_abgewählt(ByVal P As Punktmatrix.Punkt) Handles picGrafik.Punkt_abgewählt
        Me._zuletzt_gewählter_Punkt = Nothing
        Me.LabelPNR.Visible = False
    End Sub

#End Region

#Region "Funktionen F P Z"

    ''' <summary>
    ''' Returns the cmdHinzu caption for a 0-based point index. A single caption combined with a
    ''' one-point selection serves every index. An index outside the array is caught and yields an
    ''' empty string, and a Nothing array also yields an empty string.
    ''' </summary>
    Public Function Punktwahl_Beschriftung_zu_Punktindex(ByVal Punktindex As Integer) As String
        Dim Beschriftung As String = String.Empty
        If Not _Hinzu_Button_Beschriftungen Is Nothing Then
            Try
                If _Hinzu_Button_Beschriftungen.Length = 1 AndAlso _Punktwahl_Anzahl = 1 Then
                    ' immer die erste Beschriftung verwenden
                    Beschriftung = _Hinzu_Button_Beschriftungen(0)
                Else
                    Beschriftung = _Hinzu_Button_Beschriftungen(Punktindex)
                End If
            Catch ex As Exception
                Beschriftung = String.Empty
            End Try
        End If
        Return Beschriftung
    End Function

    ''' <summary>
    ''' Advances the 1-based position by one, redraws the selection for the new position and takes
    ''' cmdHinzu's caption from index position - 1, centring the button image when the caption is
    ''' empty. cmdOK_Click calls it to go forward; cmdAbbrechen_Click first subtracts 2 so the net
    ''' effect is one step back.
    ''' </summary>
    Private Sub Punktwahl_Wähle_nächsten_Punkt()
        ' Setzt die Grafik auf den Folgepunkt für die Mehrpunktwahl
        Me.cmdHinzu.Enabled = False
        ' The button is disabled while repositioning and re-enabled at the end only if the new
        ' position already holds a point, which happens after stepping back. For example,
        ' returning to position 2 with 2 points stored enables it, while moving on to position 3
        ' with 2 points stored leaves it disabled until Punkt_gewählt fires.
        _Punktwahl_Aktuelle_Position = _Punktwahl_Aktuelle_Position + 1
        Me.picGrafik.CtrlPunktmatrix1.Punktwahl_neu_zeichnen(_Punktwahl_Aktuelle_Position)
        ' Beschriftung des "Hinzu"-Buttons versorgen
        Me.cmdHinzu.Text = Punktwahl_Beschriftung_zu_Punktindex(_Punktwahl_Aktuelle_Position - 1)
        If Me.cmdHinzu.Text = String.Empty Then
            Me.cmdHinzu.ImageAlignment = Resco.Controls.OutlookControls.Alignment.MiddleCenter
        Else
            Me.cmdHinzu.ImageAlignment = Resco.Controls.OutlookControls.Alignment.MiddleLeft
        End If
        ' mit dem nächsten "Hinzu"-Klick wird der Punkt auch gewählt ...
        Me.cmdHinzu.Enabled = (_Punktwahl_Gewählte_Punkte.Count = _Punktwahl_Aktuelle_Position)
    End Sub

    ''' <summary>
    ''' Settles whether the point in the current slot counts as old or new. This happens only when
    ''' that slot is filled and the last picked point has both positions. cmbAltNeu_Vorwahl index 0
    ''' forces old, 1 forces new and 2 asks the user; any other index leaves Alt at False. The
    ''' result overwrites the ist_Altpunkt value set in Punkt_gewählt.
    ''' </summary>
    Private Sub Alt_oder_Neupunkt_Abfrage()
        Dim Alt As Boolean

        ' Alt- oder Neupunkt - Abfrage 
        If _Punktwahl_Gewählte_Punkte.Count >= _Punktwahl_Aktuelle_Position Then
            ' Punkt wurde gewählt (ist schon in der Liste)
            If Not _zuletzt_gewählter_Punkt Is Nothing Then
                If _zuletzt_gewählter_Punkt.hat_ALT_und_NEU_Lage Then
                    ' Punkt hat eine Alt und eine Neulage, die Abfrage "Alt-"oder "Neupunkt" wäre daher zu würdigen
                    Select Case cmbAltNeu_Vorwahl.SelectedIndex
                        Case 0 ' Altbestand
                            Alt = True
                        Case 1 ' Neubestand
                            Alt = False
                        Case 2 ' "Abfragen"
                            ' Before the dialog opens, a full redraw is flagged and the current
                            ' scroll position is stored in Scrolling_Wiederherstellen_Position.
                            Me.picGrafik.CtrlPunktmatrix1.Update_alles = True
                            Me.picGrafik.CtrlPunktmatrix1.Scrolling_Wiederherstellen_Position = Me.picGrafik.Panel1.AutoScrollPosition
                            Dim Titeltext As String = "Alt- oder Neupunkt zu PNR " & _zuletzt_gewählter_Punkt.Punktnummer & " auswählen?"
                            Dim Auswahl_Buttons(1) As String
                            Auswahl_Buttons(0) = "Altpunkt"
                            Auswahl_Buttons(1) = "Neupunkt"
                            Dim Auswahl As Integer
                            Auswahl = Messagebox_mit_Auswahlliste_anzeigen(Titeltext, 0, Auswahl_Buttons, -1)
                            ' Only result 0 means old; every other return value counts as new.
                            If Auswahl = 0 Then ' Buttonauswahl Altpunkt
                                Alt = True
                            Else ' Buttonauswahl Neupunkt
                                Alt = False
                            End If
                    End Select
                    ' merken, wie der Punkt gewählt wurde
                    _Punktwahl_Gewählte_Punkte(_Punktwahl_Aktuelle_Position - 1).ist_Altpunkt = Alt
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accepts the current position: it first settles old/new, then handles the area-calculation
    ''' modes, then either advances or closes. For example, with _Punktwahl_Anzahl 3, a click at
    ''' position 1 moves to position 2, and a click at position 3 closes the form.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHinzu.Click
        ' gewählten Punkt übernehmen

        ' Alt- oder Neupunkt - Abfrage 
        Alt_oder_Neupunkt_Abfrage()

        If Spezialmodus_Flächenberechnung_Einzelpunkt Then
            Me.Close()
        ElseIf Spezialmodus_Flächenberechnung_mehrere_Punkte Then
            ' In multi-point area mode the form closes once at least two points are stored and the
            ' last one has the same decimal point number as the first, meaning the outline has
            ' returned to its start.
            If _Punktwahl_Gewählte_Punkte.Count > 1 Then
                ' gibt es eine Punktnummer /Fangcodenummer) zweimal, so speichert die Rückmeldung nur eine der beiden Lagen ab
                If Punktwahl_Gewählte_Punkte(0).Punkt.Punktnummer_Decimal = Punktwahl_Gewählte_Punkte(Punktwahl_Gewählte_Punkte.Count - 1).Punkt.Punktnummer_Decimal Then
                    ' sind erster und letzter Punkt der selbe Punkt, dann darf an diesem Punkt die Flächenberechnung beendet werden
                    Me.Close()
                End If
            End If
        End If

        ' Advancing requires at least one stored point; with none, the click only beeps and the
        ' position stays.
        If _Punktwahl_Aktuelle_Position < _Punktwahl_Anzahl Then
            If _Punktwahl_Gewählte_Punkte.Count > 0 Then
                ' Folgepunkt anzeigen
                Punktwahl_Wähle_nächsten_Punkt()
            Else
                Beep()
            End If
        Else
            ' Darstellung schließen
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' In point-selection mode this steps back one point instead of cancelling at once.
    ''' Single-point area mode, and a step back from the position right after
    ''' _Punktwahl_StartPosition, clear every point and close the form.
    ''' </summary>
    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdZurück.Click
        ' Zurück bzw. Beenden bei Normal- bzw. Punktwahlmodus
        If Not _Punktwahl_Modus Then
            'Normalmodus
            Me.Close()
        Else
            'Punktwahl-Modus
            If Spezialmodus_Flächenberechnung_Einzelpunkt Then
                ' bisherige Selektion rückgängig machen (da Abbruch)
                _Punktwahl_Gewählte_Punkte.Clear()
                Me.Close()
            End If

            If _Punktwahl_StartPosition > 0 AndAlso _Punktwahl_Aktuelle_Position - 1 = _Punktwahl_StartPosition Then
                ' bisherige Selektion rückgängig machen (da Abbruch)
                _Punktwahl_Gewählte_Punkte.Clear()
                Me.Close()
            End If

            ' A point already stored for the current position is removed from both parallel lists
            ' at index position - 1.
            If _Punktwahl_Gewählte_Punkte.Count = _Punktwahl_Aktuelle_Position Then
                _Punktwahl_Gewählte_Punkte.RemoveAt(_Punktwahl_Aktuelle_Position - 1)
                Me.picGrafik.CtrlPunktmatrix1.Punktwahl_bisher_selektiert_IDs.RemoveAt(_Punktwahl_Aktuelle_Position - 1)
            End If

            ' Stepping back subtracts 2 from the position, and Punktwahl_Wähle_nächsten_Punkt then
            ' adds 1. For example, at position 3 with 3 points, index 2 is removed, the position
            ' becomes 1 and then 2, and cmdHinzu is enabled because 2 points remain.
            If _Punktwahl_Gewählte_Punkte.Count = 0 Then
                ' bisherige Selektion rückgängig machen (da Abbruch), Darstellung schließen
                Me.Close()
            Else
                ' vorigen Punkt anzeigen
                _Punktwahl_Aktuelle_Position = _Punktwahl_Aktuelle_Position - 2
                Punktwahl_Wähle_nächsten_Punkt()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Picks a scale-bar length of the form factor × 10^Exponent. Exponents run from 10 down to -5,
    ''' and within each exponent the factors run 1.0, 0.9 … 0.1. The first candidate whose pixel
    ''' length lies strictly between 50 and the maximum (240, or 220 in portrait) is used.
    ''' </summary>
    Public Sub Maßstab_aktualisieren()
        ' wählt die optimale Darstellung der Maßstabsleiste anhand der Skalierung

        Dim Maßstabsleiste As Double = picGrafik.CtrlPunktmatrix1.Maßstab_je_Pixel ' je Dot

        Dim Maßstabsleiste_soll_Pixellänge As Integer = 50
        ' 50 = angestrebte Pixellänge (für 1/10; 1/100; 1/1000 Meter)
        Dim Maßstabsleiste_max_Pixellänge As Integer = 240
        Dim Maßstabsleiste_reale_Länge As Double = Double.MinValue
        Dim Maßstabsleiste_Pixellänge_real As Integer = 0

        If ist_Hochformat_Bildschirm() Then Maßstabsleiste_max_Pixellänge = 220

        Dim Exponent As Integer = 10

        Do
            Dim Vorwert As Double = 1
            Do
                Dim Länge_mm As Double = (10 ^ Exponent) * Vorwert

                If Länge_mm <= (Maßstabsleiste * Maßstabsleiste_soll_Pixellänge) Then
                    ' Example with Maßstab_je_Pixel 0.1: exponents 10 to 1 give no bar below the
                    ' maximum. At exponent 0, factor 1 gives 500 px; stepping down, 0.4 gives 200
                    ' px, the first value in range. The bar is therefore 200 px wide with a real
                    ' length of 0.4 × 50 = 20, shown as "20 m".
                    Maßstabsleiste_Pixellänge_real = CInt(Länge_mm / Maßstabsleiste * Maßstabsleiste_soll_Pixellänge)

                    If Maßstabsleiste_Pixellänge_real > Maßstabsleiste_soll_Pixellänge AndAlso _
                     Maßstabsleiste_Pixellänge_real < Maßstabsleiste_max_Pixellänge Then
                        ' es wird jeweils der größtmögliche Wert verwendet
                        Maßstabsleiste_reale_Länge = Länge_mm * Maßstabsleiste_soll_Pixellänge
                        ' Exit Do leaves only the inner loop; the check after that loop ends the
                        ' outer loop once a length has been found.
                        Exit Do
                    End If
                End If

                Vorwert = Vorwert - 0.1
            Loop Until Vorwert < 0.1
            If Maßstabsleiste_reale_Länge <> Double.MinValue Then Exit Do
            Exponent = Exponent - 1
        Loop Until Exponent < -5

        ' If no combination fits the pixel range, the bar width is set to 0.
        If Maßstabsleiste_reale_Länge = Double.MinValue Then
            ' ungültiger Wert
            Maßstabsleiste_Pixellänge_real = 0
        End If
        Dim Maß As String = "mm"

        ' Lengths of 1000 and above are divided by 1000 and shown as km, 1 up to 1000 as m, 0.01
        ' up to 1 multiplied by 100 as cm, and smaller values multiplied by 1000 as mm. The number
        ' is rounded to 2 decimals.
        If Maßstabsleiste_reale_Länge >= 1 * 1000 Then
            ' 1000 / 1000 = 1000m = 1 km
            Maßstabsleiste_reale_Länge /= 1000
            Maß = "km"
        ElseIf Maßstabsleiste_reale_Länge >= 1 Then
            Maß = "m"
        ElseIf Maßstabsleiste_reale_Länge >= 0.01 Then ' 1000 / 100 = 10m = 1cm
            Maßstabsleiste_reale_Länge *= 100
            Maß = "cm"
        Else
            Maßstabsleiste_reale_Länge *= 1000
            Maß = "mm"
        End If

        CtrlMaßstab1.Width = Maßstabsleiste_Pixellänge_real
        CtrlMaßstab1.Maßstab_Text = Global.NorbeTia.Basis.Funktionen.Runden(Maßstabsleiste_reale_Länge, 2) & " " & Maß
    End Sub

    ''' <summary>
    ''' Opens the settings panel with an empty search field and a disabled result list. The
    ''' calculation-point marker checkbox is shown only when the graphic holds points that the
    ''' calculation zoom must consider.
    ''' </summary>
    Private Sub cmdEinstellungen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEinstellungen.Click
        ' Konfigurationsanzeige öffnen
        txtPNR_Suche.Text = ""
        lvPNR_Suche.Items.Clear()
        lvPNR_Suche.Enabled = False
        Me.chkBerechnungspunkteMarkieren.Visible = Me.picGrafik.CtrlPunktmatrix1.Berechnungszoom_zu_berücksichtigende_Punkte.Count > 0
        Me.PanelEinstellungen.BringToFront()
        Me.PanelEinstellungen.Show()
        Me.chkPNR_Anzeigen.SetFocus()
    End Sub

    ''' <summary>
    ''' The panel is accepted only when old points, new points or both are shown; otherwise a
    ''' message appears and the panel stays open. If only one of the two is shown, calculation zoom
    ''' is switched off before the settings are saved and applied.
    ''' </summary>
    Private Sub cmdEinstellungen_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEinstellungen_OK.Click
        ' Einstellungen übernehmen
        If Not chkAnzeigen_Alt.Checked AndAlso Not chkAnzeigen_Neu.Checked Then
            ' inhaltlicher Fehler
            Messagebox_mit_Standardbuttons_anzeigen("Bitte setzen Sie mindestens einen Haken bei der Auswahl, ob Alt- oder Neupunkte angezeigt werden sollen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        Else
            If Not chkAnzeigen_Alt.Checked OrElse Not chkAnzeigen_Neu.Checked Then
                If cmdBerechnungszoom.Checked Then
                    ' Berechnungszoom zurücksetzen, wenn keine Alt- und Neupunkte angezeigt werden sollen
                    cmdBerechnungszoom.Checked = False
                End If
            End If
            Einstellungen_speichern()
            Einstellungen_auf_Grafik_anwenden(True)
            Me.PanelEinstellungen.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Discards the panel's edits by reloading the stored settings and applying them again. Toggles
    ''' made by shortcut keys were already saved, so they survive a cancel.
    ''' </summary>
    Private Sub cmdEinstellungen_Abbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEinstellungen_Abbrechen.Click
        ' Einstellungen verwerfen
        Einstellungen_laden()
        Einstellungen_auf_Grafik_anwenden(True)
        Me.PanelEinstellungen.Hide()
    End Sub

#End Region

#Region "3 Funktionen zur Einstellungsverwaltung"

    ''' <summary>
    ''' Restores every display option from stored parameters, where "1" means checked and the second
    ''' argument of getParameter is the default. The old/new preselection default comes from an INI
    ''' value. CInt requires both combobox index parameters to be numeric.
    ''' </summary>
    Private Sub Einstellungen_laden()
        Dim Param As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("pnr_anzeigen", "0") ' Standardeinstellung PNRn NICHT anzeigen
        Me.chkPNR_Anzeigen.Checked = Param = "1"
        Param = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Linien_anzeigen", "1")
        Me.chkLinien_Anzeigen.Checked = Param = "1"
        Param = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Beschriftungen_anzeigen", "1")
        Me.chkBeschriftungen_Anzeigen.Checked = Param = "1"
        Param = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Flächen_anzeigen", "1")
        Me.chkFlächen_Anzeigen.Checked = Param = "1"
        Param = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Gitter_anzeigen", "0")
        Me.chkKMQGitter.Checked = Param = "1"

        Param = Globale_Objekte.SQL_Datenbankzugriff.getParameter("pnr_kürzen", "0")
        Me.chkPNR_Kürzen.Checked = Param = "1"
        Param = Globale_Objekte.SQL_Datenbankzugriff.getParameter("pnr_stellen", "5")
        Me.txtPNR_Anzahl_Stellen.Value = Param

        Param = Globale_Objekte.SQL_Datenbankzugriff.getParameter("alternative_lsts", "1")
        Me.chkAlternative_LSTs.Checked = Param = "1"

        Param = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Grafik_alt_oder_neu_Vorwahl", INI_Wert_lesen(INIWert.Grafik_Punktauswahl_AltNeu))
        Me.cmbAltNeu_Vorwahl.SelectedIndex = CInt(Param)

        Param = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Grafik_anzeigen_alt", "1")
        Me.chkAnzeigen_Alt.Checked = Param = "1"
        Param = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Grafik_anzeigen_neu", "1")
        Me.chkAnzeigen_Neu.Checked = Param = "1"
        Param = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Grafik_Berechnungspunkte_markieren", "1")
        Me.chkBerechnungspunkteMarkieren.Checked = Param = "1"
        Param = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Altbestand_Anzeige", "0")
        Me.cmbAltbestand.SelectedIndex = CInt(Param)

        ' Sonstiges zurücksetzen
        Me.txtPNR_Suche.Text = ""
        ' The search state is reset on every load, so cancelling also empties it.
        Me.lvPNR_Suche.Items.Clear()
        Me.lvPNR_Suche.Enabled = False
        ' The grid checkbox is enabled only when a current Lagestatus exists with a GK or UTM
        ' projection. Otherwise it stays disabled, although its loaded checked state is kept.
        Me.chkKMQGitter.Enabled = False

        If Not Parameter.Lagestatus_aktuell Is Nothing Then
            Select Case Parameter.Lagestatus_aktuell.Abbildungsvorschrift
                Case Lagestatus.Abbildungsvorschriften.GK, _
                    Lagestatus.Abbildungsvorschriften.UTM
                    Me.chkKMQGitter.Enabled = True
            End Select
        End If

        ' The detail view is returned to its first page on every load.
        Me.DetailView1.CurrentPageIndex = 0

    End Sub

#End Region

End Class
