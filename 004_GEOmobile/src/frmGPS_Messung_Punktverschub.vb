''' <summary>
''' Dialog for choosing which GPS-measured points feed a point-shift calculation. On creation it
''' collects the first point number of every GPS capture step with point code index "0". It runs the
''' shift once to get per-point offsets and fills a grid whose column 0 holds the selection as the
''' strings "True"/"False". Each toggle or deselect-all calls Berechnen, which recomputes over the
''' checked rows and updates the header totals and direction image. OK writes the checked point
''' numbers to Funktionen.GPS.Punktverschub_Punktnummernliste, and that same list pre-checks rows
''' the next time the dialog opens.
''' </summary>
Public Class frmGPS_Messung_Punktverschub
    ''' <summary>
    ''' Stays False until every row has been added in Punkte_auflisten, so CustomizeCell only draws
    ''' direction images once the grid has been filled.
    ''' </summary>
    Dim _Punkte_gelistet As Boolean

    Public Sub New()
        InitializeComponent()
        StyleHinweis.AutoTransparent = True
        ' Portrait layout narrows the grid to 240 and places OK at left 5 and Cancel at left 125,
        ' both 110 wide, so Cancel ends at 235 with a 5-pixel margin on each side and a 10-pixel
        ' gap between them.
        If Funktionen.ist_Hochformat_Bildschirm Then
            Grid_Punkte.Width = 240
            Grid_Punkte.Height += 40
            Item1.Height += 45

            StyleText.Font = New Font("Tahoma", 8, FontStyle.Regular)
            StyleText_Zentriert.Font = New Font("Tahoma", 8, FontStyle.Regular)
            StyleTitel.Font = New Font("Tahoma", 7, FontStyle.Bold)
            PNR.MinimumWidth = 75
            dX.MinimumWidth = 35
            dY.MinimumWidth = 35
            Richtung.MinimumWidth = 45
            HeaderdX.ItemWidth = 80
            HeaderdY.ItemWidth = 80
            HeaderRichtung.ItemWidth = 80
            picRichtung.XY_Position_auf_Detailview = New Rectangle(192, 229, 16, 16)

            cmdAlleAbwählen.Top += 45
            cmdAlleAbwählen.Left = 5
            cmdAlleAbwählen.Width = 230

            cmdOK.Top += 80
            cmdOK.Left = 5
            cmdOK.Width = 110
            cmdAbbrechen.Top += 80
            cmdAbbrechen.Left = 125
            cmdAbbrechen.Width = 110
        End If

        ' Filling the grid here means Punkte_vorhanden is already meaningful before the form is
        ' shown.
        Punkte_auflisten()
    End Sub

    Public ReadOnly Property Punkte_vorhanden As Boolean
        Get
            Return (Grid_Punkte.Rows.Count > 0)
        End Get
    End Property

    Private Sub frmGPS_Messung_Punktverschub_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Funktionen.Skalieren(Me, 0, 0)
        Funktionen.Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
        KeyPreview = True
    End Sub

    Private Sub frmGPS_Messung_Punktverschub_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' A key that the keyboard mapping treats as TAB, but is not the real Tab key, is re-sent
        ' as Tab, with "+" added while Shift is held so Shift-Tab still moves backwards.
        If e.KeyCode <> Windows.Forms.Keys.Tab AndAlso Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys(IIf(e.Shift, "+", "") & "{TAB}")
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F6 Then
            e.Handled = True
            Funktionen.Zeige_TelemetrieTachymeter_Menü(Me, False, False)
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If cmdOK.Enabled Then cmdOK_Click(cmdOK, New System.EventArgs)
        Else
            ' Forward focus cycle: grid rows top to bottom, then deselect-all, OK, Cancel, and
            ' back to the first grid row.
            If e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then        'Pfeil-hinunter oder TAB
                If cmdAlleAbwählen.Focused Then
                    cmdOK.Focus()
                ElseIf cmdOK.Focused Then
                    cmdAbbrechen.Focus()
                ElseIf cmdAbbrechen.Focused Then
                    Grid_Punkte.Focus()
                    Grid_Punkte.ActivateCell(0, 0)
                ElseIf Grid_Punkte.Focused Then
                    If Grid_Punkte.ActiveRowIndex < Grid_Punkte.Rows.Count - 1 Then
                        Grid_Punkte.ActivateCell(Grid_Punkte.ActiveRowIndex + 1, Grid_Punkte.ActiveColumnIndex)
                    Else
                        cmdAlleAbwählen.Focus()
                    End If
                Else
                    Grid_Punkte.Focus()
                    Grid_Punkte.ActivateCell(0, 0)
                End If
                e.Handled = True
            End If

            If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then          'Pfeil-hinauf oder SHIFT-TAB
                If cmdAlleAbwählen.Focused Then
                    Grid_Punkte.Focus()
                    ' Focus() fires Grid_Punkte_GotFocus, which activates cell (0,0); the
                    ' ActivateCell after it overrides that and lands on the last row instead.
                    Grid_Punkte.ActivateCell(Grid_Punkte.Rows.Count - 1, 0)
                ElseIf cmdOK.Focused Then
                    cmdAlleAbwählen.Focus()
                ElseIf cmdAbbrechen.Focused Then
                    cmdOK.Focus()
                ElseIf Grid_Punkte.Focused Then
                    If Grid_Punkte.ActiveRowIndex > 0 Then
                        Grid_Punkte.ActivateCell(Grid_Punkte.ActiveRowIndex - 1, Grid_Punkte.ActiveColumnIndex)
                    Else
                        cmdAbbrechen.Focus()
                    End If
                Else
                    Grid_Punkte.Focus()
                    Grid_Punkte.ActivateCell(0, 0)
                End If
                e.Handled = True
            End If

            If e.KeyCode = Keys.End Then
                ' Leaves End to the input field when one is selected in the detail view, so it can
                ' still move the caret there.
                If Funktionen.DetailView_Eingabefeld_selektiert(DetailView_MideVo1) Then Exit Sub
                cmdOK.Focus()
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub frmGPS_Messung_Referenzhöhen_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(27) Then         'Escape
            e.Handled = True
            cmdAbbrechen_Click(cmdAbbrechen, New System.EventArgs)
        End If

        ' Space toggles the active row's checkbox, the same way a click does.
        If e.KeyChar = Chr(32) Then '-Leertaste abfangen
            If Grid_Punkte.Focused Then
                If Grid_Punkte.ActiveRowIndex >= 0 Then
                    e.Handled = True
                    ' The handler ignores its arguments and works only on ActiveRowIndex, so
                    ' passing Nothing is enough here.
                    Grid_Punkte_CheckBoxEdit(Nothing, Nothing)
                    Grid_Punkte.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Stored before closing; Punkte_auflisten reads this list to pre-check rows the next time
        ' the dialog is built.
        Funktionen.GPS.Punktverschub_Punktnummernliste = PNR_Auswahl()
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdAlleAbwählen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAlleAbwählen.Click
        For i As Integer = 0 To Grid_Punkte.Rows.Count - 1
            Grid_Punkte.Rows(i)(0) = "False"
        Next i
        Grid_Punkte.Refresh()
        Berechnen()
    End Sub

    Private Sub Grid_Punkte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Punkte.Click
        ' Clicks in column 0 are left to the grid's own CheckBoxEdit event; clicks in any other
        ' column toggle through the same handler.
        If Grid_Punkte.ActiveRowIndex >= 0 AndAlso Grid_Punkte.ActiveColumnIndex <> 0 Then
            Grid_Punkte_CheckBoxEdit(Nothing, Nothing)
            Grid_Punkte.Refresh()
        End If
    End Sub

    Private Sub Grid_Punkte_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Punkte.GotFocus
        Grid_Punkte.SelectionBackColor = Drawing.Color.DarkBlue
        Grid_Punkte.SelectionForeColor = Drawing.Color.White
        Grid_Punkte.ActivateCell(0, 0)
    End Sub

    Private Sub Grid_Punkte_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Punkte.LostFocus
        Grid_Punkte.SelectionBackColor = Drawing.Color.LightSteelBlue
        Grid_Punkte.SelectionForeColor = Drawing.Color.Black
        ' (-1,-1) clears the active cell, so no row stays marked while another control has focus.
        Grid_Punkte.ActivateCell(-1, -1)
    End Sub

    Private Sub Grid_Punkte_CheckBoxEdit(ByVal sender As Object, ByVal e As Resco.Controls.SmartGrid.CheckBoxEditEventArgs) Handles Grid_Punkte.CheckBoxEdit
        Dim Aktiv As Boolean = (Grid_Punkte.Rows(Grid_Punkte.ActiveRowIndex)(0) = "True")
        ' Flips the stored string: a row holding "True" becomes "False"; any other value becomes
        ' "True".
        Grid_Punkte.Rows(Grid_Punkte.ActiveRowIndex)(0) = IIf(Aktiv, "False", "True")
        Berechnen()
    End Sub

    Private Sub DetailView_MideVo1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailView_MideVo1.GotFocus
        ' The detail view never keeps focus; it passes it straight to the grid's first cell.
        Grid_Punkte.Focus()
        Grid_Punkte.ActivateCell(0, 0)
    End Sub

    Private Sub Punkte_auflisten()
        Funktionen.Cursor_Waitcursor()
        Grid_Punkte.BeginInit()
        Grid_Punkte.SuspendLayout()
        Grid_Punkte.Rows.Clear()
        Dim Punktnummernliste As String
        Dim Liste_Punktnummern As New List(Of String)
        ' Empty filter string; only calculations of type GPS_erfassen are used below.
        Dim Berechnungen_Liste As List(Of Berechnung) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen("")
        For Each Berechnung As Berechnung In Berechnungen_Liste
            If Berechnung.Typ = Berechnung.Typdefinitionen.GPS_erfassen Then
                For Each Berechnungsschritt As Berechnungsschritt In Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung.ID)
                    If Berechnungsschritt.Typ = Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen Then
                        If Berechnungsschritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index) = "0" Then
                            Dim ErstePNR As String = Berechnungsschritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                            ' Deduplicates, so a point captured in several steps or calculations
                            ' appears in the grid only once.
                            If Not Liste_Punktnummern.Contains(ErstePNR) Then
                                Liste_Punktnummern.Add(ErstePNR)
                            End If
                        End If
                    End If
                Next
            End If
        Next
        Punktnummernliste = Global.NorbeTia.Basis.Funktionen.Generic_List_zu_String(Liste_Punktnummern, ", ")

        Dim dY, dX, Richtung As Double
        Dim Einzelergebnisse As List(Of Funktionen.GPS.Punktverschub_Einzelergebnis) = Nothing
        ' Runs the shift over every candidate point, whether checked or not, only to get per-point
        ' offsets for the rows; the totals computed here are not shown.
        Funktionen.GPS.Punktverschub(Punktnummernliste, dY, dX, Richtung, Nothing, Einzelergebnisse)

        ' The previous selection is split on ","; a row is pre-checked only if its point number
        ' matches an entry of that list exactly.
        Dim Liste_Ausgewählte_Punktnummern As List(Of String) = Global.NorbeTia.Basis.Funktionen.String_zu_Generic_List(Funktionen.GPS.Punktverschub_Punktnummernliste, ",")
        For IndexStruktur As Integer = 0 To Einzelergebnisse.Count - 1
            Dim Struktur As Funktionen.GPS.Punktverschub_Einzelergebnis = Einzelergebnisse(IndexStruktur)
            Dim Zeile As New Resco.Controls.SmartGrid.Row(5)
            Zeile(0) = IIf(Liste_Ausgewählte_Punktnummern.Contains(Struktur.PNR), "True", "False")
            Zeile(1) = Struktur.PNR
            Zeile(2) = Struktur.dY.ToString("0.000")
            Zeile(3) = Struktur.dX.ToString("0.000")
            ' CInt rounds to the nearest integer, with halves going to the even number, e.g. 44.5
            ' gives 44 and 45.5 gives 46; CustomizeCell turns this value into the arrow image.
            Zeile(4) = CInt(Struktur.Richtung)
            Grid_Punkte.Rows.Add(Zeile)
        Next
        _Punkte_gelistet = True

        Grid_Punkte.EndInit()
        Grid_Punkte.ResumeLayout()

        HeaderdY.Text = "-"
        HeaderdX.Text = "-"
        HeaderRichtung.Text = "-"
        picRichtung.Visible = False
        ' With nothing pre-checked the headers keep the "-" placeholders set above, and no
        ' calculation is run.
        If Liste_Ausgewählte_Punktnummern.Count > 0 Then Berechnen()

        Funktionen.Cursor_Default()
    End Sub

    Private Function PNR_Auswahl() As String
        Dim Liste_ausgewählte_Punktnummern As New List(Of String)
        For Index As Integer = 0 To Grid_Punkte.Rows.Count - 1
            If Grid_Punkte.Rows(Index)(0) = "True" Then
                Liste_ausgewählte_Punktnummern.Add(Grid_Punkte.Rows(Index)(1))
            End If
        Next
        ' Joined with ", ", the same separator used for the candidate list, in grid row order.
        Return Global.NorbeTia.Basis.Funktionen.Generic_List_zu_String(Liste_ausgewählte_Punktnummern, ", ")
    End Function

    Private Sub Berechnen()
        Dim dY, dX, Richtung, Diagonale As Double
        Dim Einzelergebnisse As List(Of Funktionen.GPS.Punktverschub_Einzelergebnis) = Nothing
        ' Recomputes over only the checked points, and Einzelergebnisse decides below whether
        ' totals are shown.
        Funktionen.GPS.Punktverschub(PNR_Auswahl(), dX, dY, Diagonale, Richtung, Einzelergebnisse)

        If Einzelergebnisse.Count > 0 Then
            HeaderdY.Text = dY.ToString("0.000")
            HeaderdX.Text = dX.ToString("0.000")
            ' The direction is shown as the arrow image rather than as text, so its header text is
            ' cleared.
            HeaderRichtung.Text = String.Empty
            picRichtung.Image = Funktionen.GPS.Punktverschub_Image_zu_Richtung(Richtung, 64)
            picRichtung.Visible = True
        Else
            HeaderdY.Text = "-"
            HeaderdX.Text = "-"
            HeaderRichtung.Text = "-"
            picRichtung.Visible = False
        End If
    End Sub

    Private Sub Grid_Punkte_CustomizeCell(ByVal sender As Object, ByVal e As Resco.Controls.SmartGrid.CustomizeCellEventArgs) Handles Grid_Punkte.CustomizeCell
        If _Punkte_gelistet Then
            If e.Cell.ColumnIndex = 4 AndAlso Not e.Cell.Header Then
                ' The cell's stored integer direction is drawn as an image sized to the cell
                ' height; header cells and the other columns keep their plain text.
                e.Cell.Image = Funktionen.GPS.Punktverschub_Image_zu_Richtung(e.Cell.Data, e.Cell.Height)
            End If
        End If
    End Sub
End Class
