' Provides a control for choosing the stakeout mode and, for the mode at combobox index 3, a
' direction taken from two GPS fixes measured through the owning frmGPS_Messung. The constructor
' shows the given mode and direction. The host forwards keystrokes to KeyPress and KeyDown, which
' move focus in a fixed cycle. The measure buttons store start and end points and call
' Berechne_Richtung, which updates Gewählte_Richtung and the text line. OK and Cancel only set the
' public DialogResult field, which the host reads along with Gewählter_Modus and
' Gewählte_Richtung.
Imports GEO_mobile.Globale_Objekte

Public Class ctrlGPS_Absteckmodus_konfigurieren

    Dim _P1 As frmGPS_Messung.PNR_gemittelte_Koordinaten
    Dim _P2 As frmGPS_Messung.PNR_gemittelte_Koordinaten
    Dim _GPS_Form As frmGPS_Messung

    ''' <summary>
    ''' Holds the direction passed in until both points are measured, and is then replaced by the
    ''' computed value.
    ''' </summary>
    Dim _gewählte_Richtung As Double
    Public ReadOnly Property Gewählte_Richtung() As Double
        Get
            Return _gewählte_Richtung
        End Get
    End Property
    Public ReadOnly Property Gewählter_Modus() As frmGPS_Messung.Absteckwerte_mögliche_Bestimmungsarten
        Get
            ' Relies on the combobox entries being in the same order as the enum values; with no
            ' selection the index is -1.
            Return CType(cmbAbsteckmodus.SelectedIndex, frmGPS_Messung.Absteckwerte_mögliche_Bestimmungsarten)
        End Get
    End Property

    Public DialogResult As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.None
    Sub New(ByVal Modus As frmGPS_Messung.Absteckwerte_mögliche_Bestimmungsarten, ByVal Richtung As Double, ByVal GPS_Form As frmGPS_Messung)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Initialisierungen nach dem InitializeComponent() - Aufruf hinzufügen.
        Skalieren(Me)

        _GPS_Form = GPS_Form
        _gewählte_Richtung = Richtung

        ' The image and direction text are refreshed explicitly below rather than relying on the
        ' Changed handler.
        cmbAbsteckmodus.SelectedIndex = Modus
        Update_Image_zu_Absteckungsmodus()
        Update_Richtungsanzeige_beliebige_Achse(Richtung)
    End Sub

    Public Sub Start()
        Me.cmbAbsteckmodus.SetFocus()
    End Sub

