''' <summary>
''' Lets the user pick one point from a list of points in a calculation, either by filtering a grid
''' through a point-number search field, by jumping to the first or last point, or by confirming a
''' grid row. The constructor stores the list and fills the grid by calling the same handler that
''' re-filters it whenever the search text changes, so both paths go through
''' PNR_Suche_passende_Punkte. Keyboard handling moves focus around a fixed ring of the search
''' field, grid and four buttons. Enter, F10, double-click and the buttons all end by setting
''' Gewählter_Index and the DialogResult field. Nothing here closes a window; the outcome is only
''' stored in those two members.
''' </summary>
Public Class ctrlPunktnavigation

#Region "Klassendefinitionen"
    ''' <summary>
    ''' One search entry. Index goes into grid column 2 and is returned by OK, on the same scale
    ''' where the first and last buttons use 1 and the list count. Punktcode fills column 1, and
    ''' Fotos_vorhanden becomes "1" or "0" in column 3.
    ''' </summary>
    Public Class PNR_Suche_Daten
        Public PNR As String = ""
        Public Index As Integer
        Public Punktcode As String = ""
        Public Fotos_vorhanden As Boolean = False
    End Class
#End Region

    ''' <summary>
    ''' Only the button handlers set this, to OK or Cancel; nothing in this control reacts to the
    ''' change.
    ''' </summary>
    Public DialogResult As DialogResult = Windows.Forms.DialogResult.None 'WINFORM: Bei Custom Controls ist das 'DialogResult Property nicht vorhanden aus VB-Sicht. Hier wird es einfach deklariert. 


#Region "private Felder"
    Private _Punkte_in_Berechnung As List(Of PNR_Suche_Daten)
    Private _Punktcode_wird_angezeigt As Boolean
    ''' <summary>
    ''' Starts at 1, so reading it before any choice yields the first point's index.
    ''' </summary>
    Private _Gewählter_Index As Integer = 1
    Private _Image_Camera As Image = Nothing
#End Region


#Region "Properties"
    Public ReadOnly Property Gewählter_Index As Integer
        Get
            Return _Gewählter_Index
        End Get
    End Property
#End Region

#Region "Public Methods"
    Public Sub New(ByVal aktueller_Index As Integer, ByVal Maximum As Integer, ByVal Punkte_in_Berechnung As List(Of PNR_Suche_Daten), Optional ByVal Punktcode_anzeigen As Boolean = True)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Größe anpassen, falls Bildschirm im Hochformat ist.
        If Ist_Hochformat_Bildschirm() Then
            Me.Width = 230
            Me.Height = 240
            Me.Label1.Width = 230
            Me.GridPunkte.Width = 230
            Me.Column0.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Header_Data
            Me.Column0.MinimumWidth = 75
            Me.Column1.MinimumWidth = 75
            Me.Column2.MinimumWidth = 45
            Me.GridPunkte.ScrollBars = ScrollBars.Both
            Me.cmdLinksAnfang.Size = New Size(105, 29)
            Me.cmdLinksAnfang.Location = New Point(5, 168)
            Me.cmdLinksAnfang.ImageLocation = New Point(40, -1)
            Me.cmdRechtsEnde.Size = New Size(105, 29)
            Me.cmdRechtsEnde.Location = New Point(120, 168)
            Me.cmdRechtsEnde.ImageLocation = New Point(40, -1)
            Me.cmdOK.Size = New Size(105, 29)
            Me.cmdOK.Location = New Point(5, 205)
            Me.cmdAbbrechen.Size = New Size(105, 29)
            Me.cmdAbbrechen.Location = New Point(120, 205)
        End If

        Skalieren(Me)
        Style_Neupunkt.ForeColor = Globale_Objekte.Farbe_Koordinaten_NEU
        ' Zero width hides the column but keeps its data in the rows, and CustomizeCell still
        ' reads it to mark new points.
        If Not Punktcode_anzeigen Then
            Me.GridPunkte.Columns(1).AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Header
            Me.GridPunkte.Columns(1).MinimumWidth = 0
            Me.GridPunkte.Columns(1).Width = 0
        End If
        ' Column 3 holds the photo flag and is always hidden this way.
        Me.GridPunkte.Columns(3).AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Header
        Me.GridPunkte.Columns(3).MinimumWidth = 0
        Me.GridPunkte.Columns(3).Width = 0
        ' Both fields must be set before the grid is filled on the next line, because the filter
        ' walks the stored list and cell styling depends on the flag.
        _Punktcode_wird_angezeigt = Punktcode_anzeigen
        _Punkte_in_Berechnung = Punkte_in_Berechnung
        ' Calls the change handler directly with an empty event argument, so the first fill uses
        ' the same filter as later typing.
        txtPNR_Suche_Changed(txtPNR_Suche, New Resco.Controls.DetailView.ItemEventArgs)
        If GridPunkte.Rows.Count > 0 Then
            ' The index is 1-based here, e.g. aktueller_Index 5 activates grid row 4.
            Me.GridPunkte.EnsureVisible(aktueller_Index - 1, 0)
            Me.GridPunkte.ActivateCell(aktueller_Index - 1, 0)
        End If
    End Sub

    Public Sub Setze_Fokus()
        Me.GridPunkte.Focus()
        ' Reactivating the selected cell after focusing makes the current row active again.
        If Not Me.GridPunkte.SelectedCell Is Nothing AndAlso Me.GridPunkte.SelectedCell.RowIndex >= 0 Then
            Me.GridPunkte.ActivateCell(Me.GridPunkte.SelectedCell.RowIndex, Me.GridPunkte.SelectedCell.ColumnIndex)
        End If
        Aktiviere_MDI_Hauptfenster_x86()
    End Sub
