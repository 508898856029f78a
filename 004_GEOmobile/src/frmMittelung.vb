''' <summary>
''' Shows a dialog that compares an old ("alt") position and height of a point with a new ("neu")
''' one and yields their mean, or just one of them. Initialisiere_Werte takes the two lists, looks
''' up the stored point for the PNR, builds one grid row per position and calls Berechne_Mittel.
''' Berechne_Mittel averages the selected entries, stores each entry's deviation from the mean in
''' _Mittelungsdifferenzen and then has Aktualisieren fill the grid, the mean fields and the
''' largest-deviation header. The ALT, NEU and mitteln buttons only set the two ignore flags,
''' recompute and close the dialog; the caller then reads Mittel_Y/X/Z and the flags.
''' </summary>
Public Class frmMittelung
    Inherits MideVo_Controls.Form

#Region "Klassen"

#Region "Klasse ""Differenzen"""

    ''' <summary>
    ''' One entry per averaged position: dY/dX/dZ are its offsets from the mean, dS is its
    ''' horizontal distance to the mean from Funktionen.Richtungswinkel, and L/H are the source
    ''' position and height (H may be Nothing).
    ''' </summary>
    Private Class Differenzen
        Public dY As Double
        Public dX As Double
        Public dZ As Double
        Public dS As Double
        Public L As Lage = Nothing
        Public H As Höhe = Nothing
    End Class

#End Region

#End Region

#Region "Grid"

    ''' <summary>
    ''' Parallel lists with the old entry at index 0; a height entry may be Nothing when only a
    ''' position exists for that index.
    ''' </summary>
    Private _Mittelung_Lagen As List(Of Lage)
    Private _Mittelung_Höhen As List(Of Höhe)
    ''' <summary>
    ''' Holds entries only for the selected indices, in ascending index order, so Aktualisieren
    ''' reads it with its own running counter rather than by grid row.
    ''' </summary>
    Private _Mittelungsdifferenzen As New List(Of Differenzen)

#Region "Mittelungswerte"

    ''' <summary>
    ''' Recomputed from zero by every Berechne_Mittel call; they stay 0 when neither entry is
    ''' selected.
    ''' </summary>
    Private _Mittel_Y As Double
    Private _Mittel_X As Double
    Private _Mittel_Z As Double

#Region "Mittelwerte lesen"
    Public ReadOnly Property Mittel_Y() As Double
        Get
            Return Me._Mittel_Y
        End Get
    End Property

    Public ReadOnly Property Mittel_X() As Double
        Get
            Return Me._Mittel_X
        End Get
    End Property

    ''' <summary>
    ''' Mittel_Z becomes NaN when no selected entry has a height (0 / 0 in Berechne_Mittel), so
    ''' callers get 0 instead.
    ''' </summary>
    Public ReadOnly Property Mittel_Z() As Double
        Get
            If Double.IsInfinity(Me._Mittel_Z) OrElse Double.IsNaN(Me._Mittel_Z) Then
                Return 0
            Else
                Return Me._Mittel_Z
            End If
        End Get
    End Property
#End Region

#End Region

#Region "ALT oder NEU ignoriert"
    ''' <summary>
    ''' Set by the three buttons: ALT sets NEU ignored, NEU sets ALT ignored, mitteln clears both;
    ''' Gewählte_Indizes derives the averaged entries from these two flags.
    ''' </summary>
    Private _ALT_wurde_ignoriert As Boolean = False
    Public ReadOnly Property ALT_wurde_ignoriert() As Boolean
        Get
            Return Me._ALT_wurde_ignoriert
        End Get
    End Property

    Private _NEU_wurde_ignoriert As Boolean = False
    Public ReadOnly Property NEU_wurde_ignoriert() As Boolean
        Get
            Return Me._NEU_wurde_ignoriert
        End Get
    End Property
#End Region

#End Region

#Region "On Schreen Buttons und Hardwarekeys"

