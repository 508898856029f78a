' Implements a control panel for a total station. Its buttons switch lock, tracklight, ATR, laser
' pointer and auto-lock, trigger a prism search and change face, all through the global instrument
' driver. Each handler mirrors the outcome into private flags, which the Zeige_* methods paint as
' EIN/AUS headers. The device handlers share one order: wait out a running angle reading, disable
' the view with a status text via Ctrl_Enabled, call the driver, re-enable and restore focus, then
' restart the angle timer. That timer polls direction and zenith angles, with _Winkelmessung_läuft
' keeping readings from overlapping. Setting ist_Abgebrochen marks the panel as cancelled, stops
' the polling and stores the chosen prism name in the registry.
Imports System.Threading
Imports NorbeTia.Basis

''' <summary>
''' Control panel for a SELVATRO PS total station. The local flags mirror what was last read from or
''' sent to the instrument. The Zeige_* methods only repaint from them and never query the device.
''' </summary>
Public Class ctrlTelemetrieTachymeterMenü_SELVATRO_PS
#Region "Variablen für diese Klasse"
    ''' <summary>
    ''' Battery level as last read from the driver, either a 0..1 fraction or a percentage; it keeps
    ''' its previous value when a refresh cannot read the device.
    ''' </summary>
    Private _Batteriestatus As Double
    ''' <summary>
    ''' Prism list taken from the driver; combo index i (for i &gt; 0) maps to _Prismen(i - 1),
    ''' because index 0 is the fixed "Tachymetereinstellung" entry.
    ''' </summary>
    Private _Prismen As List(Of Global.NorbeTia.Tachymeter.Parameter.Prisma_aus_XML)
    ''' <summary>
    ''' Also read, through ist_Abgebrochen, by Winkelmessung_Timer_starten, which keeps the timer
    ''' off once this is True.
    ''' </summary>
    Private _ist_abgebrochen As Boolean
    Private _Lockstatus_ein As Boolean
    Private _Tracklight_ein As Boolean
    Private _ATR_ein As Boolean
    Private _Laserpointer_ein As Boolean
    ''' <summary>
    ''' Saved by Ctrl_Enabled(False) so the same item gets selection and focus back when the view is
    ''' re-enabled.
    ''' </summary>
    Private _zuletzt_selektiertes_Item As Resco.Controls.DetailView.Item ' für Reiterwechsel
    ''' <summary>
    ''' True while Winkelmessung is inside a driver reading; it blocks a second reading and is
    ''' polled by Winkelmessung_auf_Abschluss_warten.
    ''' </summary>
    Private _Winkelmessung_läuft As Boolean = False '201709: für Timer
#End Region
#Region "Messagebox für : keine Verbindung zum Tachymeter"
    ''' <summary>
    ''' Puts the driver's numeric return code into the message, followed by a hint to check the
    ''' connection parameters.
    ''' </summary>
    Private Shared Sub Messagebox_keine_Verbindung(ByVal ret As Integer)
        Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Verbindung zum Tachymeter: " & ret & Environment.NewLine & Environment.NewLine & "Bitte prüfen Sie ggf. die Verbindungseinstellungen in den Parametern.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
    End Sub
