' Shows the point matrix graphic with zoom buttons, a settings panel, GPS position display and
' keyboard control of scrolling and rotation. The constructor turns the layout for portrait
' screens and then hands the points to ReInit. Activated restores the saved zoom and scroll
' position once, centres on any chosen points and starts the GPS device and the compass if needed.
' Closing writes the scroll position and zoom as database parameters, resets the special modes and
' stops the GPS device and the compass. _Letzte_Scrollposition, _GPSDevice_Datenspeicher and
' _Compass_durch_Punktmatrix_geöffnet carry state between these handlers.
Imports NorbeTia.Basis
Imports NorbeTia.Formeln
Imports NorbeTia.Platforminfo
Imports NorbeTia.Schnittstellen
Imports Resco.Controls.DetailView
Imports Softlock

Partial Public Class frmPunktmatrix
    Inherits MideVo_Controls.Form

#Region "Konstanten"

#End Region

#Region "Variablen"
    ''' <summary>
    ''' Points chosen for a calculation. When the list is not empty, Activated hides the calculation
    ''' zoom button and centres the graphic on these points.
    ''' </summary>
    Private _Punktwahl_Gewählte_Punkte As New List(Of Gewählter_Punkt)
    Private _Spezialmodus_Flächenberechnung_Einzelpunkt As Boolean = False
    Private _Spezialmodus_Flächenberechnung_mehrere_Punkte As Boolean = False
    Private _Spezialmodus_Flächenberechnung_Einzelpunkt_Bearbeiten_Index As Integer = 1
    ''' <summary>
    ''' Emptied in Closing, so passpoint numbers from one display are not kept for the next.
    ''' </summary>
    Private _Sonderfall_TrafoAnzeige_AktivePasspunktnummern As New List(Of String)()

    ''' <summary>
    ''' False means a saved zoom level and scroll position are still waiting to be applied.
    ''' Activated applies them only then and sets this back to True, so the restore happens once and
    ''' not on every activation.
    ''' </summary>
    Private _Letzte_Zoomstufe_wiederhergestellt As Boolean = True
    Private _Farbe_anhand_DES As Boolean = False

    ' Stores the Start Position 
    Private _Punktwahl_StartPosition As Integer = 0
    ' Stores the Berechnungsart
    Private _Punktwahl_Berechnungsart As Berechnung.Typdefinitionen = Berechnung.Typdefinitionen.Dateibeginn

    ' Determines how fast you want to scroll from the arrow keys.  Higher value will result in slower scrolling.
    Private _Scroll_Cursor_Divident As Integer = 400
    ''' <summary>
    ''' Set from the global project name when the instance is created.
    ''' </summary>
    Private _letztes_Projekt As String = Globale_Objekte.Projektname
#End Region

#Region "Erweiterte Variablen"
    Private _Linienart_aktuell As String = ""
#End Region

#Region "Timer"
    Private s_Linie_PLUS_MouseDown As New Stopwatch()
    Private s_Linie_MINUS_MouseDown As New Stopwatch()
    Private s_PositionAktuell_MouseDown As New Stopwatch()
#End Region

#Region "Konstruktor, Destruktor"
    ''' <summary>
    ''' Both parameters are optional. They are passed to ReInit together with fixed defaults: no
    ''' special modes, no list, 0 and Dateibeginn.
    ''' </summary>
    Public Sub New(Optional ByVal Punkte As List(Of Punkt) = Nothing, Optional ByVal Punktwahl_Anzahl As Integer = 0)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        PanelEinstellungen.Dock = (DockStyle.Fill)
        ' The search list runs from x = 70 to the right edge of the cancel button, so its width
        ' follows the button's position.
        lvPNR_Suche.Left = 70
        lvPNR_Suche.Width = cmdEinstellungen_Abbrechen.Right - lvPNR_Suche.Left

        ' On a portrait screen the graphic box swaps its width and height.
        If ist_Hochformat_Bildschirm() Then
            Dim i As Integer

            picGrafik.Size = New Size(picGrafik.Height, picGrafik.Width)

            LabelPNR.Font = New Font("Tahoma", 7, FontStyle.Bold)
            LabelPNR.Top += 40

            ' Each image button swaps its coordinates and its size. The old Y becomes the new X
            ' and Y is fixed at 279, which turns a vertical column of buttons into a row. For
            ' example, a button at (200, 40) moves to (40, 279).
            For i = 0 To Controls.Count - 1
                If TypeOf Controls.Item(i) Is MideVo_Controls.ImageButton_MideVo Then
                    With Controls.Item(i)
                        .Location = New Point(.Location.Y, 279)
                        .Size = New Size(.Size.Height, .Size.Width)
                    End With
                End If
            Next i
            ' On the narrower screen these check items get their own line and share the label
            ' width of the PNR check item.
            chkLinien_Anzeigen.NewLine = True
            chkLinien_Anzeigen.LabelWidth = chkPNR_Anzeigen.LabelWidth
            chkFlächen_Anzeigen.NewLine = True
            chkFlächen_Anzeigen.LabelWidth = chkPNR_Anzeigen.LabelWidth
            Item2.Visible = False


            chkPNR_Kürzen.Label = "PNR kürzen:"
            chkPNR_Kürzen.Text = ""
            chkPNR_Kürzen.ItemWidth = 135
            txtPNR_Anzahl_Stellen.LabelWidth = 60
            cmbAltNeu_Vorwahl.ItemWidth = -1

            chkAnzeigen_Neu.NewLine = True
            chkAnzeigen_Neu.Style = RescoItemStyle.OneLine
            chkAnzeigen_Neu.LabelWidth = 100

            chkAlternative_LSTs.Text = "ggf. alternative LSTs anz."

            chkBerechnungspunkteMarkieren.Text = "Punkte aus Ber. einfärben"

            cmbAltbestand.ItemWidth = -1

            Item5.Height += 8
            Item8.Height += 8
            Item7.Height += 8
            Item4.Height += 8

            ' The list starts at 2 and is 240 - 2 * 2 = 236 wide, which leaves equal margins in a
            ' 240-pixel layout.
            lvPNR_Suche.Left = 2
            lvPNR_Suche.Top += 78
            lvPNR_Suche.Width = 240 - lvPNR_Suche.Left * 2
            ColumnHeader1.Width += 30

            ' OK and cancel move 80 left and 80 down, below the search list that was moved down by
            ' 78.
            cmdEinstellungen_OK.Left -= 80
            cmdEinstellungen_OK.Top += 80

            cmdEinstellungen_Abbrechen.Left -= 80
            cmdEinstellungen_Abbrechen.Top += 80
        End If

        ' Runs after the layout changes, so ReInit works with the final control sizes.
        ReInit(Punkte, Punktwahl_Anzahl, False, False, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)

        ' Lets the form's KeyDown see keys before the focused control does, which arrow-key
        ' scrolling and the TAB mapping need.
        KeyPreview = True
    End Sub


#End Region

#Region "Private Sub"
    ''' <summary>
    ''' The zoom area mode of the matrix simply follows the toggle state of the button.
    ''' </summary>
    Private Sub cmdZoomBereich_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdZoomBereich.CheckStateChanged
        picGrafik.CtrlPunktmatrix1.Zoom_Bereich_Modus = cmdZoomBereich.Checked
    End Sub
    Public Sub ZoomBereich_UnCheck()
        cmdZoomBereich.Checked = False
    End Sub

    ''' <summary>
    ''' Each zoom button first switches off zoom area mode so it does not stay on, then zooms and
    ''' updates the scale display.
    ''' </summary>
    Private Sub cmdZoomPlus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdZoomPlus.Click
        cmdZoomBereich.Checked = False

        picGrafik.CtrlPunktmatrix1.Zoom_vergrößern()

        Maßstab_aktualisieren()
    End Sub

    Private Sub cmdZoomMinus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdZoomMinus.Click
        cmdZoomBereich.Checked = False

        picGrafik.CtrlPunktmatrix1.Zoom_verkleinern()

        Maßstab_aktualisieren()
    End Sub

    ''' <summary>
    ''' Resets to factor 1 and rebuilds before the graphic is centred, so the centring works on the
    ''' rebuilt size.
    ''' </summary>
    Private Sub cmdZoomAusgang_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdZoomAusgang.Click
        cmdZoomBereich.Checked = False

        picGrafik.CtrlPunktmatrix1.Zoom_Faktor = 1
        picGrafik.CtrlPunktmatrix1.Anzeige_neu_aufbauen()
        Maßstab_aktualisieren()

        picGrafik.CtrlPunktmatrix1.Zentriere_Mittelpunkt_der_Grafik()
    End Sub

    Private Sub frmPunktmatrix_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Skalieren(Me, 0, 0)
        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
        ' The matrix has its parent only now, so its drawing bitmap is made here.
        picGrafik.CtrlPunktmatrix1.Aktualisiere_Größe()
    End Sub

    Private Sub frmPunktmatrix_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            ' While _Activated_unterbinden is set, activation does nothing. Closing clears the
            ' flag again.
            If _Activated_unterbinden Then Exit Sub

            If Not _Letzte_Zoomstufe_wiederhergestellt Then
                _Letzte_Zoomstufe_wiederhergestellt = True

                picGrafik.CtrlPunktmatrix1.Zoom_Faktor = _Letzte_Zoomstufe
                picGrafik.CtrlPunktmatrix1.Anzeige_neu_aufbauen()

                picGrafik.CtrlPunktmatrix1.Scrolling_Wiederherstellen_Position = _Letzte_Scrollposition
            End If

            Maßstab_aktualisieren()

            ' _Punktwahl_Aktuelle_Position counts from 1, hence Item(pos - 1). The check pos <=
            ' Count keeps the index in range. The restore position is cleared first and then set
            ' to the point Springe_zu_PNR returns.
            If Me.Spezialmodus_Flächenberechnung_Einzelpunkt OrElse Me.Spezialmodus_Flächenberechnung_mehrere_Punkte Then
                If Punktwahl_Gewählte_Punkte.Count > 0 AndAlso _
                    _Punktwahl_Aktuelle_Position <= _Punktwahl_Gewählte_Punkte.Count Then
                    picGrafik.CtrlPunktmatrix1.Scrolling_Wiederherstellen_Position = Point.Empty
                    picGrafik.CtrlPunktmatrix1.Scrolling_Wiederherstellen_Position = picGrafik.CtrlPunktmatrix1.Springe_zu_PNR(Punktwahl_Gewählte_Punkte.Item(_Punktwahl_Aktuelle_Position - 1).Punkt.Punktnummer, True, False)
                    picGrafik.CtrlPunktmatrix1.Punktwahl_neu_zeichnen(_Punktwahl_Aktuelle_Position)
                End If
            End If

            ' Applies the calculation zoom and stores the resulting scroll position so that later
            ' redraws restore it.
            If cmdBerechnungszoom.Enabled AndAlso cmdBerechnungszoom.Checked Then
                picGrafik.CtrlPunktmatrix1.Berechnungszoom_durchführen()
                _Letzte_Scrollposition = picGrafik.Panel1.AutoScrollPosition
                picGrafik.CtrlPunktmatrix1.Scrolling_Wiederherstellen_Position = _Letzte_Scrollposition
            End If

            ' Chosen points take precedence. The calculation zoom button is hidden, and the
            ' project-change flag is cleared so the graphic is not re-centred over the chosen
            ' points.
            If _Punktwahl_Gewählte_Punkte.Count > 0 Then
                cmdBerechnungszoom.Visible = False
                cmdBerechnungszoom.Enabled = False

                picGrafik.CtrlPunktmatrix1.Zentriert = True

                _Projekt_wurde_gewechselt = False

                ' With several points, the calculation zoom fits all their numbers and the list is
                ' then emptied so no later zoom reuses it. With one point, the code simply jumps
                ' to it.
                If _Punktwahl_Gewählte_Punkte.Count > 1 Then
                    Dim l_punkte As New List(Of String)

                    For i As Integer = 0 To _Punktwahl_Gewählte_Punkte.Count - 1
                        l_punkte.Add(_Punktwahl_Gewählte_Punkte.Item(i).Punkt.Punktnummer)
                    Next


                    Berechnungszoom_initialisiere_Punkte(l_punkte)
                    picGrafik.CtrlPunktmatrix1.Berechnungszoom_durchführen()
                    picGrafik.CtrlPunktmatrix1.Berechnungszoom_zu_berücksichtigende_Punkte.Clear()
                Else
                    picGrafik.CtrlPunktmatrix1.Springe_zu_PNR(_Punktwahl_Gewählte_Punkte.Item(0).Punkt.Punktnummer, False, True)
                End If


                ' Stores where the jump or zoom left the view, so later redraws restore this
                ' position.
                _Letzte_Scrollposition = picGrafik.Panel1.AutoScrollPosition
                picGrafik.CtrlPunktmatrix1.Scrolling_Wiederherstellen_Position = _Letzte_Scrollposition

            End If

            ' After a project change the graphic is centred when it is next built. The flag is
            ' used up here.
            If _Projekt_wurde_gewechselt Then
                picGrafik.CtrlPunktmatrix1.Projektwechsel_zentriere_Grafik = True
                _Projekt_wurde_gewechselt = False
            End If

            ' A GPS device is started only after all forms have loaded, only on devices with a
            ' supported GPS module and only if none is running yet. This keeps repeated activation
            ' from creating a second device.
            If Forms_laden_abgeschlossen Then
                If Geräteinformationen.hat_unterstütztes_GPS_Modul Then
                    If _GPSDevice_Datenspeicher Is Nothing Then
                        ' The compass is opened only on the two listed device types. The flag
                        ' records that it was opened here, so Closing closes only a compass this
                        ' form opened.
                        If Geräteinformationen.unterstützt_Kompass AndAlso _
                            (Platforminfo.Gerätetyp = Platforminfo.mögliche_Gerätetypen.FC_8502_INTERMEC OrElse Platforminfo.Gerätetyp = Platforminfo.mögliche_Gerätetypen.FC_8520_HONEYWELL) Then
                            If Not Trimble_Ranger3.Compass_ist_Offen Then
                                Trimble_Ranger3.CompassOpen(1)
                                _Compass_durch_Punktmatrix_geöffnet = True
                            End If
                        End If

                        ' If start-up fails, a partly created device is disposed and the reference
                        ' is set to Nothing. A later activation then tries again, and the position
                        ' display treats GPS as absent.
                        Try
                            _GPSDevice_Datenspeicher = Resco.Location.GPS.GpsDevice.Create()
                            _GPSDevice_Datenspeicher.Start()
                        Catch ex As Exception
                            If System.Diagnostics.Debugger.IsAttached Then Debugger.Break()
                            If Not _GPSDevice_Datenspeicher Is Nothing Then
                                Try
                                    _GPSDevice_Datenspeicher.Dispose()
                                Catch
                                End Try
                            End If
                            _GPSDevice_Datenspeicher = Nothing
                        End Try
                    End If

                End If
            End If


            Toolbar_Buttons_anzeigen(0)

            ' The current position is drawn only while the button is checked and a source exists:
            ' a connected antenna, GPS data read from a file, or the device started above.
            With Me.picGrafik.CtrlPunktmatrix1
                .aktuelle_Position_anzeigen = _
                    (cmdPositionAktuell.Checked AndAlso _
                    ((Not GPS_Antenne Is Nothing AndAlso GPS_Antenne.Antenne_verbunden) _
                    OrElse Globale_Objekte.GPS_Daten_werden_aus_Datei_eingelesen _
                    OrElse Not _GPSDevice_Datenspeicher Is Nothing))
            End With
        Catch ex As Exception
            ' Any error during activation is shown in a dialog instead of escaping the event
            ' handler.
            Fehlerdialog(ex, "Fehler beim Initialisieren der Grafik!")
        End Try
    End Sub

    Private Sub frmPunktmatrix_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Scroll position, zoom factor and screen width are stored as parameters before the matrix
        ' state below is reset.
        _Letzte_Scrollposition = picGrafik.Panel1.AutoScrollPosition

        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Grafik_Position_X", _Letzte_Scrollposition.X)
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Grafik_Position_Y", _Letzte_Scrollposition.Y)
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Grafik_Zoom", picGrafik.CtrlPunktmatrix1.Zoom_Faktor)

        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Grafik_Breite", Bildschirm_width)


        ' Pending line edits are saved before closing.
        picGrafik.CtrlPunktmatrix1.Linien_Änderungen_speichern()


        ' Special modes, the calculation type and the zoom modes go back to their initial values,
        ' and the matrix takes its points from the point store again.
        Spezialmodus_Flächenberechnung_Einzelpunkt = False
        Spezialmodus_Flächenberechnung_mehrere_Punkte = False
        _Punktwahl_Berechnungsart = Berechnung.Typdefinitionen.Dateibeginn

        cmdZoomBereich.Checked = False


        cmdBerechnungszoom.Visible = False
        cmdBerechnungszoom.Enabled = False

        picGrafik.CtrlPunktmatrix1.Berechnungszoom_Linien.Clear()
        picGrafik.CtrlPunktmatrix1.Berechnungszoom_zu_berücksichtigende_Punkte.Clear()
        picGrafik.CtrlPunktmatrix1.Berechungszoom_PNR_und_Punktcode.Clear()
        picGrafik.CtrlPunktmatrix1.Punkte_aus_Punktspeicher_ermitteln = True
        If picGrafik.CtrlPunktmatrix1.aktuelle_Position_anzeigen Then
            picGrafik.CtrlPunktmatrix1.aktuelle_Position_anzeigen = False
        End If

        ' The compass is closed only if this form opened it, and the flag is cleared first.
        If _Compass_durch_Punktmatrix_geöffnet Then
            _Compass_durch_Punktmatrix_geöffnet = False
            If Geräteinformationen.unterstützt_Kompass AndAlso _
                (Platforminfo.Gerätetyp = Platforminfo.mögliche_Gerätetypen.FC_8502_INTERMEC OrElse Platforminfo.Gerätetyp = Platforminfo.mögliche_Gerätetypen.FC_8520_HONEYWELL) Then
                Trimble_Ranger3.CompassClose()
            End If
        End If

        ' The GPS device is stopped and disposed. Even if that throws, the reference is dropped so
        ' the next activation creates a new device.
        Try
            If Not _GPSDevice_Datenspeicher Is Nothing Then
                _GPSDevice_Datenspeicher.Stop()
                _GPSDevice_Datenspeicher.Dispose()
                _GPSDevice_Datenspeicher = Nothing
            End If
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then Debugger.Break()
            _GPSDevice_Datenspeicher = Nothing
        End Try

        Sonderfall_TrafoAnzeige_AktivePasspunktnummern.Clear()
        _Activated_unterbinden = False
    End Sub


    Private Sub frmPunktmatrix_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Keys that the key mapping treats as TAB, but that are not the real Tab key, are sent
        ' again as a real Tab. With Shift held a "+" prefix is added, so normal focus movement
        ' applies.
        If e.KeyCode <> Keys.Tab AndAlso _
            Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then

            e.Handled = True
            Funktionen.SendKeys((If(e.Shift, "+", "")) & "{TAB}")
            Exit Sub
        End If

        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
            ' Menü anzeigen
            e.Handled = True
            Zeige_TelemetrieTachymeter_Menü(Me, False, False)

        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            ' OK Button - Settings aufzeichnen
            e.Handled = True
            ' F10 works as the OK button only while OK is visible and the settings button is
            ' enabled.
            If cmdEinstellungen_OK.Visible AndAlso _
                cmdEinstellungen.Enabled = True Then
                cmdEinstellungen_OK_Click(cmdEinstellungen_OK, New System.EventArgs())
            End If

        Else
            ' Down or Tab moves the focus forward in the settings panel. Outside the panel it
            ' scrolls the map down.
            If e.KeyCode = Keys.Down OrElse _
                (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then

                If PanelEinstellungen.Visible Then

                    If DetailView1.Focused Then
                        ' With an open combobox dropdown the key is not marked as handled, so the
                        ' dropdown can move its own selection.
                        If e.KeyCode = Keys.Down AndAlso _
                            Detailview_Combobox_selektiert(DetailView1) AndAlso _
                            DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then

                            Exit Sub
                        Else
                            e.Handled = True

                            ' If the detail view has no next control, the focus goes to the first
                            ' enabled control out of search list, OK and cancel.
                            If Not Detailview_Focus_NächstesControl(DetailView1, False, True, False) Then
                                If lvPNR_Suche.Enabled Then
                                    lvPNR_Suche.Focus()
                                ElseIf cmdEinstellungen_OK.Enabled Then
                                    cmdEinstellungen_OK.Focus()
                                ElseIf cmdEinstellungen_Abbrechen.Enabled Then
                                    cmdEinstellungen_Abbrechen.Focus()
                                End If
                            End If
                            Exit Sub
                        End If
                    ElseIf cmdEinstellungen_OK.Focused Then
                        If cmdEinstellungen_Abbrechen.Enabled Then
                            cmdEinstellungen_Abbrechen.Focus()
                        Else
                            Call Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, False, -1)
                        End If
                    ElseIf cmdEinstellungen_Abbrechen.Focused Then
                        Call Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, False, -1)

                    ElseIf lvPNR_Suche.Focused Then
                        ' Moves the list selection down one row, but not past the last row. With 5
                        ' items and row 4 selected, the selection stays on row 4.
                        If lvPNR_Suche.Items.Count > 0 AndAlso _
                            lvPNR_Suche.SelectedIndices.Count = 1 AndAlso _
                            lvPNR_Suche.SelectedIndices(0) < lvPNR_Suche.Items.Count - 1 Then

                            lvPNR_Suche.Items(lvPNR_Suche.SelectedIndices(0) + 1).Selected = True
                        End If
                    End If

                    e.Handled = True
                Else
                    ' Each press scrolls by maximum / _Scroll_Cursor_Divident. With a maximum of
                    ' 2000 and a divisor of 400, that is 5.
                    picGrafik.Panel1.Scrolling_Y += (picGrafik.Panel1.Scrolling_Y_Maximum / _Scroll_Cursor_Divident)
                    e.Handled = True
                End If
            End If

            ' Up or Shift+Tab moves the focus backward. Leaving the top of the detail view goes to
            ' cancel, or to OK if cancel is disabled.
            If e.KeyCode = Keys.Up OrElse _
                (e.KeyCode = Keys.Tab AndAlso e.Shift) Then

                If PanelEinstellungen.Visible Then

                    If DetailView1.Focused Then
                        If e.KeyCode = Keys.Up AndAlso _
                            Detailview_Combobox_selektiert(DetailView1) AndAlso _
                            DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then

                            Exit Sub
                        Else
                            e.Handled = True

                            If Not Detailview_Focus_NächstesControl(DetailView1, True, True, False) Then
                                If cmdEinstellungen_Abbrechen.Enabled Then
                                    cmdEinstellungen_Abbrechen.Focus()
                                ElseIf cmdEinstellungen_OK.Enabled Then
                                    cmdEinstellungen_OK.Focus()
                                End If
                            End If
                            Exit Sub
                        End If
                    ElseIf cmdEinstellungen_OK.Focused Then
                        Call Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, True, -1)
                    ElseIf cmdEinstellungen_Abbrechen.Focused Then
                        If cmdEinstellungen_OK.Enabled Then
                            cmdEinstellungen_OK.Focus()
                        Else
                            Call Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DetailView1, False, True, -1)
                        End If
                    End If

                    e.Handled = True
                Else
                    picGrafik.Panel1.Scrolling_Y -= (picGrafik.Panel1.Scrolling_Y_Maximum / _Scroll_Cursor_Divident)
                    e.Handled = True
                End If

            End If

            ' Inside the settings panel, Left and Right switch the focus between OK and cancel
            ' when the other button is enabled.
            If PanelEinstellungen.Visible Then

                If (cmdEinstellungen_OK.Focused OrElse cmdEinstellungen_Abbrechen.Focused) Then
                    If (e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Right) Then
                        If cmdEinstellungen_OK.Focused AndAlso cmdEinstellungen_Abbrechen.Enabled Then
                            cmdEinstellungen_Abbrechen.Focus()
                        ElseIf cmdEinstellungen_Abbrechen.Focused AndAlso cmdEinstellungen_OK.Enabled Then
                            cmdEinstellungen_OK.Focus()
                        End If
                    End If
                End If

                ' F1 opens a help file that depends on whether the settings panel or the map is
                ' showing.
                If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
                    e.Handled = True
                    RTF_anzeigen("Grafik_Einstellungen.rtf", Me, Nothing)
                End If
            Else
                ' Move the Map with the arrow keys.
                If e.KeyCode = Keys.Left Then
                    ' For Left Arrow Keyboard Press
                    picGrafik.Panel1.Scrolling_X -= (picGrafik.Panel1.Scrolling_X_Maximum / _Scroll_Cursor_Divident)
                    e.Handled = True
                ElseIf e.KeyCode = Keys.Right Then
                    ' For Right Arrow Keyboard Press
                    picGrafik.Panel1.Scrolling_X += (picGrafik.Panel1.Scrolling_X_Maximum / _Scroll_Cursor_Divident)
                    e.Handled = True
                End If

                If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
                    e.Handled = True
                    RTF_anzeigen("Grafik.rtf", Me, Nothing)
                End If
            End If

            ' Q and W turn the graphic by one rotation step per key press, whether or not the
            ' settings panel is open.
            If e.KeyCode = Keys.Q Then
                picGrafik.CtrlPunktmatrix1.Rotation -= 1

            ElseIf e.KeyCode = Keys.W Then
                picGrafik.CtrlPunktmatrix1.Rotation += 1

            End If
        End If
    End Sub

#End Region

End Class