#End Region

#Region "Custom Events"
    Private Sub GridPunkte_CustomizeCell(ByVal sender As Object, ByVal e As Resco.Controls.SmartGrid.CustomizeCellEventArgs) Handles GridPunkte.CustomizeCell
        ' Styling changes only while point codes are hidden. Then an unselected row whose hidden
        ' column 1 holds "N" gets the new-point colour, and everything else gets the normal style.
        If Not _Punktcode_wird_angezeigt AndAlso Not e.Cell Is Nothing Then
            If e.Cell.RowIndex >= 0 Then
                If Not e.Cell.Selected AndAlso e.Cell.Row.StringData(1) = "N" Then
                    e.Cell.Style = Style_Neupunkt
                Else
                    e.Cell.Style = Style1
                End If
            End If
        End If
    End Sub

    Private Sub SmartGrid1_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridPunkte.GotFocus
        ' A dark selection while focused and a pale one after focus loss show whether keys go to
        ' the grid.
        Me.GridPunkte.SelectionBackColor = System.Drawing.Color.DarkBlue
        Me.GridPunkte.SelectionForeColor = System.Drawing.Color.White
    End Sub

    Private Sub SmartGrid1_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridPunkte.LostFocus
        Me.GridPunkte.SelectionBackColor = System.Drawing.Color.LightSteelBlue
        Me.GridPunkte.SelectionForeColor = System.Drawing.Color.Black
    End Sub

    ''' <summary>
    ''' Not bound with Handles, so it runs only when called. Tab always moves forward in the focus
    ''' ring. Down does so only outside the grid, and inside the grid only on the last row, where it
    ''' jumps to the first button. Otherwise the key is left to the grid.
    ''' </summary>
    Public Sub KeyDown(ByVal sender As Object, ByRef e As KeyEventArgs)
        If e.KeyCode = Keys.Down OrElse (Not e.Shift AndAlso e.KeyCode = Keys.Tab) Then
            If Not Me.GridPunkte.Focused OrElse e.KeyCode = Keys.Tab Then
                nächstes_Control()
                e.Handled = True
            ElseIf Me.GridPunkte.Focused AndAlso Me.GridPunkte.ActiveRowIndex = Me.GridPunkte.Rows.Count - 1 Then
                Me.cmdLinksAnfang.Focus()
                e.Handled = True
            End If
        End If
        ' Mirror of the block above. Up on row 0 of the grid returns to the search field.
        If e.KeyCode = Keys.Up OrElse (e.Shift AndAlso e.KeyCode = Keys.Tab) Then
            If Not Me.GridPunkte.Focused OrElse e.KeyCode = Keys.Tab Then
                vorheriges_Control()
                e.Handled = True
            ElseIf Me.GridPunkte.Focused AndAlso Me.GridPunkte.ActiveRowIndex = 0 Then
                Me.DetailView1.SelectedItem = txtPNR_Suche
                Me.DetailView1.Focus()
                txtPNR_Suche.SetFocus()
                e.Handled = True
            End If
        End If

        ' F10 is compared after Bereinige_Keycode and confirms only while OK is enabled.
        If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If Me.cmdOK.Enabled Then cmdOK_Click(Me.cmdOK, New EventArgs)
            Return
        End If
    End Sub

    ''' <summary>
    ''' Escape cancels at once. Enter confirms from the grid, or from the search field when the
    ''' filtered grid has an active row. Because filtering activates row 0, typing a number and
    ''' pressing Enter picks the first match.
    ''' </summary>
    Public Sub KeyPress(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Escape) Then
            e.Handled = True
            cmdAbbrechen_Click(Nothing, New EventArgs)
        End If

        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            If GridPunkte.Focused OrElse _
               (Me.DetailView1.Focused AndAlso Me.DetailView1.SelectedItem Is Me.txtPNR_Suche AndAlso Me.GridPunkte.ActiveRowIndex >= 0) Then
                e.Handled = True
                cmdOK_Click(Nothing, New EventArgs)
            End If
        End If

        If Me.DetailView1.Focused AndAlso Me.DetailView1.SelectedItem Is Me.txtPNR_Suche Then
            PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, Me.DetailView1.SelectedItem, e.Handled, True, False, False, 1)
        End If
    End Sub

    ''' <summary>
    ''' Forward ring: search field, grid, first, last, OK, cancel, and back to the search field. If
    ''' none of these has focus, nothing moves.
    ''' </summary>
    Private Sub nächstes_Control()
        If Me.DetailView1.Focused AndAlso Me.DetailView1.SelectedItem Is Me.txtPNR_Suche Then
            Me.GridPunkte.Focus()
        ElseIf Me.GridPunkte.Focused Then
            Me.cmdLinksAnfang.Focus()
        ElseIf Me.cmdLinksAnfang.Focused Then
            Me.cmdRechtsEnde.Focus()
        ElseIf Me.cmdRechtsEnde.Focused Then
            Me.cmdOK.Focus()
        ElseIf Me.cmdOK.Focused Then
            Me.cmdAbbrechen.Focus()
        ElseIf Me.cmdAbbrechen.Focused Then
            Me.DetailView1.SelectedItem = txtPNR_Suche
            Me.DetailView1.Focus()
            txtPNR_Suche.SetFocus()
        End If
    End Sub

    ''' <summary>
    ''' Same ring in reverse order.
    ''' </summary>
    Private Sub vorheriges_Control()
        If Me.DetailView1.Focused AndAlso Me.DetailView1.SelectedItem Is Me.txtPNR_Suche Then
            Me.cmdAbbrechen.Focus()
        ElseIf Me.GridPunkte.Focused Then
            Me.DetailView1.SelectedItem = txtPNR_Suche
            Me.DetailView1.Focus()
            txtPNR_Suche.SetFocus()
        ElseIf Me.cmdLinksAnfang.Focused Then
            Me.GridPunkte.Focus()
        ElseIf Me.cmdRechtsEnde.Focused Then
            Me.cmdLinksAnfang.Focus()
        ElseIf Me.cmdOK.Focused Then
            Me.cmdRechtsEnde.Focus()
        ElseIf Me.cmdAbbrechen.Focused Then
            Me.cmdOK.Focus()
        End If
    End Sub

    Private Sub cmdLinksAnfang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLinksAnfang.Click
        ' Picks the first point without looking at the grid or the filter.
        _Gewählter_Index = 1
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdRechtsEnde_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRechtsEnde.Click
        ' Uses the count of the full list, not the filtered grid, so it picks the last point even
        ' while a filter is active.
        _Gewählter_Index = _Punkte_in_Berechnung.Count
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Repeats the check from SelectionChanged, because Enter calls this handler without
        ' testing Enabled. The string in column 2 of the active row is converted implicitly to
        ' Integer.
        If Me.GridPunkte.Rows.Count > 0 AndAlso Not Me.GridPunkte.SelectedCell Is Nothing AndAlso Me.GridPunkte.SelectedCell.RowIndex >= 0 Then
            _Gewählter_Index = Me.GridPunkte.Rows(Me.GridPunkte.ActiveRowIndex).StringData(2)
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            Beep()
        End If
    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub txtPNR_Suche_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_Suche.Changed
        ' DoEvents lets the wait cursor appear before the rebuild runs.
        Cursor_Waitcursor()
        Application.DoEvents()
        Me.GridPunkte.SuspendLayout()
        Me.GridPunkte.BeginInit()
        Me.GridPunkte.Rows.Clear()
        Me.GridPunkte.Enabled = False
        Dim passende_Punkte As List(Of PNR_Suche_Daten) = PNR_Suche_passende_Punkte(txtPNR_Suche.Text)
        For index As Integer = 0 To passende_Punkte.Count - 1
            Dim d As PNR_Suche_Daten = passende_Punkte(index)
            ' Column order is PNR, point code, index, photo flag; cmdOK_Click reads column 2 and
            ' CustomizeCell reads column 1.
            Me.GridPunkte.Rows.Add(New Resco.Controls.SmartGrid.Row(New String() {d.PNR, d.Punktcode, d.Index, If(d.Fotos_vorhanden, "1", "0")}))
        Next

        Me.GridPunkte.EndInit()
        Me.GridPunkte.ResumeLayout()
        Me.GridPunkte.AutoResizeColumns()
        Me.GridPunkte.Enabled = True
        ' Activating the first match is what lets Enter in the search field pick it.
        If Me.GridPunkte.Rows.Count > 0 Then
            Me.GridPunkte.EnsureVisible(0, 0)
            Me.GridPunkte.ActivateCell(0, 0)
        End If
        Me.GridPunkte.Refresh()
        Cursor_Default()
    End Sub
#End Region

    Private Function PNR_Suche_passende_Punkte(ByVal PNR As String) As List(Of PNR_Suche_Daten)
        Dim L As New List(Of PNR_Suche_Daten)
        ' Surrounding spaces are dropped, and an empty search matches every point.
        PNR = PNR.Trim
        For i As Integer = 0 To _Punkte_in_Berechnung.Count - 1
            Dim d As PNR_Suche_Daten = _Punkte_in_Berechnung(i)
            ' Matches by suffix. Searching "12" matches "4512" (ends with 12) and "1012.3" (part
            ' before the first dot, "1012", ends with 12), but not "1203". Searching "." matches
            ' every number that contains a dot.
            If PNR = "" OrElse _
                     d.PNR.EndsWith(PNR) OrElse _
               (d.PNR.Contains(".") AndAlso (PNR = "." OrElse d.PNR.Substring(0, d.PNR.IndexOf(".")).EndsWith(PNR))) Then
                ' Adds the same objects in list order.
                L.Add(_Punkte_in_Berechnung(i))
            End If
        Next
        Return L
    End Function

    Private Sub GridPunkte_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPunkte.SelectionChanged
        ' OK is enabled only while a real row is selected, which also gates F10 and double-click.
        If Me.GridPunkte.Rows.Count > 0 AndAlso Not Me.GridPunkte.SelectedCell Is Nothing AndAlso Me.GridPunkte.SelectedCell.RowIndex >= 0 Then
            cmdOK.Enabled = True
        Else
            cmdOK.Enabled = False
        End If
    End Sub

    Private Sub GridPunkte_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPunkte.DoubleClick
        If cmdOK.Enabled Then
            cmdOK_Click(cmdOK, New EventArgs)
        End If
    End Sub


End Class
