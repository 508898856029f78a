''' <summary>
''' Lets the user import survey points and measurements into the current project, or export them,
''' over a serial port or through files, with one form serving both directions. InitModus must run
''' first: it sets the mode flag, fills the transfer-type combobox and restores saved settings from
''' the registry; the combobox's Changed handler then shows only the items that type needs.
''' cmdOK_Click maps the chosen index to a Datenaustausch routine and closes the form when that
''' routine reports success, while cmd_in_Datei_Click handles the folder-based project export. File
''' and folder fields keep the full path in Tag and a possibly shortened display in Text, and the
''' closing handler writes the settings back. KeyDown and KeyPress replace the default focus order
''' with a hand-made one over detail view, grid, radio buttons and buttons.
''' </summary>
Public Class frmDatenaustausch

    ''' <summary>
    ''' Besides the labels, this flag picks the registry key suffix (Export/Import) for format, file
    ''' and folder, and which of the two index tables cmdOK_Click and the Changed handler switch on.
    ''' </summary>
    Private _Exportmodus As Boolean = False     ' true, wenn die Form als Export-Form gestartet wurde. Sonst ist sie eine Import-Form.

    ''' <summary>
    ''' Shared progress display: cmdOK_Click and cmd_in_Datei_Click each start it with their own
    ''' step count and stop it afterwards, and it is passed into the transfer routines so they can
    ''' advance it.
    ''' </summary>
    Private _ctrlProgress As New ctrlBitteWarten

    ''' <summary>
    ''' When True, Escape (in KeyDown) and cmdAbbrechen_Click clear this flag rather than closing
    ''' the form, so a running wait loop can be ended without leaving the dialog.
    ''' </summary>
    Private _Warteschleife_läuft As Boolean = False

    ''' <summary>
    ''' Full paths of the files shown in GridDateien, in the same order as the grid rows, so
    ''' GridDateien.ActiveRowIndex in cmdOK_Click indexes straight into this list. Rebuilt together
    ''' with the grid in vorhandene_ImEx_Dateien_auflisten.
    ''' </summary>
    Private _Import_Dateien As New List(Of String)

    ''' <summary>
    ''' Persists the dialog state under the Datenaustausch registry section so InitModus and
    ''' COM_Ports_auflisten can restore it next time. Format, file and folder use mode-specific keys
    ''' (for example Format_Export versus Format_Import), so import and export remember separate
    ''' choices, while port, baud, undulation and numbering start are shared by both modes.
    ''' </summary>
    Private Sub frmDatenaustausch_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Einstellungen für den Datenaustausch im Regestry sichern:
        RegWrite_MIDEVO("Datenaustausch", "Format_" & If(_Exportmodus, "Export", "Import"), cmbDatenaustauschTyp.SelectedIndex)
        ' Tag, not Text, is saved here: Text may hold a shortened display starting with '...',
        ' while Tag keeps the full path.
        RegWrite_MIDEVO("Datenaustausch", "Datei_" & If(_Exportmodus, "Export", "Import"), txtAustauschdatei.Tag)
        RegWrite_MIDEVO("Datenaustausch", "Verzeichnis_" & If(_Exportmodus, "Export", "Import"), txtAustauschVerzeichnis.Tag)
        RegWrite_MIDEVO("Datenaustausch", "COM_Port", cmbCOMPort.Text)
        RegWrite_MIDEVO("Datenaustausch", "COM_Baud", cmbCOMParameter.Text)
        ' If Load disabled and cleared this checkbox because undulation is unavailable, False is
        ' what gets stored.
        RegWrite_MIDEVO("Datenaustausch", "Undulation_anbringen", chkUndulation_anbringen.Checked)
        RegWrite_MIDEVO("Datenaustausch", "PNR_nummerieren_ab", txtPNR_nummerieren_ab.Text)

        ' Only the options of the current mode are written; the other mode's stored values stay as
        ' they were. In import mode the averaging index is stored raw, and cmdOK_Click maps 0/1/2
        ' to the overwrite modes.
        If _Exportmodus Then
            ' Im Export:
            Dim exportart As String = "0"
            ' The radio choice is coded '0' points, '1' measurements, '2' both; InitModus decodes
            ' the same codes and treats anything else as '2'. If no button is checked, '0' is
            ' written.
            If rbExport_Punkte.Checked Then
                exportart = "0"
            ElseIf rbExport_Meßwerte.Checked Then
                exportart = "1"
            ElseIf rbExport_Punkte_und_Meßwerte.Checked Then
                exportart = "2"
            End If
            RegWrite_MIDEVO("Datenaustausch", "XML_Exportart", exportart)
        Else
            ' Im Import:
            RegWrite_MIDEVO("Datenaustausch", "Mittelung_Import", cmbMittelungsoption.SelectedIndex)
            RegWrite_MIDEVO("Datenaustausch", "Importdatei_löschen", chkDateiNachImportLöschen.Checked)
        End If

    End Sub

    ''' <summary>
    ''' Runs after InitModus when the form is shown: it scales the layout, hooks up hardware keys
    ''' and the on-screen keyboard, fills the port list, lists exchange files from the folder
    ''' InitModus restored, and decides whether geoid undulation can be offered.
    ''' </summary>
    Private Sub frmDatenaustausch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' KeyPreview lets the form's KeyDown and KeyPress handlers see keys before the focused
        ' control, which the custom focus navigation depends on.
        Me.KeyPreview = True

        Skalieren(Me, 0.0, 0.0)

        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

        ' Liste der COM-Ports aktualisieren:
        Call COM_Ports_auflisten()

        ' Import/Export-Verzeichnis auslesen:
        Call vorhandene_ImEx_Dateien_auflisten()

        ' PNR-Felder zurücksetzen:
        txtPNR_von.Value = Nothing
        ' Both PNR range fields start empty on every opening; unlike the other options they are
        ' not stored in the registry, and cmdOK_Click passes their Value unchanged to the file
        ' routines.
        txtPNR_bis.Value = Nothing

        'Undulationsoption überprüfen:
        chkDateiNachImportLöschen.BackColor = Color.White
        ' Undulation is offered when the license-free geoid database exists; otherwise only when
        ' the license's geoid module status is anything other than nicht_vorhanden.
        If Geoid_Höhen_SQLite.Lizenzfreie_Datenbank_vorhanden Then
            chkUndulation_anbringen.Enabled = True
        Else
            chkUndulation_anbringen.Enabled = (Lizenz.Modul_Geoid <> Softlock.Lizenz.Modulstatus.nicht_vorhanden)
        End If

        ' A disabled box is also unchecked, so a value restored from the registry by InitModus
        ' cannot switch undulation on when it is not available. InitModus does the same check, but
        ' Enabled is decided here.
        If chkUndulation_anbringen.Enabled = False Then
            chkUndulation_anbringen.Checked = False
        End If

        ' Aktives Control setzen:
        DetailView1.Focus()
        ' Starting with the transfer type item selected makes keyboard navigation begin at the top
        ' of the detail view.
        DetailView1.SelectedItem = Me.cmbDatenaustauschTyp

    End Sub

    ''' <summary>
    ''' Rebuilds the port combobox from COM_Ports() and selects the port saved in the registry
    ''' (default 'COM1'), falling back to the first entry when that name is not in the list. The
    ''' baud combobox keeps its fixed items and likewise selects the saved value (default '9600') or
    ''' index 0.
    ''' </summary>
    Private Sub COM_Ports_auflisten()
        Dim ports = COM_Ports()
        Dim i As Integer
        Dim selPort As String
        Dim selParam As String
        Dim j As Integer
        cmbCOMPort.Clear()
        ' A Nothing result just leaves the port list empty, and then no port is selected at all.
        If Not ports Is Nothing Then
            For i = 0 To ports.Length - 1
                cmbCOMPort.Add(ports(i))
            Next
        End If
        If cmbCOMPort.Items.Length > 0 Then
            cmbCOMPort.SelectedIndex = 0
            selPort = RegRead_MIDEVO("Datenaustausch", "COM_Port", "COM1")
            For i = 0 To cmbCOMPort.Items.Length - 1
                ' Items are compared as strings and the first match wins; for example saved 'COM3'
                ' with items COM1, COM3 selects index 1.
                If cmbCOMPort.Items(i) = selPort Then
                    cmbCOMPort.SelectedIndex = i
                    Exit For
                End If
            Next
        End If
        ' Index 0 is set first as a fallback, so an unknown stored baud still leaves a valid
        ' selection.
        cmbCOMParameter.SelectedIndex = 0
        selParam = RegRead_MIDEVO("Datenaustausch", "COM_Baud", "9600")
        For j = 0 To cmbCOMParameter.Items.Length - 1
            If cmbCOMParameter.Items(j) = selParam Then
                cmbCOMParameter.SelectedIndex = j
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles character keys: Escape cancels, Enter advances focus through the detail view and
    ''' then to grid, checkbox or buttons, Space checks a focused export radio button, and the PNR
    ''' fields and the decimal point get special input handling.
    ''' </summary>
    Private Sub frmDatenaustausch_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        ' Key_handled is set when the detail view has already acted on this key; the form clears
        ' the flag and ignores the key so it is processed only once. KeyDown opens with the same
        ' check.
        If DetailView1.Key_handled Then
            DetailView1.Key_handled = False
            Exit Sub
        End If

        If e.KeyChar = ChrW(Keys.Escape) Then
            e.Handled = True
            ' Escape goes through the cancel button's handler, so a running wait loop is stopped
            ' instead of the form closing.
            cmdAbbrechen_Click(Me.cmdAbbrechen, New EventArgs)
        ElseIf e.KeyChar = ChrW(Keys.Enter) Then
            ' Enter navigation applies only inside the detail view and not while the file-choose
            ' button item is selected.
            If DetailView1.Focused AndAlso Not DetailView1.SelectedItem Is Me.cmdAustauschdatei Then
                ' Wenn eine QP-Combobox selektiert ist, die Aufklappt sein könnte:
                ' Bei <Enter> diese nur aktivieren, wenn sie aufgeklappt ist.
                If Detailview_Combobox_selektiert(DetailView1) Then
                    ' A closed combobox returns here, so Enter does not move away from it; this
                    ' return also skips the PNR handling at the end of the method.
                    If Not CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                        Exit Sub
                    End If
                End If
                ' Detailview_Focus_NächstesControl returns False when there is no further item on
                ' the page; focus then falls to the first usable one of grid (only if it has
                ' rows), delete-after-import checkbox, OK or cancel.
                If Not Detailview_Focus_NächstesControl(DetailView1, False, False, False) Then
                    ' Sprung nach 'GridDateien', 'chkDateiNachImportLöschen', 'cmdOK' oder 'cmdAbbrechen':
                    If GridDateien.Visible AndAlso GridDateien.Rows.Count > 0 Then
                        GridDateien.Focus()
                    ElseIf chkDateiNachImportLöschen.Visible Then
                        chkDateiNachImportLöschen.Focus()
                    ElseIf cmdOK.Enabled Then
                        cmdOK.Focus()
                    ElseIf cmdAbbrechen.Enabled Then
                        cmdAbbrechen.Focus()
                    End If
                End If
            End If
        ElseIf e.KeyChar = ChrW(Keys.Space) Then
            ' <Leertaste> bei den ExportArt-RadioButtons als Checked-Trigger auswerten:
            If rbExport_Meßwerte.Focused OrElse rbExport_Punkte.Focused OrElse rbExport_Punkte_und_Meßwerte.Focused Then
                ' Funktionen.ActiveControl returns the focused control, which by the check above
                ' is one of the three export radio buttons. Setting Checked fires its
                ' CheckedChanged handler, which unchecks the other two.
                Dim rb As Resco.Controls.CommonControls.TouchRadioButton = Funktionen.ActiveControl(Me)
                If Not rb.Checked Then
                    rb.Checked = True
                End If
            End If
        End If

        ' In the PNR range fields every keystroke is passed, together with e.Handled and the
        ' selected item, to PNR_Eingabefeld_verarbeite_Tastendruck.
        If DetailView1.SelectedItem Is Me.txtPNR_von OrElse DetailView1.SelectedItem Is Me.txtPNR_bis Then
            PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView1.SelectedItem, e.Handled, True, False, False, 1)
        ElseIf e.KeyChar = "." AndAlso System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then      ' Ex: Komma statt Punkt für Dezimalwerte
            ' On a culture with a comma decimal separator a typed '.' is swallowed and a ',' is
            ' sent instead, so typing 12.5 ends up as 12,5.
            e.Handled = True
            Funktionen.SendKeys(",")
        End If

    End Sub

    ''' <summary>
    ''' Implements the form's own focus order for arrow and Tab keys, plus function keys: F6 opens
    ''' the telemetry menu, F10 confirms, F1 shows mode-specific help and End jumps to the buttons.
    ''' Down/Tab moves through the detail view, then grid or checkbox, file button, radio buttons,
    ''' OK and cancel; Up/Shift+Tab walks the chain backwards, and Left/Right cycle among the three
    ''' buttons.
    ''' </summary>
    Private Sub frmDatenaustausch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If DetailView1.Key_handled Then
            DetailView1.Key_handled = False
            Exit Sub
        End If

        ' Manuelle Korrektur der TAB-Reihenfolge:
        If Not e.KeyCode = Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
            Exit Sub
        End If

        ' Escape only cancels a running wait loop here; otherwise it reaches KeyPress, which
        ' closes the form.
        If e.KeyCode = Keys.Escape AndAlso _Warteschleife_läuft = True Then
            ' Warteschleifen abbrechen:
            e.Handled = True
            _Warteschleife_läuft = False
        End If

        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
            ' F6 "Zeige_TelemetrieTachymeterMenü":
            e.Handled = True
            Zeige_TelemetrieTachymeter_Menü(Me, False, False)
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            ' F10 Bestätigungstaste:
            e.Handled = True
            ' F10 acts like pressing OK, but only while the button is visible and enabled, so it
            ' cannot start a transfer while the form is disabled.
            If Me.cmdOK.Visible AndAlso cmdOK.Enabled Then cmdOK_Click(cmdOK, New EventArgs)

        ElseIf e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then
            ' Inside the detail view, Down/Tab moves to the next item; leaving the last item
            ' continues to grid, checkbox, file button, first radio button, OK or cancel, in that
            ' order of preference.
            If (DetailView1.Focused) Then
                If e.KeyCode = Keys.Down Then
                    ' Bei <Pfeil nach unten> die Auswahl bei einer aufgeklappten Combobox nicht abfangen,
                    ' sondern einfach der Combobox überlassen (z.B. Schnittstellenauswahl) :
                    If Detailview_Combobox_selektiert(DetailView1) Then
                        ' An open combobox keeps the arrow key for moving its own selection, so
                        ' e.Handled stays False and the method returns.
                        If CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                            Exit Sub
                        End If
                    End If
                End If
                e.Handled = True
                If Not Detailview_Focus_NächstesControl(DetailView1, False, True, False) Then
                    ' Sprung nach 'GridDateien', 'cmd_in_Datei', 'cmdOK' oder 'cmdAbbrechen':
                    If GridDateien.Visible AndAlso GridDateien.Rows.Count > 0 Then
                        GridDateien.Focus()
                    ElseIf chkDateiNachImportLöschen.Visible Then
                        chkDateiNachImportLöschen.Focus()
                    ElseIf cmd_in_Datei.Visible Then
                        cmd_in_Datei.Focus()
                    ElseIf rbExport_Punkte.Visible Then
                        rbExport_Punkte.Focus()
                    ElseIf cmdOK.Enabled Then
                        cmdOK.Focus()
                    ElseIf cmdAbbrechen.Enabled Then
                        cmdAbbrechen.Focus()
                    End If
                End If
                ' Exit Sub here also skips the End and F1 checks further down, which cannot match
                ' Down or Tab anyway.
                Exit Sub
            ElseIf cmd_in_Datei.Focused Then
                If cmdOK.Enabled Then
                    cmdOK.Focus()
                Else
                    cmdAbbrechen.Focus()
                End If
                e.Handled = True
            ElseIf cmdOK.Focused Then
                If cmdAbbrechen.Enabled Then
                    cmdAbbrechen.Focus()
                Else
                    ' From OK Down goes to cancel; if cancel is disabled, focus wraps back into
                    ' the detail view through
                    ' Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter.
                    Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, False, -1)
                End If
                e.Handled = True
            ElseIf cmdAbbrechen.Focused Then
                Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, False, -1)
                e.Handled = True
            ElseIf rbExport_Punkte.Focused Then
                rbExport_Meßwerte.Focus()
                e.Handled = True
            ElseIf rbExport_Meßwerte.Focused Then
                rbExport_Punkte_und_Meßwerte.Focus()
                e.Handled = True
            ElseIf rbExport_Punkte_und_Meßwerte.Focused Then
                ' Sprung zu cmdOK/cmdAbbrechen:
                If cmdOK.Enabled Then
                    cmdOK.Focus()
                Else
                    cmdAbbrechen.Focus()
                End If
                e.Handled = True
            End If
        ElseIf e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
            ' Up/Shift+Tab out of the first detail view item wraps to cancel (or OK), mirroring
            ' Down leaving the last item.
            If DetailView1.Focused Then
                If e.KeyCode = Keys.Up Then
                    ' Bei <Pfeil nach oben> die Auswahl bei einer aufgeklappten Combobox nicht abfangen,
                    ' sondern einfach der Combobox überlassen (z.B. Schnittstellenauswahl) :
                    If Detailview_Combobox_selektiert(DetailView1) Then
                        If CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                            Exit Sub
                        End If
                    End If
                End If
                e.Handled = True
                If Not Detailview_Focus_NächstesControl(DetailView1, True, True, False) Then
                    ' Sprung nach 'cmdAbbrechen' oder 'cmdOK':
                    If cmdAbbrechen.Enabled Then
                        cmdAbbrechen.Focus()
                    ElseIf cmdOK.Enabled Then
                        cmdOK.Focus()
                    End If
                End If
                Exit Sub

            ElseIf cmd_in_Datei.Focused Then
                If chkDateiNachImportLöschen.Visible Then
                    chkDateiNachImportLöschen.Focus()
                ElseIf GridDateien.Visible AndAlso GridDateien.Rows.Count > 0 Then
                    GridDateien.Focus()
                Else
                    Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, True, -1)
                End If
                e.Handled = True
            ElseIf cmdOK.Focused Then
                If cmd_in_Datei.Visible Then
                    cmd_in_Datei.Focus()
                ElseIf rbExport_Punkte_und_Meßwerte.Visible Then
                    rbExport_Punkte_und_Meßwerte.Focus()
                ElseIf chkDateiNachImportLöschen.Visible Then
                    chkDateiNachImportLöschen.Focus()
                ElseIf GridDateien.Visible AndAlso GridDateien.Rows.Count > 0 Then
                    GridDateien.Focus()
                Else
                    Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, True, -1)
                End If
                e.Handled = True
            ElseIf cmdAbbrechen.Focused Then
                ' Sprung zu cmdOK/cmd_in_Datei:
                If cmdOK.Enabled Then
                    cmdOK.Focus()
                ElseIf cmd_in_Datei.Visible Then
                    cmd_in_Datei.Focus()
                ElseIf rbExport_Punkte_und_Meßwerte.Visible Then
                    rbExport_Punkte_und_Meßwerte.Focus()
                End If
                e.Handled = True
            ElseIf GridDateien.Focused Then
                If Not e.KeyCode = Keys.Up Then
                    Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, True, -1)
                End If
            ElseIf chkDateiNachImportLöschen.Focused Then
                If GridDateien.Visible Then
                    GridDateien.Focus()
                Else
                    Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, True, -1)
                End If
            ElseIf rbExport_Punkte_und_Meßwerte.Focused Then
                rbExport_Meßwerte.Focus()
                e.Handled = True
            ElseIf rbExport_Meßwerte.Focused Then
                rbExport_Punkte.Focus()
                e.Handled = True
            ElseIf rbExport_Punkte.Focused Then
                ' Sprung zum vorherigen Item:
                Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, True, -1)
                e.Handled = True
            End If
        ElseIf cmdOK.Focused OrElse cmdAbbrechen.Focused OrElse cmd_in_Datei.Focused Then
            If e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Right Then
                If cmd_in_Datei.Focused Then
                    ' Sprung zu cmdOK/cmdAbbrechen:
                    If cmdOK.Enabled Then
                        If e.KeyCode = Keys.Left Then
                            cmdAbbrechen.Focus()
                        Else
                            cmdOK.Focus()
                        End If
                    Else
                        cmdAbbrechen.Focus()
                    End If
                ElseIf cmdOK.Focused Then
                    ' Sprung im OK-Button zu cmd_in_Datei/cmdAbbrechen:
                    If cmd_in_Datei.Visible Then
                        If e.KeyCode = Keys.Left Then
                            cmd_in_Datei.Focus()
                        Else
                            cmdAbbrechen.Focus()
                        End If
                    ElseIf cmdAbbrechen.Enabled Then
                        cmdAbbrechen.Focus()
                    End If
                ElseIf cmdAbbrechen.Focused Then
                    If cmd_in_Datei.Visible Then
                        If e.KeyCode = Keys.Left Then
                            If cmdOK.Enabled Then
                                cmdOK.Focus()
                            Else
                                cmd_in_Datei.Focus()
                            End If
                        Else
                            cmd_in_Datei.Focus()
                        End If
                    ElseIf cmdOK.Enabled Then
                        cmdOK.Focus()
                    End If
                End If
                e.Handled = True
            End If
        End If

        ' End jumps to OK or cancel on the first page unless an input field is selected, where End
        ' keeps its normal meaning inside the text. On other pages the key is only marked handled.
        If e.KeyCode = Keys.End Then
            If DetailView_Eingabefeld_selektiert(DetailView1) Then
                Exit Sub
            End If
            Select Case DetailView1.CurrentPageIndex
                Case 0
                    If cmdOK.Enabled Then
                        cmdOK.Focus()
                    ElseIf cmdAbbrechen.Enabled Then
                        cmdAbbrechen.Focus()
                    End If
            End Select
            e.Handled = True
        End If

        ' F1 opens the RTF help file matching the current mode.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
            ' F1 Hilfe:
            e.Handled = True
            If Me._Exportmodus Then
                RTF_anzeigen("Datenaustausch_Export.rtf", Me, Nothing)
            Else
                RTF_anzeigen("Datenaustausch_Import.rtf", Me, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Enables or disables the detail view and the three buttons together; DoEvents lets the
    ''' disabled state paint before a long transfer blocks the UI thread. cmdOK_Click calls it with
    ''' True before and False after the transfer.
    ''' </summary>
    Private Sub Form_Disablen(ByVal Disabled As Boolean)
        'Form wird vor dem Import deaktiviert.
        DetailView1.Enabled = Not Disabled
        cmdOK.Enabled = Not Disabled
        cmdAbbrechen.Enabled = Not Disabled
        cmd_in_Datei.Enabled = Not Disabled
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs the selected import or export synchronously: it disables the form, stores port and baud
    ''' as database parameters, starts the progress display, maps the combobox index to a
    ''' Datenaustausch routine, and closes the form only when that routine returned True. Exceptions
    ''' are shown by Fehlerdialog and leave the form open with its controls re-enabled.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim ret As Boolean

        Form_Disablen(True)
        Cursor_Waitcursor()

        ' Einstellungen für den Datenaustausch setzen:
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Datenaustausch_COM_Port", cmbCOMPort.Text)
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Datenaustausch_COM_Baud", cmbCOMParameter.Text)

        _ctrlProgress.Starten(Me, 1, If(_Exportmodus, "exportiere Daten", "importiere Daten"), "Bitte warten...", False, False)

        ret = False
        Try

            ' selZiffer is the combobox index translated to the case numbers below. The combobox
            ' omits the DBX entries when the device lacks DBX access, so in that case import
            ' indices from 3 are shifted up by 2 and export indices from 5 by 1, matching the full
            ' entry list.
            Dim selZiffer As Integer = cmbDatenaustauschTyp.SelectedIndex

            If Not Softlock.Geräteinformationen.unterstützt_DBX_Zugriff Then
                ' Falls das Gerät als Empfänger nicht unterstützt wird, die DBX-Übertragungen aus den Auswahlmöglichkeiten herausnehmen:
                If Not _Exportmodus Then
                    If selZiffer >= 3 Then
                        selZiffer += 2
                    End If
                Else
                    If selZiffer >= 5 Then
                        selZiffer += 1
                    End If
                End If
            End If

            If Not _Exportmodus Then
                ' Import:

                Select Case cmbMittelungsoption.SelectedIndex
                    ' Overwrite mode for import conflicts: 0 always takes new data, 1 keeps
                    ' existing data, 2 asks; any other index leaves
                    ' Datenaustausch.Überschreibmodus as it was before.
                    Case 0
                        Datenaustausch.Überschreibmodus = Datenaustausch.Überschreibmodus_Typ.neu_immer_überschreiben
                    Case 1
                        Datenaustausch.Überschreibmodus = Datenaustausch.Überschreibmodus_Typ.alt_beibehalten
                    Case 2
                        Datenaustausch.Überschreibmodus = Datenaustausch.Überschreibmodus_Typ.fragen
                End Select

                Select Case selZiffer

                    Case 0  ' Punkte aus Geo 8 (seriell)
                        ret = Datenaustausch.Geo8.Import_Punkte_über_Schnittstelle_Seriell(_ctrlProgress)

                    Case 1  ' Punkte aus Geo 8 (Datei)
                        ' Runs only when the active grid row has a matching path in
                        ' _Import_Dateien; otherwise ret stays False and the form stays open. The
                        ' checkbox decides whether the source file is deleted after import.
                        If _Import_Dateien.Count > GridDateien.ActiveRowIndex AndAlso GridDateien.ActiveRowIndex >= 0 Then
                            ret = Datenaustausch.Geo8.Import_Punkte_über_Datei(_Import_Dateien.Item(GridDateien.ActiveRowIndex), chkDateiNachImportLöschen.Checked, _ctrlProgress)
                        End If

                    Case 2  ' Punkte aus Datei (SELVATRO/TRIMBLE)
                        ' The file routines get Tag, the full path, because Text may be shortened
                        ' with '...'. PNR range and the undulation flag are passed through as
                        ' entered.
                        ret = Datenaustausch.SELVATRO_und_TRIMBLE.Import_Punkte_über_Datei(txtAustauschdatei.Tag, False, _ctrlProgress, txtPNR_von.Value, txtPNR_bis.Value, chkUndulation_anbringen.Checked)

                    Case 3  ' Punkte aus Datei (ALRINOR/DBX)
                        ret = Datenaustausch.ALRINOR_DBX.Import_Punkte_über_Datei(txtAustauschdatei.Tag, _ctrlProgress, txtPNR_von.Value, txtPNR_bis.Value, chkUndulation_anbringen.Checked)

                    Case 4  ' GPS-Messungen aus ALRINOR DBX
                        ' The GPS measurement import takes the numbering start and the
                        ' remove-existing flag instead of a PNR range.
                        ret = Datenaustausch.ALRINOR_DBX.Import_Messdaten_über_Datei(txtAustauschdatei.Tag, _ctrlProgress, txtPNR_nummerieren_ab.Value, chkVorhandeneMessungenEntfernen.Checked)

                End Select

            Else
                ' Export:

                Select Case selZiffer

                    Case 0  ' Punkte an Geo 8 (seriell)
                        ret = Datenaustausch.Geo8.Export_Punkte_über_Schnittstelle_Seriell(_ctrlProgress)

                    Case 1  ' Polare Meßdaten an Geo 8 (seriell)
                        ret = Datenaustausch.Geo8.Export_polare_Meßwerte_über_Schnittstelle_Seriell(_ctrlProgress)

                    Case 2  ' Projekt/Meßdaten an Geo 8 (in Datei)
                        ' ret stays False in this case, so after cmd_in_Datei_Click returns this
                        ' method does not close the form a second time; cmd_in_Datei_Click
                        ' restarts the progress display with its own step count.
                        cmd_in_Datei_Click(cmd_in_Datei, New System.EventArgs)  ' Hinweis: cmd_in_Datei_Click propagiert ein 'Me.Close()' nach erfolgreichem Export

                    Case 3  ' Punkte an Trimble (CSV-Datei)
                        ret = Datenaustausch.SELVATRO_und_TRIMBLE.Export_Punkte_über_Datei_CSV(txtAustauschdatei.Tag, _ctrlProgress, txtPNR_von.Value, txtPNR_bis.Value, chkUndulation_anbringen.Checked)

                    Case 4  ' Punkte an TRIMBLE (JXL-Datei)
                        ret = Datenaustausch.SELVATRO_und_TRIMBLE.Export_Punkte_über_Datei_JXL(txtAustauschdatei.Tag, _ctrlProgress, txtPNR_von.Value, txtPNR_bis.Value, chkUndulation_anbringen.Checked)

                    Case 5  ' Punkte an ALRINOR DBX-Datei:
                        ret = Datenaustausch.ALRINOR_DBX.Export_Punkte_über_Datei(txtAustauschdatei.Tag, _ctrlProgress, txtPNR_von.Value, txtPNR_bis.Value, chkUndulation_anbringen.Checked)

                End Select

            End If


        Catch ex As Exception
            ' Aufgetretene Fehlermeldung darstellen:
            Fehlerdialog(ex, "Fehler beim Datenaustausch! (" & If(_Exportmodus, "Export", "Import") & ":" & CStr(cmbDatenaustauschTyp.SelectedIndex) & ")")
        End Try

        ' Cleanup runs after success and failure alike, and focus returns to OK so the user can
        ' retry.
        Cursor_Default()
        _ctrlProgress.Stoppen()
        Call Form_Disablen(False)
        cmdOK.Focus()

        ' Closing only on success; the Closing handler then saves the settings.
        If ret = True Then Me.Close()

    End Sub

    ''' <summary>
    ''' Used by the button and by Escape from KeyPress; while a wait loop runs it only clears the
    ''' loop flag.
    ''' </summary>
    Private Sub cmdAbbrechen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAbbrechen.Click

        If _Warteschleife_läuft Then  ' Abbruch einer Warteschleife:
            _Warteschleife_läuft = False
        Else
            ' Normales Schließen:
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Configures the form for import (False) or export (True) and must be called before the form
    ''' is shown, because Load lists exchange files from the folder restored here. It rebuilds the
    ''' type combobox, whose entries and their order fix the indices cmdOK_Click and the Changed
    ''' handler switch on, then restores file, folder, format and option settings from the registry.
    ''' </summary>
    Public Sub InitModus(ByVal ist_Export As Boolean)

        _Exportmodus = ist_Export

        ' Formular auf den aktuellen Modus anpassen:
        Call cmbDatenaustauschTyp.Clear()

        ' GUI-Beschriftungen je nach Modus-Anpassungen:

        Me.cmdOK.Text = If(ist_Export, "Export", "Import")
        Me.cmbMittelungsoption.Visible = Not ist_Export
        Me.txtAustauschdatei.Visible = Not ist_Export
        ' In export mode the file row starts hidden; the Changed handler shows it only for file
        ' exports.
        Me.cmdAustauschdatei.Visible = Not ist_Export

        ' Anpassung der Beschriftung an den modus (Import/Export):
        HeaderTitel.Label = If(Not ist_Export, "Projekt importieren", "Projekt exportieren")
        Me.cmbDatenaustauschTyp.Label = If(ist_Export, "Ziel:", "Quelle:")

        ' Anpassung der Combobox-Items an den Modus:
        Dim IsPortrait As Boolean = ist_Hochformat_Bildschirm()
        If Not ist_Export Then
            ' Import:
            If Not IsPortrait Then
                cmbDatenaustauschTyp.Add("Punkte aus GEO8 (seriell)")
                cmbDatenaustauschTyp.Add("Projekt aus GEO8 (Datei)")
                cmbDatenaustauschTyp.Add("Punkte aus CSV-Datei")
                ' DBX entries are appended last and only with DBX access, so without it the import
                ' list has three entries, indices 0 to 2.
                If Softlock.Geräteinformationen.unterstützt_DBX_Zugriff Then cmbDatenaustauschTyp.Add("Punkte aus ALRINOR DBX")
                If Softlock.Geräteinformationen.unterstützt_DBX_Zugriff Then cmbDatenaustauschTyp.Add("GPS-Messungen aus ALRINOR DBX")
            Else
                cmbDatenaustauschTyp.Add("Punkte aus GEO8 (seriell)")
                cmbDatenaustauschTyp.Add("Projekt aus GEO8 (Datei)")
                cmbDatenaustauschTyp.Add("Punkte aus CSV-Datei")
                If Softlock.Geräteinformationen.unterstützt_DBX_Zugriff Then cmbDatenaustauschTyp.Add("Punkte aus ALRINOR DBX")
                If Softlock.Geräteinformationen.unterstützt_DBX_Zugriff Then cmbDatenaustauschTyp.Add("GPS-Messungen aus DBX")
            End If
        Else
            ' Export:
            If Not IsPortrait Then
                cmbDatenaustauschTyp.Add("Punkte an GEO8 (seriell)")
                cmbDatenaustauschTyp.Add("polare Meßwerte an GEO8 (seriell)")
                cmbDatenaustauschTyp.Add("Projekt/Meßdaten an GEO8 (Datei)")
                cmbDatenaustauschTyp.Add("Punkte an CSV-Datei")
                cmbDatenaustauschTyp.Add("Punkte an TRIMBLE (JXL-Datei)")
                ' Without DBX access the export list has five entries, indices 0 to 4.
                If Softlock.Geräteinformationen.unterstützt_DBX_Zugriff Then cmbDatenaustauschTyp.Add("Punkte in ALRINOR DBX")
            Else
                cmbDatenaustauschTyp.Add("Punkte an GEO8 (seriell)")
                cmbDatenaustauschTyp.Add("pol. Meßwerte an GEO8 (ser.)")
                cmbDatenaustauschTyp.Add("Proj./Meßdaten an GEO8 (Datei)")
                cmbDatenaustauschTyp.Add("Punkte an CSV-Datei")
                cmbDatenaustauschTyp.Add("Punkte an TRIMBLE (JXL)")
                If Softlock.Geräteinformationen.unterstützt_DBX_Zugriff Then cmbDatenaustauschTyp.Add("Punkte in ALRINOR DBX")
            End If
        End If
        ' Index 0 is set before the stored value is read, so a failed read below still leaves a
        ' valid selection.
        cmbDatenaustauschTyp.SelectedIndex = 0

        ' Umrechnung des Datenaustauschverzeichnisses:
        Try
            ' Tag holds the full path used by the transfer routines and the Closing handler; Text
            ' is for display only.
            txtAustauschdatei.Tag = RegRead_MIDEVO("Datenaustausch", "Datei_" & If(ist_Export, "Export", "Import"), "")
            txtAustauschdatei.Text = txtAustauschdatei.Tag
            txtAustauschVerzeichnis.Tag = RegRead_MIDEVO("Datenaustausch", "Verzeichnis_" & If(ist_Export, "Export", "Import"), "")
            txtAustauschVerzeichnis.Text = txtAustauschVerzeichnis.Tag
            ' Einstellungen für den Datenaustausch im Regestry einlesen:
            cmbDatenaustauschTyp.SelectedIndex = CInt(RegRead_MIDEVO("Datenaustausch", "Format_" & If(ist_Export, "Export", "Import"), CStr(0)))
            ' Defaults to True; Load unchecks it again when undulation is not available.
            chkUndulation_anbringen.Checked = CBool(RegRead_MIDEVO("Datenaustausch", "Undulation_anbringen", CStr(True)))
            If chkUndulation_anbringen.Enabled = False Then
                chkUndulation_anbringen.Checked = False
            End If
            txtPNR_nummerieren_ab.Text = RegRead_MIDEVO("Datenaustausch", "PNR_nummerieren_ab", "1")
            If ist_Export Then
                ' Im Export:
                Dim exportart As String = RegRead_MIDEVO("Datenaustausch", "XML_Exportart", "2")
                Select Case exportart
                    Case "0"
                        rbExport_Punkte.Checked = True
                    Case "1"
                        rbExport_Meßwerte.Checked = True
                    Case Else
                        rbExport_Punkte_und_Meßwerte.Checked = True
                End Select
            Else
                ' Im Import:
                cmbMittelungsoption.SelectedIndex = CInt(RegRead_MIDEVO("Datenaustausch", "Mittelung_Import", CStr(0)))
                chkDateiNachImportLöschen.Checked = CBool(RegRead_MIDEVO("Datenaustausch", "Importdatei_löschen", CStr(True)))
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Shows and hides the detail view items so only those used by the chosen type appear: port and
    ''' baud for serial transfers, grid and folder for the Geo8 file import, file name, PNR range
    ''' and undulation for file transfers, and the export-type radio buttons for the Geo8 project
    ''' export. Each branch sets every item explicitly, so the result does not depend on the
    ''' previous selection. In export mode the info text is refreshed at the end.
    ''' </summary>
    Private Sub cmbDatenaustauschTyp_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbDatenaustauschTyp.Changed

        Me.cmbMittelungsoption.Visible = Not _Exportmodus
        If Not _Exportmodus Then
            ' Import:
            Select Case Me.cmbDatenaustauschTyp.SelectedIndex
                Case 0  ' Punkte aus Geo 8 (seriell)
                    Me.GridDateien.Visible = False
                    Me.chkDateiNachImportLöschen.Visible = False
                    Me.ItemTrenner3.Visible = True
                    Me.ItemTrenner6.Visible = False
                    Me.txtAustauschdatei.Visible = False
                    Me.cmdAustauschdatei.Visible = False
                    Me.ItemTrenner5.Visible = False
                    Me.txtPNR_von.Visible = False
                    Me.txtPNR_bis.Visible = False
                    Me.cmbCOMPort.Visible = True
                    Me.cmbCOMParameter.Visible = True
                    Me.itmCOMPort_Parameter.Visible = True
                    Me.ItemTrenner4.Visible = False
                    Me.ItemDateiTitel.Visible = False
                    Me.ItemInfoText.Visible = False
                    Me.ItemInfoText2.Visible = False
                    Me.txtAustauschVerzeichnis.Visible = False
                    Me.cmdAustauschVerzeichnis.Visible = False
                    Me.chkUndulation_anbringen.Visible = False
                    Me.HeaderExportArt.Visible = False
                    Me.rbExport_Punkte.Visible = False
                    Me.rbExport_Meßwerte.Visible = False
                    Me.rbExport_Punkte_und_Meßwerte.Visible = False
                    Me.cmd_in_Datei.Visible = False
                    Me.txtPNR_nummerieren_ab.Visible = False
                    Me.chkVorhandeneMessungenEntfernen.Visible = False

                Case 1  ' Projekt aus Geo 8 (Datei)
                    ' The files are relisted first so the grid matches the current folder before
                    ' it becomes visible.
                    Call vorhandene_ImEx_Dateien_auflisten()
                    Me.GridDateien.Visible = True
                    Me.chkDateiNachImportLöschen.Visible = True
                    Me.ItemTrenner3.Visible = False
                    Me.ItemTrenner6.Visible = False
                    Me.txtAustauschdatei.Visible = False
                    Me.cmdAustauschdatei.Visible = False
                    Me.ItemTrenner5.Visible = False
                    Me.txtPNR_von.Visible = False
                    Me.txtPNR_bis.Visible = False
                    Me.cmbCOMPort.Visible = False
                    Me.cmbCOMParameter.Visible = False
                    Me.itmCOMPort_Parameter.Visible = False
                    Me.ItemTrenner4.Visible = True
                    Me.ItemDateiTitel.Visible = True
                    Me.ItemInfoText.Visible = False
                    Me.ItemInfoText2.Visible = False
                    Me.txtAustauschVerzeichnis.Visible = True
                    Me.cmdAustauschVerzeichnis.Visible = True
                    Me.chkUndulation_anbringen.Visible = False
                    Me.HeaderExportArt.Visible = False
                    Me.rbExport_Punkte.Visible = False
                    Me.rbExport_Meßwerte.Visible = False
                    Me.rbExport_Punkte_und_Meßwerte.Visible = False
                    Me.cmd_in_Datei.Visible = False
                    Me.txtPNR_nummerieren_ab.Visible = False
                    Me.chkVorhandeneMessungenEntfernen.Visible = False

                Case 2  ' Punkte aus Datei (SELVATRO/TRIMBLE)
                    Me.GridDateien.Visible = False
                    Me.chkDateiNachImportLöschen.Visible = False
                    Me.ItemTrenner3.Visible = True
                    Me.ItemTrenner6.Visible = False
                    Me.txtAustauschdatei.Visible = True
                    Me.cmdAustauschdatei.Visible = True
                    Me.ItemTrenner5.Visible = True
                    Me.txtPNR_von.Visible = True
                    Me.txtPNR_bis.Visible = True
                    Me.cmbCOMPort.Visible = False
                    Me.cmbCOMParameter.Visible = False
                    Me.itmCOMPort_Parameter.Visible = False
                    Me.ItemTrenner4.Visible = False
                    Me.ItemDateiTitel.Visible = False
                    Me.ItemInfoText.Visible = False
                    Me.ItemInfoText2.Visible = False
                    Me.txtAustauschVerzeichnis.Visible = False
                    Me.cmdAustauschVerzeichnis.Visible = False
                    Me.chkUndulation_anbringen.Visible = True
                    ' On import the checkbox is labelled for subtracting undulation, on export for
                    ' applying it; its label width is matched to the neighbouring item.
                    chkUndulation_anbringen.Text = "Undulation abziehen"
                    chkUndulation_anbringen.LabelWidth = cmbMittelungsoption.LabelWidth
                    Me.HeaderExportArt.Visible = False
                    Me.rbExport_Punkte.Visible = False
                    Me.rbExport_Meßwerte.Visible = False
                    Me.rbExport_Punkte_und_Meßwerte.Visible = False
                    Me.cmd_in_Datei.Visible = False
                    Me.txtPNR_nummerieren_ab.Visible = False
                    Me.chkVorhandeneMessungenEntfernen.Visible = False

                ' Cases 3 and 4 get the DBX file layout only with DBX access; without it they fall
                ' back to the serial layout.
                Case 3, 4  ' Punkte + Meßwerte aus Datei (ALRINOR/DBX)
                    If Softlock.Geräteinformationen.unterstützt_DBX_Zugriff Then
                        Me.GridDateien.Visible = False
                        Me.chkDateiNachImportLöschen.Visible = False
                        Me.ItemTrenner3.Visible = True
                        Me.ItemTrenner6.Visible = False
                        Me.txtAustauschdatei.Visible = True
                        Me.cmdAustauschdatei.Visible = True
                        Me.cmbCOMPort.Visible = False
                        Me.cmbCOMParameter.Visible = False
                        Me.itmCOMPort_Parameter.Visible = False
                        Me.ItemTrenner4.Visible = False
                        Me.ItemDateiTitel.Visible = False
                        Me.ItemInfoText.Visible = False
                        Me.ItemInfoText2.Visible = False
                        Me.txtAustauschVerzeichnis.Visible = False
                        Me.cmdAustauschVerzeichnis.Visible = False
                        Me.HeaderExportArt.Visible = False
                        Me.rbExport_Punkte.Visible = False
                        Me.rbExport_Meßwerte.Visible = False
                        Me.rbExport_Punkte_und_Meßwerte.Visible = False
                        Me.cmd_in_Datei.Visible = False
                        ' 3 is the DBX point import with PNR range and undulation; 4 is the GPS
                        ' measurement import, which numbers points from txtPNR_nummerieren_ab and
                        ' can remove existing measurements.
                        If cmbDatenaustauschTyp.SelectedIndex = 3 Then
                            Me.chkUndulation_anbringen.Visible = True
                            chkUndulation_anbringen.Text = "Undulation abziehen"
                            chkUndulation_anbringen.LabelWidth = cmbMittelungsoption.LabelWidth
                            Me.txtPNR_nummerieren_ab.Visible = False
                            Me.chkVorhandeneMessungenEntfernen.Visible = False
                            Me.ItemTrenner5.Visible = True
                            Me.txtPNR_von.Visible = True
                            Me.txtPNR_bis.Visible = True
                        Else
                            ' GPS-Meßwerte aus ALRINOR/DBX
                            Me.chkUndulation_anbringen.Visible = False
                            Me.ItemTrenner3.Visible = True
                            Me.ItemTrenner6.Visible = True
                            Me.ItemTrenner5.Visible = True
                            Me.txtPNR_nummerieren_ab.Visible = True
                            Me.chkVorhandeneMessungenEntfernen.Visible = True
                            Me.txtPNR_von.Visible = False
                            Me.txtPNR_bis.Visible = False
                            ' Averaging does not apply to the GPS measurement import, so its
                            ' combobox, shown at the top of this handler, is hidden again.
                            Me.cmbMittelungsoption.Visible = False
                        End If
                    Else
                        Me.GridDateien.Visible = False
                        Me.chkDateiNachImportLöschen.Visible = False
                        Me.ItemTrenner3.Visible = True
                        Me.ItemTrenner6.Visible = False
                        Me.txtAustauschdatei.Visible = False
                        Me.cmdAustauschdatei.Visible = False
                        Me.ItemTrenner5.Visible = False
                        Me.txtPNR_von.Visible = False
                        Me.txtPNR_bis.Visible = False
                        Me.cmbCOMPort.Visible = True
                        Me.cmbCOMParameter.Visible = True
                        Me.itmCOMPort_Parameter.Visible = True
                        Me.ItemTrenner4.Visible = False
                        Me.ItemDateiTitel.Visible = False
                        Me.ItemInfoText.Visible = False
                        Me.ItemInfoText2.Visible = False
                        Me.txtAustauschVerzeichnis.Visible = False
                        Me.cmdAustauschVerzeichnis.Visible = False
                        Me.chkUndulation_anbringen.Visible = False
                        Me.HeaderExportArt.Visible = False
                        Me.rbExport_Punkte.Visible = False
                        Me.rbExport_Meßwerte.Visible = False
                        Me.rbExport_Punkte_und_Meßwerte.Visible = False
                        Me.cmd_in_Datei.Visible = False
                        Me.txtPNR_nummerieren_ab.Visible = False
                        Me.chkVorhandeneMessungenEntfernen.Visible = False
                    End If

                Case 5  ' Messungen von Trimble NET GPS:
                    Me.GridDateien.Visible = False
                    Me.chkDateiNachImportLöschen.Visible = False
                    Me.ItemTrenner3.Visible = True
                    Me.ItemTrenner6.Visible = False
                    Me.txtAustauschdatei.Visible = False
                    Me.cmdAustauschdatei.Visible = False
                    Me.ItemTrenner5.Visible = False
                    Me.txtPNR_von.Visible = False
                    Me.txtPNR_bis.Visible = False
                    Me.cmbCOMPort.Visible = True
                    Me.cmbCOMParameter.Visible = True
                    Me.itmCOMPort_Parameter.Visible = True
                    Me.ItemTrenner4.Visible = False
                    Me.ItemDateiTitel.Visible = False
                    Me.ItemInfoText.Visible = False
                    Me.ItemInfoText2.Visible = False
                    Me.txtAustauschVerzeichnis.Visible = False
                    Me.cmdAustauschVerzeichnis.Visible = False
                    Me.chkUndulation_anbringen.Visible = False
                    Me.HeaderExportArt.Visible = False
                    Me.rbExport_Punkte.Visible = False
                    Me.rbExport_Meßwerte.Visible = False
                    Me.rbExport_Punkte_und_Meßwerte.Visible = False
                    Me.cmd_in_Datei.Visible = False
                    Me.txtPNR_nummerieren_ab.Visible = False
                    Me.chkVorhandeneMessungenEntfernen.Visible = False

            End Select

        Else
            ' Export:
            Select Case Me.cmbDatenaustauschTyp.SelectedIndex
                Case 0  ' Punkte an GEO 8 (seriell)
                    Me.cmbCOMPort.Visible = True
                    Me.cmbCOMParameter.Visible = True
                    Me.itmCOMPort_Parameter.Visible = True
                    Me.ItemTrenner3.Visible = True
                    Me.ItemTrenner6.Visible = False
                    Me.txtAustauschdatei.Visible = False
                    Me.cmdAustauschdatei.Visible = False
                    Me.GridDateien.Visible = False
                    Me.chkDateiNachImportLöschen.Visible = False
                    Me.ItemTrenner5.Visible = False
                    Me.txtPNR_von.Visible = False
                    Me.txtPNR_bis.Visible = False
                    Me.ItemTrenner4.Visible = False
                    Me.ItemDateiTitel.Visible = False
                    Me.ItemInfoText.Visible = True
                    Me.ItemInfoText2.Visible = False
                    Me.chkUndulation_anbringen.Visible = False
                    Me.txtAustauschVerzeichnis.Visible = False
                    Me.cmdAustauschVerzeichnis.Visible = False
                    Me.HeaderExportArt.Visible = False
                    Me.rbExport_Punkte.Visible = False
                    Me.rbExport_Meßwerte.Visible = False
                    Me.rbExport_Punkte_und_Meßwerte.Visible = False
                    Me.cmd_in_Datei.Visible = False
                    Me.txtPNR_nummerieren_ab.Visible = False
                    Me.chkVorhandeneMessungenEntfernen.Visible = False

                Case 1  ' Polare Meßdaten an Geo 8 (seriell)
                    Me.cmbCOMPort.Visible = True
                    Me.cmbCOMParameter.Visible = True
                    Me.itmCOMPort_Parameter.Visible = True
                    Me.ItemTrenner3.Visible = True
                    Me.ItemTrenner6.Visible = False
                    Me.txtAustauschdatei.Visible = False
                    Me.cmdAustauschdatei.Visible = False
                    Me.GridDateien.Visible = False
                    Me.chkDateiNachImportLöschen.Visible = False
                    Me.ItemTrenner5.Visible = False
                    Me.txtPNR_von.Visible = False
                    Me.txtPNR_bis.Visible = False
                    Me.ItemTrenner4.Visible = False
                    Me.ItemDateiTitel.Visible = False
                    Me.ItemInfoText.Visible = True
                    Me.ItemInfoText2.Visible = False
                    Me.chkUndulation_anbringen.Visible = False
                    Me.txtAustauschVerzeichnis.Visible = False
                    Me.cmdAustauschVerzeichnis.Visible = False
                    Me.HeaderExportArt.Visible = False
                    Me.rbExport_Punkte.Visible = False
                    Me.rbExport_Meßwerte.Visible = False
                    Me.rbExport_Punkte_und_Meßwerte.Visible = False
                    Me.cmd_in_Datei.Visible = False
                    Me.txtPNR_nummerieren_ab.Visible = False
                    Me.chkVorhandeneMessungenEntfernen.Visible = False

                Case 2  ' Projekt/Meßdaten an GEO8 (Datei)
                    Me.cmbCOMPort.Visible = False
                    Me.cmbCOMParameter.Visible = False
                    Me.itmCOMPort_Parameter.Visible = False
                    Me.ItemTrenner3.Visible = True
                    Me.ItemTrenner6.Visible = False
                    Me.txtAustauschdatei.Visible = False
                    Me.cmdAustauschdatei.Visible = False
                    Me.GridDateien.Visible = False
                    Me.chkDateiNachImportLöschen.Visible = False
                    Me.ItemTrenner5.Visible = True
                    Me.txtPNR_von.Visible = False
                    Me.txtPNR_bis.Visible = False
                    Me.ItemTrenner4.Visible = False
                    Me.ItemDateiTitel.Visible = False
                    Me.ItemInfoText.Visible = True
                    Me.ItemInfoText2.Visible = False
                    Me.chkUndulation_anbringen.Visible = False
                    Me.txtAustauschVerzeichnis.Visible = False
                    Me.cmdAustauschVerzeichnis.Visible = False
                    Me.HeaderExportArt.Visible = True
                    Me.rbExport_Punkte.Visible = True
                    Me.rbExport_Meßwerte.Visible = True
                    Me.rbExport_Punkte_und_Meßwerte.Visible = True
                    Me.cmd_in_Datei.Visible = False
                    Me.txtPNR_nummerieren_ab.Visible = False
                    Me.chkVorhandeneMessungenEntfernen.Visible = False

                ' Indices 3 and 4 always use the file layout, index 5 only with DBX access.
                Case 3, 4, 5  ' Punkte + Meßwerte an Datei 
                    If cmbDatenaustauschTyp.SelectedIndex < 5 OrElse Softlock.Geräteinformationen.unterstützt_DBX_Zugriff Then
                        Me.GridDateien.Visible = False
                        Me.chkDateiNachImportLöschen.Visible = False
                        Me.ItemTrenner3.Visible = False
                        Me.ItemTrenner6.Visible = True
                        Me.txtAustauschdatei.Visible = True
                        Me.cmdAustauschdatei.Visible = True
                        Me.ItemTrenner5.Visible = True
                        Me.txtPNR_von.Visible = True
                        Me.txtPNR_bis.Visible = True
                        Me.cmbCOMPort.Visible = False
                        Me.cmbCOMParameter.Visible = False
                        Me.itmCOMPort_Parameter.Visible = False
                        Me.ItemTrenner4.Visible = False
                        Me.ItemDateiTitel.Visible = False
                        Me.ItemInfoText.Visible = False
                        Me.ItemInfoText2.Visible = False
                        Me.txtAustauschVerzeichnis.Visible = False
                        Me.cmdAustauschVerzeichnis.Visible = False
                        Me.chkUndulation_anbringen.Visible = True
                        chkUndulation_anbringen.Text = "Undulation anbringen"
                        chkUndulation_anbringen.LabelWidth = txtPNR_bis.LabelWidth
                        Me.HeaderExportArt.Visible = False
                        Me.rbExport_Punkte.Visible = False
                        Me.rbExport_Meßwerte.Visible = False
                        Me.rbExport_Punkte_und_Meßwerte.Visible = False
                        Me.cmd_in_Datei.Visible = False
                        txtAustauschdatei_Changed(Me.txtAustauschdatei, New Resco.Controls.DetailView.ItemEventArgs)    ' Setzt die Visible-Eigenschaften der Info-Labels (ItemInfoTexte)
                        Me.txtPNR_nummerieren_ab.Visible = False
                        Me.chkVorhandeneMessungenEntfernen.Visible = False
                    Else
                        Me.cmbCOMPort.Visible = True
                        Me.cmbCOMParameter.Visible = True
                        Me.itmCOMPort_Parameter.Visible = True
                        Me.ItemTrenner3.Visible = True
                        Me.ItemTrenner6.Visible = False
                        Me.txtAustauschdatei.Visible = False
                        Me.cmdAustauschdatei.Visible = False
                        Me.GridDateien.Visible = False
                        Me.chkDateiNachImportLöschen.Visible = False
                        Me.ItemTrenner5.Visible = False
                        Me.txtPNR_von.Visible = False
                        Me.txtPNR_bis.Visible = False
                        Me.ItemTrenner4.Visible = False
                        Me.ItemDateiTitel.Visible = False
                        Me.ItemInfoText.Visible = True
                        Me.ItemInfoText2.Visible = False
                        Me.txtAustauschVerzeichnis.Visible = False
                        Me.cmdAustauschVerzeichnis.Visible = False
                        Me.chkUndulation_anbringen.Visible = False
                        Me.HeaderExportArt.Visible = False
                        Me.rbExport_Punkte.Visible = False
                        Me.rbExport_Meßwerte.Visible = False
                        Me.rbExport_Punkte_und_Meßwerte.Visible = False
                        Me.cmd_in_Datei.Visible = False
                        Me.txtPNR_nummerieren_ab.Visible = False
                        Me.chkVorhandeneMessungenEntfernen.Visible = False
                    End If

                Case 6  ' Punkte an DBX/ALRINOR:
                    If Softlock.Geräteinformationen.unterstützt_DBX_Zugriff Then
                        Me.cmbCOMPort.Visible = True
                        Me.cmbCOMParameter.Visible = True
                        Me.itmCOMPort_Parameter.Visible = True
                        Me.ItemTrenner3.Visible = True
                        Me.ItemTrenner6.Visible = False
                        Me.txtAustauschdatei.Visible = False
                        Me.cmdAustauschdatei.Visible = False
                        Me.GridDateien.Visible = False
                        Me.chkDateiNachImportLöschen.Visible = False
                        Me.ItemTrenner5.Visible = False
                        Me.txtPNR_von.Visible = False
                        Me.txtPNR_bis.Visible = False
                        Me.ItemTrenner4.Visible = False
                        Me.ItemDateiTitel.Visible = False
                        Me.ItemInfoText.Visible = True
                        Me.ItemInfoText2.Visible = False
                        Me.txtAustauschVerzeichnis.Visible = False
                        Me.cmdAustauschVerzeichnis.Visible = False
                        Me.chkUndulation_anbringen.Visible = False
                        Me.HeaderExportArt.Visible = False
                        Me.rbExport_Punkte.Visible = False
                        Me.rbExport_Meßwerte.Visible = False
                        Me.rbExport_Punkte_und_Meßwerte.Visible = False
                        Me.cmd_in_Datei.Visible = False
                        Me.txtPNR_nummerieren_ab.Visible = False
                        Me.chkVorhandeneMessungenEntfernen.Visible = False
                    Else
                        Me.cmbCOMPort.Visible = True
                        Me.cmbCOMParameter.Visible = True
                        Me.itmCOMPort_Parameter.Visible = True
                        Me.ItemTrenner3.Visible = True
                        Me.ItemTrenner6.Visible = False
                        Me.txtAustauschdatei.Visible = False
                        Me.cmdAustauschdatei.Visible = False
                        Me.GridDateien.Visible = False
                        Me.chkDateiNachImportLöschen.Visible = False
                        Me.ItemTrenner5.Visible = False
                        Me.txtPNR_von.Visible = False
                        Me.txtPNR_bis.Visible = False
                        Me.ItemTrenner4.Visible = False
                        Me.ItemDateiTitel.Visible = False
                        Me.ItemInfoText.Visible = True
                        Me.ItemInfoText2.Visible = False
                        Me.txtAustauschVerzeichnis.Visible = False
                        Me.cmdAustauschVerzeichnis.Visible = False
                        Me.chkUndulation_anbringen.Visible = False
                        Me.HeaderExportArt.Visible = False
                        Me.rbExport_Punkte.Visible = False
                        Me.rbExport_Meßwerte.Visible = False
                        Me.rbExport_Punkte_und_Meßwerte.Visible = False
                        Me.cmd_in_Datei.Visible = False
                        Me.txtPNR_nummerieren_ab.Visible = False
                        Me.chkVorhandeneMessungenEntfernen.Visible = False
                    End If

                Case 7  ' Meßwerte an TRIMBLE:
                    Me.cmbCOMPort.Visible = True
                    Me.cmbCOMParameter.Visible = True
                    Me.itmCOMPort_Parameter.Visible = True
                    Me.ItemTrenner3.Visible = True
                    Me.ItemTrenner6.Visible = False
                    Me.txtAustauschdatei.Visible = False
                    Me.cmdAustauschdatei.Visible = False
                    Me.GridDateien.Visible = False
                    Me.chkDateiNachImportLöschen.Visible = False
                    Me.ItemTrenner5.Visible = False
                    Me.txtPNR_von.Visible = False
                    Me.txtPNR_bis.Visible = False
                    Me.ItemTrenner4.Visible = False
                    Me.ItemDateiTitel.Visible = False
                    Me.ItemInfoText.Visible = True
                    Me.ItemInfoText2.Visible = False
                    Me.txtAustauschVerzeichnis.Visible = False
                    Me.cmdAustauschVerzeichnis.Visible = False
                    Me.chkUndulation_anbringen.Visible = False
                    Me.HeaderExportArt.Visible = False
                    Me.rbExport_Punkte.Visible = False
                    Me.rbExport_Meßwerte.Visible = False
                    Me.rbExport_Punkte_und_Meßwerte.Visible = False
                    Me.cmd_in_Datei.Visible = False
                    Me.txtPNR_nummerieren_ab.Visible = False
                    Me.chkVorhandeneMessungenEntfernen.Visible = False

            End Select

            ' Runs after every export layout change so the info text matches the selected entry.
            Call Setze_Infotext()

        End If

    End Sub

    ''' <summary>
    ''' Sets the info label text from the raw combobox index. Indices without a text here, such as
    ''' the file exports 3 and 4, get an empty string; the Changed handler hides ItemInfoText for
    ''' those.
    ''' </summary>
    Public Sub Setze_Infotext()
        Dim infotext As String = ""
        Select Case Me.cmbDatenaustauschTyp.SelectedIndex
            Case 0  ' Punkte an Geo 8 (seriell)
                infotext = "Bitte bereiten Sie GEO8 auf den Empfang von Punkten vor und starten mit 'Export'."
            Case 1  ' polare Meßwerte an Geo 8 (seriell)
                infotext = "Bitte bereiten Sie GEO8 auf den Empfang von Meßwerten vor und starten mit 'Export'."
            Case 2  ' Proj.-/Meßdaten an GEO8 (Datei)
                infotext = "Hierüber können Sie eine XML-Datei z.B. zum manuellen " &
                            "Import in GEO8 erzeugen." & Environment.NewLine & Environment.NewLine &
                            "Um alternativ den direkten Austausch per PC-Verbindung durchzuführen," &
                            "wechseln Sie bitte zurück in das Hauptmenü und starten den Import über GEO8."
            Case 5  ' DBX-Exports an ALRINOR:
                infotext = "Bitte bereiten Sie den Empfänger auf den Import von Punkten vor und starten mit 'Export'."
            Case 6  ' Meßdaten an TRIMBLE:
                infotext = "Bitte bereiten Sie den Empfänger auf den Import von Meßwerten vor und starten mit 'Export'."
        End Select
        ItemInfoText.Text = infotext
    End Sub

    ''' <summary>
    ''' Fills GridDateien with name, size and last-write date of every file in the chosen exchange
    ''' folder, or in ExportPfad/ImportPfad when no usable folder is set, and rebuilds
    ''' _Import_Dateien in step with the rows. If reading the chosen folder throws, the exception is
    ''' logged, the folder field is cleared and the default folder is read instead; an exception
    ''' from that second read is not caught here.
    ''' </summary>
    Private Sub vorhandene_ImEx_Dateien_auflisten()

        ' Umrechnung des Datenaustauschverzeichnisses:
        Dim Dateien() As String
        Cursor_Waitcursor()
        Try
            ' Nothing, an empty string or a missing directory all fall back to the default path;
            ' the folder field is then cleared, so the Closing handler stores an empty folder.
            If Not txtAustauschVerzeichnis.Tag Is Nothing AndAlso Not txtAustauschVerzeichnis.Tag = "" AndAlso System.IO.Directory.Exists(CStr(txtAustauschVerzeichnis.Tag)) Then
                Dateien = System.IO.Directory.GetFiles(CStr(txtAustauschVerzeichnis.Tag))
            Else
                ' Verzeichnis nicht vorhanden > Standardverzeichnis lesen und in der Anzeige eintragen:
                If _Exportmodus Then
                    Dateien = System.IO.Directory.GetFiles(ExportPfad)
                Else
                    Dateien = System.IO.Directory.GetFiles(ImportPfad)
                End If
                txtAustauschVerzeichnis.Tag = ""
                txtAustauschVerzeichnis.Text = ""
            End If
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Hinweis: GEO8 - Austauschverzeichnis wurde auf das Standardverzeichnis zurückgesetzt.", False)
            txtAustauschVerzeichnis.Tag = ""
            txtAustauschVerzeichnis.Text = ""
            If _Exportmodus Then
                Dateien = System.IO.Directory.GetFiles(ExportPfad)
            Else
                Dateien = System.IO.Directory.GetFiles(ImportPfad)
            End If
        End Try

        Me.GridDateien.Rows.Clear()
        Me._Import_Dateien.Clear()
        ' All paths come from one folder, so sorting the full paths orders the rows by file name.
        If Dateien.Length > 0 Then
            ' Die Dateien sortieren:
            Array.Sort(Dateien)
            For i As Integer = 0 To Dateien.Length - 1
                Try

                    ' A file whose info cannot be read is logged and skipped before it reaches
                    ' _Import_Dateien, so row i and path i keep naming the same file.
                    Dim Dateiinfo As New System.IO.FileInfo(Dateien(i))

                    Dim liste_datei As New List(Of String)
                    liste_datei.Add(Dateiinfo.Name)
                    ' Size text comes from Dateigröße_String_anhand_Bytes and the date is
                    ' formatted as dd.MM.yyyy.
                    liste_datei.Add(Global.NorbeTia.Basis.Funktionen.Dateigröße_String_anhand_Bytes(Dateiinfo.Length))
                    liste_datei.Add((Dateiinfo.LastWriteTime).ToString("dd.MM.yyyy"))

                    Dim row_datei As New Resco.Controls.SmartGrid.Row(liste_datei)
                    Me.GridDateien.Rows.Add(row_datei)

                    Me._Import_Dateien.Add(Dateien(i))

                Catch ex As Exception
                    ' Fehlerbehandlung:
                    Fehler_Log_Datei_schreiben(ex, "Datenaustausch: Fehler beim Auflisten der Datei '" & Dateien(i) & "'!", False)
                End Try
            Next
        End If
        ' Activating the first row gives cmdOK_Click a valid ActiveRowIndex of 0 without the user
        ' having to pick a file.
        If Me.GridDateien.Rows.Count > 0 Then
            GridDateien.ActivateCell(0, 0)
        End If

        Cursor_Default()

    End Sub

    ''' <summary>
    ''' Enter in the grid starts the import for the active row, just like pressing OK.
    ''' </summary>
    Private Sub GridDateien_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles GridDateien.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            If cmdOK.Enabled Then
                Call cmdOK_Click(Me.cmdOK, New System.EventArgs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The focused grid shows its selection dark blue on white and the unfocused grid a paler light
    ''' steel blue, so it is visible whether keys go to the grid.
    ''' </summary>
    Private Sub GridDateien_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridDateien.GotFocus
        Me.GridDateien.SelectionBackColor = System.Drawing.Color.DarkBlue
        Me.GridDateien.SelectionForeColor = System.Drawing.Color.White
    End Sub

    Private Sub GridDateien_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridDateien.LostFocus
        Me.GridDateien.SelectionBackColor = System.Drawing.Color.LightSteelBlue
        Me.GridDateien.SelectionForeColor = System.Drawing.Color.Black
    End Sub

    ''' <summary>
    ''' OK is enabled only while a row is selected, and only for the Geo8 file import (import index
    ''' 1); other types leave OK alone.
    ''' </summary>
    Private Sub GridDateien_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridDateien.SelectionChanged
        If cmbDatenaustauschTyp.SelectedIndex = 1 AndAlso _Exportmodus = False Then
            ' Falls eine gültige Datei selektiert wurde, den OK-Button aktivieren:
            If Not Me.GridDateien.SelectedCell Is Nothing Then
                If Me.GridDateien.SelectedCell.RowIndex >= 0 Then
                    cmdOK.Enabled = True
                Else
                    cmdOK.Enabled = False
                End If
            Else
                cmdOK.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick the exchange file in a dialog whose start folder and filter depend on
    ''' mode and type, stores the full path in Tag and as display text, then returns focus to the
    ''' file item and moves on to the next item once a file was chosen. A cancelled dialog, with an
    ''' empty result, leaves the previous file in place.
    ''' </summary>
    Private Sub cmdAustauschdatei_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdAustauschdatei.Clicked

        Dim filterstring As String = ""
        Dim datei As String = ""

        If _Exportmodus Then
            Dim anfangsordner As String
            ' Export:
            Select Case cmbDatenaustauschTyp.SelectedIndex
                Case 5
                    ' The DBX export (index 5) filters on *.XCF; when the picked file does not
                    ' exist yet, a Funktionen helper derives the XCF file name to use.
                    datei = Funktionen.OpenSave_FileDialog(True, "Alrinor Geosystems\SmartWorx Viva\DBX", "DBX - Dateien (*.XCF)|*.XCF", True)
                    If Not datei = "" Then
                        If Not IO.File.Exists(datei) Then datei = Funktionen.ermittle_Alrinor_XCF_Dateinamen(datei)
                    End If
                Case Else
                    ' Other exports start in the folder of the current file if it still exists;
                    ' index 4 limits the filter to JXL, while index 3 passes an empty filter.
                    anfangsordner = String.Empty
                    If txtAustauschdatei.Tag IsNot Nothing AndAlso Not (txtAustauschdatei.Tag = String.Empty) Then
                        Dim d As String = System.IO.Path.GetDirectoryName(CStr(txtAustauschdatei.Tag))
                        If System.IO.Directory.Exists(d) Then anfangsordner = d
                    End If
                    If Me.cmbDatenaustauschTyp.SelectedIndex = 4 Then
                        filterstring = "JXL - Dateien (*.JXL)|*.JXL"
                    End If
                    datei = Funktionen.OpenSave_FileDialog(True, anfangsordner, filterstring, True)
            End Select
        Else
            ' Import:
            Select Case cmbDatenaustauschTyp.SelectedIndex
                Case 2  ' Punkte aus Datei (SELVATRO/TRIMBLE)
                    ' The CSV import offers all files first and *.csv as a second filter.
                    datei = Funktionen.OpenSave_FileDialog(False, "", "alle Dateien|*.*|CSV - Dateien|*.csv", True)
                Case 3, 4 ' Punkte + Meßdaten aus ALRINOR DBX
                    datei = Funktionen.OpenSave_FileDialog(False, "Alrinor Geosystems\SmartWorx Viva\DBX", "DBX - Dateien (*.XCF)|*.XCF", True)
                Case Else
                    datei = Funktionen.OpenSave_FileDialog(False, "", "", True)
            End Select
        End If


        If Not datei = "" Then
            ' Normale Dateiauswal, die Namen in den "File-BTN" eintragen:
            Me.txtAustauschdatei.Tag = datei
            Me.txtAustauschdatei.Text = datei
        End If

        ' Aktive Property setzen:
        Me.DetailView1.SelectedItem = cmdAustauschdatei
        ' After the dialog the file item is selected again and the detail view refocused, so
        ' keyboard navigation continues from this item.
        DetailView1.Focus()
        Me.cmdAustauschdatei.SetFocus()

        If Not datei = "" Then
            Call Detailview_Focus_NächstesControl(Me.DetailView1, False, True, False)
        End If

    End Sub

    ''' <summary>
    ''' Keeps the visible text short and, for the DBX export, tells whether Export will write into
    ''' an existing file or create a new one. Only Text is shortened; Tag keeps the full path the
    ''' routines use.
    ''' </summary>
    Private Sub txtAustauschdatei_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAustauschdatei.Changed
        ' Anzeigeverkürzung:
        Dim maxlength As Integer
        maxlength = 28
        ' With maxlength 28, a 40-character path becomes '...' plus its last 28 characters, 31 in
        ' total. Shortening an already shortened text yields the same text again, since its last
        ' 28 characters do not change.
        If Me.txtAustauschdatei.Text.Length >= maxlength Then
            ' Die Anzeige ist zu lang geworden >> anzeigen der letzten 'maxlength' Zeichen im Feld:
            Me.txtAustauschdatei.Text = "..." & Me.txtAustauschdatei.Text.Substring(Me.txtAustauschdatei.Text.Length - maxlength)
        End If

        Me.ItemInfoText2.Visible = False
        ' The existence check uses Tag, the full path, because Text may now start with '...'.
        If _Exportmodus AndAlso Softlock.Geräteinformationen.unterstützt_DBX_Zugriff AndAlso cmbDatenaustauschTyp.SelectedIndex = 5 Then
            If IO.File.Exists(CStr(txtAustauschdatei.Tag)) Then
                ItemInfoText2.Text = "Klicken Sie auf 'Export', um die Daten in die vorhandene DBX-Datei zu exportieren."
            Else
                ItemInfoText2.Text = "Klicken Sie auf 'Export', um eine neue DBX-Datei mit den Exportdaten zu erzeugen."
            End If
            Me.ItemInfoText2.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Opens a folder dialog at the current folder if it exists, otherwise at ExportPfad or
    ''' ImportPfad by mode, and relists the files when a folder was chosen.
    ''' </summary>
    Private Sub cmdAustauschVerzeichnis_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdAustauschVerzeichnis.Clicked
        Dim gewähltes_Verzeichnis As String
        Dim initial_dir As String
        initial_dir = If(_Exportmodus, ExportPfad, ImportPfad)
        If Not txtAustauschVerzeichnis.Tag Is Nothing AndAlso Not txtAustauschVerzeichnis.Tag = "" AndAlso System.IO.Directory.Exists(CStr(txtAustauschVerzeichnis.Tag)) Then
            initial_dir = txtAustauschVerzeichnis.Tag
        End If

        gewähltes_Verzeichnis = FolderBrowseDialog(initial_dir)

        If Not gewähltes_Verzeichnis = "" Then
            ' Anzeige setzen:
            Me.txtAustauschVerzeichnis.Tag = gewähltes_Verzeichnis
            Me.txtAustauschVerzeichnis.Text = gewähltes_Verzeichnis
            Call vorhandene_ImEx_Dateien_auflisten()
        End If


        ' Aktive Property setzen:
        Me.DetailView1.SelectedItem = cmdAustauschVerzeichnis
        DetailView1.Focus()
        Me.cmdAustauschVerzeichnis.SetFocus()
    End Sub

    Private Sub txtAustauschVerzeichnis_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAustauschVerzeichnis.Changed
        ' Anzeigeverkürzung:
        Dim maxlength As Integer
        ' Same shortening as the file field but keeping the last 20 characters, so a 30-character
        ' folder shows as '...' followed by its last 20 characters.
        maxlength = 20
        If Me.txtAustauschVerzeichnis.Text.Length >= maxlength Then
            ' Die Anzeige ist zu lang geworden >> anzeigen der letzten 'maxlength' Zeichen im Feld:
            Me.txtAustauschVerzeichnis.Text = "..." & Me.txtAustauschVerzeichnis.Text.Substring(Me.txtAustauschVerzeichnis.Text.Length - maxlength)
        End If
    End Sub

    ''' <summary>
    ''' Exports the current project to a folder the user picks, in the form chosen by the radio
    ''' buttons: everything, points only, or each stored measurement stack in turn. Success means
    ''' the path returned by the export routine names an existing file, and then the form closes.
    ''' Called by its button and by cmdOK_Click for the Geo8 file export.
    ''' </summary>
    Private Sub cmd_in_Datei_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_in_Datei.Click

        Dim ret As Boolean = False
        Dim s As String
        Dim anfangspfad As String
        Dim ziel As String
        Try

            ' A stored exchange folder replaces ExportPfad as start only if it still exists.
            anfangspfad = Globale_Objekte.ExportPfad

            ' Versuch, einen alternativen Anfangspfad aus dem Feld 'AustauschVerzeichnis' auszulesen:
            If Not txtAustauschVerzeichnis.Tag Is Nothing AndAlso Not txtAustauschVerzeichnis.Tag = "" AndAlso System.IO.Directory.Exists(CStr(txtAustauschVerzeichnis.Tag)) Then anfangspfad = txtAustauschVerzeichnis.Tag
            ziel = FolderBrowseDialog(anfangspfad)
            ' An empty dialog result means nothing was chosen; ret stays False and the form stays
            ' open.
            If Not ziel = "" Then
                ' Anzeige setzen:
                txtAustauschVerzeichnis.Tag = ziel
                ' The chosen folder is also written to the folder field, so the Closing handler
                ' saves it as the export folder.
                txtAustauschVerzeichnis.Text = ziel
                Me.Enabled = False

                Cursor_Waitcursor()

                s = ""
                If rbExport_Punkte_und_Meßwerte.Checked Then
                    ' Step counts: 3 for the full project, 1 for points only (advanced once after
                    ' the export), and one per stack for measurements.
                    _ctrlProgress.Starten(Me, 3, "", "exportiere Projekt", False, False)
                    s = Datenaustausch.Geo8.Export_aktuelles_Projekt_vollständig_über_XML(Globale_Objekte.Projektname, ziel, _ctrlProgress)
                ElseIf rbExport_Punkte.Checked Then
                    _ctrlProgress.Starten(Me, 1, "", "exportiere Punkte", False, False)
                    s = Datenaustausch.Geo8.Export_Projekt_Punktdaten_über_XML(Globale_Objekte.Projektname, ziel)
                    _ctrlProgress.PerformStep(1)
                ElseIf rbExport_Meßwerte.Checked Then
                    ' Liste aller gespeicherten Meßstapel inkl. Standpunktnname auslesen:
                    Dim dat As List(Of String) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdateiIndizes
                    ' Übergabe dieser Meßstapeldateinamen an die Exportfunktion:
                    _ctrlProgress.Starten(Me, dat.Count, "", "exportiere Meßstapel", False, False)
                    ' The first call gets True and all later ones False, so the export routine can
                    ' tell the first stack from the rest; s keeps only the path returned by the
                    ' last call. With no stacks, s stays empty.
                    Dim erstes_Durchlaufen As Boolean = True
                    For Each datName As String In dat
                        s = Datenaustausch.Geo8.Export_Meßstapel_über_XML(Globale_Objekte.Projektname, datName, ziel, erstes_Durchlaufen, False)
                        _ctrlProgress.PerformStep(1)
                        erstes_Durchlaufen = False
                    Next
                End If
                Try
                    ' File.Exists returns False for an empty string, so no returned path counts as
                    ' failure; an exception here also leaves ret False.
                    ret = IO.File.Exists(s)
                Catch ex As Exception
                End Try
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Export (GEO8 / Datei)")
        End Try

        Cursor_Default()
        _ctrlProgress.Stoppen()
        ' The form was disabled only when a folder was picked; ending with Enabled True re-enables
        ' it in every case.
        Me.Enabled = False
        Me.Enabled = True
        cmd_in_Datei.Focus()

        If ret = True Then Me.Close()

    End Sub

    ''' <summary>
    ''' The three radio buttons are kept mutually exclusive by hand: checking one unchecks the other
    ''' two. Their handlers act only when Checked is True, so unchecking does not start a further
    ''' chain.
    ''' </summary>
    Private Sub rbExport_Meßwerte_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbExport_Meßwerte.CheckedChanged
        If rbExport_Meßwerte.Checked Then
            rbExport_Punkte.Checked = False
            rbExport_Punkte_und_Meßwerte.Checked = False
        End If
    End Sub

    Private Sub rbExport_Punkte_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbExport_Punkte.CheckedChanged
        If rbExport_Punkte.Checked Then
            rbExport_Meßwerte.Checked = False
            rbExport_Punkte_und_Meßwerte.Checked = False
        End If
    End Sub

    Private Sub rbExport_Punkte_und_Meßwerte_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbExport_Punkte_und_Meßwerte.CheckedChanged
        If rbExport_Punkte_und_Meßwerte.Checked Then
            rbExport_Punkte.Checked = False
            rbExport_Meßwerte.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Underlines the focused radio button's font as a focus marker; the LostFocus handler restores
    ''' the regular style with a new Font of the same name and size.
    ''' </summary>
    Private Sub rbExport_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbExport_Punkte_und_Meßwerte.GotFocus, rbExport_Punkte.GotFocus, rbExport_Meßwerte.GotFocus
        Dim rb As Resco.Controls.CommonControls.TouchRadioButton = sender
        rb.Font = New Font(rb.Font.Name, rb.Font.Size, FontStyle.Underline)
    End Sub

    Private Sub rbExport_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbExport_Punkte_und_Meßwerte.LostFocus, rbExport_Punkte.LostFocus, rbExport_Meßwerte.LostFocus
        Dim rb As Resco.Controls.CommonControls.TouchRadioButton = sender
        rb.Font = New Font(rb.Font.Name, rb.Font.Size, FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' After InitializeComponent, portrait screens get a rearranged layout: OK and cancel move 80
    ''' left and 80 down, the file button sits 35 higher aligned with OK, the grid narrows by 80 and
    ''' grows taller, and labels are shortened to fit 70-unit label widths.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        If ist_Hochformat_Bildschirm() Then
            ' Anpassung der Control-Ausrichtung auf dem Formular:
            With Me.cmdOK
                .Left -= 80
                .Top += 80
            End With

            With Me.cmdAbbrechen
                .Left -= 80
                .Top += 80
            End With

            With Me.cmd_in_Datei
                .Top -= 35
                .Left = Me.cmdOK.Left
                .Width = 184
            End With

            ' Dateiübersicht-Grid anpassen:
            Me.GridDateien.Width -= 80

            ' Liste Dateiinfos anpassen:
            GridDateien.ScrollBars = ScrollBars.Both
            ' The first column fills the remaining width and the other two fit their content; a
            ' minimum of 50 each keeps all three visible, with scrollbars enabled for overflow.
            Me.Column1.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Fill
            Me.Column2.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.AllCells
            Me.Column3.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.AllCells
            Me.Column1.MinimumWidth = 50
            Me.Column2.MinimumWidth = 50
            Me.Column3.MinimumWidth = 50

            ' Verkleinen der Labels der Schnittstellen-Items:
            Me.cmbDatenaustauschTyp.LabelWidth = 70
            Me.cmbCOMPort.LabelWidth = 70
            Me.cmbCOMParameter.LabelWidth = 70
            Me.cmbCOMParameter.Label = "Param.:"

            Me.txtAustauschdatei.LabelWidth = 70
            Me.txtAustauschVerzeichnis.LabelWidth = 70
            Me.txtAustauschVerzeichnis.Label = "Pfad:"
            Me.txtPNR_bis.LabelWidth = 70
            Me.txtPNR_von.LabelWidth = 70

            Me.cmbMittelungsoption.LabelWidth = 70
            Me.cmbMittelungsoption.Label = "Mittelung:"


            Me.txtPNR_nummerieren_ab.Label = "alpha. PNR nummer. ab:"
            Me.txtPNR_nummerieren_ab.LabelWidth = 160
            Me.chkVorhandeneMessungenEntfernen.Text = "vorhandene GPS-Messungen entf."

            Me.HeaderExportArt.LabelWidth = 70

            ' RadioButtons nach links rücken und UIItem-Frame anpassen:
            With Me.rbExport_Meßwerte
                .Left -= 15
            End With
            With Me.rbExport_Punkte
                .Left -= 15
            End With
            With Me.rbExport_Punkte_und_Meßwerte
                .Left -= 15
            End With
            With Me.Item2
                .Height += 4
            End With

            ' Anpassung der Kopfhöhe und Höhe des Dateiinfo-Grids:
            With Me.ItemDateiTitel
                ' The title item starts a new line, the grid moves down 16 and grows by 44, and
                ' the checkbox moves down the same 44 and aligns to the grid's left edge.
                .NewLine = True
            End With
            With Me.GridDateien
                .Top += 16
                .Height += 44
            End With
            With Me.chkDateiNachImportLöschen
                .Top += 44
                .Left = Me.GridDateien.Left

            End With
        End If

    End Sub

End Class
