' Provides a menu control for remote-operating a total station through Tachymetertreiber: prism
' lock, automatic lock, tracklight, ATR aiming aid, laser pointer, battery display and
' joystick-style turning. Each button handler greys the control out with a status text via
' Ctrl_Enabled, calls the driver, then updates a cached flag (_Lockstatus_ein, _Tracklight_ein,
' _ATR_ein, _Laserpointer_ein) and its EIN/AUS header; lock and ATR changes are recorded only on a
' zero driver result. The direction buttons change HzSpeed or VSpeed, whose setters reach the
' driver only while _Joystick_Aktiv is True. Setting ist_Abgebrochen tears the session down,
' stopping the joystick if it was used, disposing a camera photo and applying prism and weather
' values.
Partial Public Class ctrlTelemetrieTachymeterMenü_ALRINOR_TPS_TS
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Shared helper used when a driver call returns a negative code; the code is embedded in the
    ''' text so the user can report it, and only an OK button is offered.
    ''' </summary>
    Private Shared Sub Messagebox_keine_Verbindung(ByVal ret As Integer)
        Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Verbindung zum Tachymeter: " & ret & Environment.NewLine & Environment.NewLine & "Bitte prüfen Sie ggf. die Verbindungseinstellungen in den Parametern.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
    End Sub

#Region " Teil 1: Allgemeine Funktionen für Tachymeter "

