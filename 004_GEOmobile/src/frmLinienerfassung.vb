' Dialog for choosing which line types a measured point belongs to and for editing each type's
' line settings: line function, arc function, connection and closing point numbers, and a parallel
' offset. The form fills its grid from the project's stored line types. The caller then hands over
' the point's captures and the computed points through Linienerfassungen_initialisieren, and after
' closing reads Linienerfassungen_aus_Dialog, the point lists and
' bearbeitete_Parallelen_AnfangspunktIDs. Working copies in _Linienerfassungen are matched to grid
' rows by name. Grid_Linienarten_SelectionChanged loads the selected copy into the detail fields,
' and change handlers write them back unless _Aktualisierung_unterbinden is set.
Imports System.Collections.Generic

Public Class frmLinienerfassung

    ''' <summary>
    ''' GNSS points of the current computation, or Nothing. When this is not Nothing,
    ''' Berechnungspunktart reports GNSS, so this list takes precedence over the polar list.
    ''' </summary>
    Private _Berechnungspunkte_GNSS As List(Of GPS_Punkt)
    ''' <summary>
    ''' Polar points of the current computation. They are consulted only when the GNSS list is
    ''' Nothing.
    ''' </summary>
    Private _Berechnungspunkte_Polar As List(Of Polarpunkt)
    ''' <summary>
    ''' Row index of the previous click on the grid. A second click on the same row toggles its
    ''' checkbox, so -1 forces the next click to only select.
    ''' </summary>
    Private _Grid_Linienarten_Click_letzter_RowIndex As Integer = -1
    ''' <summary>
    ''' ID of the computation step being edited. -1 means none: the usage check then skips no step,
    ''' and the parallel search then considers every point.
    ''' </summary>
    Private _BerechnungsschrittID As Integer = -1

    ''' <summary>
    ''' Working copies of the line captures, one per line type, found by comparing Linienart with
    ''' the text in grid column 1. The list stays Nothing until Linienerfassungen_initialisieren
    ''' runs, and row lookups return Nothing until then.
    ''' </summary>
    Private _Linienerfassungen As List(Of Linienerfassung)

#Region " Initialisierung "

    ''' <summary>
    ''' Builds the controls and fills the grid, then rearranges the layout for portrait screens. The
    ''' grid must be filled here because Linienerfassungen_initialisieren, called afterwards by the
    ''' owner, walks its rows.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        Linienarten_auflisten()


        ' Portrait layout: the top item grows to 120 and diff is the amount it grew. For example,
        ' if Item1 was 90 high, diff is 30: the grid shrinks by 30 and the buttons below move down
        ' by 30, the bottom row by 27.
        If ist_Hochformat_Bildschirm() Then
            Dim diff As Integer = 120 - Me.Item1.Height()

            Me.Item1.Height = 120

            Me.cmdLinieHinzu.Left = 10
            Me.cmdLinieHinzu.Width = 105

            Me.cmdLinieLöschen.Left = 125
            Me.cmdLinieLöschen.Width = 105


            Me.Grid_Linienarten.Left = 10
            Me.Grid_Linienarten.Width = 220

            'Konstante
            Dim diffx As Integer

            Me.Grid_Linienarten.Height = Me.Grid_Linienarten.Height() - diff

            ' A fixed horizontal shrink of 130 is applied to the label widths and to the left
            ' position of the point picker and function buttons, so that they fit the narrower
            ' screen.
            diffx = 130
            Me.Item7.LabelWidth = Me.Item7.LabelWidth - diffx
            Me.txtPNRAnschluss.LabelWidth = Me.txtPNRAnschluss.LabelWidth - diffx
            Me.txtPNRAbschluss.LabelWidth = Me.txtPNRAbschluss.LabelWidth - diffx
            Me.chkParallel.LabelWidth = Me.chkParallel.LabelWidth - diffx
            Me.txtParallel.LabelWidth = Me.txtParallel.LabelWidth - diffx
            Me.txtParallel.ItemWidth = Me.txtParallel.ItemWidth - diffx

            Me.cmdAGLinienfunktion.Top = Me.cmdAGLinienfunktion.Top + diff
            Me.cmdAGLinienfunktion.Left = Me.cmdAGLinienfunktion.Left - diffx

            Me.cmdAGBogenfunktion.Top = Me.cmdAGBogenfunktion.Top + diff
            Me.cmdAGBogenfunktion.Left = Me.cmdAGBogenfunktion.Left - diffx

            Me.cmdPNRAnschluss.Top = Me.cmdPNRAnschluss.Top + diff
            Me.cmdPNRAnschluss.Left = Me.cmdPNRAnschluss.Left - diffx


            Me.cmdPNRAbschluss.Top = Me.cmdPNRAbschluss.Top + diff
            Me.cmdPNRAbschluss.Left = Me.cmdPNRAbschluss.Left - diffx

            Me.cmdAktiveParalleleÄndern.Left = 10
            Me.cmdAktiveParalleleÄndern.Width = 220

            Me.cmdAktiveParalleleÄndern.Top = Me.cmdAktiveParalleleÄndern.Top + (diff - 3)

            Me.cmdOK.Top = Me.cmdOK.Top + (diff - 3)

            Me.cmdAbbrechen.Top = Me.cmdAbbrechen.Top + (diff - 3)

            cmdAlsStandard.Top = cmdAlsStandard.Top + (diff - 3)

            ' The shortened caption fits the 70-wide button used in this layout.
            Me.cmdAbbrechen.Text = "Abbr."

            Me.cmdAlsStandard.Width = 70
            Me.cmdOK.Width = 70
            Me.cmdAbbrechen.Width = 70

            Me.cmdAlsStandard.Left = 10
            Me.cmdOK.Left = 85
            Me.cmdAbbrechen.Left = 160
        End If
    End Sub

    ''' <summary>
    ''' KeyPreview lets the form's KeyDown and KeyPress handlers see keys before the focused child
    ''' control. The final call sets the detail fields' enabled state for the current selection and
    ''' clears _Aktualisierung_unterbinden.
    ''' </summary>
    Private Sub frmLinienerfassung_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Skalieren(Me)
        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
        Me.KeyPreview = True
        Grid_Linienarten_SelectionChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Keyboard navigation over a fixed focus ring of grid, buttons and detail view. Down and Tab
    ''' move forward, Up and Shift+Tab move backward, and End jumps to OK. F4 opens the point picker
    ''' of a selected PNR field, F6 opens the telemetry menu and F10 presses OK.
    ''' </summary>
    Private Sub frmLinienerfassung_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' While the shared parallel overlay is open, keys belong to it; the overlay's own handlers
        ' forward them to its control.
        If Not IsNothing(_ParalleleÄndern_Control) AndAlso Not _ParalleleÄndern_Control.IsDisposed AndAlso _ParalleleÄndern_Control.Visible Then
            Exit Sub 'key-Events überspringen
        End If

        'Gerätetastatur - siehe https://stackoverflow.com/questions/30661010/when-a-key-is-pressed-does-it-fire-any-keydown-events 
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            ' A device key that Bereinige_Keycode maps to TAB, but which is not the real Tab key,
            ' is sent again as a real Tab (with a + prefix when Shift is held). The Tab branches
            ' below then handle it on its next event.
            e.Handled = True
            Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
            e.Handled = True
            Zeige_TelemetrieTachymeter_Menü(Me)

        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            ' F10 acts as OK only while the button is enabled.
            If Me.cmdOK.Enabled Then
                Me.cmdOK_Click(Me.cmdOK, New System.EventArgs())
            End If
        Else
            ' F4 on a PNR field opens the same point picker as the field's button.
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F4 Then
                If DetailView_MideVo1.SelectedItem Is txtPNRAnschluss Then
                    cmdPNRAnschluss_Click(Nothing, Nothing)
                    Exit Sub
                ElseIf DetailView_MideVo1.SelectedItem Is txtPNRAbschluss Then
                    cmdPNRAbschluss_Click(Nothing, Nothing)
                    Exit Sub
                End If
            End If
            ' Tab on a PNR field first completes the typed number with the list forced.
            ' PNR_Vervollständigen then moves focus on by itself.
            If e.KeyData = Keys.Tab AndAlso DetailView_MideVo1.Focused Then
                If DetailView_MideVo1.SelectedItem Is txtPNRAnschluss OrElse DetailView_MideVo1.SelectedItem Is txtPNRAbschluss Then
                    e.Handled = True
                    PNR_Vervollständigen(True)
                    Exit Sub
                End If
            End If

            ' Forward order: Hinzu, Löschen, grid rows, Linienfunktion, Bogenfunktion, Anschluss
            ' field, the rest of the detail view, OK, Abbrechen, then back to Hinzu. Disabled
            ' buttons are skipped along the way.
            If e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then
                If DetailView_MideVo1.Focused Then
                    ' Down inside an open combobox list is left to the list, so its entries can be
                    ' browsed.
                    If e.KeyCode = Keys.Down AndAlso Detailview_Combobox_selektiert(DetailView_MideVo1) AndAlso CType(DetailView_MideVo1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                        Exit Sub 'Cursortastennavigation in der Combobox - Liste 
                    End If
                    e.Handled = True
                    Nächstes_Control()
                ElseIf Me.cmdLinieHinzu.Focused Then
                    If cmdLinieLöschen.Enabled Then
                        Me.cmdLinieLöschen.Focus()
                    ElseIf Grid_Linienarten.Rows.Count > 0 Then
                        Me.Grid_Linienarten.Focus()
                        ' ActivateCell(0, 0) puts focus on the first row's checkbox cell.
                        Me.Grid_Linienarten.ActivateCell(0, 0)
                    Else
                        Me.cmdOK.Focus()
                    End If
                ElseIf Me.cmdLinieLöschen.Focused Then
                    If Grid_Linienarten.Rows.Count > 0 Then
                        Me.Grid_Linienarten.Focus()
                        Me.Grid_Linienarten.ActivateCell(0, 0)
                    Else
                        Me.cmdOK.Focus()
                    End If
                ElseIf Me.cmdAGLinienfunktion.Focused Then
                    If cmdAGBogenfunktion.Enabled Then
                        Me.cmdAGBogenfunktion.Focus()
                    Else
                        'von Grid_Linienarten.Focus zu Anschlusspunktfenster springen (wg. Änderungen in Version 15)
                        DetailView_MideVo1.SelectedItem = txtPNRAnschluss
                        ' With the arc button disabled, forward movement goes straight into the
                        ' detail view's Anschluss field.
                        txtPNRAnschluss.SetFocus()

                    End If
                ElseIf Me.cmdAGBogenfunktion.Focused Then
                    'von Grid_Linienarten.Focus zu Anschlusspunktfenster springen (wg. Änderungen in Version 15)
                    DetailView_MideVo1.SelectedItem = txtPNRAnschluss
                    txtPNRAnschluss.SetFocus()

                ElseIf Me.cmdOK.Focused Then
                    cmdAbbrechen.Focus()
                ElseIf Me.cmdAbbrechen.Focused Then
                    cmdLinieHinzu.Focus()
                ElseIf Me.Grid_Linienarten.Focused Then
                    ' Inside the grid, Down moves one row and keeps the column. On the last row,
                    ' focus leaves for the line function button, or for OK when the line settings
                    ' are disabled.
                    If Grid_Linienarten.ActiveRowIndex < Grid_Linienarten.Rows.Count - 1 Then
                        Grid_Linienarten.ActivateCell(Grid_Linienarten.ActiveRowIndex + 1, Grid_Linienarten.ActiveColumnIndex)
                    Else
                        If cmdAGLinienfunktion.Enabled Then
                            Me.cmdAGLinienfunktion.Focus()
                        Else
                            Me.cmdOK.Focus()
                        End If
                    End If
                Else
                    cmdLinieHinzu.Focus()
                End If
                ' The key is marked handled even when no branch matched, so it does not also reach
                ' the focused control.
                e.Handled = True
            End If

            ' Backward order mirrors the forward ring. From OK, focus goes to the last enabled
            ' parallel field, otherwise to the last grid row, otherwise to Hinzu.
            If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
                If DetailView_MideVo1.Focused Then
                    If e.KeyCode = Keys.Down AndAlso Detailview_Combobox_selektiert(DetailView_MideVo1) AndAlso CType(DetailView_MideVo1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                        Exit Sub 'Cursortastennavigation in der Combobox - Liste 
                    End If
                    e.Handled = True
                    Vorheriges_Control()
                ElseIf Me.cmdOK.Focused Then
                    If Me.txtParallel.Enabled Then
                        DetailView_MideVo1.SelectedItem = txtParallel
                        txtParallel.SetFocus()
                    ElseIf Me.chkParallel.Enabled Then
                        DetailView_MideVo1.SelectedItem = chkParallel
                        chkParallel.SetFocus()
                    Else
                        If Grid_Linienarten.Rows.Count > 0 Then
                            Me.Grid_Linienarten.Focus()
                            ' Lands on the last row, as if entering the grid from below.
                            Me.Grid_Linienarten.ActivateCell(Grid_Linienarten.Rows.Count - 1, 0)
                        Else
                            Me.cmdLinieHinzu.Focus()
                        End If
                    End If
                ElseIf Me.cmdLinieLöschen.Focused Then
                    cmdLinieHinzu.Focus()
                ElseIf Me.cmdLinieHinzu.Focused Then
                    Me.cmdAbbrechen.Focus()
                ElseIf Me.cmdAGLinienfunktion.Focused Then
                    Me.Grid_Linienarten.Focus()
                ElseIf Me.cmdAGBogenfunktion.Focused Then
                    If cmdAGLinienfunktion.Enabled Then
                        cmdAGLinienfunktion.Focus()
                    Else
                        Grid_Linienarten.Focus()
                    End If
                ElseIf Me.cmdAbbrechen.Focused Then
                    Me.cmdOK.Focus()
                ElseIf Me.Grid_Linienarten.Focused Then
                    ' Up moves one row. From the first row, focus leaves the grid upward to
                    ' Löschen, or to Hinzu when Löschen is disabled.
                    If Grid_Linienarten.ActiveRowIndex > 0 Then
                        Grid_Linienarten.ActivateCell(Grid_Linienarten.ActiveRowIndex - 1, Grid_Linienarten.ActiveColumnIndex)
                    Else
                        If cmdLinieLöschen.Enabled Then
                            cmdLinieLöschen.Focus()
                        Else
                            Me.cmdLinieHinzu.Focus()
                        End If
                    End If
                Else
                    Me.cmdLinieHinzu.Focus()
                End If
                e.Handled = True
            End If
            ' End jumps to OK, except while a text field is selected; there the key is left to the
            ' field.
            If e.KeyCode = Keys.End Then
                If DetailView_Eingabefeld_selektiert(DetailView_MideVo1) Then
                    Exit Sub
                End If
                Me.cmdOK.Focus()
                e.Handled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Escape cancels from anywhere. Space toggles the active row's checkbox in the grid. Enter in
    ''' the detail view completes a PNR or moves on. Characters typed into a PNR field go to the
    ''' shared PNR key handler.
    ''' </summary>
    Private Sub frmLinienerfassung_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If Not IsNothing(_ParalleleÄndern_Control) AndAlso Not _ParalleleÄndern_Control.IsDisposed AndAlso _ParalleleÄndern_Control.Visible Then
            Exit Sub 'key-Events überspringen
        End If

        ' Escape (character 27) cancels the dialog; the checks below still run for the same key.
        If e.KeyChar = Chr(27) Then
            e.Handled = True
            Me.cmdAbbrechen_Click(Me.cmdAbbrechen, New System.EventArgs())
        End If


        ' Space toggles only while a row is active. Refresh redraws the changed "True"/"False"
        ' cell.
        If e.KeyChar = Chr(32) AndAlso Me.Grid_Linienarten.Focused Then
            If Me.Grid_Linienarten.ActiveRowIndex >= 0 Then
                e.Handled = True
                Grid_Punkte_CheckBoxEdit(Nothing, Nothing)
                Grid_Linienarten.Refresh()
            End If

        Else
            If e.KeyChar = Chr(13) AndAlso DetailView_MideVo1.Focused Then
                ' Enter on a closed combobox is left to the combobox so it can open its list.
                If Detailview_Combobox_selektiert(DetailView_MideVo1) AndAlso CType(DetailView_MideVo1.SelectedItem, ItemCombobox_MideVo).DroppedDown = False Then
                    Exit Sub
                End If
                e.Handled = True
                If DetailView_MideVo1.SelectedItem Is txtPNRAnschluss OrElse DetailView_MideVo1.SelectedItem Is txtPNRAbschluss Then
                    PNR_Vervollständigen(False)
                Else
                    Nächstes_Control()
                End If
            End If

            ' Runs for every key, including Enter, after the branch above may already have set
            ' Handled.
            If DetailView_MideVo1.SelectedItem Is txtPNRAnschluss OrElse DetailView_MideVo1.SelectedItem Is txtPNRAbschluss Then
                Funktionen.PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView_MideVo1.SelectedItem, e.Handled)
            ElseIf CStr(e.KeyChar) = "." AndAlso Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
                e.Handled = True
                Funktionen.SendKeys(",")
            End If
        End If

    End Sub


