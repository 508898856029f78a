' Fills and maintains the calculation list of the measurement-value editor. Meßstapel_ermitteln
' loads the available stack indices from the database into cmbMessstapel and picks a default. The
' resulting selection change calls Tabelle_aufbauen, which reads the stack's calculations and
' their starting steps and builds one advancedList1 row per calculation, each with a point-number
' label. Row buttons, Space and Delete all go through Berechnung_Aktivieren_bzw_Deaktivieren,
' which toggles chkAktiv or, for the last row only, offers deletion and rebuilds the table. The
' focus handlers share _zuletzt_selektierte_DataRow to restore the selection, and a stopwatch
' shared by ButtonClick and DoubleClick keeps a button tap from also opening the calculation.
Imports NorbeTia.Basis.Funktionen
Imports Softlock.Geräteinformationen
Imports NorbeTia.Basis.Eigenschaften
Imports NorbeTia.Schnittstellen.GPS_Eigenschaften
Imports NorbeTia.Basis.Import_Filter
Imports MideVo_Controls

Partial Public Class frmMesswerte_Editieren
    Inherits MideVo_Controls.Form

#Region " Member "

#End Region

#Region " Methoden "
#Region " Tabelle aufbauen "
    ''' <summary>
    ''' Diese Methode überprüft, welche Statistikdateien nicht endgültig gelöscht sind, 
    ''' trägt diese in die cmbMessstapel-Box ein und wählt als Vorgabe den zuletzt geöffneten Statistikstapel (sofern vorhanden)
    ''' </summary>
    Private Sub Meßstapel_ermitteln()
        ' Indices come back as strings. Each is converted with CInt for the display name and with
        ' CDbl for the comparison below, so every entry must be numeric.
        Dim Verfügbare_Dateien As List(Of String) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdateiIndizes
        Dim messstapelIndex As String

        ' Items are added in the same order as Verfügbare_Dateien, so position i in that list is
        ' also combo index i below.
        cmbMessstapel.Items.Clear()
        For Each messstapelIndex In Verfügbare_Dateien
            cmbMessstapel.Items.Add(Meßstapelindex_aktuellen_Dateinamen_ermitteln(CInt(messstapelIndex), False))
        Next
        If cmbMessstapel.Items.Count > 0 Then
            ' A stored index above zero means a stack was opened before; zero or less selects the
            ' first entry instead.
            If Globale_Objekte.MeßstapelIndex > 0 Then
                Dim Zuletzt_bearbeitete_Datei_gefunden As Boolean = False
                For i As Integer = 0 To Verfügbare_Dateien.Count - 1
                    If CDbl(Verfügbare_Dateien(i)) = Globale_Objekte.MeßstapelIndex Then
                        Zuletzt_bearbeitete_Datei_gefunden = True
                        cmbMessstapel.SelectedIndex = i
                        Exit For
                    End If
                Next
                ' If the remembered stack is no longer available, the last entry is chosen. Any
                ' assignment that changes SelectedIndex raises SelectedIndexChanged, which builds
                ' the table.
                If Not Zuletzt_bearbeitete_Datei_gefunden Then cmbMessstapel.SelectedIndex = cmbMessstapel.Items.Count - 1
            Else
                cmbMessstapel.SelectedIndex = 0
            End If
            cmbMessstapel.Enabled = True
        Else
            cmbMessstapel.Enabled = False
        End If
        ' Called directly because EnabledChanged is raised only when the value actually changes.
        ' This keeps cmdNeuAuswerten_DV in step even when Enabled kept its previous value.
        cmbMessstapel_EnabledChanged(cmbMessstapel, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Diese Methode baut die Tabelle (advancedList1) aus den Berechnungen des gewählten Meßstapels auf.
    ''' </summary>
    Private Sub Tabelle_aufbauen(Optional ByVal EinzelUpdate_RowIndex As Integer = -1)
        ' Default is the restore value unless the wait cursor is supported and actually shown.
        Dim Vorheriger_cursor As Windows.Forms.Cursor = Cursors.Default
        If unterstützt_WaitCursor Then
            Vorheriger_cursor = Cursor.Current
            Cursor_Waitcursor()
        End If

        ' Layout and redraw stay suspended until all rows are inserted, and both are resumed
        ' together at the end.
        Me.advancedList1.SuspendLayout()
        Me.advancedList1.SuspendRedraw()
        ' The stack index is parsed back from the text the combo displays, so the table always
        ' follows the current combo text.
        Me._Berechnungen = GEO_mobile.Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(Meßstapelindex_aus_Dateiname_ermitteln(cmbMessstapel.Text))
        ' A single-row update keeps the other rows and replaces only the affected one further
        ' down.
        If EinzelUpdate_RowIndex < 0 Then Me.advancedList1.DataRows.Clear()
        If Me._Berechnungen.Count > 0 Then
            ' The flag is True only while chkAusgabe is set from the first calculation's
            ' Info_Ausgeben, which marks this change as programmatic.
            Me._chkAusgabe_automatisch_gesetzt = True
            Me.chkAusgabe.Checked = Me._Berechnungen(0).Info_Ausgeben
            Me._chkAusgabe_automatisch_gesetzt = False

            For i As Integer = 0 To Me._Berechnungen.Count - 1
                If Me._Berechnungen(i).Typ <> Berechnung.Typdefinitionen.Dateibeginn Then
                    ' Each calculation i is inserted at grid row i - 1, so grid row r shows
                    ' calculation r + 1. In single-update mode only that one calculation is
                    ' processed; for example, row 3 rebuilds calculation 4.
                    If EinzelUpdate_RowIndex > -1 AndAlso i <> EinzelUpdate_RowIndex + 1 Then Continue For
                    ' Stays "-" when no step yields a point number.
                    Dim Punktbezeichnung As String = "-"

                    Dim Punktbereich_Min As Decimal = Decimal.MaxValue
                    Dim Punktbereich_Max As Decimal = Decimal.MinValue
                    Dim Punkteliste As New List(Of Decimal)
                    Dim Listenabschluss_bekannt As Boolean = False
                    ' The starting-value steps are scanned in order. The first step that produces
                    ' a label decides it and ends the scan.
                    Dim Berechnungsschritte As List(Of Berechnungsschritt) = GEO_mobile.Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritt_Ausgangswerte(Me._Berechnungen(i).ID)
                    If Berechnungsschritte.Count > 0 Then
                        For k As Integer = 0 To Berechnungsschritte.Count - 1
                            Select Case Berechnungsschritte(k).Typ
                                ' The third argument is how many of PNR1..PNR4 a step of this type
                                ' carries. Every type except Flächenberechnung and GPS_erfassen
                                ' closes the list at once; those two keep collecting across steps
                                ' until the last step.
                                Case Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt_Ausgangswerte : PNR_aus_Berechnungsschritt_ermitteln(Punkteliste, Berechnungsschritte(k), 2) : Listenabschluss_bekannt = True
                                Case Berechnungsschritt.Typdefinitionen_BS.Flächenberechnung : PNR_aus_Berechnungsschritt_ermitteln(Punkteliste, Berechnungsschritte(k), 1)
                                Case Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt_Ausgangswerte : PNR_aus_Berechnungsschritt_ermitteln(Punkteliste, Berechnungsschritte(k), 4) : Listenabschluss_bekannt = True
                                Case Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt_Ausgangswerte : PNR_aus_Berechnungsschritt_ermitteln(Punkteliste, Berechnungsschritte(k), 3) : Listenabschluss_bekannt = True
                                Case Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung_Ausgangswerte : PNR_aus_Berechnungsschritt_ermitteln(Punkteliste, Berechnungsschritte(k), 3) : Listenabschluss_bekannt = True
                                Case Berechnungsschritt.Typdefinitionen_BS.orthogonale_Ausgangswerte : PNR_aus_Berechnungsschritt_ermitteln(Punkteliste, Berechnungsschritte(k), 2) : Listenabschluss_bekannt = True
                                Case Berechnungsschritt.Typdefinitionen_BS.Richtungswinkel_und_Entfernung : PNR_aus_Berechnungsschritt_ermitteln(Punkteliste, Berechnungsschritte(k), 2) : Listenabschluss_bekannt = True
                                Case Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte : PNR_aus_Berechnungsschritt_ermitteln(Punkteliste, Berechnungsschritte(k), 1) : Listenabschluss_bekannt = True
                                Case Berechnungsschritt.Typdefinitionen_BS.Transformation_Ausgangswerte
                                    ' Transformation steps store their source point numbers as one
                                    ' comma-separated text instead of in PNR fields.
                                    Dim Punktnummern() As String = String_zu_Generic_List(Berechnungsschritte(k).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ursprung_Liste), ",").ToArray
                                    If Punktnummern.Count > 0 Then
                                        For l As Integer = 0 To Punktnummern.Count - 1
                                            ' The dot is turned into a comma before CDec, which
                                            ' parses with the current culture. For example,
                                            ' "1001.5" becomes "1001,5" and reads as 1001.5 where
                                            ' the comma is the decimal separator.
                                            Punkteliste.Add(CDec(Punktnummern(l).Replace(".", ",")))
                                        Next
                                    End If
                                    Listenabschluss_bekannt = True
                                Case Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen : PNR_aus_Berechnungsschritt_ermitteln(Punkteliste, Berechnungsschritte(k), 1)
                            End Select
                            ' Min and max are not reset between steps, so for accumulating types
                            ' the range covers every number collected so far.
                            If (k = Berechnungsschritte.Count - 1) OrElse Listenabschluss_bekannt Then
                                If Punkteliste.Count > 0 Then
                                    For l As Integer = 0 To Punkteliste.Count - 1
                                        Dim pnr As Decimal = Punkteliste(l)
                                        If pnr < Punktbereich_Min Then Punktbereich_Min = pnr
                                        If pnr > Punktbereich_Max Then Punktbereich_Max = pnr
                                    Next
                                End If
                                If Punkteliste.Count = 0 Then
                                    Punktbezeichnung = "-"
                                ElseIf Punktbereich_Min = Punktbereich_Max Then
                                    Punktbezeichnung = Punktbereich_Min
                                ElseIf Punktbereich_Min.ToString.Length + Punktbereich_Max.ToString.Length >= 16 Then
                                    If Punktbereich_Min.ToString.Length > 8 AndAlso Punktbereich_Max.ToString.Length > 8 Then
                                        Punktbezeichnung = "..." & Punktbereich_Min.ToString.Substring(Punktbereich_Min.ToString.Length - 6) & " - ..." & Punktbereich_Max.ToString.Substring(Punktbereich_Max.ToString.Length - 6)
                                    ElseIf Punktbereich_Min.ToString.Length > 8 Then
                                        Punktbezeichnung = "..." & Punktbereich_Min.ToString.Substring(Punktbereich_Min.ToString.Length - 6) & " - " & Punktbereich_Max
                                    Else
                                        ' Also reached when neither bound exceeds 8 characters,
                                        ' such as 8 + 8. The max is then cut, which works because
                                        ' it must have at least 8 characters here.
                                        Punktbezeichnung = Punktbereich_Min & " - " & "..." & Punktbereich_Max.ToString.Substring(Punktbereich_Max.ToString.Length - 6)
                                    End If

                                Else
                                    Punktbezeichnung = Punktbereich_Min & " - " & Punktbereich_Max
                                End If
                            End If
                            ' Decimal commas from the culture-dependent conversion are shown as
                            ' dots, and a real label ends the step loop.
                            If Punktbezeichnung <> "-" Then Punktbezeichnung = Punktbezeichnung.Replace(",", ".") : Exit For
                        Next
                    End If

                    Dim Item_Werte As New List(Of Object)
                    ' The columns are the calculation index, the type text, the point label, the
                    ' date, a constant 1, and a caption that reads "StPkt:" for Ziele_erfassen and
                    ' "Punkte:" otherwise.
                    Item_Werte.Add(i)
                    Item_Werte.Add(Berechnungstyp_zu_String(Me._Berechnungen(i).Typ))
                    Item_Werte.Add(Punktbezeichnung)
                    Item_Werte.Add(Me._Berechnungen(i).Datum.ToString("dd.MM.yy"))
                    Item_Werte.Add(1)
                    Select Case Me._Berechnungen(i).Typ
                        Case Berechnung.Typdefinitionen.Ziele_erfassen : Item_Werte.Add("StPkt:")
                        Case Else : Item_Werte.Add("Punkte:")
                    End Select
                    Dim row As New Resco.Controls.AdvancedList.Row(0, 1, Item_Werte)
                    ' Tag carries the active flag. Inactive calculations use templates 2 (normal)
                    ' and 3 (selected) instead of the constructor's 0 and 1.
                    row.Tag = Me._Berechnungen(i).Aktiv
                    If Not Me._Berechnungen(i).Aktiv Then
                        row.TemplateIndex = 2
                        row.SelectedTemplateIndex = 3
                    End If
                    ' In single-update mode the old row at i - 1 is removed first, so the insert
                    ' replaces it rather than pushing the rows below down.
                    If EinzelUpdate_RowIndex <> -1 Then Me.advancedList1.DataRows(i - 1).Delete()
                    Me.advancedList1.InsertRow(row, i - 1)
                End If
            Next
        End If
        ' After any rebuild, including a single-row update, the first row becomes active and the
        ' row-select handler is called directly.
        If Me.advancedList1.DataRows.Count > 0 Then
            Me.advancedList1.ActiveRowIndex = 0
            Me.advancedList1.Focus()
            Me.advancedList1_RowSelect(Me.advancedList1, Nothing)
        End If
        Me.advancedList1.ResumeLayout()
        Me.advancedList1.ResumeRedraw()
        ' Restores whatever cursor was current before the wait cursor was shown.
        If unterstützt_WaitCursor Then Cursor.Current = Vorheriger_cursor
    End Sub

    ''' <summary>
    ''' Appends PNR1 up to PNR&lt;Anzahl_PNR&gt; in order. Values 1 to 4 add that many numbers, zero
    ''' or less add none, and anything above 4 adds only PNR1 to PNR3. The Double values become
    ''' Decimal when added.
    ''' </summary>
    Private Shared Sub PNR_aus_Berechnungsschritt_ermitteln(ByRef Punkteliste As List(Of Decimal), ByVal Berechnungsschritt As Berechnungsschritt, ByVal Anzahl_PNR As Integer)
        If Anzahl_PNR >= 1 Then Punkteliste.Add(Berechnungsschritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.PNR1))
        If Anzahl_PNR >= 2 Then Punkteliste.Add(Berechnungsschritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.PNR2))
        If Anzahl_PNR >= 3 Then Punkteliste.Add(Berechnungsschritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.PNR3))
        If Anzahl_PNR = 4 Then Punkteliste.Add(Berechnungsschritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.PNR4))
    End Sub