#Region "Tastatureingaben"
    ''' <summary>
    ''' Called by the host with the key event. Escape cancels. Enter inside the detail view is left
    ''' to the control while a combobox item is selected but closed; otherwise it is consumed and
    ''' focus moves forward.
    ''' </summary>
    Public Sub KeyPress(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = ChrW(Keys.Escape) Then
            e.Handled = True
            cmdAbbrechen_Click(Nothing, Nothing)
        End If

        If e.KeyChar = ChrW(Keys.Enter) AndAlso Me.DetailView1.Focused Then
            If Detailview_Combobox_selektiert(DetailView1) Then
                If Not DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    Exit Sub
                End If
            End If
            e.Handled = True
            nächstes_Control()
        End If
    End Sub

    Public Sub KeyDown(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs)
        ' A key that the keyboard layout maps to TAB, other than the real Tab key, is replayed as
        ' a Tab keystroke, with Shift kept as "+", so it is then handled by the Tab branches
        ' below.
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
            Exit Sub
        End If
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If cmdOK.Enabled Then
                cmdOK_Click(cmdOK, New System.EventArgs)
            End If
        ElseIf e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then
            ' Down on an open combobox list is left to the list so the entry can change; Tab
            ' always moves on.
            If Me.DetailView1.Focused AndAlso e.KeyCode = Keys.Down Then 'Weiterschalten mit TAB 
                If Detailview_Combobox_selektiert(DetailView1) Then
                    If DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                        Exit Sub
                    End If
                End If
            End If
            nächstes_Control()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
            If Me.DetailView1.Focused AndAlso e.KeyCode = Keys.Up Then 'Weiterschalten mit TAB 
                If Detailview_Combobox_selektiert(DetailView1) Then
                    If DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                        Exit Sub
                    End If
                End If
            End If
            vorheriges_Control()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Forward cycle: OK, Cancel, mode combobox, start, end, OK. From the combobox the measure
    ''' buttons are skipped when they are disabled (mode other than index 3).
    ''' </summary>
    Private Sub nächstes_Control()
        If cmdOK.Focused Then
            Me.cmdAbbrechen.Focus()
        ElseIf Me.cmdAbbrechen.Focused Then
            Me.cmbAbsteckmodus.SetFocus()
        ElseIf Me.DetailView1.SelectedItem Is cmbAbsteckmodus Then
            If cmd_Messen_P1.Enabled Then
                cmd_Messen_P1.Focus()
            Else
                cmdOK.Focus()
            End If
        ElseIf cmd_Messen_P1.Focused Then
            cmd_Messen_P2.Focus()
        ElseIf cmd_Messen_P2.Focused Then
            cmdOK.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Reverse of nächstes_Control: from OK it goes back to the combobox when the end button is
    ''' disabled.
    ''' </summary>
    Private Sub vorheriges_Control()
        If cmdOK.Focused Then
            If cmd_Messen_P2.Enabled Then
                cmd_Messen_P2.Focus()
            Else
                Me.cmbAbsteckmodus.SetFocus()
            End If
        ElseIf Me.cmdAbbrechen.Focused Then
            cmdOK.Focus()
        ElseIf Me.DetailView1.SelectedItem Is cmbAbsteckmodus Then
            Me.cmdAbbrechen.Focus()
        ElseIf cmd_Messen_P1.Focused Then
            Me.cmbAbsteckmodus.SetFocus()
        ElseIf cmd_Messen_P2.Focused Then
            cmd_Messen_P1.Focus()
        End If
    End Sub
#End Region


    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmd_Messen_P1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Messen_P1.Click
        Cursor_Waitcursor()
        ' Uses the antenna height currently entered in the GPS form.
        _P1 = _GPS_Form.ermittle_Koordinaten_zu_aktueller_Position(CDbl(_GPS_Form.txtAntennenhöhe.Value))   'Keine Richtung und Entfernung bestimmen...
        Cursor_Default()
        ' An X of 0 is treated the same as no fix. The point is cleared and the direction display
        ' keeps its previous text.
        If _P1 Is Nothing OrElse _P1.X = 0 Then
            Messagebox_mit_Standardbuttons_anzeigen("Keine aktuelle Koordinate empfangen!" & Environment.NewLine &
                                                    Environment.NewLine &
                                                    "Bitte prüfen Sie die Verbindung zur Antenne.")
            _P1 = Nothing
            Exit Sub
        End If

        ' With only the start measured, this shows the hint to measure the end.
        Berechne_Richtung()
        cmd_Messen_P2.Focus()
    End Sub

    Private Sub cmd_Messen_P2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Messen_P2.Click
        Cursor_Waitcursor()
        _P2 = _GPS_Form.ermittle_Koordinaten_zu_aktueller_Position(CDbl(_GPS_Form.txtAntennenhöhe.Value))
        Cursor_Default()
        If _P2 Is Nothing OrElse _P2.X = 0 Then
            Messagebox_mit_Standardbuttons_anzeigen("Keine aktuelle Koordinate empfangen!" & Environment.NewLine &
                                                    Environment.NewLine &
                                                    "Bitte prüfen Sie die Verbindung zur Antenne.")
            _P2 = Nothing
            Exit Sub
        End If

        Berechne_Richtung()
        ' Sends focus to whichever point is still missing, so the points can be measured in either
        ' order.
        If _P1 Is Nothing Then
            cmd_Messen_P1.Focus()
        Else
            cmdOK.Focus()
        End If
    End Sub

    Private Sub Berechne_Richtung()
        ' Also reached when one point is missing; _gewählte_Richtung then keeps its earlier value.
        If _P1 Is Nothing AndAlso _P2 Is Nothing Then Exit Sub

        Dim Richtung_in_Bogen As Double
        Dim Strecke As Double

        If _P1 IsNot Nothing AndAlso _P2 IsNot Nothing Then
            ' Passes the start point first, so the direction runs from start to end. Strecke is
            ' filled but not used further.
            Richtungswinkel(Strecke, Richtung_in_Bogen, _P1.Y, _P1.X, _P2.Y, _P2.X)

            _gewählte_Richtung = Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(Richtung_in_Bogen)
            Update_Richtungsanzeige_beliebige_Achse(_gewählte_Richtung)
        Else
            If _P1 Is Nothing Then
                Update_Richtungsanzeige_beliebige_Achse(0, "bitte Start messen")
            Else
                Update_Richtungsanzeige_beliebige_Achse(0, "bitte Ende messen")
            End If
        End If
    End Sub

    Private Sub cmbAbsteckmodus_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbAbsteckmodus.Changed
        ' Only the mode at index 3 uses the two-point axis. For any other index the description,
        ' the direction line and both measure buttons are disabled.
        itmBeschreibung.Enabled = cmbAbsteckmodus.SelectedIndex = 3
        itmRichtung_berechnet.Enabled = cmbAbsteckmodus.SelectedIndex = 3
        cmd_Messen_P1.Enabled = cmbAbsteckmodus.SelectedIndex = 3
        cmd_Messen_P2.Enabled = cmbAbsteckmodus.SelectedIndex = 3
        ' A disabled item gets the detail view's disabled text colour, so the greyed-out state
        ' stays visible.
        itmRichtung_berechnet.LabelForeColor = If(itmRichtung_berechnet.Enabled, System.Drawing.Color.Black, DetailView1.DisabledForeColor)

        Update_Image_zu_Absteckungsmodus()
        DetailView1.Refresh()
    End Sub

    Private Sub Update_Image_zu_Absteckungsmodus()
        Try
            ' The image list is indexed by the same combobox index. A missing image or index -1
            ' only writes a debug message and leaves the old picture in place.
            picAbsteckmodus.Image = _GPS_Form.ImageList_Absteckmodi.Images(cmbAbsteckmodus.SelectedIndex)
            picAbsteckmodus.Refresh()
        Catch ex As Exception
            Debug.Print(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Builds the text on each call. Example: 123.456 gives "Richtung berechnet: 123.5 gon". A
    ''' value of exactly 0 shows "-", and a non-empty Hinweis replaces the number.
    ''' </summary>
    Private Sub Update_Richtungsanzeige_beliebige_Achse(ByVal Richtung As Double, Optional ByVal Hinweis As String = "")
        itmRichtung_berechnet.Text = "Richtung berechnet: "
        If Hinweis = "" Then
            If Richtung = 0 Then
                itmRichtung_berechnet.Text &= "-"
            Else
                itmRichtung_berechnet.Text &= Richtung.ToString("0.0") & " gon"
            End If
        Else
            itmRichtung_berechnet.Text &= Hinweis
        End If
    End Sub

End Class