#Region "Escape gedrückt"

    ''' <summary>
    ''' Only cmdMittelung_Click reads this flag, to return Cancel instead of OK.
    ''' </summary>
    Private _Escape_gedrückt As Boolean = False
    ''' <summary>
    ''' Remembers whether a wait cursor was showing when the form loaded, so Closing can show it
    ''' again.
    ''' </summary>
    Private _WaitCursor As Boolean = False

#End Region

    Private Sub frmGPS_Messung_Mittelung_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Me._WaitCursor Then Funktionen.Cursor_Waitcursor()
    End Sub

    Private Sub frmGPS_Messung_Mittelung_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' A key that the keyboard layout maps to TAB, but is not the real Tab key, is replayed as
        ' Tab (Shift+Tab if Shift is held) so the normal tab order applies.
        If Keys.Tab <> e.KeyCode AndAlso Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(CType(e.KeyCode, Integer)) = Globale_Objekte.Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys((If(e.Shift, "+", "")) & "{TAB}")
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(CType(e.KeyCode, Integer)) = Globale_Objekte.Tastaturbelegung.Taste_F6 Then
            e.Handled = True
            Funktionen.Zeige_TelemetrieTachymeter_Menü(Me, False, False)
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(CType(e.KeyCode, Integer)) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            ' F10 acts like pressing "mitteln", but only while that button is enabled.
            If Me.cmdMittelung.Enabled Then Me.cmdMittelung_Click(Me.cmdMittelung, New EventArgs)
        Else
            ' Down, Right and Tab cycle focus forward Mittelung → Alt → Neu → Mittelung; from the
            ' grid it goes to Alt.
            If Keys.Down = e.KeyCode OrElse Keys.Right = e.KeyCode OrElse (Keys.Tab = e.KeyCode AndAlso Not e.Shift) Then
                ' In portrait layout Right is left unhandled, so it reaches the focused control.
                If Funktionen.ist_Hochformat_Bildschirm() AndAlso Keys.Right = e.KeyCode Then Exit Sub
                If Me.cmdMittelung.Focused Then
                    Me.cmdAlt.Focus()
                ElseIf Me.cmdNeu.Focused Then
                    Me.cmdMittelung.Focus()
                ElseIf Me.cmdAlt.Focused Then
                    Me.cmdNeu.Focus()
                ElseIf Me.Grid_Punkte.Focused Then
                    Me.cmdAlt.Focus()
                End If
                e.Handled = True
            End If
            ' Up, Left and Shift+Tab cycle the same buttons in reverse; from the grid focus goes
            ' to Mittelung.
            If Keys.Up = e.KeyCode OrElse Keys.Left = e.KeyCode OrElse (Keys.Tab = e.KeyCode AndAlso e.Shift) Then
                If Funktionen.ist_Hochformat_Bildschirm() AndAlso Keys.Left = e.KeyCode Then Exit Sub
                If Me.cmdMittelung.Focused Then
                    Me.cmdNeu.Focus()
                ElseIf Me.cmdNeu.Focused Then
                    Me.cmdAlt.Focus()
                ElseIf Me.cmdAlt.Focused Then
                    Me.cmdMittelung.Focus()
                ElseIf Me.Grid_Punkte.Focused Then
                    Me.cmdMittelung.Focus()
                End If
                e.Handled = True
            End If
            If Keys.End = e.KeyCode Then
                ' End is ignored while an input field in the DetailView is selected, so it still
                ' moves the text caret there.
                If Funktionen.DetailView_Eingabefeld_selektiert(Me.DetailView1) Then Exit Sub
                Dim iIndex_CurrentPage As Integer = Me.DetailView1.CurrentPageIndex
                Select Case iIndex_CurrentPage
                    Case 0
                        Me.cmdMittelung.Focus()
                End Select
                e.Handled = True
            End If
            If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(CType(e.KeyCode, Integer)) = Globale_Objekte.Tastaturbelegung.Taste_F1 Then
                e.Handled = True
                Funktionen.RTF_anzeigen("Mittelung.rtf", Me, Nothing)
            End If
        End If
    End Sub

    Private Sub frmGPS_Messung_Mittelung_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Escape (character 27) behaves like the ALT button: the old values are kept and the new
        ' ones ignored.
        If e.KeyChar = Chr(27) Then
            e.Handled = True
            Me._Escape_gedrückt = True
            Me.cmdAlt_Click(cmdAlt, New System.EventArgs)
        End If
    End Sub

#End Region

    Private Sub frmGPS_Messung_Mittelung_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Funktionen.Skalieren(Me, 0, 0)
        Funktionen.Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
        ' Read here, after the constructor may have set them to 60 in portrait layout, so
        ' Koordinaten_anzeigen can restore these widths later.
        Me.dY_MinimumWidth = Me.dY.MinimumWidth
        Me.dX_MinimumWidth = Me.dX.MinimumWidth
        Me.dZ_MinimumWidth = Me.dZ.MinimumWidth
        ' If the caller left a wait cursor on, the dialog shows the normal cursor while open and
        ' the Closing handler turns the wait cursor back on.
        If Cursor.Current Is Cursors.WaitCursor Then
            Me._WaitCursor = True
            Funktionen.Cursor_Default()
        Else
            Me._WaitCursor = False
        End If
        Me._Escape_gedrückt = False
        Me.KeyPreview = True
        Me.cmdMittelung.Focus()
        ' Needs _Mittelung_Lagen, _Mittelung_Höhen and the grid rows, so Initialisiere_Werte must
        ' have run before the form loads.
        Me.Berechne_Mittel()
    End Sub

#Region "Dialog-Initialisierung"

    ''' <summary>
    ''' The point currently stored under the PNR and its standard position and height; Aktualisieren
    ''' uses them for the Delta fields, which show "-" when any of them is Nothing.
    ''' </summary>
    Private _ALT_Punkt As Punkt = Nothing
    Private _ALT_Lage As Lage = Nothing
    Private _ALT_Höhe As Höhe = Nothing

    ''' <summary>
    ''' Resets both ignore flags, so a fresh call averages both entries until a button is pressed.
    ''' </summary>
    Public Sub Initialisiere_Werte(ByVal PNR As String, ByVal Mittelung_Lagen As List(Of Lage), ByVal Mittelung_Höhen As List(Of Höhe))
        Me._Mittelung_Lagen = Mittelung_Lagen
        Me._Mittelung_Höhen = Mittelung_Höhen
        Me._ALT_wurde_ignoriert = False
        Me._NEU_wurde_ignoriert = False
        Me.itmPNR.Text = "gemittelte Koordinaten zu Punkt " & PNR & ":"
        If Funktionen.ist_Hochformat_Bildschirm() Then
            Me.itmPNR.Text = "gem. Koordinaten zu Punkt " & PNR & ":"
        End If
        Me.HeaderTitel.Label = "Mittelung zu PNR " & PNR
        ' Fills _ALT_Lage and _ALT_Höhe through ByRef arguments; the meaning of -1 and of the flag
        ' arguments rests with Funktionen.
        Me._ALT_Punkt = Funktionen.Ermittle_Punkt_zu_PNR(PNR, -1)
        Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Me._ALT_Punkt, Me._ALT_Lage, Me._ALT_Höhe, "", "", False, True, True)
        ' The rows must exist before Berechne_Mittel, because Aktualisieren reads Grid_Punkte.Rows
        ' by index and would fail on a missing row.
        Me.Liste_aufbauen()
        Me.Berechne_Mittel()
    End Sub

    ''' <summary>
    ''' Creates one 8-column row per position: label ("alt" for index 0, otherwise "neu"), the fixed
    ''' text "True", then dY, dX, dZ, Y, X and Z filled later by Aktualisieren with "-" as a
    ''' placeholder.
    ''' </summary>
    Public Sub Liste_aufbauen()
        Me.Grid_Punkte.BeginInit()
        Me.Grid_Punkte.SuspendLayout()
        Me.Grid_Punkte.Rows.Clear()
        Dim iIndex As Integer

        For iIndex = 0 To Me._Mittelung_Lagen.Count - 1
            Dim Reihe As New Resco.Controls.SmartGrid.Row(8)
            Reihe.Item(0) = If(iIndex = 0, "alt", "neu")
            Reihe.Item(1) = "True"
            Reihe.Item(2) = "-"
            Reihe.Item(3) = "-"
            Reihe.Item(4) = "-"
            Reihe.Item(5) = "-"
            Reihe.Item(6) = "-"
            Reihe.Item(7) = "-"
            Me.Grid_Punkte.Rows.Add(Reihe)
        Next

        Me.Grid_Punkte.EndInit()
        Me.Grid_Punkte.ResumeLayout()

    End Sub

#End Region

#Region "Klick auf ""ALT"", ""NEU"", ""mitteln"""

    ''' <summary>
    ''' Keeps only index 0; the DialogResult returns OK even when reached through Escape.
    ''' </summary>
    Private Sub cmdAlt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAlt.Click
        Me._ALT_wurde_ignoriert = False
        Me._NEU_wurde_ignoriert = True
        Me.Berechne_Mittel()
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Keeps only index 1.
    ''' </summary>
    Private Sub cmdNeu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNeu.Click
        Me._ALT_wurde_ignoriert = True
        Me._NEU_wurde_ignoriert = False
        Me.Berechne_Mittel()
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Averages both entries; returns Cancel only if Escape was pressed earlier on this dialog.
    ''' </summary>
    Private Sub cmdMittelung_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMittelung.Click
        Me._ALT_wurde_ignoriert = False
        Me._NEU_wurde_ignoriert = False
        Me.Berechne_Mittel()
        If Not Me._Escape_gedrückt Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

