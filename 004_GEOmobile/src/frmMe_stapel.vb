' Shows the measurement stacks of the current project in a grid and lets the user add, delete,
' rename and inspect them before confirming or cancelling.
' Berechnungsdateien_in_gewähltem_Projekt_auflisten loads each stack's index, calculation count,
' last edit date, name and transfer date from the database into parallel lists and one grid row
' per stack. The add, delete and rename handlers change only these lists and the grid, and record
' added and removed indices. cmdAuftragsnr_OK_Click writes the recorded changes and all names back
' to the database and sets MeßstapelIndex; cancelling writes nothing. Init has to run before the
' form loads, because Load reads the flag it sets.
Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen
Public Class frmMeßstapel

    ''' <summary>
    ''' Only used as the element type when Meßstapel.xml is deserialized, to collect earlier names
    ''' as suggestions for renaming.
    ''' </summary>
    Public Class Meßstapel
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property
        Private _Name As String = String.Empty

    End Class

    ''' <summary>
    ''' The five "Vorhandene" lists are parallel: item i of each describes grid row i. Every add or
    ''' remove has to touch all of them and the grid together, or CustomizeCell, rename, Info and OK
    ''' read the wrong stack.
    ''' </summary>
    Private _Projektdialog_Vorhandene_Meßstapel_Indizes As New List(Of String)
    Private _Projektdialog_Vorhandene_Meßstapel_Anzahl_Berechnungen As New List(Of Integer)
    Private _Projektdialog_Vorhandene_Meßstapel_letzte_Bearbeitung As New List(Of Date)
    Private _Projektdialog_Vorhandene_Meßstapel_Namen As New List(Of String)
    Private _Projektdialog_Vorhandene_Meßstapel_Übertragungsdatum As New List(Of Date)
    ''' <summary>
    ''' Indices of stacks added in this dialog; they are created in the database only on OK.
    ''' </summary>
    Private _Projektdialog_Neue_Meßstapel As New List(Of Integer)
    ''' <summary>
    ''' Indices of stacks removed in this dialog; they are deleted from the database only on OK. A
    ''' non-empty list here or in the added list makes Cancel ask for confirmation.
    ''' </summary>
    Private _Projektdialog_gelöschte_Meßstapel As New List(Of Integer)

    ''' <summary>
    ''' Set by Init. It decides whether Load reselects the current MeßstapelIndex row and which
    ''' button gets the initial focus.
    ''' </summary>
    Private _Abbrechen_vorwählen As Boolean


    ''' <summary>
    ''' Form-level keys, seen before the focused control because Load sets KeyPreview. Down moves
    ''' focus through the ring grid → Hinzu → Umbenennen → Löschen → OK → Abbrechen → grid, and Up
    ''' moves backwards. cmdStapelInfo is not part of the ring; the grid's own KeyDown handler
    ''' closes the ring at its first and last rows.
    ''' </summary>
    Private Sub frmMeßstapel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Windows.Forms.Keys.Down Then
            If cmdStapelHinzu.Focused Then
                cmdStapelUmbenennen.Focus()
                e.Handled = True
            ElseIf cmdStapelUmbenennen.Focused Then
                cmdStapelLöschen.Focus()
                e.Handled = True
            ElseIf cmdStapelLöschen.Focused Then
                cmdAuftragsnr_OK.Focus()
                e.Handled = True
            ElseIf cmdAuftragsnr_OK.Focused Then
                cmdAuftragsnr_Abbrechen.Focus()
                e.Handled = True
            ElseIf cmdAuftragsnr_Abbrechen.Focused Then
                GridBerechnungsdateien.Focus()
                e.Handled = True
            End If
        ElseIf e.KeyCode = (Windows.Forms.Keys.Up) Then
            If cmdStapelHinzu.Focused Then
                GridBerechnungsdateien.Focus()
                e.Handled = True
            ElseIf cmdStapelUmbenennen.Focused Then
                cmdStapelHinzu.Focus()
                e.Handled = True
            ElseIf cmdStapelLöschen.Focused Then
                cmdStapelUmbenennen.Focus()
                e.Handled = True
            ElseIf cmdAuftragsnr_OK.Focused Then
                cmdStapelLöschen.Focus()
                e.Handled = True
            ElseIf cmdAuftragsnr_Abbrechen.Focused Then
                cmdAuftragsnr_OK.Focus()
                e.Handled = True
            End If
        End If

        ' Delete and Insert act as shortcuts whatever control has focus, so they go through the
        ' same checks as the buttons.
        If e.KeyCode = Windows.Forms.Keys.Delete Then
            e.Handled = True
            cmdStapelLöschen_Click(cmdStapelLöschen, New System.EventArgs)
        ElseIf e.KeyCode = Windows.Forms.Keys.Insert Then
            e.Handled = True
            cmdStapelHinzu_Click(cmdStapelHinzu, New System.EventArgs)
        End If

        ' F10 confirms like OK, but only while OK is visible and enabled.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If cmdAuftragsnr_OK.Visible AndAlso Me.cmdAuftragsnr_OK.Enabled = True Then
                cmdAuftragsnr_OK_Click(cmdAuftragsnr_OK, New System.EventArgs)
            End If
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Has to be called before the form is shown, since frmMeßstapel_Load reads the stored flag.
    ''' </summary>
    Public Sub Init(ByVal Abbrechen_vorwählen As Boolean)
        _Abbrechen_vorwählen = Abbrechen_vorwählen
    End Sub
    Private Sub frmMeßstapel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.KeyPreview = True
        Skalieren(CType(Me, System.Windows.Forms.Form), 0, 0)
        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
        Column4.Width /= Skalierungsfaktor_X
        HeaderTitel2.Label = "Projekt: " & Chr(34) & Projektname & Chr(34)

        Berechnungsdateien_in_gewähltem_Projekt_auflisten()

        ' With an existing MeßstapelIndex and Abbrechen preselected, the row whose index matches
        ' is activated; otherwise the last row is activated. If the loop finds no match, no row is
        ' activated. If the lookup throws, the last row is activated instead.
        If GridBerechnungsdateien.Rows.Count > 0 Then
            If MeßstapelIndex > 0 AndAlso _Abbrechen_vorwählen Then
                Try
                    Dim i As Integer
                    For i = 0 To _Projektdialog_Vorhandene_Meßstapel_Indizes.Count - 1
                        If _Projektdialog_Vorhandene_Meßstapel_Indizes.Item(i) = MeßstapelIndex Then
                            GridBerechnungsdateien.ActivateCell(i, 0)
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    GridBerechnungsdateien.ActivateCell(GridBerechnungsdateien.Rows.Count - 1, 0)
                End Try
            Else
                GridBerechnungsdateien.ActivateCell(GridBerechnungsdateien.Rows.Count - 1, 0)
            End If
        End If

        ' The grid is focused before the final button, so its GotFocus and LostFocus handlers run
        ' once and leave the selection in the inactive LightSteelBlue colours.
        If _Abbrechen_vorwählen Then
            GridBerechnungsdateien.Focus()
            cmdAuftragsnr_Abbrechen.Focus()
        Else
            GridBerechnungsdateien.Focus()
            cmdAuftragsnr_OK.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Escape goes through the Cancel handler, including its discard confirmation. Enter confirms
    ''' only while the grid has focus, so Enter on a button keeps that button's own meaning.
    ''' </summary>
    Private Sub frmMeßstapel_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(Keys.Escape) Then
            e.Handled = True
            cmdAuftragsnr_Abbrechen_Click(cmdAuftragsnr_Abbrechen, Nothing)
        End If
        If e.KeyChar = Chr(Keys.Enter) AndAlso GridBerechnungsdateien.Focused = True Then
            e.Handled = True
            cmdAuftragsnr_OK_Click(cmdAuftragsnr_OK, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' In portrait mode, fixed pixel sizes and positions are applied here, before Load calls
    ''' Skalieren on the form.
    ''' </summary>
    Sub New()

        InitializeComponent()
        If Funktionen.ist_Hochformat_Bildschirm = True Then
            HeaderTitel1.LabelAlignment = HorizontalAlignment.Center
            HeaderTitel2.LabelAlignment = HorizontalAlignment.Center

            GridBerechnungsdateien.Size = New System.Drawing.Size(230, 180)
            GridBerechnungsdateien.Location = New System.Drawing.Point(5, 40)

            cmdStapelHinzu.Size = New System.Drawing.Size(50, 29)
            cmdStapelHinzu.Location = New System.Drawing.Point(5, 225)

            cmdStapelUmbenennen.Size = New System.Drawing.Size(50, 29)
            cmdStapelUmbenennen.Location = New System.Drawing.Point(65, 225)

            cmdStapelLöschen.Size = New System.Drawing.Size(50, 29)
            cmdStapelLöschen.Location = New System.Drawing.Point(125, 225)
            cmdStapelInfo.Size = New System.Drawing.Size(50, 29)
            cmdStapelInfo.Location = New System.Drawing.Point(185, 225)

            cmdAuftragsnr_OK.Size = New System.Drawing.Size(110, 29)
            cmdAuftragsnr_OK.Location = New System.Drawing.Point(5, 288)

            cmdAuftragsnr_Abbrechen.Size = New System.Drawing.Size(110, 29)
            cmdAuftragsnr_Abbrechen.Location = New System.Drawing.Point(125, 288)
            cmdAuftragsnr_Abbrechen.TextAlignment = Resco.Controls.OutlookControls.Alignment.MiddleCenter

            Column2.MinimumWidth = 45
            Column2.HeaderText = "Bez."

        End If
    End Sub

    ''' <summary>
    ''' Reloads everything from the database. Clearing the added and deleted lists as well drops any
    ''' pending changes. For each index, four more queries fill the parallel lists. The row label is
    ''' ".M" plus the index padded to two digits, e.g. 7 → ".M07" and 12 → ".M12". On an exception
    ''' the lists may stay partly filled. The cursor is reset in both cases because Cursor_Default
    ''' follows the Try block.
    ''' </summary>
    Private Sub Berechnungsdateien_in_gewähltem_Projekt_auflisten()
        Cursor_Waitcursor()

        Try
            _Projektdialog_Vorhandene_Meßstapel_Indizes.Clear()
            _Projektdialog_Vorhandene_Meßstapel_Anzahl_Berechnungen.Clear()
            _Projektdialog_Vorhandene_Meßstapel_letzte_Bearbeitung.Clear()
            _Projektdialog_Vorhandene_Meßstapel_Namen.Clear()
            _Projektdialog_Vorhandene_Meßstapel_Übertragungsdatum.Clear()
            _Projektdialog_Neue_Meßstapel.Clear()
            _Projektdialog_gelöschte_Meßstapel.Clear()
            Me.GridBerechnungsdateien.Rows.Clear()

            ' Replaces the just-cleared list with the list returned by the database layer, so
            ' index i of this list matches grid row i.
            _Projektdialog_Vorhandene_Meßstapel_Indizes = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdateiIndizes
            Dim i As Integer
            For i = 0 To _Projektdialog_Vorhandene_Meßstapel_Indizes.Count - 1
                _Projektdialog_Vorhandene_Meßstapel_Anzahl_Berechnungen.Add(Globale_Objekte.SQL_Datenbankzugriff.getBerechnungenAnzahl(_Projektdialog_Vorhandene_Meßstapel_Indizes.Item(i)))
                _Projektdialog_Vorhandene_Meßstapel_letzte_Bearbeitung.Add(Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdatei_jüngstes_Datum(_Projektdialog_Vorhandene_Meßstapel_Indizes.Item(i)))
                _Projektdialog_Vorhandene_Meßstapel_Namen.Add(Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdateiname(_Projektdialog_Vorhandene_Meßstapel_Indizes.Item(i)))
                _Projektdialog_Vorhandene_Meßstapel_Übertragungsdatum.Add(Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdatei_Übertragungsdatum(_Projektdialog_Vorhandene_Meßstapel_Indizes.Item(i)))

                GridBerechnungsdateien_Zeile_hinzu(".M" & _Projektdialog_Vorhandene_Meßstapel_Indizes.Item(i).ToString.PadLeft(2, "0"c), _Projektdialog_Vorhandene_Meßstapel_Namen.Item(i), _Projektdialog_Vorhandene_Meßstapel_Anzahl_Berechnungen.Item(i), _Projektdialog_Vorhandene_Meßstapel_letzte_Bearbeitung.Item(i))
            Next

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Ermitteln der Meßstapel!")
        End Try

        Cursor_Default()
    End Sub

    ''' <summary>
    ''' The date arrives as text. If it parses as a date it is shown as dd.MM.yyyy; otherwise it is
    ''' shown unchanged, e.g. "NEU" for a stack added in this dialog.
    ''' </summary>
    Private Sub GridBerechnungsdateien_Zeile_hinzu(ByVal Stapel As String, ByVal Name As String, ByVal Anzahl_Berechnungen As String, ByVal Letztes_Bearbeitungsdatum As String)
        If IsDate(Letztes_Bearbeitungsdatum) Then
            Letztes_Bearbeitungsdatum = Convert.ToDateTime(Letztes_Bearbeitungsdatum).ToString("dd.MM.yyyy")
        End If

        Dim dat As New List(Of String)
        dat.Add(Stapel)
        dat.Add(Name)
        dat.Add(Anzahl_Berechnungen)
        dat.Add(Letztes_Bearbeitungsdatum)
        GridBerechnungsdateien.Rows.Add(New Resco.Controls.SmartGrid.Row(dat))

    End Sub

    ''' <summary>
    ''' Rows whose transfer date differs from Date.MinValue (already transferred) get Style2. All
    ''' others, and any row beyond the list's count, get Style1.
    ''' </summary>
    Private Sub GridBerechnungsdateien_CustomizeCell(ByVal sender As Object, ByVal e As Resco.Controls.SmartGrid.CustomizeCellEventArgs) Handles GridBerechnungsdateien.CustomizeCell
        If e.Cell Is Nothing = False AndAlso e.Cell.RowIndex >= 0 Then
            If _Projektdialog_Vorhandene_Meßstapel_Übertragungsdatum.Count > e.Cell.RowIndex AndAlso Date.Compare(_Projektdialog_Vorhandene_Meßstapel_Übertragungsdatum.Item(e.Cell.RowIndex), Date.MinValue) <> 0 Then
                e.Cell.Style = Style2
            Else
                e.Cell.Style = Style1
            End If
        End If
    End Sub

    Private Sub GridBerechnungsdateien_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridBerechnungsdateien.DoubleClick
        If Me.cmdAuftragsnr_OK.Enabled = True Then
            cmdAuftragsnr_OK_Click(cmdAuftragsnr_OK, New System.EventArgs)
        End If
    End Sub
    ''' <summary>
    ''' Completes the form's focus ring. Down on the last row moves to Hinzu, and Up on the first
    ''' row moves to Abbrechen. Other rows keep the grid's normal row movement.
    ''' </summary>
    Private Sub GridBerechnungsdateien_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridBerechnungsdateien.KeyDown
        If e.KeyCode = Windows.Forms.Keys.Down Then
            If GridBerechnungsdateien.ActiveRowIndex = GridBerechnungsdateien.Rows.Count - 1 Then
                e.Handled = True
                cmdStapelHinzu.Focus()
            End If
        ElseIf e.KeyCode = Windows.Forms.Keys.Up Then
            If GridBerechnungsdateien.ActiveRowIndex = 0 Then
                e.Handled = True
                cmdAuftragsnr_Abbrechen.Focus()
            End If
        End If
    End Sub
    Private Sub GridBerechnungsdateien_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles GridBerechnungsdateien.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then
            If Me.cmdAuftragsnr_OK.Enabled = True Then
                cmdAuftragsnr_OK_Click(cmdAuftragsnr_OK, New System.EventArgs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Strong selection colours while the grid has focus; LostFocus restores the muted ones.
    ''' </summary>
    Private Sub GridBerechnungsdateien_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridBerechnungsdateien.GotFocus
        If TypeOf sender Is Resco.Controls.SmartGrid.SmartGrid Then
            Dim grid As Resco.Controls.SmartGrid.SmartGrid = CType(sender, Resco.Controls.SmartGrid.SmartGrid)
            grid.SelectionBackColor = Color.DarkBlue
            grid.SelectionForeColor = Color.White
            grid = Nothing
        End If
    End Sub

    Private Sub GridBerechnungsdateien_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridBerechnungsdateien.LostFocus
        If TypeOf sender Is Resco.Controls.SmartGrid.SmartGrid Then
            Dim grid As Resco.Controls.SmartGrid.SmartGrid = CType(sender, Resco.Controls.SmartGrid.SmartGrid)
            grid.SelectionBackColor = Color.LightSteelBlue
            grid.SelectionForeColor = Color.Black
            grid = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A new stack is refused while the last stack has no calculations. Since a new stack starts
    ''' with count 0, two empty stacks can never follow each other. The 99 limit keeps the label at
    ''' two digits.
    ''' </summary>
    Private Sub cmdStapelHinzu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStapelHinzu.Click
        If _Projektdialog_Vorhandene_Meßstapel_Anzahl_Berechnungen.Count > 0 AndAlso _Projektdialog_Vorhandene_Meßstapel_Anzahl_Berechnungen.Item(_Projektdialog_Vorhandene_Meßstapel_Anzahl_Berechnungen.Count - 1) <= 0 Then
            Beep()
            Messagebox_mit_Standardbuttons_anzeigen("Im aktuellen Meßstapel sind noch keine Berechnungen vorhanden!" & Environment.NewLine & Environment.NewLine & "Bitte nutzen Sie zunächst diesen, bevor Sie einen weiteren hinzufügen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Exit Sub
        End If

        If _Projektdialog_Vorhandene_Meßstapel_Indizes.Count = 99 Then
            Beep()
            Messagebox_mit_Standardbuttons_anzeigen("Die maximale Anzahl von 99 Meßstapeln je Projekt wurde erreicht!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Exit Sub
        End If

        Dim Name As String = String.Empty

        ' The new index is Count + 1, which assumes indices 1..n with no gaps. E.g. with 3 stacks
        ' the new index is 4, the label ".M04", and the Neue list gets 4 because Count is read
        ' after the add.
        _Projektdialog_Vorhandene_Meßstapel_Indizes.Add(_Projektdialog_Vorhandene_Meßstapel_Indizes.Count + 1)
        _Projektdialog_Neue_Meßstapel.Add(_Projektdialog_Vorhandene_Meßstapel_Indizes.Count)
        _Projektdialog_Vorhandene_Meßstapel_Anzahl_Berechnungen.Add(0)
        _Projektdialog_Vorhandene_Meßstapel_Namen.Add(Name)
        ' Date.MinValue marks the new stack as not transferred, so CustomizeCell uses Style1 and
        ' the Info button is disabled.
        _Projektdialog_Vorhandene_Meßstapel_Übertragungsdatum.Add(Date.MinValue)
        GridBerechnungsdateien_Zeile_hinzu(".M" & _Projektdialog_Vorhandene_Meßstapel_Indizes.Count.ToString.PadLeft(2, "0"c), Name, "-", "NEU")

        ' Selects the new row, then moves focus to OK so Enter or F10 confirms at once.
        GridBerechnungsdateien.ActivateCell(GridBerechnungsdateien.Rows.Count - 1, 0)
        GridBerechnungsdateien.Focus()

        cmdAuftragsnr_OK.Focus()
    End Sub

    ''' <summary>
    ''' Deleting is allowed only with a selected cell, more than one row, the last row selected, and
    ''' a stack with no calculations. Only the stack index is recorded here; the database row is
    ''' removed only on OK.
    ''' </summary>
    Private Sub cmdStapelLöschen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStapelLöschen.Click
        If GridBerechnungsdateien.SelectedCell Is Nothing Then
            Beep()
            Exit Sub
        End If
        If GridBerechnungsdateien.Rows.Count > 1 AndAlso GridBerechnungsdateien.SelectedCell.RowIndex >= 0 Then
            If GridBerechnungsdateien.SelectedCell.RowIndex <> GridBerechnungsdateien.Rows.Count - 1 Then
                Beep()
                Messagebox_mit_Standardbuttons_anzeigen("Löschen nicht möglich:" & Environment.NewLine & Environment.NewLine & "Nur der jeweils letzte Meßstapel darf gelöscht werden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Exit Sub
            End If

            ' The form is disabled while the lists change and is re-enabled in both the delete and
            ' the refuse branch.
            Me.Enabled = False

            ' Row index + 1 is taken as the stack index, following the 1..n numbering used when
            ' adding.
            Dim aktueller_Index As Integer = GridBerechnungsdateien.SelectedCell.RowIndex + 1
            ' All list removals re-read SelectedCell.RowIndex, so the grid row is removed only
            ' after them; removing it first would shift the selection and remove the wrong items.
            If _Projektdialog_Vorhandene_Meßstapel_Anzahl_Berechnungen.Item(GridBerechnungsdateien.SelectedCell.RowIndex) < 1 Then
                _Projektdialog_gelöschte_Meßstapel.Add(CInt(_Projektdialog_Vorhandene_Meßstapel_Indizes.Item(GridBerechnungsdateien.SelectedCell.RowIndex)))
                _Projektdialog_Vorhandene_Meßstapel_Anzahl_Berechnungen.RemoveAt(GridBerechnungsdateien.SelectedCell.RowIndex)
                _Projektdialog_Vorhandene_Meßstapel_Indizes.RemoveAt(GridBerechnungsdateien.SelectedCell.RowIndex)
                _Projektdialog_Vorhandene_Meßstapel_Namen.RemoveAt(GridBerechnungsdateien.SelectedCell.RowIndex)
                _Projektdialog_Vorhandene_Meßstapel_Übertragungsdatum.RemoveAt(GridBerechnungsdateien.SelectedCell.RowIndex)

                If _Projektdialog_Neue_Meßstapel.Contains(aktueller_Index.ToString) Then
                    _Projektdialog_Neue_Meßstapel.Remove(aktueller_Index.ToString)
                End If

                ' Zeile aus gridBerechnungsDateien löschen:
                GridBerechnungsdateien.Rows.RemoveAt(GridBerechnungsdateien.SelectedCell.RowIndex)
                Me.Enabled = True

                ' Reselects the new last row, so another Delete again meets the "last row only"
                ' rule.
                If GridBerechnungsdateien.Rows.Count > 0 Then
                    GridBerechnungsdateien.ActivateCell(GridBerechnungsdateien.Rows.Count - 1, 0)
                    GridBerechnungsdateien.Focus()
                Else
                    cmdStapelHinzu.Focus()
                End If
            Else
                Beep()
                Me.Enabled = True

                Messagebox_mit_Standardbuttons_anzeigen("Löschen nicht möglich:" & Environment.NewLine & Environment.NewLine & "Der gewählte Meßstapel enthält bereits gespeicherte Berechnungen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            End If
        Else
            Beep()
            Messagebox_mit_Standardbuttons_anzeigen("Löschen nicht möglich:" & Environment.NewLine & Environment.NewLine & "Mindestens eine Berechnungsdatei muss vorhanden sein!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End If
    End Sub

    ''' <summary>
    ''' Earlier names from Meßstapel.xml in ParameterPfad are offered as input suggestions. A read
    ''' error is only logged and the suggestions are dropped, so renaming still works. The new name
    ''' changes only the list and the grid; OK writes the names of all stacks.
    ''' </summary>
    Private Sub cmdStapelUmbenennen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStapelUmbenennen.Click
        If GridBerechnungsdateien.SelectedCell Is Nothing Then
            Beep()
            Exit Sub
        End If

        Dim neu As String

        Dim Liste_bisherige_Namen As List(Of String) = Nothing

        ' prüfen, ob weitere Meßstapelnamem bereits vergeben sind. Wenn ja, dann diese aus dem Meßstapel.xml in die Eingabehelfe mitaufnehmen:
        Try
            Dim dateiname As String = System.IO.Path.Combine(ParameterPfad, "Meßstapel.xml")
            If System.IO.File.Exists(dateiname) Then

                Dim Liste_Meßstapel As List(Of Meßstapel)
                Liste_Meßstapel = Global.NorbeTia.Basis.Funktionen.DeSerialisiereObjekt_XML(GetType(List(Of Meßstapel)), dateiname, True, Nothing)
                If Liste_Meßstapel.Count > 0 Then
                    Liste_bisherige_Namen = New List(Of String)
                    For Each MS As Meßstapel In Liste_Meßstapel
                        Liste_bisherige_Namen.Add(MS.Name)
                    Next
                End If
            End If
        Catch ex As Exception
            Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler beim Lesen der 'Meßstapel.xml'!", False)
            Liste_bisherige_Namen = Nothing
        End Try

        Dim Abgebrochen As Boolean = False

        ' Aufruf des Eingabehelfers:
        neu = Funktionen.Inputbox("Meßstapelbezeichnung (optional)", False, GridBerechnungsdateien.Cells(GridBerechnungsdateien.SelectedCell.RowIndex, 1).Data, String.Empty, Abgebrochen, Liste_bisherige_Namen, 0, False)

        ' Only the Abgebrochen flag marks a cancel, so an empty name entered on purpose is kept as
        ' a valid name.
        If Abgebrochen Then Exit Sub

        _Projektdialog_Vorhandene_Meßstapel_Namen.Item(GridBerechnungsdateien.SelectedCell.RowIndex) = neu
        GridBerechnungsdateien.Cells(GridBerechnungsdateien.SelectedCell.RowIndex, 1).Data = neu
    End Sub

    ''' <summary>
    ''' Transfer date of the selected row, or Date.MinValue when nothing is selected or the index is
    ''' out of range, because the exception is swallowed.
    ''' </summary>
    Private ReadOnly Property aktuelleZeile_Übertragungsdatum() As Date
        Get
            Try
                If GridBerechnungsdateien.SelectedCell Is Nothing = False AndAlso GridBerechnungsdateien.SelectedCell.RowIndex >= 0 Then
                    Return _Projektdialog_Vorhandene_Meßstapel_Übertragungsdatum.Item(GridBerechnungsdateien.SelectedCell.RowIndex)
                End If
            Catch ex As Exception
            End Try
            Return Date.MinValue
        End Get
    End Property

    ''' <summary>
    ''' The Info button is enabled only for stacks that have already been transferred.
    ''' </summary>
    Private Sub GridBerechnungsdateien_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridBerechnungsdateien.SelectionChanged
        cmdStapelInfo.Enabled = (Date.Compare(aktuelleZeile_Übertragungsdatum, Date.MinValue) <> 0)
    End Sub

    Private Sub cmdStapelInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStapelInfo.Click

        ' Date and time are both read from aktuelleZeile_Übertragungsdatum, so they always
        ' describe the same selected row.
        Messagebox_mit_Standardbuttons_anzeigen("Der Meßstapel .M" & _Projektdialog_Vorhandene_Meßstapel_Indizes.Item(GridBerechnungsdateien.SelectedCell.RowIndex).ToString.PadLeft(2, "0"c) _
        & " wurde bereits" & Environment.NewLine & Environment.NewLine _
        & "am " & aktuelleZeile_Übertragungsdatum.ToString("dd.MM.yyyy") & " um " & aktuelleZeile_Übertragungsdatum.ToString("HH:mm") & " Uhr zu GEO8 übertragen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))

    End Sub

    ''' <summary>
    ''' Order matters. Deletions run first, then each new stack is created by saving a Berechnung of
    ''' type Dateibeginn, and only then are the names of all listed indices written, so new stacks
    ''' already exist when they get their names.
    ''' </summary>
    Private Sub cmdAuftragsnr_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAuftragsnr_OK.Click
        Dim Meßstapel_gelöscht As Integer
        For Each Meßstapel_gelöscht In _Projektdialog_gelöschte_Meßstapel
            Globale_Objekte.SQL_Datenbankzugriff.deleteMeßstapelindex(Meßstapel_gelöscht)
        Next

        'neue Meßstapel speichern
        Dim Meßstapel_neu As Integer
        For Each Meßstapel_neu In _Projektdialog_Neue_Meßstapel
            Dim Meßstapel As New Berechnung(Meßstapel_neu.ToString, Berechnung.Typdefinitionen.Dateibeginn)
            Meßstapel.Speichern()
        Next

        'Bezeichnungen aller Meßstapel speichern
        Dim i As Integer
        For i = 0 To _Projektdialog_Vorhandene_Meßstapel_Indizes.Count - 1
            Globale_Objekte.SQL_Datenbankzugriff.setBerechnungsdateiname(_Projektdialog_Vorhandene_Meßstapel_Indizes.Item(i), _Projektdialog_Vorhandene_Meßstapel_Namen.Item(i))
        Next

        ' The query date parameter is stored as today's date only when stacks were added.
        If _Projektdialog_Neue_Meßstapel.Count > 0 Then
            Globale_Objekte.SQL_Datenbankzugriff.setParameter("Datum_Messstapelabfrage", Now.ToString("dd.MM.yyyy"))
        End If
        ' The selected row's index becomes the current MeßstapelIndex. If nothing is selected, the
        ' exception falls back to the last stack.
        Try
            MeßstapelIndex = _Projektdialog_Vorhandene_Meßstapel_Indizes.Item(GridBerechnungsdateien.SelectedCell.RowIndex)
        Catch ex As Exception
            MeßstapelIndex = _Projektdialog_Vorhandene_Meßstapel_Indizes.Item(_Projektdialog_Vorhandene_Meßstapel_Indizes.Count - 1)
        End Try

        ' Setting DialogResult closes the dialog when it is shown modally.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Confirmation is asked only for pending adds or deletes; renames alone are discarded without
    ''' asking. If the user cancels the question, focus goes back to Abbrechen and the dialog stays
    ''' open.
    ''' </summary>
    Private Sub cmdAuftragsnr_Abbrechen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAuftragsnr_Abbrechen.Click
        If _Projektdialog_gelöschte_Meßstapel.Count > 0 OrElse _Projektdialog_Neue_Meßstapel.Count > 0 Then
            ' Messagebox anzeigen und prüfen, ob er wirklich verwerfen will.
            Dim Antwort As MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen("Änderungen an den Meßstapeln verwerfen?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If Antwort = MsgBoxResult.Cancel Then
                cmdAuftragsnr_Abbrechen.Focus()
                Exit Sub
            End If
        End If

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