#End Region
#Region "Ini"
    Public Sub New()
        MyBase.New()

        ' Wait cursor plus DoEvents so the cursor is painted before the designer setup and the
        ' driver reads below.
        Funktionen.Cursor_Waitcursor()
        Application.DoEvents()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Portrait screens get a 240-pixel layout and 80-pixel button items with a 7-point font so
        ' every button fits on one screen width.
        If Funktionen.ist_Hochformat_Bildschirm() Then
            Me.Width = 240
            Label1.Width = 240
            lbStatus.Width = 240
            cmdSchließen.Left -= 40
            ' 20090117 radikal verschmalern, damit hochkant alles anzuzeigen geht
            cmdLageWechseln.ItemWidth = 80
            cmdLageWechseln.TextFont = New System.Drawing.Font("Tahoma", 7, FontStyle.Regular)
            cmdLockStatus.ItemWidth = 80
            cmdLockStatus.TextFont = New System.Drawing.Font("Tahoma", 7, FontStyle.Regular)
            cmdAutoLock.ItemWidth = 80
            cmdAutoLock.TextFont = New System.Drawing.Font("Tahoma", 7, FontStyle.Regular)
            cmdTracklight.ItemWidth = 80
            cmdTracklight.TextFont = New System.Drawing.Font("Tahoma", 7, FontStyle.Regular)
            cmdATR.ItemWidth = 80
            cmdATR.TextFont = New System.Drawing.Font("Tahoma", 7, FontStyle.Regular)
            cmdLaserpointer.ItemWidth = 80
            cmdLaserpointer.TextFont = New System.Drawing.Font("Tahoma", 7, FontStyle.Regular)
            cmdPowersearch_R.ItemWidth = 80
            cmdPowersearch_R.TextFont = New System.Drawing.Font("Tahoma", 7, FontStyle.Regular)
        End If

        ' Skalierung aller Formularobjekte um den eingestellten Faktor
        Funktionen.Skalieren(Me, 0.0, 0.0)

        '20151018
        If _ist_abgebrochen Then

        Else
            ' The battery bar is only shown when the driver can report a battery level;
            ' Zeige_Batteriestatus makes the same check before painting.
            pbBatterie.Visible = Globale_Objekte.Tachymetertreiber.unterstützt_Batteriestatus
        End If

        ' Prismencombo in Einstellungen füllen
        ' ------------------------------------
        Dim prism_aus_param As Global.NorbeTia.Tachymeter.Parameter.Prisma_aus_XML
        Dim j As Integer
        ' Combo order is fixed: index 0 is "Tachymetereinstellung", then each prism name in list
        ' order, so prism j ends up at index j + 1.
        cmbPrisma.Clear()
        cmbPrisma.Add("Tachymetereinstellung")
        _Prismen = Globale_Objekte.Tachymetertreiber.Prismenliste

        If _Prismen.Count > 0 Then
            For j = 0 To _Prismen.Count - 1
                cmbPrisma.Add(_Prismen.Item(j).Bezeichnung)
            Next
            ' The stored prism is matched by trimmed, case-insensitive name, e.g. a stored " Rund
            ' " selects the entry "rund"; with no match the loop leaves the selection as it is.
            prism_aus_param = Globale_Objekte.Tachymetertreiber.gewähltes_Prisma
            If prism_aus_param IsNot Nothing Then
                ' ist ggf. im Registry gespeicherter Datensatz in Prisma-DB vorhanden?
                For j = 0 To CType(cmbPrisma.Items, Object()).Length - 1
                    ' Index 0 is compared too, so a stored "Tachymetereinstellung" selects the
                    ' first entry.
                    If CType(cmbPrisma.Items, Object())(j).ToString.ToLower.Trim = prism_aus_param.Bezeichnung.ToLower.Trim Then
                        cmbPrisma.SelectedIndex = j
                        Exit For
                    End If
                Next
            Else
                ' No stored prism, or (below) an empty list: fall back to the instrument's own
                ' setting at index 0.
                cmbPrisma.SelectedIndex = 0
            End If
        Else
            cmbPrisma.SelectedIndex = 0
        End If

        Funktionen.Cursor_Default()
    End Sub
#End Region
#Region "Properties, Lock- und Tracklightstatus, Lock aufheben"
    Public ReadOnly Property Lockstatus() As Boolean
        Get
            ' Lockstatus zurückgeben
            Return _Lockstatus_ein
        End Get
    End Property

    Public ReadOnly Property Tracklightstatus() As Boolean
        Get
            ' Tracklightstatus zurückgeben
            Return _Tracklight_ein
        End Get
    End Property

    Public Property ist_Abgebrochen() As Boolean
        Get
            Return _ist_abgebrochen
        End Get
        Set(ByVal Value As Boolean)
            ' The flag is set before anything else so that no later call to
            ' Winkelmessung_Timer_starten switches the polling back on.
            _ist_abgebrochen = Value 'wenn abgebrochen, dann ist hier wahr, sonst falsch

            ' False: a reading still running is waited out without restarting the timer.
            Winkelmessung_auf_Abschluss_warten(False)

            ' Nothing is written when no entry is selected; index 0 is stored as the literal
            ' "Tachymetereinstellung" instead of a prism name.
            If Not cmbPrisma.SelectedItem Is Nothing Then
                If cmbPrisma.SelectedIndex > 0 Then
                    Funktionen.RegWrite_MIDEVO("Tachymeter", "Prisma", cmbPrisma.SelectedItem)
                Else
                    Funktionen.RegWrite_MIDEVO("Tachymeter", "Prisma", "Tachymetereinstellung")
                End If
            End If
        End Set
    End Property

    Private Sub cmdSchließen_Click(sender As Object, e As EventArgs) Handles cmdSchließen.Click
        ' Both the close button and F10 in the KeyDown handler end up here.
        ist_Abgebrochen = True
    End Sub
