' A scrollable two-level menu control: each main item holds sub-items, and only the current main
' item's sub-items are listed, one row each, under a title with left and right paging buttons.
' Neuer_Menüpunkt builds the items and redraws. Menü_wechseln moves between main items.
' Zeichne_Hauptmenüpunkt refills the list and resizes the control. Digit keys build a row number
' in _Gedrückt_Abfolge, which Timer1 applies. Enter or a double-click raises Menüpunkt_gewählt,
' and the caller reads the choice through Gewählter_Menüpunkt.
Imports NorbeTia.Schnittstellen
Imports Resco.Controls.AdvancedList
Imports Resco.Controls.CommonControls
Imports Resco.Controls.ScrollBar
Imports Resco.Controls.OutlookControls
Imports MideVo_Controls


Public Class ctrlMenü

    ''' <summary>
    ''' Landscape screens show fewer rows. Once a list is longer than this, Zeichne_Hauptmenüpunkt
    ''' caps the height, so the list has to scroll.
    ''' </summary>
    Public Shared ReadOnly Property maximal_anzuzeigende_Items() As Integer
        Get
            If ist_Hochformat_Bildschirm() = True Then
                Return 16
            Else
                Return 11
            End If
        End Get
    End Property

    ''' <summary>
    ''' List rows are added in the same order as Untermenüpunkte, so the selected row index is also
    ''' the sub-item index. With no selected row, or an index out of range, the exception is logged
    ''' and Nothing is returned.
    ''' </summary>
    Public Function Gewählter_Menüpunkt() As MenüPunkt
        Try
            Return _Hauptmenüpunkte(_Hauptmenüpunkt_Index).Untermenüpunkte(AdvancedList1.SelectedRow.Index)
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "", False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reports focus if either the control itself or its inner list has it.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property Focused() As Boolean
        Get
            If Not MyBase.Focused AndAlso Not AdvancedList1.Focused Then
                Return False
            End If
            Return True
        End Get
    End Property
    Public Event Menüpunkt_gewählt(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Private Sub AdvancedList1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdvancedList1.DoubleClick
        RaiseEvent Menüpunkt_gewählt(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Left and Right page between main items, Up and Down move the selection by one row, and
    ''' digits are collected for the timer-driven row jump.
    ''' </summary>
    Private Sub UiListView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles AdvancedList1.KeyDown
        If e.KeyValue = Keys.Left OrElse e.KeyValue = Keys.Right Then
            e.Handled = True
            ' Left gives 0, which becomes False and pages back. Right gives 1, which becomes True
            ' and pages forward.
            Menü_wechseln(CBool(IIf(e.KeyValue = Keys.Left, 0, 1)))

        ElseIf e.KeyValue = Keys.Up Then
            e.Handled = True
            Tastendruck_in_nächste_Zeile_springen(True)

        ElseIf e.KeyValue = Keys.Down Then
            e.Handled = True
            Tastendruck_in_nächste_Zeile_springen(False)

        ElseIf e.KeyValue = Keys.Enter Then
            e.Handled = True
            RaiseEvent Menüpunkt_gewählt(Nothing, Nothing)

        ElseIf e.KeyValue >= Keys.D0 AndAlso e.KeyValue <= Keys.D9 Then
            ' The key code minus D0 is the digit's value. A digit larger than the row count is
            ' marked handled, so the list itself does not act on it. The digit is still appended
            ' below.
            If e.KeyValue - Keys.D0 > AdvancedList1.DataRows.Count Then
                e.Handled = True
            End If

            If IsNumeric(ChrW(e.KeyValue)) Then
                _Gedrückt_Abfolge &= ChrW(e.KeyValue)
                Timer1.Enabled = True
            End If

            ' Restarting the stopwatch on each digit lets Timer1_Tick measure the pause since the
            ' last key.
            _StopWatch_KeyDown.Reset()
            _StopWatch_KeyDown.Start()
        End If
    End Sub

    ''' <summary>
    ''' Unlike menu paging, row movement stops at the first and last row instead of wrapping.
    ''' </summary>
    Private Sub Tastendruck_in_nächste_Zeile_springen(ByVal Rückwärts As Boolean)
        If AdvancedList1.SelectedRow Is Nothing Then Return
        Dim alte_Zeile As Integer = AdvancedList1.SelectedRow.Index
        Dim neue_Zeile As Integer = alte_Zeile + CInt(IIf(Rückwärts, -1, 1))
        If neue_Zeile < 0 Then Return
        If neue_Zeile > AdvancedList1.DataRows.Count - 1 Then Return
        AdvancedList1.SelectedRow = AdvancedList1.DataRows(neue_Zeile)
    End Sub

    Private Sub cmdBlättern_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBlättern_Rechts.Click
        Menü_wechseln(True)
    End Sub

    Private Sub cmdBlättern_links_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBlättern_links.Click
        Menü_wechseln(False)
    End Sub

    Private _Menüwechsel_weitergesprungen As Boolean
    Private _Menüwechsel_läuft As Boolean

    Public Sub Menü_wechseln(ByVal weiterspringen As Boolean)
        ' While a switch is in progress, a nested call made during redraw or focusing returns at
        ' once.
        If _Menüwechsel_läuft Then Return
        _Menüwechsel_läuft = True
        _Menüwechsel_weitergesprungen = weiterspringen
        _Hauptmenüpunkt_Index += CInt(IIf(Not weiterspringen, -1, 1))
        ' Paging wraps around in both directions. With an empty menu list the index ends at 0,
        ' and Zeichne_Hauptmenüpunkt draws nothing.
        If _Hauptmenüpunkt_Index < 0 Then _Hauptmenüpunkt_Index = Math.Max(_Hauptmenüpunkte.Count - 1, 0)
        If _Hauptmenüpunkt_Index > _Hauptmenüpunkte.Count - 1 Then _Hauptmenüpunkt_Index = 0

        Zeichne_Hauptmenüpunkt()
        AdvancedList1.Focus()
        _Menüwechsel_läuft = False
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is stopped first. The branch at the end decides whether it runs again.
        Timer1.Enabled = False

        Dim zum_Suchmodus_springen As Boolean = False

        If (_Gedrückt_Abfolge.Length >= 1) AndAlso IsNumeric(_Gedrückt_Abfolge) Then
            Try
                Dim zuwählende_Zeile As Integer
                zuwählende_Zeile = Convert.ToInt32(_Gedrückt_Abfolge)

                ' The typed number is one-based. For example, "3" selects DataRows(2) when at
                ' least three sub-items exist. A failed conversion falls into the empty Catch and
                ' changes nothing.
                If zuwählende_Zeile > 0 AndAlso zuwählende_Zeile <= _Hauptmenüpunkte(_Hauptmenüpunkt_Index).Untermenüpunkte.Count Then
                    AdvancedList1.SelectedRow = AdvancedList1.DataRows(zuwählende_Zeile - 1)
                    AdvancedList1.EnsureVisible(zuwählende_Zeile - 1)
                    ' A number of two or more digits ends the entry, so typing "1" then "2"
                    ' quickly selects row 12 and clears the sequence.
                    If (_Gedrückt_Abfolge.Length > 1) Then zum_Suchmodus_springen = True
                End If
            Catch ex As Exception
            End Try
        End If

        ' More than 400 ms since the last digit also ends the entry. Otherwise a single digit
        ' stays pending, so that a second digit can extend it.
        If (_StopWatch_KeyDown.ElapsedMilliseconds > 400) Then
            zum_Suchmodus_springen = True
        End If

        ' Ending the entry clears the sequence. Otherwise the timer keeps polling.
        If zum_Suchmodus_springen Then
            _Gedrückt_Abfolge = String.Empty
            Timer1.Enabled = False
        Else
            Timer1.Enabled = True
        End If
    End Sub

    Private Sub ctrlMenü_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        Menü_LostFocus()
    End Sub

    ''' <summary>
    ''' Choosing an item stops the digit timing, just as losing focus does.
    ''' </summary>
    Private Sub ctrlMenü_Menüpunkt_gewählt() Handles Me.Menüpunkt_gewählt
        Menü_LostFocus()
    End Sub

#Region "Blättern-Funktion im Menü"
    Private _Hauptmenüpunkte As List(Of MenüPunkt) = New List(Of MenüPunkt)
    Private _Hauptmenüpunkt_Index As Integer = 0
    Private _Gedrückt_Abfolge As String = String.Empty
    Private _StopWatch_KeyDown As New Stopwatch

    ''' <summary>
    ''' Stops the stopwatch and the timer. A partly typed sequence is kept.
    ''' </summary>
    Public Sub Menü_LostFocus()

        _StopWatch_KeyDown.Stop()
        Timer1.Enabled = False

    End Sub

    ''' <summary>
    ''' Redraw is suspended while the rows are replaced and the layout is recomputed, and resumed at
    ''' the end, even when there are no main items.
    ''' </summary>
    Public Sub Zeichne_Hauptmenüpunkt()
        AdvancedList1.SuspendRedraw()
        If AdvancedList1.DataRows.Count > 0 Then
            AdvancedList1.DataRows.Clear()
        End If

        If _Hauptmenüpunkte.Count > 0 Then

            Dim abstract_Zeile() As String

            If _Hauptmenüpunkte(_Hauptmenüpunkt_Index).Untermenüpunkte.Count > 0 Then
                For I1 As Integer = 0 To _Hauptmenüpunkte(_Hauptmenüpunkt_Index).Untermenüpunkte.Count - 1
                    ReDim abstract_Zeile(0)
                    abstract_Zeile(0) = _Hauptmenüpunkte(_Hauptmenüpunkt_Index).Untermenüpunkte(I1).Bezeichnung
                    AdvancedList1.DataRows.Add(New Row(0, 1, abstract_Zeile))
                Next
            End If

            cmdTitel.Text = _Hauptmenüpunkte(_Hauptmenüpunkt_Index).Bezeichnung
            If AdvancedList1.DataRows.Count > 0 Then AdvancedList1.SelectedRow = AdvancedList1.DataRows(0)

            ' The width is fixed by orientation, 320 or 240 units, multiplied by
            ' Skalierungsfaktor_X.
            If ist_Hochformat_Bildschirm() = False Then
                AdvancedList1.Width = CInt(320 * Skalierungsfaktor_X)
                Me.Width = CInt(320 * Skalierungsfaktor_X)
            Else
                AdvancedList1.Width = CInt(240 * Skalierungsfaktor_X)
                Me.Width = CInt(240 * Skalierungsfaktor_X)
            End If

            ' The height is the title height plus RowHeight times the smaller of the row count and
            ' the cap. For example, in portrait with Skalierungsfaktor_Y at 1, 20 rows give the
            ' title height plus 16 × 17 = 272, then one more pixel is added.
            If maximal_anzuzeigende_Items > 0 AndAlso AdvancedList1.DataRows.Count > maximal_anzuzeigende_Items Then
                'scrollbar benötigt
                Dim höhe_Menü As Integer = RowHeight * maximal_anzuzeigende_Items
                AdvancedList1.Location = New Point(0, cmdTitel.Height)
                Me.Height = cmdTitel.Height + höhe_Menü
                AdvancedList1.Height = Me.Height - cmdTitel.Height
            Else
                Dim höhe_Menü As Integer = RowHeight * AdvancedList1.DataRows.Count
                AdvancedList1.Location = New Point(0, cmdTitel.Height)
                Me.Height = cmdTitel.Height + höhe_Menü
                AdvancedList1.Height = Me.Height - cmdTitel.Height
            End If
            Me.Height = Me.Height + 1

            Me.cmdBlättern_Rechts.Height = cmdBlättern_links.Height
            Me.cmdBlättern_Rechts.Width = Me.cmdBlättern_links.Width

            Me.cmdBlättern_Rechts.Location = New Point(Me.Width - cmdBlättern_Rechts.Width, 0)
            ' The title height used in the height calculation above is read before this line sets
            ' it to the paging button's height.
            Me.cmdTitel.Height = Me.cmdBlättern_links.Height
            Me.cmdTitel.Width = Me.Width - cmdBlättern_links.Width - cmdBlättern_Rechts.Width
            Me.cmdTitel.Location = New Point(cmdBlättern_links.Width, 0)


        End If

        AdvancedList1.ResumeRedraw()
    End Sub

