' Drives the connections tab of the GPS measurement form and tracks edits in the SY and remark
' text fields of three input pages. The two connect handlers follow the same path. They check
' GPS_Antenne, toggle the antenna or the correction-data link, and clear the buffered _GPS_Daten.
' Then they refresh the battery indicator and status headers through Antenne_prüfe_Batterieanzeige
' and Aktualisiere_GPS_Verbindungsstatus, and move focus to the next step. The text-field handlers
' share one order of events: GotFocus clears a per-field flag, Changed sets it, and LostFocus
' calls Beziehung_SY_Bemerkung only when the flag is set.
Imports MideVo_Controls
Imports NorbeTia.GPS
Imports NorbeTia.Basis

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form


#Region " Eigenschaften "


#End Region

#Region "GPS: Verbindungen-Tab"

    ''' <summary>
    ''' Toggles the antenna: a connected antenna is disconnected and the sky plot's GSV data reset,
    ''' otherwise a connection is attempted. GPS_Position_aktuell and _VRS_für_Prüfung are cleared
    ''' before any check, so they are empty even when the handler leaves early.
    ''' </summary>
    Private Sub cmdGPS_Antenne_verbinden_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdGPS_Antenne_verbinden.Clicked
        Dim Ex As Exception

        GPS_Position_aktuell = Nothing

        _VRS_für_Prüfung = Nothing

        Try
            Antenne_prüfe_Batterieanzeige()

            ' Without an antenna object, focus returns to the connect button and the handler
            ' exits. This Exit Sub lies inside the Try, so Cursor_Default at the end is skipped on
            ' this path.
            If GPS_Antenne Is Nothing Then
                Messagebox_mit_Standardbuttons_anzeigen("Verbindung nicht möglich: kein Antennentyp ausgewählt!" & Environment.NewLine & Environment.NewLine & _
                                                        "Bitte prüfen Sie die Verbindungsparameter in den Projekteinstellungen.", _
                                                        MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))

                Me.DetailView1.SelectedItem = cmdGPS_Antenne_verbinden
                Me.DetailView1.Focus()
                Me.cmdGPS_Antenne_verbinden.SetFocus()
                Exit Sub
            End If

            ' When Tachymeterverbindung_offen_halten reports True,
            ' Tachymeterverbindung_ggf_schließen(False) runs before the antenna is touched.
            If Tachymeterverbindung_offen_halten() Then
                Tachymeterverbindung_ggf_schließen(False)
            End If

            GPS_Antenne.ParentForm = Me

            ' The form stays disabled during the blocking connect or disconnect call. It is
            ' re-enabled further down, or in the Catch block if the call throws.
            Me.Enabled = False

            If GPS_Antenne.Antenne_verbunden Then
                GPS_Antenne.Antenne_trennen(False)

                Me.CtrlGpsSkyPlot1.GSV_zurücksetzen()
            Else
                ' The last-transfer timestamp is set before the attempt and set again on success,
                ' so it reflects the connection time either way.
                _GPS_Daten_Übertragung_zuletzt = Now
                If GPS_Antenne.Antenne_verbinden(False) = False Then
                    Messagebox_mit_Standardbuttons_anzeigen("Antennenverbindung konnte nicht erfolgreich hergestellt werden!" & Environment.NewLine & Environment.NewLine & _
                                                            "Bitte prüfen Sie die Einstellungen und führen ggf. einen Neustart der Geräte durch.", _
                                                            MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Else
                    _GPS_Daten_Übertragung_zuletzt = Now
                End If
            End If

            ' Toggling Enabled off and on and then activating leaves the form enabled and in front
            ' after the connection call.
            Me.Enabled = False
            Me.Enabled = True
            Me.Activate()

            ' Data buffered under the previous connection state is dropped. TrimExcess also
            ' releases the list's spare capacity.
            _GPS_Daten.Clear()
            _GPS_Daten.TrimExcess()

            Antenne_prüfe_Batterieanzeige()

            Me.Enabled = True
            Me.BringToFront()
            Me.Activate()
            Aktualisiere_GPS_Verbindungsstatus()

            ' Focus follows the next setup step. If the antenna is connected and its corrections
            ' are linked, focus goes to the page switch. If corrections are supported but not
            ' linked, focus goes to the correction button. If corrections are unsupported, the
            ' page switch is triggered directly. If the antenna is not connected, focus goes back
            ' to the connect button.
            If GPS_Antenne.Antenne_verbunden = True Then
                If GPS_Antenne.Echtzeitkorrekturen_unterstützt = True Then
                    If GPS_Antenne.Echtzeitkorrekturen_verbunden = True Then
                        Me.DetailView1.SelectedItem = Me.cmdSeiteWechseln
                        Me.DetailView1.Focus()
                        Me.cmdSeiteWechseln.SetFocus()

                    Else
                        Me.DetailView1.SelectedItem = Me.cmdGPS_Korrekturdaten_verbinden
                        Me.DetailView1.Focus()
                        Me.cmdGPS_Korrekturdaten_verbinden.SetFocus()

                    End If
                Else
                    ' Called with Nothing arguments; cmdSeiteWechseln_Clicked reads neither of
                    ' them.
                    cmdSeiteWechseln_Clicked(Nothing, Nothing)
                End If
            Else
                Me.DetailView1.SelectedItem = Me.cmdGPS_Antenne_verbinden
                Me.DetailView1.Focus()
                Me.cmdGPS_Antenne_verbinden.SetFocus()
            End If

        Catch Ex
            ' The exception may arrive after the form was disabled, so it is re-enabled before the
            ' error dialog opens.
            Me.Enabled = True
            Fehlerdialog(Ex, "Fehler beim Verbindungsaufbau!")
        End Try
        ' Runs after both the normal path and the Catch path, but not after the early Exit Sub.
        Cursor_Default()
    End Sub

    ''' <summary>
    ''' Shows the antenna battery state on the first page only. The indicator is hidden first and
    ''' stays hidden when another page is current, no antenna exists, or the antenna does not
    ''' support battery queries. A status of zero or less shows an empty indicator with 0 values.
    ''' Otherwise each fraction is scaled to a whole percent; for example, AkkuStatus1 = 0.734 gives
    ''' 73.4, rounded to 73.
    ''' </summary>
    Private Sub Antenne_prüfe_Batterieanzeige()
        Me.Antenne_Batteriestatus.Visible = False
        Try
            If Me.DetailView1.Pages(0).IsCurrent = False Then
                Exit Sub
            End If

            If GPS_Antenne Is Nothing Then
                Exit Sub
            End If

            If GPS_Antenne.Unterstützt_Akkuabfrage = False Then
                Exit Sub
            End If

            ' Not (x > 0) treats zero and negative status values alike: the indicator is shown
            ' with both levels at 0 and no time text.
            If Not (GPS_Antenne.AkkuStatus > 0) Then
                Me.Antenne_Batteriestatus.Visible = True
                Me.Antenne_Batteriestatus.Initialisieren(Color.White,
                                                         0, 0, GPS_Antenne.Akkuabfrage_2_Akkus_vorhanden,
                                                         "", "", False, False)
                Exit Sub
            End If

            Dim Restkapazität1 As Double = GPS_Antenne.AkkuStatus1
            Dim Restkapazität2 As Double = GPS_Antenne.AkkuStatus2

            Dim AkkuCheckUhrzeit As Date = GPS_Antenne.Akkuabfrage_Prüfuhrzeit

            Dim AkkuCheckUhrzeit_anzeige As String = ""
            Try
                ' A Date compared with Nothing means its default value, so an unset check time
                ' adds no suffix. A set time such as 14:05 gives " um 14:05 Uhr".
                If AkkuCheckUhrzeit <> Nothing Then
                    AkkuCheckUhrzeit_anzeige = " um " & AkkuCheckUhrzeit.ToString("HH:mm") & " Uhr"
                End If
            Catch ex As Exception
                If Debugger.IsAttached Then
                    Debugger.Break()
                End If

                Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung der Antennen-Restakkulaufzeit!", False)
            End Try

            Me.Antenne_Batteriestatus.Initialisieren(Color.White,
                                                     Global.NorbeTia.Basis.Funktionen.Runden(Restkapazität1 * 100, 0), Global.NorbeTia.Basis.Funktionen.Runden(Restkapazität2 * 100, 0), GPS_Antenne.Akkuabfrage_2_Akkus_vorhanden,
                                                     "", AkkuCheckUhrzeit_anzeige, GPS_Antenne.AkkuAktiv1, GPS_Antenne.AkkuAktiv2)
            Me.Antenne_Batteriestatus.Visible = True
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Prüfung der Antennen-Restakkulaufzeit!")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the real-time correction link. It refuses to proceed without an antenna object, and
    ''' when neither the antenna nor the corrections are connected. Internet and RTK profiles are
    ''' required unless the antenna manages those settings itself. Because the connection check uses
    ''' AndAlso, corrections still linked after the antenna dropped can still be disconnected here.
    ''' </summary>
    Private Sub cmdGPS_Korrekturdaten_verbinden_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdGPS_Korrekturdaten_verbinden.Clicked
        Try
            _VRS_für_Prüfung = Nothing

            Antenne_prüfe_Batterieanzeige()

            If GPS_Antenne Is Nothing Then
                Messagebox_mit_Standardbuttons_anzeigen("Verbindung nicht möglich: kein Antennentyp ausgewählt!" & Environment.NewLine & Environment.NewLine & _
                                                        "Bitte prüfen Sie die Verbindungsparameter in den Projekteinstellungen.", _
                                                        MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))

                Me.DetailView1.SelectedItem = Me.cmdGPS_Korrekturdaten_verbinden
                Me.DetailView1.Focus()
                Me.cmdGPS_Korrekturdaten_verbinden.SetFocus()
                Exit Sub
            End If

            ' Rejects the request only when both links are down; one live link is enough to
            ' continue.
            If (GPS_Antenne.Antenne_verbunden = False) AndAlso (GPS_Antenne.Echtzeitkorrekturen_verbunden = False) Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte stellen Sie zunächst eine Verbindung zur Antenne her.", _
                                                        MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))

                Me.DetailView1.SelectedItem = Me.cmdGPS_Korrekturdaten_verbinden
                Me.DetailView1.Focus()
                Me.cmdGPS_Korrekturdaten_verbinden.SetFocus()
                Exit Sub
            End If

            If Not GPS_Antenne.KANN_INET_und_RTK_Einstellungen_selbst_verwalten Then
                If GPS_Internetprofil Is Nothing OrElse GPS_RTK_Profil Is Nothing Then
                    Messagebox_mit_Standardbuttons_anzeigen("Bitte legen Sie zunächst ein Internetzugangs- sowie RTK-Profil in den Projekteinstellungen fest!", _
                                                            MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))

                    Me.DetailView1.SelectedItem = Me.cmdGPS_Korrekturdaten_verbinden
                    Me.DetailView1.Focus()
                    Me.cmdGPS_Korrekturdaten_verbinden.SetFocus()
                    Exit Sub
                End If
            End If


