''' <summary>
''' Provides the on-screen menu for operating the total station through its driver
''' (`Tachymetertreiber`): switching auto-login, the tracklight and the telescope face, writing the
''' ADD value, and showing the battery level. `Ermittle_Tachymeterstatus` brings the display in line
''' with the instrument and should run before the buttons are used. Every action is bracketed by
''' `Ctrl_Enabled(False, …)` and `Ctrl_Enabled(True, …)`, which lock the `DetailView`, show a status
''' text and afterwards restore the last selected item. Keys A, T and L trigger the same handlers as
''' the buttons, and F10 acts as the close button. Closing only sets the cancel flag, which the host
''' reads through `ist_Abgebrochen`.
''' </summary>
Public Class ctrlTelemetrieTachymeterMenü_SELVATRO_GPT9000_mit_RC

#Region "  eigene Deklarationen  "
    ''' <summary>
    ''' Set to True by the close button or by F10; the host can read and reset it through
    ''' `ist_Abgebrochen`.
    ''' </summary>
    Private _ist_abgebrochen As Boolean
    ''' <summary>
    ''' The light state as this menu last set it; the instrument is never asked, so the flag and the
    ''' device only agree because `Ermittle_Tachymeterstatus` switches the light off and clears it.
    ''' </summary>
    Private _Tracklight_ein As Boolean
    ''' <summary>
    ''' Remembered when `Ctrl_Enabled` locks the view and given focus again when it unlocks.
    ''' </summary>
    Private _zuletzt_selektiertes_Item As Resco.Controls.DetailView.Item
#End Region

    Public Sub New()
        ' The wait cursor is set and shown through `DoEvents` before `InitializeComponent`, so it
        ' is visible while the controls are built.
        Funktionen.Cursor_Waitcursor()
        Application.DoEvents()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Portrait screens get a 240-pixel-wide layout, the close button moved 50 pixels left, and
        ' smaller fonts and item widths for the headers and buttons.
        If ist_Hochformat_Bildschirm() Then
            Me.Width = 240
            Label1.Width = 240
            lbStatus.Width = 240
            cmdSchließen.Left -= 50

            ' HEADER REITER 1
            HeaderAutoLogin1.ItemWidth = 100
            HeaderAutoLogin1.LabelFont = New Font("Tahoma", 9, FontStyle.Regular)
            HeaderTracklight1.ItemWidth = 100
            HeaderTracklight1.LabelFont = New Font("Tahoma", 9, FontStyle.Regular)
            HeaderLagenwechsel1.ItemWidth = 100
            HeaderLagenwechsel1.LabelFont = New Font("Tahoma", 9, FontStyle.Regular)

            HeaderAutoLogin2.TextFont = New Font("Tahoma", 8, FontStyle.Bold)
            HeaderTracklight2.TextFont = New Font("Tahoma", 8, FontStyle.Bold)
            HeaderLagenwechsel2.TextFont = New Font("Tahoma", 8, FontStyle.Bold)

            cmdAutoLogin.ItemWidth = 80
            cmdAutoLogin.TextFont = New Font("Tahoma", 7, FontStyle.Regular)
            cmdTracklight.ItemWidth = 80
            cmdTracklight.TextFont = New Font("Tahoma", 7, FontStyle.Regular)
            cmdLagenwechsel.ItemWidth = 80
            cmdLagenwechsel.TextFont = New Font("Tahoma", 7, FontStyle.Regular)
        End If

        Skalieren(Me, 0, 0)
        Funktionen.Cursor_Default()
    End Sub

    Public Property ist_Abgebrochen() As Boolean
        Get
            Return _ist_abgebrochen
        End Get
        Set(ByVal value As Boolean)
            _ist_abgebrochen = value
        End Set
    End Property

    Private Sub cmdSchließen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSchließen.Click
        _ist_abgebrochen = True
    End Sub

    ''' <summary>
    ''' The view must have focus before the item is selected and focused; the steps are the same as
    ''' in `Fokus_ATR`.
    ''' </summary>
    Public Sub Fokus_LockStatus()
        DetailView1.Focus()
        DetailView1.SelectedItem = cmdAutoLogin
        cmdAutoLogin.SetFocus()
    End Sub

    Private Sub Zeige_AutoLogin_Status(ByVal Status As Boolean)
        If Status Then
            HeaderAutoLogin2.Text = "EIN"
            HeaderAutoLogin2.TextBackColor = Color.Green
            cmdAutoLogin.Text = "ausschalten"
        Else
            HeaderAutoLogin2.Text = "AUS"
            HeaderAutoLogin2.TextBackColor = Color.Red
            cmdAutoLogin.Text = "einschalten"
        End If
    End Sub

    ''' <summary>
    ''' Only the stored parameter `Tachymeter_automatisch_Einloggen` is flipped here, with no driver
    ''' call; the header and button text are then updated to the new state.
    ''' </summary>
    Private Sub cmdAutoLogin_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdAutoLogin.Clicked
        Dim ret As Integer
        If Parameter.Tachymeter_automatisch_Einloggen Then
            Ctrl_Enabled(False, "schalte Autologin aus...")
            Parameter.Tachymeter_automatisch_Einloggen = False
            If ret <> 0 Then
                Messagebox_mit_Standardbuttons_anzeigen("Fehler (Autologin aus): " & ret, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Else
                Zeige_AutoLogin_Status(False)
            End If
            Ctrl_Enabled(True, "Bereit")
        Else
            Ctrl_Enabled(False, "schalte Autologin ein...")
            Parameter.Tachymeter_automatisch_Einloggen = True
            If ret <> 0 Then
                Messagebox_mit_Standardbuttons_anzeigen("Fehler (Autologin ein): " & ret, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Else
                Zeige_AutoLogin_Status(True)
            End If
            Ctrl_Enabled(True, "Bereit")
        End If
    End Sub

    Public Sub Ermittle_Tachymeterstatus()
        Ctrl_Enabled(False, "ermittle Tachymeterstatus...")
        Dim Meldung As String = ""
        'Add
        Tachymetertreiber.Add_Lesen(Meldung)
        ' `Add_Lesen` leaves its result in the shared `nAdd` field, which is copied into the input
        ' item; the returned `Meldung` is not evaluated here.
        txtADD.Value = Global.NorbeTia.Tachymeter.Selvatro_GPT9000_mit_RC.SELVATRO_GTS_GPT_mit_RC.nAdd
        'AutoLogin
        Zeige_AutoLogin_Status(Parameter.Tachymeter_automatisch_Einloggen)
        'Tracklight ausschalten
        Tachymetertreiber.Tracklight_An_Aus(False)
        _Tracklight_ein = False
        Zeige_Tracklight_Status(False)
        'I-Lage
        Zeige_Lagenwechsel_Status(False)
        'Batterie
        If Global.NorbeTia.Tachymeter.Selvatro_GPT9000_mit_RC.SELVATRO_GTS_GPT_mit_RC.hBatt >= 0 AndAlso Global.NorbeTia.Tachymeter.Selvatro_GPT9000_mit_RC.SELVATRO_GTS_GPT_mit_RC.hBatt <= 4 Then
            pbBatterie.Value = 4 - Global.NorbeTia.Tachymeter.Selvatro_GPT9000_mit_RC.SELVATRO_GTS_GPT_mit_RC.hBatt
            pbBatterie.Visible = True
        Else
            pbBatterie.Visible = False
        End If
        Ctrl_Enabled(True, "Bereit")
    End Sub

    Private Sub Zeige_Tracklight_Status(ByVal Status As Boolean)
        If Status Then
            HeaderTracklight2.Text = "EIN"
            HeaderTracklight2.TextBackColor = Color.Green
            cmdTracklight.Text = "ausschalten"
        Else
            HeaderTracklight2.Text = "AUS"
            HeaderTracklight2.TextBackColor = Color.Red
            cmdTracklight.Text = "einschalten"
        End If
    End Sub

    Private Sub cmdTracklight_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdTracklight.Clicked
        ' The toggle direction comes from the local flag, which is updated only after the driver
        ' call.
        If _Tracklight_ein Then
            Ctrl_Enabled(False, "schalte Tracklight aus...")
            Tachymetertreiber.Tracklight_An_Aus(False)
            Zeige_Tracklight_Status(False)
            _Tracklight_ein = False
            Ctrl_Enabled(True, "Bereit")
        Else
            Ctrl_Enabled(False, "schalte Tracklight ein...")
            Tachymetertreiber.Tracklight_An_Aus(True)
            Zeige_Tracklight_Status(True)
            _Tracklight_ein = True
            Ctrl_Enabled(True, "Bereit")
        End If
    End Sub

    Private Sub Zeige_Lagenwechsel_Status(ByVal Status As Boolean)
        If Status Then
            HeaderLagenwechsel2.Text = "II"
        Else
            HeaderLagenwechsel2.Text = "I"
        End If
    End Sub

    ''' <summary>
    ''' The current face is taken from the header text: "I" means switch to face II (True); any
    ''' other text switches back to I.
    ''' </summary>
    Private Sub cmdLagenwechsel_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdLagenwechsel.Clicked
        Ctrl_Enabled(False, "wechsele Lage...")
        If HeaderLagenwechsel2.Text = "I" Then
            Tachymetertreiber.Lage_wechseln(True)
            Zeige_Lagenwechsel_Status(True)
        Else
            Tachymetertreiber.Lage_wechseln(False)
            Zeige_Lagenwechsel_Status(False)
        End If
        Ctrl_Enabled(True, "Bereit")
    End Sub

    Private Sub DetailView1_ItemClick(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemClick
        ' Only the ADD input item may stay selected, so the command items do not stay highlighted
        ' after a click.
        If Not e.item Is txtADD Then DetailView1.SelectedItem = Nothing
    End Sub

    ''' <summary>
    ''' Applies the same rule as the click handler when an item gets focus through the keyboard.
    ''' </summary>
    Private Sub DetailView1_ItemGotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemGotFocus
        If Not e.item Is txtADD Then DetailView1.SelectedItem = Nothing
    End Sub

    ''' <summary>
    ''' Handles keys both on the control and inside the `DetailView`; F10 counts as a close only
    ''' while the close button is enabled, and every other key is left unhandled.
    ''' </summary>
    Private Sub ctrlTelemetrieTachymeterMenü_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, DetailView1.KeyDown
        Select Case Tastaturbelegung.Bereinige_Keycode(e.KeyCode)
            Case Tastaturbelegung.Taste_F10
                e.Handled = True
                If cmdSchließen.Enabled Then cmdSchließen_Click(cmdSchließen, New System.EventArgs())
                Exit Sub
            Case Else
                Exit Sub
        End Select
    End Sub

    Public Sub Fokus_ATR()
        DetailView1.Focus()
        DetailView1.SelectedItem = cmdAutoLogin
        cmdAutoLogin.SetFocus()
    End Sub

    ''' <summary>
    ''' Both sides are lowered, so A, T and L match in either case. The key is marked handled even
    ''' when nothing runs, that is off the first page or with the item disabled. The handlers are
    ''' called with `Nothing` as the sender.
    ''' </summary>
    Private Sub ctrlTelemetrieTachymeterMenü_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress, DetailView1.KeyPress
        Dim keyChar As Char = Char.ToLower(e.KeyChar)
        If keyChar = Char.ToLower("A"c) Then
            e.Handled = True
            If DetailView1.CurrentPageIndex = 0 Then
                If cmdAutoLogin.Enabled Then
                    DetailView1.SelectedItem = cmdAutoLogin
                    cmdAutoLogin_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs())
                End If
            End If
            Exit Sub
        ElseIf keyChar = Char.ToLower("T"c) Then
            e.Handled = True
            If DetailView1.CurrentPageIndex = 0 Then
                If cmdTracklight.Enabled Then
                    DetailView1.SelectedItem = cmdTracklight
                    cmdTracklight_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs())
                End If
            End If
            Exit Sub
        ElseIf keyChar = Char.ToLower("L"c) Then
            e.Handled = True
            If DetailView1.CurrentPageIndex = 0 Then
                If cmdLagenwechsel.Enabled Then
                    DetailView1.SelectedItem = cmdLagenwechsel
                    cmdLagenwechsel_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs())
                End If
            End If
            Exit Sub
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Locking saves the current selection and sets the wait cursor. `DoEvents` repaints the status
    ''' text and the disabled view before the caller blocks in a driver call. Unlocking restores the
    ''' saved item if it is still enabled, otherwise focus goes to the auto-login item.
    ''' </summary>
    Private Sub Ctrl_Enabled(ByVal Enabled As Boolean, Optional ByVal Statustext As String = "Bereit")
        If Enabled = False Then
            Funktionen.Cursor_Waitcursor()
            _zuletzt_selektiertes_Item = DetailView1.SelectedItem
        End If
        DetailView1.Enabled = Enabled
        DetailView1.Refresh()
        lbStatus.Text = Statustext
        Application.DoEvents()
        If Enabled Then
            Funktionen.Cursor_Default()
            If Not _zuletzt_selektiertes_Item Is Nothing Then
                If _zuletzt_selektiertes_Item.Enabled = True Then
                    DetailView1.SelectedItem = _zuletzt_selektiertes_Item
                    DetailView1.Focus()
                    _zuletzt_selektiertes_Item.SetFocus()
                Else
                    Fokus_ATR()
                End If
            Else
                Fokus_ATR()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The raw text of the ADD item is passed to the driver unchanged; no range or format check is
    ''' made here.
    ''' </summary>
    Private Sub cmdADD_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdADD.Clicked
        Ctrl_Enabled(False, "aktiviere ADD...")
        Tachymetertreiber.Add_Schreiben(txtADD.Text)
        Ctrl_Enabled(True, "Bereit")
    End Sub
End Class
