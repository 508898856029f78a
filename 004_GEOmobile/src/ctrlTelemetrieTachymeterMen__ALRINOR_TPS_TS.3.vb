' Drives a paged instrument menu for a tachymeter from keys and buttons. Page 0 holds lock, search
' and light functions, page 1 the prism and atmosphere settings, page 2 the level, page 3 the
' joystick with angle readout and page 4 the camera image. Key handlers route shortcuts into the
' click handlers, and each long driver call is wrapped in Ctrl_Enabled(False, text) …
' Ctrl_Enabled(True), which locks the UI, shows a status text and restores focus afterwards. The
' fields _Lockstatus_ein, _zuletzt_selektiertes_Item/_Button and _Winkelmessung_läuft are shared
' across these handlers. The cmbPrisma entries stay index-parallel to _Prismen.
Option Explicit On
Option Strict On

Imports System.Threading

Imports NorbeTia
Imports NorbeTia.Tachymeter
Imports NorbeTia.Basis
Imports NorbeTia.Basis.Funktionen
Imports Resco.Controls.DetailView

Partial Public Class ctrlTelemetrieTachymeterMenü_ALRINOR_TPS_TS
    Inherits UserControl

    ''' <summary>
    ''' Tritt ein, sodass der Anwender das Menü per Tastatursteuerung durchsteuern kann.
    ''' </summary>
    Private Sub ctrlTelemetrieTachymeterMenü_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DetailView1.KeyDown, cmdJoystick_Oben.KeyDown, cmdJoystick_Links.KeyDown, cmdJoystick_Rechts.KeyDown, cmdJoystick_Unten.KeyDown, Me.KeyDown

        'Reiterwechsel per Funktionstaste
        With Tastaturbelegung
            ' Function keys are checked first and end the handler, so F8–F10 never fall through to
            ' the arrow and Tab logic below.
            Select Case .Bereinige_Keycode(e.KeyCode)
                Case .Taste_F8
                    e.Handled = True
                    Funktionen.Detailview_Reiter_per_F_Taste_wechseln(DetailView1, False)
                    Exit Sub
                Case .Taste_F9
                    e.Handled = True
                    Funktionen.Detailview_Reiter_per_F_Taste_wechseln(DetailView1, True)
                    Exit Sub
                Case .Taste_F10
                    e.Handled = True
                    If cmdSchließen.Enabled Then cmdSchließen_Click(cmdSchließen, New EventArgs)
                    Exit Sub
            End Select
        End With

        ' On any page except 1, Down or Tab is consumed and, when the down button is enabled,
        ' jumps to page 3 and fires a down step. On page 1 the key is left unhandled so normal
        ' field navigation keeps working.
        If e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then
            If DetailView1.CurrentPageIndex <> 1 Then
                e.Handled = True
                If cmdJoystick_Unten.Enabled Then
                    DetailView1.CurrentPageIndex = 3
                    cmdJoystick_Unten.Focus()
                    cmdJoystick_Unten_Click(cmdJoystick_Unten, New EventArgs)
                End If
            End If
        End If

        ' Mirrors the Down/Tab branch with Up or Shift+Tab, driving the up button instead.
        If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
            If DetailView1.CurrentPageIndex <> 1 Then
                e.Handled = True
                If cmdJoystick_Oben.Enabled Then
                    DetailView1.CurrentPageIndex = 3
                    cmdJoystick_Oben.Focus()
                    cmdJoystick_Oben_Click(cmdJoystick_Oben, New EventArgs)
                End If
            End If
        End If

        ' Left and Right have no Tab equivalent. Otherwise they follow the same page-1 exception
        ' and jump to page 3.
        If e.KeyCode = Keys.Left AndAlso DetailView1.CurrentPageIndex <> 1 Then
            e.Handled = True
            If cmdJoystick_Links.Enabled Then
                DetailView1.CurrentPageIndex = 3
                cmdJoystick_Links.Focus()
                cmdJoystick_Links_Click(cmdJoystick_Links, New EventArgs)
            End If
        End If


        If e.KeyCode = Keys.Right AndAlso DetailView1.CurrentPageIndex <> 1 Then
            e.Handled = True
            If cmdJoystick_Rechts.Enabled Then
                DetailView1.CurrentPageIndex = 3
                cmdJoystick_Rechts.Focus()
                cmdJoystick_Rechts_Click(cmdJoystick_Rechts, New EventArgs)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fokussiert in diesem Control die Schaltfläche zum Entfernen von Prismenzielungen.
    ''' </summary>
    Public Sub Fokus_LockStatus()
        ' The DetailView gets focus before the item is selected and focused; focusing the item
        ' alone would not move keyboard input into the view.
        DetailView1.Focus()
        DetailView1.SelectedItem = cmdLockStatus
        cmdLockStatus.SetFocus()
    End Sub

    ''' <summary>
    ''' Runs the L-direction search synchronously and reports the lock flag afterwards. The handler
    ''' only sets the flag to True on success, so on failure the result is whatever value
    ''' Lock_aufheben and earlier code left in it.
    ''' </summary>
    Public Function Prismensuche() As Boolean

        cmdPowersearch_L_Clicked(cmdPowersearch_L, New ItemEventArgs)

        Return _Lockstatus_ein

    End Function

    ''' <summary>
    ''' The three search handlers share one sequence: lock the UI, stop the joystick, release any
    ''' lock, search with a direction code, then unlock the UI. A driver result of 0 means success
    ''' and sets the lock flag; any other value is shown to the user as an error code.
    ''' </summary>
    Private Sub cmdPowersearch_L_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPowersearch_L.Clicked

        Ctrl_Enabled(False, "führe Powersearch (L) durch...")
        Deaktiviere_Joystick()
        Lock_aufheben()

        ' The handler blocks until the driver returns; the UI stays disabled the whole time.
        Dim Rückgabe As Integer = Tachymetertreiber.Prismensuche("L")

        If Rückgabe <> 0 Then
            Messagebox_mit_Standardbuttons_anzeigen("Prisma nicht gefunden / Fehler: " & CStr(Rückgabe), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        Else
            _Lockstatus_ein = True
            Zeige_Lockstatus(True)
        End If

        Ctrl_Enabled(True)

    End Sub

    Private Sub cmdPowersearch_H_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPowersearch_H.Clicked

        Ctrl_Enabled(False, "führe Powersearch (H) durch...")
        Deaktiviere_Joystick()
        Lock_aufheben()

        Dim Rückgabe As Integer = Tachymetertreiber.Prismensuche("H")

        If Rückgabe <> 0 Then
            Messagebox_mit_Standardbuttons_anzeigen("Prisma nicht gefunden / Fehler: " & CStr(Rückgabe), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        Else
            _Lockstatus_ein = True
            Zeige_Lockstatus(True)
        End If

        Ctrl_Enabled(True)

    End Sub

    Private Sub cmdPowersearch_R_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPowersearch_R.Clicked

        Ctrl_Enabled(False, "führe Powersearch (R) durch...")
        Deaktiviere_Joystick()
        Lock_aufheben()

        Dim Rückgabe As Integer = Tachymetertreiber.Prismensuche("R")

        If Rückgabe <> 0 Then
            Messagebox_mit_Standardbuttons_anzeigen("Prisma nicht gefunden / Fehler: " & CStr(Rückgabe), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        Else
            _Lockstatus_ein = True
            Zeige_Lockstatus(True)
        End If

        Ctrl_Enabled(True)

    End Sub

    ''' <summary>
    ''' Stops the joystick in two driver calls: speeds to zero, then joystick off. Only the second
    ''' call's result is returned, because the first is overwritten. The tracking light is also
    ''' switched off and the flag cleared.
    ''' </summary>
    Private Function Deaktiviere_Joystick() As Integer
        'Deaktiviert Eventuell Vorhandene Joystickmenü
        Dim Rückgabe As Integer

        'Deaktivieren des Joysticks
        Rückgabe = Tachymetertreiber.Joystick_Geschwindigkeit_ändern(0, 0)
        _Joystick_Aktiv = False
        HzSpeed = 0
        VSpeed = 0
        _Joystick_Aktiv = True

        Rückgabe = Tachymetertreiber.Joystick_An_Aus(False)
        _Joystick_verbunden = False

        'Trackinglicht ausschalten
        Zeige_Tracklight_Status(False)
        _Tracklight_ein = False

        ' Every caller waits at least 200 ms after the joystick is switched off before this
        ' function returns.
        Threading.Thread.Sleep(200)

        Return Rückgabe

    End Function

    Private Sub cmdJoystick_Stop_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdJoystick_Stop.Clicked

        ' The timer animates dots in the angle fields while the wait and the deactivation run.
        ' Winkelmessung stops it again.
        tmrWinkel.Enabled = True
        Winkelmessung_auf_Abschluss_warten()

        Ctrl_Enabled(False, "deaktiviere Joystick...")

        ' Negative results go to the no-connection message. Both 0 and 1793 count as a successful
        ' stop and trigger a fresh angle reading. Any other value is reported with its code.
        Dim Rückgabe As Integer = Deaktiviere_Joystick()

        If Rückgabe < 0 Then
            Messagebox_keine_Verbindung(Rückgabe)
        Else
            Select Case Rückgabe
                Case 0, 1793
                    Winkelmessung()
                Case Else
                    Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Deaktivierung der Joystickfunktion: " & CStr(Rückgabe), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            End Select
        End If

        Ctrl_Enabled(True)

        DetailView1.CurrentPageIndex = 3

    End Sub

    Private Sub cmdJoystick_Prisma_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdJoystick_Prisma.Clicked

        tmrWinkel.Enabled = True
        Winkelmessung_auf_Abschluss_warten()

        ' If the user declines releasing the current lock, only the angle display is refreshed,
        ' which also stops the dot timer, and the handler returns.
        If Not Lock_aufheben_Abfrage() Then
            Winkelmessung()
            Exit Sub
        End If

        Ctrl_Enabled(False, "deaktiviere Joystick...")

        Dim Rückgabe As Integer

        Rückgabe = Deaktiviere_Joystick()

        If Rückgabe < 0 Then
            Messagebox_keine_Verbindung(Rückgabe)
        Else
            Select Case Rückgabe
                Case 0, 1793
                    'Joystick wurde korrekt deaktiviert
                Case Else
                    Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Deaktivierung der Joystickfunktion: " & CStr(Rückgabe), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            End Select
        End If


        ' Locking onto the prism is only tried after the joystick stopped with 0 or 1793. On
        ' failure the view returns to the joystick page.
        If Rückgabe = 0 OrElse Rückgabe = 1793 Then

            Ctrl_Enabled(False, "suche Prisma...")

            Rückgabe = Tachymetertreiber.auf_Prisma_einloggen()
            If Not Rückgabe = 0 Then
                Messagebox_mit_Standardbuttons_anzeigen("Prisma nicht gefunden / Fehler: " & CStr(Rückgabe), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                DetailView1.CurrentPageIndex = 3
            Else
                _Lockstatus_ein = True
                Zeige_Lockstatus(True)
            End If

        End If

        ' Runs on every path past the confirmation question, so the animated dots are always
        ' replaced by real values or "?".
        Winkelmessung()

        Ctrl_Enabled(True)

    End Sub

    ''' <summary>
    ''' Disables or re-enables the view and the four joystick buttons, showing Statustext ("Bereit"
    ''' by default). When disabling, it records the focus so enabling can restore it. The joystick
    ''' buttons sit outside the DetailView, so their focus is tracked separately from the selected
    ''' item.
    ''' </summary>
    Private Sub Ctrl_Enabled(ByVal Enabled As Boolean, Optional ByVal Statustext As String = "Bereit")

        'Zurzeit ausgewähltes Item sichern, damit es nach dem Lockvorgang wieder korrekt markiert ist.
        If Not Enabled Then
            Cursor_Waitcursor()
            ' Exactly one of the two remembered fields is non-Nothing after a disable: the focused
            ' joystick button, or the view's selected item, which may itself be Nothing.
            If cmdJoystick_Links.Focused OrElse cmdJoystick_Rechts.Focused OrElse cmdJoystick_Oben.Focused OrElse cmdJoystick_Unten.Focused Then
                If cmdJoystick_Links.Focused Then
                    _zuletzt_selektierter_Button = cmdJoystick_Links
                ElseIf cmdJoystick_Oben.Focused Then
                    _zuletzt_selektierter_Button = cmdJoystick_Oben
                ElseIf cmdJoystick_Rechts.Focused Then
                    _zuletzt_selektierter_Button = cmdJoystick_Rechts
                ElseIf cmdJoystick_Unten.Focused Then
                    _zuletzt_selektierter_Button = cmdJoystick_Unten
                End If
                _zuletzt_selektiertes_Item = Nothing
            Else
                _zuletzt_selektierter_Button = Nothing
                _zuletzt_selektiertes_Item = DetailView1.SelectedItem
            End If
        End If

        DetailView1.Enabled = Enabled
        DetailView1.Refresh()

        cmdJoystick_Links.Enabled = Enabled
        cmdJoystick_Oben.Enabled = Enabled
        cmdJoystick_Rechts.Enabled = Enabled
        cmdJoystick_Unten.Enabled = Enabled

        lbStatus.Text = Statustext

        ' DoEvents lets the disabled state and status text paint before the caller starts its
        ' blocking driver call.
        Application.DoEvents()

        If Enabled Then

            Cursor_Default()

            ' Restore order: the remembered item if it is still enabled, otherwise the lock-status
            ' button. Next comes the remembered joystick button on page 3. Failing both, page 3 or
            ' 4 focus the view itself, and any other page falls back to the lock-status button. A
            ' field written between calls, as Prismen_abfragen_und_auflisten does, steers this
            ' unless a disable overwrites it first.
            If Not _zuletzt_selektiertes_Item Is Nothing Then
                If _zuletzt_selektiertes_Item.Enabled Then
                    DetailView1.SelectedItem = _zuletzt_selektiertes_Item
                    DetailView1.Focus()
                    _zuletzt_selektiertes_Item.SetFocus()
                Else
                    Fokus_LockStatus()
                End If
            ElseIf Not _zuletzt_selektierter_Button Is Nothing Then
                ' The joystick buttons are only visible on page 3, so the page is switched before
                ' focusing one.
                DetailView1.CurrentPageIndex = 3
                If _zuletzt_selektierter_Button Is cmdJoystick_Links Then
                    cmdJoystick_Links.Focus()
                ElseIf _zuletzt_selektierter_Button Is cmdJoystick_Oben Then
                    cmdJoystick_Oben.Focus()
                ElseIf _zuletzt_selektierter_Button Is cmdJoystick_Rechts Then
                    cmdJoystick_Rechts.Focus()
                ElseIf _zuletzt_selektierter_Button Is cmdJoystick_Unten Then
                    cmdJoystick_Unten.Focus()
                End If
            ElseIf DetailView1.CurrentPageIndex = 3 OrElse DetailView1.CurrentPageIndex = 4 Then
                DetailView1.Focus()
            Else
                Fokus_LockStatus()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Löst Ereignisse nach bestimmten Tastenkombinationen aus.
    ''' </summary>
    Private Sub ctrlTelemetrieTachymeterMenü_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DetailView1.KeyPress, cmdJoystick_Oben.KeyPress, cmdJoystick_Links.KeyPress, cmdJoystick_Rechts.KeyPress, cmdJoystick_Unten.KeyPress, Me.KeyPress

        ' Letter shortcuts are case-insensitive and page-dependent. The same letter can act on
        ' page 0 and on page 1, and a shortcut only fires when its target item is enabled.
        ' Handlers are called directly with a Nothing sender.
        Select Case Char.ToLower(e.KeyChar)
            Case Char.ToLower("G"c)
                e.Handled = True

                If DetailView1.CurrentPageIndex = 0 AndAlso cmdLockStatus.Enabled Then
                    DetailView1.SelectedItem = cmdLockStatus
                    cmdLockStatus_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                End If

            ' Chr(Keys.Enter) is the carriage-return character, so Enter acts like S and stops the
            ' joystick on page 3.
            Case Char.ToLower("S"c), Char.ToLower(Chr(Keys.Enter))
                e.Handled = True

                If DetailView1.CurrentPageIndex = 3 AndAlso cmdJoystick_Stop.Enabled Then
                    DetailView1.SelectedItem = cmdJoystick_Stop
                    cmdJoystick_Stop_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                End If

            Case Char.ToLower("P"c)
                e.Handled = True

                If DetailView1.CurrentPageIndex = 3 AndAlso cmdJoystick_Prisma.Enabled Then
                    DetailView1.SelectedItem = cmdJoystick_Prisma
                    cmdJoystick_Prisma_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                ElseIf DetailView1.CurrentPageIndex = 1 Then
                    ' On page 1, P cycles through the prism entries with wrap-around. With three
                    ' entries, index 2 goes back to 0. An empty list does nothing.
                    If CType(cmbPrisma.Items, Object()).Length > 0 Then
                        cmbPrisma.SetFocus(False)
                        If cmbPrisma.SelectedIndex < CType(cmbPrisma.Items, Object()).Length - 1 Then
                            cmbPrisma.SelectedIndex += 1
                        Else
                            cmbPrisma.SelectedIndex = 0
                        End If
                        ' After the index change the view is redrawn and the selection cleared, so
                        ' the combo is not left in edit state.
                        DetailView1.UpdateControl()
                        DetailView1.SelectedItem = Nothing
                    End If
                End If

            Case Char.ToLower("L"c)
                e.Handled = True

                If DetailView1.CurrentPageIndex = 0 AndAlso cmdPowersearch_L.Enabled Then
                    DetailView1.SelectedItem = cmdPowersearch_L
                    cmdPowersearch_L_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                ElseIf DetailView1.CurrentPageIndex = 1 Then
                    ' Only a non-blank numeric entry is applied. CInt rounds a fractional value to
                    ' a whole number. Any exception in conversion or in
                    ' Temperatur_und_Luftdruck_setzen is swallowed without feedback.
                    Dim Text As String = Inputbox("Luftdruck in hPa", False, txtLuftdruck.Text, "", False, Nothing, 0, True)
                    Try
                        If Not Text.Trim = String.Empty AndAlso IsNumeric(Text) Then
                            txtLuftdruck.Value = CInt(Text)
                            Temperatur_und_Luftdruck_setzen(True)
                        End If
                    Catch ex As Exception
                    End Try
                End If

            Case Char.ToLower("R"c)
                e.Handled = True

                If DetailView1.CurrentPageIndex = 0 AndAlso cmdPowersearch_R.Enabled Then
                    DetailView1.SelectedItem = cmdPowersearch_R
                    cmdPowersearch_R_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                End If

            Case Char.ToLower("H"c)
                e.Handled = True

                If DetailView1.CurrentPageIndex = 0 AndAlso cmdPowersearch_H.Enabled Then
                    DetailView1.SelectedItem = cmdPowersearch_H
                    cmdPowersearch_H_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                End If

            Case Char.ToLower("T"c)
                e.Handled = True

                If DetailView1.CurrentPageIndex = 0 AndAlso cmdTracklight.Enabled Then
                    DetailView1.SelectedItem = cmdTracklight
                    cmdTracklight_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                ElseIf DetailView1.CurrentPageIndex = 1 Then
                    ' Same input pattern as the pressure entry on L, applied to temperature.
                    Dim Text As String = Inputbox("Temperatur in °C", False, txtTemperatur.Text, "", False, Nothing, 0, True)
                    Try
                        If Not Text.Trim = String.Empty AndAlso IsNumeric(Text) Then
                            txtTemperatur.Value = CInt(Text)
                            Temperatur_und_Luftdruck_setzen(True)
                        End If
                    Catch ex As Exception
                    End Try
                End If


            Case Char.ToLower("A"c)
                e.Handled = True

                If DetailView1.CurrentPageIndex = 0 AndAlso cmdATR.Enabled Then
                    DetailView1.SelectedItem = cmdATR
                    cmdATR_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                End If

            Case Char.ToLower("E"c)
                e.Handled = True

                If DetailView1.CurrentPageIndex = 0 AndAlso cmdLaserpointer.Enabled Then
                    DetailView1.SelectedItem = cmdLaserpointer
                    cmdLaserpointer_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                End If

            Case Char.ToLower("N"c)
                e.Handled = True

                If DetailView1.CurrentPageIndex = 0 AndAlso cmdAutoLock.Enabled Then
                    DetailView1.SelectedItem = cmdAutoLock
                    cmdAutoLock_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                End If

            ' Escape only deactivates the level display and sets the cancel flag; it does not
            ' close the menu.
            Case Char.ToLower(Chr(Keys.Escape))
                e.Handled = True
                ctrlLibelle_mit_Werten.Aktiv = False
                _ist_abgebrochen = True

        End Select

    End Sub

    Private Sub DetailView1_PageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailView1.PageChanged

        ' The level, joystick buttons, progress bars and camera picture are toggled by hand so
        ' each is visible only on its own page.
        CtrlLibelle1.Visible = (DetailView1.CurrentPageIndex = 2)
        ctrlLibelle_mit_Werten.Aktiv = (DetailView1.CurrentPageIndex = 2)

        cmdJoystick_Links.Visible = (DetailView1.CurrentPageIndex = 3)
        cmdJoystick_Oben.Visible = (DetailView1.CurrentPageIndex = 3)
        cmdJoystick_Rechts.Visible = (DetailView1.CurrentPageIndex = 3)
        cmdJoystick_Unten.Visible = (DetailView1.CurrentPageIndex = 3)
        pgb_H.Visible = (DetailView1.CurrentPageIndex = 3)
        pgb_H2.Visible = (DetailView1.CurrentPageIndex = 3)
        pgb_V.Visible = (DetailView1.CurrentPageIndex = 3)
        pgb_V2.Visible = (DetailView1.CurrentPageIndex = 3)

        picKamera.Visible = (DetailView1.CurrentPageIndex = 4)

        ' Any running dot animation stops on a page change. Entering page 3 takes one fresh angle
        ' reading, and entering page 4 refreshes the photo.
        tmrWinkel.Enabled = False

        If DetailView1.CurrentPageIndex = 3 Then Winkelmessung()

        If DetailView1.CurrentPageIndex = 4 Then Kamera_Foto_aktualisieren()

    End Sub

    Private Sub tmrWinkel_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrWinkel.Tick

        ' The timer is paused during the tick and restarted at the end, so ticks cannot overlap.
        tmrWinkel.Enabled = False

        ' Shows the current count of dots, then advances the count as 1→2→3→1. Starting from 1,
        ' the fields read ".", "..", "...", "." and so on.
        Dim Punkte As String = String_anhand_Zeichen_und_Anzahl(".", _Winkelmessung_Punkte)
        If _Winkelmessung_Punkte = 3 Then _Winkelmessung_Punkte = 0
        _Winkelmessung_Punkte += 1

        ItemRichtung.Text = Punkte
        ItemZenit.Text = Punkte

        tmrWinkel.Enabled = True

    End Sub

    Private Sub DetailView1_PageChanging(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.PageChangeEventArgs) Handles DetailView1.PageChanging
        ' Waiting here keeps a page change from starting while an angle reading is still writing
        ' into page-3 items.
        Winkelmessung_auf_Abschluss_warten()
    End Sub

    Private Sub Winkelmessung_auf_Abschluss_warten()

        ' Polls every 50 ms while pumping messages. Other handlers can therefore run during the
        ' wait, and the loop ends only when the flag is cleared.
        Do While _Winkelmessung_läuft
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop

    End Sub

    ''' <summary>
    ''' Aktualisiert die Winkeldaten im Joystickmenü (Raster Horizontal, Raster Vertikal, Genauer Horizontal, Genauer Vertikal, Geschwindigkeitsanzeige im Stop Button).
    ''' </summary>
    Private Sub Winkelmessung()

        ' The dot timer is stopped first so a late tick cannot overwrite the measured values. The
        ' busy flag brackets the reading for Winkelmessung_auf_Abschluss_warten.
        tmrWinkel.Enabled = False
        _Winkelmessung_läuft = True

        Dim Rückgabewert As Boolean = False
        Dim Hz, V As Double

        Try
            ' The instrument is only queried when both joystick speeds are zero. While the
            ' joystick moves, the fields show "?".
            If _HzSpeed = 0 AndAlso _VSpeed = 0 Then
                If Tachymetertreiber.Richtung_und_Zenitwinkel_messen(Hz, V) = True Then
                    ItemRichtung.Text = CStr(fnr(Hz))
                    ItemZenit.Text = CStr(fns(V))
                    Rückgabewert = True
                End If
            End If
        Catch ex As Exception
            ' Exceptions stop in the debugger when one is attached. Otherwise they fall through to
            ' the "?" display below.
            If Diagnostics.Debugger.IsAttached = True Then Diagnostics.Debugger.Break()
        End Try

        If Rückgabewert = False Then
            ItemRichtung.Text = "?"
            ItemZenit.Text = "?"
        End If

        _Winkelmessung_läuft = False

    End Sub

    Private Sub PPM_aktualisieren()
        ' PPM is shown rounded to one decimal only when the last receive status was successful.
        ' Otherwise the field shows "?".
        If Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then
            ItemPPM2.Text = CStr(Runden(Tachymetertreiber.PPM, 1))
        Else
            ItemPPM2.Text = "?"
        End If
    End Sub

#Region " Prismen "

    Private Sub Prismen_abfragen_und_auflisten()

        ' Each prism adds exactly one combo entry, in list order. Combo index i therefore
        ' corresponds to _Prismen(i), and Prisma_setzen and cmbPrisma_Changed rely on that.
        _Prismen = Tachymetertreiber.Prismenliste

        cmbPrisma.Clear()

        If Not _Prismen Is Nothing Then

            Dim aktPrisma As Parameter.Prisma_aus_XML
            For Each aktPrisma In _Prismen
                If Not aktPrisma.Bezeichnung Is Nothing AndAlso Not aktPrisma.Bezeichnung.Trim = String.Empty Then
                    Try
                        ' Entry format is Additionskonstante followed by the Bezeichnung as metres
                        ' to four decimals. The dot is replaced by a comma before parsing, which
                        ' suits a comma-decimal culture. If parsing fails, the raw Bezeichnung is
                        ' used.
                        cmbPrisma.Add(aktPrisma.Additionskonstante & " [" & Convert.ToDouble(aktPrisma.Bezeichnung.Replace(".", ",")).ToString("0.0000") & "m]")
                    Catch ex As Exception
                        cmbPrisma.Add(aktPrisma.Additionskonstante & " [" & aktPrisma.Bezeichnung & "m]")
                    End Try
                Else
                    cmbPrisma.Add(aktPrisma.Additionskonstante)
                End If
            Next

            ' Index 0 is the default selection when neither the instrument nor the stored setting
            ' yields a match.
            cmbPrisma.SelectedIndex = 0

            Dim AktuellesPrisma As Parameter.Prisma_aus_XML = Tachymetertreiber.gewähltes_Prisma

            If Not AktuellesPrisma Is Nothing Then
                ' The instrument's current prism is matched by its Additionskonstante. If no entry
                ' matches, a message is shown and the combo is remembered as the item for the next
                ' focus restore.
                Dim Gefunden As Boolean = Combobox_finde_Prisma(AktuellesPrisma.Additionskonstante)
                If Gefunden = False Then
                    Messagebox_mit_Standardbuttons_anzeigen("Das derzeit eingestellte Prisma '" & _
                                                            AktuellesPrisma.Additionskonstante & _
                                                            "' wurde nicht in NorbeTia definiert." & _
                                                            Environment.NewLine & _
                                                            Environment.NewLine & _
                                                            "Bitte tragen Sie dieses im Verwaltungsprogramm unter Einrichtung -> Prismen nach." & _
                                                            Environment.NewLine, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    _zuletzt_selektiertes_Item = cmbPrisma
                End If
            Else
                ' With no prism reported by the instrument, the last stored name under
                ' Tachymeter/Prisma is reselected. A failed lookup silently keeps index 0.
                Dim gespeichertesPrisma As String = RegRead_MIDEVO("Tachymeter", "Prisma", String.Empty)
                If Not gespeichertesPrisma = String.Empty Then
                    Combobox_finde_Prisma(gespeichertesPrisma)
                End If
            End If

        Else

            ' Without a prism list there is a single placeholder entry. Prisma_setzen then does
            ' nothing because _Prismen is Nothing.
            cmbPrisma.Add("Tachymetereinstellung")
            cmbPrisma.SelectedIndex = 0

        End If

    End Sub

    ''' <summary>
    ''' Selektiert das Prisma anhand des übergebenen Suchtexts und wählt die Eigenschaft dieses Prisma aus dem Gerät aus.
    ''' </summary>
    ''' <param name="Suchwert">Gesuchter Text (exakte Übereinstimmung) </param>
    ''' <returns>TRUE, falls das Prisma gefunden wurde</returns>
    Private Function Combobox_finde_Prisma(ByVal Suchwert As String) As Boolean

        ' Nothing becomes an empty search text; otherwise the text is trimmed and lower-cased, so
        ' " Mini " searches for "mini".
        If Suchwert Is Nothing Then
            Suchwert = ""
        Else
            Suchwert = Suchwert.Trim.ToLower
        End If

        'Prismenliste durchgehen und prüfen, ob in der Liste das derzeit vom Tachymeter ausgelesene Prisma enthalten ist.
        Dim i As Integer
        Try
            For i = 0 To CType(cmbPrisma.Items, Object()).Length - 1
                ' Each entry has its bracket suffix stripped and is then compared
                ' case-insensitively, with the first match selected. "Mini [0,0175m]" becomes
                ' "mini" and matches. Exceptions end the search with False.
                If Prismenbezeichnung_bereinigt(CType(cmbPrisma.Items, Object())(i).ToString).Trim.ToLower = Suchwert Then
                    cmbPrisma.SelectedIndex = i
                    Return True
                End If
            Next
        Catch ex As Exception
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Legt das derzeit am Tachymeter eingestellte Prisma fest.
    ''' </summary>
    Private Sub Prisma_setzen()

        If Not _Prismen Is Nothing Then
            ' The stored name is the entry without its bracket part, which is the same form
            ' Combobox_finde_Prisma compares against when reloading.
            RegWrite_MIDEVO("Tachymeter", "Prisma", Prismenbezeichnung_bereinigt(CStr(cmbPrisma.SelectedItem)))
            ' The device prism is taken from _Prismen by the combo index, so the index-parallel
            ' lists must stay in step and an index must be selected.
            Tachymetertreiber.wähle_Prisma(_Prismen(cmbPrisma.SelectedIndex))
        End If

    End Sub

    Private Sub cmbPrisma_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbPrisma.Changed

        ' The addition-constant line is cleared when nothing is selected or the list is missing or
        ' empty. Otherwise it shows the selected prism's Bezeichnung as metres, using the same
        ' parse-and-fallback as the combo entries.
        If cmbPrisma.SelectedIndex >= 0 AndAlso Not _Prismen Is Nothing Then
            If _Prismen.Count > 0 Then
                Try
                    ItemPrismaADD.Text = "Additionskonstante: " & Convert.ToDouble(_Prismen(cmbPrisma.SelectedIndex).Bezeichnung.Replace(".", ",")).ToString("0.0000") & "m"
                Catch ex As Exception
                    ItemPrismaADD.Text = "Additionskonstante: " & _Prismen(cmbPrisma.SelectedIndex).Bezeichnung & "m"
                End Try
            Else
                ItemPrismaADD.Text = ""
            End If
        Else
            ItemPrismaADD.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Strips a trailing " [...]" suffix when the text contains " [" and ends with "]". It cuts at
    ''' the last "[", so "Mini [0,0175m]" gives "Mini". Other texts, including Nothing, are returned
    ''' unchanged.
    ''' </summary>
    Private Shared Function Prismenbezeichnung_bereinigt(ByVal Prismenbezeichnung As String) As String

        'überprüfen, ob Prismenbezeichnung = Text [Zahl] -> aktuell gewähltes anzeigen.
        'überprüfen, ob Prismenbezeichnung = Text       -> aktuelles anzeigen.

        If Not Prismenbezeichnung Is Nothing AndAlso Prismenbezeichnung.Contains(" [") AndAlso Prismenbezeichnung.EndsWith("]") Then
            Return Prismenbezeichnung.Substring(0, Prismenbezeichnung.LastIndexOf("[")).Trim
        Else
            Return Prismenbezeichnung
        End If

    End Function

#End Region

End Class