#End Region

#Region "Klick auf Grid"

    ''' <summary>
    ''' Only indices 0 and 1 can be selected, so any further position entries never enter the mean.
    ''' </summary>
    Private Function Gewählte_Indizes() As List(Of Integer)
        Dim I As New List(Of Integer)
        If Not Me._ALT_wurde_ignoriert Then I.Add(0)
        If Not Me._NEU_wurde_ignoriert Then I.Add(1)
        Return I
    End Function

    ''' <summary>
    ''' Computes the mean of the selected entries and each entry's deviation from it, then refreshes
    ''' the display. Example: alt Y=100.000, neu Y=100.020 gives Mittel_Y 100.010 with dY -0.010 for
    ''' alt and +0.010 for neu.
    ''' </summary>
    Private Sub Berechne_Mittel()
        Me._Mittelungsdifferenzen.Clear()
        Me._Mittel_Y = 0
        Me._Mittel_X = 0
        Me._Mittel_Z = 0
        Dim Indizes As List(Of Integer) = Gewählte_Indizes()
        Dim iIndex, iIndex_gefüllt As Integer

        ' With nothing selected the means stay 0 and the division below is skipped, avoiding 0 /
        ' 0.
        If Indizes.Count > 0 Then
            For iIndex = 0 To Me._Mittelung_Lagen.Count - 1
                If Indizes.Contains(iIndex) Then
                    Me._Mittel_Y += Me._Mittelung_Lagen.Item(iIndex).Y
                    Me._Mittel_X += Me._Mittelung_Lagen.Item(iIndex).X
                    ' Heights are averaged over only the entries that have one: alt at 50.00 m and
                    ' neu without height gives iIndex_gefüllt 1 and Mittel_Z 50.00.
                    If Me._Mittelung_Höhen.Item(iIndex) IsNot Nothing Then
                        Me._Mittel_Z += Me._Mittelung_Höhen.Item(iIndex).ci
                        iIndex_gefüllt += 1
                    End If
                End If
            Next
            ' Y and X divide by the number of selected indices, so every selected index must have
            ' a position entry.
            Me._Mittel_Y /= Indizes.Count
            Me._Mittel_Y = Global.NorbeTia.Basis.Funktionen.fns(Me._Mittel_Y)
            Me._Mittel_X /= Indizes.Count
            Me._Mittel_X = Global.NorbeTia.Basis.Funktionen.fns(Me._Mittel_X)
            ' When no selected entry has a height this is 0 / 0 and Mittel_Z becomes NaN; the
            ' Mittel_Z property and Aktualisieren check for that case.
            Me._Mittel_Z /= iIndex_gefüllt
            Me._Mittel_Z = Global.NorbeTia.Basis.Funktionen.fns(Me._Mittel_Z)
        End If

        Dim dif As Differenzen
        For iIndex = 0 To Me._Mittelung_Lagen.Count - 1
            If Indizes.Contains(iIndex) Then
                dif = New Differenzen
                dif.dY = Global.NorbeTia.Basis.Funktionen.fns(Me._Mittelung_Lagen.Item(iIndex).Y - Me._Mittel_Y)
                dif.dX = Global.NorbeTia.Basis.Funktionen.fns(Me._Mittelung_Lagen.Item(iIndex).X - Me._Mittel_X)
                ' Writes into dif.dS through a ByRef argument: the horizontal distance from this
                ' entry's position to the mean position.
                Funktionen.Richtungswinkel(dif.dS, 0, Me._Mittelung_Lagen.Item(iIndex).Y, Me._Mittelung_Lagen.Item(iIndex).X, Me._Mittel_Y, Me._Mittel_X, True, Double.MaxValue)
                If Me._Mittelung_Höhen.Item(iIndex) IsNot Nothing Then
                    dif.dZ = Global.NorbeTia.Basis.Funktionen.fns(Me._Mittelung_Höhen.Item(iIndex).ci - Me._Mittel_Z)
                Else
                    ' An entry without height gets dZ 0 and is displayed as 0.000, while its Z
                    ' column shows "-".
                    dif.dZ = 0
                End If
                dif.L = Me._Mittelung_Lagen.Item(iIndex)
                dif.H = Me._Mittelung_Höhen.Item(iIndex)
                Me._Mittelungsdifferenzen.Add(dif)
            End If
        Next

        Me.Aktualisieren()
    End Sub

    ''' <summary>
    ''' Writes the deviations into the grid rows of the selected entries and "-" into the others,
    ''' shows the means, flags an excessive deviation and compares the mean with the stored point.
    ''' </summary>
    Private Sub Aktualisieren()
        Dim Indizes As List(Of Integer) = Gewählte_Indizes()
        Me.Grid_Punkte.SuspendLayout()
        Dim dZ_max As Double, iIndex_gefüllt As Integer

        Dim iIndex As Integer
        For iIndex = 0 To Me._Mittelung_Lagen.Count - 1
            Dim Reihe As Resco.Controls.SmartGrid.Row = Me.Grid_Punkte.Rows.Item(iIndex)
            If Indizes.Contains(iIndex) Then
                ' iIndex_gefüllt advances only on selected rows, matching the order in which
                ' Berechne_Mittel added entries to _Mittelungsdifferenzen.
                Reihe.Item(2) = Me._Mittelungsdifferenzen.Item(iIndex_gefüllt).dY.ToString("0.000")
                Reihe.Item(3) = Me._Mittelungsdifferenzen.Item(iIndex_gefüllt).dX.ToString("0.000")
                Reihe.Item(4) = Me._Mittelungsdifferenzen.Item(iIndex_gefüllt).dZ.ToString("0.000")
                Reihe.Item(5) = " " & Me._Mittelungsdifferenzen.Item(iIndex_gefüllt).L.Y.ToString("0.000") & " "
                Reihe.Item(6) = " " & Me._Mittelungsdifferenzen.Item(iIndex_gefüllt).L.X.ToString("0.000") & " "
                If Me._Mittelungsdifferenzen.Item(iIndex_gefüllt).H IsNot Nothing Then
                    Reihe.Item(7) = " " & Me._Mittelungsdifferenzen.Item(iIndex_gefüllt).H.ci.ToString("0.000") & " "
                Else
                    Reihe.Item(7) = "-"
                End If
                ' Despite its name dZ_max collects the largest horizontal distance dS, not a
                ' height difference.
                If Me._Mittelungsdifferenzen.Item(iIndex_gefüllt).dS > dZ_max Then dZ_max = Me._Mittelungsdifferenzen.Item(iIndex_gefüllt).dS
                iIndex_gefüllt += 1
            Else
                Reihe.Item(2) = "-"
                Reihe.Item(3) = "-"
                Reihe.Item(4) = "-"
                Reihe.Item(5) = "-"
                Reihe.Item(6) = "-"
                Reihe.Item(7) = "-"
            End If
        Next

        If Indizes.Count > 0 Then
            Me.itmMittel_Y.Text = Me._Mittel_Y.ToString("0.000")
            Me.itmMittel_X.Text = Me._Mittel_X.ToString("0.000")
            ' NaN here means no selected entry had a height, so the Z mean is shown as "-".
            If Double.IsInfinity(Me._Mittel_Z) OrElse Double.IsNaN(Me._Mittel_Z) Then
                Me.itmMittel_Z.Text = "-"
            Else
                Me.itmMittel_Z.Text = Me._Mittel_Z.ToString("0.000")
            End If
        Else
            Me.itmMittel_Y.Text = "-"
            Me.itmMittel_X.Text = "-"
            Me.itmMittel_Z.Text = "-"
        End If

        Me.Grid_Punkte.ResumeLayout()
        Me.Grid_Punkte.AutoResizeColumns()

        ' A largest deviation is only meaningful with at least two entries averaged; with one
        ' entry dS is zero, so the header is hidden.
        If Indizes.Count > 1 Then
            Dim dLage_max As Double
            dLage_max = Fehlergrenzen.ermittle_Fehlergrenze(0, Fehlergrenzen.mögliche_Formelkennungen.Mittelungsschranke, Fehlergrenzen.mögliche_Fehlergrenzen.nicht_definiert)
            Me.HeaderGrößteAbweichung.Text = dZ_max.ToString("0.000") & " (erl. " & dLage_max.ToString("0.000") & ")"
            ' Exceeding the limit from Fehlergrenzen (Mittelungsschranke) is only shown in dark
            ' red; the dialog still closes normally.
            If dZ_max > dLage_max Then
                Me.HeaderGrößteAbweichung.TextForeColor = Color.DarkRed
            Else
                Me.HeaderGrößteAbweichung.TextForeColor = Color.Black
            End If
            Me.HeaderGrößteAbweichung.Visible = True
        Else
            Me.HeaderGrößteAbweichung.Visible = False
        End If

        If Indizes.Count > 0 AndAlso Me._ALT_Punkt IsNot Nothing Then
            If Me._ALT_Lage IsNot Nothing Then
                ' Differences are old minus mean, so a positive value means the stored point lies
                ' at a larger coordinate than the new mean.
                Me.itmDelta_X.Text = (Me._ALT_Lage.X - Me._Mittel_X).ToString("0.000")
                Me.itmDelta_Y.Text = (Me._ALT_Lage.Y - Me._Mittel_Y).ToString("0.000")
                Dim dStrecke As Double
                ' The distance is taken between the mean and the stored old position, the reverse
                ' direction of the call in Berechne_Mittel, and only dStrecke is used.
                Funktionen.Richtungswinkel(dStrecke, 0, Me._Mittel_Y, Me._Mittel_X, Me._ALT_Lage.Y, Me._ALT_Lage.X, True, Double.MaxValue)
                Me.itmDelta_S.Text = dStrecke.ToString("0.000")
            Else
                Me.itmDelta_X.Text = "-"
                Me.itmDelta_Y.Text = "-"
                Me.itmDelta_S.Text = "-"
            End If
            ' A mean height of exactly 0 is treated like a missing height, so no height difference
            ' is shown in that case.
            If Me._ALT_Höhe IsNot Nothing AndAlso Not Double.IsInfinity(Me._Mittel_Z) AndAlso Not Double.IsNaN(Me._Mittel_Z) AndAlso Me._Mittel_Z <> 0 Then
                Me.itmDelta_Z.Text = (Me._ALT_Höhe.ci - Me._Mittel_Z).ToString("0.000")
            Else
                Me.itmDelta_Z.Text = "-"
            End If
        Else
            Me.itmDelta_X.Text = "-"
            Me.itmDelta_Y.Text = "-"
            Me.itmDelta_S.Text = "-"
            Me.itmDelta_Z.Text = "-"
        End If

        Me.Grid_Punkte.Refresh()

    End Sub

    Private Sub GridBerechnungsdateien_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Punkte.GotFocus
        Me.Grid_Punkte.SelectionBackColor = Color.DarkBlue
        Me.Grid_Punkte.SelectionForeColor = Color.White
    End Sub

    Private Sub GridBerechnungsdateien_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Punkte.LostFocus
        Me.Grid_Punkte.SelectionBackColor = Color.LightSteelBlue
        Me.Grid_Punkte.SelectionForeColor = Color.Black
        ' Clears the active cell when the grid loses focus.
        Me.Grid_Punkte.ActivateCell(-1, -1)
    End Sub