#End Region
#Region "Status-Anzeige für Lock, automatisches Einloggen, Lock aufheben"
    ''' <summary>
    ''' The same pattern holds for all Zeige_*_Status methods: a green EIN or red AUS header, and a
    ''' button caption naming the opposite action. The &amp; letter is the mnemonic, here G or P,
    ''' which the KeyPress handler also maps to this button.
    ''' </summary>
    Private Sub Zeige_Lockstatus(ByVal Lockstatus As Boolean)
        ' keine tatsächliche Abfrage des Status, lediglich Anzeige
        If Lockstatus Then
            HeaderLockstatus2.Text = "EIN"
            HeaderLockstatus2.TextBackColor = Color.Green
            cmdLockStatus.Text = "auslo&ggen"
        Else
            HeaderLockstatus2.Text = "AUS"
            HeaderLockstatus2.TextBackColor = Color.Red
            cmdLockStatus.Text = "&Prisma suchen"
        End If
    End Sub
    Private Sub Zeige_automatisch_Einloggen_Status(ByVal Status As Boolean)
        ' keine tatsächliche Abfrage des Status, lediglich Anzeige
        If Status Then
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
    ''' The tracklight is switched off before the ATR lock. The returned code comes only from the
    ''' lock call, and the flags and display go to off whatever that code is.
    ''' </summary>
    Private Function Lock_aufheben() As Integer
        ' Lock ausschalten
        ' -----------------
        Globale_Objekte.Tachymetertreiber.Tracklight_An_Aus(False)
        Lock_aufheben = Globale_Objekte.Tachymetertreiber.ATR_Lock_An_Aus(False)
        Zeige_Lockstatus(False)
        _Lockstatus_ein = False
        Zeige_Tracklight_Status(False)
        _Tracklight_ein = False 'Lock aus und Tracklight aus gehen automatisch
    End Function
#End Region
#Region "Lock, automatisch Einloggen"
    Private Sub cmdLockStatus_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdLockStatus.Clicked
        ' False, because the handler restarts the timer itself at the end, after its driver call.
        Winkelmessung_auf_Abschluss_warten(False)

        If _Lockstatus_ein Then
            ' Lock ausschalten
            ' -----------------
            Ctrl_Enabled(False, "schalte Lock aus...")
            ' Lock_aufheben clears both the lock and tracklight flags itself, and its return code
            ' is not examined here.
            Lock_aufheben()
            Ctrl_Enabled(True)
        Else
            ' Lock einschalten
            ' -------------------------
            Ctrl_Enabled(False, "schalte Lock ein...")

            ' Turning the joystick off also sets the tracklight flag and display to off, before
            ' the search starts.
            Deaktiviere_Joystick() ' ggf. deaktivieren

            Dim ret As Integer
            ret = Globale_Objekte.Tachymetertreiber.auf_Prisma_einloggen()

            ' The lock flag is only set when the driver returns 0. A -2 comes back when the search
            ' was cancelled, e.g. by Escape in the KeyDown handler; any other value is shown as an
            ' error.
            If ret <> 0 Then
                ' 0 bedeutet: Prisma gefunden, -2: Abbruch durch den Benutzer
                If ret = -2 Then
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Prismensuche durch Benutzer abgebrochen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Else
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Prisma nicht gefunden / Fehler: " & ret _
                        & Environment.NewLine & Environment.NewLine _
                        & "Bitte prüfen Sie ggf., ob am Tachymeter der korrekte Prismentyp eingestellt ist.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                End If
            Else

                Zeige_Lockstatus(True)
                _Lockstatus_ein = True
            End If

            Ctrl_Enabled(True)
        End If
        ' Runs after both branches; the timer only starts if the panel is not cancelled and the
        ' last driver exchange succeeded.
        Winkelmessung_Timer_starten()
    End Sub
    Private Sub cmdAutoLock_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdAutoLock.Clicked
        ' Auto-lock is a global parameter rather than a device command, so there is no waiting,
        ' disabling or timer restart here.
        Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen = Not (Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen)
        Zeige_automatisch_Einloggen_Status(Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen)
    End Sub