#Region "Joystick"
    ''' <summary>
    ''' The wait cursor and DoEvents come first so the cursor change is painted before the slower
    ''' InitializeComponent and layout work.
    ''' </summary>
    Public Sub New()
        Funktionen.Cursor_Waitcursor()
        Application.DoEvents()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Portrait screens get a 240-pixel-wide layout: the close button moves 40 pixels left, and
        ' the toggle items get 80-pixel value columns with a smaller 7-point font so they fit
        ' before Skalieren is applied.
        If Funktionen.ist_Hochformat_Bildschirm Then
            Me.Width = 240
            Label1.Width = 240
            lbStatus.Width = 240
            cmdSchließen.Left = cmdSchließen.Left - 40
            cmdLockStatus.ItemWidth = 80
            cmdLockStatus.TextFont = New Font("Tahoma", 7, FontStyle.Regular)
            cmdAutoLock.ItemWidth = 80
            cmdAutoLock.TextFont = New Font("Tahoma", 7, FontStyle.Regular)
            cmdTracklight.ItemWidth = 80
            cmdTracklight.TextFont = New Font("Tahoma", 7, FontStyle.Regular)
            cmdATR.ItemWidth = 80
            cmdATR.TextFont = New Font("Tahoma", 7, FontStyle.Regular)
            cmdLaserpointer.ItemWidth = 80
            cmdLaserpointer.TextFont = New Font("Tahoma", 7, FontStyle.Regular)
            cmdPowersearch_L.ItemWidth = 47
            cmdPowersearch_R.ItemWidth = 47
            cmdPowersearch_H.ItemWidth = -1
            HeaderJoystick_Status_H.LabelWidth -= 20
            HeaderJoystick_Status_H.ItemWidth -= 20
            cmdJoystick_Prisma.LabelWidth = 25
            cmdJoystick_Prisma.TextFont = New Font("Tahoma", 7, FontStyle.Bold)
            picKamera.Left = 40

        End If
        Funktionen.Skalieren(Me, 0.0, 0.0)
        ItemPageBreak_MideVo5.Visible = False

        ' The level control fills the control minus 10 scaled pixels in width and 70 in height;
        ' e.g. Width 240 and factor 1 give 230 wide, and the next line centres it at Left = 120 -
        ' 115 = 5, 20 scaled pixels from the top.
        CtrlLibelle1.Size = New Size(Me.Width - 10 * Globale_Objekte.Skalierungsfaktor_X, Me.Height - 70 * Globale_Objekte.Skalierungsfaktor_Y)
        CtrlLibelle1.Location = New Point(Me.Width / 2 - CtrlLibelle1.Width / 2, 20 * Globale_Objekte.Skalierungsfaktor_Y)


        ' These assignments run before _Joystick_Aktiv is set True below, so unless that field is
        ' already True they only reset the progress bars and button enabling without a driver
        ' call.
        HzSpeed = 0.0
        VSpeed = 0.0


        _Joystick_Aktiv = True
        Funktionen.Cursor_Default()

    End Sub

    Private _HzSpeed As Double = 0.0
    ''' <summary>
    ''' Horizontal joystick speed. The setter keeps the old value when |value| exceeds 0.5,
    ''' otherwise stores it rounded to 6 decimals. If _Joystick_Aktiv is set, it switches joystick
    ''' mode on when not yet connected, treats driver codes 0 and 1793 as success, then sends both
    ''' current speeds. On any other code the previous speed is restored. The bars and buttons are
    ''' refreshed on every call.
    ''' </summary>
    Private Property HzSpeed() As Double
        Get
            Return _HzSpeed
        End Get
        Set(ByVal value As Double)
            Dim hs As Double
            Dim lreturn As Integer

            ' Old value kept so a failed joystick activation can roll the speed back.
            hs = _HzSpeed
            If Math.Abs(value) <= 0.5 Then
                _HzSpeed = Math.Round(value, 6)
            End If

            ' Clearing _Joystick_Aktiv during the driver work means any nested speed assignment
            ' only updates the display; it is set True again at the end of this block.
            If _Joystick_Aktiv = True Then
                _Joystick_genutzt = True
                _Joystick_Aktiv = False

                Ctrl_Enabled(False, "führe Joystickbefehl aus...")
                ' When already connected, lreturn keeps its initial 0, so the code below takes the
                ' success path and only the speed is sent.
                If _Joystick_verbunden = False Then
                    lreturn = Tachymetertreiber.Joystick_An_Aus(True)
                End If
                If lreturn < 0 Then
                    Messagebox_keine_Verbindung(lreturn)
                Else
                    Select Case lreturn
                        Case 0, 1793
                        Case Else
                            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Aktivierung der Joystickfunktion: " & lreturn, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    End Select
                End If

                ' On success the tracklight is shown as on and both speeds go to the driver in one
                ' call, so a change of one axis also resends the other.
                If lreturn = 0 OrElse lreturn = 1793 Then
                    _Joystick_verbunden = True
                    Zeige_Tracklight_Status(True)
                    _Tracklight_ein = True
                    lreturn = Tachymetertreiber.Joystick_Geschwindigkeit_ändern(HzSpeed, VSpeed)
                    If lreturn <> 0 Then
                        Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Änderung der Joystickgeschwindigkeit: " & lreturn, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    End If
                Else
                    _HzSpeed = hs
                End If
                Ctrl_Enabled(True, "Bereit")
                _Joystick_Aktiv = True
            End If

            ' Direction is split across two bars: a positive speed fills pgb_H2 and a negative one
            ' fills pgb_H, scaled by 100; e.g. 0.25 gives pgb_H2 = 25, and -0.1 gives pgb_H = 10.
            If _HzSpeed > 0 Then
                pgb_H.Value = 0
                pgb_H2.Value = CInt(_HzSpeed * 100)
            Else
                pgb_H.Value = CInt(Math.Abs(_HzSpeed * 100))
                pgb_H2.Value = 0
            End If
            HeaderJoystick_Status_H.Text = String.Empty
            ' Stop stays available while anything moves or the joystick mode is connected; locking
            ' and the prism button are allowed only when both axes are at zero.
            cmdJoystick_Stop.Enabled = (_HzSpeed <> 0.0 OrElse _VSpeed <> 0.0 OrElse _Joystick_verbunden)
            cmdLockStatus.Enabled = (_HzSpeed = 0.0 AndAlso _VSpeed = 0.0)
            cmdJoystick_Prisma.Enabled = (_HzSpeed = 0.0 AndAlso _VSpeed = 0.0)
            DetailView1.Refresh()

        End Set
    End Property

    Private _VSpeed As Double = 0.0
    ''' <summary>
    ''' Vertical counterpart of HzSpeed with the same 0.5 limit, 6-decimal rounding, success codes 0
    ''' and 1793, rollback on failure and combined speed transmission.
    ''' </summary>
    Private Property VSpeed() As Double
        Get
            Return _VSpeed
        End Get
        Set(ByVal value As Double)
            Dim vs As Double
            Dim lreturn As Integer

            vs = _VSpeed
            If Math.Abs(value) <= 0.5 Then
                _VSpeed = Math.Round(value, 6)
            End If

            If _Joystick_Aktiv = True Then
                _Joystick_genutzt = True
                _Joystick_Aktiv = False
                Ctrl_Enabled(False, "führe Joystickbefehl aus...")
                If _Joystick_verbunden = False Then
                    lreturn = Tachymetertreiber.Joystick_An_Aus(True)
                End If
                If lreturn < 0 Then
                    Messagebox_keine_Verbindung(lreturn)
                Else
                    Select Case lreturn
                        Case 0, 1793
                        Case Else
                            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Aktivierung der Joystickfunktion: " & lreturn, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    End Select
                End If

                If lreturn = 0 OrElse lreturn = 1793 Then
                    _Joystick_verbunden = True

                    Zeige_Tracklight_Status(True)
                    _Tracklight_ein = True

                    lreturn = Tachymetertreiber.Joystick_Geschwindigkeit_ändern(HzSpeed, VSpeed)
                    If lreturn <> 0 Then
                        Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Änderung der Joystickgeschwindigkeit: " & lreturn, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    End If

                Else
                    _VSpeed = vs
                End If
                Ctrl_Enabled(True, "Bereit")
                _Joystick_Aktiv = True
            End If

            ' Positive vertical speed fills pgb_V2, negative fills pgb_V, each as speed times 100.
            If _VSpeed > 0 Then
                pgb_V.Value = 0
                pgb_V2.Value = CInt(_VSpeed * 100)
            Else
                pgb_V.Value = CInt(Math.Abs(_VSpeed * 100))
                pgb_V2.Value = 0
            End If
            HeaderJoystick_Status_V.Text = String.Empty
            cmdJoystick_Stop.Enabled = (_HzSpeed <> 0.0 OrElse _VSpeed <> 0.0 OrElse _Joystick_verbunden)

            cmdLockStatus.Enabled = (_HzSpeed = 0.0 AndAlso _VSpeed = 0.0)
            cmdJoystick_Prisma.Enabled = (_HzSpeed = 0.0 AndAlso _VSpeed = 0.0)
            DetailView1.Refresh()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Read-only views of the cached states, so callers see what this control last recorded rather
    ''' than querying the instrument.
    ''' </summary>
    Public ReadOnly Property Lockstatus() As Boolean
        Get
            Return _Lockstatus_ein
        End Get
    End Property

    Public ReadOnly Property Tracklightstatus() As Boolean
        Get
            Return _Tracklight_ein
        End Get
    End Property

    Public ReadOnly Property ATR_automatisch_Status() As Boolean
        Get
            Return _ATR_ein
        End Get
    End Property

    Public ReadOnly Property Joystick_Geschwindigkeit_H() As Double
        Get
            Return _HzSpeed
        End Get
    End Property

    Public ReadOnly Property Joystick_Geschwindigkeit_V() As Double
        Get
            Return _VSpeed
        End Get
    End Property

    ''' <summary>
    ''' Setting this property, whatever the value, runs the cleanup below; True additionally
    ''' deactivates the level display with values.
    ''' </summary>
    Public Property ist_Abgebrochen() As Boolean
        Get
            Return _ist_abgebrochen
        End Get
        Set(ByVal value As Boolean)
            _ist_abgebrochen = value
            If value = True Then
                ctrlLibelle_mit_Werten.Aktiv = False
            End If
            Funktionen.Cursor_Waitcursor()
            Application.DoEvents()

            ' The joystick is only shut down if a speed setter reached the driver in this session;
            ' speeds are zeroed before joystick mode is switched off.
            If _Joystick_genutzt = True Then
                Tachymetertreiber.Joystick_Geschwindigkeit_ändern(0.0, 0.0)
                Tachymetertreiber.Joystick_An_Aus(False)
                _Joystick_verbunden = False


                Zeige_Tracklight_Status(False)
                _Tracklight_ein = False
            End If

            'Kamerafoto löschen falls erstellt
            If _Kamerafoto IsNot Nothing Then
                picKamera.Visible = False
                picKamera.Image = Nothing
                _Kamerafoto.Dispose()
            End If

            ' Prism and temperature/pressure settings are applied as the last step of closing.
            Prisma_setzen()

            'Temperatur/Luftdruck setzen falls benötigt
            Temperatur_und_Luftdruck_setzen(False)

            Funktionen.Cursor_Default()

        End Set
    End Property

    ''' <summary>
    ''' Closing simply routes through ist_Abgebrochen so all cleanup lives in one place.
    ''' </summary>
    Private Sub cmdSchließen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSchließen.Click
        ctrlLibelle_mit_Werten.Aktiv = False
        ist_Abgebrochen = True
    End Sub

    ''' <summary>
    ''' Shows the lock state as a green EIN or red AUS header and offers the opposite action on the
    ''' button.
    ''' </summary>
    Private Sub Zeige_Lockstatus(ByVal Lockstatus As Boolean)
        If Lockstatus = True Then
            HeaderLockstatus2.Text = "EIN"
            HeaderLockstatus2.TextBackColor = Color.Green
            cmdLockStatus.Text = "auslo&ggen"
        Else
            HeaderLockstatus2.Text = "AUS"
            HeaderLockstatus2.TextBackColor = Color.Red
            cmdLockStatus.Text = "einlo&ggen"
        End If
    End Sub
    Private Sub Zeige_automatisch_Einloggen_Status(ByVal Status As Boolean)
        If Status = True Then
            HeaderAutoLock2.Text = "EIN"
            HeaderAutoLock2.TextBackColor = Color.Green
            cmdAutoLock.Text = "ausschalte&n"
        Else
            HeaderAutoLock2.Text = "AUS"
            HeaderAutoLock2.TextBackColor = Color.Red
            cmdAutoLock.Text = "einschalte&n"
        End If
    End Sub


    ''' <summary>
    ''' Releases the prism lock. The tracklight is switched off first, then lock, and both flags are
    ''' cleared regardless of the driver result; ATR state is re-read from the driver because
    ''' releasing the lock can change it. Only the lock-off result code is returned.
    ''' </summary>
    Private Function Lock_aufheben() As Integer
        Dim lreturn As Integer

        '1. Tracklight auschalten, da bei Lock aufheben nicht möglich
        Tachymetertreiber.Tracklight_An_Aus(False)
        lreturn = Tachymetertreiber.ATR_Lock_An_Aus(False)
        Zeige_Lockstatus(False)
        _Lockstatus_ein = False
        Zeige_Tracklight_Status(False)
        _Tracklight_ein = False

        _ATR_ein = Tachymetertreiber.ATR_Anzielhilfe_Status
        Zeige_ATR_Status(_ATR_ein)

        Return lreturn
    End Function

    ''' <summary>
    ''' Toggles the prism lock. Before locking on, joystick mode is deactivated; a nonzero result
    ''' from auf_Prisma_einloggen is shown as prism-not-found and leaves the lock flag unchanged,
    ''' while ATR status is refreshed either way.
    ''' </summary>
    Private Sub cmdLockStatus_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdLockStatus.Clicked
        Dim Lockstatus As Integer

        If _Lockstatus_ein = True Then
            Ctrl_Enabled(False, "schalte Lock aus...")
            Lock_aufheben()
            Ctrl_Enabled(True, "Bereit")
        Else
            Ctrl_Enabled(False, "schalte Lock ein...")
            Deaktiviere_Joystick()

            Lockstatus = Tachymetertreiber.auf_Prisma_einloggen
            If Lockstatus <> 0 Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Prisma nicht gefunden / Fehler: " & Lockstatus, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Else
                Zeige_Lockstatus(True)
                _Lockstatus_ein = True
            End If
            _ATR_ein = Tachymetertreiber.ATR_Anzielhilfe_Status()
            Zeige_ATR_Status(_ATR_ein)
            Ctrl_Enabled(True, "Bereit")
        End If
    End Sub

    ''' <summary>
    ''' Automatic lock is a stored parameter, toggled without any driver call.
    ''' </summary>
    Private Sub cmdAutoLock_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdAutoLock.Clicked
        Parameter.Tachymeter_automatisch_Einloggen = Not Parameter.Tachymeter_automatisch_Einloggen
        Zeige_automatisch_Einloggen_Status(Parameter.Tachymeter_automatisch_Einloggen)
    End Sub

    ''' <summary>
    ''' Gate for joystick moves: returns True when no lock is active, or when the user confirms with
    ''' OK and the lock has been released; Cancel returns False and keeps the lock.
    ''' </summary>
    Private Function Lock_aufheben_Abfrage() As Boolean
        If _Lockstatus_ein = True Then

            Dim Antwort As Microsoft.VisualBasic.MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Prisma ist momentan eingeloggt!" & Environment.NewLine & Environment.NewLine & "Bindung aufheben?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
            If Antwort <> Microsoft.VisualBasic.MsgBoxResult.Ok Then
                Return False
            Else
                Lock_aufheben()
            End If

        End If
        Return True
    End Function

    Private Sub Zeige_Tracklight_Status(ByVal Status As Boolean)
        If Status = True Then
            HeaderTracklight2.Text = "EIN"
            HeaderTracklight2.TextBackColor = Color.Green
            cmdTracklight.Text = "ausschal&ten"
        Else
            HeaderTracklight2.Text = "AUS"
            HeaderTracklight2.TextBackColor = Color.Red
            cmdTracklight.Text = "einschal&ten"
        End If
    End Sub

    ''' <summary>
    ''' Switches the tracklight off and records that; the driver result is not examined.
    ''' </summary>
    Private Function Tracklight_ausschalten() As Integer
        Tachymetertreiber.Tracklight_An_Aus(False)
        Zeige_Tracklight_Status(False)
        _Tracklight_ein = False
    End Function

    ''' <summary>
    ''' Tracklight toggling updates the flag and header without checking the driver result.
    ''' </summary>
    Private Sub cmdTracklight_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdTracklight.Clicked
        If _Tracklight_ein = True Then
            Ctrl_Enabled(False, "schalte Tracklight aus...")
            Tracklight_ausschalten()
            Ctrl_Enabled(True, "Bereit")
        Else
            Ctrl_Enabled(False, "schalte Tracklight ein...")
            Tachymetertreiber.Tracklight_An_Aus(True)
            Zeige_Tracklight_Status(True)
            _Tracklight_ein = True
            Ctrl_Enabled(True, "Bereit")
        End If
    End Sub

    ''' <summary>
    ''' The INI setting ALRINOR_ATR_Modus overrides the passed status: "0" forces AUS, "1" forces
    ''' EIN, and in both cases the button shows Text_ATR_fest and is disabled; any other value
    ''' displays the passed status. This method never re-enables the button.
    ''' </summary>
    Private Sub Zeige_ATR_Status(ByVal Status As Boolean)
        Dim ini_wert As String

        'ATR fest?
        Dim fest As Boolean = False
        ini_wert = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.ALRINOR_ATR_Modus)

        Select Case ini_wert
            Case "0"
                Status = False
                fest = True
            Case "1"
                Status = True
                fest = True
        End Select

        If Status = True Then
            HeaderATR2.Text = "EIN"
            HeaderATR2.TextBackColor = Color.Green
            cmdATR.Text = If(fest, Text_ATR_fest, "aussch&alten")
        Else
            HeaderATR2.Text = "AUS"
            HeaderATR2.TextBackColor = Color.Red
            cmdATR.Text = If(fest, Text_ATR_fest, "einsch&alten")
        End If

        If fest = True Then
            cmdATR.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Toggles the ATR aiming aid; the flag and header change only when the driver returns 0,
    ''' otherwise the code is shown.
    ''' </summary>
    Private Sub cmdATR_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdATR.Clicked
        Dim returns As Integer

        If _ATR_ein = True Then
            Ctrl_Enabled(False, "schalte ATR aus...")
            returns = Tachymetertreiber.ATR_Anzielhilfe_An_Aus(False)
            If returns <> 0 Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (ATR aus): " & returns, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Else
                Zeige_ATR_Status(False)
                _ATR_ein = False
            End If
            Ctrl_Enabled(True, "Bereit")
        Else
            Ctrl_Enabled(False, "schalte ATR ein...")
            ' Uses the driver's lock state rather than _Lockstatus_ein, and releases any active
            ' lock before ATR is switched on.
            If Tachymetertreiber.Lockstatus Then
                Lock_aufheben()
            End If

            returns = Tachymetertreiber.ATR_Anzielhilfe_An_Aus(True)
            If returns <> 0 Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (ATR ein): " & returns, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Else
                Zeige_ATR_Status(True)
                _ATR_ein = True
            End If
            Ctrl_Enabled(True, "Bereit")
        End If

    End Sub


    Private Sub Zeige_Laserpointer_Status(ByVal Status As Boolean)
        If Status = True Then
            HeaderLaserpointer2.Text = "EIN"
            HeaderLaserpointer2.TextBackColor = Color.Green
            cmdLaserpointer.Text = "ausschalt&en"
        Else
            HeaderLaserpointer2.Text = "AUS"
            HeaderLaserpointer2.TextBackColor = Color.Red
            cmdLaserpointer.Text = "einschalt&en"
        End If
    End Sub
    ''' <summary>
    ''' Laser pointer toggling relies on the cached flag; the driver result is ignored.
    ''' </summary>
    Private Sub cmdLaserpointer_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdLaserpointer.Clicked

        If _Laserpointer_ein = True Then
            Ctrl_Enabled(False, "(de-)aktiviere Laserpointer...")
            Tachymetertreiber.Laserpointer_An_Aus(False)
            Zeige_Laserpointer_Status(False)
            _Laserpointer_ein = False
            Ctrl_Enabled(True, "Bereit")
        Else
            Ctrl_Enabled(False, "(de-)aktiviere Laserpointer...")
            Tachymetertreiber.Laserpointer_An_Aus(True)
            Zeige_Laserpointer_Status(True)
            _Laserpointer_ein = True
            Ctrl_Enabled(True, "Bereit")
        End If
    End Sub


    'Batteriestand im Header anzeigen
    Private Sub Zeige_Batteriestatus(ByVal Status As Double)
        'nur Wert zwischen 0 und 1 erlaubt

        If Status > 1 Then
            ' Values above 1 are taken as percentages, e.g. 75 becomes 0.75; negative values are
            ' clamped to 0.
            Status = Status / 100
        ElseIf Status < 0 Then
            Status = 0
        End If

        ' Colour bands: above 0.5 green, from 0.3 to 0.5 yellow fading to dark green, below 0.3
        ' pink to dark red; e.g. 0.4 is drawn yellow and sets the bar to 40.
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

        pbBatterie.Value = Status * 100

        pbBatterie.Visible = True
    End Sub

#End Region

#Region " Teil 3: Joystick "

    ''' <summary>
    ''' Each direction button enables the angle timer and calls Winkelmessung_auf_Abschluss_warten
    ''' before asking about the lock. _Joystick_Aktiv is set True so the speed setter talks to the
    ''' driver, then the speed steps by _Hz_V_Speed; left subtracts, right adds. A step that would
    ''' exceed 0.5 is rejected by the setter, yet the unchanged speeds are still sent. Page 3 is
    ''' shown even if the user cancelled.
    ''' </summary>
    Private Sub cmdJoystick_Links_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdJoystick_Links.Click
        tmrWinkel.Enabled = True
        Winkelmessung_auf_Abschluss_warten()
        If Lock_aufheben_Abfrage() Then
            _Joystick_Aktiv = True
            HzSpeed = HzSpeed - _Hz_V_Speed
        End If
        DetailView1.CurrentPageIndex = 3
    End Sub

    Private Sub cmdJoystick_Rechts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdJoystick_Rechts.Click
        tmrWinkel.Enabled = True
        Winkelmessung_auf_Abschluss_warten()
        If Lock_aufheben_Abfrage() Then
            _Joystick_Aktiv = True
            HzSpeed = HzSpeed + _Hz_V_Speed
        End If
        DetailView1.CurrentPageIndex = 3
    End Sub

    ''' <summary>
    ''' Down increases VSpeed and up decreases it, both by the same step as the horizontal buttons.
    ''' </summary>
    Private Sub cmdJoystick_Unten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdJoystick_Unten.Click
        tmrWinkel.Enabled = True
        Winkelmessung_auf_Abschluss_warten()
        If Lock_aufheben_Abfrage() Then
            _Joystick_Aktiv = True
            VSpeed = VSpeed + _Hz_V_Speed
        End If
        DetailView1.CurrentPageIndex = 3
    End Sub

    Private Sub cmdJoystick_Oben_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdJoystick_Oben.Click
        tmrWinkel.Enabled = True
        Winkelmessung_auf_Abschluss_warten()
        If Lock_aufheben_Abfrage() Then
            _Joystick_Aktiv = True
            VSpeed = VSpeed - _Hz_V_Speed
        End If
        DetailView1.CurrentPageIndex = 3
    End Sub

#End Region

#Region " Steuerelemente "

    ''' <summary>
    ''' Combobox items keep their normal behaviour; tapping the pressure or temperature item passes
    ''' "L" or "T" to Funktionen.SendKeys, and the selection is cleared so the same item can be
    ''' tapped again.
    ''' </summary>
    Private Sub DetailView1_ItemClick(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemClick
        If TypeOf e.item Is ItemCombobox_MideVo Then
            Exit Sub
        ElseIf e.item Is txtLuftdruck Then
            Funktionen.SendKeys("L")
            Application.DoEvents()
        ElseIf e.item Is txtTemperatur Then
            Funktionen.SendKeys("T")
            Application.DoEvents()
        End If
        DetailView1.SelectedItem = Nothing
    End Sub

    ''' <summary>
    ''' Focus on anything but a combobox item drops the selection, so no item stays highlighted.
    ''' </summary>
    Private Sub DetailView1_ItemGotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemGotFocus
        If TypeOf e.item Is ItemCombobox_MideVo = False Then
            DetailView1.SelectedItem = Nothing
        End If
    End Sub

#End Region

    Private _Winkelmessung_Punkte As Integer = 3
    ''' <summary>
    ''' Starts False, so no angle measurement counts as running when the control is created.
    ''' </summary>
    Private _Winkelmessung_läuft As Boolean = False
End Class
