' Drives a telemetry panel for a total station, built on a paged detail view. Page changes switch
' which controls are visible. A timer repeatedly reads the horizontal direction and zenith angle.
' The panel also shows details of the selected prism, runs quick test measurements and stores the
' joystick speed. The flag _Winkelmessung_läuft guards the single angle reading: Winkelmessung
' sets and clears it, while Winkelmessung_auf_Abschluss_warten cancels the driver and pumps events
' until the flag clears or 2.5 seconds pass. Handlers pause the timer first and finish by calling
' Winkelmessung_Timer_starten, which re-enables it only if the page, the cancel state and the last
' connection status allow it.
Option Strict On
Option Explicit On
Option Infer Off

Imports NorbeTia.Tachymeter
Imports NorbeTia.Basis
Imports System.Threading
Partial Public Class ctrlTelemetrieTachymeterMenü_TRIMBLE_TPSDK
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' If either speed is nonzero, Winkelmessung skips the driver reading and shows "-" for both
    ''' angles.
    ''' </summary>
    Private _HzSpeed As Double
    Private _VSpeed As Double
    ''' <summary>
    ''' This list is indexed in parallel with the cmbPrisma entries, because SelectedIndex is used
    ''' directly as the list index.
    ''' </summary>
    Private _Prismen As List(Of Parameter.Prisma_aus_XML)
    Private _Laserpointer_ein As Boolean

    Friend WithEvents cmdMessung_I As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdMessung_R As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents HScrollBar_Joystick_Geschwindigkeit As Resco.Controls.ScrollBar.HScrollBar

