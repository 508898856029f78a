Partial Public Class frmTransformation
    Inherits MideVo_Controls.Form

    Private Sub LST_Combobox_füllen()
        ' The flag stays true across Clear, Add and the index change, and is reset only after the
        ' index is set. The selection of index 0 assumes Parameter.Lagestati holds at least one
        ' entry.
        _LST_Combobox_wird_per_Code_geändert = True
        cmbLST_alt.Clear()
        For i = 0 To Parameter.Lagestati.Count - 1
            cmbLST_alt.Add(Parameter.Lagestati(i).LST)
        Next
        cmbLST_alt.SelectedIndex = 0
        _LST_Combobox_wird_per_Code_geändert = False
    End Sub


    Private Sub frmTransformation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Form-level KeyPress sees keys before the child controls, which all the shortcuts below
        ' rely on.
        Me.KeyPreview = True
        Skalieren(Me, 0, 0)
        Neuauswertung_wurde_abgebrochen = False

        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
        Combobox_optionale_Punktcodes_ergänzen(cmbNeupunkt_Art, Berechnungsschritt.Typdefinitionen_BS.Transformation, 1)
        TABLET_numerische_Tastatur_anzeigen()

        ' -1 marks the first load. The original filler height and grid Y are captured only once,
        ' because the grid is shifted further down. Recapturing after a polar load would stack the
        ' offset on each reuse of the form.
        If _itmFüller_Seite_2_Ausgangshöhe = -1 Then
            _itmFüller_Seite_2_Ausgangshöhe = itmFüller_Seite2.Height
            ' Ausgangswert für den Grid-Paßpunkte merken: Er muss je nachdem ob Polarpunkttransformation oder nicht nach oben verschoben werden.
            _GridPaßpunkte_Start_Location_Y = Grid_Paßpunkte.Location.Y
        End If
        If DetailView1.Pages(1).IsCurrent Then
            ' The filler must have its final size before the Grid_Ergebnisse footer is laid out.
            ' The flag passed is true for two or fewer control points.
            Seite2_FüllItem_Größe_aktualisieren(_Paßpunkte.AnzPP <= 2)      ' Um zu vermeiden, dass der Grid-Ergebnisse-Footer ausgeblendet wird, muss bei Form-Load vorher die Größe des itmFüller_Seite2 korrekt sein, weil der Grid-Footer die Größe des itmFüller_Seite2 berücksichtigt.
        End If
        itmLST_neu.Text = Parameter.LST
        ' Edit mode and polar mode keep the loaded data. Only a plain start clears it and opens
        ' page 1 with one empty control-point row.
        If Not _Bearbeiten_Modus AndAlso Not _Polarpunkt_Transformation Then

            ' Combobox LST-alt neu füllen (Ohne Event-handler)
            LST_Combobox_füllen()

            ' Seite 1 anzeigen
            DetailView1.Pages(0).Show()

            ' Paßpunkteingabe vorbereiten:
            Leeren()
            Neue_Paßpunkteingabe_hinzufügen()

            ' Sonst ist der erste Wert markiert
            DetailView1.Focus()
            DetailView1.SelectedItem = cmbLST_alt
            cmbLST_alt.DroppedDown = False
        End If

        _Polarpunkt_Transformation_WaitCursor = False
        If _Polarpunkt_Transformation AndAlso System.Windows.Forms.Cursor.Current Is Cursors.WaitCursor Then
            ' Falls in <Polarpunkt_Transformation> der <WaitCursor> noch aktiv ist (Wird in frmGrafik zur Verarbeitung für Vorbereitung der Polarpunkt-Transformation gestartet), muss er in frmGrafik beendet werden. Allerdings dauert die Einblend-Animation des Forms merklich lang, da hier der Cursor wieder auf standart gesetzt: Sonst ist in der Einblendanimation der WaitCursor sichtbar.
            _Polarpunkt_Transformation_WaitCursor = True
            Cursor_Default()
        End If

        Speichern_aktiv = Parameter.Vorwahl_BerechnungSpeichern_interpretiert

        ItemPicture_Speichern1.Visible = Not (_Bearbeiten_Modus OrElse _Polarpunkt_Transformation)
        ItemPicture_Speichern2.Visible = Not (_Bearbeiten_Modus OrElse _Polarpunkt_Transformation)

        ItemPicture_Speichern11.Visible = Not (_Bearbeiten_Modus OrElse _Polarpunkt_Transformation)
        ItemPicture_Speichern12.Visible = Not (_Bearbeiten_Modus OrElse _Polarpunkt_Transformation)
        ItemPicture_Speichern21.Visible = Not (_Bearbeiten_Modus OrElse _Polarpunkt_Transformation)
        ItemPicture_Speichern22.Visible = Not (_Bearbeiten_Modus OrElse _Polarpunkt_Transformation)

        ' Outside edit and polar mode the title is padded with as many leading spaces as
        ' Skalierungsfaktor_X rounds to, plus six. A factor of 1.5 gives 2 + 6 = 8 spaces.
        HeaderTitel.Label = If(Not _Bearbeiten_Modus AndAlso Not _Polarpunkt_Transformation, Global.NorbeTia.Basis.Funktionen.String_anhand_Zeichen_und_Anzahl(" ", CInt(Global.NorbeTia.Basis.Funktionen.RoundAwayFromZero(Skalierungsfaktor_X, 0))) + "      Helmerttransformation", "Helmerttransformation")
        ' The station number is appended only when it is neither Nothing, empty nor "0".
        If _Polarpunkt_Transformation AndAlso Not (_Polarpunkt_Transformation_Standpunktnummer Is Nothing OrElse _Polarpunkt_Transformation_Standpunktnummer = "" OrElse _Polarpunkt_Transformation_Standpunktnummer = "0") Then
            HeaderTitel.Label += ", <" + _Polarpunkt_Transformation_Standpunktnummer + ">"
        End If

        ' Auf Hochformat-Displays (Windows-Mobile bei Motorola z.B.) muss der HeaderTitel eine Zeile haben und höhe relativ klein sein. (ZZgl. Rand oben und unten sind es 40 Pixel).
        Dim PreviewScreen_HF As Boolean = False
        If ist_Hochformat_Bildschirm() Then
            PreviewScreen_HF = True
            ' Trim drops the leading padding so the title fits on one line.
            HeaderTitel.Label = HeaderTitel.Label.Trim()
        End If

        ' The copy is taken after trimming, so all three pages show the same title.
        HeaderTitel2.Label = HeaderTitel.Label
        HeaderTitel3.Label = HeaderTitel.Label

        ' HeaderTitel-2B: 
        ' Falls im Querformat:
        ' Ist der der zweite Teil von <Titel2>.
        ' Soll bei <Seitentausch> ausgeblendet werden.
        ' Muss nur deswegen definiert werden, weil wegen automatischem <Füller> direkt nach einem zentrierten HeaderItem noch Platz bis Detailview-Bildschirmende ist, welcher von einem weiteren HeaderTitel2B eingenommen werden kann.
        ' Falls im Hochformat:
        ' Sind die Titel- und Header-Items nur 1 Zeile hoch und über die gesamte Breite definiert.
        If Not PreviewScreen_HF Then
            ' The B headers hide in polar mode, and NewLine is set only when they are hidden.
            HeaderTitelB.Visible = Not _Polarpunkt_Transformation
            HeaderTitelB.NewLine = _Polarpunkt_Transformation
            HeaderTitel2B.Visible = Not _Polarpunkt_Transformation
            HeaderTitel2B.NewLine = _Polarpunkt_Transformation
        End If

        HeaderEingabePaßpunkte.Visible = Not _Polarpunkt_Transformation

        itmTrennerPaßpunktTrafo.Visible = _Polarpunkt_Transformation

        ' Bei Polarpunkt-Transformation muss der Paßpunktgrid hochgeschoben werden um den gesamten View am Schirm zu haben.
        Dim Paßpunktgrid_Position As New Point
        Paßpunktgrid_Position.X = Grid_Paßpunkte.Location.X
        ' In polar mode the grid moves up by 20 pixels, or 10 on portrait screens. With a start Y
        ' of 100 it lands at 80 in landscape and 90 in portrait.
        Paßpunktgrid_Position.Y = If(_Polarpunkt_Transformation, _GridPaßpunkte_Start_Location_Y - If(PreviewScreen_HF, 10, 20), _GridPaßpunkte_Start_Location_Y)
        Grid_Paßpunkte.Location = Paßpunktgrid_Position
        ' The height keeps the grid bottom level with the bottom of Grid_Ergebnisse. With
        ' Ergebnisse at Y 300 and height 150 and the grid at Y 80, the height becomes 370.
        Grid_Paßpunkte.Height = Grid_Ergebnisse.Location.Y + Grid_Ergebnisse.Height - Paßpunktgrid_Position.Y
        Grid_Paßpunkte.EditingTextBox.Font = Grid_Paßpunkte.Font ' EditingTextBox paßt sich bei TABLET3-defaultsetting sonst nicht an die Größe des grids an!
        Grid_Paßpunkte.Width = Bildschirm_width()
        Grid_Ergebnisse.Width = Bildschirm_width()

    End Sub


    Private Sub Leeren()
        Neuauswertung_wurde_abgebrochen = False
        Trafo_nur_Ergebnisse_anzeigen(False)
        ' These lists run parallel to the grid rows and must be cleared together with
        ' Grid_Paßpunkte.
        _Punkte_Ursprung.Clear()
        _Punkte_Ziel.Clear()
        _Lagen_Ursprung.Clear()
        _Lagen_Ziel.Clear()
        _Höhen_Ursprung.Clear()
        _Höhen_Ziel.Clear()
        _ist_Altpunkt_Ursprung.Clear()
        _ist_Altpunkt_Ziel.Clear()
        Grid_Paßpunkte.Rows.Clear()
        Grid_Ergebnisse.Rows.Clear()
        Controls_sichtbarkeit_steuern(-1)

        ' Neupunktliste
        _Neupunkte.Clear()
        ' After a reset the new-point list is never empty. It holds one blank entry at position 0.
        _Neupunkte.Add(New Neupunkt)
        Position_aktuell = 0
        ' Polar mode ends here, so a later reload takes the plain-start path.
        _Polarpunkt_Transformation = False
        _Seite1_dirty = False
        Aktuellen_Neupunkt_anzeigen()
    End Sub


    Private Sub frmTransformation_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' These early exits run before any key handling, so keys meant for ctrlStrecken or the
        ' selection help never trigger form shortcuts.
        If _ctrlStrecken_angezeigt Then
            ' Auf ctrlStrecken sind UnklarTaste und die FormFunktionstasten (Not Gi Future) noch aktiv!, Somit wird hier der Druck auf diese FormFunktionstasten noch nicht verarbeitet.
            Exit Sub
        End If
        If _Auswahlhilfe_angezeigt Then
            ' Während der Auswahlhilfe ist eigener Tastendruck noch aktiv.
            Exit Sub
        End If
        If DetailView1.Key_handled Then
            ' The flag is consumed once. It is reset so that the next key is handled normally.
            DetailView1.Key_handled = False
            Exit Sub
        End If

        Dim vorherige_Zeile_leer As Boolean
        Dim Fehler As Exception
        If Grid_Paßpunkte.Focused OrElse Grid_Paßpunkte.EditingTextBox.Focused Then
            If Grid_Paßpunkte.EditingTextBox.Focused Then
                Select Case e.KeyChar
                    Case "0"c To "9"c

                    ' A decimal point is accepted only once and never as the first character of
                    ' the edit text.
                    Case "."c
                        If Not Grid_Paßpunkte.EditingTextBox.Text Is Nothing Then
                            If Grid_Paßpunkte.EditingTextBox.Text.Length > 0 Then
                                If Grid_Paßpunkte.EditingTextBox.Text.IndexOf(".") >= 0 Then
                                    '  Im Editiermodus und im Text ist schon ein Dezimalpunkt enthalten: Weiterer Dezimalpunkt nicht erlaubt!
                                    e.Handled = True
                                    Exit Sub
                                End If
                            Else
                                '  Editier-Textbox leer => Dezimalpunkt nicht erlaubt!
                                e.Handled = True
                            End If
                        Else
                            '  Editier-Textbox leer => Dezimalpunkt nicht erlaubt!
                            e.Handled = True
                        End If
                        Exit Sub

                    ' The grid always uses "." as the separator. The sent "." comes back through
                    ' this handler and passes the checks above.
                    Case ","c
                        e.Handled = True
                        Funktionen.SendKeys(".")
                        Exit Sub


                    Case ChrW(Keys.Back)

                    ' Blocks every other character from the edit box. Space, Enter and "n" still
                    ' reach the checks below, because this block does not exit.
                    Case Else
                        e.Handled = True
                End Select

            End If
            If e.KeyChar = ChrW(Keys.Space) Then
                e.Handled = True
                With Grid_Paßpunkte
                    If .ActiveRowIndex >= 0 Then
                        ' Column 3 holds the strings "True" or "False". Any value other than
                        ' "True" toggles to "True".
                        vorherige_Zeile_leer = .Rows(.ActiveRowIndex)(3) = "True"
                        .Rows(.ActiveRowIndex)(3) = If(vorherige_Zeile_leer, "False", "True")
                        .Refresh()
                    End If
                End With
                Exit Sub

            ElseIf e.KeyChar = ChrW(Keys.Enter) Then
                e.Handled = True    '  Enter-Keypress muss hier abgefegt und speziell verarbeitet werden.

                Grid_Paßpunkte.Refresh() '  für Bildfrischhaltung sorgen, da sonst z.D. bei großflächigem TextInput die Rückstände im Popup zu sehen sind.

                ' Editieren beenden
                If Grid_Paßpunkte.SelectedCell.IsInEditMode Then
                    ' Edit mode must end first so that the typed text is in the cell before the
                    ' point number is completed.
                    SmartGrid_EndEdit(Grid_Paßpunkte)
                End If

                ' PNR-Vervollständigen
                PNR_Vervollständigen(False, False, True, False)
                ' verarbeiten wurde in <Grid_Paßpunkte_SelectionChanging> gestartet. Deswegen wird das aktuell markierte Feld nochmal als UrsprungsFeld verarbeitet.
                Grid_Paßpunkte_SelectionChanging(Grid_Paßpunkte, New System.EventArgs)
                '  Nächstes Feld vorbereiten.
                If Not Grid_Paßpunkte.ActiveColumnIndex < 2 Then
                    If Grid_Paßpunkte.ActiveRowIndex = Grid_Paßpunkte.Rows.Count - 1 Then
                        '  Ist die letzte Zeile: Wenn der Punkt gespeichert wurde: Neue Zeile hinzufügen
                        If _Punkte_Ursprung(Grid_Paßpunkte.ActiveRowIndex) IsNot Nothing AndAlso _Punkte_Ziel(Grid_Paßpunkte.ActiveRowIndex) IsNot Nothing Then
                            '  Neuen PP anlegen
                            Neue_Paßpunkteingabe_hinzufügen()
                            Exit Sub
                        End If
                        ' Otherwise the cursor returns to the missing entry: column 1 if the
                        ' origin point is unknown, else column 2.
                        Beep()
                        '  Ist Ursprungsname bereits vorhanden, oder ist es noch eine neue Zeile? 
                        If _Punkte_Ursprung(Grid_Paßpunkte.ActiveRowIndex) Is Nothing Then
                            Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.ActiveRowIndex, 1)
                        Else
                            Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.ActiveRowIndex, 2)
                        End If
                        Exit Sub
                    Else
                        Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.ActiveRowIndex + 1, 1)
                        Exit Sub
                    End If
                Else
                    If Grid_Paßpunkte.ActiveRowIndex >= 0 Then
                        Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.ActiveRowIndex, Grid_Paßpunkte.ActiveColumnIndex + 1)
                    End If
                End If
                Exit Sub

            ElseIf Char.ToLower(e.KeyChar) = "n" Then
                e.Handled = True
                SmartGrid_EndEdit(Grid_Paßpunkte) ' KeyPress wird schon aufgerufen, wenn die Zelle noch im Editier-Modus ist. Also muss der Text in der Editier-Textbox reintransferiert werden.
                ' PNR-Vervollständigen
                PNR_Vervollständigen(False, True, True, False)
                ' Clearing the selected item keeps the txtPNR check below from running the
                ' completion a second time for the same key.
                DetailView1.SelectedItem = Nothing
            End If
        End If

        If Char.ToLower(e.KeyChar) = "n" Then
            ' Dieser KeyPress-Event wird erst aufgerufen, wenn auf das Item Focus vorhanden ist. DieTextFelder werden bei Grid_Paßpunkte mit dem KeyPress-Event verarbeitet. Das TexetfeldItem txtPNR_alt oder txtPNR_neu kann deshalb nur im Focus sein, wenn der Text-Teil des Items Focussed ist.
            If DetailView1.SelectedItem Is txtPNR_alt OrElse DetailView1.SelectedItem Is txtPNR_neu Then
                e.Handled = True
                PNR_Vervollständigen(False, True, True, False)
            End If
        End If

        ' Raus den Key_enter abfangen.
        If e.KeyChar = ChrW(Keys.Enter) Then
            ' With one of these buttons focused, Enter stays unhandled so the button itself
            ' receives it.
            If cmdLinksNeu.Focused Then
                Exit Sub
            ElseIf cmdRechtsNeu.Focused Then
                Exit Sub
            ElseIf cmdHinzu.Focused Then
                Exit Sub
            ElseIf cmdLöschen.Focused Then
                Exit Sub
            ElseIf Grid_Ergebnisse.Focused AndAlso cmdTransformation.Enabled Then
                e.Handled = True
                cmdTransformation_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                Exit Sub
            End If
            ' Enter passes through to command items and to a closed combobox. Every other Enter is
            ' handled below for checking, advancing and clearing.
            If DetailView1.Focused Then
                ' Ist eines dieser Items fokusiert, wird das Enter ganz normal an das Item weitergegeben, sonst ist es links abgefangen:
                If DetailView1.SelectedItem Is cmdTrafoSpeichern Then
                    Exit Sub
                ElseIf DetailView1.SelectedItem Is cmdSeiteWechseln Then
                    Exit Sub
                ElseIf DetailView1.SelectedItem Is cmdStreckendifferenz Then
                    Exit Sub
                ElseIf DetailView1.SelectedItem Is cmdTransformation Then
                    Exit Sub
                ElseIf Detailview_Combobox_selektiert(DetailView1) AndAlso Not (DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown) Then
                    Exit Sub
                End If
            End If

            ' Wird Enter hier nicht abgefangen, ist es für Kotrolle, weiterschalten und löschen der Eingabe verantwortlich:
            e.Handled = True


            ' Nach der Neupunkt-Art (mit beiden Punktnummern) oder nach den Neupunkt-Attributen zum Hinzufügen-Button springen:
            If DetailView1.SelectedItem Is cmbNeupunkt_Art AndAlso txtPNR_alt.Text <> "0" AndAlso txtPNR_alt.Text <> "" AndAlso txtPNR_neu.Text <> "0" AndAlso txtPNR_neu.Text <> "" OrElse
                DetailView1.SelectedItem Is txtNeupunkt_ABM OrElse
                DetailView1.SelectedItem Is txtNeupunkt_DES OrElse
                DetailView1.SelectedItem Is txtNeupunkt_GST OrElse
                DetailView1.SelectedItem Is txtNeupunkt_KST OrElse
                DetailView1.SelectedItem Is txtNeupunkt_SY OrElse
                DetailView1.SelectedItem Is cmbNeupunkt_OA Then
                DetailView1.SelectedItem = Nothing
                cmdHinzu.Focus()
            ElseIf DetailView1.SelectedItem Is txtPNR_alt OrElse
                DetailView1.SelectedItem Is txtPNR_neu Then
                PNR_Vervollständigen(False, False, True, False)
            Else
                Nächstes_Control()
            End If

        End If

        ' Seite 2
        If DetailView1.Pages(1).IsCurrent Then
            ' Hotkeys Seite 2:
            If Char.ToLower(e.KeyChar) = Char.ToLower("M"c) AndAlso cmbMaßstab.Enabled Then
                cmbMaßstab.SelectedIndex = If(cmbMaßstab.SelectedIndex = 0, 1, 0)
                DetailView1.Refresh()
                e.Handled = True
                Exit Sub

            ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("R"c) AndAlso cmbRestklaffenVerteilen.Enabled Then
                cmbRestklaffenVerteilen.SelectedIndex = If(cmbRestklaffenVerteilen.SelectedIndex = 0, 1, 0)
                DetailView1.Refresh()
                e.Handled = True
                Exit Sub

            ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("K"c) Then
                Paßpunkte_korrigieren()
                e.Handled = True
                Exit Sub

            ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("S"c) AndAlso cmdTrafoSpeichern.Enabled Then
                cmdTrafoSpeichern_Clicked(cmdTrafoSpeichern, New Resco.Controls.DetailView.ItemEventArgs)
                e.Handled = True
                Exit Sub

            ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("D"c) AndAlso cmdStreckendifferenz.Enabled Then
                cmdStreckendifferenz_Clicked(cmdStreckendifferenz, New Resco.Controls.DetailView.ItemEventArgs)
                e.Handled = True
                Exit Sub

            ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("G"c) AndAlso cmdGrafik.Enabled Then
                cmdGrafik_Clicked(cmdGrafik, New Resco.Controls.DetailView.ItemEventArgs)
                e.Handled = True
                Exit Sub

            ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("T"c) Then
                If cmdTransformation.Enabled Then
                    cmdTransformation_Clicked(cmdTransformation, New Resco.Controls.DetailView.ItemEventArgs)
                    e.Handled = True
                    Exit Sub
                End If
            End If
        Else
            If DetailView1.Pages(0).IsCurrent Then
                ' Z switches pages only from page 1. On page 2 it is not a shortcut.
                If Char.ToLower(e.KeyChar) = Char.ToLower("Z"c) Then
                    cmdSeiteWechseln_Clicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
                    e.Handled = True
                    Exit Sub
                End If
            End If
        End If

        ' Neupunktnummer
        If DetailView1.SelectedItem Is txtPNR_alt OrElse DetailView1.SelectedItem Is txtPNR_neu Then
            ' This always exits for both point-number fields, so none of the later handling
            ' applies to them.
            PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView1.SelectedItem, e.Handled, True, False, False, 1)
            Exit Sub
        End If

        ' Kleines sollte in Textfeldern und PiuntNuummerfedern in Combomode nicht auftreten.
        If e.KeyChar = "." AndAlso System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
            e.Handled = True
            Funktionen.SendKeys(",")
        End If


        ' PNR erhöhen oder verringern:
        If (e.KeyChar = "+" OrElse e.KeyChar = "-") AndAlso DetailView1.SelectedItem Is txtPNR_neu Then
            Try
                If _Position_aktuell = 0 Then
                    ' Den Wert mit dem Focus erhöhen oder verringern.
                    txtPNR_neu.Text = PNR_Inkrement("0", e.KeyChar = "-", 0D)
                Else
                    ' Punktnummer vom vorangegebenen Neupunkt nehmen:
                    txtPNR_neu.Text = PNR_Inkrement(_Neupunkte.Item(_Position_aktuell - 1).PNR_neu, e.KeyChar = "-", 0D)
                End If
                txtPNR_neu.SelectionStart = 0
                txtPNR_neu.SelectionLength = 255

            Catch Fehler
            End Try
            e.Handled = True
        End If

        ' When the DetailView has focus, the letter shortcuts below are not processed. They are
        ' active only while one of the four navigation buttons is focused.
        If DetailView1.Focused Then
            Exit Sub
        End If

        If cmdHinzu.Focused OrElse cmdLinksNeu.Focused OrElse cmdRechtsNeu.Focused OrElse cmdLöschen.Focused Then

            ' The letters pick a new-point field. On page 2, M, K, T and D are taken by the
            ' hotkeys above first whenever those apply.
            Select Case Char.ToLower(e.KeyChar)
                Case Char.ToLower("C"c)
                    DetailView1.SelectedItem = cmbNeupunkt_Art

                Case Char.ToLower("Y"c)
                    DetailView1.SelectedItem = txtNeupunkt_SY
                    ' The whole existing text is selected so that typing replaces it rather than
                    ' appending.
                    If Not txtNeupunkt_SY.Text Is Nothing AndAlso txtNeupunkt_SY.Text.Length > 0 Then
                        txtNeupunkt_SY.SelectionStart = 0
                        txtNeupunkt_SY.SelectionLength = txtNeupunkt_SY.Text.Length
                    End If

                Case Char.ToLower("M"c)
                    DetailView1.SelectedItem = txtNeupunkt_ABM
                    If Not txtNeupunkt_ABM.Text Is Nothing AndAlso txtNeupunkt_ABM.Text.Length > 0 Then
                        txtNeupunkt_ABM.SelectionStart = 0
                        txtNeupunkt_ABM.SelectionLength = txtNeupunkt_ABM.Text.Length
                    End If

                Case Char.ToLower("T"c)
                    DetailView1.SelectedItem = txtNeupunkt_GST
                    If Not txtNeupunkt_GST.Text Is Nothing AndAlso txtNeupunkt_GST.Text.Length > 0 Then
                        txtNeupunkt_GST.SelectionStart = 0
                        txtNeupunkt_GST.SelectionLength = txtNeupunkt_GST.Text.Length
                    End If

                Case Char.ToLower("K"c)
                    DetailView1.SelectedItem = txtNeupunkt_KST
                    If Not txtNeupunkt_KST.Text Is Nothing AndAlso txtNeupunkt_KST.Text.Length > 0 Then
                        txtNeupunkt_KST.SelectionStart = 0
                        txtNeupunkt_KST.SelectionLength = txtNeupunkt_KST.Text.Length
                    End If

                Case Char.ToLower("D"c)
                    DetailView1.SelectedItem = txtNeupunkt_DES
                    If Not txtNeupunkt_DES.Text Is Nothing AndAlso txtNeupunkt_DES.Text.Length > 0 Then
                        txtNeupunkt_DES.SelectionStart = 0
                        txtNeupunkt_DES.SelectionLength = txtNeupunkt_DES.Text.Length
                    End If


                Case Char.ToLower("A"c)
                    DetailView1.SelectedItem = cmbNeupunkt_OA

            End Select
        End If


    End Sub


End Class
