''' <summary>
''' Control for switching an instrument's ATR, tracklight and laserpointer functions through the
''' global Tachymetertreiber, with a second page that shows CtrlLibelle1. Three Boolean fields hold
''' the last known on/off state of each function. They start False and only reflect the device once
''' Ermittle_Tachymeterstatus has run. Every switch action calls Ctrl_Enabled(False, …) before the
''' driver call and Ctrl_Enabled(True, …) after it, which locks the view, shows progress text and
''' restores focus. Shortcut keys reuse the click handlers, and closing sets ist_Abgebrochen and
''' turns ctrlLibelle_mit_Werten off.
''' </summary>
Public Class ctrlTachymeterSpezialmenü_ALRINOR_TPS_1200

    Private Const Text_ATR_fest As String = "laut INI" 'drückt aus, dass die Vorgabe des Benutzers nicht vom Program beeinflußt werden kann.
    Private _ist_abgebrochen As Boolean
    Private _ATR_ein As Boolean
    Private _Tracklight_ein As Boolean
    Private _Laserpointer_ein As Boolean
    ''' <summary>
    ''' Item that was selected when Ctrl_Enabled last disabled the view; it is reused to restore
    ''' selection and focus when the view is enabled again.
    ''' </summary>
    Private _zuletzt_selektiertes_Item As Resco.Controls.DetailView.Item

    Public Sub New()
        ' Shows the wait cursor and pumps messages so the cursor appears before the slower
        ' InitializeComponent runs.
        Funktionen.Cursor_Waitcursor()
        System.Windows.Forms.Application.DoEvents()

        InitializeComponent()

        ' Portrait sizes are fixed values set before Funktionen.Skalieren, so they get scaled
        ' along with the rest of the control.
        If Funktionen.ist_Hochformat_Bildschirm Then
            Me.Width = 240
            Label1.Width = 240 'für VGA-Auflösung 480 Pixel Breite im Hochformat
            lbStatus.Width = 240
            cmdSchließen.Left -= 50
            HeaderATR1.ItemWidth = 100
            HeaderATR1.LabelFont = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Regular)
            HeaderTracklight1.ItemWidth = 100
            HeaderTracklight1.LabelFont = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Regular)
            HeaderLaserpointer1.ItemWidth = 100
            HeaderLaserpointer1.LabelFont = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Regular)

            HeaderATR2.TextFont = New System.Drawing.Font("Tahoma", 8, System.Drawing.FontStyle.Bold)
            HeaderTracklight2.TextFont = New System.Drawing.Font("Tahoma", 8, System.Drawing.FontStyle.Bold)
            HeaderLaserpointer2.TextFont = New System.Drawing.Font("Tahoma", 8, System.Drawing.FontStyle.Bold)

            cmdATR.ItemWidth = 80
            cmdATR.TextFont = New System.Drawing.Font("Tahoma", 7, System.Drawing.FontStyle.Regular)
            cmdTracklight.ItemWidth = 80
            cmdTracklight.TextFont = New System.Drawing.Font("Tahoma", 7, System.Drawing.FontStyle.Regular)
            cmdLaserpointer.ItemWidth = 80
            cmdLaserpointer.TextFont = New System.Drawing.Font("Tahoma", 7, System.Drawing.FontStyle.Regular)

            ItemPageBreak_MideVo1.TextFont = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Regular)
            ItemPageBreak_MideVo2.TextFont = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Regular)
        End If

        Funktionen.Skalieren(Me, 0, 0)
        ' Sized after scaling so the inset uses the final size: at Width 480, Height 600 and both
        ' factors 2, the size becomes 460×450 at location (10,40).
        CtrlLibelle1.Size = New System.Drawing.Size(CInt(Me.Width - 10 * Globale_Objekte.Skalierungsfaktor_X), CInt(Me.Height - 75 * Globale_Objekte.Skalierungsfaktor_Y))
        CtrlLibelle1.Location = New System.Drawing.Point(CInt(5 * Globale_Objekte.Skalierungsfaktor_X), CInt(20 * Globale_Objekte.Skalierungsfaktor_Y))

        Funktionen.Cursor_Default()
    End Sub

    ''' <summary>
    ''' Last known tracklight state, as read by Ermittle_Tachymeterstatus or set by the toggle
    ''' handler.
    ''' </summary>
    Public ReadOnly Property Tracklightstatus() As Boolean
        Get
            Return _Tracklight_ein
        End Get
    End Property

    ''' <summary>
    ''' Holds the driver-reported ATR state, which can differ from the forced state shown when the
    ''' INI fixes the ATR mode.
    ''' </summary>
    Public ReadOnly Property ATR_automatisch_Status() As Boolean
        Get
            Return _ATR_ein
        End Get
    End Property

    Public Property ist_Abgebrochen() As Boolean
        Get
            Return _ist_abgebrochen
        End Get
        Set(Wert As Boolean)
            _ist_abgebrochen = Wert
            If Wert Then
                ctrlLibelle_mit_Werten.Aktiv = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only flags the control as cancelled and stops ctrlLibelle_mit_Werten; hiding or removing the
    ''' control is left to whoever checks ist_Abgebrochen.
    ''' </summary>
    Private Sub cmdSchließen_Click(sender As Object, e As System.EventArgs) Handles cmdSchließen.Click
        ctrlLibelle_mit_Werten.Aktiv = False
        _ist_abgebrochen = True
    End Sub

    ''' <summary>
    ''' The INI value overrides the passed status: "0" shows OFF and "1" shows ON, and both lock the
    ''' button with Text_ATR_fest. Any other value shows Status as given and leaves the button as it
    ''' is.
    ''' </summary>
    Private Sub Zeige_ATR_Status(Status As Boolean)
        Dim unveraenderbar As Boolean = False

        Dim Text As String = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.ALRINOR_ATR_Modus)
        If Text = "0" Then 'Item so einstellen, dass der Benutzer den Wert nicht selbst ändern kann.
            Status = False
            unveraenderbar = True
        ElseIf Text = "1" Then
            Status = True
            unveraenderbar = True
        End If


        If Status Then
            HeaderATR2.Text = "EIN"
            HeaderATR2.TextBackColor = Color.Green
            cmdATR.Text = If(unveraenderbar, Text_ATR_fest, "ausschalten")
        Else
            HeaderATR2.Text = "AUS"
            HeaderATR2.TextBackColor = Color.Red
            cmdATR.Text = If(unveraenderbar, Text_ATR_fest, "einschalten")
        End If

        ' Only disables the button; no code in this class enables cmdATR again.
        If unveraenderbar Then
            cmdATR.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Branches on the cached field, not on the device. A nonzero driver result is shown as an
    ''' error code and leaves both the field and the display unchanged.
    ''' </summary>
    Private Sub cmdATR_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdATR.Clicked
        If _ATR_ein Then
            Ctrl_Enabled(False, "schalte ATR aus...")
            Dim Fehler As Integer = Globale_Objekte.Tachymetertreiber.ATR_Anzielhilfe_An_Aus(False)
            If Fehler <> 0 Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (ATR aus): " & Fehler, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Else
                Zeige_ATR_Status(False)
                _ATR_ein = False
            End If
            Ctrl_Enabled(True, "Bereit")
        Else
            Ctrl_Enabled(False, "schalte ATR ein...")
            Dim Fehler As Integer = Globale_Objekte.Tachymetertreiber.ATR_Anzielhilfe_An_Aus(True)
            If Fehler <> 0 Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (ATR ein): " & Fehler, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Else
                Zeige_ATR_Status(True)
                _ATR_ein = True
            End If
            Ctrl_Enabled(True, "Bereit")
        End If
    End Sub

    ''' <summary>
    ''' Must be called by the owner to fill the fields and labels. Until then all three show OFF.
    ''' </summary>
    Public Sub Ermittle_Tachymeterstatus()
        Ctrl_Enabled(False, "ermittle Tachymeterstatus...")

        _ATR_ein = Globale_Objekte.Tachymetertreiber.ATR_Anzielhilfe_Status()
        ' The laserpointer and tracklight queries run only if the previous driver exchange
        ' succeeded; otherwise the field keeps its earlier value.
        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then
            _Laserpointer_ein = Globale_Objekte.Tachymetertreiber.Laserpointer_Status()
        End If
        ' Re-checks the flag, which now reflects the laserpointer query, so a failed laserpointer
        ' read also skips the tracklight read.
        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then
            _Tracklight_ein = Globale_Objekte.Tachymetertreiber.Tracklight_Status()
        End If

        Zeige_ATR_Status(_ATR_ein)
        Zeige_Tracklight_Status(_Tracklight_ein)
        Zeige_Laserpointer_Status(_Laserpointer_ein)

        Ctrl_Enabled(True, "Bereit")
    End Sub

    Private Sub Zeige_Tracklight_Status(Status As Boolean)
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

    ''' <summary>
    ''' Unlike the ATR handler, the field and display switch without looking at any result from the
    ''' driver.
    ''' </summary>
    Private Sub cmdTracklight_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdTracklight.Clicked
        If _Tracklight_ein Then
            Ctrl_Enabled(False, "schalte Tracklight aus...")
            Globale_Objekte.Tachymetertreiber.Tracklight_An_Aus(False)
            Zeige_Tracklight_Status(False)
            _Tracklight_ein = False
            Ctrl_Enabled(True, "Bereit")
        Else
            Ctrl_Enabled(False, "schalte Tracklight ein...")
            Globale_Objekte.Tachymetertreiber.Tracklight_An_Aus(True)
            Zeige_Tracklight_Status(True)
            _Tracklight_ein = True
            Ctrl_Enabled(True, "Bereit")
        End If
    End Sub

    Private Sub Zeige_Laserpointer_Status(Status As Boolean)
        If Status Then
            HeaderLaserpointer2.Text = "EIN"
            HeaderLaserpointer2.TextBackColor = Color.Green
            cmdLaserpointer.Text = "ausschalten"
        Else
            HeaderLaserpointer2.Text = "AUS"
            HeaderLaserpointer2.TextBackColor = Color.Red
            cmdLaserpointer.Text = "einschalten"
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the tracklight toggle: the state flips without checking a driver result.
    ''' </summary>
    Private Sub cmdLaserpointer_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdLaserpointer.Clicked
        If _Laserpointer_ein Then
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
    End Sub

    'das Fokus-Event reicht, weil kein Wert in ein Item eingegeben werden kann, sondern die Entscheidungen über ItemClicked laufen.
    Private Sub DetailView1_ItemClick(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemClick
        DetailView1.SelectedItem = Nothing
    End Sub

    Private Sub DetailView1_ItemGotFocus(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemGotFocus
        DetailView1.SelectedItem = Nothing
    End Sub

    ''' <summary>
    ''' The check uses a cleaned key code so the configured F10 key matches. The key is marked
    ''' handled even when closing is disabled.
    ''' </summary>
    Private Sub ctrlTelemetrieTachymeterMenü_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, DetailView1.KeyDown
        If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(CInt(e.KeyCode)) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If cmdSchließen.Enabled Then
                cmdSchließen_Click(cmdSchließen, New EventArgs)
                Exit Sub
            End If
        End If
        'in übergeordneten Controls auf weitere, spezielle Tastatureingaben prüfen
    End Sub

    ''' <summary>
    ''' Default focus target, used by Ctrl_Enabled when no usable previously selected item exists.
    ''' </summary>
    Public Sub Fokus_ATR()
        DetailView1.Focus()
        DetailView1.SelectedItem = cmdATR
        cmdATR.SetFocus()
    End Sub

    Private Sub ctrlTelemetrieTachymeterMenü_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress, DetailView1.KeyPress
        'löst Schnellwahl-Tasten aus.
        Select Case Char.ToLower(e.KeyChar)
            Case Char.ToLower("A"c) 'ATR: toggeln
                e.Handled = True
                ' Shortcuts act only on page 0, where the buttons are, and only for enabled
                ' buttons, so a locked ATR button cannot be toggled by key.
                If DetailView1.CurrentPageIndex = 0 Then
                    If cmdATR.Enabled Then
                        DetailView1.SelectedItem = cmdATR
                        ' Selecting the item first makes Ctrl_Enabled save and later restore it as
                        ' the focused item.
                        cmdATR_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                End If
            Case Char.ToLower("T"c) 'Tracklight: toggeln
                e.Handled = True
                If DetailView1.CurrentPageIndex = 0 Then
                    If cmdTracklight.Enabled Then
                        DetailView1.SelectedItem = cmdTracklight
                        cmdTracklight_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                End If
            Case Char.ToLower("L"c) 'Laserpointer: toggeln
                e.Handled = True
                If DetailView1.CurrentPageIndex = 0 Then
                    If cmdLaserpointer.Enabled Then
                        DetailView1.SelectedItem = cmdLaserpointer
                        cmdLaserpointer_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' A disable call stores the current selection. The matching enable call restores it if that
    ''' item is still enabled, else focuses cmdATR. Calls must come in disable/enable pairs, or a
    ''' stale item is restored.
    ''' </summary>
    Private Sub Ctrl_Enabled(Enabled As Boolean, Optional Statustext As String = "Bereit")
        If Enabled = False Then
            Funktionen.Cursor_Waitcursor()
            _zuletzt_selektiertes_Item = DetailView1.SelectedItem
        End If
        DetailView1.Enabled = Enabled
        DetailView1.Refresh()
        lbStatus.Text = Statustext
        ' Lets the status text and the disabled state paint before the caller's blocking driver
        ' call.
        System.Windows.Forms.Application.DoEvents()
        If Enabled = True Then
            Funktionen.Cursor_Default()
            If Not _zuletzt_selektiertes_Item Is Nothing Then
                If _zuletzt_selektiertes_Item.Enabled Then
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
    ''' ctrlLibelle_mit_Werten runs only while page 1 is shown, so leaving that page stops it as
    ''' well as hiding CtrlLibelle1.
    ''' </summary>
    Private Sub DetailView1_PageChanged(sender As Object, e As System.EventArgs) Handles DetailView1.PageChanged
        CtrlLibelle1.Visible = (DetailView1.CurrentPageIndex = 1)
        ctrlLibelle_mit_Werten.Aktiv = (DetailView1.CurrentPageIndex = 1)
    End Sub
End Class
