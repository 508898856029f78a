' Builds status badges and drives the measurement, settings and arc-intersection actions of the
' GPS measurement form. The three start/stop buttons share one stopwatch,
' _cmdMessung_StartStop_KlickDauer: MouseDown starts it, MouseUp uses its time to decide between
' starting a measurement and leaving the press to the long-press (Rechtsklick) event, and Click is
' dispatched only while it is not running. The GNSS settings are shown as a control inside an
' overlay form. Message pumping waits until the control's DialogResult changes, and keys are
' forwarded to the control while _GNSS_allgemeine_Einstellungen_werden_angezeigt is set. On OK the
' settings are written back into the global string parameters. The arc-intersection action pauses
' tmr_GPS_Daten around its dialog and turns it back on afterwards.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
Imports Resco.Controls.OutlookControls
Imports Resco.Controls.CommonControls
Imports System.Threading
Imports OpenNETCF.IO
Imports System.Globalization.CultureInfo
Imports Resco.Controls

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

#Region "GPS-Daten verwalten"


    ''' <summary>
    ''' Rebuilds both image lists from scratch: 33 satellite-count badges, where the index equals
    ''' the count 0 to 32, and 4 connection badges. Each badge is drawn on a fixed-size bitmap and
    ''' then scaled to the list's ImageSize, so callers can pick a badge by index alone.
    ''' </summary>
    Private Shared Sub Titelleiste_Images_zeichnen(ByRef ImageList_Sat As ImageList, ByRef ImageList_Verbindung As ImageList)
        Dim bmp As Bitmap

        ' Clearing first keeps image index i aligned with the number i drawn below; otherwise new
        ' badges would be appended after the old ones.
        ImageList_Sat.Images.Clear()
        Using _FGColor As New SolidBrush(Color.Black)
            Using FillB As New SolidBrush(Color.WhiteSmoke)
                ' Font size follows both scaling factors; with both at 1, CInt(8.5) rounds half to
                ' even and gives 8.
                Using Font As New Font(Globale_Objekte.Font_x86, CInt(8.5 * Skalierungsfaktor_Y * Skalierung_DPI_Faktor), FontStyle.Bold)
                    For i As Integer = 0 To 32
                        bmp = New Bitmap(128, 64)
                        Using g As Graphics = Graphics.FromImage(bmp)
                            g.Clear(Color.White)
                            Resco.Drawing.GraphicsEx.FillRoundedRectangle(g, _FGColor, New Rectangle(1, 4, 126, 56), 12, Resco.Drawing.RoundedCornerStyles.All)

                            ' PadLeft(2) gives one-digit counts a leading space, e.g. 5 becomes "Σ
                            ' 5" and 12 stays "Σ 12", so badge texts have similar width.
                            Dim sText As String = "Σ " & i.ToString.PadLeft(2)
                            Dim s As SizeF = g.MeasureString(sText, Font)
                            ' Centres the text on the bitmap centre (64, 32) by subtracting half
                            ' of the measured text size.
                            g.DrawString(sText, Font, FillB, 64 - s.Width / 2, 32 - s.Height / 2)
                        End Using

                        ' The scale factors are the ratio of target size to the 128x64 source; "/"
                        ' on integers yields a Double, e.g. a 32x16 target gives 0.25 in both
                        ' directions.
                        ImageList_Sat.Images.Add(Skaliere_Image(bmp, ImageList_Sat.ImageSize.Width / bmp.Width, ImageList_Sat.ImageSize.Height / bmp.Height))
                    Next
                End Using
            End Using
        End Using


        ImageList_Verbindung.Images.Clear()
        Using _FGColor As New SolidBrush(Color.Black)
            Using FillB As New SolidBrush(Color.WhiteSmoke)
                ' Smaller font size factor than the satellite badges, since these bitmaps are only
                ' 64 pixels wide.
                Using Font As New Font(Globale_Objekte.Font_x86, CInt(4 * Skalierungsfaktor_Y * Skalierung_DPI_Faktor), FontStyle.Bold)
                    Using RotPen As New Pen(Color.Red, 5)
                        ' Four states by index: 0 GNSS, 1 GNSS crossed out, 2 RTK, 3 RTK crossed
                        ' out; code choosing a badge must use this order.
                        For i As Integer = 0 To 3
                            bmp = New Bitmap(64, 64)
                            Using g As Graphics = Graphics.FromImage(bmp)
                                g.Clear(Color.White)
                                Resco.Drawing.GraphicsEx.FillRoundedRectangle(g, _FGColor, New Rectangle(1, 4, 62, 56), 12, Resco.Drawing.RoundedCornerStyles.All)

                                Dim sText As String
                                If i < 2 Then
                                    sText = "GNSS"
                                Else
                                    sText = "RTK"
                                End If

                                Dim s As SizeF = g.MeasureString(sText, Font)
                                g.DrawString(sText, Font, FillB, 32 - s.Width / 2, 32 - s.Height / 2)

                                ' Odd indices get a red X from corner (10,10) to (54,54) and from
                                ' (54,10) to (10,54).
                                If i = 1 OrElse i = 3 Then
                                    g.DrawLine(RotPen, 10, 10, 54, 54)
                                    g.DrawLine(RotPen, 54, 10, 10, 54)
                                End If
                            End Using

                            ImageList_Verbindung.Images.Add(Skaliere_Image(bmp, ImageList_Verbindung.ImageSize.Width / bmp.Width, ImageList_Verbindung.ImageSize.Height / bmp.Height))
                        Next
                    End Using
                End Using
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Automated run over point numbers 12346 to 13345 (1000 points): each pass starts a
    ''' measurement, waits until it ends, adds the point and samples available virtual memory; the
    ''' smallest value seen is reported at the end.
    ''' </summary>
    Private Sub TEST_Automatik_Messung()
        Dim dMemAvail_min As UInt32
        Dim Buffer As MemoryInfo.MEMORYSTATUS


        ' The sleeps and DoEvents let the UI process the simulated F2 key before the loop starts.
        Funktionen.SendKeys("{F2}")
        Thread.Sleep(500)
        Application.DoEvents()
        Thread.Sleep(500)

        ' Starting at MaxValue makes the first sample the minimum; if the loop fails before any
        ' sample, the message shows MaxValue.
        dMemAvail_min = UInt32.MaxValue
        Try
            For i As Integer = 12346 To 13345
                txtPNR_N.Value = i
                cmdMessung_StartStop_Click(cmdMessung_StartStop, New EventArgs)

                ' Busy wait that pumps messages so the measurement, which runs on the UI thread,
                ' can finish and clear Messung_läuft; without DoEvents this loop would not end.
                Do While Messung_läuft
                    Application.DoEvents()
                    Thread.Sleep(20)
                Loop

                'Punkt übernehmen:
                cmdHinzu_Click(cmdHinzu, New EventArgs)

                Buffer = New MemoryInfo.MEMORYSTATUS()
                MemoryInfo.GetMemoryStatus(Buffer)
                If Buffer.dwAvailVirtual < dMemAvail_min Then
                    dMemAvail_min = Buffer.dwAvailVirtual
                End If
            Next
        Catch ex As Exception
            ' Any exception halts at a debugger break; the minimum found so far is still reported
            ' below.
            System.Diagnostics.Debugger.Break()
        End Try

        Messagebox_mit_Standardbuttons_anzeigen("Minimum: " & Global.NorbeTia.Basis.Funktionen.Dateigröße_String_anhand_Bytes(dMemAvail_min), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
    End Sub


#End Region


#Region "Verbindungen"

    ''' <summary>
    ''' Handles both label and item clicks of the header. Does nothing when no antenna object
    ''' exists, and only offers the test when the antenna reports support for it.
    ''' </summary>
    Private Sub HeaderVerbindung2_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles HeaderVerbindung2.LabelClicked, HeaderVerbindung2.Clicked
        If Not GPS_Antenne Is Nothing Then
            If GPS_Antenne.Unterstützt_Verbindungstest Then
                Dim antwort As MsgBoxResult

                Dim msg As String = "Möchten Sie einen Verbindungstest durchführen?" & System.Environment.NewLine & System.Environment.NewLine & _
                    "Hierbei werden alle Befehle, die während des Verbindungsaufbaus abgeschickt werden, mit den zugehörigen Rückmeldungen am Bildschirm aufgeführt."
                ' For the TPSDK driver the prompt is replaced, because the test there lists
                ' antenna information instead of a command log.
                If GPS_Antenne.TRIMBLE_TPSDK_Treiber Then
                    msg = "Hierüber können verschiedene Informationen zur Antenne abgefragt und am Bildschirm aufgeführt werden." & System.Environment.NewLine & System.Environment.NewLine & _
                    "Möchten Sie fortfahren?"
                End If

                ' Button2 (No) is the default, so the test runs only on an explicit Yes.
                antwort = Messagebox_mit_Standardbuttons_anzeigen(msg, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If antwort = MsgBoxResult.Yes Then
                    ' The form is assigned to the antenna before the test runs, so the antenna
                    ' object has it available during Verbindungstest.
                    GPS_Antenne.ParentForm = Me
                    GPS_Antenne.Verbindungstest()

                    ' After the test, both connection indicators are shown as disconnected, the
                    ' battery display is rechecked, and focus moves to the connect button.
                    Zeige_Verbindung_Antenne(False)
                    Zeige_Verbindung_Daten(False)

                    Antenne_prüfe_Batterieanzeige()

                    DetailView1.SelectedItem = cmdGPS_Antenne_verbinden
                    DetailView1.Focus()
                    cmdGPS_Antenne_verbinden.SetFocus()
                End If
            Else
                Messagebox_mit_Standardbuttons_anzeigen("Bei diesem Antennentyp ist derzeit kein Verbindungstest verfügbar.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            End If
        End If
End Sub

#End Region


#Region "Verschiedenes"


    ''' <summary>
    ''' A Click raised while the stopwatch runs, between MouseDown and MouseUp, is ignored here,
    ''' because MouseUp does the dispatch for pointer presses; a click with no running stopwatch
    ''' goes to the handler that matches the sender.
    ''' </summary>
    Private Sub cmdMessung_StartStop_Click1(sender As Object, e As EventArgs) Handles cmdMessung_StartStop.Click, cmdMessung_StartStop_Absteckung.Click, cmdMessung_StartStop_SG.Click
        If _cmdMessung_StartStop_KlickDauer.IsRunning = False Then
            If sender Is cmdMessung_StartStop Then
                cmdMessung_StartStop_Click(cmdMessung_StartStop, New EventArgs)
            ElseIf sender Is cmdMessung_StartStop_Absteckung Then
                cmdMessung_StartStop_Absteckung_Click(cmdMessung_StartStop_Absteckung, New EventArgs)
            Else
                cmdMessung_StartStop_SG_Click(cmdMessung_StartStop_SG, New EventArgs)
            End If
        End If
    End Sub



    ''' <summary>
    ''' Times the press so MouseUp can tell a short tap from a long press that the button treats as
    ''' a right click.
    ''' </summary>
    Private Sub cmdMessung_StartStop_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles cmdMessung_StartStop.MouseDown, cmdMessung_StartStop_Absteckung.MouseDown, cmdMessung_StartStop_SG.MouseDown
        _cmdMessung_StartStop_KlickDauer.Reset()
        _cmdMessung_StartStop_KlickDauer.Start()
    End Sub

    Private Sub cmdMessung_StartStop_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles cmdMessung_StartStop.MouseUp, cmdMessung_StartStop_Absteckung.MouseUp, cmdMessung_StartStop_SG.MouseUp
        ' While a measurement runs, any release stops it regardless of press length, so a long
        ' press cannot leave the measurement running.
        If Messung_läuft Then
            If sender Is cmdMessung_StartStop Then
                cmdMessung_StartStop_Click(cmdMessung_StartStop, New EventArgs)
            ElseIf sender Is cmdMessung_StartStop_Absteckung Then
                cmdMessung_StartStop_Absteckung_Click(cmdMessung_StartStop_Absteckung, New EventArgs)
            Else
                cmdMessung_StartStop_SG_Click(cmdMessung_StartStop_SG, New EventArgs)
            End If
        Else
            ' Otherwise a measurement starts only for a press shorter than Rechtsklick_Klickdauer;
            ' e.g. with a threshold of 800 ms, a 300 ms press starts one, while a 1000 ms press
            ' starts nothing here and the Rechtsklick event opens the settings instead.
            If _cmdMessung_StartStop_KlickDauer.ElapsedMilliseconds < MideVo_Controls.ImageButton_MideVo.Rechtsklick_Klickdauer Then
                'Rechtsclick abfangen:
                If sender Is cmdMessung_StartStop Then
                    cmdMessung_StartStop_Click(cmdMessung_StartStop, New EventArgs)
                ElseIf sender Is cmdMessung_StartStop_Absteckung Then
                    cmdMessung_StartStop_Absteckung_Click(cmdMessung_StartStop_Absteckung, New EventArgs)
                Else
                    cmdMessung_StartStop_SG_Click(cmdMessung_StartStop_SG, New EventArgs)
                End If
            End If
        End If

        ' Stopping and resetting leaves IsRunning False for a following Click and makes the next
        ' MouseDown start from zero.
        _cmdMessung_StartStop_KlickDauer.Stop()
        _cmdMessung_StartStop_KlickDauer.Reset()
    End Sub


    ''' <summary>
    ''' A long press on any of the three start/stop buttons opens the GNSS settings; the pressed
    ''' button is passed along so focus returns to it afterwards.
    ''' </summary>
    Private Sub cmdMessung_StartStop_Rechtsklick(sender As MideVo_Controls.ImageButton_MideVo) Handles cmdMessung_StartStop.Rechtsklick, cmdMessung_StartStop_Absteckung.Rechtsklick, cmdMessung_StartStop_SG.Rechtsklick
        GNSS_Einstellungen_anzeigen(sender)
    End Sub


    ''' <summary>
    ''' WithEvents lets the KeyDown and KeyPress handlers below attach; a new overlay is created on
    ''' each settings call.
    ''' </summary>
    Private WithEvents _OverlayForm As MideVo_Controls.NorbeTia_OverlayForm
    ''' <summary>
    ''' Emulates a modal dialog: fills the control from the global parameters, shows it in a
    ''' borderless overlay, and pumps messages until the control sets its DialogResult. On OK it
    ''' writes the values back, updates the GNSS transformation and warns about recalculation. The
    ''' overlay is closed and the flag cleared after the Try block, so this also happens after an
    ''' error.
    ''' </summary>
    Private Sub GNSS_Einstellungen_anzeigen(ByVal sender As Control)
        Dim GPS_Transformationssatz_gewechselt As Boolean
        Dim Höhenoffset_geändert As Boolean

        Try
            ' The flag enables key forwarding in the overlay handlers and is cleared after the Try
            ' block, even when an exception occurs.
            _GNSS_allgemeine_Einstellungen_werden_angezeigt = True

            Cursor_Waitcursor()
            Application.DoEvents()

            _OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm
            _OverlayForm.KeyPreview = True

            _ctrlGNSS_allgemeine_Einstellungen = New ctrlGNSS_allgemeine_Einstellungen
            _ctrlGNSS_allgemeine_Einstellungen.Location = zentrierte_Location_für_Control(_ctrlGNSS_allgemeine_Einstellungen, Nothing)
            _ctrlGNSS_allgemeine_Einstellungen.Elevationswinkel_anzeigen = False
            ' Parameters are stored as strings and converted with CInt/CDbl; a non-numeric stored
            ' value throws and ends in the Catch with an error dialog.
            _ctrlGNSS_allgemeine_Einstellungen.KQ_prüfen = CInt(Globale_Objekte.Parameter.GPS_KQ_prüfen)
            _ctrlGNSS_allgemeine_Einstellungen.KQ_Grenzwert = CDbl(Globale_Objekte.Parameter.GPS_KQ_max)
            _ctrlGNSS_allgemeine_Einstellungen.DOP_prüfen = CInt(Globale_Objekte.Parameter.GPS_DOP_prüfen)
            _ctrlGNSS_allgemeine_Einstellungen.DOP_Grenzwert = CDbl(Globale_Objekte.Parameter.GPS_DOP_max)
            _ctrlGNSS_allgemeine_Einstellungen.Epochen_Grenzwert = CDbl(Globale_Objekte.Parameter.GPS_Abweichung_Epochen_max)
            _ctrlGNSS_allgemeine_Einstellungen.Höhenoffset = CDbl(Globale_Objekte.Parameter.GPS_Höhenoffset)
            _ctrlGNSS_allgemeine_Einstellungen.Messung_automatisch_beenden = Globale_Objekte.Parameter.GPS_Messung_beenden
            _ctrlGNSS_allgemeine_Einstellungen.Messung_automatisch_beenden_Epochen = CInt(Globale_Objekte.Parameter.GPS_Messung_beenden_Epochen)
            _ctrlGNSS_allgemeine_Einstellungen.Transformationssatz = Globale_Objekte.Parameter.GPS_Transformationssatz

            _OverlayForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            _OverlayForm.Controls.Add(_ctrlGNSS_allgemeine_Einstellungen)

            _OverlayForm.Show()
            Cursor_Default()
            Application.DoEvents()

            ' Dirty is reset after showing, so the initial assignments and show-time events do not
            ' count as user changes; Dirty later decides whether warnings are shown.
            _ctrlGNSS_allgemeine_Einstellungen.Dirty = False
            _ctrlGNSS_allgemeine_Einstellungen.cmbKQ.SetFocus()

            ' Returns only after the control sets DialogResult; the 20 ms sleep limits CPU load
            ' while waiting.
            Do While _ctrlGNSS_allgemeine_Einstellungen.DialogResult = Windows.Forms.DialogResult.None
                Thread.Sleep(20)
                Application.DoEvents()
            Loop


            If _ctrlGNSS_allgemeine_Einstellungen.DialogResult = Windows.Forms.DialogResult.OK Then
                ' Both change flags are computed before the parameters are overwritten below,
                ' since the old values are lost afterwards.
                GPS_Transformationssatz_gewechselt = (Globale_Objekte.Parameter.GPS_Transformationssatz <> _ctrlGNSS_allgemeine_Einstellungen.Transformationssatz)
                Höhenoffset_geändert = (CDbl(Globale_Objekte.Parameter.GPS_Höhenoffset) <> _ctrlGNSS_allgemeine_Einstellungen.Höhenoffset)

                Globale_Objekte.Parameter.GPS_KQ_prüfen = CStr(_ctrlGNSS_allgemeine_Einstellungen.KQ_prüfen)
                Globale_Objekte.Parameter.GPS_KQ_max = CStr(_ctrlGNSS_allgemeine_Einstellungen.KQ_Grenzwert)
                Globale_Objekte.Parameter.GPS_DOP_prüfen = CStr(_ctrlGNSS_allgemeine_Einstellungen.DOP_prüfen)
                Globale_Objekte.Parameter.GPS_DOP_max = CStr(_ctrlGNSS_allgemeine_Einstellungen.DOP_Grenzwert)
                Globale_Objekte.Parameter.GPS_Abweichung_Epochen_max = CStr(_ctrlGNSS_allgemeine_Einstellungen.Epochen_Grenzwert)
                Globale_Objekte.Parameter.GPS_Höhenoffset = CStr(_ctrlGNSS_allgemeine_Einstellungen.Höhenoffset)
                Globale_Objekte.Parameter.GPS_Messung_beenden = _ctrlGNSS_allgemeine_Einstellungen.Messung_automatisch_beenden
                Globale_Objekte.Parameter.GPS_Messung_beenden_Epochen = CStr(_ctrlGNSS_allgemeine_Einstellungen.Messung_automatisch_beenden_Epochen)
                Globale_Objekte.Parameter.GPS_Transformationssatz = _ctrlGNSS_allgemeine_Einstellungen.Transformationssatz
                ' Applies the just-stored parameters to the running GNSS state.
                Initialisiere_allgemeine_GNSS_Einstellungen()


                'Transformationssatz-Einstellungen vorbereiten:
                If GPS_Transformationssatz_gewechselt AndAlso Globale_Objekte.Parameter.GPS_Transformationssatz <> String.Empty AndAlso Globale_Objekte.Parameter.GPS_Transformationssatz <> Text_kein_Transformationssatz Then
                    ' A new set is loaded only when the name changed and is a real name; if Laden
                    ' fails, no transformation is active. An unchanged real name keeps the
                    ' existing object.
                    Dim Trans As New Transformationssatz
                    If Trans.Laden(Globale_Objekte.Parameter.GPS_Transformationssatz) Then
                        Globale_Objekte.Transformationssatz_für_GPS = Trans
                    Else
                        Globale_Objekte.Transformationssatz_für_GPS = Nothing
                    End If
                ElseIf Globale_Objekte.Parameter.GPS_Transformationssatz = String.Empty OrElse Globale_Objekte.Parameter.GPS_Transformationssatz = Text_kein_Transformationssatz Then
                    ' An empty name or the "none" text clears the transformation, whether or not
                    ' it changed.
                    Globale_Objekte.Transformationssatz_für_GPS = Nothing
                End If

                ' The selection combobox is shown only with an active transformation outside edit
                ' mode; the list is refreshed and the stored name is selected, ignoring case and
                ' surrounding spaces, e.g. " ETRS89 " matches "etrs89". Without a match the
                ' selection stays unchanged.
                If Not Globale_Objekte.Transformationssatz_für_GPS Is Nothing AndAlso _Bearbeiten_Modus = False Then
                    Transformationssätze_auflisten(cmbTransformationssatz)

                    For i As Integer = 0 To DirectCast(cmbTransformationssatz.Items, Object()).Length - 1
                        If DirectCast(cmbTransformationssatz.Items, Object())(i).ToString.ToLower.Trim = Globale_Objekte.Parameter.GPS_Transformationssatz.ToLower.Trim Then
                            cmbTransformationssatz.SelectedIndex = i
                            Exit For
                        End If
                    Next

                    Transformationssatz_Auswahl_anzeigen(True)
                Else
                    Transformationssatz_Auswahl_anzeigen(False)
                End If

                ' Warnings appear only if the user changed something, the transformation or height
                ' offset differs, and at least one stored calculation of type GPS_erfassen exists;
                ' Exit For shows each warning at most once.
                If _ctrlGNSS_allgemeine_Einstellungen.Dirty Then
                    If GPS_Transformationssatz_gewechselt OrElse Höhenoffset_geändert Then
                        Dim Berechnungen As List(Of Berechnung)
                        Berechnungen = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen("")

                        For i As Integer = 0 To Berechnungen.Count - 1
                            If Berechnungen(i).Typ = Berechnung.Typdefinitionen.GPS_erfassen Then
                                If GPS_Transformationssatz_gewechselt Then
                                    Messagebox_mit_Standardbuttons_anzeigen("Sie haben einen anderen Transformationssatz ausgewählt:" & System.Environment.NewLine & System.Environment.NewLine & _
                                                                            "Bitte werten Sie den Meßstapel neu aus, damit die vorhandenen GPS-Messungen entsprechend transformiert bzw. neu berechnet werden.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                                End If

                                If Höhenoffset_geändert Then
                                    Messagebox_mit_Standardbuttons_anzeigen("Sie haben ein anderes Höhenoffset eingestellt:" & System.Environment.NewLine & System.Environment.NewLine & _
                                                                            "Bitte werten Sie den Meßstapel neu aus, damit die Höhen der vorhandenen GPS-Messungen entsprechend neu berechnet werden.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                                End If
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If

            ' Disposed only after all values have been read back above.
            _ctrlGNSS_allgemeine_Einstellungen.Dispose()
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Anzeige der GNSS-Fehlergrenzen-Einstellungen!")
        End Try

        ' Closing outside the Try makes the overlay disappear even after an exception.
        If Not _OverlayForm Is Nothing Then
            _OverlayForm.Close()
            _OverlayForm.Dispose()
        End If

        _GNSS_allgemeine_Einstellungen_werden_angezeigt = False
        ' Runs after every settings visit, whether it ended with OK, cancel or an error.
        AH_Text_Höhenoffset_anpassen()

        Cursor_Default()
        Application.DoEvents()

        ' Returns focus to the button that opened the settings.
        sender.Focus()
    End Sub

    ''' <summary>
    ''' The overlay has KeyPreview set, so keys pressed in it reach these handlers and are passed to
    ''' the settings control while the flag is set.
    ''' </summary>
    Private Sub _OverlayForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _OverlayForm.KeyDown
        If _GNSS_allgemeine_Einstellungen_werden_angezeigt = True Then
            _ctrlGNSS_allgemeine_Einstellungen.KeyDown(sender, e)
        End If
    End Sub

    Private Sub _OverlayForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _OverlayForm.KeyPress
        If _GNSS_allgemeine_Einstellungen_werden_angezeigt = True Then
            _ctrlGNSS_allgemeine_Einstellungen.KeyPress(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Maps between point code and combobox index. With Kontrollpunkt offered and the extended list
    ''' there are 5 entries: 0 Neubestimmung, 1 Kontrollpunkt, 2 Abmarkungskontrolle, 3
    ''' GNSS_Kontrolle, 4 Ignorieren. With Kontrollpunkt alone there are 3 entries: 0, 1
    ''' Kontrollpunkt, 2 Ignorieren. Otherwise there are 2 entries: 0 Neubestimmung, 1 Ignorieren.
    ''' Getter and setter must match the order in which the combobox is filled.
    ''' </summary>
    Private Property Punktcode_in_Combobox() As Berechnungsschritt.mögliche_Punktcodes
        Get
            'Bestimmt anhand des aktuell in der Combobox ausgewählten Punktcodes einen Punktcode:

            If Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten = True Then
                If Punktcodes_Kontrolle_Abmarkung_und_GNSS_auflisten() = True Then
                    'Combobox nach 5 verfügbaren Punktcodes ausgerichtet:
                    Select Case cmbPunktcode.SelectedIndex
                        Case 1
                            Return Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                        Case 2
                            Return Berechnungsschritt.mögliche_Punktcodes.Abmarkungskontrolle
                        Case 3
                            Return Berechnungsschritt.mögliche_Punktcodes.GNSS_Kontrolle
                        Case 4
                            Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                        Case Else
                            ' Index 0 and -1 (nothing selected) both yield Neubestimmung.
                            Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    End Select
                Else
                    'Combobox nach 3 verfügbaren Punktcodes ausgerichtet:
                    Select Case cmbPunktcode.SelectedIndex
                        Case 1
                            Return Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                        Case 2
                            Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                        Case Else
                            Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    End Select
                End If
            Else
                'Combobox nach 2 verfügbaren Punktcodes ausgerichtet:

                Select Case Me.cmbPunktcode.SelectedIndex
                    Case 1
                        Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Case Else
                        Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                End Select
            End If

        End Get

        Set(value As Berechnungsschritt.mögliche_Punktcodes)
            'Setzt in Abhängigkeit vom übergebenen Punktcode die Combobox:

            If Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten = True Then
                If Punktcodes_Kontrolle_Abmarkung_und_GNSS_auflisten() = True Then
                    'Combobox nach 5 verfügbaren Punktcodes ausgerichtet:
                    Select Case value
                        Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                            cmbPunktcode.SelectedIndex = 4
                        Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                            cmbPunktcode.SelectedIndex = 1
                        Case Berechnungsschritt.mögliche_Punktcodes.Abmarkungskontrolle
                            cmbPunktcode.SelectedIndex = 2
                        Case Berechnungsschritt.mögliche_Punktcodes.GNSS_Kontrolle
                            cmbPunktcode.SelectedIndex = 3
                        Case Else
                            ' Any other code, including Neubestimmung, selects index 0.
                            cmbPunktcode.SelectedIndex = 0
                    End Select
                Else
                    'Combobox nach 3 verfügbaren Punktcodes ausgerichtet:
                    Select Case value
                        Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                            cmbPunktcode.SelectedIndex = 2
                        Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                            cmbPunktcode.SelectedIndex = 1
                        Case Else
                            cmbPunktcode.SelectedIndex = 0
                    End Select
                End If
            Else
                'Combobox nach 2 verfügbaren Punktcodes ausgerichtet:

                Select Case value
                    Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                        cmbPunktcode.SelectedIndex = 1
                    Case Else
                        ' In the 2-entry layout, Kontrollpunkt or Abmarkungskontrolle also select
                        ' index 0 and read back as Neubestimmung, so the round trip loses those
                        ' codes.
                        cmbPunktcode.SelectedIndex = 0
                End Select
            End If
        End Set
    End Property

#End Region


#Region "Bogenschnitt"

    Private Sub cmdTransformationssatz_Info_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdTransformationssatz_Info.Clicked
        ' Shows information for the name currently in the combobox, then returns focus to it.
        Transformationssatz_Info_anzeigen(cmbTransformationssatz.Text)
        cmbTransformationssatz.SetFocus()
    End Sub

    Private Sub cmdBogenschnitt_Click(sender As Object, e As EventArgs) Handles cmdBogenschnitt.Click
        ' Requires at least one epoch at the current point, the first arc centre; otherwise it
        ' returns before the cursor or timer are touched.
        If _GPS_Punkte(Position_aktuell).Anzahl_der_Epochen = 0 Then
            Messagebox_mit_Standardbuttons_anzeigen("Bogenschnitt: " & Environment.NewLine & Environment.NewLine & "Bitte zunächst Messung durchführen" & Environment.NewLine & "(= Bogenmittelpunkt 1)!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Return
        End If

        Cursor_Waitcursor()
        ' Stores the displayed point into the list before the dialog works on it.
        Angezeigten_GPS_Punkt_in_Liste_aktualisieren(False, False, True, True)

        Dim Stopwatch As Stopwatch

        Try
            Stopwatch = New Stopwatch
            Stopwatch.Start()

            ' Waits up to 5 s for the timer to be enabled, then disables it so GPS data cannot
            ' change the point during the dialog; after 5 s it continues anyway.
            Do While tmr_GPS_Daten.Enabled = False
                Thread.Sleep(20)
                Application.DoEvents()

                If Stopwatch.ElapsedMilliseconds > 5000 Then
                    Exit Do
                End If
            Loop
            Stopwatch.Stop()
            tmr_GPS_Daten.Enabled = False

            Cursor_Default()
            Dim PunktNeu As GPS_Punkt = Nothing
            ' The dialog returns its result through ByRef PunktNeu; Nothing leaves the current
            ' point unchanged.
            GPS.GPS_Bogenschnitt_Dialog(Me, _GPS_Punkte(Position_aktuell), PunktNeu)
            If Not PunktNeu Is Nothing Then
                _GPS_Punkte(Position_aktuell) = PunktNeu
                Aktuellen_GPS_Punkt_anzeigen(False)
                ' The button is hidden only after the point was replaced.
                cmdBogenschnitt.Visible = False
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei GPS / indirekte Messung!")
        End Try

        Cursor_Default()
        ' The timer is re-enabled on every path: success, no result or exception.
        tmr_GPS_Daten.Enabled = True
        cmdHinzu.Focus()
    End Sub

#End Region

End Class
