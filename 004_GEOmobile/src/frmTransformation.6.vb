' Manages the control-point grid of the transformation form and the buttons around it. Each grid
' row pairs a source-system point number in column 1 with a target-system point number in column
' 2. Eight lists (point, position, height and old-point flag for each side) are kept index-aligned
' with the grid rows, and a row's entries stay Nothing until SelectionChanging resolves the typed
' number. SelectionChanged copies a number across to an empty side. The double-click picker writes
' numbers, activates each cell and calls SelectionChanging directly. The flags _Validierung_läuft
' and _Zelle_beibehalten stop these handlers from re-entering each other and keep the cursor on a
' rejected cell.
Option Strict Off
Option Explicit On

Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Basis.Dateifunktionen
Imports NorbeTia.Basis.Globale_Konstanten
Imports NorbeTia.Basis.Berechnungsfunktionen
Imports NorbeTia.Basis.Berechnungsfunktionen.Berechnung
Imports NorbeTia.Basis.Datenschnittstelle
Imports System.Math
Imports System.Exception
Imports NorbeTia.Basis.Transformationssatz
Imports Resco.Controls.SmartGrid
Imports System.Drawing.Drawing2D
Imports Resco.Controls.CommonControls

Partial Public Class frmTransformation
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Appends an empty control-point row and one Nothing/False entry to each of the eight side
    ''' lists, so a row index is valid for both the grid and the lists.
    ''' </summary>
    Private Sub Neue_Paßpunkteingabe_hinzufügen()
        ' At 50 rows nothing is appended and only a message is shown.
        If Grid_Paßpunkte.Rows.Count = 50 Then
            Messagebox_mit_Standardbuttons_anzeigen("Die maximale Anzahl von " & 50 & " Paßpunkten wurde erreicht.")
            Exit Sub
        End If
        Dim newrow As Row = New Row
        ' The first cell holds the 1-based running number (with 3 rows present it shows 4), and
        ' "0" marks both point-number cells as empty. With Option Strict Off, the number and the
        ' Boolean are converted into strings.
        newrow.StringData = New String() {Grid_Paßpunkte.Rows.Count + 1, "0", "0", True}
        newrow.Height = Grid_Paßpunkte.EditingTextBox.Height
        Grid_Paßpunkte.Rows.Add(newrow)
        ' Nothing here means "not resolved yet". SelectionChanging indexes these lists by grid
        ' row, so they must grow together with the grid.
        _Punkte_Ursprung.Add(Nothing)
        _Lagen_Ursprung.Add(Nothing)
        _Höhen_Ursprung.Add(Nothing)
        _ist_Altpunkt_Ursprung.Add(False)
        _Punkte_Ziel.Add(Nothing)
        _Lagen_Ziel.Add(Nothing)
        _Höhen_Ziel.Add(Nothing)
        _ist_Altpunkt_Ziel.Add(False)
        ' Puts the new row's source column into edit mode so the user can type the first point
        ' number straight away.
        Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.Rows.Count - 1, 1)
        Grid_Paßpunkte.EditSelectedCell()
    End Sub

    ''' <summary>
    ''' Colours the point-number cells. A resolved position that is not an old position gets the
    ''' new-point style, while an unresolved or old position gets the normal style.
    ''' </summary>
    Private Sub Grid_Paßpunkte_CustomizeCell(ByVal sender As Object, ByVal e As Resco.Controls.SmartGrid.CustomizeCellEventArgs) Handles Grid_Paßpunkte.CustomizeCell
        If e.Cell Is Nothing Then Exit Sub
        If e.Cell.ColumnIndex = 1 Then
            ' The range check protects against the grid reporting rows that the side lists do not
            ' cover.
            If e.Cell.RowIndex >= 0 AndAlso e.Cell.RowIndex <= _Lagen_Ursprung.Count - 1 Then
                If _Lagen_Ursprung.Item(e.Cell.RowIndex) IsNot Nothing AndAlso Not _Lagen_Ursprung(e.Cell.RowIndex).ist_Alt_Lage Then
                    e.Cell.Style = StylePNR_Neupunkt
                Else
                    e.Cell.Style = StylePNR
                End If
            End If
        ElseIf e.Cell.ColumnIndex = 2 Then
            ' The same rule is applied to the target column using the target-side positions.
            If e.Cell.RowIndex >= 0 AndAlso e.Cell.RowIndex <= _Lagen_Ziel.Count - 1 Then
                If _Lagen_Ziel.Item(e.Cell.RowIndex) IsNot Nothing AndAlso Not _Lagen_Ziel(e.Cell.RowIndex).ist_Alt_Lage Then
                    e.Cell.Style = StylePNR_Neupunkt
                Else
                    e.Cell.Style = StylePNR
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking the running-number column opens the point picker and fills that row from the
    ''' chosen points.
    ''' </summary>
    Private Sub Grid_Paßpunkte_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Paßpunkte.DoubleClick
        Try
            ' The grid pick is disabled in polar-point transformation mode.
            If _Polarpunkt_Transformation Then Exit Sub

            ' DoubleClick carries no position, so the cell is found from the screen mouse position
            ' converted to grid coordinates.
            Dim MousePos_alle As New Point(MousePosition.X, MousePosition.Y)
            Dim Cell As Cell = Grid_Paßpunkte.GetCellAtPoint(Grid_Paßpunkte.PointToClient(MousePos_alle))
            If Cell Is Nothing Then Exit Sub
            ' Only column 0 of a real row starts the picker. Double-clicks on the point-number
            ' columns are ignored here.
            If Cell.RowIndex < 0 OrElse Cell.ColumnIndex <> 0 Then Exit Sub

            Form_Dispose_x86(myfrmPunktmatrix)
            ' The picker form is created again whenever the dispose helper leaves the reference at
            ' Nothing.
            If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing)

            Dim klickAktionAusgeführt = False

            ' When the source status text differs from the target one, a single point is picked
            ' and written into both columns. When they are equal, two points are picked: the first
            ' for the source and the second for the target.
            If cmbLST_alt.Text <> itmLST_neu.Text Then 'LST's differenzieren ==> Punktwahl getrennt!
                ' This flag is True only while the picker dialog is open.
                _Verarbeite_Tastendruck = True
                myfrmPunktmatrix.ReInit(Punkte, 1, True, , , New String() {"ZIEL"})
                myfrmPunktmatrix.ShowDialog()
                _Verarbeite_Tastendruck = False

                Dim gewählte_Punkte = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
                If gewählte_Punkte.Count >= 1 Then 'Punkt fürs Zielsystem eingeben und zu Urspungspunkt nur springen
                    ' The target side is filled first. ActivateCell moves the active cell onto the
                    ' written cell because SelectionChanging validates whichever cell is active.
                    _ist_Altpunkt_Ziel(Cell.RowIndex) = gewählte_Punkte(0).ist_Altpunkt
                    Grid_Paßpunkte.Rows(Cell.RowIndex).StringData(2) = gewählte_Punkte(0).Punkt.Punktnummer
                    Grid_Paßpunkte.ActivateCell(Cell.RowIndex, 2)
                    Grid_Paßpunkte_SelectionChanging(Grid_Paßpunkte, New System.EventArgs)

                    ' The same picked point and old-point flag are then used for the source
                    ' column.
                    _ist_Altpunkt_Ursprung(Cell.RowIndex) = gewählte_Punkte(0).ist_Altpunkt
                    Grid_Paßpunkte.Rows(Cell.RowIndex).StringData(1) = gewählte_Punkte(0).Punkt.Punktnummer
                    Grid_Paßpunkte.ActivateCell(Cell.RowIndex, 1)
                    Grid_Paßpunkte_SelectionChanging(Grid_Paßpunkte, New System.EventArgs)
                    klickAktionAusgeführt = True
                End If

            Else
                _Verarbeite_Tastendruck = True
                myfrmPunktmatrix.ReInit(Punkte, 2, True, , , New String() {"UR", "ZIEL"})
                myfrmPunktmatrix.ShowDialog()
                _Verarbeite_Tastendruck = False

                Dim gewählte_Punkte = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
                If gewählte_Punkte.Count >= 2 Then 'Punkt für beide eingeben
                    ' The first picked point goes to the source column and is validated at once
                    ' through the active-cell rule.
                    _ist_Altpunkt_Ursprung(Cell.RowIndex) = gewählte_Punkte(0).ist_Altpunkt
                    Grid_Paßpunkte.Rows(Cell.RowIndex).StringData(1) = gewählte_Punkte(0).Punkt.Punktnummer
                    Grid_Paßpunkte.ActivateCell(Cell.RowIndex, 1)
                    Grid_Paßpunkte_SelectionChanging(Grid_Paßpunkte, New System.EventArgs)

                    _ist_Altpunkt_Ziel(Cell.RowIndex) = gewählte_Punkte(1).ist_Altpunkt
                    Grid_Paßpunkte.Rows(Cell.RowIndex).StringData(2) = gewählte_Punkte(1).Punkt.Punktnummer
                    ' The guard is raised around ActivateCell so that selection events raised by
                    ' the activation are skipped. The explicit call that follows does the one real
                    ' validation of the target cell.
                    _Validierung_läuft = True
                    Grid_Paßpunkte.ActivateCell(Cell.RowIndex, 2)
                    _Validierung_läuft = False
                    Grid_Paßpunkte_SelectionChanging(Grid_Paßpunkte, New System.EventArgs)
                    klickAktionAusgeführt = True
                End If
            End If

            ' After a successful pick on the last row, a new row is appended, but only if both
            ' sides were resolved into points by the validation calls above.
            If klickAktionAusgeführt Then
                'falls direkt ganz unten eine neue Zeile vorhanden und beide Punkte vorhanden sind, direkt eine neue Paßpunkteingabe anhängen!
                If Grid_Paßpunkte.ActiveRowIndex = Grid_Paßpunkte.Rows.Count - 1 AndAlso _Punkte_Ursprung(Grid_Paßpunkte.ActiveRowIndex) IsNot Nothing AndAlso _Punkte_Ziel(Grid_Paßpunkte.ActiveRowIndex) IsNot Nothing Then
                    Neue_Paßpunkteingabe_hinzufügen()
                End If
            End If

        Catch ex As Exception
            ' Any exception in the pick sequence is shown to the user instead of propagating out
            ' of the event.
            Fehlerdialog(ex, "Fehler bei der Grafikauswahl!")
        End Try
    End Sub

    ''' <summary>
    ''' Entering the grid always moves the active row to the last row, where new input is expected.
    ''' </summary>
    Private Sub Grid_Paßpunkte_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Paßpunkte.GotFocus
        If Grid_Paßpunkte.Rows.Count > 0 Then
            Grid_Paßpunkte.ActiveRowIndex = Grid_Paßpunkte.Rows.Count - 1
        End If
    End Sub

    ''' <summary>
    ''' Leaving the grid validates the active cell so that its number is resolved before other pages
    ''' use the lists. It also drops any pending cell hold and marks page 1 as changed.
    ''' </summary>
    Private Sub Grid_Paßpunkte_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Paßpunkte.LostFocus
        Grid_Paßpunkte_SelectionChanging(Grid_Paßpunkte, New System.EventArgs)
        _Zelle_beibehalten = False
        _Seite1_dirty = True
    End Sub

    ''' <summary>
    ''' Runs after the active cell has moved. It either restores a held cell or pre-fills an empty
    ''' point-number cell from the other side of the row.
    ''' </summary>
    Private Sub Grid_Paßpunkte_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Paßpunkte.SelectionChanged
        If _Polarpunkt_Transformation Then Exit Sub

        'Synchronisieren vom aktiven Zellinhalt zur Texteingabebox
        If _Zelle_beibehalten Then
            'Item bei alter Zeile behalten !!
            Grid_Paßpunkte.ActivateCell(_Zelle_beibehalten_Y, _Zelle_beibehalten_X)

        ElseIf Not _Validierung_läuft Then

            ' Pre-filling only happens when no validation is running and a real row is active.
            If Grid_Paßpunkte.ActiveRowIndex >= 0 Then

                ' Example: if the target side holds point 12 and the user enters the empty source
                ' cell, "12" is copied into both the cell and the edit box.
                If Grid_Paßpunkte.ActiveColumnIndex = 1 AndAlso _Punkte_Ursprung(Grid_Paßpunkte.ActiveRowIndex) Is Nothing Then
                    If _Punkte_Ziel(Grid_Paßpunkte.ActiveRowIndex) IsNot Nothing Then
                        Grid_Paßpunkte.Rows(Grid_Paßpunkte.ActiveRowIndex).StringData(1) = _Punkte_Ziel(Grid_Paßpunkte.ActiveRowIndex).Punktnummer
                        Grid_Paßpunkte.EditingTextBox.Text = _Punkte_Ziel(Grid_Paßpunkte.ActiveRowIndex).Punktnummer
                        Grid_Paßpunkte.Refresh()
                    End If
                ElseIf Grid_Paßpunkte.ActiveColumnIndex = 2 AndAlso _Punkte_Ziel(Grid_Paßpunkte.ActiveRowIndex) Is Nothing AndAlso _Punkte_Ursprung(Grid_Paßpunkte.ActiveRowIndex) IsNot Nothing Then
                    Grid_Paßpunkte.Rows(Grid_Paßpunkte.ActiveRowIndex).StringData(2) = _Punkte_Ursprung(Grid_Paßpunkte.ActiveRowIndex).Punktnummer
                    Grid_Paßpunkte.EditingTextBox.Text = _Punkte_Ursprung(Grid_Paßpunkte.ActiveRowIndex).Punktnummer
                    ' While this flag is set, a validation run skips asking whether to enter
                    ' missing point data and simply rejects the number.
                    _PNR_Validierung_ohne_ggf_Hinweis = True
                    Grid_Paßpunkte.Refresh()
                    _PNR_Validierung_ohne_ggf_Hinweis = False
                End If
                ' All text is selected, so typing replaces the pre-filled number.
                Grid_Paßpunkte.EditingTextBox.SelectionStart = 0
                Grid_Paßpunkte.EditingTextBox.SelectionLength = Grid_Paßpunkte.EditingTextBox.TextLength
            End If
        End If

        ' The hold applies to one selection change only.
        _Zelle_beibehalten = False
    End Sub

    ''' <summary>
    ''' Validates the active point-number cell before the selection leaves it. It resolves the typed
    ''' number into point, position and height for that row's side, or asks to create the missing
    ''' data, or resets the cell to "0". Every exit path clears _Validierung_läuft again.
    ''' </summary>
    Private Sub Grid_Paßpunkte_SelectionChanging(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Paßpunkte.SelectionChanging
        If _Polarpunkt_Transformation Then Exit Sub
        ' The guard stops nested runs caused by the grid calls made below, such as ActivateCell
        ' and cell writes.
        If _Validierung_läuft Then Exit Sub
        _Validierung_läuft = True

        If _Zelle_beibehalten Then
            _Validierung_läuft = False
            Exit Sub
        End If

        _Zelle_beibehalten = False
        If Grid_Paßpunkte.Rows.Count = 0 Then
            _Validierung_läuft = False
            Exit Sub
        End If
        If Grid_Paßpunkte.ActiveRowIndex = -1 Then
            _Validierung_läuft = False
            Exit Sub
        End If

        ' Column 1 is the source side and column 2 is the target side. Other columns are not
        ' validated.
        Dim spalte = Grid_Paßpunkte.ActiveColumnIndex
        Dim Zeile = Grid_Paßpunkte.ActiveRowIndex

        If spalte = 1 OrElse spalte = 2 Then
            Dim urspr_Wahl As Boolean
            Dim korrigierte_Eingabe As Boolean = False
            Dim übernommene_aber_PNR_suche_fehlerhafte_PNR As String = Nothing
            Dim punktnummer As String
            Dim Punkt As Punkt
            Dim Lage As Lage
            Dim Höhe As Höhe
            Do
                urspr_Wahl = (spalte = 1)

                ' An empty cell is normalised to "0", which means "no point" throughout this form.
                punktnummer = CType(Grid_Paßpunkte.Rows.Item(Zeile).Item(spalte), String)
                If punktnummer = "" Then
                    Grid_Paßpunkte.Rows.Item(Zeile).Item(spalte) = "0"
                    punktnummer = "0"
                End If

                Punkt = Nothing
                Lage = Nothing
                Höhe = Nothing
                ' This side's old resolution is cleared first, so a failed lookup never leaves
                ' stale data in the lists.
                If urspr_Wahl Then
                    _Punkte_Ursprung.Item(Zeile) = Nothing
                    _Lagen_Ursprung.Item(Zeile) = Nothing
                    _Höhen_Ursprung.Item(Zeile) = Nothing
                Else
                    _Punkte_Ziel.Item(Zeile) = Nothing
                    _Lagen_Ziel.Item(Zeile) = Nothing
                    _Höhen_Ziel.Item(Zeile) = Nothing
                End If
                ' A "0" entry leaves the side cleared and ends validation without any prompt.
                If punktnummer = "0" Then
                    _Validierung_läuft = False
                    Exit Sub
                End If
                Punkt = Ermittle_Punkt_zu_PNR(punktnummer)
                If Punkt IsNot Nothing Then
                    If urspr_Wahl Then
                        ' The old-point flag (set by the picker) decides whether an old or a
                        ' current position is looked up. The source uses the status selected in
                        ' cmbLST_alt, the target uses Parameter.LST, and both use Parameter.HST.
                        If Not _ist_Altpunkt_Ursprung(Zeile) Then
                            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt, Lage, Höhe, cmbLST_alt.Text, Parameter.HST, False, True, True)
                        Else
                            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt, Lage, Höhe, cmbLST_alt.Text, Parameter.HST, False, True, True)
                        End If
                        _Punkte_Ursprung.Item(Zeile) = Punkt
                        _Lagen_Ursprung.Item(Zeile) = Lage
                        _Höhen_Ursprung.Item(Zeile) = Höhe
                    Else
                        If Not _ist_Altpunkt_Ziel(Zeile) Then
                            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt, Lage, Höhe, Parameter.LST, Parameter.HST, False, True, True)
                        Else
                            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt, Lage, Höhe, Parameter.LST, Parameter.HST, False, True, True)
                        End If
                        _Punkte_Ziel.Item(Zeile) = Punkt
                        _Lagen_Ziel.Item(Zeile) = Lage
                        _Höhen_Ziel.Item(Zeile) = Höhe
                    End If
                End If
                ' The source side always leaves the loop after one pass. The target side leaves
                ' only when both a point and a position were found, otherwise it may try once more
                ' with a shortened number.
                If urspr_Wahl OrElse (Punkt IsNot Nothing AndAlso Lage IsNot Nothing) Then
                    Exit Do
                Else
                    ' The second pass also failed, so the number the user typed is put back into
                    ' the cell and used for the prompts below.
                    If korrigierte_Eingabe Then 'Zweiter Durchlauf bringt kein Ergebnis ==> Schleife verlassen!!!
                        _Validierung_läuft = True
                        Grid_Paßpunkte.Rows(Grid_Paßpunkte.ActiveRowIndex).Item(Grid_Paßpunkte.ActiveColumnIndex) = übernommene_aber_PNR_suche_fehlerhafte_PNR
                        punktnummer = übernommene_aber_PNR_suche_fehlerhafte_PNR
                        Exit Do
                    Else
                        ' Example: target "10042" is not found, so the cell is set to "042",
                        ' PNR_Vervollständigen runs, and the loop reads the cell again. If that
                        ' still fails, "10042" is restored. Numbers of three characters or fewer
                        ' are not retried.
                        If punktnummer.Length > 3 Then
                            übernommene_aber_PNR_suche_fehlerhafte_PNR = punktnummer
                            Grid_Paßpunkte.Rows(Grid_Paßpunkte.ActiveRowIndex).Item(Grid_Paßpunkte.ActiveColumnIndex) = punktnummer.Substring(punktnummer.Length - 3)
                            PNR_Vervollständigen(False)
                            ' The guard is set again after the call so that it holds during the
                            ' second pass, whatever state the call leaves behind.
                            _Validierung_läuft = True
                            korrigierte_Eingabe = True
                        Else
                            Exit Do
                        End If
                    End If
                End If
            Loop
            'PNR / Punkte neu einfügen:

            If Punkt Is Nothing Then
                ' No point exists. When prompts are suppressed or the user declines, the side is
                ' cleared, the cell goes back to "0" and is re-activated, and the hold makes the
                ' next SelectionChanged keep the cursor there.
                If _PNR_Validierung_ohne_ggf_Hinweis OrElse Not Abfrage_Punktdaten_jetzt_eingeben(punktnummer, Abfrage_Punktdaten_Art.Punkt) Then

                    If urspr_Wahl Then
                        _Punkte_Ursprung.Item(Zeile) = Nothing
                        _Lagen_Ursprung.Item(Zeile) = Nothing
                        _Höhen_Ursprung.Item(Zeile) = Nothing
                    Else
                        _Punkte_Ziel.Item(Zeile) = Nothing
                        _Lagen_Ziel.Item(Zeile) = Nothing
                        _Höhen_Ziel.Item(Zeile) = Nothing
                    End If

                    If urspr_Wahl Then
                        Grid_Paßpunkte.Rows(Zeile).Item(1) = "0"
                    Else
                        Grid_Paßpunkte.Rows(Zeile).Item(2) = "0"
                    End If
                    Grid_Paßpunkte.ActivateCell(Zeile, If(urspr_Wahl, 1, 2))
                    _Zelle_beibehalten = True
                    _Zelle_beibehalten_X = spalte
                    _Zelle_beibehalten_Y = Zeile
                    _Validierung_läuft = False
                    Exit Sub

                Else
                    ' A new point is prepared with the number and the status of the side being
                    ' edited. It is expected to carry one position entry at index 0, and the
                    ' height status is set only if a height entry exists.
                    Dim EinzelPunkt As New Punkt
                    EinzelPunkt.Punktnummer = punktnummer
                    EinzelPunkt.Lagen(0).Lagestatus = If(urspr_Wahl, cmbLST_alt.Text, Parameter.LST)
                    If EinzelPunkt.Höhen.Count > 0 Then
                        EinzelPunkt.Höhen(0).Höhenstatus = Parameter.HST
                    End If

                    ' Mode 0 of the edit dialog captures a complete point. On OK the first
                    ' position and height (if any) are taken, the point is published through
                    ' Punkt_Global_aktualisieren, and it is stored for this side.
                    myfrmPunktBearbeitung.ReInit(EinzelPunkt, 0)
                    If myfrmPunktBearbeitung.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        Punkt = myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog()
                        Lage = Punkt.Lagen.Item(0)
                        If Punkt.Höhen.Count > 0 Then
                            Höhe = Punkt.Höhen.Item(0)
                        Else
                            Höhe = Nothing
                        End If

                        Punkt_Global_aktualisieren(Punkt)
                        If urspr_Wahl Then
                            _Punkte_Ursprung.Item(Zeile) = Punkt
                            _Lagen_Ursprung.Item(Zeile) = Lage
                            _Höhen_Ursprung.Item(Zeile) = Höhe
                        Else
                            _Punkte_Ziel.Item(Zeile) = Punkt
                            _Lagen_Ziel.Item(Zeile) = Lage
                            _Höhen_Ziel.Item(Zeile) = Höhe
                        End If
                    Else
                        If urspr_Wahl Then
                            _Punkte_Ursprung.Item(Zeile) = Nothing
                            _Lagen_Ursprung.Item(Zeile) = Nothing
                            _Höhen_Ursprung.Item(Zeile) = Nothing
                        Else
                            _Punkte_Ziel.Item(Zeile) = Nothing
                            _Lagen_Ziel.Item(Zeile) = Nothing
                            _Höhen_Ziel.Item(Zeile) = Nothing
                        End If

                        If urspr_Wahl Then
                            Grid_Paßpunkte.Rows(Zeile).Item(1) = "0"
                        Else
                            Grid_Paßpunkte.Rows(Zeile).Item(2) = "0"
                        End If
                        Grid_Paßpunkte.ActivateCell(Zeile, If(urspr_Wahl, 1, 2))
                        _Zelle_beibehalten = True
                        _Zelle_beibehalten_X = spalte
                        _Zelle_beibehalten_Y = Zeile
                        _Validierung_läuft = False
                        Exit Sub
                    End If
                End If
            ElseIf Lage Is Nothing Then
                ' Declining here also discards the found point for this side, because a row needs
                ' a position to be used.
                If _PNR_Validierung_ohne_ggf_Hinweis OrElse Not Abfrage_Punktdaten_jetzt_eingeben(punktnummer, Abfrage_Punktdaten_Art.Lage, If(urspr_Wahl, cmbLST_alt.Text, Nothing)) Then

                    If urspr_Wahl Then
                        _Punkte_Ursprung.Item(Zeile) = Nothing
                        _Lagen_Ursprung.Item(Zeile) = Nothing
                        _Höhen_Ursprung.Item(Zeile) = Nothing
                    Else
                        _Punkte_Ziel.Item(Zeile) = Nothing
                        _Lagen_Ziel.Item(Zeile) = Nothing
                        _Höhen_Ziel.Item(Zeile) = Nothing
                    End If

                    If urspr_Wahl Then
                        Grid_Paßpunkte.Rows(Zeile).Item(1) = "0"
                    Else
                        Grid_Paßpunkte.Rows(Zeile).Item(2) = "0"
                    End If
                    Grid_Paßpunkte.ActivateCell(Zeile, If(urspr_Wahl, 1, 2))
                    _Zelle_beibehalten = True
                    _Zelle_beibehalten_X = spalte
                    _Zelle_beibehalten_Y = Zeile
                    _Validierung_läuft = False
                    Exit Sub

                Else
                    Dim EinzelPunkt As New Punkt
                    EinzelPunkt.Punktnummer = punktnummer
                    EinzelPunkt.Lagen(0).Lagestatus = If(urspr_Wahl, cmbLST_alt.Text, Parameter.LST)
                    If EinzelPunkt.Höhen.Count > 0 Then
                        EinzelPunkt.Höhen(0).Höhenstatus = Parameter.HST
                    End If

                    ' Mode 1 of the dialog captures only a position. It is appended to the
                    ' existing point, and the height found by the earlier lookup is kept.
                    myfrmPunktBearbeitung.ReInit(EinzelPunkt, 1)
                    If myfrmPunktBearbeitung.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        Dim neu_erfasste_Lage = myfrmPunktBearbeitung.EinzelLage_aus_Dialog()
                        Punkt.Lagen.Add(neu_erfasste_Lage)
                        Lage = neu_erfasste_Lage
                        Punkt_Global_aktualisieren(Punkt)
                        If urspr_Wahl Then
                            _Punkte_Ursprung.Item(Zeile) = Punkt
                            _Lagen_Ursprung.Item(Zeile) = Lage
                            _Höhen_Ursprung.Item(Zeile) = Höhe
                        Else
                            _Punkte_Ziel.Item(Zeile) = Punkt
                            _Lagen_Ziel.Item(Zeile) = Lage
                            _Höhen_Ziel.Item(Zeile) = Höhe
                        End If
                    Else
                        ' Cancel clears the side and holds the cursor on the cell, the same as for
                        ' a missing point.
                        If urspr_Wahl Then
                            _Punkte_Ursprung.Item(Zeile) = Nothing
                            _Lagen_Ursprung.Item(Zeile) = Nothing
                            _Höhen_Ursprung.Item(Zeile) = Nothing
                        Else
                            _Punkte_Ziel.Item(Zeile) = Nothing
                            _Lagen_Ziel.Item(Zeile) = Nothing
                            _Höhen_Ziel.Item(Zeile) = Nothing
                        End If

                        If urspr_Wahl Then
                            Grid_Paßpunkte.Rows(Zeile).Item(1) = "0"
                        Else
                            Grid_Paßpunkte.Rows(Zeile).Item(2) = "0"
                        End If
                        Grid_Paßpunkte.ActivateCell(Zeile, If(urspr_Wahl, 1, 2))
                        _Zelle_beibehalten = True
                        _Zelle_beibehalten_X = spalte
                        _Zelle_beibehalten_Y = Zeile
                        _Validierung_läuft = False
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' Normal end: the side is resolved (or the loop exited), so the guard is released.
        _Validierung_läuft = False
    End Sub

    ''' <summary>
    ''' Switches to the results page and focuses the first result cell. If there are no results, it
    ''' focuses the transformation button instead.
    ''' </summary>
    Private Sub cmdSeiteWechseln_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdSeiteWechseln.Clicked
        DetailView1.Pages(1).Show()
        ' Focus is set only if the page actually became current after Show.
        If DetailView1.Pages(1).IsCurrent Then
            If Grid_Ergebnisse.Rows.Count > 0 Then
                Grid_Ergebnisse.Focus()
                Grid_Ergebnisse.ActivateCell(0, 0)
            Else
                cmdTransformation.SetFocus()
            End If
        End If
    End Sub

    'Zurückwechseln zur Paßpunkteingabe
    Private Sub Paßpunkte_korrigieren()
        ' The dirty flag is cleared after each step because page switching and focus changes can
        ' run handlers (LostFocus sets it True), and page 1 must end up not dirty.
        _Seite1_dirty = False
        DetailView1.Pages(0).Show()
        _Seite1_dirty = False
        Grid_Paßpunkte.Focus()
        _Seite1_dirty = False
    End Sub

    ''' <summary>
    ''' Saves the computed transformation and its control points as a transformation set. It needs
    ''' at least two control points, otherwise it only beeps.
    ''' </summary>
    Private Sub cmdTrafoSpeichern_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdTrafoSpeichern.Clicked
        If _Paßpunkte IsNot Nothing AndAlso _Paßpunkte.AnzPP >= 2 Then
            Dim DateiPfad_Dateiname As String = OpenSave_FileDialog(True, TransformationsSätzePfad, "Transformationssätze|*.trs")
            ' An empty path means the file dialog was cancelled.
            If DateiPfad_Dateiname <> String.Empty Then
                If IO.File.Exists(DateiPfad_Dateiname) Then
                    ' The default button is the second one, so pressing Enter does not overwrite
                    ' an existing set.
                    If Messagebox_mit_Standardbuttons_anzeigen("Vorhandenen Transformationssatz '" & IO.Path.GetFileNameWithoutExtension(DateiPfad_Dateiname) & "' wirklich überschreiben?", MessageBoxButtons.OKCancel, , MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> MsgBoxResult.Ok Then
                        Exit Sub
                    End If
                End If

                Dim trafosatz As New Transformationssatz

                trafosatz.Anzahl_Paßpunkte = _Paßpunkte.AnzPP
                trafosatz.Hoehenverschub = _Paßpunkte.Hoehenver
                ' The scale is rounded to 6 decimals, and the rotation is converted from radians
                ' to degrees before fnr is applied.
                trafosatz.Maßstab = Runden(_Paßpunkte.Mass, 6)
                trafosatz.Verdrehung = fnr(Bogenmaß_zu_Gradmaß(_Paßpunkte.Verdr))
                trafosatz.tp1 = _Paßpunkte.tp1
                trafosatz.tp2 = _Paßpunkte.tp2
                trafosatz.tpa = _Paßpunkte.tpa
                trafosatz.tpo = _Paßpunkte.tpo

                ' One entry per control point, including inactive ones: the ASys values go to the
                ' old fields, the NSys values to the new fields, and the active flag is kept.
                For i = 0 To _Paßpunkte.AnzPP - 1
                    Dim paßsatz As New Transformationssatz.Paßpunkt
                    paßsatz.PNR_alt = _Paßpunkte.ASys(i).pn
                    paßsatz.PNR_neu = _Paßpunkte.NSys(i).pn
                    paßsatz.Aktiv = _Paßpunkte.PPAktiv(i)
                    paßsatz.Y_alt = _Paßpunkte.ASys(i).y
                    paßsatz.X_alt = _Paßpunkte.ASys(i).x
                    paßsatz.Z_alt = _Paßpunkte.ASys(i).z
                    paßsatz.Y_neu = _Paßpunkte.NSys(i).y
                    paßsatz.X_neu = _Paßpunkte.NSys(i).x
                    paßsatz.Z_neu = _Paßpunkte.NSys(i).z
                    trafosatz.Paßpunkte.Add(paßsatz)
                Next i
                ' Only the file name without folder and extension is passed to Speichern.
                trafosatz.Speichern(IO.Path.GetFileNameWithoutExtension(DateiPfad_Dateiname))
                _Transformationssatz_gespeichert = True
            End If
        Else
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' In results-only mode the button closes the form. In polar mode it calculates and closes.
    ''' Otherwise it opens the third page and focuses the single/group choice.
    ''' </summary>
    Private Sub cmdTransformation_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdTransformation.Clicked
        If _Trafo_nur_Ergebnisse_anzeigen Then
            Close()
        Else
            If Not _Polarpunkt_Transformation Then
                DetailView1.Pages(2).Show()
                cmbEinzel_oder_Gruppe.SetFocus()
            Else
                Berechnen()
                Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the point graphic. In polar mode it first stores the transformed station point and
    ''' marks the active control points for display.
    ''' </summary>
    Private Sub cmdGrafik_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdGrafik.Clicked
        Try


            If _Polarpunkt_Transformation Then
                ' These fixed values are passed to Transformiere_Einzelpunkt and afterwards
                ' written as the station's X and Y. The height value is not stored.
                Dim X_ergebnis As Double = 5000
                Dim Y_ergebnis As Double = 1000
                Dim HÖHE_ERGEBNIS As Double = 100
                myfrmTransformation.Transformiere_Einzelpunkt(X_ergebnis, Y_ergebnis, HÖHE_ERGEBNIS)

                Dim p_SP As Punkt = Ermittle_Punkt_zu_PNR(_Polarpunkt_Transformation_Standpunktnummer)
                Dim LageSP As Lage = Nothing
                ' An unknown station is created with no heights and a single position in
                ' Parameter.LST status.
                If p_SP Is Nothing Then 'neuen Standpunkt erfassen!
                    p_SP = New Punkt
                    p_SP.Punktnummer = _Polarpunkt_Transformation_Standpunktnummer.Trim
                    p_SP.Lagen.Clear()
                    p_SP.Höhen.Clear()
                    LageSP = New Lage
                    LageSP.Lagestatus = Parameter.LST
                    LageSP.X = X_ergebnis
                    LageSP.Y = Y_ergebnis
                    p_SP.Lagen.Add(LageSP)
                    Punkt_Global_aktualisieren(p_SP)
                Else
                    Dim LageSpSuche As Lage = Nothing
                    ' For a known station, the first current (not old) position in Parameter.LST
                    ' status is taken out and re-added at the end with the new coordinates. If
                    ' none exists, a new one is added.
                    For i = 0 To p_SP.Lagen.Count - 1
                        If p_SP.Lagen.Item(i).Lagestatus = Parameter.LST AndAlso Not p_SP.Lagen.Item(i).ist_Alt_Lage Then
                            LageSpSuche = p_SP.Lagen.Item(i)
                            p_SP.Lagen.Remove(p_SP.Lagen.Item(i))
                            Exit For
                        End If
                    Next
                    If LageSpSuche IsNot Nothing Then
                        LageSP = LageSpSuche
                    Else
                        LageSP = New Lage
                        LageSP.Lagestatus = Parameter.LST
                    End If
                    LageSP.X = X_ergebnis
                    LageSP.Y = Y_ergebnis
                    p_SP.Lagen.Add(LageSP)
                    Punkt_Global_aktualisieren(p_SP)
                End If

            End If

            ' The picker form is recreated when needed and loaded with all points.
            Form_Dispose_x86(myfrmPunktmatrix)
            If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing)

            myfrmPunktmatrix.ReInit(Punkte)
            If _Polarpunkt_Transformation Then
                myfrmPolarPunktBerechnung.Berechnungszoom_initialisieren(True)
                myfrmPunktmatrix.cmdBerechnungszoom.Checked = True
                ' The list is rebuilt each time from the source-side numbers of the control points
                ' whose active flag is set.
                myfrmPunktmatrix.Sonderfall_TrafoAnzeige_AktivePasspunktnummern.Clear()
                For i1 = 0 To _Paßpunkte.AnzPP - 1
                    If _Paßpunkte.PPAktiv(i1) Then
                        myfrmPunktmatrix.Sonderfall_TrafoAnzeige_AktivePasspunktnummern.Add(_Paßpunkte.ASys(i1).pn)
                    End If
                Next
            End If

            myfrmPunktmatrix.ShowDialog()

        Catch ex As Exception
            ' Any exception while preparing or showing the graphic is reported in an error dialog.
            Fehlerdialog(ex, "Fehler beim Anzeigen der Grafik!")
        End Try
    End Sub



End Class
