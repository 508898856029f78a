''' <summary>
''' Shows the GPS points with their reference height, measured height and deviation from the
''' averaged height difference, and marks the pair of points whose deviations add up to the largest
''' value. Initialisiere_Werte must be called before the form is shown: it stores the points and the
''' mean, picks the button set and builds the list through Liste_aufbauen, which in turn calls
''' ermittle_größte_Abweichung. Load then focuses the button chosen there. Either button set closes
''' the dialog by setting DialogResult. The focus handlers of advancedList1 share
''' _zuletzt_selektierte_DataRow so that the selection comes back when the list regains focus.
''' </summary>
Public Class frmGPS_Messung_Referenzhöhen
    ''' <summary>
    ''' Holds the caller's list itself, not a copy, so the sort in Initialisiere_Werte also reorders
    ''' the caller's list.
    ''' </summary>
    Private _GPS_Punkte_mit_Höhendifferenz As New List(Of frmGPS_Messung.GPS_Punkt_mit_Höhendifferenz)

    Private _gemittelte_Höhendifferenz As Double
    ''' <summary>
    ''' Set in Load when a wait cursor was showing on entry, so Closing can switch it back on for
    ''' the caller.
    ''' </summary>
    Private _WaitCursor As Boolean = False
    ''' <summary>
    ''' True shows the OK/cancel pair for a re-evaluation; false shows the single OK button.
    ''' </summary>
    Private _Bearbeiten_Automatik_mit_Info_Modus As Boolean

    ''' <summary>
    ''' Index of the row selected when the list last lost focus; GotFocus selects it again.
    ''' </summary>
    Private _zuletzt_selektierte_DataRow As Integer = 0

    Private Sub frmGPS_Messung_Referenzhöhen_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If _WaitCursor Then
            Funktionen.Cursor_Waitcursor()
        End If
    End Sub

    Private Sub frmGPS_Messung_Referenzhöhen_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' A hardware key mapped to TAB, other than the real Tab key, is turned into a real Tab.
        ' With Shift held it becomes "+{TAB}", so focus moves backwards.
        If e.KeyCode <> Keys.Tab AndAlso Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_TAB Then 'Tastatursteuerung
            e.Handled = True
            Dim Shift_Taste As String = ""
            If e.Shift Then Shift_Taste = "+"
            Funktionen.SendKeys(Shift_Taste & "{TAB}")

        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F6 Then 'Telemetriebox-Tachymeter
            e.Handled = True
            Funktionen.Zeige_TelemetrieTachymeter_Menü(Me, False, False)

        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            ' Only one button set is visible at a time, so at most one of these two calls runs.
            If cmdOK.Visible AndAlso cmdOK.Enabled Then
                cmdOK_Click(cmdOK, New System.EventArgs)
            End If
            If cmdOK_Neuauswertung.Visible AndAlso cmdOK_Neuauswertung.Enabled Then
                cmdOK_Neuauswertung_Click(cmdOK_Neuauswertung, New System.EventArgs)
            End If
        Else
            ' The arrow keys move focus between the buttons and the list by hand, in a fixed
            ' cycle.
            If e.KeyCode = Keys.Down Then
                If cmdOK.Focused Then
                    e.Handled = True
                    advancedList1.Focus()
                ElseIf cmdOK_Neuauswertung.Focused Then
                    e.Handled = True
                    cmdAbbrechen_Neuauswertung.Focus()
                ElseIf cmdAbbrechen_Neuauswertung.Focused Then
                    e.Handled = True
                    advancedList1.Focus()
                End If
            End If
            If e.KeyCode = Keys.Up Then
                If cmdOK.Focused OrElse cmdOK_Neuauswertung.Focused Then
                    e.Handled = True
                    advancedList1.Focus()
                ElseIf cmdAbbrechen_Neuauswertung.Focused Then
                    e.Handled = True
                    cmdOK_Neuauswertung.Focus()
                End If
            End If

            If e.KeyCode = Keys.End Then
                ' When an input field in the detail view is selected, the method returns without
                ' setting Handled, so the field itself receives End (caret to the end). Otherwise,
                ' on the first page, End jumps to whichever OK button is visible.
                If Funktionen.DetailView_Eingabefeld_selektiert(DetailView1) Then
                    Return
                Else
                    Dim Seite As Integer = DetailView1.CurrentPageIndex
                    If Seite = 0 Then
                        If cmdOK.Visible Then
                            cmdOK.Focus()
                        Else
                            cmdOK_Neuauswertung.Focus()
                        End If
                    End If

                End If
                e.Handled = True
            End If
            If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F1 Then 'Display_Hilfetext_aufrufen
                e.Handled = True
                Funktionen.RTF_anzeigen("GPS_Referenzhöhen.rtf", Me, Nothing)

            End If
        End If
    End Sub

    Private Sub frmGPS_Messung_Referenzhöhen_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(Keys.Escape) Then
            e.Handled = True
            ' Escape asks before leaving a re-evaluation. In the normal mode it simply closes with
            ' OK.
            If cmdAbbrechen_Neuauswertung.Visible Then
                cmdAbbrechen_Neuauswertung_Click(cmdAbbrechen_Neuauswertung, New System.EventArgs)
            Else
                cmdOK_Click(cmdOK, New System.EventArgs)
            End If

        End If
    End Sub

    Private Sub frmGPS_Messung_Referenzhöhen_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Funktionen.Skalieren(Me, 0, 0)
        Funktionen.Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
        ' The form takes over a wait cursor left by the caller, shows the normal cursor while it
        ' is open, and Closing restores the wait cursor.
        If System.Windows.Forms.Cursor.Current Is System.Windows.Forms.Cursors.WaitCursor Then
            _WaitCursor = True
            Funktionen.Cursor_Default()
        Else
            _WaitCursor = False
        End If
        Me.KeyPreview = True 'wichtig dass KeyDown feuert
        _zuletzt_selektierte_DataRow = 0
        ' Uses the mode stored by Initialisiere_Werte, so that call has to come before Load.
        If _Bearbeiten_Automatik_mit_Info_Modus = False Then
            cmdOK.Focus()
        Else
            cmdOK_Neuauswertung.Focus()
        End If

    End Sub

    Public Sub Initialisiere_Werte(ByVal GPS_Punkte_mit_Höhendifferenz As List(Of frmGPS_Messung.GPS_Punkt_mit_Höhendifferenz), ByVal gemittelte_Höhendifferenz As Double, ByVal Bearbeiten_Automatik_mit_Info_Modus As Boolean)

        _gemittelte_Höhendifferenz = gemittelte_Höhendifferenz

        itmGemittelte_Höhendifferenz.Text = _gemittelte_Höhendifferenz.ToString("0.000") & " m"
        HeaderTitel.Label = "GPS Höhenverschub [HST " & Globale_Objekte.Parameter.HST & "]"


        _GPS_Punkte_mit_Höhendifferenz = GPS_Punkte_mit_Höhendifferenz
        ' Sorts by point number as a number, not as text, so "10" comes after "9". Every PNR must
        ' convert to a decimal for this comparison.
        _GPS_Punkte_mit_Höhendifferenz.Sort(Function(p1, p2) Convert.ToDecimal(p1.PNR).CompareTo(Convert.ToDecimal(p2.PNR)))

        ' The buttons shown follow the mode: cmdOK alone, or the re-evaluation OK/cancel pair.
        cmdOK.Visible = Not Bearbeiten_Automatik_mit_Info_Modus
        cmdOK_Neuauswertung.Visible = Bearbeiten_Automatik_mit_Info_Modus
        cmdAbbrechen_Neuauswertung.Visible = Bearbeiten_Automatik_mit_Info_Modus
        _Bearbeiten_Automatik_mit_Info_Modus = Bearbeiten_Automatik_mit_Info_Modus

        Liste_aufbauen()
    End Sub


    ''' <summary>
    ''' Public, so it can rebuild the list at any time. The rows are cleared first, so a second call
    ''' does not add duplicates.
    ''' </summary>
    Public Sub Liste_aufbauen()
        advancedList1.DataRows.Clear()

        Dim Hochformat As Boolean = Funktionen.ist_Hochformat_Bildschirm()


        'Datagrid neu befüllen
        If _GPS_Punkte_mit_Höhendifferenz.Count > 0 Then

            For i As Integer = 0 To _GPS_Punkte_mit_Höhendifferenz.Count - 1
                Dim ListItems As New List(Of Object)
                If Hochformat = False Then
                    ListItems.Add("PNR " & _GPS_Punkte_mit_Höhendifferenz(i).PNR)
                Else
                    ' Portrait screens shorten long point numbers to their last six characters.
                    ' For example, "1234567890" (10 characters) becomes "PNR ...567890", while
                    ' "123456789" (9) is shown in full.
                    If _GPS_Punkte_mit_Höhendifferenz(i).PNR.Length > 9 Then
                        ListItems.Add("PNR ..." & _GPS_Punkte_mit_Höhendifferenz(i).PNR.Substring(_GPS_Punkte_mit_Höhendifferenz(i).PNR.Length - 6))
                    Else
                        ListItems.Add("PNR " & _GPS_Punkte_mit_Höhendifferenz(i).PNR)
                    End If
                End If

                ListItems.Add("Soll=" & _GPS_Punkte_mit_Höhendifferenz(i).Höhe_Referenz.ToString("0.000") & " m")
                ListItems.Add("Ist=" & _GPS_Punkte_mit_Höhendifferenz(i).Höhe_gemessen.ToString("0.000") & " m")
                ' ΔM is the point's height difference minus the mean. For example, a Differenz of
                ' 0.052 with a mean of 0.040 gives "ΔM=0.012 m".
                ListItems.Add("ΔM=" & (_GPS_Punkte_mit_Höhendifferenz(i).Differenz - _gemittelte_Höhendifferenz).ToString("0.000") & " m")
                ' An empty fifth cell that ermittle_größte_Abweichung later sets to "!" for the
                ' two marked points.
                ListItems.Add("")

                Dim datenzeile As New Resco.Controls.AdvancedList.Row(0, 1, ListItems)
                advancedList1.InsertRow(datenzeile, advancedList1.DataRows.Count)

            Next

        End If
        ' Must run after the rows exist, because it writes the "!" marker into them by index.
        ermittle_größte_Abweichung()
    End Sub


    Private Sub ermittle_größte_Abweichung()

        ' With two points or fewer no pair is marked and the result line is hidden. Cells 0 and 1
        ' go back to x=0, which undoes the x=15 indent a previous build with more points may have
        ' left on the shared templates.
        If _GPS_Punkte_mit_Höhendifferenz.Count <= 2 Then
            itmGrößteAbweichung.Label = ""
            itmGrößteAbweichung.Text = ""
            itmTrenner_Ergebnis.Visible = False


            RowTemplate.CellTemplates(0).Bounds = New System.Drawing.Rectangle(0, RowTemplate.CellTemplates(0).Bounds.Y, RowTemplate.CellTemplates(0).Bounds.Width, RowTemplate.CellTemplates(0).Bounds.Height)
            RowTemplate.CellTemplates(1).Bounds = New System.Drawing.Rectangle(0, RowTemplate.CellTemplates(1).Bounds.Y, RowTemplate.CellTemplates(1).Bounds.Width, RowTemplate.CellTemplates(1).Bounds.Height)



            RowTemplateSelektiert.CellTemplates(0).Bounds = New System.Drawing.Rectangle(0, RowTemplateSelektiert.CellTemplates(0).Bounds.Y, RowTemplateSelektiert.CellTemplates(0).Bounds.Width, RowTemplateSelektiert.CellTemplates(0).Bounds.Height)
            RowTemplateSelektiert.CellTemplates(1).Bounds = New System.Drawing.Rectangle(0, RowTemplateSelektiert.CellTemplates(1).Bounds.Y, RowTemplateSelektiert.CellTemplates(1).Bounds.Width, RowTemplateSelektiert.CellTemplates(1).Bounds.Height)

        Else
            Dim GrößteAbweichung As Double = 0
            Dim GrößteAbweichungDifferenz1 As Integer = -1
            Dim GrößteAbweichungDifferenz2 As Integer = -1
            ' Checks every pair once and sums their absolute ΔM values, so the winning pair is the
            ' two points with the largest |ΔM|. For example, ΔM values of 0.012, -0.020 and 0.005
            ' give pair sums of 0.032, 0.017 and 0.025, so points 0 and 1 are marked and 0.032m is
            ' shown.
            For Punkt1 As Integer = 0 To _GPS_Punkte_mit_Höhendifferenz.Count - 2
                For Punkt2 As Integer = Punkt1 + 1 To _GPS_Punkte_mit_Höhendifferenz.Count - 1
                    Dim differenz_zwischen_max_zwei_Delta_M As Double = Math.Abs(_GPS_Punkte_mit_Höhendifferenz(Punkt1).Differenz - _gemittelte_Höhendifferenz) + Math.Abs(_GPS_Punkte_mit_Höhendifferenz(Punkt2).Differenz - _gemittelte_Höhendifferenz)
                    ' The strict ">" keeps the first pair found when sums tie. If every ΔM is
                    ' zero, both indices stay -1, no row is marked and 0.000m is shown.
                    If differenz_zwischen_max_zwei_Delta_M > GrößteAbweichung Then
                        GrößteAbweichung = differenz_zwischen_max_zwei_Delta_M
                        GrößteAbweichungDifferenz1 = Punkt1
                        GrößteAbweichungDifferenz2 = Punkt2
                    End If
                Next
            Next

            ' With more than two points, cells 0 and 1 of both the normal and the selected
            ' template are moved to x=15.
            RowTemplate.CellTemplates(0).Bounds = New System.Drawing.Rectangle(15, RowTemplate.CellTemplates(0).Bounds.Y, RowTemplate.CellTemplates(0).Bounds.Width, RowTemplate.CellTemplates(0).Bounds.Height)
            RowTemplate.CellTemplates(1).Bounds = New System.Drawing.Rectangle(15, RowTemplate.CellTemplates(1).Bounds.Y, RowTemplate.CellTemplates(1).Bounds.Width, RowTemplate.CellTemplates(1).Bounds.Height)



            RowTemplateSelektiert.CellTemplates(0).Bounds = New System.Drawing.Rectangle(15, RowTemplateSelektiert.CellTemplates(0).Bounds.Y, RowTemplateSelektiert.CellTemplates(0).Bounds.Width, RowTemplateSelektiert.CellTemplates(0).Bounds.Height)
            RowTemplateSelektiert.CellTemplates(1).Bounds = New System.Drawing.Rectangle(15, RowTemplateSelektiert.CellTemplates(1).Bounds.Y, RowTemplateSelektiert.CellTemplates(1).Bounds.Width, RowTemplateSelektiert.CellTemplates(1).Bounds.Height)

            For i As Integer = 0 To advancedList1.DataRows.Count - 1
                ' Row indices match list indices because Liste_aufbauen inserts one row per point,
                ' in the sorted order.
                If i = GrößteAbweichungDifferenz1 OrElse i = GrößteAbweichungDifferenz2 Then
                    advancedList1.DataRows(i)(4) = "!"
                End If
            Next
            itmGrößteAbweichung.Label = "! = größte Abweichung:"
            itmGrößteAbweichung.Text = GrößteAbweichung.ToString("0.000") & "m"
            itmTrenner_Ergebnis.Visible = True
        End If
    End Sub


    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        ' Setting DialogResult closes the modal dialog. The re-evaluation OK button and Escape in
        ' normal mode both end up here.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub


    Private Sub advancedList1_GotFocus(sender As System.Object, e As System.EventArgs) Handles advancedList1.GotFocus
        ' Selects the remembered row again only if it still exists, which guards against an empty
        ' or shortened list.
        If _zuletzt_selektierte_DataRow >= 0 AndAlso advancedList1.DataRows.Count - 1 >= _zuletzt_selektierte_DataRow Then
            advancedList1.DataRows(_zuletzt_selektierte_DataRow).Selected = True
        End If


    End Sub

    Private Sub advancedList1_LostFocus(sender As System.Object, e As System.EventArgs) Handles advancedList1.LostFocus
        If advancedList1.DataRows.Count > 0 Then
            ' Clears every selection and remembers the last selected index. When no row is
            ' selected, the previous value is kept.
            For i As Integer = 0 To advancedList1.DataRows.Count - 1
                If advancedList1.DataRows(i).Selected Then
                    advancedList1.DataRows(i).Selected = False
                    _zuletzt_selektierte_DataRow = i
                End If
            Next
        End If
    End Sub


    Private Sub cmdOK_Neuauswertung_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK_Neuauswertung.Click
        ' Reuses the OK handler, so a confirmed re-evaluation also closes with DialogResult.OK.
        cmdOK_Click(cmdOK_Neuauswertung, New System.EventArgs)
    End Sub


    Private Sub cmdAbbrechen_Neuauswertung_Click(sender As System.Object, e As System.EventArgs) Handles cmdAbbrechen_Neuauswertung.Click
        ' The question defaults to No (Button2). Only an explicit Yes closes with Cancel; No
        ' leaves the dialog open.
        Dim result As MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Neuauswertung abbrechen?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
        If result = MsgBoxResult.Yes Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub


    Public Sub New()
        InitializeComponent()
        ' Portrait screens get a different layout: wider labels, smaller fonts, and a taller list
        ' and item grown by 60.
        If Funktionen.ist_Hochformat_Bildschirm() Then
            itmGrößteAbweichung.LabelWidth = 150

            itmGemittelte_Höhendifferenz.Label = "mittl. Höhenverschub:"
            itmGemittelte_Höhendifferenz.LabelWidth = 150
            itmGemittelte_Höhendifferenz.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
            itmGemittelte_Höhendifferenz.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)

            ' cmdOK spans the full width alone. The re-evaluation pair shares the same row at x=5
            ' and x=125, which works because only one set is ever visible.
            cmdOK.Size = New Size(230, 29)
            cmdOK.Location = New System.Drawing.Point(5, 288)

            cmdAbbrechen_Neuauswertung.WordWrap = True

            cmdOK_Neuauswertung.Size = New Size(110, 29)
            cmdOK_Neuauswertung.Location = New System.Drawing.Point(5, 288)

            cmdAbbrechen_Neuauswertung.Size = New Size(110, 29)
            cmdAbbrechen_Neuauswertung.Location = New System.Drawing.Point(125, 288)

            advancedList1.Width = 240
            advancedList1.Height += 60
            Item1.Height += 60

            ' In portrait, cells 2 and 3 are stacked at x=120, with cell 3 on the top line and
            ' right-aligned and cell 2 below it. Both the normal and the selected template are
            ' changed so that selection does not shift the layout.
            RowTemplate.CellTemplates(2).Bounds = New System.Drawing.Rectangle(120, 16, -1, 16)
            RowTemplate.CellTemplates(3).Bounds = New System.Drawing.Rectangle(120, 0, -1, 16)
            CType(RowTemplate.CellTemplates(3), Resco.Controls.AdvancedList.TextCell).Alignment = Resco.Controls.AdvancedList.Alignment.TopRight

            RowTemplateSelektiert.CellTemplates(2).Bounds = New System.Drawing.Rectangle(120, 16, -1, 16)
            RowTemplateSelektiert.CellTemplates(3).Bounds = New System.Drawing.Rectangle(120, 0, -1, 16)
            CType(RowTemplateSelektiert.CellTemplates(3), Resco.Controls.AdvancedList.TextCell).Alignment = Resco.Controls.AdvancedList.Alignment.TopRight
        End If


    End Sub


End Class 'Class frmGPS_Messung_Referenzhöhen
