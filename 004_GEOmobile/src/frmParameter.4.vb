' Keyboard control and startup for the parameter form: KeyDown and KeyPress first pass keys on to
' whichever GNSS sub-view is open, then handle focus movement and shortcut keys for the detail
' view and the OK/Cancel buttons. Down/Tab and Up/Shift+Tab move focus in a ring: detail view
' items, then OK, then Cancel, then back to the current tab's items. Load reads the position and
' height system example lists on two background threads and waits for both before filling the
' form. Projekt_LST_hinzu and Projekt_HST_hinzu use those lists to add one named system to the
' project list and to its combobox, skipping names that are already present.
Option Strict Off

Partial Public Class frmParameter
    Inherits MideVo_Controls.Form

    'Zugriff auf die per XML gelesenen Lagesysteme

    'Variablen für die Steuerung der Inhalt/Controls im Detailview

    'Zugriff auf die Lagesysteme des Projekts

    'Zugriff auf die per XML gelesenen Höhensysteme

    'Zugriff auf die Höhensysteme des Projekts

    'Verhindert auch den Aufruf der Keypress-Methode

    'Die von einem Custom Control erzeugten Ansichten erzeugen KeyDown und KeyPress Events, die hier weitergeleitet werden können.

    'Gesondert behandeln: CR, ESC, TAB, Pfeiltasten, F8, F9, F10

    Private Sub frmParameter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, DetailView1.KeyDown
        ' The detail view sets this flag when it has already processed the key itself. Reading the
        ' flag also resets it, so only the next event is skipped and later keys are handled
        ' normally.
        If DetailView1.Key_handled Then
            DetailView1.Key_handled = False
            Exit Sub
        End If

        ' While a GNSS sub-view is shown, it receives every key and none of the form's own
        ' navigation below runs. The three flags are checked in a fixed order, so if more than one
        ' were set, only the first matching sub-view would get the key.
        If _GNSS_allgemeine_Einstellungen_werden_angezeigt Then
            _ctrlGNSS_allgemeine_Einstellungen.KeyDown(sender, e)
            Exit Sub
        End If

        If _GNSS_Internetprofil_wird_angezeigt Then
            _ctrlGNSS_Internetzugang.KeyDown(sender, e)
            Exit Sub
        End If

        If _GNSS_RTK_Profil_wird_angezeigt Then
            _ctrlGNSS_RTK_Profil.KeyDown(sender, e)
            Exit Sub
        End If

        ' A hardware key that only maps to TAB is turned into a real Tab through SendKeys. The
        ' genuine Tab key is left out of this test, so the Tab that SendKeys produces falls
        ' through to the navigation branch below instead of being sent again.
        If e.KeyCode <> Keys.Tab _
            AndAlso Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_TAB Then
            'Aktives Detailview-Control verlassen: Tab-Taste simulieren

            e.Handled = True

            ' Shift is carried over as "+" so that a mapped key held with Shift becomes Shift+Tab,
            ' which moves focus backwards.
            Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F8 Then 'gemäß Kl=Nr {F8}
            e.Handled = True

            ' F8 and F9 switch tabs in opposite directions; the only difference between the two
            ' calls is the Boolean direction argument.
            Funktionen.Detailview_Reiter_per_F_Taste_wechseln(Me.DetailView1, False)

            Exit Sub
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F9 Then 'gemäß Kl=Nr {F9}
            e.Handled = True

            Funktionen.Detailview_Reiter_per_F_Taste_wechseln(Me.DetailView1, True)

            Exit Sub
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then 'gemäß Kl=Nr {F10}
            e.Handled = True

            ' F10 confirms the dialog only when OK is enabled; otherwise the key is consumed and
            ' nothing happens.
            If Me.cmdOK.Enabled Then _
                Me.cmdOK_Click(Me.cmdOK, New EventArgs()) 'Sicherstellen, dass CmdOK im aktiven Reiter sitzt

            Exit Sub
        Else
            ' Example of forward movement: with the last detail view item selected, the first Down
            ' finds no next control and focuses OK. A second Down moves to Cancel, and a third
            ' selects the first item of the current tab.
            If e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then
                If Me.DetailView1.Focused Then
                    'wäre cmdOK bisher im Fokus gewesen, dann hinderte die Weiche "Combobox selektiert" eine Weitersteuerung zu den Reiterknöpfen
                    If e.KeyCode = Keys.Down _
                        AndAlso Funktionen.Detailview_Combobox_selektiert(Me.DetailView1) _
                        AndAlso DirectCast(Me.DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then _
                        Exit Sub

                    ' The key is marked handled before focus moves, so the detail view does not
                    ' also move its own selection for the same key.
                    e.Handled = True

                    'Erstes im Detailview

                    If Not Funktionen.Detailview_Focus_NächstesControl(Me.DetailView1, False, True, False) Then
                        'letztes Item -> zum OK/Cancel
                        If Me.cmdOK.Enabled Then
                            ' If both buttons are disabled, focus stays where it is, but the key
                            ' is still consumed.
                            Me.cmdOK.Focus() 'erste Taste OK, also darunter Cancel
                        ElseIf Me.cmdAbbrechen.Enabled Then 'Weiche bei Position 3
                            Me.cmdAbbrechen.Focus() 'erste Taste Cancel
                        End If
                    End If

                    Exit Sub
                ElseIf Me.cmdOK.Focused Then
                    If Me.cmdAbbrechen.Enabled Then
                        Me.cmdAbbrechen.Focus() 'erste Taste Cancel
                    Else
                        'Zum ersten Listeneintrag (aufwärts) oder Finishbutton (abwärts)
                        Funktionen.Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(Me.DetailView1, False, False, -1)
                    End If

                    ' This branch always swallows the key, whether focus went to Cancel or back to
                    ' the list.
                    e.Handled = True

                ElseIf Me.cmdAbbrechen.Focused Then
                    'Zum ersten Listeneintrag (aufwärts) oder Finishbutton (abwärts)
                    Funktionen.Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(Me.DetailView1, False, False, -1)

                    e.Handled = True
                End If
            End If

            ' Backward movement follows the same ring in reverse: first item, then Cancel, then
            ' OK, then the last item. The Down checks above have already run; they act only on
            ' Down or on Tab without Shift, so the two blocks never both fire for one key.
            If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then    'hoch
                If Me.DetailView1.Focused Then
                    'wäre cmdOK bisher im Fokus gewesen, dann hinderte die Weiche "Combobox selektiert" eine Weitersteuerung zu den Reiterknöpfen
                    If e.KeyCode = Keys.Up _
                        AndAlso Funktionen.Detailview_Combobox_selektiert(Me.DetailView1) _
                        AndAlso DirectCast(Me.DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then _
                        Exit Sub

                    ' When the drop-down is open, the Exit Sub above leaves Up unhandled, so the
                    ' open list can still move its own selection.
                    e.Handled = True

                    If Not Funktionen.Detailview_Focus_NächstesControl(Me.DetailView1, True, True, False) Then
                        'erstes Item -> zum OK/Cancel
                        If Me.cmdAbbrechen.Enabled Then
                            Me.cmdAbbrechen.Focus() 'letzte Taste Cancel
                        ElseIf Me.cmdOK.Enabled Then 'Weiche bei Position 3
                            Me.cmdOK.Focus() 'letzte Taste OK
                        End If
                    End If

                    ' After the ring step, Exit Sub keeps the Left/Right, End, F12 and F1 checks
                    ' from running for this key.
                    Exit Sub
                ElseIf Me.cmdOK.Focused Then    'hoch
                    'Zum letzen Listeneitrag
                    Funktionen.Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(Me.DetailView1, False, True, -1)
                ElseIf Me.cmdAbbrechen.Focused Then
                    If Me.cmdOK.Enabled Then
                        Me.cmdOK.Focus()
                    Else
                        'Zum letzen Listeneinträge
                        Funktionen.Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(Me.DetailView1, False, True, -1)
                    End If
                End If
            End If

            ' Left and Right switch between OK and Cancel. Inside the detail view they step along
            ' the New/Edit/Delete button rows of the internet and RTK profiles, and from the two
            ' "mean value" buttons to their text fields.
            If e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Right Then
                If Me.cmdOK.Focused OrElse Me.cmdAbbrechen.Focused Then
                    ' Right from OK goes to Cancel only if Cancel is enabled; otherwise focus
                    ' stays on OK.
                    If Me.cmdOK.Focused AndAlso Me.cmdAbbrechen.Enabled Then
                        Me.cmdAbbrechen.Focus()
                    ElseIf Me.cmdAbbrechen.Focused Then
                        If Me.cmdOK.Enabled Then
                            Me.cmdOK.Focus()
                        End If
                    End If
                ElseIf Me.DetailView1.Focused Then
                    ' In each New/Edit/Delete row, New and Delete reach Edit only when Edit is
                    ' enabled. Edit goes Left to New and Right to Delete without checking whether
                    ' those are enabled.
                    If DetailView1.SelectedItem Is cmdGNSS_INET_neu Then
                        If e.KeyCode = Keys.Right _
                            AndAlso DirectCast(cmdGNSS_INET_bearbeiten, Resco.Controls.DetailView.Item).Enabled Then

                            DirectCast(cmdGNSS_INET_bearbeiten, Resco.Controls.DetailView.Item).SetFocus()
                            e.Handled = True
                        End If
                    ElseIf DetailView1.SelectedItem Is cmdGNSS_INET_bearbeiten Then
                        If e.KeyCode = Keys.Left Then
                            DirectCast(cmdGNSS_INET_neu, Resco.Controls.DetailView.Item).SetFocus()
                            e.Handled = True
                        Else
                            DirectCast(cmdGNSS_INET_löschen, Resco.Controls.DetailView.Item).SetFocus()
                            e.Handled = True
                        End If
                    ElseIf DetailView1.SelectedItem Is cmdGNSS_INET_löschen Then
                        If e.KeyCode = Keys.Left _
                            AndAlso DirectCast(cmdGNSS_INET_bearbeiten, Resco.Controls.DetailView.Item).Enabled Then

                            DirectCast(cmdGNSS_INET_bearbeiten, Resco.Controls.DetailView.Item).SetFocus()
                            e.Handled = True
                        End If

                    ElseIf DetailView1.SelectedItem Is cmdGNSS_RTK_neu Then
                        If e.KeyCode = Keys.Right _
                            AndAlso DirectCast(cmdGNSS_RTK_bearbeiten, Resco.Controls.DetailView.Item).Enabled Then

                            DirectCast(cmdGNSS_RTK_bearbeiten, Resco.Controls.DetailView.Item).SetFocus()
                            e.Handled = True
                        End If
                    ElseIf DetailView1.SelectedItem Is cmdGNSS_RTK_bearbeiten Then
                        If e.KeyCode = Keys.Left Then
                            DirectCast(cmdGNSS_RTK_neu, Resco.Controls.DetailView.Item).SetFocus()
                            e.Handled = True
                        Else
                            DirectCast(cmdGNSS_RTK_löschen, Resco.Controls.DetailView.Item).SetFocus()
                            e.Handled = True
                        End If
                    ElseIf DetailView1.SelectedItem Is cmdGNSS_RTK_löschen Then
                        If e.KeyCode = Keys.Left _
                            AndAlso DirectCast(cmdGNSS_RTK_bearbeiten, Resco.Controls.DetailView.Item).Enabled Then

                            DirectCast(cmdGNSS_RTK_bearbeiten, Resco.Controls.DetailView.Item).SetFocus()
                            e.Handled = True
                        End If

                    ElseIf DetailView1.SelectedItem Is cmdmittlRechtswert Then
                        ' Only Right is handled from the mean-value buttons; Left there is left to
                        ' the detail view.
                        If e.KeyCode = Keys.Right _
                            AndAlso DirectCast(txtmittlRechtswert, Resco.Controls.DetailView.Item).Enabled Then

                            DirectCast(txtmittlRechtswert, Resco.Controls.DetailView.Item).SetFocus()
                            e.Handled = True
                        End If
                    ElseIf DetailView1.SelectedItem Is cmdmittlGelHöhe _
                        AndAlso e.KeyCode = Keys.Right _
                        AndAlso DirectCast(txtmittlGelHöhe, Resco.Controls.DetailView.Item).Enabled Then

                        DirectCast(txtmittlGelHöhe, Resco.Controls.DetailView.Item).SetFocus()
                        e.Handled = True
                    End If
                End If
            End If

            ' End jumps straight to OK, or to Cancel when OK is disabled.
            If e.KeyCode = Keys.End Then
                If Funktionen.DetailView_Eingabefeld_selektiert(Me.DetailView1) Then
                    'Nicht bei selektierten Eingabefeld in den OK/ESC-Modus schalten,
                    'da NorbeTia sonst unnötig bis zur 2. Taste gebremst wird
                    Exit Sub
                End If

                If Me.cmdOK.Enabled Then
                    Me.cmdOK.Focus()
                Else
                    Me.cmdAbbrechen.Focus()
                End If
                e.Handled = True
            End If

            ' F12 is always consumed, but the on-screen keyboard opens only for the GNSS serial
            ' number field. What the user types there replaces the field text.
            If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F12 Then
                e.Handled = True

                Dim itm As Resco.Controls.DetailView.Item
                itm = Me.DetailView1.SelectedItem
                If itm Is Me.txtGNSS_Seriennummer Then
                    itm.Text = Funktionen.Bildschirmtastatur_anzeigen(DirectCast(itm, ItemTextBox_MideVo).Beschreibung_OnScreen_Tastatur, itm.Text, False, 0, "{0}", False, False, False, False)
                    Exit Sub
                End If
            End If

            ' F1 opens the help file that belongs to the active tab. Tab indexes 0 to 4 each have
            ' their own file; any other index opens nothing, although the key is still consumed.
            If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F1 Then
                e.Handled = True

                If Me.DetailView1.CurrentPageIndex = 0 Then
                    Funktionen.RTF_anzeigen(
                            "Parameter_Grundeinstellungen.rtf",
                            Me,
                            Nothing
                            )
                ElseIf Me.DetailView1.CurrentPageIndex = 1 Then
                    Funktionen.RTF_anzeigen(
                            "Parameter_GNSS.rtf",
                            Me,
                            Nothing
                            )
                ElseIf Me.DetailView1.CurrentPageIndex = 2 Then
                    Funktionen.RTF_anzeigen(
                            "Parameter_Polar.rtf",
                            Me,
                            Nothing
                            )
                ElseIf Me.DetailView1.CurrentPageIndex = 3 Then
                    Funktionen.RTF_anzeigen(
                            "Parameter_Lagesysteme.rtf",
                            Me,
                            Nothing
                            )
                ElseIf Me.DetailView1.CurrentPageIndex = 4 Then
                    Funktionen.RTF_anzeigen(
                            "Parameter_Höhensysteme.rtf",
                            Me,
                            Nothing
                            )
                End If
            End If
        End If
    End Sub

    Private Sub frmParameter_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' This check comes before the Key_handled test, so while the selection helper is shown, a
        ' pending Key_handled flag is not reset here.
        If _Auswahlhilfe_angezeigt Then
            Exit Sub
        End If


        If Me.DetailView1.Key_handled Then
            Me.DetailView1.Key_handled = False
            Exit Sub
        End If

        If _GNSS_allgemeine_Einstellungen_werden_angezeigt Then
            _ctrlGNSS_allgemeine_Einstellungen.KeyPress(sender, e)
            Exit Sub
        End If

        If _GNSS_Internetprofil_wird_angezeigt Then
            _ctrlGNSS_Internetzugang.KeyPress(sender, e)
            Exit Sub
        End If

        If _GNSS_RTK_Profil_wird_angezeigt Then
            _ctrlGNSS_RTK_Profil.KeyPress(sender, e)
            Exit Sub
        End If


        ' Escape calls the cancel handler directly, with Nothing as its EventArgs. Processing of
        ' the same key then continues below.
        If e.KeyChar = Chr(Keys.Escape) AndAlso cmdAbbrechen.Enabled Then
            Me.cmdAbbrechen_Click(Me.cmdAbbrechen, Nothing)
        End If

        ' Enter on a closed combobox does nothing here. Enter on an open one closes the list
        ' through the rest of this block; for the two coordinate system comboboxes, focus jumps
        ' straight to OK instead.
        If e.KeyChar = Chr(Keys.Enter) AndAlso Me.DetailView1.Focused Then
            If Funktionen.Detailview_Combobox_selektiert(Me.DetailView1) Then
                'bestätigen des Detailview Pop-Up, wenn es geöffnet ist
                If Not DirectCast(Me.DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub

                'Beim Detailviewitem cmbLST nicht weitersteuern, sondern direkt den Finish-Button anspringen
                If Me.DetailView1.SelectedItem Is cmbLST OrElse Me.DetailView1.SelectedItem Is cmbHST Then
                    e.Handled = True
                    Me.cmdOK.Focus()
                    Exit Sub
                End If
            End If


            ' For a selected link, Enter is neither moved on nor marked handled, so the link item
            ' still receives it.
            If Me.DetailView1.SelectedItem IsNot Nothing _
                AndAlso (TypeOf (Me.DetailView1.SelectedItem) Is ItemLink_MideVo _
                        OrElse TypeOf (Me.DetailView1.SelectedItem) Is Resco.Controls.DetailView.ItemLink) Then
                'Ein Link ist selektiert: In jedem Fall nicht weitersteuern
            Else
                ' When a tachymeter combobox is open, its LostFocus handler runs first, so the
                ' chosen value is applied before focus leaves the item.
                If Me.DetailView1.SelectedItem Is cmbTachymeterSchnittstelle AndAlso Me.cmbTachymeterSchnittstelle.DroppedDown _
                    OrElse Me.DetailView1.SelectedItem Is Me.cmbTachymetertyp AndAlso Me.cmbTachymetertyp.DroppedDown Then
                    cmbTachymeterSchnittstelle_LostFocus(Me.DetailView1.SelectedItem, New Resco.Controls.DetailView.ItemEventArgs())
                End If

                ' Enter on the last item has no next control to move to, so focus lands on OK.
                If Not Funktionen.Detailview_Focus_NächstesControl(Me.DetailView1, False, True, False) Then
                    Me.cmdOK.Focus()
                End If
                e.Handled = True
            End If
        End If

        ' Keys in the point number field go to the shared point number input routine, which can
        ' set e.Handled itself. This check runs even after Enter was handled above.
        If Me.DetailView1.SelectedItem Is Me.txtPNR_als_nächstes Then
            Funktionen.PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, Me.DetailView1.SelectedItem, e.Handled, True, False, False, 1)
        ElseIf e.KeyChar = "." AndAlso System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
            ' Example: typing "12.5" on a system whose decimal separator is a comma gives "12,5",
            ' because the dot is swallowed and a comma is sent in its place.
            e.Handled = True

            'einen Punkt in ein Komma umwandeln bei einem deutschen System
            Funktionen.SendKeys(",")
        End If
    End Sub


    Private Sub frmParameter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Skalieren: Einschalten um das Formular zu skalieren und Schrift/Fullscreen einzustellen
        Funktionen.Skalieren(Me, 0, 0)

        'Beispielliste lesen
        Dim HST_XML_einlesen As New System.Threading.Thread(AddressOf Höhenstati_XML_einlesen)

        ' Background threads do not keep the application alive if the form is closed while the XML
        ' is still being read.
        HST_XML_einlesen.IsBackground = True
        HST_XML_einlesen.Start()

        'Beispielliste lesen
        Dim LST_XML_einlesen As New System.Threading.Thread(AddressOf Lagestaten_XML_einlesen)

        LST_XML_einlesen.IsBackground = True
        LST_XML_einlesen.Start()

        ' Both threads must have finished before Laden, the defaults and the LST check below run.
        ' Projekt_LST_hinzu and Projekt_HST_hinzu read the lists those threads fill.
        HST_XML_einlesen.Join()
        LST_XML_einlesen.Join()

        ' Laden runs only after both XML lists are complete, because it adds systems by name and
        ' looks those names up in the lists.
        Laden()

        ' KeyPreview makes the form's KeyDown and KeyPress handlers receive keys before the
        ' focused control does, which the routing above depends on.
        Me.KeyPreview = True

        Funktionen.Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

        ' Default values are written only the first time a project is opened, so settings the user
        ' changed later are not overwritten.
        If Globale_Objekte.Parameter.Projekt_erstmalig_in_GEO_geöffnet Then
            'Die auf Komponentenebene definierten Standardwerte übergeben
            Polare_Einstellungen_mit_Standardeinstellungen_vorbelegen()
            GNSS_Einstellungen_mit_Standardeinstellungen_vorbelegen()
            Disto_Einstellungen_mit_Standardeinstellungen_vorbelegen()
        End If

        ' The selection button is enabled only after Laden has filled cmbLST, so it depends on the
        ' final item count.
        prüfe_ob_optionale_LSTs_möglich()

        'Auswahl des ersten Parameters
        Me.DetailView1.SelectedItem = Me.cmbLST
    End Sub

    ''' <summary>
    ''' Example: with a single entry in cmbLST there is nothing to choose from, so cmdAuswahl is
    ''' disabled; with two or more entries it is enabled.
    ''' </summary>
    Private Sub prüfe_ob_optionale_LSTs_möglich()
        'Prüfe, ob überhaupt mehrere Lagesysteme im Auwahlmenü stehen
        If DirectCast(Me.cmbLST.Items, Object()).Length > 1 Then
            Me.cmdAuswahl.Enabled = True
        Else
            Me.cmdAuswahl.Enabled = False
        End If

    End Sub


    ''' <summary>
    ''' Names are compared after trimming, so " UTM" and "UTM" count as the same system and the
    ''' second call returns without adding anything. An entry from the project parameters takes
    ''' precedence over a matching XML entry, because the project loop runs after the XML loop and
    ''' overwrites akt_Lagestatus.
    ''' </summary>
    Private Sub Projekt_LST_hinzu(ByVal LST_Bezeichnung As String)
        Dim i As Integer

        If DirectCast(Me.cmbLST.Items, Object()).Length > 0 Then
            For i = 0 To DirectCast(Me.cmbLST.Items, Object()).Length - 1
                If DirectCast(Me.cmbLST.Items, Object())(i).ToString.Trim = LST_Bezeichnung.Trim Then
                    Exit Sub
                End If
            Next
        End If

        'Die oben absteigend nach Bezeichnung sortiert eingelesenen vordefinierten Lagesysteme werden jedem Projekt zugeordnet, das erste als Standard voreingestellt.

        Dim akt_Lagestatus As Lagestatus = Nothing
        If _Lagestaten_aus_XML.Count > 0 Then
            For i = 0 To _Lagestaten_aus_XML.Count - 1
                If _Lagestaten_aus_XML(i).LST.Trim = LST_Bezeichnung.Trim Then
                    akt_Lagestatus = _Lagestaten_aus_XML(i)
                    Exit For
                End If
            Next
        End If

        Dim neuer_LST As Lagestatus

        For Each neuer_LST In Globale_Objekte.Parameter.Lagestati
            If neuer_LST.LST.Trim = LST_Bezeichnung.Trim Then
                akt_Lagestatus = neuer_LST
                Exit For
            End If
        Next
        'Aus dem XML eingelesen? wenn nicht, erzeugen
        If akt_Lagestatus Is Nothing Then
            ' A system found in neither list is created as a local system with zero mean height
            ' and zero mean easting.
            akt_Lagestatus = New Lagestatus
            akt_Lagestatus.LST = LST_Bezeichnung
            akt_Lagestatus.Abbildungsvorschrift = Lagestatus.Abbildungsvorschriften.lokal
            akt_Lagestatus.mittlere_Gelände_Höhe = 0
            akt_Lagestatus.mittlerer_Rechtswert = 0

            ' The error limit is taken from the first XML entry only when that list is not empty;
            ' otherwise it keeps the default of a new Lagestatus.
            If _Lagestaten_aus_XML.Count > 0 Then
                'In einer noch leeren Lagestatusliste einen Lagestatus mit Beispielwerten einsetzen, aus der der Anwender bei Bedarf einen Lagestatus übernehmen kann.
                akt_Lagestatus.Fehlergrenze = _Lagestaten_aus_XML(0).Fehlergrenze
            End If
        End If


        ' The project list and the combobox both receive the entry in the same call, in the same
        ' order.
        _Lagestaten_Projekt.Add(akt_Lagestatus)

        Me.cmbLST.Add(akt_Lagestatus.LST)

    End Sub

    ''' <summary>
    ''' The lookup order differs from the position systems: an XML match is used as it is, and the
    ''' project parameters are searched only when the XML list has no entry with that trimmed name.
    ''' </summary>
    Private Sub Projekt_HST_hinzu(ByVal HST_Bezeichnung As String)
        Dim i As Integer

        If DirectCast(Me.cmbHST.Items, Object()).Length > 0 Then
            For i = 0 To DirectCast(Me.cmbHST.Items, Object()).Length - 1
                If DirectCast(Me.cmbHST.Items, Object())(i).ToString.Trim = HST_Bezeichnung.Trim Then
                    Exit Sub
                End If
            Next
        End If

        'Die oben absteigend nach Bezeichnung sortiert eingelesenen vordefinierten Lagesysteme werden jedem Projekt zugeordnet, das erste als Standard voreingestellt.

        Dim akt_Höhenstatus As Höhenstatus = Nothing
        If _Höhenstaten_aus_XML.Count > 0 Then
            For i = 0 To _Höhenstaten_aus_XML.Count - 1
                If _Höhenstaten_aus_XML(i).HST.Trim = HST_Bezeichnung.Trim Then
                    akt_Höhenstatus = _Höhenstaten_aus_XML(i)
                    Exit For
                End If
            Next
        End If

        If akt_Höhenstatus Is Nothing Then
            Dim neuer_HST As Höhenstatus

            For Each neuer_HST In Globale_Objekte.Parameter.Höhenstati
                If neuer_HST.HST.Trim = HST_Bezeichnung.Trim Then
                    akt_Höhenstatus = neuer_HST
                    Exit For
                End If
            Next
            'Aus dem XML eingelesen? wenn nicht, erzeugen
            If akt_Höhenstatus Is Nothing Then
                ' A newly created height system uses the requested name both as its key and as its
                ' display label.
                akt_Höhenstatus = New Höhenstatus
                akt_Höhenstatus.HST = HST_Bezeichnung
                akt_Höhenstatus.Bezeichner = HST_Bezeichnung
            End If
        End If
        _Höhenstaten_Projekt.Add(akt_Höhenstatus)

        Me.cmbHST.Add(akt_Höhenstatus.HST)

    End Sub

End Class
