' Lets the user pick which GPS measurements of one point number go into a mean, and shows the mean
' with each measurement's deviation from it. A caller passes the full GPS list and the indices
' belonging to this point to Initialisiere_Werte, which fills the grid and computes the mean.
' Every time a row is toggled, Berechne_Mittel recomputes the mean, the per-measurement
' differences and the largest pairwise spread, then Aktualisieren writes them to the grid, the
' mean fields, the warnings and the deltas to an already stored point. Grid row i always stands
' for GPS list entry _Punkt_Indizes(i), and the row's column 1 text ("True"/"False") is the only
' record of whether that measurement is selected. After the dialog closes, the caller reads
' GPS_Punkte_nach_Mittelungsdialog and the Mittel_ properties.
#Region "Imports"
Imports NorbeTia.Basis
#End Region ' Imports

Public Class frmGPS_Messung_Mittelung

#Region "Declarations"
    ''' <summary>
    ''' Full GPS list handed in by the caller; entries outside _Punkt_Indizes are never read for the
    ''' mean and never modified.
    ''' </summary>
    Private _GPS_Punkte As List(Of GPS_Punkt)
    ''' <summary>
    ''' Positions in _GPS_Punkte of the measurements shown in the dialog; entry i belongs to grid
    ''' row i. The difference and numbering logic below lines up with the grid only when these
    ''' indices are in ascending order.
    ''' </summary>
    Private _Punkt_Indizes As List(Of Integer)
    ''' <summary>
    ''' One entry per selected measurement, in ascending GPS list index order; Aktualisieren
    ''' consumes them sequentially while walking the grid rows.
    ''' </summary>
    Private _Mittelungsdifferenzen As New List(Of Differenzen)
    Private _Mittel_Y As Double
    Private _Mittel_X As Double
    Private _Mittel_Z As Double
    ''' <summary>
    ''' Set by Escape so that the shared OK path ends the dialog with Cancel instead of OK.
    ''' </summary>
    Private _Escape_gedrückt As Boolean = False
    ''' <summary>
    ''' Remembers that a wait cursor was showing when the form loaded, so Closing can show it again.
    ''' </summary>
    Private _WaitCursor As Boolean = False

    ''' <summary>
    ''' Stored point with the same point number, plus its default position and height, used for the
    ''' delta fields; all stay Nothing when no such point or values exist.
    ''' </summary>
    Private _ALT_Punkt As Punkt = Nothing
    Private _ALT_Lage As Lage = Nothing
    Private _ALT_Höhe As Höhe = Nothing

    ''' <summary>
    ''' Text for the largest pairwise horizontal spread, empty when fewer than two measurements are
    ''' selected; its emptiness also controls the visibility of itmGrößteAbweichung.
    ''' </summary>
    Private _Text_größte_Abweichung As String = ""

#End Region ' Declarations

#Region "Properties"
    ''' <summary>
    ''' Writes the dialog's choice back into the shared list: selected measurements get code
    ''' Neubestimmung, deselected ones of this point get Ignorieren, and all other entries are left
    ''' alone. The same list object passed to Initialisiere_Werte is returned, so the caller's list
    ''' is changed too.
    ''' </summary>
    Public ReadOnly Property GPS_Punkte_nach_Mittelungsdialog() As List(Of GPS_Punkt)
        Get
            ' Read once before the loop, because the selection comes from the grid texts and does
            ' not change while the codes are written.
            Dim Gewählt As List(Of Integer) = Gewählte_Indizes()

            For Index As Integer = 0 To _GPS_Punkte.Count - 1
                If _Punkt_Indizes.Contains(Index) Then
                    If Gewählt.Contains(Index) Then
                        _GPS_Punkte(Index).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    Else ' den Punkt ignorieren
                        _GPS_Punkte(Index).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    End If ' Gewählt.Contains(Index)
                End If ' _Punkt_Indizes.Contains(Index)
            Next ' Index

            Return _GPS_Punkte
        End Get
    End Property

    Public ReadOnly Property Mittel_Y() As Double
        Get
            Return _Mittel_Y
        End Get
    End Property

    Public ReadOnly Property Mittel_X() As Double
        Get
            Return _Mittel_X
        End Get
    End Property

    Public ReadOnly Property Mittel_Z() As Double
        Get
            Return _Mittel_Z
        End Get
    End Property
#End Region ' Properties

#Region "Form-Events"
    ''' <summary>
    ''' Brings back the wait cursor that Load removed, so the caller continues in the state it
    ''' opened the dialog in.
    ''' </summary>
    Private Sub frmGPS_Messung_Mittelung_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If _WaitCursor Then Cursor_Waitcursor()
    End Sub

    Private Sub frmGPS_Messung_Mittelung_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' A hardware key mapped to Tab (but not the real Tab key) is turned into a real Tab or
        ' Shift+Tab keystroke so focus moves as it would with a keyboard.
        If Not e.KeyCode = Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            ' Tab-Taste => Next-Control/PREV-Control
            e.Handled = True
            Funktionen.SendKeys((IIf(e.Shift, "+", "") & "{TAB}"))
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
            e.Handled = True
            Zeige_TelemetrieTachymeter_Menü(Me, False, False)  ' Telemetrie-Tachymeter-Menü aufrufen / Zweitbedienstation
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            ' F10 acts as the OK button, but only while that button is enabled.
            If cmdOK.Enabled Then
                cmdOK_Click(cmdOK, New System.EventArgs)
            End If ' cmdOK.Enabled
        Else
            ' AndAlso binds tighter than OrElse, so this matches Down with or without Shift, or
            ' Tab without Shift. Focus cycles OK button -> first row -> following rows -> OK
            ' button, keeping the active column when moving between rows.
            If e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Tab AndAlso Not e.Shift Then

                If cmdOK.Focused Then
                    Grid_Punkte.Focus()
                    Grid_Punkte.ActivateCell(0, 0)
                ElseIf Grid_Punkte.Focused Then
                    If Grid_Punkte.ActiveRowIndex < Grid_Punkte.Rows.Count - 1 Then
                        Grid_Punkte.ActivateCell(Grid_Punkte.ActiveRowIndex + 1, Grid_Punkte.ActiveColumnIndex)
                    Else
                        cmdOK.Focus()
                    End If ' Grid_Punkte.ActiveRowIndex < Grid_Punkte.Rows.Count - 1
                End If ' cmdOK.Focused

                e.Handled = True
            End If

            ' Mirror of the block above for Up or Shift+Tab: from the OK button to the last row,
            ' up through the rows, and from the first row back to the OK button.
            If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Tab AndAlso e.Shift Then
                If cmdOK.Focused Then
                    Grid_Punkte.Focus()
                    Grid_Punkte.ActivateCell(Grid_Punkte.Rows.Count - 1, 0)
                ElseIf Grid_Punkte.Focused Then
                    If Grid_Punkte.ActiveRowIndex > 0 Then
                        Grid_Punkte.ActivateCell(Grid_Punkte.ActiveRowIndex - 1, Grid_Punkte.ActiveColumnIndex)
                    Else
                        cmdOK.Focus()
                    End If ' Grid_Punkte.ActiveRowIndex > 0
                End If ' cmdOK.Focused

                e.Handled = True
            End If

            ' End jumps to the OK button on the first page, unless an input field in the detail
            ' view is selected, in which case the key is left to that field unhandled.
            If e.KeyCode = Keys.End Then
                If DetailView_Eingabefeld_selektiert(DetailView1) Then Exit Sub
                Select Case DetailView1.CurrentPageIndex
                    Case 0
                        cmdOK.Focus()
                End Select
                e.Handled = True
            End If

            ' F1 opens the help text for this dialog.
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
                e.Handled = True
                RTF_anzeigen("GPS_Mittelung.rtf", Me, Nothing)
            End If
        End If
    End Sub

    Private Sub frmGPS_Messung_Mittelung_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Escape runs the same check as OK: with nothing selected the message appears, the flag is
        ' reset and the dialog stays open; otherwise it closes with Cancel.
        If e.KeyChar = Chr(Keys.Escape) Then
            e.Handled = True
            _Escape_gedrückt = True
            cmdOK_Click(cmdOK, New System.EventArgs)
        ElseIf e.KeyChar = " " AndAlso Grid_Punkte.Focused AndAlso Grid_Punkte.ActiveRowIndex >= 0 Then
            e.Handled = True
            Grid_Punkte_CheckBoxEdit(Nothing, Nothing)
            Grid_Punkte.Refresh()
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Keeps the column minimum widths as set by the designer and the constructor, so
    ''' Koordinaten_anzeigen can restore them when switching back to the difference view.
    ''' </summary>
    Private Sub frmGPS_Messung_Mittelung_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Skalieren(Me, 0, 0)
        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

        dY_MinimumWidth = dY.MinimumWidth
        dX_MinimumWidth = dX.MinimumWidth
        dZ_MinimumWidth = dZ.MinimumWidth
        Messung_MinimumWidth = Messung.MinimumWidth

        ' A wait cursor left over from the caller is removed while the dialog is in use and
        ' brought back in Closing.
        If System.Windows.Forms.Cursor.Current Is Cursors.WaitCursor Then
            _WaitCursor = True
            Cursor_Default()
        Else
            _WaitCursor = False
        End If

        _Escape_gedrückt = False

        'alle Key-Press-Events verarbeiten
        Me.KeyPreview = True

        cmdOK.Focus()

    End Sub
#End Region ' Form-Events

#Region "Funktionen"
    ''' <summary>
    ''' Must be called before the dialog is shown, since the grid rows and the mean are built here
    ''' and the properties rely on both lists. With an empty list, no title or stored point is
    ''' loaded, and the delta fields later show "-".
    ''' </summary>
    Public Sub Initialisiere_Werte(ByVal GPS_Punkte As List(Of GPS_Punkt), ByVal Punkt_Indizes As List(Of Integer))
        _GPS_Punkte = GPS_Punkte
        _Punkt_Indizes = Punkt_Indizes

        If GPS_Punkte.Count > 0 AndAlso _Punkt_Indizes.Count > 0 Then
            itmPNR.Text = "gemittelte Koordinaten zu Punkt " & _GPS_Punkte(_Punkt_Indizes(0)).PNR & ":"
            HeaderTitel.Label = "Mittelung zu PNR " & _GPS_Punkte(_Punkt_Indizes(0)).PNR

            ' vorhandenen Punkt mit selber PNR laden
            _ALT_Punkt = Ermittle_Punkt_zu_PNR(_GPS_Punkte(_Punkt_Indizes(0)).PNR, -1)
            ' Fills _ALT_Lage and _ALT_Höhe for the stored point; the first index's point number
            ' is taken as the number for all of them.
            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(_ALT_Punkt, _ALT_Lage, _ALT_Höhe, "", "", False, True, True)
        End If

        ' The grid has to exist before Berechne_Mittel, because the selection is read from the
        ' rows' column 1 texts.
        Liste_aufbauen()
        Berechne_Mittel()

    End Sub

    ''' <summary>
    ''' Rebuilds one row per entry of _Punkt_Indizes. Columns: 0 hint mark, 1 selection flag, 2-4
    ''' differences to the mean, 5 measurement number and time, 6-8 coordinates; the "-"
    ''' placeholders are replaced by Aktualisieren.
    ''' </summary>
    Public Sub Liste_aufbauen()
        Grid_Punkte.BeginInit()
        Grid_Punkte.SuspendLayout()
        Grid_Punkte.Rows.Clear()

        For Index As Integer = 0 To _Punkt_Indizes.Count - 1
            Dim r As New Resco.Controls.SmartGrid.Row(9)
            r(0) = ""   ' Warnhinweis etc.
            ' Measurements already marked Ignorieren start deselected, so reopening the dialog
            ' restores an earlier choice.
            r(1) = IIf(_GPS_Punkte(_Punkt_Indizes(Index)).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Ignorieren, "False", "True") ' aktiv
            r(2) = "-"  ' dY
            r(3) = "-"  ' dX
            r(4) = "-"  ' dZ
            ' Measurement numbers are 1-based row positions, e.g. the third row reads "3 (14:05
            ' Uhr)"; Berechne_größte_Abweichung refers to rows by these numbers.
            r(5) = Index + 1 & " (" & _GPS_Punkte(_Punkt_Indizes(Index)).Datum.ToString("HH:mm") & " Uhr)"  ' Messung
            r(6) = "-"  ' GPS_Y
            r(7) = "-"  ' GPS_X
            r(8) = "-"  ' GPS_Z
            Grid_Punkte.Rows.Add(r)
        Next ' Index

        Grid_Punkte.EndInit()
        Grid_Punkte.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Shared exit path for the button, F10 and Escape. At least one measurement must stay
    ''' selected; otherwise the dialog remains open and no DialogResult is set.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If Gewählte_Indizes().Count < 1 Then
            Messagebox_mit_Standardbuttons_anzeigen("Bitte wählen Sie mindestens eine Messung für die Mittelung aus!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            _Escape_gedrückt = False
            Exit Sub
        End If ' Gewählte_Indizes.Count < 1

        If Not _Escape_gedrückt Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Translates checked grid rows into GPS list indices: row i checked adds _Punkt_Indizes(i).
    ''' Result order follows the grid rows.
    ''' </summary>
    Private Function Gewählte_Indizes() As List(Of Integer)
        Dim Rückgabe As New List(Of Integer)
        For Index As Integer = 0 To _Punkt_Indizes.Count - 1
            If Me.Grid_Punkte.Rows(Index).Item(1) = "True" Then ' Punkt ist aktiv
                Rückgabe.Add(_Punkt_Indizes(Index))
            End If
        Next ' Index
        Return Rückgabe
    End Function

    ''' <summary>
    ''' Arithmetic mean of the selected measurements, e.g. Y values 100.010, 100.020 and 100.030
    ''' give 100.020 and differences -0.010, 0.000 and 0.010. With nothing selected the mean stays 0
    ''' and no differences are created.
    ''' </summary>
    Private Sub Berechne_Mittel()
        _Mittelungsdifferenzen.Clear()
        _Mittel_Y = 0.0 : _Mittel_X = 0.0 : _Mittel_Z = 0.0

        Dim Gewählt As List(Of Integer) = Gewählte_Indizes()
        Dim Index As Integer
        Dim Differenzen As Differenzen
        If Gewählt.Count > 0 Then
            For Index = 0 To _GPS_Punkte.Count - 1
                If Gewählt.Contains(Index) Then
                    _Mittel_Y += _GPS_Punkte(Index).Y_Koordinate
                    _Mittel_X += _GPS_Punkte(Index).X_Koordinate
                    _Mittel_Z += _GPS_Punkte(Index).Z_Koordinate
                End If ' Gewählt.Contains(Index)
            Next ' Index

            ' Each mean and each difference below is passed through Funktionen.fns before it is
            ' stored.
            _Mittel_Y /= Gewählt.Count : _Mittel_Y = Global.NorbeTia.Basis.Funktionen.fns(_Mittel_Y)
            _Mittel_X /= Gewählt.Count : _Mittel_X = Global.NorbeTia.Basis.Funktionen.fns(_Mittel_X)
            _Mittel_Z /= Gewählt.Count : _Mittel_Z = Global.NorbeTia.Basis.Funktionen.fns(_Mittel_Z)
        End If ' Gewählt.Count > 0


        ' Differences are added in ascending GPS list index order, which is the order in which
        ' Aktualisieren reads them back.
        For Index = 0 To _GPS_Punkte.Count - 1
            If Gewählt.Contains(Index) Then
                Differenzen = New Differenzen
                Differenzen.dY = Global.NorbeTia.Basis.Funktionen.fns(_GPS_Punkte(Index).Y_Koordinate - _Mittel_Y)
                Differenzen.dX = Global.NorbeTia.Basis.Funktionen.fns(_GPS_Punkte(Index).X_Koordinate - _Mittel_X)
                Differenzen.dZ = Global.NorbeTia.Basis.Funktionen.fns(_GPS_Punkte(Index).Z_Koordinate - _Mittel_Z)
                _Mittelungsdifferenzen.Add(Differenzen)
            End If ' Gewählt.Contains(Index)
        Next ' Index

        ' The spread must be computed before Aktualisieren, which copies _Text_größte_Abweichung
        ' into the display.
        Berechne_größte_Abweichung()

        Aktualisieren()
    End Sub

    ''' <summary>
    ''' Finds the largest horizontal distance between any two selected measurements, shows it with
    ''' the pair's measurement numbers, colours the hint column by a threshold and marks both rows
    ''' with "!". Errors are reported in a dialog, and the label is then hidden because the text
    ''' stays empty.
    ''' </summary>
    Private Sub Berechne_größte_Abweichung()
        _Text_größte_Abweichung = ""
        Dim Abweichungen_Sortiert As New List(Of Abweichung)

        ' Hinweis-Spalte leeren
        For Index As Integer = 0 To Grid_Punkte.Rows.Count - 1
            ' Clears all earlier "!" marks first, so only the current largest pair is marked.
            Dim r As Resco.Controls.SmartGrid.Row = Grid_Punkte.Rows(Index)
            r(0) = ""   ' Warnhinweis etc.
        Next ' Index


        ' Abweichungen ermitteln
        Try
            ' Indizes der gewählten Messungen ermitteln
            Dim Gewählt_Indizes As List(Of Integer) = Gewählte_Indizes()

            If Gewählt_Indizes.Count > 0 Then
                Dim Messung1_ID As Integer
                Dim Messung2_ID As Integer
                Dim Messung1_X As Double
                Dim Messung1_Y As Double
                Dim Messung2_X As Double
                Dim Messung2_Y As Double
                Dim Strecke As Double
                Dim Azimut As Double

                ' Every ordered pair is compared, so each pair is stored twice (1<->2 and 2<->1);
                ' this does not change the maximum. One selected measurement yields no pair and no
                ' text.
                For Messung1_Index As Integer = 0 To _GPS_Punkte.Count - 1
                    ' Counts positions among this point's measurements so Messung1_ID equals the
                    ' 1-based grid row number, matching the numbers shown in column 5.
                    If _Punkt_Indizes.Contains(Messung1_Index) Then Messung1_ID += 1
                    If Gewählt_Indizes.Contains(Messung1_Index) Then
                        Messung1_X = _GPS_Punkte(Messung1_Index).X_Koordinate
                        Messung1_Y = _GPS_Punkte(Messung1_Index).Y_Koordinate

                        Messung2_ID = 0
                        For Messung2_Index As Integer = 0 To _GPS_Punkte.Count - 1
                            If _Punkt_Indizes.Contains(Messung2_Index) Then Messung2_ID += 1
                            If Messung1_Index <> Messung2_Index AndAlso Gewählt_Indizes.Contains(Messung2_Index) Then
                                Messung2_X = _GPS_Punkte(Messung2_Index).X_Koordinate
                                Messung2_Y = _GPS_Punkte(Messung2_Index).Y_Koordinate

                                ' Only the distance Strecke between the two positions is used; the
                                ' direction result is discarded.
                                Richtungswinkel(Strecke, Azimut, Messung1_Y, Messung1_X, Messung2_Y, Messung2_X, True, Double.MaxValue)

                                Dim A As New Abweichung
                                A.Messung1_Nr = Messung1_ID
                                A.Messung2_Nr = Messung2_ID
                                A.Strecke = Strecke

                                Abweichungen_Sortiert.Add(A)
                            End If ' Messung1_Index <> Messung2_Index AndAlso Gewählt_Indizes.Contains(Messung2_Index)
                        Next ' Messung2_Index

                    End If ' Gewählt_Indizes.Contains(Messung1_Index)
                Next ' Messung1_Index

                If Abweichungen_Sortiert.Count > 0 Then
                    ' Ascending by distance, so the last element is the largest.
                    Abweichungen_Sortiert.Sort(Function(A1 As Abweichung, A2 As Abweichung) A1.Strecke.CompareTo(A2.Strecke))

                    With Abweichungen_Sortiert(Abweichungen_Sortiert.Count - 1)
                        _Text_größte_Abweichung = .Strecke.ToString("0.000")
                        ' The smaller number is written first, e.g. a maximum of 0.045 between
                        ' measurements 3 and 1 gives "0.045 (Messung 1 <-> 3)".
                        _Text_größte_Abweichung = _Text_größte_Abweichung & " (Messung " & IIf(.Messung1_Nr < .Messung2_Nr, .Messung1_Nr, .Messung2_Nr) & " <-> " & IIf(.Messung1_Nr < .Messung2_Nr, .Messung2_Nr, .Messung1_Nr) & ")"

                        ' A largest spread above 0.03 switches the whole hint column to
                        ' StyleHinweis, anything at or below it uses StyleHinweisOK.
                        Dim MinDifferenzHinweis As Double = 0.03
                        Grid_Punkte.Columns(0).AlternatingStyle = IIf(.Strecke > MinDifferenzHinweis, StyleHinweis.Name, StyleHinweisOK.Name)
                        Grid_Punkte.Columns(0).SelectionStyle = IIf(.Strecke > MinDifferenzHinweis, StyleHinweis.Name, StyleHinweisOK.Name)
                        Grid_Punkte.Columns(0).Style = IIf(.Strecke > MinDifferenzHinweis, StyleHinweis.Name, StyleHinweisOK.Name)

                        ' !-Punkt im Grid suchen und " " durch "!" ersetzen
                        For Index As Integer = 0 To Grid_Punkte.Rows.Count - 1
                            ' Measurement numbers are 1-based and rows 0-based, hence the -1.
                            If Index = .Messung1_Nr - 1 OrElse Index = .Messung2_Nr - 1 Then
                                Dim r As Resco.Controls.SmartGrid.Row = Grid_Punkte.Rows(Index)
                                r(0) = "!"   ' Warnhinweis etc.
                            End If ' Index = .Messung1_Nr - 1 OrElse Index = .Messung2_Nr - 1
                        Next ' Index

                    End With ' Abweichungen_Sortiert(Abweichungen_Sortiert.Count - 1)

                End If ' Abweichungen_Sortiert.Count > 0
            End If ' Gewählt_Indizes.Count > 0

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Ermittlung der größten Abweichung!")
        End Try

        itmGrößteAbweichung.Visible = Not _Text_größte_Abweichung = ""
        ' temporäre Listen leeren
        Abweichungen_Sortiert.Clear()
    End Sub

    ''' <summary>
    ''' Writes the current results into the form. The k-th selected grid row receives the k-th entry
    ''' of _Mittelungsdifferenzen, so both must list the selected measurements in the same order.
    ''' </summary>
    Private Sub Aktualisieren()
        ' Indizes der gewählten Messungen ermitteln
        Dim Gewählt_Indizes As List(Of Integer) = Gewählte_Indizes()


        Grid_Punkte.SuspendLayout()
        ' Differenzen zum Mittel im Grid eintragen
        Dim LaufIndexMittelungsdifferenzen As Integer = 0


        For Index As Integer = 0 To _Punkt_Indizes.Count - 1
            With Grid_Punkte.Rows(Index)
                ' Deselected rows go back to "-" so no stale differences remain after unticking.
                If Gewählt_Indizes.Contains(_Punkt_Indizes(Index)) Then
                    .Item(2) = _Mittelungsdifferenzen(LaufIndexMittelungsdifferenzen).dY.ToString("0.000")
                    .Item(3) = _Mittelungsdifferenzen(LaufIndexMittelungsdifferenzen).dX.ToString("0.000")
                    .Item(4) = _Mittelungsdifferenzen(LaufIndexMittelungsdifferenzen).dZ.ToString("0.000")
                    .Item(6) = _GPS_Punkte(_Punkt_Indizes(Index)).Y_Koordinate_GPS.ToString("0.000")
                    .Item(7) = _GPS_Punkte(_Punkt_Indizes(Index)).X_Koordinate_GPS.ToString("0.000")
                    .Item(8) = _GPS_Punkte(_Punkt_Indizes(Index)).Z_Koordinate.ToString("0.000")

                    LaufIndexMittelungsdifferenzen += 1
                Else
                    .Item(2) = "-"
                    .Item(3) = "-"
                    .Item(4) = "-"
                    .Item(6) = "-"
                    .Item(7) = "-"
                    .Item(8) = "-"
                End If ' Gewählt_Indizes.Contains(_Punkt_Indizes(Index))
            End With ' Grid_Punkte.Rows(Index)
        Next ' Index

        If Gewählt_Indizes.Count > 0 Then
            itmMittel_Y.Text = _Mittel_Y.ToString("0.000")
            itmMittel_X.Text = _Mittel_X.ToString("0.000")
            itmMittel_Z.Text = _Mittel_Z.ToString("0.000")
        Else
            itmMittel_Y.Text = "-"
            itmMittel_X.Text = "-"
            itmMittel_Z.Text = "-"
        End If ' Gewählt_Indizes.Count > 0

        Grid_Punkte.ResumeLayout()

        ' The button text tells what OK will do: with two or more measurements a mean is formed,
        ' with one the single measurement is taken over.
        If Gewählt_Indizes.Count > 1 Then
            cmdOK.Text = "Mittel bilden"
        Else
            cmdOK.Text = "Punkt einführen"
        End If ' Gewählt_Indizes.Count > 1

        itmGrößteAbweichung.Text = _Text_größte_Abweichung

        'optionaler Hinweis auf Zeit- bzw. VRS-Unterschreitung
        itmWarnhinweis.Text = String.Empty

        Try
            ' The time and reference station checks only apply to a real mean; they look at the
            ' earliest and latest selected measurement and at the switches stored in the settings
            ' file.
            If Gewählt_Indizes.Count > 1 Then
                Dim Datum_Zeit_Min As DateTime = DateTime.MaxValue
                Dim VRS_Min As String = String.Empty
                Dim Index_Min As Integer = 0
                Dim Datum_Zeit_Max As DateTime = DateTime.MinValue
                Dim VRS_Max As String = String.Empty
                Dim Index_Max As Integer = 0

                For Index As Integer = 0 To _Punkt_Indizes.Count - 1
                    If Gewählt_Indizes.Contains(_Punkt_Indizes(Index)) Then
                        With _GPS_Punkte(_Punkt_Indizes(Index))
                            ' The first selected measurement sets both minimum and maximum; later
                            ' ones with the same time do not replace them because the comparisons
                            ' are strict.
                            If .Datum < Datum_Zeit_Min Then
                                Datum_Zeit_Min = .Datum
                                VRS_Min = .VRS
                                Index_Min = _Punkt_Indizes(Index)
                            End If
                            If .Datum > Datum_Zeit_Max Then
                                Datum_Zeit_Max = .Datum
                                VRS_Max = .VRS
                                Index_Max = _Punkt_Indizes(Index)
                            End If
                        End With
                    End If
                Next

                ' Equal indices mean all selected measurements share one time stamp; then neither
                ' check runs.
                If Not Index_Min = Index_Max Then
                    Dim Warnungen As New List(Of String)

                    If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Mittelung_Zeit_prüfen) = "1" Then
                        Dim time_min As New TimeSpan(Datum_Zeit_Min.Ticks)
                        Dim time_max As New TimeSpan(Datum_Zeit_Max.Ticks)

                        ' Warns when the time span is shorter than the configured minutes, e.g.
                        ' 10:00 to 10:08 with a setting of 10 gives 8 < 10 and
                        ' "Zeitunterschreitung".
                        If time_max.Subtract(time_min).TotalMinutes < CInt(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Mittelung_Zeit_prüfen_Minuten)) Then
                            Warnungen.Add("Zeitunterschreitung")
                        End If
                    End If

                    If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Mittelung_VRS_prüfen) = "1" Then
                        ' Only the earliest and latest measurements' VRS values are compared.
                        If VRS_Min = VRS_Max Then
                            Warnungen.Add("gleiche VRS")
                        End If
                    End If

                    If Warnungen.Count > 0 Then
                        Dim Warnung As String = "ACHTUNG:"

                        ' On portrait screens with both warnings the "ACHTUNG:" prefix is left out
                        ' to save space.
                        If ist_Hochformat_Bildschirm() And Warnungen.Count > 1 Then
                            Warnung = String.Empty
                        End If

                        For W As Integer = 0 To Warnungen.Count - 1
                            ' Builds e.g. "ACHTUNG: Zeitunterschreitung + gleiche VRS!".
                            Warnung &= IIf(W = 0, " ", " + ") & Warnungen(W)
                        Next

                        Warnung &= "!"
                        itmWarnhinweis.Text = Warnung
                    End If
                End If
            End If
        Catch ex As Exception
            ' A failed check, such as an unreadable minutes setting, is only written to the log so
            ' the dialog stays usable; any warning built so far is not shown.
            Fehler_Log_Datei_schreiben(ex, "Fehler bei der optionalen Prüfung der Zeit/VRS!", False)
        End Try

        ' The warning line is hidden whenever no warning text was set.
        itmWarnhinweis.Visible = Not String.IsNullOrEmpty(itmWarnhinweis.Text)

        ' Deltas are stored value minus mean, e.g. stored X 5000.100 and mean 5000.080 show 0.020;
        ' Delta_S is the horizontal distance between the two positions.
        If Gewählt_Indizes.Count > 0 AndAlso Not _ALT_Punkt Is Nothing Then
            ' Differenzen zum aktuellen Punkt
            If Not _ALT_Lage Is Nothing Then
                itmDelta_X.Text = (_ALT_Lage.X - _Mittel_X).ToString("0.000")
                itmDelta_Y.Text = (_ALT_Lage.Y - _Mittel_Y).ToString("0.000")

                Dim Delta_S As Double
                Dim Delta_X = 0.0
                ' Delta_X receives the direction and is not shown; only Delta_S is used.
                Richtungswinkel(Delta_S, Delta_X, _Mittel_Y, _Mittel_X, _ALT_Lage.Y, _ALT_Lage.X, True, Double.MaxValue)
                itmDelta_S.Text = Delta_S.ToString("0.000")
            Else
                itmDelta_X.Text = "-"
                itmDelta_Y.Text = "-"
                itmDelta_S.Text = "-"
            End If ' Not _ALT_Lage Is Nothing

            If Not _ALT_Höhe Is Nothing Then
                ' The height difference uses the stored height's ci value.
                itmDelta_Z.Text = (_ALT_Höhe.ci - _Mittel_Z).ToString("0.000")
            Else
                itmDelta_Z.Text = "-"
            End If ' Not _ALT_Höhe Is Nothing

        Else
            ' es ist kein Punkt verfügbar
            itmDelta_X.Text = "-"
            itmDelta_Y.Text = "-"
            itmDelta_S.Text = "-"
            itmDelta_Z.Text = "-"
        End If ' Gewählt_Indizes.Count > 0

    End Sub

#End Region ' Funktionen

#Region "Subklasse"
    ''' <summary>
    ''' Differences of one selected measurement to the mean, in coordinate units.
    ''' </summary>
    Private Class Differenzen
        Public dY As Double
        Public dX As Double
        Public dZ As Double
    End Class

    ''' <summary>
    ''' One ordered pair of measurements with their 1-based grid numbers and horizontal distance.
    ''' </summary>
    Public Class Abweichung
        Public Messung1_Nr As Integer
        Public Messung2_Nr As Integer
        Public Strecke As Double
    End Class

#End Region ' Subklasse

#Region "Grid"
    ''' <summary>
    ''' Toggles the selection text of the active row and recomputes everything. The event arguments
    ''' are ignored, so the space key and click handlers call it with Nothing.
    ''' </summary>
    Private Sub Grid_Punkte_CheckBoxEdit(ByVal sender As Object, ByVal e As Resco.Controls.SmartGrid.CheckBoxEditEventArgs) Handles Grid_Punkte.CheckBoxEdit
        Dim Aktivierung As Boolean = Grid_Punkte.Rows(Grid_Punkte.ActiveRowIndex).Item(1) = "True"
        Grid_Punkte.Rows(Grid_Punkte.ActiveRowIndex).Item(1) = IIf(Aktivierung, "False", "True")

        Berechne_Mittel()

    End Sub

    Private Sub Grid_Punkte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Punkte.Click
        ' Clicks in any other column toggle the row too, so the whole row acts as a checkbox;
        ' column 1 is left out because its own checkbox edit raises the CheckBoxEdit event.
        If Grid_Punkte.ActiveRowIndex >= 0 AndAlso Not Grid_Punkte.ActiveColumnIndex = 1 Then ' ActiveRowIndex muß 0 oder größer sein 
            Grid_Punkte_CheckBoxEdit(Nothing, Nothing)
            Grid_Punkte.Refresh()
        End If
    End Sub

    Private Sub GridBerechnungsdateien_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Punkte.GotFocus
        Grid_Punkte.SelectionBackColor = Drawing.Color.DarkBlue
        Grid_Punkte.SelectionForeColor = Drawing.Color.White
    End Sub

    Private Sub GridBerechnungsdateien_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Punkte.LostFocus
        Grid_Punkte.SelectionBackColor = Drawing.Color.LightSteelBlue
        Grid_Punkte.SelectionForeColor = Drawing.Color.Black
        ' Deactivating all cells sets ActiveRowIndex below 0, which the click and space handlers
        ' check before toggling.
        Grid_Punkte.ActivateCell(-1, -1)
    End Sub

#End Region ' Grid

#Region "Designeranpassung"
    ''' <summary>
    ''' False means the difference columns are shown, True the coordinate columns.
    ''' </summary>
    Private _Koordinaten_anzeigen As Boolean = False
    Private dY_MinimumWidth As Integer
    Private dX_MinimumWidth As Integer
    Private dZ_MinimumWidth As Integer
    Private Messung_MinimumWidth As Integer

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Portrait screens get a narrower layout: the Z mean moves to a new line, smaller fonts,
        ' fixed column widths and repositioned buttons. These widths are the ones Load later
        ' stores as minimums.
        If ist_Hochformat_Bildschirm() Then
            itmPNR.TextAlign = HorizontalAlignment.Center
            itmMittel_Z.NewLine = True
            itmMittel_X.ItemWidth = 120
            itmMittel_Y.ItemWidth = 120
            itmMittel_Z.ItemWidth = 120

            StyleHinweis.Font = New Drawing.Font("Tahoma", 9, Drawing.FontStyle.Bold)
            StyleText.Font = New Drawing.Font("Tahoma", 8, Drawing.FontStyle.Regular)
            StyleTitel.Font = New Drawing.Font("Tahoma", 8, Drawing.FontStyle.Bold)

            dY.MinimumWidth = 36
            dY.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.HeaderText
            dX.MinimumWidth = 36
            dX.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.HeaderText
            dZ.MinimumWidth = 36
            dZ.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.HeaderText
            Messung.MinimumWidth = 48
            Messung.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.HeaderText

            Grid_Punkte.Top += itmMittel_Z.Height
            Grid_Punkte.Width = 240
            Grid_Punkte.Height += 10
            Grid_Punkte.ScrollBars = Windows.Forms.ScrollBars.Both

            Item5.Height += 20
            itmGrößteAbweichung.Style = Resco.Controls.DetailView.RescoItemStyle.Header
            itmGrößteAbweichung.LabelFont = New Drawing.Font("Tahoma", itmGrößteAbweichung.LabelFont.Size, Drawing.FontStyle.Bold Or Drawing.FontStyle.Underline)
            itmGrößteAbweichung.LabelAlignment = HorizontalAlignment.Center
            itmGrößteAbweichung.TextAlign = HorizontalAlignment.Center
            itmGrößteAbweichung.ItemWidth = -1

            itmAltpunkt.TextAlign = HorizontalAlignment.Center
            itmDelta_S.NewLine = True
            itmDelta_S.ItemWidth = 120
            itmDelta_X.ItemWidth = 120
            itmDelta_Y.ItemWidth = 120
            itmDelta_Z.ItemWidth = 120

            cmdOK.Size = New Size(140, 29)
            cmdOK.Location = New Point(95, 288)
            cmdKoordinaten_oder_Differenzen.Size = New Size(85, 29)
            cmdKoordinaten_oder_Differenzen.Location = New Point(5, 288)

        End If
    End Sub

    ''' <summary>
    ''' Switches the grid between the difference view (dY, dX, dZ and measurement columns) and the
    ''' coordinate view (Y, X, Z) by collapsing the hidden group to width 0 and auto-sizing the
    ''' visible one.
    ''' </summary>
    Private Property Koordinaten_anzeigen() As Boolean
        Get
            Return _Koordinaten_anzeigen
        End Get
        Set(ByVal value As Boolean)
            _Koordinaten_anzeigen = value
            If Not Koordinaten_anzeigen Then
                Aktiv.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.HeaderText

                ' Restores the minimum widths saved in Load; before Load runs they are still 0.
                dY.MinimumWidth = dY_MinimumWidth
                dY.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.HeaderText
                dX.MinimumWidth = dX_MinimumWidth
                dX.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.HeaderText
                dZ.MinimumWidth = dZ_MinimumWidth
                dZ.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.HeaderText
                Messung.MinimumWidth = Messung_MinimumWidth
                If ist_Hochformat_Bildschirm() Then
                    Messung.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.HeaderText
                Else
                    Messung.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Fill
                End If

                Y.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                Y.MinimumWidth = 0
                Y.Width = 0
                X.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                X.MinimumWidth = 0
                X.Width = 0
                Z.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                Z.MinimumWidth = 0
                Z.Width = 0

                Grid_Punkte.AutoResizeColumns()

                ' The button names the view the next click will switch to.
                cmdKoordinaten_oder_Differenzen.Text = "Y / X / Z"
            Else

                ' Width 0 and no auto-size keep the difference columns hidden while the
                ' coordinates are shown.
                dY.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                dY.MinimumWidth = 0
                dY.Width = 0
                dX.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                dX.MinimumWidth = 0
                dX.Width = 0
                dZ.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                dZ.MinimumWidth = 0
                dZ.Width = 0
                Messung.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                Messung.MinimumWidth = 0
                Messung.Width = 0

                Y.MinimumWidth = 60
                Y.AutoSizeColumnMode = IIf(ist_Hochformat_Bildschirm, Resco.Controls.SmartGrid.AutoSizeColumnMode.HeaderText, Resco.Controls.SmartGrid.AutoSizeColumnMode.Fill)
                X.MinimumWidth = 60
                X.AutoSizeColumnMode = IIf(ist_Hochformat_Bildschirm, Resco.Controls.SmartGrid.AutoSizeColumnMode.HeaderText, Resco.Controls.SmartGrid.AutoSizeColumnMode.Fill)
                Z.MinimumWidth = 60
                Z.AutoSizeColumnMode = IIf(ist_Hochformat_Bildschirm, Resco.Controls.SmartGrid.AutoSizeColumnMode.HeaderText, Resco.Controls.SmartGrid.AutoSizeColumnMode.Fill)

                Grid_Punkte.AutoResizeColumns()

                cmdKoordinaten_oder_Differenzen.Text = "ΔY / ΔX / ΔZ"

            End If
        End Set
    End Property

    ''' <summary>
    ''' Each click flips the view; the property setter does the layout work.
    ''' </summary>
    Private Sub cmdKoordinaten_oder_Differenzen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKoordinaten_oder_Differenzen.Click
        Koordinaten_anzeigen = Not Koordinaten_anzeigen
    End Sub


#End Region ' Designeranpassung

End Class
