' A user control that acts as the operating panel for a Trimble total station driver, which must
' be a Trimble_TPSDK_Tachymeter because the code casts to that type without checking. The
' constructor fills the prism and measuring-mode lists from the driver and reads stored values. It
' hides every button and header row for a feature the driver reports as unsupported. The private
' HzSpeed and VSpeed setters send the joystick commands, while cmdLockStatus turns prism lock on
' and off. Ermittle_Lock_und_Tachymeterstatus pulls the device status into the display, and
' setting ist_Abgebrochen stops any running search, saves the settings and switches the joystick
' off if it was used.
Partial Public Class ctrlTelemetrieTachymeterMenü_TRIMBLE_TPSDK
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        Funktionen.Cursor_Waitcursor()
        System.Windows.Forms.Application.DoEvents()
        Me.InitializeComponent()
        ' Scaling has to come after InitializeComponent, because it works on the controls created
        ' there.
        Skalieren(Me, 0, 0)

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _Prismen = Tachymetertreiber.Prismenliste

        ' Names go into cmbPrisma in list order, so a combo index lines up with the same index in
        ' _Prismen.
        If (_Prismen.Count > 0) Then

            cmbPrisma.Clear()
            For Prismaindex As Int32 = 0 To _Prismen.Count - 1
                Me.cmbPrisma.Add(_Prismen.Item(Prismaindex).Bezeichnung)
            Next

            Dim ZuBenutzendesPrisma As Global.NorbeTia.Tachymeter.Parameter.Prisma_aus_XML = Tachymetertreiber.gewähltes_Prisma
            If ZuBenutzendesPrisma IsNot Nothing Then
                For index = 0 To cmbPrisma.Items.Length - 1
                    ' Matching ignores case and surrounding spaces, so "Rund " matches "rund". If
                    ' no entry matches, SelectedIndex is left unset.
                    If cmbPrisma.Items(index).ToString.ToLower.Trim = ZuBenutzendesPrisma.Bezeichnung.ToLower.Trim Then
                        cmbPrisma.SelectedIndex = index
                        Exit For
                    End If
                Next
            Else
                ' When the driver has no chosen prism, the first entry in the list is selected.
                cmbPrisma.SelectedIndex = 0
            End If
        Else
            ' With an empty prism list, the combo holds only the placeholder "unbekannt" so that
            ' something is selected.
            cmbPrisma.Clear()
            cmbPrisma.Add("unbekannt")
            cmbPrisma.SelectedIndex = 0
        End If

        ' Each registry value comes with the default given here and is converted from its string
        ' form when assigned to Value.
        Me.txtTemperatur.Value = RegRead_MIDEVO("PPM", "Temperatur", "20")
        Me.txtLuftdruck.Value = RegRead_MIDEVO("PPM", "Luftdruck", "1000")
        Me.txtSuchsektor_H.Value = RegRead_MIDEVO("Prismensuche", "Sektor_H", "100")
        Me.txtSuchsektor_V.Value = RegRead_MIDEVO("Prismensuche", "Sektor_V", "100")

        Try
            ' A stored value the scrollbar rejects, such as one outside its range, throws here.
            ' The exception is swallowed, so the scrollbar keeps its designer value.
            Me.HScrollBar_Joystick_Geschwindigkeit.Value = RegRead_MIDEVO("Tachymeter", "Joystick_Geschwindigkeit", "25")
        Catch ex As Exception

        End Try

        ' The level control spans the control width less 10 scaled units and is centred
        ' horizontally. For example, with Width 240 and factor 1 it is 230 wide, and X = 120 − 115
        ' = 5.
        Me.CtrlLibelle1.Size = New Size(CInt(Me.Width - 10 * Skalierungsfaktor_X), CInt(84 * Skalierungsfaktor_Y))
        Me.CtrlLibelle1.Location = New Point(CInt(Me.Width / 2 - CtrlLibelle1.Width / 2), CInt(98 * Skalierungsfaktor_Y))

        ' Das Feld auf Lock hat das Tachymeter nicht, aber eventuell ein ausreichend driftfrei funktionierendes automatisches Einloggen... 
        If Tachymetertreiber.unterstützt_Prisma_einloggen = False Then
            ' Each unsupported feature has its button disabled and hidden, together with its
            ' header rows, so the user never sees it.
            HeaderLockstatus1.Visible = False
            HeaderLockstatus2.Visible = False
            cmdLockStatus.Enabled = False
            cmdLockStatus.Visible = False

        End If
        If Tachymetertreiber.unterstützt_Auto_einloggen = False Then
            cmdAutoLock.Enabled = False
            cmdAutoLock.Visible = False
            HeaderAutoLock1.Visible = False
            HeaderAutoLock2.Visible = False
        End If


        If Tachymetertreiber.unterstützt_ATR_Automatik = False Then
            cmdATR.Enabled = False
            cmdATR.Visible = False
            HeaderATR1.Visible = False
            HeaderATR2.Visible = False
            Item6.Visible = False
        End If

        If Tachymetertreiber.unterstützt_Laserpointer = False Then
            cmdLaserpointer.Enabled = False
            cmdLaserpointer.Visible = False
            HeaderLaserpointer1.Visible = False
            HeaderLaserpointer2.Visible = False
            Item5.Visible = False
        End If

        If Tachymetertreiber.unterstützt_Tracklight = False Then
            cmdTracklight.Enabled = False
            cmdTracklight.Visible = False
            HeaderTracklight1.Visible = False
            HeaderTracklight2.Visible = False
            Item2.Visible = False
        End If
        If Tachymetertreiber.unterstützt_Powersearch = False Then
            cmdPrismensuche.Enabled = False
            cmdPrismensuche.Visible = False
            HeaderPowersearch.Visible = False
            Item7.Visible = False
        End If

        If Tachymetertreiber.unterstützt_Anfahren = False Then
            Me.ItemPageBreak_MideVo2.Visible = False
        End If

        If Tachymetertreiber.unterstützt_Libelle = False Then
            ' Without level support, the horizontal and vertical direction rows are shown in place
            ' of the level graphic.
            CtrlLibelle1.Visible = False
            ItemRichtungH.Visible = True
            ItemRichtungV.Visible = True
        End If

        ' Mode selection is offered only when the driver supports accuracy modes. "Tracking" is
        ' added after the designer entries, and Speichere_aktuelle_Einstellungen turns it into
        ' Messmodus_unbekannt.
        If CType(Tachymetertreiber, Global.NorbeTia.Tachymeter.Trimble_TPSDK_Tachymeter).unterstützt_Messmodus_Genauigkeit = False Then
            Me.cmbMessmodus.Visible = False
        Else
            If Tachymetertreiber.unterstützt_Trackingmodus = True Then
                cmbMessmodus.Add("Tracking")
            End If
        End If

        If Tachymetertreiber.Tachymetertyp = Global.NorbeTia.Tachymeter.Tachymeter_Basis.eTachymetertypen.Trimble_geschlossenes_Protokoll Then
            ' For the closed Trimble protocol, the test-measurement row is shown and both test
            ' buttons are placed 20 scaled units below its top edge.
            ItemMessungTesten.Visible = True
            ItemMessungTesten.Height = CInt(30 * Skalierungsfaktor_Y)
            cmdMessung_R.Top = CInt(DetailView1.GetItemBounds(ItemMessungTesten).Top + 20 * Skalierungsfaktor_Y)
            cmdMessung_I.Top = CInt(DetailView1.GetItemBounds(ItemMessungTesten).Top + 20 * Skalierungsfaktor_Y)
        End If


        ' Maps the driver mode to a combo index: precise gives 1, standard gives 2, anything else
        ' gives 0. Speichere_aktuelle_Einstellungen applies the same mapping in reverse.
        Select Case CType(Tachymetertreiber, Global.NorbeTia.Tachymeter.Trimble_TPSDK_Tachymeter).Messmodus_Genauigkeit
            Case Global.NorbeTia.Tachymeter.Trimble_TPSDK_Tachymeter.Messmodus_Genauigkeit_mögliche_Werte.Messmodus_praezise_messen
                cmbMessmodus.SelectedIndex = 1
            Case Global.NorbeTia.Tachymeter.Trimble_TPSDK_Tachymeter.Messmodus_Genauigkeit_mögliche_Werte.Messmodus_standard_messen
                cmbMessmodus.SelectedIndex = 2
            Case Else
                cmbMessmodus.SelectedIndex = 0
        End Select

        Try
            ' A stored CheckIDMode that cannot be used as an index falls back to entry 0.
            cmbCheckIDModus.SelectedIndex = RegRead_MIDEVO("Tachymeter", "CheckIDMode", "0")
        Catch ex As Exception
            cmbCheckIDModus.SelectedIndex = 0
        End Try

        CtrlLibelle1.cmdLaserlot.Visible = False


        ' These assignments go through the property setters, which set the initial enabled state
        ' of the Stop, Lock and Prism buttons. They run before _Joystick_Aktiv is set to True
        ' below.
        HzSpeed = 0
        VSpeed = 0
        _Joystick_Aktiv = True


        Cursor_Default()
    End Sub

    ''' <summary>
    ''' Shows a connection error that includes the driver's numeric return code.
    ''' </summary>
    Private Shared Sub Messagebox_keine_Verbindung(ByVal ret As Integer)
        Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Verbindung zum Tachymeter: " & CType(ret, String) & Environment.NewLine & Environment.NewLine & _
              "Bitte prüfen Sie ggf. die Verbindungseinstellungen in den Parametern.")
    End Sub

    Public ReadOnly Property Lockstatus() As Boolean
        Get
            Return Me._Lockstatus_ein
        End Get
    End Property

    Public ReadOnly Property Tracklightstatus() As Boolean
        Get
            Return _Tracklight_ein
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

#Region "Variablen deklarieren"

    ''' <summary>
    ''' Set once the title has been worked out; from then on Titelzeile_Tachymetername rereads the
    ''' name only after a successful status reception.
    ''' </summary>
    Dim _Tachymetername_bestimmt As Boolean = False

    ''' <summary>
    ''' True only while auf_Prisma_einloggen is running, so that ist_Abgebrochen knows it must send
    ''' "cancel" to the search.
    ''' </summary>
    Dim _Prismensuche_läuft As Boolean = False
    Dim _Winkelmessung_läuft As Boolean = False

#End Region

#Region "Properties für Messungen"

    ''' <summary>
    ''' Horizontal joystick speed, valid from −1 to 1. Setting it waits for any angle measurement to
    ''' finish, switches joystick mode on if needed, sends both speeds and updates the buttons.
    ''' </summary>
    Private Property HzSpeed() As Double
        Set(ByVal value As Double)
            ' Kept so the old speed can be restored if joystick activation fails.
            Dim Altwert As Double = _HzSpeed
            Winkelmessung_auf_Abschluss_warten(False)
            ' Values outside ±1 are ignored, so 1.5 leaves _HzSpeed unchanged, but the rest of the
            ' setter still runs.
            If Math.Abs(value) <= 1 Then
                _HzSpeed = value
            End If

            If _Joystick_Aktiv = True Then
                Dim ret As Integer

                ' Marks that ist_Abgebrochen must later set the speed to zero and switch joystick
                ' mode off.
                _Joystick_genutzt = True
                ' The flag is cleared while the driver is busy, so a nested set during this block
                ' only stores the value and sends no command.
                _Joystick_Aktiv = False
                Ctrl_Enabled(False, "führe Joystickbefehl aus...")

                ' Joystick mode is switched on only once. If it is already connected, ret stays 0
                ' and the code goes straight to the speed change.
                If _Joystick_verbunden = False Then
                    ret = Tachymetertreiber.Joystick_An_Aus(True)
                End If

                ' Negative codes are treated as connection errors. Of the non-negative codes, only
                ' 0 and 1793 count as success.
                If ret < 0 Then
                    Messagebox_keine_Verbindung(ret)
                Else

                    Select Case ret
                        Case 0, 1793
                            ' alles ist ok, mach weiter
                        Case Else
                            ' Fehler
                            Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Aktivierung der Joystickfunktion: " & CType(ret, String))
                    End Select
                End If

                ' Only on success is the joystick marked as connected and the tracklight shown as
                ' on.
                If ret = 0 OrElse ret = 1793 Then '  Befehl ausgeführt, kein Fehler aufgetreten

                    _Joystick_verbunden = True

                    Zeige_Tracklight_Status(True)
                    _Tracklight_ein = True

                    ' Both axes are always sent together, so the vertical speed is resent
                    ' unchanged.
                    ret = Tachymetertreiber.Joystick_Geschwindigkeit_ändern(HzSpeed, VSpeed)
                    If ret <> 0 Then
                        Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Änderung der Joystickgeschwindigkeit: " & CType(ret, String))
                    End If
                Else
                    ' On failure the previous speed is restored, so the stored value matches what
                    ' the device was last given.
                    _HzSpeed = Altwert
                End If

                Ctrl_Enabled(True, "Bereit")
                _Joystick_Aktiv = True
            End If


            ' Angle measurement is restarted in every case, after the wait at the start of the
            ' setter.
            Winkelmessung_Timer_starten()

            ' Stop stays enabled while either speed is non-zero or the joystick is still
            ' connected. For example, with speeds 0 and 0 but still connected, Stop remains
            ' usable.
            cmdJoystick_Stop.Enabled = Not (Me._HzSpeed = 0 AndAlso Me._VSpeed = 0 AndAlso Not _Joystick_verbunden)
            ' Lock and prism actions are allowed only while the instrument is not being driven,
            ' meaning both speeds are zero.
            cmdLockStatus.Enabled = Me._HzSpeed = 0 AndAlso Me._VSpeed = 0
            cmdJoystick_Prisma.Enabled = Me._HzSpeed = 0 AndAlso Me._VSpeed = 0
            Me.DetailView1.Refresh()

        End Set
        Get
            Return Me._HzSpeed
        End Get
    End Property

    ''' <summary>
    ''' Vertical counterpart of HzSpeed, with the same range check, guard flag, activation handling
    ''' and button updates.
    ''' </summary>
    Private Property VSpeed() As Double
        Set(ByVal value As Double)
            Dim Altwert As Double = _VSpeed
            Winkelmessung_auf_Abschluss_warten(False)
            If Math.Abs(value) <= 1 Then
                _VSpeed = value
            End If

            If _Joystick_Aktiv = True Then
                Dim ret As Integer

                _Joystick_genutzt = True
                _Joystick_Aktiv = False
                Ctrl_Enabled(False, "führe Joystickbefehl aus...")

                If _Joystick_verbunden = False Then
                    ret = Tachymetertreiber.Joystick_An_Aus(True)
                End If

                If ret < 0 Then
                    Messagebox_keine_Verbindung(ret)
                Else

                    Select Case ret
                        Case 0, 1793
                            ' alles ist ok, mach weiter
                        Case Else
                            ' Fehler
                            Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Aktivierung der Joystickfunktion: " & CType(ret, String))
                    End Select
                End If

                If ret = 0 OrElse ret = 1793 Then '  Befehl ausgeführt, kein Fehler aufgetreten

                    _Joystick_verbunden = True

                    Zeige_Tracklight_Status(True)
                    _Tracklight_ein = True

                    ret = Tachymetertreiber.Joystick_Geschwindigkeit_ändern(HzSpeed, _VSpeed)
                    If ret <> 0 Then
                        Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Änderung der Joystickgeschwindigkeit: " & CType(ret, String))
                    End If
                Else
                    ' On failed activation the previous vertical speed is restored.
                    _VSpeed = Altwert
                End If

                Ctrl_Enabled(True, "Bereit")
                _Joystick_Aktiv = True
            End If


            Winkelmessung_Timer_starten()

            cmdJoystick_Stop.Enabled = Not (Me._HzSpeed = 0 AndAlso Me._VSpeed = 0 AndAlso Not _Joystick_verbunden)
            cmdLockStatus.Enabled = Me._HzSpeed = 0 AndAlso Me._VSpeed = 0
            cmdJoystick_Prisma.Enabled = Me._HzSpeed = 0 AndAlso Me._VSpeed = 0
            Me.DetailView1.Refresh()

        End Set
        Get
            Return Me._VSpeed
        End Get
    End Property

#End Region ' "Property für die Joystick-Geschwindigkeiten 'HzSpeed' und 'VSpeed'"

#Region "Sub zum Aktualisieren der Äquidistanz usw."
    ''' <summary>
    ''' Starts from the default title "Trimble" and replaces it with the sensor name on the first
    ''' call, or whenever the last status reception succeeded.
    ''' </summary>
    Private Sub Titelzeile_Tachymetername()

        Me.lbTitel.Text = "Trimble"

        If _Tachymetername_bestimmt = False OrElse Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then
            Dim TachyName As String = CType(Tachymetertreiber, Global.NorbeTia.Tachymeter.Trimble_TPSDK_Tachymeter).SensorName

            ' An empty sensor name leaves the default title in place.
            If TachyName <> String.Empty Then
                Me.lbTitel.Text = TachyName
            End If
            ' Set even when the name was empty, so later calls retry only after a successful
            ' status reception.
            _Tachymetername_bestimmt = True
        End If

    End Sub
#End Region ' Sub zum Aktualisieren der Äquidistanz usw.

#Region "Anzeigeaktualisierungen"


    ''' <summary>
    ''' Any assignment runs the cleanup, not only True. Setting True also turns the level display
    ''' off.
    ''' </summary>
    Property ist_Abgebrochen() As Boolean
        Get
            Return _ist_abgebrochen
        End Get
        Set(ByVal value As Boolean)
            _ist_abgebrochen = value

            If _Prismensuche_läuft = True Then
                ' A lock search still running is cancelled before the settings are saved.
                Tachymetertreiber.Prismensuche("cancel")
            End If
            _Prismensuche_läuft = False

            If value = True Then
                Me.CtrlLibelle1.Aktiv = False
            End If

            Winkelmessung_auf_Abschluss_warten(False)
            Speichere_aktuelle_Einstellungen()

            ' Evt. eingeschaltete Joystickfunktionen wieder ausschalten!
            If _Joystick_genutzt Then
                Funktionen.Cursor_Waitcursor()
                Application.DoEvents()
                ' The speed is set to zero before joystick mode is switched off, so the instrument
                ' stops moving first.
                Tachymetertreiber.Joystick_Geschwindigkeit_ändern(0, 0)
                Tachymetertreiber.Joystick_An_Aus(False)
                _Joystick_verbunden = False

                Zeige_Tracklight_Status(False)
                _Tracklight_ein = False
                Funktionen.Cursor_Default()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Writes the chosen prism and CheckIDMode to the registry and passes the selected mode to the
    ''' driver. It then reloads and initialises the global driver, and any exception is reported in
    ''' an error dialog.
    ''' </summary>
    Private Sub Speichere_aktuelle_Einstellungen()
        Try
            If Not Me.cmbPrisma.SelectedItem Is Nothing Then
                RegWrite_MIDEVO("Tachymeter", "Prisma", Me.cmbPrisma.SelectedItem)
            End If

            ' Genauigkeit / Messmodus ändern
            Dim neuer_Messmodus As Global.NorbeTia.Tachymeter.Trimble_TPSDK_Tachymeter.Messmodus_Genauigkeit_mögliche_Werte = Global.NorbeTia.Tachymeter.Trimble_TPSDK_Tachymeter.Messmodus_Genauigkeit_mögliche_Werte.Messmodus_unbekannt
            ' Index 0 and the appended "Tracking" entry both leave the mode at
            ' Messmodus_unbekannt.
            Select Case Me.cmbMessmodus.SelectedIndex
                Case 1
                    neuer_Messmodus = Global.NorbeTia.Tachymeter.Trimble_TPSDK_Tachymeter.Messmodus_Genauigkeit_mögliche_Werte.Messmodus_praezise_messen
                Case 2
                    neuer_Messmodus = Global.NorbeTia.Tachymeter.Trimble_TPSDK_Tachymeter.Messmodus_Genauigkeit_mögliche_Werte.Messmodus_standard_messen
                    ' Case 3 : " Tracking" : wird nicht in den Messmodus übernommen, da kein Genauigkeitsmodus, sondern eigenes Scannverfahren
                Case Else
            End Select

            CType(Tachymetertreiber, Global.NorbeTia.Tachymeter.Trimble_TPSDK_Tachymeter).initialisiere_Messmodus_Genauigkeit(neuer_Messmodus)

            RegWrite_MIDEVO("Tachymeter", "CheckIDMode", Me.cmbCheckIDModus.SelectedIndex)

            ' Runs last, after the mode has been set and the registry values have been written.
            Funktionen.Tachymeter.Globalen_Tachymetertreiber_laden_und_initialisieren()
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Speichern der Einstellungen!")
        End Try
    End Sub