#End Region
#Region "Anzeige aller Tachymeter-Status"
    ''' <summary>
    ''' Reads the device state into the flags and repaints every header. The lock state is always
    ''' read. ATR, laser pointer, tracklight and battery are each read only while the driver reports
    ''' that its last receive succeeded; otherwise their previous flag values are shown. The view is
    ''' re-enabled before the failure message, so the modal box does not appear over a disabled
    ''' view.
    ''' </summary>
    Public Sub Ermittle_Lock_und_Tachymeterstatus()


        ' Status ermitteln
        ' ----------------
        Ctrl_Enabled(False, "ermittle Tachymeterstatus...")

        ' The angles show "-" until the timer delivers the first reading.
        ItemRichtung.Text = "-"
        ItemZenit.Text = "-"
        ' Lockstatus
        _Lockstatus_ein = Globale_Objekte.Tachymetertreiber.Lockstatus

        ' 20170516
        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then
            _ATR_ein = Globale_Objekte.Tachymetertreiber.ATR_Anzielhilfe_Status
        End If

        ' 20170516
        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then
            _Laserpointer_ein = Globale_Objekte.Tachymetertreiber.Laserpointer_Status
        End If

        ' 20170516
        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then
            _Tracklight_ein = Globale_Objekte.Tachymetertreiber.Tracklight_Status
        End If

        ' Batteriestatus
        If Globale_Objekte.Tachymetertreiber.unterstützt_Batteriestatus Then

            ' 20170516
            If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then
                _Batteriestatus = Globale_Objekte.Tachymetertreiber.Batteriestatus
            End If
        End If
        Zeige_Batteriestatus(_Batteriestatus)

        Zeige_Lockstatus(_Lockstatus_ein)
        Zeige_automatisch_Einloggen_Status(Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen)
        Zeige_ATR_Status(_ATR_ein)
        Zeige_Tracklight_Status(_Tracklight_ein)
        Zeige_Laserpointer_Status(_Laserpointer_ein)

        Winkelmessung_Timer_starten()

        Ctrl_Enabled(True)

        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status = False Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Tachymeterstatus konnte nicht abgefragt werden!" & Environment.NewLine & Environment.NewLine & "Bitte prüfen Sie die Verbindung bzw. starten die Geräte neu.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End If
    End Sub
#End Region
#Region "Lock aufheben Abfragen"
    ''' <summary>
    ''' Returns True when nothing is locked, or when the user confirms with OK, in which case the
    ''' lock is released first. Cancel returns False and leaves the lock in place.
    ''' </summary>
    Private Function Lock_aufheben_Abfrage() As Boolean
        ' Gibt True zurück, wenn die Operation durchgeführt werden soll
        If _Lockstatus_ein Then
            Dim Antwort As MsgBoxResult

            Antwort = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Prisma ist momentan eingeloggt!" & Environment.NewLine & Environment.NewLine & "Bindung aufheben?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
            If Antwort <> MsgBoxResult.Ok Then
                Return False
            Else
                Lock_aufheben()
                Return True
            End If
        Else
            Return True
        End If
    End Function
#End Region
#Region "Tracklight"
    Private Sub Zeige_Tracklight_Status(ByVal Status As Boolean)
        ' keine tatsächliche Abfrage des Status, lediglich Anzeige
        If Status Then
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
    ''' Switches off without checking the driver result; the flag and display follow the requested
    ''' state.
    ''' </summary>
    Private Function Tracklight_ausschalten() As Integer
        ' Tracklight ausschalten
        ' -----------------------
        Globale_Objekte.Tachymetertreiber.Tracklight_An_Aus(False)
        Zeige_Tracklight_Status(False)
        _Tracklight_ein = False
    End Function

    Private Sub cmdTracklight_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdTracklight.Clicked
        Winkelmessung_auf_Abschluss_warten(False)

        ' Like the laser pointer, the flag follows the requested state no matter what the driver
        ' call did.
        If _Tracklight_ein Then
            Ctrl_Enabled(False, "schalte Tracklight aus...")
            Tracklight_ausschalten()
            Ctrl_Enabled(True)
        Else
            Ctrl_Enabled(False, "schalte Tracklight ein...")
            Globale_Objekte.Tachymetertreiber.Tracklight_An_Aus(True)
            Zeige_Tracklight_Status(True)
            _Tracklight_ein = True
            Ctrl_Enabled(True)
        End If
        Winkelmessung_Timer_starten()
    End Sub