#End Region

#Region " Meßstapel / Aktivieren / Deaktivieren "
    ''' <summary>
    ''' Sorgt abhängig davon, ob ein Meßstapel vorhanden und ausgewählt ist, 
    ''' dafür, dass eine neue Auswertung gestartet werden kann oder nicht.
    ''' </summary>
    Private Sub cmbMessstapel_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMessstapel.EnabledChanged
        ' The new-evaluation button mirrors the combo. When the combo is disabled, focus moves to
        ' cmdOK instead of staying on the disabled combo.
        Me.cmdNeuAuswerten_DV.Enabled = Me.cmbMessstapel.Enabled
        If Not Me.cmbMessstapel.Enabled Then Me.cmdOK.Focus()
    End Sub
    Private Sub cmbMessstapel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMessstapel.SelectedIndexChanged
        ' Full rebuild. Focus then goes back to the combo, because Tabelle_aufbauen moves it to
        ' the list.
        Tabelle_aufbauen()
        Me.cmbMessstapel.Focus()
    End Sub

    ''' <summary>
    ''' Diese Routine aktiviert bzw. deaktiviert oder löscht den Datensatz auf den das Cursorfeld zeigt
    ''' </summary>
    Private Sub Berechnung_Aktivieren_bzw_Deaktivieren()
        ' Nothing happens unless a calculation is selected.
        If Selektierte_Berechnung() Is Nothing Then Exit Sub
        ' Only the last row offers deletion. Every other row, and an inactive last row, just flips
        ' chkAktiv.
        If Me.advancedList1.ActiveRowIndex = Me.advancedList1.DataRows.Count - 1 Then
            If Me.chkAktiv.Checked Then
                ' Inside this branch chkAktiv is checked, so the offered choice is always
                ' "Deaktivieren".
                Dim Aktivieren_bzw_Deaktivieren As String = If(Me.chkAktiv.Checked, "Deaktivieren", "Aktivieren")
                Dim Messagebox_Text As String = "Möchten Sie diese Berechnung " & Aktivieren_bzw_Deaktivieren.ToLower & " oder löschen?"
                ' Result 0 toggles and result 1 asks for confirmation before deleting. Any other
                ' result, such as the Abbrechen choice, leaves everything unchanged.
                Dim Button_Ergebnis As Integer = Messagebox_mit_Auswahlliste_anzeigen(Messagebox_Text, 0, New String() {Aktivieren_bzw_Deaktivieren, "Löschen", "Abbrechen"}, 2)
                If Button_Ergebnis = 0 Then
                    Me.chkAktiv.Checked = Not Me.chkAktiv.Checked
                ElseIf Button_Ergebnis = 1 Then
                    Dim BestätigungsButtonErgebnis As MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen("Berechnung wirklich löschen?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
                    If BestätigungsButtonErgebnis = MsgBoxResult.Ok Then
                        ' The step count and description are read before Löschen, so the log entry
                        ' can still describe the deleted calculation.
                        Dim Anzahl_beinhaltete_Punkte As Integer = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritteAnzahl(Selektierte_Berechnung.ID, Selektierte_Berechnung.Typ)
                        Projekt_Logdatei_Eintrag("Berechnung vom Typ '" & Berechnungstyp_zu_String(Selektierte_Berechnung.Typ) & "' durch Benutzer gelöscht (" & Meßstapelindex_aktuellen_Dateinamen_ermitteln(Selektierte_Berechnung.Datei, True) & " / " & Anzahl_beinhaltete_Punkte & " enthaltene Punkte / Bearbeitungsdatum: " & Selektierte_Berechnung.Datum.ToString("dd.MM.yyyy HH:mm") & ")")
                        Selektierte_Berechnung.Löschen
                        ' Full rebuild so the removed row disappears from the list.
                        Tabelle_aufbauen()
                    End If
                End If
            Else
                ' An inactive last row is simply reactivated, with no deletion offered.
                Me.chkAktiv.Checked = True
            End If
        Else
            Me.chkAktiv.Checked = Not Me.chkAktiv.Checked
        End If
    End Sub
#End Region

#End Region

#Region "advancedList1_Events"
    ''' <summary>
    ''' Die Grafik-Schaltfläche ist nur aktiv, wenn eine Zeile selektiert ist
    ''' </summary>
    Private Sub advancedList1_ActiveRowChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles advancedList1.ActiveRowChanged
        ' Grafik needs a selected row with a non-negative index.
        Me.cmdGrafik.Enabled = Not (Me.advancedList1.SelectedRow Is Nothing OrElse Me.advancedList1.SelectedRow.Index < 0)
    End Sub
    ''' <summary>
    ''' Fängt das Klicken des Button_aktiviert_Deaktivier_Cell
    ''' </summary>
    Private Sub advancedList1_ButtonClick(ByVal sender As Object, ByVal e As Resco.Controls.AdvancedList.CellEventArgs) Handles advancedList1.ButtonClick
        ' Out-of-range row indices are ignored, but the stopwatch restarts after every button
        ' click regardless.
        If e.RowIndex >= 0 AndAlso e.RowIndex <= Me.advancedList1.DataRows.Count - 1 Then
            Me.advancedList1.ActiveRowIndex = e.RowIndex
            Berechnung_Aktivieren_bzw_Deaktivieren()
        End If
        Me._Stopwatch_Zeit_seit_letztem_ButtonKlick.Reset()
        Me._Stopwatch_Zeit_seit_letztem_ButtonKlick.Start()
    End Sub
    ''' <summary>
    ''' Öffnet die Berechnung nach einem Doppelklick
    ''' </summary>
    Private Sub advancedList1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles advancedList1.DoubleClick
        ' A double-click within 500 ms of a row button click is ignored, so tapping the button
        ' does not also open the calculation. An elapsed time of 0 counts as no recent button
        ' click, as before the first one.
        If Me._Stopwatch_Zeit_seit_letztem_ButtonKlick.ElapsedMilliseconds = 0 OrElse Me._Stopwatch_Zeit_seit_letztem_ButtonKlick.ElapsedMilliseconds > 500 Then
            cmdBearbeiten_Click(Me.cmdBearbeiten, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Markiert beim Setzen des Focus auf Advancedlist1 wieder die Datarow, welche auch als letztes selektiert wurde
    ''' </summary>
    Private Sub advancedList1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles advancedList1.GotFocus
        ' The stored index is bounds-checked because the table may have been rebuilt with fewer
        ' rows since it was saved.
        If (Me._zuletzt_selektierte_DataRow >= 0) AndAlso (Me.advancedList1.DataRows.Count - 1 >= Me._zuletzt_selektierte_DataRow) Then
            Me.advancedList1.DataRows(Me._zuletzt_selektierte_DataRow).Selected = True
            Me.advancedList1.EnsureVisible(Me._zuletzt_selektierte_DataRow)
        End If
    End Sub
    ''' <summary>
    ''' Speichert die aktuell selektierte Datarow beim Verlassen des Focus der Advancedlist ab
    ''' </summary>
    Private Sub advancedList1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles advancedList1.LostFocus
        ' Saves the first selected row; if none is selected, the earlier value is kept.
        If Me.advancedList1.DataRows.Count > 0 Then
            For i As Integer = 0 To Me.advancedList1.DataRows.Count - 1
                If Me.advancedList1.DataRows(i).Selected Then
                    Me._zuletzt_selektierte_DataRow = i
                    Exit For
                End If
            Next
        End If
    End Sub
    Private Sub advancedList1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles advancedList1.KeyDown
        ' Each navigation key sets e.Handled so the key is treated as consumed here. Only Down
        ' also requires the list to have focus.
        If e.KeyCode = Keys.Down AndAlso Me.advancedList1.Focused Then
            If Me.advancedList1.ActiveRowIndex < Me.advancedList1.DataRows.Count - 1 Then Me.advancedList1.ActiveRowIndex += 1
            e.Handled = True
        End If
        ' Keys.Next is Page Down. It moves _PageUpDown_Scroll rows and clamps to the last row; for
        ' example, row 8 with step 5 in a 10-row list lands on row 9.
        If e.KeyCode = Keys.Next Then
            If Me.advancedList1.ActiveRowIndex + Me._PageUpDown_Scroll < Me.advancedList1.DataRows.Count - 1 Then
                Me.advancedList1.ActiveRowIndex += Me._PageUpDown_Scroll
            Else
                Me.advancedList1.ActiveRowIndex = Me.advancedList1.DataRows.Count - 1
            End If
            e.Handled = True
        End If
        If e.KeyCode = Keys.End Then Me.advancedList1.ActiveRowIndex = Me.advancedList1.DataRows.Count - 1 : e.Handled = True
        If e.KeyCode = Keys.Up Then
            If Me.advancedList1.ActiveRowIndex > 0 Then Me.advancedList1.ActiveRowIndex -= 1
            e.Handled = True
        End If
        ' Keys.Prior is Page Up. It clamps at row 0; for example, row 3 with step 5 goes to row 0.
        If e.KeyCode = Keys.Prior Then
            If Me.advancedList1.ActiveRowIndex - Me._PageUpDown_Scroll > 0 Then
                Me.advancedList1.ActiveRowIndex -= Me._PageUpDown_Scroll
            Else
                Me.advancedList1.ActiveRowIndex = 0
            End If
            e.Handled = True
        End If
        If e.KeyCode = Keys.Home Then Me.advancedList1.ActiveRowIndex = 0 : e.Handled = True
        ' Enter opens the active calculation the same way as the edit button.
        If e.KeyCode = Keys.Enter Then e.Handled = True : cmdBearbeiten_Click(Me.cmdBearbeiten, Nothing)
        ' Space and Delete both use the same activate, deactivate or delete routine as the row
        ' button.
        If e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Delete Then e.Handled = True : Berechnung_Aktivieren_bzw_Deaktivieren()
    End Sub
#End Region

End Class