#End Region 'Anzeigeaktualisierungen

#Region "Lock-Steuerung"

    ''' <summary>
    ''' The close button turns the level off and runs the full cleanup through ist_Abgebrochen.
    ''' </summary>
    Private Sub cmdSchließen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSchließen.Click
        Me.CtrlLibelle1.Aktiv = False
        ist_Abgebrochen = True
    End Sub

    Private Sub Zeige_Lockstatus(ByVal Lockstatus As Boolean)
        If Lockstatus Then
            Me.HeaderLockstatus2.Text = "EIN"
            Me.HeaderLockstatus2.TextBackColor = Color.Green
            Me.cmdLockStatus.Text = "auslo&ggen"
        Else
            Me.HeaderLockstatus2.Text = "AUS"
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
    ''' Turns off the tracklight and the ATR lock, and resets both displays and flags whatever the
    ''' driver returns. The lock command's return code is passed back to the caller.
    ''' </summary>
    Private Function Lock_aufheben() As Integer
        Tachymetertreiber.Tracklight_An_Aus(False)
        Dim ret As Integer = Tachymetertreiber.ATR_Lock_An_Aus(False)
        Zeige_Lockstatus(False)
        _Lockstatus_ein = False

        Zeige_Tracklight_Status(False)
        _Tracklight_ein = False

        Return ret
    End Function

    ''' <summary>
    ''' Toggles prism lock: when locked it releases the lock, otherwise it searches for the prism
    ''' and locks on.
    ''' </summary>
    Private Sub cmdLockStatus_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdLockStatus.Clicked
        If Not Tachymetertreiber.unterstützt_Prisma_einloggen Then Return

        Winkelmessung_auf_Abschluss_warten(False)

        If _Lockstatus_ein = True Then
            Ctrl_Enabled(False, "schalte Lock aus...")

            Lock_aufheben()
            Ctrl_Enabled(True, "Bereit")
        Else
            Ctrl_Enabled(False, "schalte Lock ein...")
            ' The joystick is stopped before the lock search, so the instrument is not moving
            ' while it searches.
            Deaktiviere_Joystick()
            Dim ret As Integer

            _Prismensuche_läuft = True
            ret = Tachymetertreiber.auf_Prisma_einloggen
            _Prismensuche_läuft = False
            If ret = 0 Then
                Zeige_Lockstatus(True)
                _Lockstatus_ein = True
            ElseIf ret <> -2 Then
                Messagebox_mit_Standardbuttons_anzeigen("Prisma nicht gefunden / Fehler: " & CType(ret, String))
            End If

            Ctrl_Enabled(True, "Bereit")
        End If

        ' Angle measurement is restarted in both branches after the lock change.
        Winkelmessung_Timer_starten()

    End Sub

    ''' <summary>
    ''' Only toggles the automatic-lock parameter and its display; no command is sent to the
    ''' instrument here.
    ''' </summary>
    Private Sub cmdAutoLock_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdAutoLock.Clicked
        Parameter.Tachymeter_automatisch_Einloggen = Not Parameter.Tachymeter_automatisch_Einloggen
        Zeige_automatisch_Einloggen_Status(Parameter.Tachymeter_automatisch_Einloggen)
    End Sub