#End Region
#Region "ATR"
    Private Sub Zeige_ATR_Status(ByVal Status As Boolean)
        ' keine tatsächliche Abfrage des Status, lediglich Anzeige
        If Status Then
            HeaderATR2.Text = "EIN"
            HeaderATR2.TextBackColor = Color.Green
            cmdATR.Text = "aussch&alten"
        Else
            HeaderATR2.Text = "AUS"
            HeaderATR2.TextBackColor = Color.Red
            cmdATR.Text = "einsch&alten"
        End If
    End Sub
    Private Sub cmdATR_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdATR.Clicked
        Dim ret As Integer

        Winkelmessung_auf_Abschluss_warten(False)

        ' Unlike tracklight and laser pointer, the ATR flag and header only change when the driver
        ' returns 0; any other code shows an error and keeps the old state.
        If _ATR_ein Then
            Ctrl_Enabled(False, "schalte ATR aus...")
            ret = Globale_Objekte.Tachymetertreiber.ATR_Anzielhilfe_An_Aus(False)
            If ret <> 0 Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (ATR aus): " & ret, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Else
                Zeige_ATR_Status(False)
                _ATR_ein = False
            End If
            Ctrl_Enabled(True)
        Else
            Ctrl_Enabled(False, "schalte ATR ein...")
            ret = Globale_Objekte.Tachymetertreiber.ATR_Anzielhilfe_An_Aus(True)
            If ret <> 0 Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (ATR ein): " & ret, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Else
                Zeige_ATR_Status(True)
                _ATR_ein = True
            End If
            Ctrl_Enabled(True)
        End If
        Winkelmessung_Timer_starten()
    End Sub
#End Region
#Region "Laserpointer"
    Private Sub Zeige_Laserpointer_Status(ByVal Status As Boolean)
        ' keine tatsächliche Abfrage des Status, lediglich Anzeige
        If Status Then
            HeaderLaserpointer2.Text = "EIN"
            HeaderLaserpointer2.TextBackColor = Color.Green
            cmdLaserpointer.Text = "ausschalt&en"
        Else
            HeaderLaserpointer2.Text = "AUS"
            HeaderLaserpointer2.TextBackColor = Color.Red
            cmdLaserpointer.Text = "einschalt&en"
        End If
    End Sub
    Private Sub Zeige_Batteriestatus(ByVal Status As Double)
        ' 20090121 angepasst, 20151018:

        If Globale_Objekte.Tachymetertreiber.unterstützt_Batteriestatus Then

            ' Values above 1 are taken as percent, e.g. 72 becomes 0.72: green bar, value 72. 0.4
            ' gives yellow and value 40. 0.5 is not above 0.5, so it is still yellow. Below 0.3
            ' the bar is pink/red, and negative values count as 0. A value of exactly 1 is kept as
            ' a fraction and shows 100.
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
        End If
    End Sub

    Private Sub cmdLaserpointer_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdLaserpointer.Clicked
        Winkelmessung_auf_Abschluss_warten(False)

        ' Both branches use the same status text; the flag follows the requested state without
        ' checking the driver.
        If _Laserpointer_ein Then
            Ctrl_Enabled(False, "(de-)aktiviere Laserpointer...")
            Globale_Objekte.Tachymetertreiber.Laserpointer_An_Aus(False)
            Zeige_Laserpointer_Status(False)
            _Laserpointer_ein = False
            Ctrl_Enabled(True)
        Else
            Ctrl_Enabled(False, "(de-)aktiviere Laserpointer...")
            Globale_Objekte.Tachymetertreiber.Laserpointer_An_Aus(True)
            Zeige_Laserpointer_Status(True)
            _Laserpointer_ein = True
            Ctrl_Enabled(True)
        End If
        Winkelmessung_Timer_starten()
    End Sub