#End Region

#Region "Konstruktor"

    ''' <summary>
    ''' In portrait layout the constructor rearranges the fields, narrows the difference columns to
    ''' a 60 minimum and stacks the four buttons vertically 30 pixels apart.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        If Funktionen.ist_Hochformat_Bildschirm() Then
            Me.itmPNR.TextAlign = HorizontalAlignment.Center
            Me.itmMittel_Z.NewLine = True
            Me.itmMittel_X.ItemWidth = 120
            Me.itmMittel_Y.ItemWidth = 120
            Me.itmMittel_Z.ItemWidth = 120

            Me.dY.MinimumWidth = 60
            Me.dY.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Auto
            Me.dX.MinimumWidth = 60
            Me.dX.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Auto
            Me.dZ.MinimumWidth = 60
            Me.dZ.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Auto
            ' Koordinaten_anzeigen adds the same suffix whenever it resets the button text, so
            ' both stay consistent in portrait layout.
            Me.cmdKoordinaten_oder_Differenzen.Text &= " anzeigen"
            Me.Grid_Punkte.Top -= 2
            Me.Grid_Punkte.Width = 240
            Me.Grid_Punkte.Height += 12
            Me.Grid_Punkte.ScrollBars = System.Windows.Forms.ScrollBars.Both

            Me.Item5.Height += 8
            Me.Item1.Height -= 6
            Me.HeaderGrößteAbweichung.LabelAlignment = HorizontalAlignment.Right
            Me.HeaderGrößteAbweichung.LabelWidth = 112

            Me.itmAltpunkt.TextAlign = HorizontalAlignment.Center
            Me.itmDelta_S.NewLine = True
            Me.itmDelta_S.ItemWidth = 120
            Me.itmDelta_X.ItemWidth = 120
            Me.itmDelta_Y.ItemWidth = 120
            Me.itmDelta_Z.ItemWidth = 120

            Me.cmdMittelung.Size = New Size(200, 24)
            Me.cmdMittelung.Location = New Point(20, 295)
            Me.cmdNeu.Size = New Size(200, 24)
            Me.cmdNeu.Location = New Point(20, 265)
            Me.cmdAlt.Size = New Size(200, 24)
            Me.cmdAlt.Location = New Point(20, 235)
            Me.cmdKoordinaten_oder_Differenzen.Size = New Size(200, 24)
            Me.cmdKoordinaten_oder_Differenzen.Location = New Point(20, 205)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The difference columns' minimum widths as they were at Load, used to restore them when
    ''' switching back from coordinates to differences.
    ''' </summary>
    Private dY_MinimumWidth As Integer
    Private dX_MinimumWidth As Integer
    Private dZ_MinimumWidth As Integer
    Private _Koordinaten_anzeigen As Boolean = False

    ''' <summary>
    ''' Switches the grid between showing the differences (false) and the coordinates (true) by
    ''' collapsing the other set of columns to width 0; the button text then names the view the next
    ''' click will show.
    ''' </summary>
    Private Property Koordinaten_anzeigen() As Boolean
        Get
            Return Me._Koordinaten_anzeigen
        End Get
        Set(ByVal Value As Boolean)
            Me._Koordinaten_anzeigen = Value
            ' Reads the property just assigned, so this branch is taken when the differences are
            ' to be shown.
            If Not Me.Koordinaten_anzeigen Then
                Me.dY.MinimumWidth = Me.dY_MinimumWidth
                Me.dY.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Auto
                Me.dX.MinimumWidth = Me.dX_MinimumWidth
                Me.dX.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Auto
                Me.dZ.MinimumWidth = Me.dZ_MinimumWidth
                Me.dZ.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Auto
                ' Automatic sizing must be off before the width is set to 0, or AutoResizeColumns
                ' would widen the hidden columns again.
                Me.Y.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                Me.Y.MinimumWidth = 0
                Me.Y.Width = 0
                Me.X.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                Me.X.MinimumWidth = 0
                Me.X.Width = 0
                Me.Z.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                Me.Z.MinimumWidth = 0
                Me.Z.Width = 0
                Me.Grid_Punkte.AutoResizeColumns()
                Me.cmdKoordinaten_oder_Differenzen.Text = "Y / X / Z"
            Else
                Me.dY.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                Me.dY.MinimumWidth = 0
                Me.dY.Width = 0
                Me.dX.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                Me.dX.MinimumWidth = 0
                Me.dX.Width = 0
                Me.dZ.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.None
                Me.dZ.MinimumWidth = 0
                Me.dZ.Width = 0
                Me.Y.MinimumWidth = 60
                Me.Y.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Auto
                Me.X.MinimumWidth = 60
                Me.X.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Auto
                Me.Z.MinimumWidth = 60
                Me.Z.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Auto
                Me.Grid_Punkte.AutoResizeColumns()
                Me.cmdKoordinaten_oder_Differenzen.Text = "ΔY / ΔX / ΔZ"
            End If
            If Funktionen.ist_Hochformat_Bildschirm() Then Me.cmdKoordinaten_oder_Differenzen.Text &= " anzeigen"
        End Set
    End Property

    ''' <summary>
    ''' Each click shows the other column set; the grid values themselves are not recomputed.
    ''' </summary>
    Private Sub cmdKoordinaten_oder_Differenzen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdKoordinaten_oder_Differenzen.Click
        Me.Koordinaten_anzeigen = Not Me.Koordinaten_anzeigen
    End Sub

End Class