#End Region  'Lock-Steuerung

    ''' <summary>
    ''' Each status value is read from the driver only when the last reception succeeded and the
    ''' feature is supported; otherwise the field keeps its previous value. All displays are then
    ''' redrawn from those fields, the PPM is recalculated, and a warning appears if the status
    ''' could not be read.
    ''' </summary>
    Public Sub Ermittle_Lock_und_Tachymeterstatus()
        Ctrl_Enabled(False, "ermittle Tachymeterstatus...")

        Titelzeile_Tachymetername()

        If Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then
            _Lockstatus_ein = Tachymetertreiber.Lockstatus
        End If
        If Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status AndAlso Tachymetertreiber.unterstützt_ATR_Automatik Then
            _ATR_ein = Tachymetertreiber.ATR_Anzielhilfe_Status
        End If
        If Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status AndAlso Tachymetertreiber.unterstützt_Laserpointer Then
            _Laserpointer_ein = Tachymetertreiber.Laserpointer_Status
        End If
        If Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status AndAlso Tachymetertreiber.unterstützt_Tracklight Then
            _Tracklight_ein = Tachymetertreiber.Tracklight_Status
        End If
        If Tachymetertreiber.unterstützt_Batteriestatus AndAlso Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then
            _Batteriestatus = Tachymetertreiber.Batteriestatus
        End If
        If Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status AndAlso Tachymetertreiber.unterstützt_Libelle Then
            ' The level display is switched on only when status data arrived and the instrument
            ' supports a level.
            Me.CtrlLibelle1.Aktiv = True
        End If

        Zeige_Batteriestatus(_Batteriestatus)
        Zeige_Lockstatus(_Lockstatus_ein)
        Zeige_automatisch_Einloggen_Status(Parameter.Tachymeter_automatisch_Einloggen)
        Zeige_ATR_Status(_ATR_ein)
        Zeige_Tracklight_Status(_Tracklight_ein)
        Zeige_Laserpointer_Status(_Laserpointer_ein)

        PPM_aktualisieren()

        Ctrl_Enabled(True, "Bereit")

        If Not Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then
            Messagebox_mit_Standardbuttons_anzeigen("Tachymeterstatus konnte nicht abgefragt werden!" & Environment.NewLine & Environment.NewLine & _
                  "Bitte prüfen Sie die Verbindung bzw. starten die Geräte neu.")
        End If
    End Sub

    ''' <summary>
    ''' Calculates the atmospheric PPM from the temperature and pressure text boxes and formats it
    ''' with fnr. Without a successful last reception, the label keeps its old text.
    ''' </summary>
    Private Sub PPM_aktualisieren()
        If Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status Then
            Me.ItemPPM2.Text = Global.NorbeTia.Basis.Funktionen.fnr(CType(Tachymetertreiber, Global.NorbeTia.Tachymeter.Trimble_TPSDK_Tachymeter).PPM_berechnen(Me.txtTemperatur.Text, Me.txtLuftdruck.Text))
        End If
    End Sub


End Class