#Region "Displaypages"

    ''' <summary>
    ''' Page 0 shows the level and the separators, page 1 shows the test buttons (only when
    ''' ItemMessungTesten is visible), and page 2 shows the joystick arrows and speed bar.
    ''' PageChanging stopped the timer without restarting it, so the timer is re-evaluated here for
    ''' the new page.
    ''' </summary>
    Private Sub DetailView1_PageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailView1.PageChanged

        If Tachymetertreiber.unterstützt_Libelle Then
            CtrlLibelle1.Visible = If(DetailView1.CurrentPageIndex = 0, True, False)
            ctrlLibelle_mit_Werten.Aktiv = If(DetailView1.CurrentPageIndex = 0, True, False)
        End If

        cmdJoystick_Links.Visible = If(DetailView1.CurrentPageIndex = 2, True, False)
        cmdJoystick_Oben.Visible = If(DetailView1.CurrentPageIndex = 2, True, False)
        cmdJoystick_Rechts.Visible = If(DetailView1.CurrentPageIndex = 2, True, False)
        cmdJoystick_Unten.Visible = If(DetailView1.CurrentPageIndex = 2, True, False)
        HScrollBar_Joystick_Geschwindigkeit.Visible = If(DetailView1.CurrentPageIndex = 2, True, False)

        lbTrenner1.Visible = If(DetailView1.CurrentPageIndex = 0, True, False)
        lbTrenner2.Visible = If(DetailView1.CurrentPageIndex = 0, True, False)

        cmdMessung_I.Visible = If(DetailView1.CurrentPageIndex = 1 AndAlso ItemMessungTesten.Visible, True, False)
        cmdMessung_R.Visible = If(DetailView1.CurrentPageIndex = 1 AndAlso ItemMessungTesten.Visible, True, False)

        ' Page 0 shows the instrument name in the title; on the other pages, Winkelmessung writes
        ' the angles there.
        If DetailView1.CurrentPageIndex = 0 Then Titelzeile_Tachymetername()
        Aktualisiere_Status()

        'Timer (wenn wieder zum Winkel zurückkehrt, bestimmen, ansonsten anhalten)
        Winkelmessung_Timer_starten()

    End Sub

    Private Sub Aktualisiere_Status()
        ' Nothing is queried while the last interface status reports that no data is arriving.
        If Not Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then Exit Sub
        If DetailView1.CurrentPageIndex = 1 Then

            If Tachymetertreiber.unterstützt_Laserpointer Then
                _Laserpointer_ein = Tachymetertreiber.Laserpointer_Status
                Zeige_Laserpointer_Status(_Laserpointer_ein)
            End If

        End If

    End Sub

    Private Sub tmrWinkel_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrWinkel.Tick

        ' The timer acts as a one-shot and is re-armed only after the reading, so ticks cannot
        ' stack up during a slow driver call.
        tmrWinkel.Enabled = False

        '**** Winkel anzeigen
        Winkelmessung()

        'Timer (wenn wieder zum Winkel zurückkehrt, bestimmen, ansonsten anhalten)
        Winkelmessung_Timer_starten()

    End Sub

    Private Sub DetailView1_PageChanging(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.PageChangeEventArgs) Handles DetailView1.PageChanging

        'äussert erst einmal, dass eine Messung momentan nicht geht
        Winkelmessung_auf_Abschluss_warten(False)

    End Sub

    Private Sub Winkelmessung_auf_Abschluss_warten(Optional ByVal Timer_ggf_neu_starten As Boolean = True)

        ' If no reading is in progress, the method returns at once and does not touch the timer.
        If Not _Winkelmessung_läuft Then Exit Sub

        tmrWinkel.Enabled = False

        '**** Warten, bis Winkelmessung beendet ist
        Ctrl_Enabled(False, "Bereit")
        ' The driver is asked to stop, and the loop below waits for Winkelmessung to clear the
        ' flag at its end.
        Tachymetertreiber.Messung_abbrechen()

        Dim t As New Stopwatch
        t.Start()
        ' DoEvents lets pending events run meanwhile. After 2500 ms the flag is forced to False,
        ' so the UI is blocked for at most about 2.5 s in 100 ms steps.
        Do While _Winkelmessung_läuft
            Application.DoEvents()
            Threading.Thread.Sleep(100)
            If t.ElapsedMilliseconds >= 2500 Then _Winkelmessung_läuft = False
        Loop
        Ctrl_Enabled(True, "Bereit")

        'Timer ggf. – wieder – starten
        If Timer_ggf_neu_starten Then Winkelmessung_Timer_starten()
        Exit Sub

    End Sub

    Private Sub Winkelmessung_Timer_starten()
        With tmrWinkel
            Dim tmrWinkel_aktiv As Boolean = True

            ' On page 0 (or -1, no page) with level support, the level display is active and the
            ' angle timer stays off.
            If (DetailView1.CurrentPageIndex <= 0 AndAlso Tachymetertreiber.unterstützt_Libelle) Then
                tmrWinkel_aktiv = False
            End If

            ' Cancellation or a lost connection keeps the timer off whatever the page.
            If Me.ist_Abgebrochen Then
                tmrWinkel_aktiv = False
            ElseIf Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status = False Then
                'Abbrechen, wenn letzter Status war, dass Verbindung nicht besteht
                tmrWinkel_aktiv = False
            End If

            .Enabled = tmrWinkel_aktiv

        End With
    End Sub

    Private Sub Winkelmessung()
        'Aktive Winkelmessung

        '**** Wenn gerade andere Winkelmessung läuft, dann ___abbrechen___ !!!
        If _Winkelmessung_läuft Then Exit Sub

        '**** Winkel anzeigen
        _Winkelmessung_läuft = True
        Try
            Dim Hz, Z As Double
            ' Angles are read only while the joystick is idle. While it moves, the title shows the
            ' instrument name and the fields show "-".
            If _HzSpeed = 0 AndAlso _VSpeed = 0 Then
                If Not Tachymetertreiber.Richtung_und_Zenitwinkel_messen(Hz, Z) Then
                    Exit Try
                End If

                '**** Wenn schon eine neue Winkelmessung läuft, dann nicht alte starten!!
                If _Winkelmessung_läuft Then

                    ItemRichtung.Text = CStr(Global.NorbeTia.Basis.Funktionen.fnr(Hz))
                    ItemZenit.Text = CStr(Global.NorbeTia.Basis.Funktionen.fns(Z))
                    ' Titles on pages after 0 show both angles with four decimals.
                    If DetailView1.CurrentPageIndex > 0 Then lbTitel.Text = "Hz: " & Global.NorbeTia.Basis.Funktionen.fnr(Hz).ToString("0.0000") & " / V: " & Global.NorbeTia.Basis.Funktionen.fnr(Z).ToString("0.0000")

                Else

                    Exit Sub

                End If

            Else

                Titelzeile_Tachymetername()
                ItemRichtung.Text = "-"
                ItemZenit.Text = "-"

            End If

        Catch ex As Exception
        End Try

        ' The values are mirrored into the H and V fields shown on another page.
        ItemRichtungH.Text = ItemRichtung.Text
        ItemRichtungV.Text = ItemZenit.Text

        _Winkelmessung_läuft = False
    End Sub


#End Region

#Region "Prismen"

    Private Sub cmbPrisma_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbPrisma.Changed

        ' No selection or no list clears both lines. A nonnegative SelectedIndex is assumed to lie
        ' within _Prismen.
        If cmbPrisma.SelectedIndex < 0 OrElse _Prismen Is Nothing Then
            'Kein Prisma
            ItemPrismaADD.Text = ""
            ItemPrismaID.Text = ""
        ElseIf _Prismen.Count > 0 Then
            '1 oder mehrere Prismen
            ItemPrismaADD.Text = "Additionskonstante: " & _Prismen(cmbPrisma.SelectedIndex).Additionskonstante & "m"

            Dim ID As String = String.Empty
            If Not String.IsNullOrEmpty(_Prismen(cmbPrisma.SelectedIndex).ID) Then
                ID = _Prismen(cmbPrisma.SelectedIndex).ID
            End If
            ' A null or empty ID clears the line instead of showing "ID: ".
            If ID <> String.Empty Then
                ItemPrismaID.Text = "ID: " & ID
            Else
                ItemPrismaID.Text = ""
            End If
        Else
            'Kein Prisma
            ItemPrismaADD.Text = ""
            ItemPrismaID.Text = ""
        End If

    End Sub


#End Region

#Region "Schneller Durchlauf"

    Private Sub cmdMessung_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMessung_I.Click, cmdMessung_R.Click

        '*** Zeitspanne dürfte nach einer Lasermessung zu groß sein, damit eine neue gemacht werden kann => etwas warten
        Ctrl_Enabled(False, "Messung wird ausgeführt...")
        ' False keeps the timer off for the measurement; it is restarted at the end of this
        ' handler.
        Winkelmessung_auf_Abschluss_warten(False)

        ' The controls are disabled again because the wait call re-enables them with "Bereit"
        ' whenever a reading was running.
        Ctrl_Enabled(False, "Messung wird ausgeführt...")
        Dim e_Ok As Boolean
        Dim Hz, V, Squ As Double
        Try

            If sender Is cmdMessung_I Then
                ' The current settings are saved only before an IR measurement.
                Speichere_aktuelle_Einstellungen()
                ' Hz, V and Squ are filled by reference. e_Ok decides whether the result box is
                ' shown.
                e_Ok = Tachymetertreiber.Messen(Parameter.Messmodus.IR, Hz, V, Squ)
            Else
                e_Ok = Tachymetertreiber.Messen(Parameter.Messmodus.R, Hz, V, Squ)
            End If

        Catch ex As Exception
            ' The debugger breaks only when attached. The error is then shown, and e_Ok stays
            ' False, so no result box appears.
            If Debugger.IsAttached Then Debugger.Break()
            e_Ok = False
            'Mit Auswertung des Messergebnisses weiter machen!
            Fehlerdialog(ex, "Messung nicht erfolgreich!")
        End Try
        Aktualisiere_Status()
        Ctrl_Enabled(True, "Bereit")

        If e_Ok Then
            ' The result box shows the three driver outputs, formatted with fns and fnr.
            Messagebox_mit_Standardbuttons_anzeigen("Strecke: " & CStr(Global.NorbeTia.Basis.Funktionen.fns(V)) & Environment.NewLine & Environment.NewLine & _
                                    "Richtung: " & CStr(Global.NorbeTia.Basis.Funktionen.fnr(Hz)) & Environment.NewLine & Environment.NewLine & _
                                    "Zenit: " & CStr(Global.NorbeTia.Basis.Funktionen.fnr(Squ)), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End If

        'Timer (wenn wieder zum Winkel zurückkehrt, bestimmen, ansonsten anhalten)
        Winkelmessung_Timer_starten()

    End Sub


#End Region

#Region "Joystick"
    Private Sub HScrollBar_Joystick_Geschwindigkeit_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HScrollBar_Joystick_Geschwindigkeit.MouseUp

        ' The speed is saved on release of the slider, both to the stored settings and as text in
        ' the special setting.
        RegWrite_MIDEVO("Tachymeter", "Joystick_Geschwindigkeit", HScrollBar_Joystick_Geschwindigkeit.Value)
        Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Joystick_Geschwindigkeit_TRIMBLE) = CStr(HScrollBar_Joystick_Geschwindigkeit.Value)

        ' HzSpeed is assigned its own value, so its setter runs again after a speed change, only
        ' while a movement is active (either speed nonzero). At rest, the setter is not invoked.
        If Me.HzSpeed <> 0.0 OrElse Me.VSpeed <> 0.0 Then
            Me.HzSpeed = Me.HzSpeed
        End If

    End Sub

#End Region

End Class
