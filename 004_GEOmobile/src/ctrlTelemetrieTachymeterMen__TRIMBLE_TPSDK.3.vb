Partial Public Class ctrlTelemetrieTachymeterMenü_TRIMBLE_TPSDK
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns True when no prism lock is active, or when the user confirms with OK, in which case
    ''' Lock_aufheben runs first. It returns False only when a lock is active and the dialog is
    ''' closed with anything other than OK. The joystick handlers use this to decide whether to
    ''' change speed.
    ''' </summary>
    Private Function Lock_aufheben_Abfrage() As Boolean
        If _Lockstatus_ein = True Then
            Select Case Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Prisma ist momentan eingeloggt!" & Environment.NewLine & Environment.NewLine & "Bindung aufheben?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
                Case MsgBoxResult.Ok
                    Lock_aufheben()
                    Return True
                Case Else
                    Return False

            End Select
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Sets the tracklight row: the header shows EIN on green or AUS on red, and the button caption
    ''' switches to the opposite action. Zeige_ATR_Status and Zeige_Laserpointer_Status use the same
    ''' pattern.
    ''' </summary>
    Private Sub Zeige_Tracklight_Status(ByVal Status As Boolean)
        If Status = True Then
            Me.HeaderTracklight2.Text = "EIN"
            Me.HeaderTracklight2.TextBackColor = Color.Green
            Me.cmdTracklight.Text = "ausschal&ten"
        Else
            Me.HeaderTracklight2.Text = "AUS"
            Me.HeaderTracklight2.TextBackColor = Color.Red
            Me.cmdTracklight.Text = "einschal&ten"
        End If
    End Sub

    ''' <summary>
    ''' No driver status is checked, so the display and _Tracklight_ein are set to off
    ''' unconditionally. No return value is assigned, so callers receive 0.
    ''' </summary>
    Private Function Tracklight_ausschalten() As Integer
        Tachymetertreiber.Tracklight_An_Aus(False)
        Call Zeige_Tracklight_Status(False)
        _Tracklight_ein = False
    End Function

    ''' <summary>
    ''' The toggle direction comes from _Tracklight_ein and not from a driver query, so the flag
    ''' must match the instrument. Deaktiviere_Joystick also clears it. The handler returns at once
    ''' when the driver reports no tracklight support.
    ''' </summary>
    Private Sub cmdTracklight_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdTracklight.Clicked
        If Tachymetertreiber.unterstützt_Tracklight = False Then Exit Sub
        Call Winkelmessung_auf_Abschluss_warten(False)
        If _Tracklight_ein = True Then
            Call Ctrl_Enabled(False, "schalte Tracklight aus...")
            Call Tracklight_ausschalten()
            Call Ctrl_Enabled(True)
        Else
            Call Ctrl_Enabled(False, "schalte Tracklight ein...")
            Tachymetertreiber.Tracklight_An_Aus(True)
            Call Zeige_Tracklight_Status(True)
            _Tracklight_ein = True
            Call Ctrl_Enabled(True)
        End If
        ' Both branches reach this line, so the angle timer stopped by the wait above is always
        ' restarted once the support check has passed.
        Call Winkelmessung_Timer_starten()
    End Sub


    Private Sub Zeige_ATR_Status(ByVal Status As Boolean)
        If Status = True Then
            HeaderATR2.Text = "EIN"
            HeaderATR2.TextBackColor = Color.Green
            cmdATR.Text = "aussch&alten"
        Else
            HeaderATR2.Text = "AUS"
            HeaderATR2.TextBackColor = Color.Red
            cmdATR.Text = "einsch&alten"
        End If
    End Sub

    ''' <summary>
    ''' Unlike the tracklight and laser handlers, this one checks the driver status. Any nonzero
    ''' value shows the code and leaves _ATR_ein and the header unchanged, so the next press tries
    ''' the same direction again. Example: ATR is off and the driver returns 5, so "Fehler (ATR
    ''' ein): 5" appears and the flag stays False.
    ''' </summary>
    Private Sub cmdATR_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdATR.Clicked
        Call Winkelmessung_auf_Abschluss_warten(False)
        If Tachymetertreiber.unterstützt_ATR_Automatik = False Then Exit Sub
        If _ATR_ein = True Then
            Call Ctrl_Enabled(False, "schalte ATR aus...")
            Dim Status As Integer
            Status = Tachymetertreiber.ATR_Anzielhilfe_An_Aus(False)
            If Status <> 0 Then
                Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (ATR aus): " & CStr(Status), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Else
                Call Zeige_ATR_Status(False)
                _ATR_ein = False
            End If
            Call Ctrl_Enabled(True)
        Else
            Call Ctrl_Enabled(False, "schalte ATR ein...")
            Dim Status As Integer
            Status = Tachymetertreiber.ATR_Anzielhilfe_An_Aus(True)
            If Status <> 0 Then
                Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (ATR ein): " & CStr(Status), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Else
                Call Zeige_ATR_Status(True)
                _ATR_ein = True
            End If
            Call Ctrl_Enabled(True)
        End If
        Call Winkelmessung_Timer_starten()
    End Sub


    Private Sub Zeige_Laserpointer_Status(ByVal Status As Boolean)
        If Status = True Then
            Me.HeaderLaserpointer2.Text = "EIN"
            Me.HeaderLaserpointer2.TextBackColor = Color.Green
            Me.cmdLaserpointer.Text = "ausschalt&en"
        Else
            Me.HeaderLaserpointer2.Text = "AUS"
            Me.HeaderLaserpointer2.TextBackColor = Color.Red
            Me.cmdLaserpointer.Text = "einschalt&en"
        End If
    End Sub

    ''' <summary>
    ''' Works like the tracklight toggle: the direction depends on _Laserpointer_ein, no driver
    ''' status is checked, and both branches show the same status text.
    ''' </summary>
    Private Sub cmdLaserpointer_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdLaserpointer.Clicked
        If Tachymetertreiber.unterstützt_Laserpointer = False Then Exit Sub
        Call Winkelmessung_auf_Abschluss_warten(False)
        If _Laserpointer_ein = True Then
            Call Ctrl_Enabled(False, "(de-)aktiviere Laserpointer...")
            Tachymetertreiber.Laserpointer_An_Aus(False)
            Call Zeige_Laserpointer_Status(False)
            _Laserpointer_ein = False
            Call Ctrl_Enabled(True)
        Else
            Call Ctrl_Enabled(False, "(de-)aktiviere Laserpointer...")
            Tachymetertreiber.Laserpointer_An_Aus(True)
            Call Zeige_Laserpointer_Status(True)
            _Laserpointer_ein = True
            Call Ctrl_Enabled(True)
        End If
        Call Winkelmessung_Timer_starten()
    End Sub

    ''' <summary>
    ''' Each press changes the speed by one step: Left lowers HzSpeed, Right raises it, Up lowers
    ''' VSpeed and Down raises it. Example: with HzSpeed at 0, two Left presses give -2 and one
    ''' Right press then gives -1. If a lock is active and the user declines to release it, the
    ''' empty If branch leaves the speed unchanged.
    ''' </summary>
    Private Sub cmdJoystick_Links_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdJoystick_Links.Click
        If Lock_aufheben_Abfrage() = False Then
        Else
            _Joystick_Aktiv = True
            HzSpeed = HzSpeed - 1
        End If

        ' Page 2 is shown in either case, including when the keyboard handler calls this method.
        Me.DetailView1.CurrentPageIndex = 2
    End Sub

    Private Sub cmdJoystick_Rechts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdJoystick_Rechts.Click
        If Lock_aufheben_Abfrage() = False Then
        Else
            _Joystick_Aktiv = True
            HzSpeed = HzSpeed + 1
        End If

        Me.DetailView1.CurrentPageIndex = 2
    End Sub

    Private Sub cmdJoystick_Unten_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdJoystick_Unten.Click
        If Lock_aufheben_Abfrage() = False Then
        Else
            _Joystick_Aktiv = True
            VSpeed = VSpeed + 1
        End If

        Me.DetailView1.CurrentPageIndex = 2
    End Sub

    Private Sub cmdJoystick_Oben_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdJoystick_Oben.Click
        If Lock_aufheben_Abfrage() = False Then
        Else
            _Joystick_Aktiv = True
            VSpeed = VSpeed - 1
        End If

        Me.DetailView1.CurrentPageIndex = 2
    End Sub

    ''' <summary>
    ''' A tap on one of the four value items is turned into a letter key. The letters match the
    ''' cases in ctrlTelemetrieTachymeterMenü_KeyPress: D for pressure, T for temperature, H and V
    ''' for the search sectors. ItemCombobox_MideVo items are skipped and keep their selection.
    ''' </summary>
    Private Sub DetailView1_ItemClick(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemClick
        If TypeOf e.item Is ItemCombobox_MideVo Then Exit Sub

        If e.item Is txtLuftdruck Then
            Funktionen.SendKeys("D")
            Call Application.DoEvents()
        ElseIf e.item Is txtTemperatur Then
            Funktionen.SendKeys("T")
            Call Application.DoEvents()
        ElseIf e.item Is txtSuchsektor_H Then
            Funktionen.SendKeys("H")
            Call Application.DoEvents()
        ElseIf e.item Is txtSuchsektor_V Then
            Funktionen.SendKeys("V")
            Call Application.DoEvents()
        Else
        End If

        ' Clearing SelectedItem leaves no item highlighted after any tap that is not on a
        ' combobox.
        Me.DetailView1.SelectedItem = Nothing
    End Sub

    ''' <summary>
    ''' Same rule as ItemClick: when any item other than a combobox gains focus, the selection is
    ''' dropped.
    ''' </summary>
    Private Sub DetailView1_ItemGotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemGotFocus
        If TypeOf e.item Is ItemCombobox_MideVo Then Exit Sub
        Me.DetailView1.SelectedItem = Nothing
    End Sub

    ''' <summary>
    ''' Shared KeyDown handler for the DetailView, the four joystick buttons and the control itself.
    ''' After normalisation by Tastaturbelegung.Bereinige_Keycode, F8 and F9 switch DetailView tabs,
    ''' passing False and True respectively. F10 runs the close handler only while cmdSchließen is
    ''' enabled.
    ''' </summary>
    Private Sub ctrlTelemetrieTachymeterMenü_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DetailView1.KeyDown, cmdJoystick_Oben.KeyDown, cmdJoystick_Links.KeyDown, cmdJoystick_Rechts.KeyDown, cmdJoystick_Unten.KeyDown, Me.KeyDown

        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F8 Then
            e.Handled = True

            'Detailview-Reiter per F-Taste wechseln:
            Funktionen.Detailview_Reiter_per_F_Taste_wechseln(Me.DetailView1, False)
            Exit Sub

        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F9 Then
            e.Handled = True

            'Detailview-Reiter per F-Taste wechseln:
            Funktionen.Detailview_Reiter_per_F_Taste_wechseln(Me.DetailView1, True)
            Exit Sub

        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If Me.cmdSchließen.Enabled = True Then
                Call cmdSchließen_Click(Me.cmdSchließen, New System.EventArgs)
            End If
            Exit Sub
        End If

        ' Only on page 2 are the arrow keys and Tab captured as joystick moves: Down or Tab moves
        ' down, Up or Shift+Tab moves up, and Left and Right move horizontally. Focus first moves
        ' to the matching button. On other pages these keys are not marked handled.
        If e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift = False) Then
            'Key_Down__bzw__Key_Tab:
            If DetailView1.CurrentPageIndex = 2 Then
                e.Handled = True
                If cmdJoystick_Unten.Enabled = True Then
                    Me.DetailView1.CurrentPageIndex = 2
                    Me.cmdJoystick_Unten.Focus()
                    Call cmdJoystick_Unten_Click(Me.cmdJoystick_Unten, New System.EventArgs)
                End If
            End If

        ElseIf e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift = True) Then
            'Key_Up__bzw__Umschalt_Key_Tab:
            If DetailView1.CurrentPageIndex = 2 Then
                e.Handled = True
                If cmdJoystick_Oben.Enabled = True Then
                    Me.DetailView1.CurrentPageIndex = 2
                    Me.cmdJoystick_Oben.Focus()
                    Call cmdJoystick_Oben_Click(Me.cmdJoystick_Oben, New System.EventArgs)
                End If
            End If
        ElseIf e.KeyCode = Keys.Left Then
            'Key_Left:
            If DetailView1.CurrentPageIndex = 2 Then
                e.Handled = True
                If cmdJoystick_Links.Enabled = True Then
                    Me.DetailView1.CurrentPageIndex = 2
                    Me.cmdJoystick_Links.Focus()
                    Call Me.cmdJoystick_Links_Click(Me.cmdJoystick_Links, New System.EventArgs)
                End If
            End If
        ElseIf e.KeyCode = Keys.Right Then
            'Key_Right:
            If DetailView1.CurrentPageIndex = 2 Then
                e.Handled = True
                If cmdJoystick_Rechts.Enabled = True Then
                    Me.DetailView1.CurrentPageIndex = 2
                    Me.cmdJoystick_Rechts.Focus()
                    Call Me.cmdJoystick_Rechts_Click(Me.cmdJoystick_Rechts, New System.EventArgs)
                End If
            End If
        ElseIf e.KeyCode = Keys.Escape Then
            'Abbrechen:
            e.Handled = True
            ' Escape cancels a running prism search by passing "cancel" to the driver and clearing
            ' _Prismensuche_läuft. When no search is running, the key is only swallowed.
            If _Prismensuche_läuft = True Then
                Call Tachymetertreiber.Prismensuche("cancel")
                _Prismensuche_läuft = False
            End If
        Else
        End If
    End Sub

    ''' <summary>
    ''' The DetailView receives focus before ItemPPM2 is selected and focused inside it.
    ''' </summary>
    Public Sub Fokus_LockStatus()
        Me.DetailView1.Focus()
        Me.DetailView1.SelectedItem = Me.ItemPPM2
        Me.ItemPPM2.SetFocus()
    End Sub

    ''' <summary>
    ''' Index 0 goes to ItemPPM2 through Fokus_LockStatus. Any other index is passed, together with
    ''' False and False, to the helper that selects an item on that page.
    ''' </summary>
    Public Sub Fokus_Seite(ByVal SeitenIndex As Integer)
        If SeitenIndex = 0 Then
            Call Fokus_LockStatus()
        Else
            Me.DetailView1.Focus()
            Call Funktionen.Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(Me.DetailView1, False, False, SeitenIndex)
        End If
    End Sub

    ''' <summary>
    ''' Accepts either a fraction or a percentage: values above 1 are divided by 100, and negative
    ''' values become 0. Examples: 85 gives 0.85, a green gradient and bar value 85; 0.4 gives
    ''' yellow to dark green and 40; 0.25 gives pink to dark red and 25; -3 gives 0, red, and 0.
    ''' Exactly 1 is treated as a fraction and gives 100.
    ''' </summary>
    Private Sub Zeige_Batteriestatus(ByVal Status As Double)
        If Tachymetertreiber.unterstützt_Batteriestatus = False Then Exit Sub
        Dim intStatus As Integer
        If Status > 1 Then
            Status /= 100
        ElseIf Status < 0 Then
            Status = 0
        End If
        If Status > 0.5 Then
            pbBatterie.BarGradientColor.StartColor = Color.LimeGreen
            pbBatterie.BarGradientColor.EndColor = Color.DarkGreen
        ElseIf Status >= 0.3 Then
            pbBatterie.BarGradientColor.StartColor = Color.Yellow
            pbBatterie.BarGradientColor.EndColor = Color.DarkGreen
        Else
            pbBatterie.BarGradientColor.StartColor = Color.LightPink
            pbBatterie.BarGradientColor.EndColor = Color.DarkRed
        End If
        ' CInt rounds to the nearest whole number, with ties going to the even number.
        intStatus = CInt(Status * 100)
        pbBatterie.Value = intStatus
        pbBatterie.Visible = True
    End Sub

    ''' <summary>
    ''' Before the driver call, the sectors are read from the registry (default "100" each) into the
    ''' instrument parameters. Then the joystick is stopped, any lock is released and the current
    ''' settings are saved, in that order.
    ''' </summary>
    Private Sub cmdPrismensuche_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPrismensuche.Clicked
        If Tachymetertreiber.unterstützt_Powersearch = False Then Exit Sub
        Call Winkelmessung_auf_Abschluss_warten(False)
        Call Ctrl_Enabled(False, "Prisma wird gesucht...")
        _Prismensuche_läuft = True

        Global.NorbeTia.Tachymeter.Parameter.Spezielle_Einstellung(Global.NorbeTia.Tachymeter.Parameter.eSpezielle_Einstellung.Prismensuche_Sektor_H) = Funktionen.RegRead_MIDEVO("Prismensuche", "Sektor_H", "100")
        Global.NorbeTia.Tachymeter.Parameter.Spezielle_Einstellung(Global.NorbeTia.Tachymeter.Parameter.eSpezielle_Einstellung.Prismensuche_Sektor_V) = Funktionen.RegRead_MIDEVO("Prismensuche", "Sektor_V", "100")

        Call Deaktiviere_Joystick()
        Call Lock_aufheben()
        Call Speichere_aktuelle_Einstellungen()

        Dim Status As Integer
        Status = Tachymetertreiber.Prismensuche(String.Empty)
        ' On status 0 the lock flag and display are set and the method returns early.
        ' Ctrl_Enabled(True) and Winkelmessung_Timer_starten are therefore not called here, and
        ' _Prismensuche_läuft stays True.
        If Status = 0 Then
            _Lockstatus_ein = True
            Call Zeige_Lockstatus(True)
            ist_Abgebrochen = True
            Exit Sub
        ElseIf Status <> -2 Then
            Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Prisma nicht gefunden / Fehler: " & CStr(Status), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End If
        _Prismensuche_läuft = False
        Call Ctrl_Enabled(True)
        Call Winkelmessung_Timer_starten()
    End Sub

    ''' <summary>
    ''' Sends speed 0/0, resets HzSpeed and VSpeed while _Joystick_Aktiv is False, then switches
    ''' joystick mode off. The tracklight display and flag are cleared without a tracklight command
    ''' to the driver. Only the status of Joystick_An_Aus is returned, because it overwrites the
    ''' status of the speed command.
    ''' </summary>
    Private Function Deaktiviere_Joystick() As Integer
        Call Winkelmessung_auf_Abschluss_warten(False)
        Dim Status As Integer

        Status = Tachymetertreiber.Joystick_Geschwindigkeit_ändern(0, 0)

        _Joystick_Aktiv = False
        HzSpeed = 0
        VSpeed = 0
        _Joystick_Aktiv = True

        Status = Tachymetertreiber.Joystick_An_Aus(False)
        _Joystick_verbunden = False
        Call Zeige_Tracklight_Status(False)
        _Tracklight_ein = False
        Call System.Threading.Thread.Sleep(100)
        Call Winkelmessung_Timer_starten()
        Return Status
    End Function

    ''' <summary>
    ''' A negative status shows the no-connection message. Status 0 and 1793 show nothing. Any other
    ''' value shows the error text with its code. Page 2 is set again after Ctrl_Enabled has
    ''' restored focus.
    ''' </summary>
    Private Sub cmdJoystick_Stop_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdJoystick_Stop.Clicked
        Call Ctrl_Enabled(False, "deaktiviere Joystick...")
        Dim Status As Integer = Deaktiviere_Joystick()
        If Status < 0 Then
            Call Messagebox_keine_Verbindung(Status)
        ElseIf Status <> 0 AndAlso Status <> 1793 Then
            Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Deaktivierung der Joystickfunktion: " & CStr(Status), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End If
        Call Ctrl_Enabled(True)
        Me.DetailView1.CurrentPageIndex = 2
    End Sub

    ''' <summary>
    ''' Runs the same prism search as cmdPrismensuche with Nothing as sender; that handler uses
    ''' neither argument.
    ''' </summary>
    Private Sub cmdJoystick_Prisma_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdJoystick_Prisma.Clicked
        cmdPrismensuche_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
    End Sub

    ''' <summary>
    ''' Wraps driver calls. When disabling, it shows the wait cursor and remembers one focus target:
    ''' a focused joystick button in _zuletzt_selektierter_Button, otherwise the selected DetailView
    ''' item. When enabling, it restores the item if it is still enabled, otherwise the button,
    ''' otherwise a default item. Calls must come in disable/enable pairs, because a second disable
    ''' overwrites the stored focus. If Statustext is omitted, "Bereit" is shown.
    ''' </summary>
    Private Sub Ctrl_Enabled(ByVal Enabled As Boolean, Optional ByVal Statustext As String = "Bereit")
        If Enabled = False Then
            Call Funktionen.Cursor_Waitcursor()
            If Not Me.cmdJoystick_Links.Focused AndAlso Not Me.cmdJoystick_Rechts.Focused AndAlso Not Me.cmdJoystick_Oben.Focused AndAlso Not Me.cmdJoystick_Unten.Focused Then
                _zuletzt_selektierter_Button = Nothing
                _zuletzt_selektiertes_Item = Me.DetailView1.SelectedItem
            Else
                If Me.cmdJoystick_Links.Focused Then
                    _zuletzt_selektierter_Button = Me.cmdJoystick_Links
                ElseIf Me.cmdJoystick_Oben.Focused Then
                    _zuletzt_selektierter_Button = Me.cmdJoystick_Oben
                ElseIf Me.cmdJoystick_Rechts.Focused Then
                    _zuletzt_selektierter_Button = Me.cmdJoystick_Rechts
                ElseIf Me.cmdJoystick_Unten.Focused Then
                    _zuletzt_selektierter_Button = Me.cmdJoystick_Unten
                Else
                    'Bleibt unverändert...
                End If
                _zuletzt_selektiertes_Item = Nothing
            End If
        End If
        ' The enabled state is applied to the DetailView, the speed scrollbar and all four
        ' joystick buttons. Refresh and DoEvents repaint the panel before the caller's driver
        ' command runs.
        Me.DetailView1.Enabled = Enabled
        Me.DetailView1.Refresh()
        Me.HScrollBar_Joystick_Geschwindigkeit.Enabled = Enabled
        Me.cmdJoystick_Links.Enabled = Enabled
        Me.cmdJoystick_Oben.Enabled = Enabled
        Me.cmdJoystick_Rechts.Enabled = Enabled
        Me.cmdJoystick_Unten.Enabled = Enabled
        Me.lbStatus.Text = Statustext
        Call Application.DoEvents()
        If Enabled = True Then
            Call Funktionen.Cursor_Default()
            If _zuletzt_selektiertes_Item IsNot Nothing Then
                If _zuletzt_selektiertes_Item.Enabled = True Then
                    Me.DetailView1.SelectedItem = _zuletzt_selektiertes_Item
                    Me.DetailView1.Focus()
                    _zuletzt_selektiertes_Item.SetFocus()
                Else
                    ' If the stored item has been disabled in the meantime, the helper is called
                    ' with -1 to select an item on the current page instead.
                    Call Funktionen.Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(Me.DetailView1, False, False, -1)
                End If
            ElseIf _zuletzt_selektierter_Button IsNot Nothing Then
                ' Page 2 is shown before the stored button is focused, so the button is on the
                ' visible page.
                Me.DetailView1.CurrentPageIndex = 2
                If _zuletzt_selektierter_Button Is Me.cmdJoystick_Links Then
                    Me.cmdJoystick_Links.Focus()
                ElseIf _zuletzt_selektierter_Button Is Me.cmdJoystick_Oben Then
                    Me.cmdJoystick_Oben.Focus()
                ElseIf _zuletzt_selektierter_Button Is Me.cmdJoystick_Rechts Then
                    Me.cmdJoystick_Rechts.Focus()
                ElseIf _zuletzt_selektierter_Button Is Me.cmdJoystick_Unten Then
                    Me.cmdJoystick_Unten.Focus()
                Else
                    'Bleibt unberücksichtigt!
                End If
            Else
                Call Funktionen.Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(Me.DetailView1, False, False, -1)
            End If
            Call Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Letter shortcuts are case-insensitive through Char.ToLower and tied to pages: P, T and D on
    ''' page 0; G, S, R, A, E and N on page 1; P, S or Enter, H and V on page 2. Escape works on any
    ''' page. A matched key is marked handled even when its page does not match and nothing happens.
    ''' </summary>
    Private Sub ctrlTelemetrieTachymeterMenü_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DetailView1.KeyPress, cmdJoystick_Oben.KeyPress, cmdJoystick_Links.KeyPress, cmdJoystick_Rechts.KeyPress, cmdJoystick_Unten.KeyPress, Me.KeyPress

        Select Case Char.ToLower(e.KeyChar)
            Case Char.ToLower(CChar("P"))
                'Prisma wechseln:
                e.Handled = True
                If Me.DetailView1.CurrentPageIndex = 0 Then
                    If Me.cmbPrisma.Items.Length > 0 Then
                        Me.cmbPrisma.SetFocus(False)
                        ' Cycles through the prism list; with 3 items the index goes 0, 1, 2, then
                        ' back to 0. An index of -1 moves to 0.
                        If Me.cmbPrisma.SelectedIndex < Me.cmbPrisma.Items.Length - 1 Then
                            Me.cmbPrisma.SelectedIndex += 1
                        Else
                            Me.cmbPrisma.SelectedIndex = 0
                        End If
                        Call Me.DetailView1.UpdateControl()
                        Me.DetailView1.SelectedItem = Nothing
                    End If
                ElseIf Me.DetailView1.CurrentPageIndex = 2 Then
                    'Prisma wechseln 2:
                    If Me.cmdJoystick_Prisma.Enabled = True Then
                        Me.DetailView1.SelectedItem = Me.cmdJoystick_Prisma
                        Call Me.cmdJoystick_Prisma_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                End If
            Case Char.ToLower(CChar("T"))
                'Temperatur ändern:
                e.Handled = True
                If Me.DetailView1.CurrentPageIndex = 0 Then
                    ' The dialog starts with the current value, and empty or non-numeric input
                    ' changes nothing. CInt rounds decimals and throws on values outside the
                    ' Integer range; the empty Catch discards that, so the value and registry stay
                    ' untouched. On success the value is written under PPM/Temperatur and
                    ' PPM_aktualisieren is called.
                    Dim strVorgabeWert As String = Funktionen.Inputbox("Temperatur in °C", False, Me.txtTemperatur.Text, "", False, Nothing, 0, True)
                    Try
                        If strVorgabeWert.Trim <> String.Empty AndAlso IsNumeric(strVorgabeWert) Then
                            Me.txtTemperatur.Value = CInt(strVorgabeWert)
                            Call Funktionen.RegWrite_MIDEVO("PPM", "Temperatur", Me.txtTemperatur.Text)
                            Call PPM_aktualisieren()
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Case Char.ToLower(CChar("D"))
                'Luftdruck ändern:
                e.Handled = True
                If Me.DetailView1.CurrentPageIndex = 0 Then
                    ' Same flow as temperature, written under PPM/Luftdruck and followed by
                    ' PPM_aktualisieren.
                    Dim strVorgabeWert As String = Funktionen.Inputbox("Luftdruck in hPa", False, Me.txtLuftdruck.Text, "", False, Nothing, 0, True)
                    Try
                        If strVorgabeWert.Trim <> String.Empty AndAlso IsNumeric(strVorgabeWert) Then
                            Me.txtLuftdruck.Value = CInt(strVorgabeWert)
                            Call Funktionen.RegWrite_MIDEVO("PPM", "Luftdruck", Me.txtLuftdruck.Text)
                            Call PPM_aktualisieren()
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Case Char.ToLower(CChar("G"))
                'Lockstatus toggeln:
                e.Handled = True
                If Me.DetailView1.CurrentPageIndex = 1 Then
                    If Me.cmdLockStatus.Enabled = True Then
                        Me.DetailView1.SelectedItem = Me.cmdLockStatus
                        Call cmdLockStatus_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                End If
            ' On page 2, S and Enter both stop the joystick. On page 1 only S toggles the
            ' tracklight and Enter does nothing. ToLower leaves vbCr unchanged.
            Case Char.ToLower(CChar("S")), Char.ToLower(CChar(vbCr))
                'Joystick-Stop:
                e.Handled = True
                If Me.DetailView1.CurrentPageIndex = 2 Then
                    If Me.cmdJoystick_Stop.Enabled = True Then
                        Me.DetailView1.SelectedItem = Me.cmdJoystick_Stop
                        Call cmdJoystick_Stop_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                ElseIf Me.DetailView1.CurrentPageIndex = 1 Then
                    If Char.ToLower(e.KeyChar) = Char.ToLower(CChar("S")) Then
                        If Me.cmdTracklight.Enabled = True Then
                            Me.DetailView1.SelectedItem = Me.cmdTracklight
                            Call cmdTracklight_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                        End If
                    End If
                End If
            Case Char.ToLower(CChar("R"))
                'Prismensuche:
                e.Handled = True
                If Me.DetailView1.CurrentPageIndex = 1 Then
                    If Me.cmdPrismensuche.Enabled = True Then
                        Me.DetailView1.SelectedItem = Me.cmdPrismensuche
                        Call cmdPrismensuche_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                End If
            Case Char.ToLower(CChar("A"))
                'ATR (toggeln):
                e.Handled = True
                If Me.DetailView1.CurrentPageIndex = 1 Then
                    If Me.cmdATR.Enabled = True Then
                        Me.DetailView1.SelectedItem = Me.cmdATR
                        Call cmdATR_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                End If
            Case Char.ToLower(CChar("E"))
                'Laserpointer (toggeln):
                e.Handled = True
                If Me.DetailView1.CurrentPageIndex = 1 Then
                    If Me.cmdLaserpointer.Enabled = True Then
                        Me.DetailView1.SelectedItem = Me.cmdLaserpointer
                        Call cmdLaserpointer_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                End If
            Case Char.ToLower(CChar("N"))
                'Autolock (toggeln):
                e.Handled = True
                If Me.DetailView1.CurrentPageIndex = 1 Then
                    If Me.cmdAutoLock.Enabled = True Then
                        Me.DetailView1.SelectedItem = Me.cmdAutoLock
                        Call cmdAutoLock_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                End If
            Case Char.ToLower(CChar("H"))
                'Suchsektor horizontal:
                e.Handled = True
                If Me.DetailView1.CurrentPageIndex = 2 Then
                    ' Stored under Prismensuche/Sektor_H, the key that cmdPrismensuche_Clicked
                    ' reads before each search. There is no PPM update. The same applies to
                    ' Sektor_V below.
                    Dim strEingabe As String = Funktionen.Inputbox("Suchsektor horizontal (in Gon)", False, Me.txtSuchsektor_H.Text, "", False, Nothing, 0, True)
                    Try
                        If strEingabe.Trim <> String.Empty AndAlso IsNumeric(strEingabe) Then
                            Me.txtSuchsektor_H.Value = CInt(strEingabe)
                            Call Funktionen.RegWrite_MIDEVO("Prismensuche", "Sektor_H", Me.txtSuchsektor_H.Text)
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Case Char.ToLower(CChar("V"))
                'Suchsektor vertikal:
                e.Handled = True
                If Me.DetailView1.CurrentPageIndex = 2 Then
                    Dim strEingabe As String = Funktionen.Inputbox("Suchsektor vertikal (in Gon)", False, Me.txtSuchsektor_V.Text, "", False, Nothing, 0, True)
                    Try
                        If strEingabe.Trim <> String.Empty AndAlso IsNumeric(strEingabe) Then
                            Me.txtSuchsektor_V.Value = CInt(strEingabe)
                            Call Funktionen.RegWrite_MIDEVO("Prismensuche", "Sektor_V", Me.txtSuchsektor_V.Text)
                        End If
                    Catch ex As Exception
                    End Try
                End If
            ' Escape here turns off CtrlLibelle1 and sets _ist_abgebrochen. Cancelling a running
            ' prism search is done in the KeyDown handler.
            Case Char.ToLower(Chr(27))
                'Abbrechen:
                e.Handled = True
                Me.CtrlLibelle1.Aktiv = False
                _ist_abgebrochen = True

            Case Else
                'nicht behandelte Tasten...
        End Select
    End Sub

End Class