#If BlackBerry = False Then
            ' Processes pending window messages, such as closing the message box or repainting,
            ' before the possibly long correction call starts.
            Application.DoEvents()
#End If
            GPS_Antenne.ParentForm = Me

#If BlackBerry = False Then

            ' With BlackBerry defined as True, this If, the Else and the End If are compiled out.
            ' That build therefore always disconnects and then reconnects the corrections instead
            ' of toggling.
            If GPS_Antenne.Echtzeitkorrekturen_verbunden Then
#End If
                GPS_Antenne.Echtzeitkorrekturen_trennen()

#If BlackBerry = False Then
            Else
#End If
                GPS_Antenne.Echtzeitkorrekturen_verbinden()

#If BlackBerry = False Then

            End If
#End If

            ' As in the antenna handler, buffered GPS data from before the change is discarded.
            _GPS_Daten.Clear()
            _GPS_Daten.TrimExcess()

            Antenne_prüfe_Batterieanzeige()

            ' Re-enables the form even though this handler never disables it, so a state left by
            ' an earlier call is undone.
            Me.Enabled = True
            Me.BringToFront()
            Me.Activate()
            Aktualisiere_GPS_Verbindungsstatus()

            ' Focus moves on to the page switch only when both the antenna and the corrections are
            ' connected. Otherwise it stays on the correction button so the user can retry.
            If (GPS_Antenne.Echtzeitkorrekturen_verbunden = True) AndAlso ( _
                   (GPS_Antenne.Antenne_verbunden = True)) Then
                Me.DetailView1.SelectedItem = Me.cmdSeiteWechseln
                Me.DetailView1.Focus()
                Me.cmdSeiteWechseln.SetFocus()
            Else
                Me.DetailView1.SelectedItem = Me.cmdGPS_Korrekturdaten_verbinden
                Me.DetailView1.Focus()
                Me.cmdGPS_Korrekturdaten_verbinden.SetFocus()
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Verbindungsaufbau!")
        End Try
        Cursor_Default()
    End Sub

    ''' <summary>
    ''' Refreshes the two status headers and the two button captions from the antenna state, or
    ''' resets them to disconnected defaults when no antenna exists. The antenna button text comes
    ''' from the antenna object, while the correction button text is fixed here.
    ''' </summary>
    Private Sub Aktualisiere_GPS_Verbindungsstatus()
        If GPS_Antenne IsNot Nothing Then
            Me.HeaderGPS_Antenne_Status.Text = If(GPS_Antenne.Antenne_verbunden, "verbunden", "getrennt")
            Me.HeaderGPS_Korrekturdaten_Status.Text = If(GPS_Antenne.Echtzeitkorrekturen_verbunden, "verbunden", "getrennt")
            Me.cmdGPS_Antenne_verbinden.Text = If(GPS_Antenne.Antenne_verbunden, GPS_Antenne.Buttonbezeichnung_Antenne_trennen, GPS_Antenne.Buttonbezeichnung_Antenne_verbinden)
            Me.cmdGPS_Korrekturdaten_verbinden.Text = If(GPS_Antenne.Echtzeitkorrekturen_verbunden, "Korrekturdaten trennen", "Korrekturdaten verbinden")

            ' The correction button is enabled only when the antenna is connected and supports
            ' corrections, matching the checks in cmdGPS_Korrekturdaten_verbinden_Clicked.
            Me.cmdGPS_Korrekturdaten_verbinden.Enabled = If(GPS_Antenne.Antenne_verbunden AndAlso GPS_Antenne.Echtzeitkorrekturen_unterstützt, True, False)

            If GPS_Antenne.Antenne_verbunden = True Then

                ' A signal line is added only for strengths from 0 to 1, so values outside that
                ' range add nothing. For example, 0.57 with operator "abc" and mode "4G" gives
                ' "ABC", a new line, then "SQ: 57% / 4G".
                If (GPS_Antenne.Signalstärke >= 0) AndAlso (GPS_Antenne.Signalstärke <= 1) Then
                    Dim Netzmodus As String = String.Empty
                    If GPS_Antenne.Verbindungsart_2G_3G_4G IsNot Nothing Then
                        Netzmodus = " / " & GPS_Antenne.Verbindungsart_2G_3G_4G
                    End If

                    If GPS_Antenne.Netzbetreiber IsNot Nothing Then
                        ' With a known operator, the header's "verbunden"/"getrennt" text is
                        ' replaced. Without one, the signal line is appended below it instead (the
                        ' Else branch).
                        Me.HeaderGPS_Korrekturdaten_Status.Text = Global.NorbeTia.Basis.Funktionen.String_entferne_nicht_druckbare_Zeichen(GPS_Antenne.Netzbetreiber).ToUpper & Environment.NewLine & "SQ: " & CInt(GPS_Antenne.Signalstärke * 100) & "%" & Netzmodus
                    Else
                        Me.HeaderGPS_Korrekturdaten_Status.Text &= Environment.NewLine & "SQ: " & CInt(GPS_Antenne.Signalstärke * 100) & "%" & Netzmodus
                    End If
                End If
            End If
        Else
            Me.HeaderGPS_Antenne_Status.Text = "getrennt"
            Me.HeaderGPS_Korrekturdaten_Status.Text = "getrennt"
            Me.cmdGPS_Antenne_verbinden.Text = "Antenne verbinden"
            Me.cmdGPS_Korrekturdaten_verbinden.Text = "Korrekturdaten verbinden"
            Me.cmdGPS_Korrekturdaten_verbinden.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Switches to the second page and puts the cursor in the point-number field. The connect
    ''' handler calls this directly when the antenna has no correction support.
    ''' </summary>
    Private Sub cmdSeiteWechseln_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdSeiteWechseln.Clicked
        Me.DetailView1.CurrentPageIndex = 1
        Me.DetailView1.SelectedItem = Me.txtPNR_N
        Me.txtPNR_N.SetFocus()
    End Sub

#End Region

#Region " Merker, ob die Inhalte der TextBoxes geändert wurden (sonst werden jedes Mal die Daten frisch aus der Datenbank geladen) "





#End Region

#Region " Freie Messung "

    ''' <summary>
    ''' Marks an edit of SY made while the field has focus; the LostFocus handler below checks this
    ''' flag.
    ''' </summary>
    Private Sub txtSY_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtSY.Changed
        _SY_Changed = True
    End Sub

    ''' <summary>
    ''' Resetting on focus means only edits made during the current visit count, not earlier ones.
    ''' </summary>
    Private Sub txtSY_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtSY.GotFocus
        _SY_Changed = False
    End Sub

    Private Sub txtSY_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtSY.LostFocus
        If _SY_Changed Then
            ' The flag pair True, False marks SY as the edited side of the SY/remark pair.
            Beziehung_SY_Bemerkung(Me.txtSY, Me.txtBemerkungZielpunkt, True, False, Nothing, _GPS_Punkte, Position_aktuell, Nothing)
        End If
        ' Cleared after use so the next focus loss without edits does not trigger the call again.
        _SY_Changed = False
    End Sub

    Private Sub txtBemerkungZielpunkt_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtBemerkungZielpunkt.Changed
        _BEM_Changed = True
    End Sub

    Private Sub txtBemerkungZielpunkt_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtBemerkungZielpunkt.GotFocus
        _BEM_Changed = False
    End Sub

    ''' <summary>
    ''' Same pattern for the remark field; the flag pair False, True marks the remark as the edited
    ''' side.
    ''' </summary>
    Private Sub txtBemerkungZielpunkt_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtBemerkungZielpunkt.LostFocus
        If _BEM_Changed Then
            Beziehung_SY_Bemerkung(Me.txtSY, Me.txtBemerkungZielpunkt, False, True, Nothing, _GPS_Punkte, Position_aktuell, Nothing)
        End If
        _BEM_Changed = False
    End Sub

