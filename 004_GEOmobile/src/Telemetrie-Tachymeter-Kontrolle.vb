' Drives the instrument menu control of a total station through the shared driver object
' `Globale_Objekte.Tachymetertreiber`, on three DetailView pages: page 0 holds level display,
' prism choice, temperature and pressure; page 1 holds lock, ATR, laser pointer, tracklight and
' prism search; page 2 holds joystick buttons and search sectors. Click handlers and the
' KeyDown/KeyPress shortcuts converge on the same methods, so one key and one tap run identical
' code. Each blocking driver call is wrapped in `Ctrl_Enabled(False, …)` and later
' `Ctrl_Enabled(True, …)`, which saves and then restores focus. Cached flags such as `_ATR_ein`,
' `_Laserpointer_ein`, `_Tracklight_ein`, `_Lockstatus_ein`, `HzSpeed` and `VSpeed` hold the
' instrument state between handlers.
Imports NorbeTia.Formeln

Partial Public Class ctrlTelemetrieTachymeterMenü_SOKKIA
	Inherits System.Windows.Forms.UserControl

#Region "ctrlTelemetrieTachymeterMenü.vb"

	''' <summary>
	''' Toggles ATR from the cached flag `_ATR_ein`, not from a driver query. The flag and the
	''' display change only when the driver returns 0. On any other code the error is shown and the
	''' old state is kept. Controls are re-enabled on both paths.
	''' </summary>
	Private Sub cmdATR_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdATR.Clicked
		' Drivers without ATR support make the button do nothing, without any message.
		If Globale_Objekte.Tachymetertreiber.unterstützt_ATR_Automatik = False Then Return
		Dim _Return As Integer
		If _ATR_ein = True Then 'ATR ausschalten
			Ctrl_Enabled(False, "schalte ATR aus...")
			_Return = Globale_Objekte.Tachymetertreiber.ATR_Anzielhilfe_An_Aus(False)
			If Not _Return = 0 Then
				Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (ATR aus): " & _Return, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
			Else
				Zeige_ATR_Status(False)
				_ATR_ein = False
			End If
			Ctrl_Enabled(True, "Bereit")
		Else 'ATR einschalten
			Ctrl_Enabled(False, "schalte ATR ein...")
			_Return = Globale_Objekte.Tachymetertreiber.ATR_Anzielhilfe_An_Aus(True)
			If Not _Return = 0 Then
				Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (ATR ein): " & _Return, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
			Else
				Zeige_ATR_Status(True)
				_ATR_ein = True
			End If
			Ctrl_Enabled(True, "Bereit")
		End If
	End Sub

	''' <summary>
	''' Shows the laser pointer state as EIN on green or AUS on red. The letter after the ampersand,
	''' e, is the same key that the KeyPress handler maps to this button on page 1.
	''' </summary>
	Private Sub Zeige_Laserpointer_Status(ByVal Status As Boolean)
		If Status = True Then
			HeaderLaserpointer2.Text = "EIN" : HeaderLaserpointer2.TextBackColor = Color.Green
			cmdLaserpointer.Text = "ausschalt&en"
		Else
			HeaderLaserpointer2.Text = "AUS" : HeaderLaserpointer2.TextBackColor = Color.Red
			cmdLaserpointer.Text = "einschalt&en"
		End If
	End Sub

	''' <summary>
	''' Needs driver support and a positive answer from `Lock_aufheben_Abfrage`. An active lock is
	''' released before switching. The driver's return value is not checked, so the cached flag and
	''' the display flip whatever the instrument reports.
	''' </summary>
	Private Sub cmdLaserpointer_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdLaserpointer.Clicked
		If Globale_Objekte.Tachymetertreiber.unterstützt_Laserpointer = False Then Exit Sub
		If Lock_aufheben_Abfrage() = False Then Exit Sub

		If _Lockstatus_ein = True Then Lock_aufheben()
		If _Laserpointer_ein = True Then
			Ctrl_Enabled(False, "(de-)aktiviere Laserpointer...")
			Globale_Objekte.Tachymetertreiber.Laserpointer_An_Aus(False)
			Zeige_Laserpointer_Status(False)
			_Laserpointer_ein = False
			Ctrl_Enabled(True, "Bereit")
		Else
			Ctrl_Enabled(False, "(de-)aktiviere Laserpointer...")
			Globale_Objekte.Tachymetertreiber.Laserpointer_An_Aus(True)
			Zeige_Laserpointer_Status(True)
			_Laserpointer_ein = True
			Ctrl_Enabled(True, "Bereit")
		End If

		' The tracklight state is read back from the driver after each toggle, so its display
		' follows the instrument rather than `_Tracklight_ein`.
		_Tracklight_ein = Globale_Objekte.Tachymetertreiber.Tracklight_Status()
		Zeige_Tracklight_Status(_Tracklight_ein)
	End Sub

	''' <summary>
	''' A horizontal press works as a three-state step. If the axis is moving right (`HzSpeed` = 1),
	''' Left stops it (0). Otherwise Left sets -1. Example: 1 → 0 → -1 → -1. The page switch to 2
	''' happens even when the lock query is declined.
	''' </summary>
	Private Sub cmdJoystick_Links_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdJoystick_Links.Click
		If Lock_aufheben_Abfrage() = True Then
			_Joystick_Aktiv = True
			If HzSpeed = 1 Then
				HzSpeed = 0
			Else
				HzSpeed = -1
			End If
		End If
		DetailView1.CurrentPageIndex = 2
	End Sub

	''' <summary>
	''' Mirror of the Left button: -1 → 0, and any other value → 1.
	''' </summary>
	Private Sub cmdJoystick_Rechts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdJoystick_Rechts.Click
		If Lock_aufheben_Abfrage() = True Then
			_Joystick_Aktiv = True
			If HzSpeed = -1 Then
				HzSpeed = 0
			Else
				HzSpeed = 1
			End If
		End If
		DetailView1.CurrentPageIndex = 2
	End Sub

	''' <summary>
	''' Vertical axis with Down as +1. A press while moving up (-1) stops the axis; otherwise it
	''' sets 1.
	''' </summary>
	Private Sub cmdJoystick_Unten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdJoystick_Unten.Click
		If Lock_aufheben_Abfrage() = True Then
			_Joystick_Aktiv = True
			If VSpeed = -1 Then
				VSpeed = 0
			Else
				VSpeed = 1
			End If
		End If
		DetailView1.CurrentPageIndex = 2
	End Sub

	''' <summary>
	''' Up is -1. A press while moving down (+1) stops the axis; otherwise it sets -1.
	''' </summary>
	Private Sub cmdJoystick_Oben_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdJoystick_Oben.Click
		If Lock_aufheben_Abfrage() = True Then
			_Joystick_Aktiv = True
			If VSpeed = 1 Then
				VSpeed = 0
			Else
				VSpeed = -1
			End If
		End If
		DetailView1.CurrentPageIndex = 2
	End Sub

	''' <summary>
	''' Gives the DetailView focus first, so that selecting and focusing `ItemPPM2` takes effect
	''' inside it.
	''' </summary>
	Public Sub Fokus_LockStatus()
		DetailView1.Focus()
		DetailView1.SelectedItem = ItemPPM2
		ItemPPM2.SetFocus()
	End Sub

	''' <summary>
	''' Page 0 always lands on the fixed item from `Fokus_LockStatus`. Any other index goes to the
	''' helper, which picks an item on that page.
	''' </summary>
	Public Sub Fokus_Seite(ByVal SeitenIndex As Integer)
		If SeitenIndex = 0 Then
			Fokus_LockStatus()
		Else
			DetailView1.Focus()
			Funktionen.Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, False, SeitenIndex)
		End If
	End Sub

	''' <summary>
	''' Normalises the reading to a fraction before colouring. Values above 1 are divided by 100,
	''' negatives become 0, and values from 0 to 1 are used as they are. Example: 45 → 0.45, which
	''' shows yellow with a bar of 45; 0.8 shows green with 80. Exactly 0.3 is still yellow. Nothing
	''' is shown when the driver lacks battery support.
	''' </summary>
	Private Sub Zeige_Batteriestatus(ByVal Status As Double)
		If Globale_Objekte.Tachymetertreiber.unterstützt_Batteriestatus Then
			'Batterielevel ist entweder in Prozent oder in 1/100% angegeben
			If Status > 1 Then
				Status = Status / 100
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
			pbBatterie.Value = CInt(Status * 100)
			pbBatterie.Visible = True
		End If
	End Sub

	''' <summary>
	''' Copies the horizontal and vertical search sectors from the registry into the driver
	''' parameters, with "100" when unset. These are the values written by the H and V shortcuts on
	''' page 2. It then stops the joystick, releases the lock and saves settings before searching.
	''' Return 4 is reported as a user abort and other non-zero codes as not found.
	''' </summary>
	Private Sub cmdPrismensuche_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPrismensuche.Clicked
		Ctrl_Enabled(False, "Prisma wird gesucht...")
		Global.NorbeTia.Tachymeter.Parameter.Spezielle_Einstellung(Global.NorbeTia.Tachymeter.Parameter.eSpezielle_Einstellung.Prismensuche_Sektor_H) = Funktionen.RegRead_MIDEVO("Prismensuche", "Sektor_H", "100")
		Global.NorbeTia.Tachymeter.Parameter.Spezielle_Einstellung(Global.NorbeTia.Tachymeter.Parameter.eSpezielle_Einstellung.Prismensuche_Sektor_V) = Funktionen.RegRead_MIDEVO("Prismensuche", "Sektor_V", "100")
		Deaktiviere_Joystick()
		Lock_aufheben()
		Speichere_aktuelle_Einstellungen()
		Dim _Return As Integer = Globale_Objekte.Tachymetertreiber.Prismensuche("")
		If _Return <> 0 Then
			If _Return = 4 Then
				Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Prismensuche durch Benutzer abgebrochen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
			Else
				Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Prisma nicht gefunden / Fehler: " & _Return, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
			End If
		Else
			' On a zero return the lock flag and its display are set directly, and the method
			' returns before the final `Ctrl_Enabled(True)`.
			_Lockstatus_ein = True
			Zeige_Lockstatus(True)
			ist_Abgebrochen = True
			Exit Sub
		End If
		Ctrl_Enabled(True, "Bereit")
	End Sub

	''' <summary>
	''' Zeroes both axis speeds in the driver first, then resets the local speeds, then switches the
	''' joystick off. Only the switch-off result is returned, because the first result is
	''' overwritten. The tracklight is shown as off and its flag cleared without asking the driver,
	''' and a 100 ms pause follows.
	''' </summary>
	Private Function Deaktiviere_Joystick() As Integer
		Dim _Return As Integer = Globale_Objekte.Tachymetertreiber.Joystick_Geschwindigkeit_ändern(0, 0)
		_Joystick_Aktiv = False
		HzSpeed = 0
		VSpeed = 0
		_Joystick_Aktiv = True
		_Return = Globale_Objekte.Tachymetertreiber.Joystick_An_Aus(False)
		_Joystick_verbunden = False
		Zeige_Tracklight_Status(False)
		_Tracklight_ein = False
		System.Threading.Thread.Sleep(100)
		Return _Return
	End Function

	''' <summary>
	''' Negative results go to the no-connection message. Zero and 1793 produce no message, and any
	''' other code is shown as an error. The view returns to the joystick page afterwards.
	''' </summary>
	Private Sub cmdJoystick_Stop_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdJoystick_Stop.Clicked
		Ctrl_Enabled(False, "deaktiviere Joystick...")
		Dim _Return As Integer = Deaktiviere_Joystick()
		If _Return < 0 Then
			Messagebox_keine_Verbindung(_Return)
		ElseIf _Return <> 0 AndAlso _Return <> 1793 Then
			Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Deaktivierung der Joystickfunktion: " & _Return, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
		End If
		Ctrl_Enabled(True, "Bereit")
		DetailView1.CurrentPageIndex = 2
	End Sub

	''' <summary>
	''' Shares the page 1 prism search code, with no sender and empty event arguments.
	''' </summary>
	Private Sub cmdJoystick_Prisma_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdJoystick_Prisma.Clicked
		cmdPrismensuche_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
	End Sub

	''' <summary>
	''' When disabling, it remembers what had focus: one of the four joystick buttons, or else the
	''' selected DetailView item, and the other slot is cleared. When enabling, it restores that
	''' focus. An item is reselected only if it is still enabled; otherwise the first item on the
	''' current page is used. A button forces page 2 first. So a True call relies on the preceding
	''' False call for its focus state.
	''' </summary>
	Private Sub Ctrl_Enabled(ByVal Enabled As Boolean, Optional ByVal Statustext As String = "Bereit")
		If Enabled = False Then
			Funktionen.Cursor_Waitcursor()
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
		' The DetailView and all joystick controls are switched together, so nothing can start a
		' second driver call while one is running.
		DetailView1.Enabled = Enabled
		DetailView1.Refresh()
		HScrollBar_Joystick_Geschwindigkeit.Enabled = Enabled
		cmdJoystick_Links.Enabled = Enabled
		cmdJoystick_Oben.Enabled = Enabled
		cmdJoystick_Rechts.Enabled = Enabled
		cmdJoystick_Unten.Enabled = Enabled
		lbStatus.Text = Statustext
		' Processes pending messages, so the new status text and disabled state are painted before
		' the caller's blocking driver call begins.
		System.Windows.Forms.Application.DoEvents()
		If Enabled = True Then
			Funktionen.Cursor_Default()
			If _zuletzt_selektiertes_Item IsNot Nothing Then
				If _zuletzt_selektiertes_Item.Enabled = True Then
					DetailView1.SelectedItem = _zuletzt_selektiertes_Item
					DetailView1.Focus()
					_zuletzt_selektiertes_Item.SetFocus()
				Else
					Funktionen.Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, False, -1)
				End If
			ElseIf _zuletzt_selektierter_Button IsNot Nothing Then
				DetailView1.CurrentPageIndex = 2
				If _zuletzt_selektierter_Button Is cmdJoystick_Links Then
					cmdJoystick_Links.Focus()
				ElseIf _zuletzt_selektierter_Button Is cmdJoystick_Oben Then
					cmdJoystick_Oben.Focus()
				ElseIf _zuletzt_selektierter_Button Is cmdJoystick_Rechts Then
					cmdJoystick_Rechts.Focus()
				ElseIf _zuletzt_selektierter_Button Is cmdJoystick_Unten Then
					cmdJoystick_Unten.Focus()
				End If
			Else
				Funktionen.Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, False, -1)
			End If
			System.Windows.Forms.Application.DoEvents()
		End If
	End Sub

#End Region

#Region "DetailView1 + HScrollBar_Joystick_Geschwindigkeit"

	''' <summary>
	''' Tapping a text field sends the letter that KeyPress maps to its input box: D for pressure, T
	''' for temperature, and H or V for the search sectors. The selection is then cleared. Combobox
	''' items are excluded so they keep their normal selection behaviour.
	''' </summary>
	Private Sub DetailView1_ItemClick(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemClick
		'In das entsprechende Textfeld klicken
		If (TypeOf (e.item) IsNot ItemCombobox_MideVo) Then
			If (e.item Is txtLuftdruck) Then
				Funktionen.SendKeys("D")
				System.Windows.Forms.Application.DoEvents()
			ElseIf (e.item Is txtTemperatur) Then
				Funktionen.SendKeys("T")
				System.Windows.Forms.Application.DoEvents()
			ElseIf (e.item Is txtSuchsektor_H) Then
				Funktionen.SendKeys("H")
				System.Windows.Forms.Application.DoEvents()
			ElseIf (e.item Is txtSuchsektor_V) Then
				Funktionen.SendKeys("V")
				System.Windows.Forms.Application.DoEvents()
			End If
			DetailView1.SelectedItem = Nothing
		End If

	End Sub

	''' <summary>
	''' Only comboboxes may stay selected; any other item that gains focus is deselected at once.
	''' </summary>
	Private Sub DetailView1_ItemGotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemGotFocus
		If TypeOf (e.item) IsNot ItemCombobox_MideVo Then
			DetailView1.SelectedItem = Nothing
		End If
	End Sub

	''' <summary>
	''' F8 and F9 switch pages through the helper, and F10 runs the close button only if it is
	''' enabled. On page 2 the arrow keys press the matching joystick button. Tab and Shift+Tab act
	''' as Down and Up, so they step the axis instead of moving focus. Escape is only swallowed
	''' here; its action is in KeyPress.
	''' </summary>
	Private Sub ctrlTelemetrieTachymeterMenü_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, DetailView1.KeyDown, cmdJoystick_Unten.KeyDown, cmdJoystick_Rechts.KeyDown, cmdJoystick_Links.KeyDown, cmdJoystick_Oben.KeyDown

		If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(CInt(e.KeyCode)) = Globale_Objekte.Tastaturbelegung.Taste_F8 Then
			e.Handled = True
			Funktionen.Detailview_Reiter_per_F_Taste_wechseln(DetailView1, False)
			Exit Sub
		ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(CInt(e.KeyCode)) = Globale_Objekte.Tastaturbelegung.Taste_F9 Then
			e.Handled = True
			Funktionen.Detailview_Reiter_per_F_Taste_wechseln(DetailView1, True)
			Exit Sub
		ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(CInt(e.KeyCode)) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then
			e.Handled = True
			If cmdSchließen.Enabled = True Then
				cmdSchließen_Click(cmdSchließen, New System.EventArgs) : Exit Sub
			End If
			Exit Sub
		End If

		'Ab hier ist die Taste nicht belegt!
		If e.KeyCode = Keys.Down Or (e.KeyCode = Keys.Tab And e.Shift = False) Then 'RUNTER
			' Without this page check, arrows and Tab on pages 0 and 1 keep their normal
			' navigation.
			If DetailView1.CurrentPageIndex = 2 Then
				e.Handled = True
				If cmdJoystick_Unten.Enabled = True Then
					DetailView1.CurrentPageIndex = 2
					cmdJoystick_Unten.Focus()
					cmdJoystick_Unten_Click(cmdJoystick_Unten, New System.EventArgs)
				End If
			End If
		End If
		If e.KeyCode = Keys.Up Or (e.KeyCode = Keys.Tab And e.Shift = True) Then 'HOCH
			If DetailView1.CurrentPageIndex = 2 Then
				e.Handled = True
				If cmdJoystick_Oben.Enabled = True Then
					DetailView1.CurrentPageIndex = 2
					cmdJoystick_Oben.Focus()
					cmdJoystick_Oben_Click(cmdJoystick_Oben, New System.EventArgs)
				End If
			End If
		End If
		If e.KeyCode = Keys.Left Then 'links
			If DetailView1.CurrentPageIndex = 2 Then
				e.Handled = True
				If cmdJoystick_Links.Enabled = True Then
					DetailView1.CurrentPageIndex = 2
					cmdJoystick_Links.Focus()
					cmdJoystick_Links_Click(cmdJoystick_Links, New System.EventArgs)
				End If
			End If
		End If
		If e.KeyCode = Keys.Right Then 'rechts
			If DetailView1.CurrentPageIndex = 2 Then
				e.Handled = True
				If cmdJoystick_Rechts.Enabled = True Then
					DetailView1.CurrentPageIndex = 2
					cmdJoystick_Rechts.Focus()
					cmdJoystick_Rechts_Click(cmdJoystick_Rechts, New System.EventArgs)
				End If
			End If
		End If
		If e.KeyCode = Keys.Escape Then
			e.Handled = True
		End If
	End Sub

	''' <summary>
	''' Letter shortcuts depend on the page. Page 0: p, t, d. Page 1: g, s, r, a, e, n. Page 2: p, s
	''' or Enter, h, v. Each target button is checked for `Enabled` first. Keys on the wrong page
	''' are still marked handled and then do nothing. Escape aborts a running prism search;
	''' otherwise it stops the level display and sets `_ist_abgebrochen`.
	''' </summary>
	Private Sub ctrlTelemetrieTachymeterMenü_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress, DetailView1.KeyPress, cmdJoystick_Unten.KeyPress, cmdJoystick_Rechts.KeyPress, cmdJoystick_Links.KeyPress, cmdJoystick_Oben.KeyPress

		If Char.ToLower(e.KeyChar) = Char.ToLower("p"c) Then
			e.Handled = True
			If DetailView1.CurrentPageIndex = 0 Then
				' Cycles the prism list with wrap-around. Example: with 3 entries, index 2 goes to
				' 0 and index 0 goes to 1. An empty list is skipped.
				If cmbPrisma.Items.Length > 0 Then
					cmbPrisma.SetFocus(False)
					If cmbPrisma.SelectedIndex < (cmbPrisma.Items.Length - 1) Then
						cmbPrisma.SelectedIndex += 1
					Else
						cmbPrisma.SelectedIndex = 0
					End If
					DetailView1.UpdateControl()
					DetailView1.SelectedItem = Nothing
				End If
			ElseIf DetailView1.CurrentPageIndex = 2 Then
				If cmdJoystick_Prisma.Enabled = True Then
					DetailView1.SelectedItem = cmdJoystick_Prisma
					cmdJoystick_Prisma_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
				End If
			End If

		ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("t"c) Then
			e.Handled = True
			If DetailView1.CurrentPageIndex = 0 Then
				' The level display is paused while the input box is open and resumed afterwards,
				' also after an error.
				ctrlLibelle_mit_Werten.Aktiv = False
				Dim _Temperaturabfrage As String
				_Temperaturabfrage = Funktionen.Inputbox("Temperatur in °C", False, txtTemperatur.Text, "", False, Nothing, 0, True)
				Try
					If _Temperaturabfrage.Trim <> String.Empty AndAlso IsNumeric(_Temperaturabfrage) = True Then
						' A point typed as the decimal separator is stored as a comma. Empty or
						' non-numeric input leaves the field and the registry unchanged, and any
						' exception is shown.
						txtTemperatur.Value = _Temperaturabfrage.Replace(".", ",")
						Funktionen.RegWrite_MIDEVO("PPM", "Temperatur", txtTemperatur.Text)
						' The driver always receives both current values, so changing only the
						' temperature re-sends the stored pressure. The PPM display is then
						' refreshed.
						Globale_Objekte.Tachymetertreiber.SetAtmCorr(txtTemperatur.Value, txtLuftdruck.Value)
						PPM_aktualisieren(False)
					End If
				Catch ex As Exception
					Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (Temperatur): " & ex.Message, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
				End Try
				ctrlLibelle_mit_Werten.Aktiv = True
			End If
		ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("d"c) Then
			e.Handled = True
			If DetailView1.CurrentPageIndex = 0 Then
				ctrlLibelle_mit_Werten.Aktiv = False
				Dim _LuftdruckAbfrage As String
				_LuftdruckAbfrage = Funktionen.Inputbox("Luftdruck in hPa", False, txtLuftdruck.Text, "", False, Nothing, 0, True)
				Try
					' Same flow as the temperature: empty or non-numeric input changes nothing, a
					' point is stored as a comma, the registry is updated, and the correction is
					' sent with both values.
					If _LuftdruckAbfrage.Trim <> String.Empty AndAlso IsNumeric(_LuftdruckAbfrage) = True Then
						txtLuftdruck.Value = _LuftdruckAbfrage.Replace(".", ",")
						Funktionen.RegWrite_MIDEVO("PPM", "Luftdruck", txtLuftdruck.Text)
						Globale_Objekte.Tachymetertreiber.SetAtmCorr(txtTemperatur.Value, txtLuftdruck.Value)
						PPM_aktualisieren(False)
					End If
				Catch ex As Exception
					Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (Luftdruck): " & ex.Message, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
				End Try
				ctrlLibelle_mit_Werten.Aktiv = True
			End If

		ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("g"c) Then
			e.Handled = True
			If DetailView1.CurrentPageIndex = 1 Then
				If cmdLockStatus.Enabled = True Then
					DetailView1.SelectedItem = cmdLockStatus
					cmdLockStatus_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
				End If
			End If

		ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("s"c) OrElse Char.ToLower(e.KeyChar) = Char.ToLower(ChrW(Keys.Enter)) Then
			e.Handled = True
			If DetailView1.CurrentPageIndex = 2 Then
				If cmdJoystick_Stop.Enabled = True Then
					DetailView1.SelectedItem = cmdJoystick_Stop
					cmdJoystick_Stop_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
				End If
			ElseIf DetailView1.CurrentPageIndex = 1 Then
				' Enter on page 1 is swallowed but does nothing; only s triggers the tracklight
				' there.
				If Char.ToLower(e.KeyChar) = Char.ToLower("s"c) Then
					If cmdTracklight.Enabled = True Then
						DetailView1.SelectedItem = cmdTracklight
						cmdTracklight_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
					End If
				End If
			End If

		ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("r"c) Then
			e.Handled = True
			If DetailView1.CurrentPageIndex = 1 Then
				If cmdPrismensuche.Enabled = True Then
					DetailView1.SelectedItem = cmdPrismensuche
					cmdPrismensuche_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
				End If
			End If

		ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("a"c) Then
			e.Handled = True
			If DetailView1.CurrentPageIndex = 1 Then
				If cmdATR.Enabled = True Then
					DetailView1.SelectedItem = cmdATR
					cmdATR_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
				End If
			End If

		ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("e"c) Then
			e.Handled = True
			If DetailView1.CurrentPageIndex = 1 Then
				If cmdLaserpointer.Enabled = True Then
					DetailView1.SelectedItem = cmdLaserpointer
					cmdLaserpointer_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
				End If
			End If

		ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("n"c) Then
			e.Handled = True
			If DetailView1.CurrentPageIndex = 1 Then
				If cmdAutoLock.Enabled = True Then
					DetailView1.SelectedItem = cmdAutoLock
					cmdAutoLock_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
				End If
			End If

		ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("h"c) Then
			e.Handled = True
			If DetailView1.CurrentPageIndex = 2 Then
				Dim _SuchsektorAbfrage As String
				_SuchsektorAbfrage = Funktionen.Inputbox("Suchsektor horizontal (in Gon)", False, txtSuchsektor_H.Text, "", False, Nothing, 0, True)
				Try
					If _SuchsektorAbfrage.Trim <> String.Empty AndAlso IsNumeric(_SuchsektorAbfrage) = True Then
						' `CInt` rounds to an integer, using banker's rounding, so 12.5 becomes
						' 12. Any exception, for example an overflow, is silently ignored. The
						' stored value is what the next prism search reads from the registry.
						txtSuchsektor_H.Value = CInt(_SuchsektorAbfrage)
						Funktionen.RegWrite_MIDEVO("Prismensuche", "Sektor_H", txtSuchsektor_H.Text)
					End If
				Catch ex As Exception
				End Try
			End If
		ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("v"c) Then
			e.Handled = True
			If DetailView1.CurrentPageIndex = 2 Then
				Dim _SuchsektorAbfrage As String
				_SuchsektorAbfrage = Funktionen.Inputbox("Suchsektor vertikal (in Gon)", False, txtSuchsektor_V.Text, "", False, Nothing, 0, True)
				Try
					If _SuchsektorAbfrage.Trim <> String.Empty AndAlso IsNumeric(_SuchsektorAbfrage) = True Then
						txtSuchsektor_V.Value = CInt(_SuchsektorAbfrage)
						Funktionen.RegWrite_MIDEVO("Prismensuche", "Sektor_V", txtSuchsektor_V.Text)
					End If
				Catch ex As Exception
				End Try
			End If

		ElseIf Char.ToLower(e.KeyChar) = Char.ToLower(ChrW(Keys.Escape)) Then
			e.Handled = True
			' Escape first aborts a running prism search; only when none is running does it stop
			' the level display and set the abort flag.
			If Globale_Objekte.Tachymetertreiber.Prismensuche_läuft Then
				Globale_Objekte.Tachymetertreiber.Prismensuche_abbrechen()
			Else
				ctrlLibelle_mit_Werten.Aktiv = False
				_ist_abgebrochen = True
			End If
		End If
	End Sub

	''' <summary>
	''' Level display, joystick buttons and speed bar are each shown only on their own page. The
	''' level is handled only when the driver supports it. The test-measurement buttons show only on
	''' page 1 and only when `ItemMessungTesten` is visible.
	''' </summary>
	Private Sub DetailView1_PageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailView1.PageChanged
		If Globale_Objekte.Tachymetertreiber.unterstützt_Libelle Then
			CtrlLibelle1.Visible = DetailView1.CurrentPageIndex = 0
			ctrlLibelle_mit_Werten.Aktiv = DetailView1.CurrentPageIndex = 0
		End If
		cmdJoystick_Links.Visible = DetailView1.CurrentPageIndex = 2
		cmdJoystick_Oben.Visible = DetailView1.CurrentPageIndex = 2
		cmdJoystick_Rechts.Visible = DetailView1.CurrentPageIndex = 2
		cmdJoystick_Unten.Visible = DetailView1.CurrentPageIndex = 2
		HScrollBar_Joystick_Geschwindigkeit.Visible = DetailView1.CurrentPageIndex = 2
		lbTrenner1.Visible = DetailView1.CurrentPageIndex = 0
		lbTrenner2.Visible = DetailView1.CurrentPageIndex = 0
		cmdMessung_I.Visible = DetailView1.CurrentPageIndex = 1 AndAlso ItemMessungTesten.Visible = True
		cmdMessung_R.Visible = DetailView1.CurrentPageIndex = 1 AndAlso ItemMessungTesten.Visible = True
		If DetailView1.CurrentPageIndex = 0 Then
			'Bei Wechsel 1.Reiter muss die Titelzeile neu eingestellt werden
			Titelzeile_Tachymetername()
		End If
		' Runs after every page change, but it queries the instrument only on page 1.
		Aktualisiere_Status()
	End Sub

	''' <summary>
	''' Skips the query when the driver's last receive status was false, so an instrument that is
	''' not answering is not polled on every page change.
	''' </summary>
	Private Sub Aktualisiere_Status()
		If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status = False Then Exit Sub
		If DetailView1.CurrentPageIndex = 1 Then
			Ermittle_Lock_und_Tachymeterstatus()
		End If
	End Sub

#End Region

End Class