#End Region

    ''' <summary>
    ''' The base row height is 17 units, scaled vertically.
    ''' </summary>
    Public Shared ReadOnly Property RowHeight() As Integer
        Get
            Return CInt(17 * Skalierungsfaktor_Y)
        End Get
    End Property

    ''' <summary>
    ''' Appends a main item and redraws. _Hauptmenüpunkt_Index is left unchanged, so the item on
    ''' display stays the same unless this is the first one.
    ''' </summary>
    Public Sub Neuer_Menüpunkt(ByVal Bezeichnung As String, ByVal ParamArray Untermenüpunkte() As String)
        Dim x_Menüpunkt As New MenüPunkt
        x_Menüpunkt.Bezeichnung = Bezeichnung
        'untermenüpunkte
        If Untermenüpunkte.GetLength(0) > 0 Then
            For I1 As Integer = 0 To Untermenüpunkte.GetLength(0) - 1
                If Untermenüpunkte(I1) <> String.Empty Then
                    'einfügen
                    Dim x_Untermenüpunkt As New MenüPunkt
                    ' The number shown comes from the position among the kept entries. An empty
                    ' entry is skipped and uses up no number.
                    x_Untermenüpunkt.Bezeichnung = (x_Menüpunkt.Untermenüpunkte.Count + 1) & " - " & Untermenüpunkte(I1)
                    ' Index keeps the argument's original position, empty entries included, so it
                    ' can differ from the displayed number.
                    x_Untermenüpunkt.Index = I1
                    ' The count taken before the Add below is the position this new main item will
                    ' have.
                    x_Untermenüpunkt.Index_Obermenüpunkt = Me._Hauptmenüpunkte.Count
                    x_Menüpunkt.Untermenüpunkte.Add(x_Untermenüpunkt)
                End If
            Next
        End If
        _Hauptmenüpunkte.Add(x_Menüpunkt)
        Zeichne_Hauptmenüpunkt()
    End Sub

    ''' <summary>
    ''' One class serves both levels: main items use Untermenüpunkte, and sub-items use Index and
    ''' Index_Obermenüpunkt.
    ''' </summary>
    Public Class MenüPunkt
        Public Bezeichnung As String
        Public Untermenüpunkte As List(Of MenüPunkt) = New List(Of MenüPunkt)
        Public Index As Integer
        Public Index_Obermenüpunkt As Integer
    End Class

End Class