#End Region
#Region "Items anklicken: Selektion entfernen"
    Private Sub DetailView1_ItemClick(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemClick
        ' Only the prism combo keeps the selection highlight; clicking any other item clears it.
        If e.item IsNot cmbPrisma Then DetailView1.SelectedItem = Nothing
    End Sub

    Private Sub DetailView1_ItemGotFocus(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemGotFocus
        If e.item IsNot cmbPrisma Then DetailView1.SelectedItem = Nothing
    End Sub

    Private Sub ctrlTelemetrieTachymeterMenü_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown, DetailView1.KeyDown

        ' F10 is compared after the keyboard layout has mapped the key code, and it only triggers
        ' a close while the close button is enabled.
        If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then
            'SONDERBEHANDLUNG ABBRECHEN
            '--------------------------
            e.Handled = True
            If cmdSchließen.Enabled Then cmdSchließen_Click(cmdSchließen, New EventArgs())

        ElseIf e.KeyCode = Keys.Escape Then
            '------------------------------
            e.Handled = True
            '20170414
            If Globale_Objekte.Tachymetertreiber.Prismensuche_läuft Then Globale_Objekte.Tachymetertreiber.Prismensuche_abbrechen()
        End If
    End Sub
#End Region
#Region "LOCK"
    ''' <summary>
    ''' The view takes focus before the item is selected and focused; Ctrl_Enabled falls back to
    ''' this when there is no usable remembered item.
    ''' </summary>
    Public Sub Fokus_LockStatus()
        DetailView1.Focus()
        DetailView1.SelectedItem = cmdLockStatus
        cmdLockStatus.SetFocus()
    End Sub
#End Region
#Region "Powersearch"
    Private Sub cmdPowersearch_R_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPowersearch_R.Clicked

        Dim ret As Integer
        ' Same sequence as the lock handler, except that the current lock is always released
        ' before the search is sent with "R".
        Winkelmessung_auf_Abschluss_warten(False)
        Ctrl_Enabled(False, "suche Prisma...")

        Deaktiviere_Joystick() 'ggf. deaktivieren

        'Lock aus
        Lock_aufheben()

        'Power-search
        ret = Globale_Objekte.Tachymetertreiber.Prismensuche("R")
        If ret <> 0 Then
            ' -2: Abbruch durch den Benutzer
            If ret <> -2 Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Prisma nicht gefunden / Fehler: " & ret, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            End If
        Else
            _Lockstatus_ein = True
            Zeige_Lockstatus(True)
        End If
        Ctrl_Enabled(True)
        Winkelmessung_Timer_starten()
    End Sub
#End Region
#Region "Joystick deaktivieren"
    Private Function Deaktiviere_Joystick() As Integer
        Dim ret As Integer

        ' Joystick deaktivieren.
        ' -----------------------------------------

        ' Für Reflektorloses Messen ERFORDERLICH!!!!

        ret = Globale_Objekte.Tachymetertreiber.Joystick_Geschwindigkeit_ändern(0, 0)
        ' ret from the speed change is overwritten, so the caller only gets the code from
        ' switching the joystick off.
        ret = Globale_Objekte.Tachymetertreiber.Joystick_An_Aus(False)

        ' Da dies das Tracklight ausschaltet, im Zustandsmanagement berücksichtigen
        Zeige_Tracklight_Status(False)
        _Tracklight_ein = False

        ' Blocks the calling thread for 500 ms before the caller sends its next driver command.
        System.Threading.Thread.Sleep(500)

        Return ret
    End Function
#End Region
#Region "Gemeinsamkeiten: Sanduhr und Enable/Disable"
    ''' <summary>
    ''' Disabling shows the wait cursor and saves the selected item. Refresh and DoEvents paint the
    ''' disabled state and the status text before the blocking driver call that usually follows.
    ''' Re-enabling resets the status to the default "Bereit" and returns focus to the saved item if
    ''' it is still enabled, otherwise to the lock button.
    ''' </summary>
    Private Sub Ctrl_Enabled(ByVal Enabled As Boolean, Optional ByVal Statustext As String = "Bereit")
        If Enabled = False Then
            Funktionen.Cursor_Waitcursor()
            _zuletzt_selektiertes_Item = DetailView1.SelectedItem ' für Reiterwechsel und Focus
        End If

        Me.DetailView1.Enabled = Enabled
        Me.DetailView1.Refresh()

        Me.lbStatus.Text = Statustext
        Application.DoEvents()

        If Enabled Then
            Funktionen.Cursor_Default()

            ' Focus auf zuletzt gewähltes Element in der DetailView nach Reiterwechsel:
            If Not _zuletzt_selektiertes_Item Is Nothing Then
                If _zuletzt_selektiertes_Item.Enabled Then
                    DetailView1.SelectedItem = _zuletzt_selektiertes_Item
                    DetailView1.Focus()
                    _zuletzt_selektiertes_Item.SetFocus()
                Else
                    ' sonst den Fokus auf den Lock-Button setzen
                    Fokus_LockStatus()
                End If


            Else
                ' sonst den Fokus auf den Lock-Button setzen
                Fokus_LockStatus()
            End If
        End If
    End Sub
#End Region
#Region "Keypress-Shortcuts"
    Private Sub ctrlTelemetrieTachymeterMenü_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress, DetailView1.KeyPress
        Dim achar As Char
        ' Both sides of each comparison are lowercased, so upper- and lower-case letters trigger
        ' the same shortcut.
        achar = Char.ToLower(e.KeyChar)

        '*** Lock / Prisma suchen
        If achar = Char.ToLower("G"c) OrElse achar = Char.ToLower("P"c) Then
            e.Handled = True
            ' Shortcuts only act on the first page and on enabled items. They call the click
            ' handlers directly with a Nothing sender; the key counts as handled even when nothing
            ' runs.
            If DetailView1.CurrentPageIndex = 0 Then
                If cmdLockStatus.Enabled Then
                    DetailView1.SelectedItem = cmdLockStatus
                    cmdLockStatus_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                End If
            End If

            '*** Tracklight
        ElseIf achar = Char.ToLower("T"c) Then
            e.Handled = True
            If DetailView1.CurrentPageIndex = 0 Then
                If cmdTracklight.Enabled Then
                    DetailView1.SelectedItem = cmdTracklight
                    cmdTracklight_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                End If
            End If

            '*** Laserpointer
        ElseIf achar = Char.ToLower("E"c) Then
            e.Handled = True
            If DetailView1.CurrentPageIndex = 0 Then
                If cmdLaserpointer.Enabled Then
                    DetailView1.SelectedItem = cmdLaserpointer
                    cmdLaserpointer_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                End If
            End If

            '*** automatisch Einloggen
        ElseIf achar = Char.ToLower("N"c) Then
            e.Handled = True
            If DetailView1.CurrentPageIndex = 0 Then
                If cmdAutoLock.Enabled Then
                    DetailView1.SelectedItem = cmdAutoLock
                    cmdAutoLock_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                End If
            End If
            '** LAGE WECHSELN
        ElseIf achar = Char.ToLower("L"c) Then
            e.Handled = True
            If DetailView1.CurrentPageIndex = 0 Then
                If cmdLageWechseln.Enabled Then
                    DetailView1.SelectedItem = cmdLageWechseln
                    cmdLageWechseln_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                End If
            End If
        End If

    End Sub
#End Region
#Region "Prisma: Wechsel"
    Private Sub cmbPrisma_Changed(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbPrisma.Changed
        ' Shows the additive constant in metres for the selected prism, e.g. index 2 shows
        ' _Prismen(1). Index 0, no selection (-1) or an empty list leave the field blank.
        If cmbPrisma.SelectedIndex >= 0 AndAlso Not _Prismen Is Nothing Then
            If cmbPrisma.SelectedIndex > 0 AndAlso _Prismen.Count > 0 Then
                ItemPrismaAdd.Text = _Prismen(cmbPrisma.SelectedIndex - 1).Additionskonstante & "m"
            Else
                '=> 0
                ItemPrismaAdd.Text = ""
            End If
        Else
            '=> -1
            ItemPrismaAdd.Text = ""
        End If
    End Sub


#End Region
#Region "TIMER für Winkelmessung"
    ''' <summary>
    ''' When a reading is running, the timer is stopped and the view disabled, then messages are
    ''' pumped every 100 ms. After 2000 ms the flag is cleared here, so the wait lasts at most about
    ''' 2 s. Clearing it also makes a reading that returns later skip its label update, because of
    ''' the check inside Winkelmessung.
    ''' </summary>
    Private Sub Winkelmessung_auf_Abschluss_warten(Optional Timer_ggf_neu_starten As Boolean = True)
        If _Winkelmessung_läuft Then
            tmrWinkel.Enabled = False

            Ctrl_Enabled(False)

            Dim zw As New Stopwatch
            zw.Start()

            While _Winkelmessung_läuft
                Application.DoEvents()
                System.Threading.Thread.Sleep(100) ' 100 ms
                If zw.ElapsedMilliseconds >= 2000 Then _Winkelmessung_läuft = False

            End While
            Ctrl_Enabled(True)
            If Timer_ggf_neu_starten Then Winkelmessung_Timer_starten() 'ggf. neu starten
        End If
    End Sub

    Private Sub tmrWinkel_Tick(sender As Object, e As EventArgs) Handles tmrWinkel.Tick
        ' The timer stays off for the whole reading so that ticks cannot pile up behind a slow
        ' driver call.
        tmrWinkel.Enabled = False
        Winkelmessung()
        Winkelmessung_Timer_starten()
    End Sub
    Private Sub Winkelmessung_Timer_starten()
        ' On only when the panel is not cancelled and the last driver receive succeeded, so a
        ' failed exchange stops the polling until a later restart finds the receive status good
        ' again.
        tmrWinkel.Enabled = Not (ist_Abgebrochen OrElse Not Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status)
    End Sub


    Private Sub Winkelmessung()
        'FUNKTION : WINKELMESSUNG
        If _Winkelmessung_läuft Then Exit Sub
        ' Guards against re-entry, e.g. through DoEvents during the driver call; it is reset below
        ' after the Try in every case.
        _Winkelmessung_läuft = True 'bis zum Abschluss sollen keine weiteren Messungen stattfinden

        Try
            Dim Richtungswinkel_Grad As Double
            Dim Zenitwinkel_Grad As Double

            If Globale_Objekte.Tachymetertreiber.Richtung_und_Zenitwinkel_messen(Richtungswinkel_Grad, Zenitwinkel_Grad) Then
                ' Re-checked because Winkelmessung_auf_Abschluss_warten may have cleared the flag
                ' on timeout while the driver call was still running.
                If _Winkelmessung_läuft Then
                    ItemRichtung.Text = Global.NorbeTia.Basis.Funktionen.fnr(Richtungswinkel_Grad)
                    ItemZenit.Text = Global.NorbeTia.Basis.Funktionen.fns(Zenitwinkel_Grad)
                End If
            End If
        Catch ex As Exception
            ' Errors from the reading are swallowed; only an attached debugger stops here.
            If Debugger.IsAttached Then Debugger.Break()
        End Try

        _Winkelmessung_läuft = False
    End Sub
#End Region
#Region "Lagen wechseln"
    Private Sub cmdLageWechseln_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdLageWechseln.Clicked
        Winkelmessung_auf_Abschluss_warten(False)
        Ctrl_Enabled(False, "Lagenwechsel...")
        ' The driver's return value is not examined; the panel shows no result for the face change
        ' beyond the status text.
        Globale_Objekte.Tachymetertreiber.Lage_wechseln(False)
        Ctrl_Enabled(True)
        Winkelmessung_Timer_starten()
    End Sub
#End Region
End Class
