' A user control that operates a total station through the shared driver
' Globale_Objekte.Tachymetertreiber. The constructor fills the prism list, loads the stored
' atmospheric, search-sector and joystick values from the registry, hides every feature the driver
' reports as unsupported, and zeroes both joystick speeds. The click handlers, the two speed
' setters and Ermittle_Lock_und_Tachymeterstatus share the flags _Lockstatus_ein, _Tracklight_ein,
' _ATR_ein, _Laserpointer_ein and the _Joystick_* fields, and the Zeige_* routines paint those
' flags as EIN/AUS headers. Each instrument command is wrapped between Ctrl_Enabled(False, text)
' and Ctrl_Enabled(True, "Bereit"). Setting ist_Abgebrochen saves the settings and, if the
' joystick was used, stops it and switches it off.
Partial Public Class ctrlTelemetrieTachymeterMenü_SOKKIA
    Inherits UserControl

    ''' <summary>
    ''' Shows the connection error with the driver's negative return code appended. The speed
    ''' setters call it when switching the joystick on returns a value below 0.
    ''' </summary>
    Private Shared Sub Messagebox_keine_Verbindung(ByVal ret As Integer)
        Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Verbindung zum Tachymeter: " & ret & Environment.NewLine & Environment.NewLine & "Bitte prüfen Sie ggf. die Verbindungseinstellungen in den Parametern.")
    End Sub


    'SOKKIA_setzt den Joystick an Geschwindigkeit
    Private _HzSpeed As Double = 0
    ''' <summary>
    ''' The setter stores the new horizontal speed first. It only contacts the instrument while
    ''' _Joystick_Aktiv is True, and it clears that flag during the command, so a nested assignment
    ''' made meanwhile only updates the field and the buttons.
    ''' </summary>
    Private Property HzSpeed() As Double
        Get
            Return _HzSpeed
        End Get
        Set(ByVal Value As Double)
            ' ret starts at 0. If _Joystick_verbunden is already True, the switch-on call is
            ' skipped and this 0 lets the speed change below run directly.
            Dim ret As Integer
            ' Kept so the field can be rolled back when switching the joystick on fails.
            Dim oldHzSpeed As Double = _HzSpeed

            _HzSpeed = Value

            If _Joystick_Aktiv Then
                ' Marks that ist_Abgebrochen must later send zero speed and switch the joystick
                ' off.
                _Joystick_genutzt = True
                _Joystick_Aktiv = False
                Call Ctrl_Enabled(False, "führe Joystickbefehl aus...")

                'Joystick einschalten...
                If Not _Joystick_verbunden Then ret = Globale_Objekte.Tachymetertreiber.Joystick_An_Aus(True)
                If ret < 0 Then
                    Call Messagebox_keine_Verbindung(ret)
                Else
                    ' Codes 0 and 1793 both count as success, here and in the check below. Any
                    ' other non-negative code gets its own activation error message.
                    Select Case ret
                        Case 0, 1793
                            'OK
                        Case Else
                            Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Aktivierung der Joystickfunktion: " & ret)
                    End Select
                End If

                'Joystickgeschwindigkeit ändern...
                If ret = 0 OrElse ret = 1793 Then
                    ' Reached only with ret 0 or 1793. The connected flag makes later speed
                    ' changes skip Joystick_An_Aus, and the tracklight display and its flag are
                    ' set to on together.
                    _Joystick_verbunden = True
                    Call Zeige_Tracklight_Status(True)
                    _Tracklight_ein = True
                    ' Both axes are always sent together: the HzSpeed getter already returns the
                    ' new value and VSpeed the current vertical one. For example, setting Hz to 3
                    ' while V is 0 sends (3, 0).
                    ret = Globale_Objekte.Tachymetertreiber.Joystick_Geschwindigkeit_ändern(HzSpeed, VSpeed)
                    If ret <> 0 Then Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Änderung der Joystickgeschwindigkeit: " & ret)
                Else
                    ' On failure the field reverts, so Joystick_Geschwindigkeit_H keeps reporting
                    ' the old speed. Example: old 0, new 5, ret -1 gives the message and _HzSpeed
                    ' returns to 0.
                    _HzSpeed = oldHzSpeed
                End If

                Call Ctrl_Enabled(True, "Bereit")
                _Joystick_Aktiv = True
            End If

            ' Stop stays usable while either axis moves or the joystick is connected, while lock
            ' and prism require both speeds at 0. Example: Hz 0 and V 2 enables Stop and disables
            ' lock.
            cmdJoystick_Stop.Enabled = (_HzSpeed <> 0 OrElse _VSpeed <> 0 OrElse _Joystick_verbunden)
            cmdLockStatus.Enabled = (_HzSpeed = 0 AndAlso _VSpeed = 0)
            cmdJoystick_Prisma.Enabled = (_HzSpeed = 0 AndAlso _VSpeed = 0)

            ' Repaints the DetailView so the changed enabled states become visible.
            Me.DetailView1.Refresh()
        End Set
    End Property

    '++++++++++++++++++++++++++++++++

    'TPS-Tachymeter_setzt den Joystick an Geschwindigkeit
    Private _VSpeed As Double = 0
    ''' <summary>
    ''' Vertical counterpart of HzSpeed, with the same flag handling, success codes and rollback. It
    ''' sends the current HzSpeed together with the new _VSpeed.
    ''' </summary>
    Private Property VSpeed() As Double
        Get
            Return _VSpeed
        End Get
        Set(ByVal Value As Double)
            ' As in HzSpeed, the 0 start value lets an already connected joystick go straight to
            ' the speed change.
            Dim ret As Integer
            ' Kept for the rollback below.
            Dim oldVSpeed As Double = _VSpeed

            _VSpeed = Value

            If _Joystick_Aktiv Then
                ' Sets the same flag as HzSpeed, so ist_Abgebrochen shuts the joystick down.
                _Joystick_genutzt = True
                _Joystick_Aktiv = False
                Call Ctrl_Enabled(False, "führe Joystickbefehl aus...")

                'Joystick einschalten...
                If Not _Joystick_verbunden Then ret = Globale_Objekte.Tachymetertreiber.Joystick_An_Aus(True)
                If ret < 0 Then
                    Call Messagebox_keine_Verbindung(ret)
                Else
                    ' 0 and 1793 are again the accepted codes; anything else non-negative is
                    ' reported.
                    Select Case ret
                        Case 0, 1793
                            'OK
                        Case Else
                            Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Aktivierung der Joystickfunktion: " & ret)
                    End Select
                End If

                'Joystickgeschwindigkeit ändern...
                If ret = 0 OrElse ret = 1793 Then
                    ' Same connect, tracklight and flag steps as the horizontal setter.
                    _Joystick_verbunden = True
                    Call Zeige_Tracklight_Status(True)
                    _Tracklight_ein = True
                    ' Example: V set to -2 while Hz is 4 sends (4, -2).
                    ret = Globale_Objekte.Tachymetertreiber.Joystick_Geschwindigkeit_ändern(HzSpeed, _VSpeed)
                    If ret <> 0 Then Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Änderung der Joystickgeschwindigkeit: " & ret)
                Else
                    ' On activation failure the vertical speed falls back to its previous value.
                    _VSpeed = oldVSpeed
                End If

                Call Ctrl_Enabled(True, "Bereit")
                _Joystick_Aktiv = True
            End If

            ' Same button rules as HzSpeed, evaluated on the fields after a possible rollback.
            cmdJoystick_Stop.Enabled = (_HzSpeed <> 0 OrElse _VSpeed <> 0 OrElse _Joystick_verbunden)
            cmdLockStatus.Enabled = (_HzSpeed = 0 AndAlso _VSpeed = 0)
            cmdJoystick_Prisma.Enabled = (_HzSpeed = 0 AndAlso _VSpeed = 0)

            Me.DetailView1.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Puts the driver's instrument name into the title label; called at the start of every status
    ''' refresh.
    ''' </summary>
    Private Sub Titelzeile_Tachymetername()
        Me.lbTitel.Text = Globale_Objekte.Tachymetertreiber.Tachymetername
    End Sub

    '++++++++++++++++++++++++++++++++++

    Public Sub New()
        ' Shows the wait cursor and processes pending messages before the slow setup below.
        Funktionen.Cursor_Waitcursor()
        Application.DoEvents()

        'so so, jetzt kann der ganze Zauber los gehen
        Me.InitializeComponent()

        ' Scales the designer layout; the later size and position lines multiply by the same
        ' global scaling factors.
        Call Funktionen.Skalieren(Me)

        'Prismenliste holen:
        Me._Prismen = Globale_Objekte.Tachymetertreiber.Prismenliste()
        ' Combo entries are added in list order, so combo index i names _Prismen item i.
        If Me._Prismen.Count > 0 Then
            Me.cmbPrisma.Clear()
            For i As Integer = 0 To Me._Prismen.Count - 1
                Me.cmbPrisma.Add(Me._Prismen.Item(i).Bezeichnung)
            Next i
            'Prisma in Combobox wählen wie im XML-File festgelegt
            Dim ActPrisma As Global.NorbeTia.Tachymeter.Parameter.Prisma_aus_XML
            ActPrisma = Globale_Objekte.Tachymetertreiber.gewähltes_Prisma
            If Not ActPrisma Is Nothing Then
                For i As Integer = 0 To Me.cmbPrisma.Items.Length - 1
                    ' Names are compared lower-cased and trimmed, and the first match is selected.
                    ' If no name matches, no selection is made here.
                    If Me.cmbPrisma.Items(i).ToString.ToLower.Trim = ActPrisma.Bezeichnung.ToLower.Trim Then Me.cmbPrisma.SelectedIndex = i : Exit For
                Next
            Else
                ' With no prism chosen in the driver, the first list entry is selected.
                Me.cmbPrisma.SelectedIndex = 0
            End If
        Else
            'Peng, kein Prisma da, dass muss er eingeben:
            Me.cmbPrisma.Clear()
            ' The placeholder becomes the selected item, so Speichere_aktuelle_Einstellungen
            ' writes "unbekannt" as the prism.
            Me.cmbPrisma.Add("unbekannt")
            Me.cmbPrisma.SelectedIndex = 0
        End If


        'gespeicherte Temperatur, Luftdruck etc. eintragen
        Me.txtTemperatur.Value = Funktionen.RegRead_MIDEVO("PPM", "Temperatur", "20")
        ' These values are read from the PPM and Prismensuche registry sections, with the third
        ' argument given as the default.
        Me.txtLuftdruck.Value = Funktionen.RegRead_MIDEVO("PPM", "Luftdruck", "1000")
        Me.txtSuchsektor_H.Value = Funktionen.RegRead_MIDEVO("Prismensuche", "Sektor_H", "100")
        Me.txtSuchsektor_V.Value = Funktionen.RegRead_MIDEVO("Prismensuche", "Sektor_V", "100")
        Try
            ' The assignment can throw, for example when the stored text lies outside the
            ' scrollbar's Minimum to Maximum range.
            Me.HScrollBar_Joystick_Geschwindigkeit.Value = Funktionen.RegRead_MIDEVO("Tachymeter", "Joystick_Geschwindigkeit_SOKKIA", "8")
        Catch ex As Exception
            'i.O, dann wird der Wert aus der Designer-Eigenschaft eingetragen
        End Try

        'Libellengröße festlegen (SD 530)
        Me.CtrlLibelle1.Size = New System.Drawing.Size(Me.Width - 10 * Globale_Objekte.Skalierungsfaktor_X, 84 * Globale_Objekte.Skalierungsfaktor_Y)
        ' The level is the control width minus 10 scaled pixels and is centred horizontally.
        ' Example: Width 480 and factor 2 give width 460 and X = 240 - 230 = 10.
        Me.CtrlLibelle1.Location = New System.Drawing.Point(Me.Width / 2 - CtrlLibelle1.Width / 2, 98 * Globale_Objekte.Skalierungsfaktor_Y)

        'Steuerelemente deaktivieren, falls nicht vorhanden in der Hardware
        If Globale_Objekte.Tachymetertreiber.unterstützt_Prisma_einloggen = False Then
            Me.HeaderLockstatus1.Visible = False
            Me.HeaderLockstatus2.Visible = False
            Me.cmdLockStatus.Enabled = False
            Me.cmdLockStatus.Visible = False
        End If
        If Globale_Objekte.Tachymetertreiber.unterstützt_Auto_einloggen = False Then
            Me.cmdAutoLock.Enabled = False
            Me.cmdAutoLock.Visible = False
            Me.HeaderAutoLock1.Visible = False
            Me.HeaderAutoLock2.Visible = False
        End If
        If Globale_Objekte.Tachymetertreiber.unterstützt_ATR_Automatik = False Then
            Me.cmdATR.Enabled = False
            Me.cmdATR.Visible = False
            Me.HeaderATR1.Visible = False
            Me.HeaderATR2.Visible = False
            Me.Item6.Visible = False
        End If
        If Globale_Objekte.Tachymetertreiber.unterstützt_Laserpointer = False Then
            Me.cmdLaserpointer.Enabled = False
            Me.cmdLaserpointer.Visible = False
            Me.HeaderLaserpointer1.Visible = False
            Me.HeaderLaserpointer2.Visible = False
            Me.Item5.Visible = False
        End If
        If Globale_Objekte.Tachymetertreiber.unterstützt_Tracklight = False Then
            Me.cmdTracklight.Enabled = False
            Me.cmdTracklight.Visible = False
            Me.HeaderTracklight1.Visible = False
            Me.HeaderTracklight2.Visible = False
            Me.Item2.Visible = False
        End If
        If Globale_Objekte.Tachymetertreiber.unterstützt_Powersearch = False Then
            Me.cmdPrismensuche.Enabled = False
            Me.cmdPrismensuche.Visible = False
            Me.HeaderPowersearch.Visible = False
            Me.Item7.Visible = False
        End If
        'Falls kein Anfahren unterstützt wird, kann auch die Pagebreak zum Anfahren verborgen werden
        If Globale_Objekte.Tachymetertreiber.unterstützt_Anfahren = False Then
            ' Without support for driving to a target, the page break that separates that page is
            ' hidden.
            Me.ItemPageBreak_MideVo2.Visible = False
        End If
        'Ob das Tachymeter eine Libelle elektronisch darstellt, ist an dieser Stelle wohl nebensächlich
        If Globale_Objekte.Tachymetertreiber.unterstützt_Libelle = False Then
            ' Without an electronic level, the level control gives way to the Hz and V direction
            ' items.
            Me.CtrlLibelle1.Visible = False
            Me.ItemRichtungH.Visible = True
            Me.ItemRichtungV.Visible = True
        End If
        'der Geovap hat nur einen Laserpointer, die Funktion ist über Laserpointer an/aus zu schalten
        'cmdLaserlot komplett verbergen:
        Me.CtrlLibelle1.cmdLaserlot.Visible = False

        'die Geschwindigkeit beim Joystick soll immer mit Start dieses Controls auf 0 stehen:
        Me.HzSpeed = 0		 'seitliche Bewegung
        ' Both speeds are zeroed before the flag below is set, so these assignments only adjust
        ' buttons and repaint.
        Me.VSpeed = 0	 'Bew auf und ab
        ' From here on, every change to HzSpeed or VSpeed is sent to the instrument.
        _Joystick_Aktiv = True

        Funktionen.Cursor_Default()
    End Sub

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Public ReadOnly Property Lockstatus() As Boolean
        Get
            ' Last known lock state, as set by the lock button, Lock_aufheben or the status query.
            Return _Lockstatus_ein
        End Get
    End Property

    ''' <summary>
    ''' Last known tracklight state; the joystick setters and Lock_aufheben also change it.
    ''' </summary>
    Public ReadOnly Property Tracklightstatus() As Boolean
        Get
            Return Me._Tracklight_ein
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
    ''' Any assignment saves the current settings; True also stops the level's live updates.
    ''' </summary>
    Public Property ist_Abgebrochen() As Boolean
        Get
            Return _ist_abgebrochen
        End Get
        Set(ByVal Value As Boolean)
            _ist_abgebrochen = Value
            If Value = True Then
                ctrlLibelle_mit_Werten.Aktiv = False
            End If
            Call Speichere_aktuelle_Einstellungen()
            ' Zero speed is sent before switching the joystick off. Clearing _Joystick_verbunden
            ' makes the next speed change switch it on again.
            If _Joystick_genutzt = True Then
                Call Funktionen.Cursor_Waitcursor()
                Application.DoEvents()
                Call Globale_Objekte.Tachymetertreiber.Joystick_Geschwindigkeit_ändern(0, 0)
                Call Globale_Objekte.Tachymetertreiber.Joystick_An_Aus(False)
                Me._Joystick_verbunden = False
                Call Zeige_Tracklight_Status(False)
                Me._Tracklight_ein = False
                Call Funktionen.Cursor_Default()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Writes the chosen prism name, pushes _ATR_ein into the driver, and then reloads and
    ''' initialises the global driver. Errors only show a dialog, so closing continues.
    ''' </summary>
    Private Sub Speichere_aktuelle_Einstellungen()
        Try
            If Not Me.cmbPrisma.SelectedItem Is Nothing Then Funktionen.RegWrite_MIDEVO("Tachymeter", "Prisma", Me.cmbPrisma.SelectedItem)

            'aktuellen ATR-Status zurückschreiben, weil dieser ABS-Status sonst NICHT für die Registry gespeichert wird (außer in den Parametern):
            Call Globale_Objekte.Tachymetertreiber.ATR_Anzielhilfe_An_Aus(_ATR_ein)

            'Den gesamten Tachymetertreiber mit seinen aktuellen Einstellungen wieder in die Registry schreiben:
            Call Funktionen.Tachymeter.Globalen_Tachymetertreiber_laden_und_initialisieren()
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Speichern der Einstellungen!")
        End Try
    End Sub

