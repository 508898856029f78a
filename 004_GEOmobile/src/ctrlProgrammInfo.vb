Public Class ctrlProgrammInfo


    ''' <summary>
    ''' Stays False until the constructor has scaled ImageList1, so
    ''' HScrollBar_Lautstärke_ValueChanged skips the grip-image swap and the Beep during
    ''' InitializeComponent.
    ''' </summary>
    Private _ImageList_Initialisiert As Boolean
    Private _ist_Abgebrochen As Boolean = False
    Private _Hilfe_anzeigen As Boolean = False
    ''' <summary>
    ''' Set by Escape in KeyDown and polled by the wait loop in cmdLizenzInfo_Click, which hides the
    ''' overview when it turns True.
    ''' </summary>
    Private _Lizenzübersicht_schließen As Boolean = False
    Private _LizenzInfo_wird_angezeigt As Boolean = False


    Public Sub New()
        '
        ' Dieser Aufruf ist für den Designer erforderlich.
        '
        InitializeComponent()
        '
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu
        '
        If Softlock.Geräteinformationen.unterstützt_Helligkeitsregelung = False Then
            ' Without brightness support, the volume bar moves up into the freed row, and the
            ' licence and OK buttons each move up one row so no gap remains.
            Me.HScrollBar_Lautstärke.Location = New Point(50, 88)
            Me.HScrollBar_Lautstärke.Size = New Size(Me.HScrollBar_Lautstärke.Width, 28)
            Me.cmdLizenzInfo.Location = New Point(50, 122)
            Me.cmdOK.Location = New Point(50, 156)
            Me.HScrollBar_Helligkeit.Visible = False
        Else
            Me.HScrollBar_Helligkeit.Value = Softlock.Geräteinformationen.Display_Helligkeit
        End If


        ' Portrait screens get a panel 40 px narrower, with the two small icon buttons shrunk to
        ' 24x24 and the other controls shifted left to match.
        If ist_Hochformat_Bildschirm() = True Then
            Me.Width = Me.Width - 40
            Me.cmdHilfe.Left = Me.cmdHilfe.Left - 36
            Me.cmdHilfe.Size = New Size(24, 24)
            Me.cmdVerbindung_trennen.Left = Me.cmdVerbindung_trennen.Left - 36
            Me.cmdVerbindung_trennen.Size = New Size(24, 24)
            Me.ImageButton_IXRITRA.Left = Me.ImageButton_IXRITRA.Left - 20
            Me.HScrollBar_Helligkeit.Left = Me.HScrollBar_Helligkeit.Left - 20
            Me.HScrollBar_Lautstärke.Left = Me.HScrollBar_Lautstärke.Left - 20
            Me.cmdLizenzInfo.Left = Me.cmdLizenzInfo.Left - 20
            Me.cmdOK.Left = Me.cmdOK.Left - 20
            Me.itmVersion.LabelWidth = Me.itmVersion.LabelWidth - 20
        End If

        ' These design-unit adjustments run before scaling, so Skalieren also scales the shifted
        ' positions.
        Skalieren(Me, 0, 0)
        ' ImageList1 is replaced by the scaled copy, so the later grip images at index 0 and 1
        ' come from the scaled list.
        Me.ImageList1 = Skaliere_ImageList(Me.ImageList1, 0, 0)


        ' Programmversion bestimmen und einsetzen
        Dim Version As Version
        Version = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version
        Me.itmVersion.Text = Version.ToString()

        Dim MemStatus As MemoryInfo.MEMORYSTATUS

        ' Bestimmung des Speichers
        Try
            MemStatus = New MemoryInfo.MEMORYSTATUS
            ' GetMemoryStatus fills MemStatus; on a False return or an exception the text becomes
            ' "unbekannt", so the constructor never fails here.
            If MemoryInfo.GetMemoryStatus(MemStatus) Then
                Me.itmSpeicher.Text = "virtueller Speicher: " & Global.NorbeTia.Basis.Funktionen.Dateigröße_String_anhand_Bytes(MemStatus.dwAvailVirtual) & " frei"
            Else
                Me.itmSpeicher.Text = "virtueller Speicher: unbekannt"
            End If
        Catch ex As Exception
            Me.itmSpeicher.Text = "virtueller Speicher: unbekannt"
        End Try

        ' The year is built from the assembly's major version, e.g. Major = 15 gives "...GmbH
        ' 2015".
        Me.itmIXRITRA.Text = "© IXRITRA Vermessungssysteme GmbH 20" & Version.Major.ToString


        If ist_Hochformat_Bildschirm() = True Then
            ' On portrait screens the line is replaced without the year, presumably to fit the
            ' narrower width.
            Me.itmIXRITRA.Text = "© IXRITRA Vermessungssysteme GmbH"
        End If


        ' This is set before the volume value is assigned below, so a change caused by that
        ' assignment already swaps the grip image and beeps.
        Me._ImageList_Initialisiert = True

        Me.ScrollBarThumb_Lautstärke.GripImage = Me.ImageList1.Images.Item(0)
        ' Maps the stored volume level onto bar positions 0 to 5. A level that matches no case
        ' leaves the designer's value unchanged.
        Select Case Lautstärke_WAV
            Case Lautstärke_Stufen.Aus
                Me.HScrollBar_Lautstärke.Value = 0
            Case Lautstärke_Stufen.Sehr_Leise
                Me.HScrollBar_Lautstärke.Value = 1
            Case Lautstärke_Stufen.Leise
                Me.HScrollBar_Lautstärke.Value = 2
            Case Lautstärke_Stufen.Standard
                Me.HScrollBar_Lautstärke.Value = 3
            Case Lautstärke_Stufen.Laut
                Me.HScrollBar_Lautstärke.Value = 4
            Case Lautstärke_Stufen.Sehr_Laut
                Me.HScrollBar_Lautstärke.Value = 5
        End Select

        Me.ScrollBarThumb_Helligkeit.GripImage = Skaliere_Image(Me.ScrollBarThumb_Helligkeit.GripImage, 0, 0)

        ' The disconnect button only appears when a driver object exists and one of three things
        ' holds: no connection type is set, the driver is the SDK-based one, or the last
        ' data-receive status was False.
        If Not Tachymetertreiber Is Nothing Then
            ' prüfen, ob eine Verbindung herstellbar ist
            If Global.NorbeTia.Tachymeter.Tachymeter_Basis.Verbindungsart() = Global.NorbeTia.Tachymeter.Parameter.Verbindung.eVerbindungsart.Nicht_festgelegt OrElse _
                Tachymetertreiber.ist_Trimble_TPSDK_Treiber = True OrElse _
                Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status = False Then

                Me.cmdVerbindung_trennen.Visible = True
            End If
        End If


    End Sub

    ''' <summary>
    ''' Becomes True after OK or Help, and nothing in this control sets it back to False.
    ''' </summary>
    Public ReadOnly Property ist_Abgebrochen() As Boolean
        Get
            Return Me._ist_Abgebrochen
        End Get
    End Property
    Public ReadOnly Property Hilfe_anzeigen() As Boolean
        Get
            Return Me._Hilfe_anzeigen
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me._ist_Abgebrochen = True
    End Sub
    Public Sub ctrlProgrammInfo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F10 is compared after Bereinige_Keycode, so remapped keys count too. While the licence
        ' overview is open, F10 sends Enter to it instead of pressing this panel's OK.
        If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If Me._LizenzInfo_wird_angezeigt = False Then
                If Me.cmdOK.Enabled = True Then
                    Me.cmdOK_Click(Me.cmdOK, New System.EventArgs())
                End If
            Else
                Funktionen.SendKeys("{ENTER}")
            End If
            Exit Sub
        End If

        ' Escape only raises the close flag; the wait loop in cmdLizenzInfo_Click does the actual
        ' hiding.
        If Me._LizenzInfo_wird_angezeigt = True Then
            If e.KeyCode = Windows.Forms.Keys.Escape Then
                e.Handled = True
                Me._Lizenzübersicht_schließen = True
            End If
        End If
        ' While the overview is shown, every other key is left to it and not handled here.
        If Me._LizenzInfo_wird_angezeigt = True Then Exit Sub

        ' A different physical key that is mapped to TAB is replayed as a real Tab, keeping Shift.
        ' That replayed Keys.Tab then reaches the focus-cycling branches below.
        If e.KeyCode <> Keys.Tab AndAlso Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_TAB Then
            ' TAB mit Funktion belegt -> KEIN TAB auslösen:
            e.Handled = True
            Funktionen.SendKeys((If(e.Shift = True, "+", "")) & "{TAB}")
            Exit Sub
        End If

        ' Forward focus order is OK, then volume, then brightness (skipped when hidden), then
        ' licence, then back to OK. If none of these has focus, focus stays put, but the key is
        ' still consumed.
        If e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift = False) Then
            ' den nächsten Punkt fokussieren
            If Me.cmdOK.Focused = True Then
                Me.HScrollBar_Lautstärke.Focus()
            ElseIf Me.HScrollBar_Lautstärke.Focused = True Then
                If Me.HScrollBar_Helligkeit.Visible = True Then
                    Me.HScrollBar_Helligkeit.Focus()
                Else
                    Me.cmdLizenzInfo.Focus()
                End If
            ElseIf Me.HScrollBar_Helligkeit.Focused = True Then
                Me.cmdLizenzInfo.Focus()
            ElseIf Me.cmdLizenzInfo.Focused = True Then
                Me.cmdOK.Focus()
            End If
            e.Handled = True
            Exit Sub
        End If


        ' Backward order is the reverse of the forward cycle and also skips the hidden brightness
        ' bar.
        If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift = True) Then
            ' den vorherigen Punkt fokussieren
            If Me.cmdOK.Focused = True Then
                Me.cmdLizenzInfo.Focus()
            ElseIf Me.cmdLizenzInfo.Focused = True Then
                If Me.HScrollBar_Helligkeit.Visible = True Then
                    Me.HScrollBar_Helligkeit.Focus()
                Else
                    Me.HScrollBar_Lautstärke.Focus()
                End If
            ElseIf Me.HScrollBar_Helligkeit.Focused = True Then
                Me.HScrollBar_Lautstärke.Focus()
            ElseIf Me.HScrollBar_Lautstärke.Focused = True Then
                Me.cmdOK.Focus()
            End If
            e.Handled = True
            Exit Sub
        End If

        ' Hochscrollen in den Scrollbars mit Pfeiltasten links/rechts
        If e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Right Then
            If Me.HScrollBar_Lautstärke.Focused = True Then
                If e.KeyCode = Keys.Left Then
                    ' The volume bar steps by 1 and stays within 0 to Maximum.
                    If Me.HScrollBar_Lautstärke.Value > 0 Then
                        Me.HScrollBar_Lautstärke.Value -= 1
                    End If
                Else
                    If Me.HScrollBar_Lautstärke.Value < Me.HScrollBar_Lautstärke.Maximum Then
                        Me.HScrollBar_Lautstärke.Value += 1
                    End If
                End If
            ElseIf Me.HScrollBar_Helligkeit.Focused = True Then
                If e.KeyCode = Keys.Left Then
                    ' Brightness steps by SmallChange and clamps at the ends. For example, Value 7
                    ' with SmallChange 10 gives 7-10 = -3, which is not > 0, so Value becomes 0.
                    ' Value 95 with Maximum 100 gives 105, which is not < 100, so Value becomes
                    ' 100.
                    If Me.HScrollBar_Helligkeit.Value - Me.HScrollBar_Helligkeit.SmallChange > 0 Then
                        Me.HScrollBar_Helligkeit.Value -= Me.HScrollBar_Helligkeit.SmallChange
                    Else
                        Me.HScrollBar_Helligkeit.Value = 0
                    End If
                Else
                    If Me.HScrollBar_Helligkeit.Value + Me.HScrollBar_Helligkeit.SmallChange < Me.HScrollBar_Helligkeit.Maximum Then
                        Me.HScrollBar_Helligkeit.Value += Me.HScrollBar_Helligkeit.SmallChange
                    Else
                        Me.HScrollBar_Helligkeit.Value = Me.HScrollBar_Helligkeit.Maximum
                    End If
                End If
            End If
            e.Handled = True
            Exit Sub
        End If
    End Sub

    Public ReadOnly Property LizenzInfo_wird_angezeigt() As Boolean
        Get
            Return Me._LizenzInfo_wird_angezeigt
        End Get
    End Property
    ''' <summary>
    ''' This runs a local modal loop. It disables this panel, shows the overview centred on the same
    ''' parent, and pumps messages every 20 ms until the overview becomes invisible, either by
    ''' itself or through the Escape flag. Using then disposes it. Any error goes to Fehlerdialog,
    ''' and the panel is re-enabled in every case.
    ''' </summary>
    Private Sub cmdLizenzInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLizenzInfo.Click
        Me._LizenzInfo_wird_angezeigt = True
        Me._Lizenzübersicht_schließen = False
        Me.Enabled = False
        Try
            Using Lizenzübersicht As New ctrlLizenzübersicht
                Lizenzübersicht.Location = Funktionen.zentrierte_Location_für_Control(Lizenzübersicht, Nothing)
                Lizenzübersicht.Parent = Me.Parent
                Lizenzübersicht.Show()
                Lizenzübersicht.BringToFront()
                Lizenzübersicht.cmdOK.Focus()
                ' Sleep keeps the loop from spinning the CPU, and DoEvents lets the overview and
                ' KeyDown process input while this handler is still on the stack.
                Do While Lizenzübersicht.Visible = True
                    Threading.Thread.Sleep(20)
                    Application.DoEvents()
                    If Me._Lizenzübersicht_schließen = True Then
                        Lizenzübersicht.Hide()
                    End If
                Loop
            End Using
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler in der Lizenzübersicht!")
        End Try
        Me.Enabled = True
        Me._LizenzInfo_wird_angezeigt = False


        ' After the overview is removed, pending paints are processed and both bars and the panel
        ' are forced to redraw, so no leftover image of the overview remains.
        Application.DoEvents()

        ' Steuerelemente aktualisieren
        Me.HScrollBar_Lautstärke.Update()
        Me.HScrollBar_Lautstärke.Refresh()
        Me.HScrollBar_Helligkeit.Update()
        Me.HScrollBar_Helligkeit.Refresh()
        Me.Update()
        Me.Refresh()
        Application.DoEvents()

        ' Focus returns to the licence button so keyboard navigation continues from where it left
        ' off.
        Me.cmdLizenzInfo.Focus()

    End Sub
    ''' <summary>
    ''' The thumb colour signals which bar has keyboard focus, because the bars are driven only by
    ''' arrow keys.
    ''' </summary>
    Private Sub HScrollBar_Lautstärke_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HScrollBar_Lautstärke.GotFocus
        Me.ScrollBarThumb_Lautstärke.GradientColor.StartColor = Button_GradientStandard_Focused.StartColor
        Me.ScrollBarThumb_Lautstärke.GradientColor.EndColor = Button_GradientStandard_Focused.EndColor
    End Sub
    Private Sub HScrollBar_Lautstärke_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HScrollBar_Lautstärke.LostFocus
        Me.ScrollBarThumb_Lautstärke.GradientColor.StartColor = Button_GradientStandard_Normal.StartColor
        Me.ScrollBarThumb_Lautstärke.GradientColor.EndColor = Button_GradientStandard_Normal.EndColor
    End Sub
    ''' <summary>
    ''' Every change, from the mouse or from the arrow keys, is written straight to the global
    ''' volume level. Positions 0 to 5 match Aus through Sehr_Laut.
    ''' </summary>
    Private Sub HScrollBar_Lautstärke_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar_Lautstärke.ValueChanged
        Select Case Me.HScrollBar_Lautstärke.Value
            Case 5
                Lautstärke_WAV = Lautstärke_Stufen.Sehr_Laut
            Case 4
                Lautstärke_WAV = Lautstärke_Stufen.Laut
            Case 3
                Lautstärke_WAV = Lautstärke_Stufen.Standard
            Case 2
                Lautstärke_WAV = Lautstärke_Stufen.Leise
            Case 1
                Lautstärke_WAV = Lautstärke_Stufen.Sehr_Leise
            Case 0
                Lautstärke_WAV = Lautstärke_Stufen.Aus
        End Select

        If Me._ImageList_Initialisiert = True Then
            ' Image 0 marks muted (position 0) and image 1 any audible level. The Beep gives
            ' audible feedback after each change.
            If Me.HScrollBar_Lautstärke.Value = 0 Then
                Me.ScrollBarThumb_Lautstärke.GripImage = Me.ImageList1.Images(0)
            Else
                Me.ScrollBarThumb_Lautstärke.GripImage = Me.ImageList1.Images(1)
            End If

            Beep()
        End If
    End Sub
    Private Sub HScrollBar1_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HScrollBar_Helligkeit.GotFocus
        Me.ScrollBarThumb_Helligkeit.GradientColor.StartColor = Globale_Objekte.Button_GradientStandard_Focused.StartColor
        Me.ScrollBarThumb_Helligkeit.GradientColor.EndColor = Globale_Objekte.Button_GradientStandard_Focused.EndColor
    End Sub
    Private Sub HScrollBar1_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HScrollBar_Helligkeit.LostFocus
        Me.ScrollBarThumb_Helligkeit.GradientColor.StartColor = Globale_Objekte.Button_GradientStandard_Normal.StartColor
        Me.ScrollBarThumb_Helligkeit.GradientColor.EndColor = Globale_Objekte.Button_GradientStandard_Normal.EndColor
    End Sub

    ''' <summary>
    ''' Brightness is applied to the device immediately on each change, with no confirm step.
    ''' </summary>
    Private Sub HScrollBar_Helligkeit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar_Helligkeit.ValueChanged
        Softlock.Geräteinformationen.Display_Helligkeit = Me.HScrollBar_Helligkeit.Value
    End Sub

    Private Sub cmdHilfe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHilfe.Click
        ' Help also sets the abort flag, so the host closes the panel and then sees
        ' Hilfe_anzeigen.
        Me._Hilfe_anzeigen = True
        Me._ist_Abgebrochen = True
    End Sub

    ''' <summary>
    ''' The panel is disabled while the interface manager closes, and close errors are ignored. The
    ''' global driver is cleared and the button hidden even when no driver existed.
    ''' </summary>
    Private Sub cmdVerbindung_trennen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVerbindung_trennen.Click
        ' Verbindung trennen und die Eigenschaft auf Nothing setzen
        If Not Tachymetertreiber Is Nothing Then
            Me.Enabled = False
            Try
                Tachymetertreiber.SchnittstellenManager_schließen()
            Catch ex As Exception
            End Try
            Me.Enabled = True
        End If
        Tachymetertreiber = Nothing

        ' Button ausschalten
        Me.cmdVerbindung_trennen.Visible = False
    End Sub



End Class