#End Region

#Region " Absteckung "

    ''' <summary>
    ''' Same flag pattern for the Absteckung fields. The fields keep their own flags, so edits on
    ''' one page never trigger the handlers of another page that share _GPS_Punkte.
    ''' </summary>
    Private Sub txtAbsteckung_SY_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_SY.Changed
        _Absteckung_SY_Changed = True
    End Sub

    Private Sub txtAbsteckung_SY_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_SY.GotFocus
        _Absteckung_SY_Changed = False
    End Sub

    Private Sub txtAbsteckung_SY_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_SY.LostFocus
        If _Absteckung_SY_Changed Then
            ' The Absteckung SY and remark fields are passed as the pair, with the SY field marked
            ' as the edited side.
            Beziehung_SY_Bemerkung(Me.txtAbsteckung_SY, Me.txtAbsteckung_Bemerkung, True, False, Nothing, _GPS_Punkte, Position_aktuell, Nothing)
        End If
        _Absteckung_SY_Changed = False
    End Sub

    Private Sub txtAbsteckung_Bemerkung_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_Bemerkung.Changed
        _Absteckung_BEM_Changed = True
    End Sub

    Private Sub txtAbsteckung_Bemerkung_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_Bemerkung.GotFocus
        _Absteckung_BEM_Changed = False
    End Sub

    Private Sub txtAbsteckung_Bemerkung_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_Bemerkung.LostFocus
        If _Absteckung_BEM_Changed Then
            ' Same call with the remark field marked as the edited side.
            Beziehung_SY_Bemerkung(Me.txtAbsteckung_SY, Me.txtAbsteckung_Bemerkung, False, True, Nothing, _GPS_Punkte, Position_aktuell, Nothing)
        End If
        _Absteckung_BEM_Changed = False
    End Sub