#End Region

    ''' <summary>
    ''' Saves the grid's line type names to the project before closing with OK. The captures
    ''' themselves are read by the caller through Linienerfassungen_aus_Dialog.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Speichere_Linienarten_zum_Projekt()
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        ' Only the result is set; the grid's line type list is saved to the project only through
        ' OK.
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Column 1 holds the name together with its index prefix, for example "3-Zaun". Names are
    ''' stored in grid order, including unchecked rows.
    ''' </summary>
    Private Sub Speichere_Linienarten_zum_Projekt()
        Dim LAs As New List(Of String)
        For rw As Integer = 0 To Grid_Linienarten.Rows.Count - 1
            LAs.Add(CStr(Grid_Linienarten.Rows(rw).Item(1)))
        Next
        ' The assignment replaces the stored list as a whole.
        Parameter.Linienerfassung_Linienarten_in_DB = LAs
    End Sub

#Region " Grid_Linienarten "

    ''' <summary>
    ''' A click on a row only selects it. A second click on the same row outside the checkbox column
    ''' 0, which is served by the CheckBoxEdit handler, toggles the checkbox. The row is remembered
    ''' afterwards and the focused colours are applied.
    ''' </summary>
    Private Sub Grid_Linienarten_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Linienarten.Click
        If Grid_Linienarten.ActiveRowIndex >= 0 AndAlso Grid_Linienarten.ActiveColumnIndex <> 0 AndAlso _
                        Grid_Linienarten.ActiveRowIndex = _Grid_Linienarten_Click_letzter_RowIndex Then  'nur wenn eine aktive Zeile selektiert ist!
            Grid_Punkte_CheckBoxEdit(Nothing, Nothing)
            Grid_Linienarten.Refresh()
        End If
        _Grid_Linienarten_Click_letzter_RowIndex = Grid_Linienarten.ActiveRowIndex
        Grid_Linienarten_GotFocus(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Toggles the active row's checkbox, which is stored as the string "True" or "False", then
    ''' re-runs SelectionChanged so the detail fields follow the new state. The click and Space
    ''' handlers also call it with Nothing arguments, so it never reads e.
    ''' </summary>
    Private Sub Grid_Punkte_CheckBoxEdit(ByVal sender As Object, ByVal e As Resco.Controls.SmartGrid.CheckBoxEditEventArgs) Handles Grid_Linienarten.CheckBoxEdit
        Dim value As Boolean = Grid_Linienarten.Rows(Grid_Linienarten.ActiveRowIndex)(0) = "True"
        Grid_Linienarten.Rows(Grid_Linienarten.ActiveRowIndex)(0) = If(value, "False", "True")
        Grid_Linienarten_SelectionChanged(Nothing, Nothing)
        ' SelectionChanged resets the remembered row to -1. Restoring it here lets the next click
        ' on the same row toggle again.
        _Grid_Linienarten_Click_letzter_RowIndex = Grid_Linienarten.ActiveRowIndex
    End Sub

    Private Sub Grid_Linienarten_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Linienarten.GotFocus
        ' Dark selection colours while the grid has focus and pale ones without focus, so the user
        ' can see whether keys go to the grid.
        Grid_Linienarten.SelectionBackColor = Color.DarkBlue
        Grid_Linienarten.SelectionForeColor = Color.White
    End Sub

    Private Sub Grid_Linienarten_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Linienarten.LostFocus
        Grid_Linienarten.SelectionBackColor = Color.LightSteelBlue
        Grid_Linienarten.SelectionForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the project's stored list. Every row starts unchecked;
    ''' Linienerfassungen_initialisieren checks the rows that have captures. BeginInit and
    ''' SuspendLayout keep the grid from redrawing once per added row.
    ''' </summary>
    Private Sub Linienarten_auflisten()
        Cursor_Waitcursor()
        Grid_Linienarten.BeginInit()
        Grid_Linienarten.SuspendLayout()

        Grid_Linienarten.Rows.Clear()

        Dim Linienart As String
        Dim r As Resco.Controls.SmartGrid.Row
        For Each Linienart In Parameter.Linienerfassung_Linienarten_in_DB
            ' Two cells per row: column 0 is the checkbox text and column 1 the line type name.
            r = New Resco.Controls.SmartGrid.Row(2)
            r.Item(0) = "False"
            r.Item(1) = Linienart
            Grid_Linienarten.Rows.Add(r)
        Next

        Grid_Linienarten.EndInit()
        Grid_Linienarten.ResumeLayout()
        Cursor_Default()

        ' With rows present, the first row's name cell is focused and counted as already clicked,
        ' so the next click toggles it. Without rows, the detail fields are disabled and focus
        ' goes to Hinzu.
        If Grid_Linienarten.Rows.Count > 0 Then
            Me.Grid_Linienarten.Focus()
            Grid_Linienarten.ActivateCell(0, 1)
            _Grid_Linienarten_Click_letzter_RowIndex = 0
        Else
            Grid_Linienarten_SelectionChanged(Nothing, Nothing)
            cmdLinieHinzu.Focus()
        End If
    End Sub

#End Region

#Region " Button - Linienverwaltung "

    ''' <summary>
    ''' Picks a type from the global Linienarten_G8L list and appends it as a new row. A Nothing or
    ''' empty result adds nothing.
    ''' </summary>
    Private Sub cmdLinieHinzu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLinieHinzu.Click
        If Linienarten_G8L.Count = 0 Then
            Messagebox_mit_Standardbuttons_anzeigen("Keine Linienarten definiert!")
            Exit Sub
        End If

        'Linienart über Dropdown-Screen erfassen 
        Try
            Dim Linienart As String = Linienart_auswählen("Linienart hinzufügen")

            ' Focus moves to the grid before the row is added, so the activation in
            ' Linienart_hinzu lands in a focused grid.
            If Linienart IsNot Nothing AndAlso Linienart <> String.Empty Then
                Me.Grid_Linienarten.Focus()
                Linienart_hinzu(Linienart)
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler im Linienartendialog aufgetreten!")
        End Try


        ' Lets pending paint and focus messages run after the picker has closed.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' True only for a real data row: a selected cell whose row exists, is not the header and has a
    ''' non-negative index.
    ''' </summary>
    Private Function Linie_selektiert() As Boolean
        If Grid_Linienarten.SelectedCell Is Nothing OrElse Grid_Linienarten.SelectedCell.Row Is Nothing OrElse _
            Grid_Linienarten.SelectedCell.Row.IsHeader OrElse Grid_Linienarten.SelectedCell.RowIndex < 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Removes the selected row after two checks: no other computation step may use the type, and
    ''' the user must confirm. The working copy with the same name is removed too, so
    ''' Linienerfassungen_aus_Dialog no longer returns it.
    ''' </summary>
    Private Sub cmdLinieLöschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLinieLöschen.Click
        If Linie_selektiert() Then
            ' Column 1 of the selected row holds the exact name that captures are matched against.
            Dim Linienart As String = CStr(Grid_Linienarten.SelectedCell.Row.Cells(1))
            'Prüfen ob Fahrbahnrand darf gelöscht werden
            If darf_Linienart_gelöscht_werden(Linienart) = False Then
                Messagebox_mit_Standardbuttons_anzeigen("Löschen nicht möglich, da die gewählte Linienart bereits verwendet wird!")
                Grid_Linienarten.Focus()
                Exit Sub
            End If
            If Messagebox_mit_Standardbuttons_anzeigen("Linienart '" & Linienart & "' wirklich entfernen?", MsgBoxStyle.YesNo, MsgBoxStyle.DefaultButton1, MsgBoxStyle.Question, MsgBoxStyle.DefaultButton1) = MsgBoxResult.Yes Then
                'Linienerfassungen_RAM co.löschen
                For Each Linienerfassung As Linienerfassung In Me._Linienerfassungen
                    If Linienerfassung.Linienart = Linienart Then
                        Me._Linienerfassungen.Remove(Linienerfassung)
                        ' Exit For is required: changing a List while enumerating it throws on the
                        ' next step of the loop. Names are unique because of their index prefix,
                        ' so one removal is enough.
                        Exit For
                    End If
                Next

                Grid_Linienarten.Rows.Remove(Grid_Linienarten.SelectedCell.Row)
                ' After removal the last row is selected. When none remain, the detail fields are
                ' disabled and focus goes to Hinzu.
                If Grid_Linienarten.Rows.Count > 0 Then
                    Me.Grid_Linienarten.Focus()
                    Me.Grid_Linienarten.ActivateCell(Grid_Linienarten.Rows.Count - 1, 1)
                Else
                    Grid_Linienarten_SelectionChanged(Nothing, Nothing)
                    cmdLinieHinzu.Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the computations and walks every step of those of type Ziele_erfassen or GPS_erfassen.
    ''' Each step's stored line captures are read, and the first capture with exactly this name
    ''' returns False. Any exception also returns False, so deletion stays blocked when the check
    ''' cannot finish. The wait cursor is reset in Finally on every path.
    ''' </summary>
    Private Function darf_Linienart_gelöscht_werden(ByVal Linienart As String) As Boolean
        'Prüfung, ob noch eine Berechnung (Bd) existiert, welche die Linienart enthält
        Try
            Funktionen.Cursor_Waitcursor()

            Dim Bds As List(Of Berechnung) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen("")
            For iBd As Integer = 0 To Bds.Count - 1
                Select Case Bds(iBd).Typ
                    Case Berechnung.Typdefinitionen.Ziele_erfassen, _
                        Berechnung.Typdefinitionen.GPS_erfassen
                        Dim bss As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Bds(iBd).ID)

                        For iBS As Integer = 0 To bss.Count - 1
                            With bss(iBS)
                                ' The step being edited is skipped: its captures are the ones on
                                ' screen and can still change in this dialog.
                                If .ID <> _BerechnungsschrittID Then
                                    ' The captures are deserialised from the step's
                                    ' Linienerfassungen value with Linienerfassung.FromXMLString.
                                    Dim Linienerfassungen As List(Of Linienerfassung) = Linienerfassung.FromXMLString(.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linienerfassungen))
                                    For Each Linienerfassung As Linienerfassung In Linienerfassungen
                                        If Linienerfassung.Linienart = Linienart Then
                                            Return False
                                        End If
                                    Next
                                End If
                            End With
                        Next
                End Select
            Next
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Prüfung der Verwendungen dieser Linienart!")
            Return False
        Finally
            Funktionen.Cursor_Default()
        End Try
        Return True 'eine Linienerfassung hat diese Linienart nicht enthalten
    End Function

    ''' <summary>
    ''' Gives each new name a running number prefix: the largest existing prefix plus one. For
    ''' example, rows "1-Zaun" and "4-Kante" give max 4, so adding "Zaun" yields "5-Zaun". Every
    ''' existing name must begin with an integer before its first hyphen, otherwise CInt throws.
    ''' </summary>
    Private Sub Linienart_hinzu(ByVal Linienartname_ohne_Index As String)
        'Fahrbahnrand gab es vorher immer automatisch, also muss hier der Punktindex um 1 verschoben werden
        Dim max As Integer = 0
        For i As Integer = 0 To Grid_Linienarten.Rows.Count - 1
            ' Only the part before the first hyphen is parsed, so the type name itself may contain
            ' further hyphens.
            Dim idx As Integer = CInt(Grid_Linienarten.Rows(i).Item(1).ToString().Split("-"c)(0))
            If idx > max Then
                max = idx
            End If
        Next

        Dim row As New Resco.Controls.SmartGrid.Row(2)
        row.Item(0) = "False"
        row.Item(1) = max + 1 & "-" & Linienartname_ohne_Index
        ' The row height is set explicitly because the row is built by hand rather than by the
        ' grid.
        row.Height = Grid_Linienarten.RowHeight

        'Linienerfassungen im RAM ergänzen 
        temporäre_Linienerfassung_hinzufügen(row)

        ' The working copy is created before the row is added. SelectionChanged, triggered by the
        ' activation below, can then already find it.
        Me.Grid_Linienarten.Rows.Add(row)

        ' Activating the new row selects it and counts as a click, so a second click toggles its
        ' checkbox.
        Grid_Linienarten.ActivateCell(Grid_Linienarten.Rows.Count - 1, 1)
        _Grid_Linienarten_Click_letzter_RowIndex = Grid_Linienarten.Rows.Count - 1
    End Sub


    ''' <summary>
    ''' Central refresh of the form. The detail fields are enabled only when a real row is selected
    ''' and checked. The row's working copy, or a set of defaults, is loaded into them. The arc
    ''' button is enabled only when a line function is set. When computed points exist, the parallel
    ''' fields are swapped for the active-parallel button.
    ''' </summary>
    Private Sub Grid_Linienarten_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Grid_Linienarten.SelectionChanged
        cmdLinieLöschen.Enabled = Linie_selektiert()
        ' Short-circuiting keeps SelectedCell from being read when no row is selected.
        Dim Enabled As Boolean = cmdLinieLöschen.Enabled AndAlso Grid_Linienarten.SelectedCell.Row(0) = "True"
        cmdAGLinienfunktion.Enabled = Enabled
        cmdAGBogenfunktion.Enabled = Enabled
        cmdPNRAnschluss.Enabled = Enabled
        txtPNRAnschluss.Enabled = Enabled
        cmdPNRAbschluss.Enabled = Enabled
        txtPNRAbschluss.Enabled = Enabled
        Item7.Enabled = Enabled
        HeaderMeter.Enabled = Enabled
        chkParallel.Enabled = Enabled
        ' The offset field additionally needs the parallel checkbox to be checked.
        txtParallel.Enabled = Enabled AndAlso chkParallel.Checked

        If Enabled Then
            txtParallel.LabelForeColor = Color.Black
        Else
            txtParallel.LabelForeColor = DetailView_MideVo1.DisabledForeColor
        End If

        ' Stays True while the fields are loaded, because each assignment raises a Changed event.
        ' Without it, half-loaded values would be written back into the working copy.
        _Aktualisierung_unterbinden = True

        'RAM-Linienerfassung zu grid? 
        If cmdLinieLöschen.Enabled AndAlso Linienerfassung_zu_Row(Grid_Linienarten.SelectedCell.Row) IsNot Nothing Then
            With Linienerfassung_zu_Row(Grid_Linienarten.SelectedCell.Row)

                cmdAGLinienfunktion.Text = [Linienerfassung].Linienfunktion_to_String(.Linienfunktion) 'Combobox ersetzt
                cmdAGBogenfunktion.Text = [Linienerfassung].Bogenfunktion_to_String(.Bogenfunktion) 'Combobox ersetzt
                txtPNRAnschluss.Value = .PNR_Anschluss
                txtPNRAbschluss.Value = .PNR_Abschluss
                chkParallel.Checked = .Parallele
                txtParallel.Value = .Parallelmaß
            End With
        Else
            ' Without a selected copy, the fields show defaults: no line or arc function, empty
            ' point numbers and no parallel.
            cmdAGLinienfunktion.Text = [Linienerfassung].Linienfunktion_to_String(Linienerfassung.eLinienfunktion.ohne) 'Combobox ersetzt
            cmdAGBogenfunktion.Text = [Linienerfassung].Bogenfunktion_to_String(Linienerfassung.eBogenfunktion.ohne) 'Combobox ersetzt
            txtPNRAnschluss.Value = String.Empty
            txtPNRAbschluss.Value = String.Empty
            chkParallel.Checked = False
            txtParallel.Value = 0
        End If

        ' An arc function only applies together with a line function. If the line function text is
        ' "ohne", the arc button is disabled even on a checked row.
        cmdAGBogenfunktion.Enabled = Enabled AndAlso cmdAGLinienfunktion.Text <> [Linienerfassung].Linienfunktion_to_String(Linienerfassung.eLinienfunktion.ohne)

        cmdAktiveParalleleÄndern.Enabled = Enabled

        'Berechnungspunkt_für_aktuelles_Parallelmaß? 
        If (Not IsNothing(_Berechnungspunkte_GNSS)) OrElse (Not IsNothing(_Berechnungspunkte_Polar)) Then
            Dim Berechnungspunkt As Object = Me.Berechnungspunkt_für_aktuelles_Parallelmaß
            chkParallel.Visible = IsNothing(Berechnungspunkt)
            txtParallel.Visible = IsNothing(Berechnungspunkt)
            cmdAktiveParalleleÄndern.Visible = Not IsNothing(Berechnungspunkt)

            If Not IsNothing(Berechnungspunkt) Then
                Dim Linienerfassung_aktuell As Linienerfassung = Me.Linienerfassung_zu_Row(Grid_Linienarten.SelectedCell.Row)
                ' The start point's captures are read by its type; the cast matches
                ' Berechnungspunktart because both depend on the same GNSS field.
                Dim Linienerfassungen As List(Of Linienerfassung) = If(Me.Berechnungspunktart = eBerechnungspunktart.GNSS, DirectCast(Berechnungspunkt, GPS_Punkt).Linienerfassungen, DirectCast(Berechnungspunkt, Polarpunkt).Linienerfassungen)
                For Each Linienerfassung As Linienerfassung In Linienerfassungen
                    If Linienerfassung.Linienart = Linienerfassung_aktuell.Linienart Then
                        If Linienerfassung.Parallelmaß_für_Auswertung <> 0 Then
                            cmdAktiveParalleleÄndern.Text = "aktive Parallele: " & Linienerfassung.Parallelmaß_für_Auswertung().ToString("0.000") & "m"
                        Else
                            cmdAktiveParalleleÄndern.Text = "keine Parallele aktiv"

                        End If
                        Exit For
                    End If
                Next
            End If
        End If

        ' Reset so that the first click after a selection change only selects.
        _Grid_Linienarten_Click_letzter_RowIndex = -1
        Me.DetailView_MideVo1.Refresh()
        Me.refresh()
        ' From here on, field changes are written back to the selected copy.
        _Aktualisierung_unterbinden = False
    End Sub

#End Region

#Region " Parallele "

    ''' <summary>
    ''' Enables the offset field only while the checkbox is both checked and enabled, then stores
    ''' the new state in the working copy.
    ''' </summary>
    Private Sub chkParallel_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles chkParallel.Changed
        Me.txtParallel.Enabled = Me.chkParallel.Enabled AndAlso chkParallel.Checked
        aktualisiere_Linienerfassung_im_RAM()
    End Sub

#End Region

#Region " PNR-Bereich "

    ''' <summary>
    ''' Opens the shared point matrix, creating it when the shared variable is Nothing, to pick a
    ''' connection point. Only a selection of exactly one point fills the field. Focus returns to
    ''' the field in every case, so typing can continue.
    ''' </summary>
    Private Sub cmdPNRAnschluss_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPNRAnschluss.Click
        Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then
            myfrmPunktmatrix = New frmPunktmatrix
        End If
        myfrmPunktmatrix.ReInit(Punkte, 1, True, True, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)

        myfrmPunktmatrix.ShowDialog()
        Dim Punktauswahl As List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
        If Punktauswahl.Count = 1 Then
            txtPNRAnschluss.Value = Punktauswahl.Item(0).Punkt.Punktnummer
        End If
        Me.DetailView_MideVo1.Focus()
        DetailView_MideVo1.SelectedItem = txtPNRAnschluss
        txtPNRAnschluss.SetFocus()
    End Sub

    ''' <summary>
    ''' Same as the connection picker, but fills the closing point field.
    ''' </summary>
    Private Sub cmdPNRAbschluss_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPNRAbschluss.Click
        Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then
            myfrmPunktmatrix = New frmPunktmatrix
        End If
        myfrmPunktmatrix.ReInit(Punkte, 1, True, True, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)

        myfrmPunktmatrix.ShowDialog()
        Dim Punktauswahl As List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
        If Punktauswahl.Count = 1 Then
            txtPNRAbschluss.Value = Punktauswahl.Item(0).Punkt.Punktnummer
        End If
        Me.DetailView_MideVo1.Focus()
        DetailView_MideVo1.SelectedItem = txtPNRAbschluss
        txtPNRAbschluss.SetFocus()
    End Sub

    ''' <summary>
    ''' UpdateControl pushes pending editor text into the item values. The selected item is set
    ''' again afterwards because the update often loses it.
    ''' </summary>
    Private Sub Aktualisiere_Detailview_Werte(Optional ByVal Events_ignorieren As Boolean = True)
        Dim item As Resco.Controls.DetailView.Item = DetailView_MideVo1.SelectedItem
        DetailView_MideVo1.UpdateControl()
        DetailView_MideVo1.SelectedItem = item 'Focus oft weg
    End Sub

    ''' <summary>
    ''' Completes a partly typed point number in the selected PNR field with Ermittle_Ähnliche_PNR,
    ''' passing the field's Tag. If completion leaves the field empty, it becomes "0". Changed and
    ''' LostFocus are then raised by hand, and focus moves on. This runs only while the detail view
    ''' has focus and a PNR field is selected, and errors are shown in a dialog.
    ''' </summary>
    Private Sub PNR_Vervollständigen(Optional ByVal Liste_erzwingen As Boolean = False, Optional ByVal Neueingabe_erzwingen As Boolean = False, Optional ByVal automatisch_Weiterspringen As Boolean = True, Optional ByVal übereinstimmende_PNR_auch_ohne_passenden_LST_listen As Boolean = False)
        Try
            If DetailView_MideVo1.Focused Then
                Aktualisiere_Detailview_Werte()
                Dim aktEingabefeld As Resco.Controls.DetailView.Item = DetailView_MideVo1.SelectedItem
                If aktEingabefeld Is txtPNRAnschluss OrElse aktEingabefeld Is txtPNRAbschluss Then

                    ' An empty entry or "0" skips completion.
                    If aktEingabefeld.Text <> "" AndAlso aktEingabefeld.Text <> "0" Then
                        'PNR vervollständigen 
                        If Neueingabe_erzwingen = False Then  'Kein Neustart der selelktierten Eingabe erzwingen
                            aktEingabefeld.Value = Funktionen.Ermittle_Ähnliche_PNR(CStr(aktEingabefeld.Value), _
                                                             Nothing, True, Liste_erzwingen, True, "", _
                                                             übereinstimmende_PNR_auch_ohne_passenden_LST_listen, _
                                                             aktEingabefeld.Tag)
                        End If

                        'Prüfung, ob leer gegeben ... in diesem Fall auf '0' setzen 
                        If aktEingabefeld.Text = "" Then
                            aktEingabefeld.Value = "0"
                        End If
                    End If
                    Dim Ereignisargumente As New Resco.Controls.DetailView.ItemEventArgs
                    ' Raising Changed runs txt_Changed, which copies the number into the selected
                    ' working copy.
                    aktEingabefeld.OnChanged(aktEingabefeld, Ereignisargumente)
                    aktEingabefeld.OnLostFocus(aktEingabefeld, Ereignisargumente)

                    ' After a real number, focus advances, for example from Anschluss to
                    ' Abschluss. After an empty or "0" result, or when advancing is switched off,
                    ' the field stays selected for a new entry.
                    If automatisch_Weiterspringen = True Then
                        'Automatisch zum nächsten Textfeld springen, damit die Bearbeitung von Anschluss- zu Abschluss-PNR schnell geht
                        If aktEingabefeld.Text <> "" AndAlso aktEingabefeld.Text <> "0" Then
                            Nächstes_Control()

                        Else
                            'Neueingabe aktivieren 
                            DetailView_MideVo1.SelectedItem = aktEingabefeld
                        End If
                    Else
                        DetailView_MideVo1.SelectedItem = aktEingabefeld
                    End If
                End If
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Vervollständigen der PNR!")
        End Try
    End Sub

    ''' <summary>
    ''' Any edit of the point numbers or the offset is written into the selected row's working copy.
    ''' </summary>
    Private Sub txt_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles _
        txtPNRAnschluss.Changed, txtPNRAbschluss.Changed, txtParallel.Changed
        aktualisiere_Linienerfassung_im_RAM()
    End Sub

#End Region

#Region " Navigieren zwischen den Controls "

    ''' <summary>
    ''' Commits pending editor text first, then advances. The parallel fields are the last items, so
    ''' from the offset field, or from the checkbox while the offset is disabled, focus goes to OK.
    ''' </summary>
    Private Sub Nächstes_Control()
        Aktualisiere_Detailview_Werte()
        If DetailView_MideVo1.SelectedItem Is txtParallel Then
            Me.cmdOK.Focus()
        ElseIf DetailView_MideVo1.SelectedItem Is chkParallel AndAlso Not txtParallel.Enabled Then
            Me.cmdOK.Focus()
        Else
            Dim ok As Boolean = Funktionen.Detailview_Focus_NächstesControl(Me.DetailView_MideVo1, False, True)
        End If
    End Sub


    ''' <summary>
    ''' The Anschluss field is the first detail item. From it, focus goes back to the nearest
    ''' enabled function button above, otherwise to the grid. From any other item the helper moves
    ''' one item back.
    ''' </summary>
    Private Sub Vorheriges_Control()
        If DetailView_MideVo1.SelectedItem Is txtPNRAnschluss Then
            If cmdAGBogenfunktion.Enabled Then
                Me.cmdAGBogenfunktion.Focus()
            ElseIf cmdAGLinienfunktion.Enabled Then
                Me.cmdAGLinienfunktion.Focus()
            Else
                Me.Grid_Linienarten.Focus()
            End If
        Else
            Funktionen.Detailview_Focus_NächstesControl(Me.DetailView_MideVo1, True, True)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' A button stands in for a combobox and cycles through Linienfunktionen_StringListe on each
    ''' click. It wraps from the last entry to the first, and unknown text restarts at the first.
    ''' For example, with three entries, a click at index 2 shows index 0.
    ''' </summary>
    Private Sub cmdAGLinienfunktion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAGLinienfunktion.Click
        'Ersatz Combobox (wegen Font-Problemen)
        Dim idx As Integer = Linienerfassung.Linienfunktionen_StringListe().IndexOf(Me.cmdAGLinienfunktion.Text)

        If idx < 0 OrElse idx = Linienerfassung.Linienfunktionen_StringListe().Count - 1 Then
            Me.cmdAGLinienfunktion.Text = Linienerfassung.Linienfunktionen_StringListe().Item(0)
        Else
            Me.cmdAGLinienfunktion.Text = Linienerfassung.Linienfunktionen_StringListe().Item(idx + 1)
        End If
        ' The arc button follows the new line function and is disabled when that function is
        ' "ohne".
        cmdAGBogenfunktion.Enabled = cmdAGLinienfunktion.Enabled AndAlso cmdAGLinienfunktion.Text <> [Linienerfassung].Linienfunktion_to_String(Linienerfassung.eLinienfunktion.ohne)
        aktualisiere_Linienerfassung_im_RAM()
    End Sub

    ''' <summary>
    ''' Same cycling as the line function button, over Bogenfunktionen_StringListe.
    ''' </summary>
    Private Sub cmdAGBogenfunktion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAGBogenfunktion.Click
        'Ersatz Combobox (wegen Font-Problemen)
        Dim idx As Integer = Linienerfassung.Bogenfunktionen_StringListe().IndexOf(Me.cmdAGBogenfunktion.Text)

        If idx < 0 OrElse idx = Linienerfassung.Bogenfunktionen_StringListe().Count - 1 Then
            Me.cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktionen_StringListe().Item(0)
        Else
            Me.cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktionen_StringListe().Item(idx + 1)
        End If
        aktualisiere_Linienerfassung_im_RAM()
    End Sub

    ''' <summary>
    ''' Call after construction and before showing. The passed captures are cloned, so edits stay
    ''' inside the form until they are read back. Rows whose name has a capture are checked. Every
    ''' other row gets an unchecked default copy, so each row has a working copy. The point lists
    ''' are kept as the same list objects and returned by the Berechnungspunkte properties.
    ''' </summary>
    Public Sub Linienerfassungen_initialisieren(ByVal Linienerfassungen As List(Of Linienerfassung), ByVal BerechnungsschrittID As Integer, ByVal Berechnungspunkte_GNSS As List(Of GPS_Punkt), ByVal Berechnungspunkte_Polar As List(Of Polarpunkt))
        _BerechnungsschrittID = BerechnungsschrittID
        _Berechnungspunkte_GNSS = Berechnungspunkte_GNSS
        _Berechnungspunkte_Polar = Berechnungspunkte_Polar

        _Linienerfassungen = New List(Of Linienerfassung)
        For Each Linienerfassung As Linienerfassung In Linienerfassungen
            _Linienerfassungen.Add(Linienerfassung.Clone)
        Next

        Dim erstesAktivesRow As Integer = -1
        For i As Integer = 0 To Grid_Linienarten.Rows.Count - 1
            If Linienerfassung_zu_Row(Grid_Linienarten.Rows(i)) IsNot Nothing Then 'die Linienart ist vorhanden 
                Grid_Linienarten.Rows(i)(0) = "True"  'Checkbox
                ' Overwritten on every match, so the last checked row becomes active.
                erstesAktivesRow = i
            Else
                'Standard-Linienart ergänzen 
                temporäre_Linienerfassung_hinzufügen(Grid_Linienarten.Rows(i))
            End If
        Next
        If erstesAktivesRow >= 0 Then
            Grid_Linienarten.ActiveRowIndex = erstesAktivesRow
        End If
    End Sub

    ''' <summary>
    ''' Default copy for a row: its full name with the line function Linienpunkt; all other fields
    ''' keep the defaults of a new Linienerfassung.
    ''' </summary>
    Private Sub temporäre_Linienerfassung_hinzufügen(ByVal Row As Resco.Controls.SmartGrid.Row)
        Dim e As New Linienerfassung
        e.Linienart = CStr(Row.Item(1))
        e.Linienfunktion = Linienerfassung.eLinienfunktion.Linienpunkt
        Me._Linienerfassungen.Add(e)
    End Sub


    ''' <summary>
    ''' The getter returns the working copy whose Linienart equals the row's column 1 text; the
    ''' first match wins. It returns Nothing for a Nothing or header row, before initialisation, and
    ''' when no copy matches.
    ''' </summary>
    Private Property Linienerfassung_zu_Row(ByVal rw As Resco.Controls.SmartGrid.Row) As Linienerfassung
        Get
            If Not IsNothing(rw) AndAlso Not rw.IsHeader AndAlso Not IsNothing(Me._Linienerfassungen) Then
                For Each e As Linienerfassung In Me._Linienerfassungen
                    If e.Linienart = CStr(rw.Cells(1)) Then
                        Return e
                    End If
                Next
            End If
            Return Nothing
        End Get
        Set(ByVal Linienerfassung As Linienerfassung)
            If Not IsNothing(rw) AndAlso Not rw.IsHeader AndAlso Not IsNothing(Me._Linienerfassungen) Then
                For Each e As Linienerfassung In Me._Linienerfassungen
                    If e.Linienart = CStr(rw.Cells(1)) Then
                        e = Linienerfassung
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Removes the working copies of unchecked rows from _Linienerfassungen and returns that list
    ''' itself, not a copy. Calling it changes the form's state. Captures whose type has no grid row
    ''' are never removed, so they stay in the result.
    ''' </summary>
    Public Function Linienerfassungen_aus_Dialog() As List(Of Linienerfassung)
        'Alle Linienerfassungen zurückgeben, für welche die Checkbox gecheckt ist in der Grid.Linienarten
        For f As Integer = 0 To Grid_Linienarten.Rows.Count - 1
            If Grid_Linienarten.Rows(f)(0) = "False" Then
                'Linienerfassung im Ramspeicher suchen und entfernen 
                Dim LEf As Linienerfassung = Linienerfassung_zu_Row(Grid_Linienarten.Rows(f))
                If LEf IsNot Nothing Then
                    Me._Linienerfassungen.Remove(LEf)
                End If
            End If
        Next
        Return Me._Linienerfassungen
    End Function

    ''' <summary>
    ''' True from the start, so assignments made while the form is built and initialised do not
    ''' overwrite the copies. SelectionChanged clears it once the fields are loaded.
    ''' </summary>
    Private _Aktualisierung_unterbinden As Boolean = True 'am Anfang unterbinden, sonst wird alles gecleart!


    ''' <summary>
    ''' Writes all detail fields into the selected row's working copy. The function texts are turned
    ''' back into enum values through their position in the string lists.
    ''' </summary>
    Private Sub aktualisiere_Linienerfassung_im_RAM()
        If _Aktualisierung_unterbinden Then Exit Sub
        If Linie_selektiert AndAlso Not IsNothing(Linienerfassung_zu_Row(Grid_Linienarten.SelectedCell.Row)) Then
            With Linienerfassung_zu_Row(Grid_Linienarten.SelectedCell.Row)
                .Linienfunktion = CType(Linienerfassung.Linienfunktionen_StringListe.IndexOf(cmdAGLinienfunktion.Text), [Linienerfassung].eLinienfunktion)
                .Bogenfunktion = CType(Linienerfassung.Bogenfunktionen_StringListe.IndexOf(cmdAGBogenfunktion.Text), [Linienerfassung].eBogenfunktion)
                .PNR_Anschluss = txtPNRAnschluss.Value
                .PNR_Abschluss = txtPNRAbschluss.Value
                .Parallele = chkParallel.Checked
                .Parallelmaß = txtParallel.Value
            End With
        End If

    End Sub

    ''' <summary>
    ''' Blocks write-back from the moment the selection starts to change until SelectionChanged has
    ''' loaded the new row. Otherwise the old row's field values would be stored in the new row's
    ''' copy.
    ''' </summary>
    Private Sub Grid_Linienarten_SelectionChanging(ByVal sender As Object, ByVal e As Resco.Controls.SmartGrid.SelectionChangingEventArgs) Handles Grid_Linienarten.SelectionChanging
        _Aktualisierung_unterbinden = True
    End Sub

    ''' <summary>
    ''' Saves the current names, with their index prefixes and whether checked or not, as the
    ''' default list for new projects, then returns focus to OK.
    ''' </summary>
    Private Sub cmdAlsStandard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAlsStandard.Click
        Try
            'Standard-Linienarten ersetzen 
            Dim LAs As New List(Of String)
            For rw As Integer = 0 To Grid_Linienarten.Rows.Count - 1
                LAs.Add(Grid_Linienarten.Rows(rw).Item(1).ToString())
            Next
            Linienerfassung_Standard_Linienarten = LAs
            Messagebox_mit_Standardbuttons_anzeigen("Die in der Liste vorhandenen Linienarten wurden als Vorbelegung für neue Projekte gespeichert.")
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Speichern der Linienarten als Standardwert!")
        End Try
        me.cmdOK.focus()
    End Sub

#Region " aktive Parallele ändern "

    ''' <summary>
    ''' GNSS whenever a GNSS list was passed, even an empty one. Polar otherwise, including when
    ''' both lists are Nothing.
    ''' </summary>
    Private ReadOnly Property Berechnungspunktart() As eBerechnungspunktart
        Get
            If Not IsNothing(_Berechnungspunkte_GNSS) Then
                Return eBerechnungspunktart.GNSS
            Else
                Return eBerechnungspunktart.Polar
            End If
        End Get
    End Property


    Private Enum eBerechnungspunktart
        GNSS
        Polar
    End Enum

    ''' <summary>
    ''' The computed point where the selected line type's active parallel starts, or Nothing.
    ''' Setting the property replaces that point in its list and refreshes the detail fields; a
    ''' value of the wrong type throws at the cast.
    ''' </summary>
    Private Property Berechnungspunkt_für_aktuelles_Parallelmaß() As Object
        Get
            Dim idx As Integer = Berechnungspunkt_für_aktuelles_Parallelmaß_Index()
            If idx >= 0 Then
                If Me.Berechnungspunktart = eBerechnungspunktart.GNSS Then
                    Return _Berechnungspunkte_GNSS.Item(idx)
                Else
                    Return _Berechnungspunkte_Polar.Item(idx)
                End If
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Object)
            Dim idx As Integer = Berechnungspunkt_für_aktuelles_Parallelmaß_Index()
            If idx >= 0 Then
                If Me.Berechnungspunktart = eBerechnungspunktart.GNSS Then
                    _Berechnungspunkte_GNSS.Item(idx) = DirectCast(value, GPS_Punkt)
                Else
                    _Berechnungspunkte_Polar.Item(idx) = DirectCast(value, Polarpunkt)
                End If
                Grid_Linienarten_SelectionChanged(Nothing, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Scans the points from newest to oldest, only those of earlier steps or all of them when no
    ''' step is set, and looks at captures of the selected type. Each Linienpunkt records its index
    ''' and the scan continues. The first end or closing capture stops it and returns the oldest
    ''' point recorded after it. Example: functions end, point, point, none, point at indexes 0 to 4
    ''' return 1.
    ''' </summary>
    Private Function Berechnungspunkt_für_aktuelles_Parallelmaß_Index() As Integer
        'Eine Parallele wird angezeigt ab dem Anschlusspunkt (1. Punkt) bis inklusive des vorletzten Punktes einer Linienerfassung,
        'findet das vor dem aktiven Berechnungsschritt statt 

        Dim Index_des_gefundenen_Result As Integer = -1 'Rückgabe. -1 => Fehler/nicht vorhanden

        If Me.Berechnungspunktart = eBerechnungspunktart.GNSS Then
            'GNSS-Parallele an Index zurückgeben 
            If Not IsNothing(_Berechnungspunkte_GNSS) AndAlso _Berechnungspunkte_GNSS.Count > 0 Then
                'Aktuelle "Linienart" 
                Dim aktLienart As [Linienerfassung] = If(Linie_selektiert(), Linienerfassung_zu_Row(Grid_Linienarten.SelectedCell.Row), Nothing)
                If aktLienart IsNot Nothing Then 'sicherheitshalber 
                    'Suchen: von hinten nach vorne, erster Match auf "Parallele" oder "Punkt" 
                    For i As Integer = _Berechnungspunkte_GNSS.Count - 1 To 0 Step -1
                        Dim p As GPS_Punkt = _Berechnungspunkte_GNSS.Item(i)
                        ' With no step ID set, every point counts; otherwise only points with a
                        ' smaller step ID count.
                        If Me._BerechnungsschrittID = -1 OrElse p.BerechnungsschrittID < Me._BerechnungsschrittID Then
                            For Each Linienerfassung As Linienerfassung In p.Linienerfassungen 'nach Linienarten suchen 
                                If Linienerfassung.Linienart = aktLienart.Linienart Then
                                    Select Case Linienerfassung.Linienfunktion
                                        Case Linienerfassung.eLinienfunktion.Linienpunkt
                                            Index_des_gefundenen_Result = i
                                            'Weitersuchen
                                        Case Linienerfassung.eLinienfunktion.Linienende, [Linienerfassung].eLinienfunktion.Linienschluss
                                            '"Linie aus" - halt -> Punktindex ermitteln falls vorhanden 
                                            If Index_des_gefundenen_Result >= 0 Then
                                                ' If an end or closing capture is met before any
                                                ' line point, for example when the newest capture of
                                                ' this type ends the line, the result is -1.
                                                Return Index_des_gefundenen_Result
                                            Else
                                                'Ungültig!
                                                Return -1
                                            End If
                                    End Select
                                End If
                            Next
                        End If
                    Next
                End If
            End If

        Else
            'Polare Parallele an Index zurückgeben 
            If Not IsNothing(_Berechnungspunkte_Polar) AndAlso _Berechnungspunkte_Polar.Count > 0 Then
                'Aktuelle "Linienart" oder "Parallele" 
                Dim aktLienart As [Linienerfassung] = If(Linie_selektiert(), Linienerfassung_zu_Row(Grid_Linienarten.SelectedCell.Row), Nothing)
                If aktLienart IsNot Nothing Then 'sicherheitshalber 
                    'Suchen: von hinten nach vorne, erster Match auf "Parallele" oder "Punkt" 
                    For i As Integer = _Berechnungspunkte_Polar.Count - 1 To 0 Step -1
                        Dim p As Polarpunkt = _Berechnungspunkte_Polar.Item(i)
                        ' The same step filter as for GNSS points.
                        If Me._BerechnungsschrittID = -1 OrElse p.BerechnungsschrittID < Me._BerechnungsschrittID Then
                            For Each Linienerfassung As Linienerfassung In p.Linienerfassungen 'nach Linienarten suchen 
                                If Linienerfassung.Linienart = aktLienart.Linienart Then
                                    Select Case Linienerfassung.Linienfunktion
                                        Case Linienerfassung.eLinienfunktion.Linienpunkt 'weitersuchen 
                                            Index_des_gefundenen_Result = i
                                        Case Linienerfassung.eLinienfunktion.Linienende, [Linienerfassung].eLinienfunktion.Linienschluss
                                            '"Linie aus" - halt -> Punktindex ermitteln falls vorhanden 
                                            If Index_des_gefundenen_Result >= 0 Then
                                                Return Index_des_gefundenen_Result
                                            Else
                                                'sollte nicht vorkommen -> Linie aus, aber Linie nicht an 
                                                Return -1 'Ungültig
                                            End If
                                    End Select
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        End If

        ' Reached only when no end capture was found. The result is then the oldest matching line
        ' point, or -1 when there is none, no row is selected or no points exist.
        Return Index_des_gefundenen_Result

    End Function

    ''' <summary>
    ''' Reads the parallel flag and offset that the start point holds for the selected line type and
    ''' lets the user edit them in the overlay dialog. After OK, the values are written back to that
    ''' point, its step ID is recorded once and the button text is refreshed. If the point has no
    ''' capture of this type, the dialog opens with False and 0.
    ''' </summary>
    Private Sub cmdAktiveParalleleÄndern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAktiveParalleleÄndern.Click
        Try
            If Not IsNothing(Berechnungspunkt_für_aktuelles_Parallelmaß) Then
                'Parallel zeichnen + Parallelmaß bestimmen 
                Dim Parallele_zeichnen As Boolean, Parallelmaß As Double
                If Me.Berechnungspunktart = eBerechnungspunktart.GNSS Then
                    'GPS-Berechnungspunkt 
                    For Each _Linienerfassung As Linienerfassung In DirectCast(Me.Berechnungspunkt_für_aktuelles_Parallelmaß, GPS_Punkt).Linienerfassungen
                        If _Linienerfassung.Linienart = Me.Linienerfassung_zu_Row(Grid_Linienarten.SelectedCell.Row).Linienart Then
                            Parallele_zeichnen = _Linienerfassung.Parallele
                            Parallelmaß = _Linienerfassung.Parallelmaß
                            Exit For
                        End If
                    Next
                Else
                    'Polarpunkt
                    For Each _Linienerfassung As Linienerfassung In DirectCast(Me.Berechnungspunkt_für_aktuelles_Parallelmaß, Polarpunkt).Linienerfassungen
                        If _Linienerfassung.Linienart = Me.Linienerfassung_zu_Row(Grid_Linienarten.SelectedCell.Row).Linienart Then
                            Parallele_zeichnen = _Linienerfassung.Parallele
                            Parallelmaß = _Linienerfassung.Parallelmaß
                            Exit For
                        End If
                    Next
                End If

                'Dialog aufrufen 
                If NurParalleleÄndern_Dialog(Parallele_zeichnen, Parallelmaß) = True Then
                    'Neue Parallele zurückschreiben 
                    Dim idx As Integer = Berechnungspunkt_für_aktuelles_Parallelmaß_Index()

                    'Jetzt einfach in Punkten suchen - muss immer noch stimmen ;-) 
                    Dim BerechnungsschrittID_AP As Integer 'hiermit wird sichergestellt, dass der Parallelen-Anfangspunkt verändert wurde
                    If Me.Berechnungspunktart = eBerechnungspunktart.GNSS Then
                        For Each _Linienerfassung As Linienerfassung In _Berechnungspunkte_GNSS.Item(idx).Linienerfassungen
                            If _Linienerfassung.Linienart = Me.Linienerfassung_zu_Row(Grid_Linienarten.SelectedCell.Row).Linienart Then
                                _Linienerfassung.Parallele = Parallele_zeichnen
                                _Linienerfassung.Parallelmaß = Parallelmaß
                                Exit For
                            End If
                        Next
                        BerechnungsschrittID_AP = _Berechnungspunkte_GNSS.Item(idx).BerechnungsschrittID
                    Else
                        For Each _Linienerfassung As Linienerfassung In _Berechnungspunkte_Polar.Item(idx).Linienerfassungen
                            If _Linienerfassung.Linienart = Me.Linienerfassung_zu_Row(Grid_Linienarten.SelectedCell.Row).Linienart Then
                                _Linienerfassung.Parallele = Parallele_zeichnen
                                _Linienerfassung.Parallelmaß = Parallelmaß
                                Exit For
                            End If
                        Next
                        BerechnungsschrittID_AP = _Berechnungspunkte_Polar.Item(idx).BerechnungsschrittID
                    End If

                    ' Each start point's step ID is listed only once; editing the same parallel
                    ' twice adds its ID only the first time.
                    If Not _bearbeitete_Parallelen_AnfangspunktIDs.Contains(BerechnungsschrittID_AP) Then
                        _bearbeitete_Parallelen_AnfangspunktIDs.Add(BerechnungsschrittID_AP)
                    End If
                    ' Refreshes the button caption with the new offset.
                    Me.Grid_Linienarten_SelectionChanged(Nothing, Nothing)
                End If
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Anpassen der Parallele!")
        End Try

    End Sub

    ''' <summary>
    ''' Step IDs of the start points whose parallel was changed in this dialog. The property returns
    ''' this same list to the caller.
    ''' </summary>
    Private _bearbeitete_Parallelen_AnfangspunktIDs As New List(Of Integer)
    Public ReadOnly Property bearbeitete_Parallelen_AnfangspunktIDs() As List(Of Integer)
        Get
            Return Me._bearbeitete_Parallelen_AnfangspunktIDs
        End Get
    End Property


#Region " abgeänderte Berechnungspunkte zurückgeben (Parallele geändert) "

    ''' <summary>
    ''' The lists passed to Linienerfassungen_initialisieren, returned so that the caller gets back
    ''' the points the parallel editing worked on.
    ''' </summary>
    Public ReadOnly Property Berechnungspunkte_GNSS() As List(Of GPS_Punkt)
        Get
            Return Me._Berechnungspunkte_GNSS
        End Get
    End Property

    Public ReadOnly Property Berechnungspunkte_Polar() As List(Of Polarpunkt)
        Get
            Return Me._Berechnungspunkte_Polar
        End Get
    End Property
#End Region

#End Region

#Region " Frame-Dialog ""nur Parallele ändern"" - Aufruf "

    ''' <summary>
    ''' Shared, so the shared dialog function and the form's key handlers refer to the same
    ''' instance. The key handlers ignore keys while it exists, is not disposed and is visible.
    ''' </summary>
    Private Shared WithEvents _ParalleleÄndern_Control As ctrlLinienerfassung_NurParalleleÄndern
    Private Shared WithEvents _ParalleleÄndern_Overlayform As MideVo_Controls.NorbeTia_OverlayForm

    ''' <summary>
    ''' Shows the parallel editor on a borderless overlay form. It waits without blocking the
    ''' message loop: it sleeps 20 ms and pumps events until the control sets a DialogResult. On OK,
    ''' the ByRef values receive the edits and True is returned. On any other result, or on an
    ''' exception inside the loop, they stay unchanged and the function's default of False is
    ''' returned.
    ''' </summary>
    Public Shared Function NurParalleleÄndern_Dialog(ByRef Parallele_zeichnen As Boolean, ByRef Parallelmaß As Double) As Boolean

        _ParalleleÄndern_Control = New ctrlLinienerfassung_NurParalleleÄndern
        _ParalleleÄndern_Overlayform = New MideVo_Controls.NorbeTia_OverlayForm

        ' The control is centred before it is added to the overlay.
        _ParalleleÄndern_Control.Location = zentrierte_Location_für_Control(_ParalleleÄndern_Control)

        _ParalleleÄndern_Overlayform.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        _ParalleleÄndern_Overlayform.Controls.Add(_ParalleleÄndern_Control)
        ' KeyPreview routes keys to the overlay's KeyDown and KeyPress handlers below, which
        ' forward them to the control.
        _ParalleleÄndern_Overlayform.KeyPreview = True
        _ParalleleÄndern_Overlayform.Show()

        _ParalleleÄndern_Control.Parallele_zeichnen = Parallele_zeichnen
        _ParalleleÄndern_Control.Parallelmaß = Parallelmaß

        _ParalleleÄndern_Control.Start()

        Try
            Do
                ' The short sleep keeps the waiting loop from using the processor fully while
                ' DoEvents keeps both forms responsive.
                System.Threading.Thread.Sleep(20)
                Application.DoEvents()
            Loop Until _ParalleleÄndern_Control.DialogResult <> Windows.Forms.DialogResult.None
            If _ParalleleÄndern_Control.DialogResult = Windows.Forms.DialogResult.OK Then
                NurParalleleÄndern_Dialog = True
                Parallele_zeichnen = _ParalleleÄndern_Control.Parallele_zeichnen
                Parallelmaß = _ParalleleÄndern_Control.Parallelmaß
            Else
                NurParalleleÄndern_Dialog = False
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler im 'Parallele ändern'-Dialog!")
        End Try

        ' After the control is disposed, the form's key guards see IsDisposed, so keys reach the
        ' form again.
        _ParalleleÄndern_Control.Hide()
        _ParalleleÄndern_Control.Dispose()
        _ParalleleÄndern_Overlayform.Close()
        _ParalleleÄndern_Overlayform.Dispose()
        ' Lets the close and dispose messages run before control returns to the caller.
        Application.DoEvents()

    End Function


    ''' <summary>
    ''' Keys arriving at the overlay or at the control itself are handed to the control's own key
    ''' handler.
    ''' </summary>
    Private Shared Sub _ParalleleÄndern_Overlayform_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _ParalleleÄndern_Overlayform.KeyDown, _ParalleleÄndern_Control.KeyDown
        _ParalleleÄndern_Control.ctrl_KeyDown(sender, e)
    End Sub

    ''' <summary>
    ''' Characters are forwarded in the same way as keys, to the control's KeyPress handler.
    ''' </summary>
    Private Shared Sub _ParalleleÄndern_Overlayform_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _ParalleleÄndern_Overlayform.KeyPress, _ParalleleÄndern_Control.KeyPress
        _ParalleleÄndern_Control.ctrl_KeyPress(sender, e)
    End Sub


#End Region

End Class
