Imports Resco.Controls.DetailView
Imports Resco.Controls.OutlookControls

Public Class ctrlTachymeterSpezialmenü_SOKKIA_DX
    Dim _ist_abgebrochen As Boolean
    Dim _ATR_ein As Boolean
    Dim _Tracklight_ein As Boolean
    Dim _Laserpointer_ein As Boolean
    Dim _zuletzt_selektiertes_Item As Item

    Public Sub New()
        ' The wait cursor is painted before the slow component setup.
        Funktionen.Cursor_Waitcursor()
        System.Windows.Forms.Application.DoEvents()


        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If Funktionen.ist_Hochformat_Bildschirm() Then
            ' Portrait layout: the width drops from 290 to 240, so the close button moves 50 left
            ' (265 to 215, plus 25 wide = 240) to stay at the right edge.
            Me.Width = 240
            Label1.Width = 240
            lbStatus.Width = 240
            cmdSchließen.Left = cmdSchließen.Left - 50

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
            cmdPrismaAlsStandard.TextFont = New System.Drawing.Font("Tahoma", 7, System.Drawing.FontStyle.Regular)

            ItemPageBreak_MideVo1.TextFont = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Regular)
            ItemPageBreak_MideVo2.TextFont = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Regular)
        End If
        ' Scaling runs after the portrait changes so those sizes are scaled too. The level sizing
        ' below relies on the scale factors and must come after it.
        Funktionen.Skalieren(Me, 0, 0)

        ' Example at factor 1 and 290 x 180: 280 x 105, placed at 5,20 just below the 18-high
        ' title label.
        CtrlLibelle1.Size = New System.Drawing.Size(CInt(Me.Width - 10 * Skalierungsfaktor_X), CInt(Me.Height - 75 * Skalierungsfaktor_Y))
        CtrlLibelle1.Location = New System.Drawing.Point(CInt(5 * Skalierungsfaktor_X), CInt(20 * Skalierungsfaktor_Y))


        ItemPageBreak_MideVo2.Visible = False


        Funktionen.Cursor_Default()

    End Sub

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
    Public Property ist_Abgebrochen() As Boolean
        Set(ByVal value As Boolean)
            _ist_abgebrochen = value
            ' Aktiv is set on the type, not this instance, so it must be switched off whenever the
            ' panel is abandoned.
            If value = True Then ctrlLibelle_mit_Werten.Aktiv = False
        End Set
        Get
            Return _ist_abgebrochen
        End Get
    End Property
    Private Sub cmdSchließen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSchließen.Click
        ' Stops the level before closing, as the setter of ist_Abgebrochen does.
        ctrlLibelle_mit_Werten.Aktiv = False
        _ist_abgebrochen = True
    End Sub
    Private Sub Zeige_ATR_Status(ByVal Status As Boolean)
        If Status = True Then
            HeaderATR2.Text = "EIN"
            HeaderATR2.TextBackColor = System.Drawing.Color.Green
            cmdATR.Text = "ausschalten"
        Else
            HeaderATR2.Text = "AUS"
            HeaderATR2.TextBackColor = System.Drawing.Color.Red
            cmdATR.Text = "einschalten"
        End If
    End Sub
    Private Sub cmdATR_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdATR.Clicked
        Dim ret As Integer

        If _ATR_ein = True Then
            Ctrl_Enabled(False, "schalte ATR aus...")

            ret = Tachymetertreiber.ATR_Anzielhilfe_An_Aus(False)

            ' Single-line If: both the display update and the flag change belong to the Else, so
            ' state only changes when the driver returns 0. Any other code is shown to the user.
            If ret <> 0 Then Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (ATR aus): " & ret) Else Zeige_ATR_Status(False) : _ATR_ein = False

            Ctrl_Enabled(True)

        Else

            Ctrl_Enabled(False, "schalte ATR ein...")

            ret = Tachymetertreiber.ATR_Anzielhilfe_An_Aus(True)

            If ret <> 0 Then Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler (ATR ein): " & ret) Else Zeige_ATR_Status(True) : _ATR_ein = True

            Ctrl_Enabled(True)

        End If


    End Sub
    ''' <summary>
    ''' Until this runs, all three flags are False and the panel shows everything as AUS.
    ''' </summary>
    Sub Ermittle_Tachymeterstatus()

        Ctrl_Enabled(False, "ermittle Tachymeterstatus...")

        _ATR_ein = Tachymetertreiber.ATR_Anzielhilfe_Status()

        ' Laser pointer and tracklight are only read if the last receive succeeded; otherwise
        ' their previous flags are kept. The ATR flag is always overwritten.
        If Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status = True Then _Laserpointer_ein = Tachymetertreiber.Laserpointer_Status()
        If Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status = True Then _Tracklight_ein = Tachymetertreiber.Tracklight_Status()

        Zeige_ATR_Status(_ATR_ein)
        Zeige_Tracklight_Status(_Tracklight_ein)
        Zeige_Laserpointer_Status(_Laserpointer_ein)

        Ctrl_Enabled(True)

    End Sub
    Private Sub Zeige_Tracklight_Status(ByVal Status As Boolean)
        If Status = True Then
            HeaderTracklight2.Text = "EIN"
            HeaderTracklight2.TextBackColor = System.Drawing.Color.Green
            cmdTracklight.Text = "ausschalten"
        Else
            HeaderTracklight2.Text = "AUS"
            HeaderTracklight2.TextBackColor = System.Drawing.Color.Red
            cmdTracklight.Text = "einschalten"
        End If
    End Sub
    Private Sub cmdTracklight_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdTracklight.Clicked
        If _Tracklight_ein = True Then
            Ctrl_Enabled(False, "schalte Tracklight aus...")
            Tachymetertreiber.Tracklight_An_Aus(False)
            Zeige_Tracklight_Status(False)
            _Tracklight_ein = False
            Ctrl_Enabled(True)
        Else
            Ctrl_Enabled(False, "schalte Tracklight ein...")
            Tachymetertreiber.Tracklight_An_Aus(True)
            Zeige_Tracklight_Status(True)
            _Tracklight_ein = True
            Ctrl_Enabled(True)
        End If
        ' The panel treats tracklight and laser pointer as mutually exclusive: after any
        ' tracklight switch the laser pointer is shown and stored as off. The driver's result is
        ' not read, so the display follows the request.
        Zeige_Laserpointer_Status(False)
        _Laserpointer_ein = False
    End Sub
    Private Sub Zeige_Laserpointer_Status(ByVal Status As Boolean)
        If Status = True Then
            HeaderLaserpointer2.Text = "EIN"
            HeaderLaserpointer2.TextBackColor = System.Drawing.Color.Green
            cmdLaserpointer.Text = "ausschalten"
        Else
            HeaderLaserpointer2.Text = "AUS"
            HeaderLaserpointer2.TextBackColor = System.Drawing.Color.Red
            cmdLaserpointer.Text = "einschalten"
        End If
    End Sub
    Private Sub cmdLaserpointer_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdLaserpointer.Clicked
        If _Laserpointer_ein = True Then
            Ctrl_Enabled(False, "(de-)aktiviere Laserpointer...")
            Tachymetertreiber.Laserpointer_An_Aus(False)
            Zeige_Laserpointer_Status(False)
            _Laserpointer_ein = False
            Ctrl_Enabled(True)
        Else
            Ctrl_Enabled(False, "(de-)aktiviere Laserpointer...")
            Tachymetertreiber.Laserpointer_An_Aus(True)
            Zeige_Laserpointer_Status(True)
            _Laserpointer_ein = True
            Ctrl_Enabled(True)
        End If
        ' Mirror of the tracklight handler: any laser pointer switch leaves the tracklight shown
        ' and stored as off.
        Zeige_Tracklight_Status(False)
        _Tracklight_ein = False
    End Sub

    Private Sub DetailView1_ItemClick(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemClick
        DetailView1.SelectedItem = Nothing
    End Sub
    Private Sub DetailView1_ItemGotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles DetailView1.ItemGotFocus
        DetailView1.SelectedItem = Nothing
    End Sub
    Private Sub ctrlTelemetrieTachymeterMenü_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DetailView1.KeyDown, MyBase.KeyDown
        ' F10 is consumed even when the close button is disabled.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If cmdSchließen.Enabled = True Then
                cmdSchließen_Click(cmdSchließen, New EventArgs)
                Exit Sub
            End If
        End If
    End Sub
    Sub Fokus_ATR()
        DetailView1.Focus()
        DetailView1.SelectedItem = cmdATR
        cmdATR.SetFocus()
    End Sub

    Private Sub ctrlTelemetrieTachymeterMenü_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress, DetailView1.KeyPress
        Select Case Char.ToLower(e.KeyChar)
            ' Letter keys match the & shortcuts in the labels and act only on page 0 for enabled
            ' items. The item is selected first so Ctrl_Enabled restores focus to it.
            Case Char.ToLower("A"c)
                e.Handled = True
                If DetailView1.CurrentPageIndex = 0 Then
                    If cmdATR.Enabled = True Then
                        DetailView1.SelectedItem = cmdATR
                        cmdATR_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                End If
            Case Char.ToLower("T"c)
                e.Handled = True
                If DetailView1.CurrentPageIndex = 0 Then
                    If cmdTracklight.Enabled = True Then
                        DetailView1.SelectedItem = cmdTracklight
                        cmdTracklight_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                End If
            Case Char.ToLower("L"c)
                e.Handled = True
                If DetailView1.CurrentPageIndex = 0 Then
                    If cmdLaserpointer.Enabled = True Then
                        DetailView1.SelectedItem = cmdLaserpointer
                        cmdLaserpointer_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                End If
        End Select
    End Sub
    Private Sub Ctrl_Enabled(ByVal Enabled As Boolean, Optional ByVal Statustext As String = "Bereit")
        ' The selection is saved before disabling so focus can return to the same item afterwards;
        ' if there is none or it is now disabled, focus falls back to ATR.
        If Enabled = False Then Cursor_Waitcursor() : _zuletzt_selektiertes_Item = DetailView1.SelectedItem
        DetailView1.Enabled = Enabled
        DetailView1.Refresh()
        lbStatus.Text = Statustext
        ' Lets the status text and wait cursor paint before the blocking driver call that follows.
        System.Windows.Forms.Application.DoEvents()
        If Enabled = True Then
            Funktionen.Cursor_Default()
            If _zuletzt_selektiertes_Item IsNot Nothing Then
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

    Private Sub DetailView1_PageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailView1.PageChanged
        ' Page 1 is the level page; the bubble is shown and active only there.
        CtrlLibelle1.Visible = (DetailView1.CurrentPageIndex = 1)
        ctrlLibelle_mit_Werten.Aktiv = (DetailView1.CurrentPageIndex = 1)
    End Sub

    Private Sub cmdPrismaAlsStandard_Clicked(sender As Object, e As ItemEventArgs) Handles cmdPrismaAlsStandard.Clicked
        Ctrl_Enabled(False, "ermittle Prisma...")
        Dim aktueller_Reflektormodus, aktuelle_Additionskonstante, aktuelle_Blende As String
        aktueller_Reflektormodus = String.Empty
        aktuelle_Additionskonstante = String.Empty
        aktuelle_Blende = String.Empty


        Try
            ' Only a Sokkia_DX driver has this query; the cast or call may throw, and swallowing
            ' it leaves the strings empty so the check below reports the failure.
            aktueller_Reflektormodus = DirectCast(CObj(Tachymetertreiber), Global.NorbeTia.Tachymeter.Sokkia_DX).aktuell_eingestellter_Reflektormodus(aktuelle_Additionskonstante, aktuelle_Blende)
        Catch ex As Exception

        End Try
        Ctrl_Enabled(True)

        ' Only mode and addition constant are checked, so the aperture may still be empty when
        ' saved.
        If aktueller_Reflektormodus = String.Empty OrElse aktuelle_Additionskonstante = String.Empty Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Speichern nicht möglich: " & Environment.NewLine & Environment.NewLine & "Das aktuell eingestellte Prisma konnte nicht abgefragt werden.")
            Return
        ElseIf aktueller_Reflektormodus = "2" Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Speichern nicht möglich: " & Environment.NewLine & Environment.NewLine & "Aktuell ist am Tachymeter kein Prisma eingestellt (reflektorloser Modus).")
            Return
        End If

        If Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Aktuell eingestelltes Prisma als Standard speichern?" & Environment.NewLine & Environment.NewLine &
            "Additionskonstante: " & aktuelle_Additionskonstante & Environment.NewLine &
            "Blende: " & aktuelle_Blende & Environment.NewLine & Environment.NewLine &
            "Dieses Prisma wird automatisch bei einer I-Messung ausgewählt, falls am Tachymeter noch der reflektorlose Modus aktiv sein sollte." & Environment.NewLine & Environment.NewLine,
            System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> MsgBoxResult.Ok Then Return

        ' Stored as one comma-joined value in mode, constant, aperture order, e.g. mode "0",
        ' constant "-30", aperture "1" give "0,-30,1".
        GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.letztes_Prisma, aktueller_Reflektormodus & "," & aktuelle_Additionskonstante & "," & aktuelle_Blende)

    End Sub


End Class