#End Region

#Region " Achsabsteckung "

    ''' <summary>
    ''' Same flag pattern again for the Achsabsteckung fields, with separate flags from the other
    ''' two pages.
    ''' </summary>
    Private Sub txtAchsabsteckung_SY_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAchsabsteckung_SY.Changed
        _Achsabsteckung_SY_Changed = True
    End Sub

    Private Sub txtAchsabsteckung_SY_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAchsabsteckung_SY.GotFocus
        _Achsabsteckung_SY_Changed = False
    End Sub

    Private Sub txtAchsabsteckung_SY_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAchsabsteckung_SY.LostFocus
        If _Achsabsteckung_SY_Changed Then
            ' The Achsabsteckung SY and remark fields are passed as the pair, with the SY field
            ' marked as the edited side.
            Beziehung_SY_Bemerkung(Me.txtAchsabsteckung_SY, Me.txtAchsabsteckung_Bemerkung, True, False, Nothing, _GPS_Punkte, Position_aktuell, Nothing)
        End If
        _Achsabsteckung_SY_Changed = False
    End Sub

    Private Sub txtAchsabsteckung_Bemerkung_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAchsabsteckung_Bemerkung.Changed
        _Achsabsteckung_BEM_Changed = True
    End Sub

    Private Sub txtAchsabsteckung_Bemerkung_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAchsabsteckung_Bemerkung.GotFocus
        _Achsabsteckung_BEM_Changed = False
    End Sub

    Private Sub txtAchsabsteckung_Bemerkung_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAchsabsteckung_Bemerkung.LostFocus
        If _Achsabsteckung_BEM_Changed Then
            ' The remark side of the Achsabsteckung pair. The flag is reset below whether or not
            ' the call ran.
            Beziehung_SY_Bemerkung(Me.txtAchsabsteckung_SY, Me.txtAchsabsteckung_Bemerkung, False, True, Nothing, _GPS_Punkte, Position_aktuell, Nothing)
        End If
        _Achsabsteckung_BEM_Changed = False
    End Sub

#End Region

End Class