#Region "Code für HeaderLockstatus"
    ''' <summary>
    ''' Closing stops the level updates and then runs the ist_Abgebrochen shutdown and save.
    ''' </summary>
    Private Sub cmdSchließen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSchließen.Click
        ctrlLibelle_mit_Werten.Aktiv = False
        ist_Abgebrochen = True
    End Sub

    ''' <summary>
    ''' Only paints the state; callers keep _Lockstatus_ein in step themselves. The &amp; marks the
    ''' mnemonic letter in the button text.
    ''' </summary>
    Private Sub Zeige_Lockstatus(ByVal Lockstatus As Boolean)
        If Lockstatus Then
            Me.HeaderLockstatus2.Text = "EIN"	 '"Lock an"
            Me.HeaderLockstatus2.TextBackColor = Color.Green
            Me.cmdLockStatus.Text = "auslo&ggen"
        Else
            Me.HeaderLockstatus2.Text = "AUS"	 '"Lock ist aus"
            Me.HeaderLockstatus2.TextBackColor = Color.Red
            Me.cmdLockStatus.Text = "einlo&ggen"
        End If
    End Sub

    Private Sub Zeige_automatisch_Einloggen_Status(ByVal Status As Boolean)
        If Status Then
            Me.HeaderAutoLock2.Text = "EIN"
            Me.HeaderAutoLock2.TextBackColor = Color.Green
            Me.cmdAutoLock.Text = "ausschalte&n"
        Else
            Me.HeaderAutoLock2.Text = "AUS"
            Me.HeaderAutoLock2.TextBackColor = Color.Red
            Me.cmdAutoLock.Text = "einschalte&n"
        End If
    End Sub

    ''' <summary>
    ''' setzt den Tachymeter ins Trackingmodus zurück (ATR-Lock aufheben)
    ''' </summary>
    ''' <returns>Rückgabewert des Tachymeterbefehls</returns>
    Private Function Lock_aufheben() As Integer
        ' Lock_aufheben switches off the tracklight, the ATR lock and the joystick speed, then
        ' sets both displays and flags to off. Only the lock command's return code is passed back.
        Call Globale_Objekte.Tachymetertreiber.Tracklight_An_Aus(False)	 'das Tracklight wird automatisch ausgeschaltet. Um die Richtungsanzeige wieder zu starten, muß es wieder einmal gestartet werden
        Dim ret As Integer = Globale_Objekte.Tachymetertreiber.ATR_Lock_An_Aus(False)	 'der aktuelle Joystickbefehl wird automatisch ausgeschaltet
        Call Globale_Objekte.Tachymetertreiber.Joystick_Geschwindigkeit_ändern(0, 0)
        Call Zeige_Lockstatus(False)
        _Lockstatus_ein = False
        Call Zeige_Tracklight_Status(False)
        _Tracklight_ein = False
        Return ret
    End Function

    ''' <summary>
    ''' This handler toggles the lock. Releasing goes through Lock_aufheben. Locking first
    ''' deactivates the joystick and then runs a prism search with automatic lock-on forced for the
    ''' duration of the search.
    ''' </summary>
    Private Sub cmdLockStatus_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdLockStatus.Clicked
        Dim ret As Integer

        'die folgenden Einstellungen nur vornehmen, wenn der Tachymeter diese Funktion unterstützt:
        If Globale_Objekte.Tachymetertreiber.unterstützt_Prisma_einloggen = False Then Exit Sub

        ' The branch is chosen by the cached flag, not by a fresh query of the instrument.
        If _Lockstatus_ein = True Then
            '________________________________________
            'Lock ist EIN und wird ausgeschaltet:
            Call Ctrl_Enabled(False, "schalte Lock aus...")

            'Lock ist EIN und wird AUSgeschaltet:
            ret = Lock_aufheben()

            Call Ctrl_Enabled(True, "Bereit")
        Else
            '________________________________________
            'schalte Lock ein!

            Call Ctrl_Enabled(False, "schalte Lock ein...")

            'erst die Joystickfunktion deaktivieren:
            Call Deaktiviere_Joystick()

            ' Saves the user's setting so it is restored after the search whatever the result.
            Dim zustand_einloggen_merker As Boolean = Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen
            If zustand_einloggen_merker = False Then Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen = True
            ret = Globale_Objekte.Tachymetertreiber.Prismensuche(String.Empty)
            Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen = zustand_einloggen_merker

            ' The lock flag turns on only when the search returns 0; any other code leaves it off.
            If ret <> 0 Then
                If ret <> -2 Then	 'nur dann wurde ein Fehler bei der Prismensuche festgestellt und muss der Benutzer eine Meldung erhalten. Bei Abbruch ist ret=-2
                    Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Prisma nicht gefunden / Fehler: " & ret)
                End If
            Else
                ' Display and flag are updated together, as in every state change here.
                Call Zeige_Lockstatus(True)	 'Prisma erfolgreich eingeloggt
                _Lockstatus_ein = True
            End If

            Call Ctrl_Enabled(True, "Bereit")
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Only flips the global parameter and repaints it; no instrument command is sent here.
    ''' </summary>
    Private Sub cmdAutoLock_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdAutoLock.Clicked
        Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen = Not Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen
        Call Zeige_automatisch_Einloggen_Status(Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen)
    End Sub

    ' Ermitteln und Anzeigen des Lock- und Tachymeter- und ATR- und Laserpointerstatus
    Public Sub Ermittle_Lock_und_Tachymeterstatus()
        ' Refreshes every cached state from the instrument and repaints all headers.
        Call Ctrl_Enabled(False, "ermittle Tachymeterstatus...")

        Call Titelzeile_Tachymetername()

        ' Each value is read only when the last interface exchange succeeded. Otherwise the
        ' previous flags stay and are repainted below.
        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then _Lockstatus_ein = Globale_Objekte.Tachymetertreiber.Lockstatus

        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status AndAlso Globale_Objekte.Tachymetertreiber.unterstützt_ATR_Automatik Then _ATR_ein = Globale_Objekte.Tachymetertreiber.ATR_Anzielhilfe_Status
        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status AndAlso Globale_Objekte.Tachymetertreiber.unterstützt_Laserpointer Then _Laserpointer_ein = Globale_Objekte.Tachymetertreiber.Laserpointer_Status	 'SOKKIA unterstützt kein BMS Manuell
        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status AndAlso Globale_Objekte.Tachymetertreiber.unterstützt_Tracklight Then _Tracklight_ein = Globale_Objekte.Tachymetertreiber.Tracklight_Status
        If Globale_Objekte.Tachymetertreiber.unterstützt_Batteriestatus AndAlso Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then _Batteriestatus = Globale_Objekte.Tachymetertreiber.Batteriestatus
        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then PPM_aktualisieren()
        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status AndAlso Globale_Objekte.Tachymetertreiber.unterstützt_Libelle Then
            ' Live level updates run only while the first DetailView page is shown.
            ctrlLibelle_mit_Werten.Aktiv = (Me.DetailView1.CurrentPageIndex = 0)
        End If

        ' All states are painted even after a failed exchange, using the kept flags. The warning
        ' comes only after the control is enabled again.
        Call Zeige_Batteriestatus(_Batteriestatus)	 'hier muß nicht nach der Aktivierung der Verbindung unterschieden werden, weil beim Programmstart der Akkustatus immer mit der aktuellen Verbindung abgefragt werden kann und somit auch über den aktuellen Stand informiert.
        Call Zeige_Lockstatus(_Lockstatus_ein)
        Call Zeige_automatisch_Einloggen_Status(Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen)
        Call Zeige_ATR_Status(_ATR_ein)
        Call Zeige_Tracklight_Status(_Tracklight_ein)
        Call Zeige_Laserpointer_Status(_Laserpointer_ein)

        Call Ctrl_Enabled(True, "Bereit")

        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status = False Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Tachymeterstatus konnte nicht abgefragt werden!" & System.Environment.NewLine & System.Environment.NewLine & _
            "Bitte prüfen Sie die Verbindung bzw. starten die Geräte neu.")
        End If
    End Sub

    ''' <summary>
    ''' Shows the driver's PPM value. With the default True, it also asks GetAtmCorr for temperature
    ''' and pressure and fills the boxes only when that call returns True.
    ''' </summary>
    Private Sub PPM_aktualisieren(Optional ByVal Temperatur_und_Luftdruck_aktualisieren As Boolean = True)
        Dim Temperatur, Luftdruck As Double
        If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then
            Me.ItemPPM2.Text = Global.NorbeTia.Basis.Funktionen.fnr(Globale_Objekte.Tachymetertreiber.PPM)

            If Temperatur_und_Luftdruck_aktualisieren Then
                Try
                    If Globale_Objekte.Tachymetertreiber.GetAtmCorr(Temperatur, Luftdruck) = True Then
                        Me.txtTemperatur.Value = Temperatur
                        Me.txtLuftdruck.Value = Luftdruck
                    End If
                Catch ex As Exception
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Die vom Tachymeter abgefragten Werte für die Atmosphärenkorrektur sind nicht plausibel:" & System.Environment.NewLine & System.Environment.NewLine & _
                    "Temperatur: " & Temperatur & " °C" & System.Environment.NewLine & _
                    "Luftdruck: " & Luftdruck & " hPa" & System.Environment.NewLine & System.Environment.NewLine & _
                    "Bitte prüfen bzw. korrigieren Sie diese Werte.")
                End Try
            End If
        End If
    End Sub

    ' in dieser Function wird, wenn nötig, der Anwender gefragt, ob er die Bindung mit dem Prisma wegnehmen will. Wenn er sich für nein entscheidet, dann wird Funkiton False zurückgegeben
    Private Function Lock_aufheben_Abfrage() As Boolean
        'Lock ist EIN und wird ausgeschaltet:
        If Me._Lockstatus_ein Then
            'Lock ist eingeschaltet. Das Prisma wurde daher festgehalten.
            If Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Prisma ist momentan eingeloggt!" & System.Environment.NewLine & System.Environment.NewLine & "Bindung aufheben?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question) <> MsgBoxResult.Ok Then
                ' Cancel leaves the lock untouched, and the False return tells the caller to stop.
                Return False	 'für rufendes Ereignis KEIN 'OK'
            End If

            ' OK releases the lock; the return code of Lock_aufheben is ignored here.
            Call Lock_aufheben()
            Return True	 'für rufendes Ereignis auf 'OK' setzen
        Else
            ' Without a lock, the caller may proceed without being asked.
            Return True
        End If
    End Function

#Region "Code für HeaderTracklight"
    ''' <summary>
    ''' Paints the tracklight state; callers set _Tracklight_ein alongside.
    ''' </summary>
    Private Sub Zeige_Tracklight_Status(ByVal Status As Boolean)
        If Status Then
            Me.HeaderTracklight2.Text = "EIN"	 '"Tracklight an"
            Me.HeaderTracklight2.TextBackColor = Color.Green
            Me.cmdTracklight.Text = "ausschal&ten"
        Else
            Me.HeaderTracklight2.Text = "AUS"	 '"Tracklight ist aus"
            Me.HeaderTracklight2.TextBackColor = Color.Red
            Me.cmdTracklight.Text = "einschal&ten"
        End If
    End Sub

    ''' <summary>
    ''' Switches the tracklight off and sets its display and flag to off.
    ''' </summary>
    Private Function Tracklight_ausschalten() As Integer
        Call Globale_Objekte.Tachymetertreiber.Tracklight_An_Aus(False)
        Call Zeige_Tracklight_Status(False)
        _Tracklight_ein = False
    End Function

    ''' <summary>
    ''' Toggles by the cached flag and ignores the driver's return value. After either branch, the
    ''' laser pointer state is read back from the driver and repainted.
    ''' </summary>
    Private Sub cmdTracklight_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdTracklight.Clicked
        If Globale_Objekte.Tachymetertreiber.unterstützt_Tracklight = False Then Exit Sub

        If _Tracklight_ein Then
            '________________________________________
            'Das Tracklight wird jetzt ausgeschaltet:
            Call Ctrl_Enabled(False, "schalte Tracklight aus...")

            'Das Tracklight wird jetzt ausgeschaltet:
            Call Tracklight_ausschalten()

            Call Ctrl_Enabled(True, "Bereit")
        Else
            '________________________________________
            'Das Tracklight wird jetzt eingeschaltet:
            Call Ctrl_Enabled(False, "schalte Tracklight ein...")

            'Das Tracklight wird jetzt eingeschaltet:
            Call Globale_Objekte.Tachymetertreiber.Tracklight_An_Aus(True)
            Call Zeige_Tracklight_Status(True)
            _Tracklight_ein = True

            Call Ctrl_Enabled(True, "Bereit")
        End If

        _Laserpointer_ein = Globale_Objekte.Tachymetertreiber.Laserpointer_Status
        Call Zeige_Laserpointer_Status(_Laserpointer_ein)
    End Sub
#End Region

#Region "Zeige_ATR_Status"
    ''' <summary>
    ''' Paints the ATR state held in _ATR_ein; Speichere_aktuelle_Einstellungen sends that same flag
    ''' to the driver.
    ''' </summary>
    Private Sub Zeige_ATR_Status(ByVal Status As Boolean)
        If Status Then
            Me.HeaderATR2.Text = "EIN"	 'ATR ist eingeschaltet
            Me.HeaderATR2.TextBackColor = Color.Green
            Me.cmdATR.Text = "aussch&alten"
        Else
            Me.HeaderATR2.Text = "AUS"	 'ATR ist ausgeschaltet
            Me.HeaderATR2.TextBackColor = Color.Red
            Me.cmdATR.Text = "einsch&alten"
        End If
    End Sub
#End Region

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
End Class
