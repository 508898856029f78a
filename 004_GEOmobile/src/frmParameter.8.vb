' Manages the GNSS page of the parameter form. It decides whether the global GPS antenna driver
' must be torn down and rebuilt when the selected antenna type or interface differs from the
' running one, and it creates the new antenna object and writes settings into ParameterGPS. It
' also shows, hides and enables DetailView items according to the selected antenna's capabilities.
' The general GNSS settings control is hosted in an overlay form, with a polling loop and key
' forwarding driven by shared "…angezeigt" flags. The interface configure button can run a
' Bluetooth device dialog and an optional basic antenna configuration.
Imports NorbeTia.SharedBasic
Imports NorbeTia.Formeln
Imports NorbeTia.GPS
Imports Resco.Controls.DetailView
Imports MideVo_Controls
Imports System.Threading
Imports MideVo_Controls.NorbeTia_DetailView_Items

Partial Public Class frmParameter
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Declared WithEvents so that the KeyDown and KeyPress handlers below receive its keys; a new
    ''' instance is created each time the general settings are opened, and it is closed and disposed
    ''' afterwards.
    ''' </summary>
    Private WithEvents _OverlayForm As MideVo_Controls.NorbeTia_OverlayForm

    '   Initialisierungsroutine
    Private Sub GPS_Antenne_initialisieren()
        ' Compares the running global antenna with the current combo selections and rebuilds the
        ' driver only if something differs. DoEvents lets the wait cursor paint before the work
        ' starts.
        Cursor_Waitcursor()
        System.Windows.Forms.Application.DoEvents()

        ' Set when there is no global antenna yet or the selected antenna type differs from the
        ' running one.
        Dim Treiber_neu_initialisieren As Boolean
        ' Set when the connection type, COM port or Bluetooth address no longer matches the
        ' selection.
        Dim Verbindungsart_neu_initialisieren As Boolean

        If Not Globale_Objekte.GPS_Antenne Is Nothing Then
            Dim Antennentyp As GPS_Antenne_Basis
            ' Only the type of the returned object is used for the comparison; if the lookup
            ' yields Nothing, no type change is flagged.
            Antennentyp = GPS_Antenne_Basis.GNSS_Antenne_zu_Antennentyp(cmbGNSS_Antenne.SelectedItem.ToString, True)

            If Not Antennentyp Is Nothing Then
                If Globale_Objekte.GPS_Antenne.Antennentyp <> Antennentyp.Antennentyp Then
                    Treiber_neu_initialisieren = True
                End If
            End If

            ' An empty interface selection counts as Bluetooth. Re-init is needed if the running
            ' antenna uses another connection type, or if the Bluetooth address in ParameterGPS
            ' differs from the stored parameter address.
            If cmbGNSS_Schnittstelle.SelectedItem Is Nothing OrElse cmbGNSS_Schnittstelle.SelectedItem.ToString = Text_Bluetooth Then    'wird nur über Bluetooth verbunden
                If Globale_Objekte.GPS_Antenne.Verbindungsart = GPS_Antenne_Basis.mögliche_Verbindungsarten.Bluetooth Then
                    If ParameterGPS.Verbindung.Bluetooth_DeviceAddress <> Globale_Objekte.Parameter.Bluetooth_DeviceAddress_GPS Then
                        Verbindungsart_neu_initialisieren = True
                    End If
                Else
                    Verbindungsart_neu_initialisieren = True
                End If
            ElseIf Globale_Objekte.GPS_Antenne.Verbindungsart = GPS_Antenne_Basis.mögliche_Verbindungsarten.Com Then
                ' For a COM selection, the running antenna must already use COM on the same port
                ' string; any other current connection type forces re-init.
                If Not Globale_Objekte.GPS_Antenne.COMPort = cmbGNSS_Schnittstelle.SelectedItem Then
                    Verbindungsart_neu_initialisieren = True
                End If
            Else
                Verbindungsart_neu_initialisieren = True
            End If
        Else
            ' No running antenna means a driver must always be created.
            Treiber_neu_initialisieren = True
        End If

        If Treiber_neu_initialisieren OrElse Verbindungsart_neu_initialisieren Then

            ' Teardown runs in a fixed order: real-time corrections, then the antenna connection,
            ' then the driver, and finally the global reference is cleared. An error is reported
            ' but does not stop creation of the new antenna.
            Try
                If Not Globale_Objekte.GPS_Antenne Is Nothing Then
                    If Globale_Objekte.GPS_Antenne.Echtzeitkorrekturen_verbunden Then Globale_Objekte.GPS_Antenne.Echtzeitkorrekturen_trennen()
                    If Globale_Objekte.GPS_Antenne.Antenne_verbunden Then Globale_Objekte.GPS_Antenne.Antenne_trennen(False)
                    If Globale_Objekte.GPS_Antenne.Treiber_initialisiert Then Globale_Objekte.GPS_Antenne.Treiber_Deinitialisieren()
                    Globale_Objekte.GPS_Antenne = Nothing
                End If
            Catch ex As Exception
                Fehlerdialog(ex, "Fehler beim Schließen des aktiven GPS-Antennentreibers!")
            End Try

            ' CStr of an empty selection yields Nothing, which GPS_Antenne_aktivieren treats as
            ' Bluetooth. Its result, possibly Nothing, replaces the global antenna.
            Globale_Objekte.GPS_Antenne = GPS_Antenne_aktivieren(cmbGNSS_Antenne.SelectedItem.ToString, CStr(cmbGNSS_Schnittstelle.SelectedItem))

        End If

        ' Written on every call, even when nothing was rebuilt, so that a changed elevation angle
        ' still reaches ParameterGPS.
        ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.GPS_Elevationswinkel) = Globale_Objekte.Parameter.GPS_Elevationswinkel

        Cursor_Default()

    End Sub

    ''' <summary>
    ''' Looks up the antenna object for a type text and, when the global antenna already has the
    ''' same type, returns that instance instead, so an initialised driver is reused. The ByRef flag
    ''' is passed straight through to the base lookup.
    ''' </summary>
    Private Shared Function GPS_Antenne_zu_Antennentyp(ByVal Antennentyp As String, Optional ByRef Verbindungsart_initialisieren As Boolean = False) As GPS_Antenne_Basis
        Dim Antenne As GPS_Antenne_Basis

        Antenne = GPS_Antenne_Basis.GNSS_Antenne_zu_Antennentyp(Antennentyp, Verbindungsart_initialisieren)

        'kann bereits ein Initialisierter Antennentreiber verwendet werden ?
        If Not Antenne Is Nothing AndAlso Not Globale_Objekte.GPS_Antenne Is Nothing AndAlso Globale_Objekte.GPS_Antenne.Antennentyp = Antenne.Antennentyp Then
            Antenne = Globale_Objekte.GPS_Antenne
        End If

        Return Antenne

    End Function

    ''' <summary>
    ''' Builds or reuses the antenna for the given type and writes the special settings and
    ''' connection data. The flag starts True, and these settings are applied only if it is still
    ''' True after the lookup and an antenna was found. Example: Schnittstelle "COM3" gives
    ''' connection type Com and COMPort "COM3", while Nothing or the Bluetooth text gives Bluetooth.
    ''' </summary>
    Public Function GPS_Antenne_aktivieren(ByVal Antennentyp As String, ByVal Schnittstelle As String) As GPS_Antenne_Basis

        Dim Antenne As GPS_Antenne_Basis = Nothing

        Try

            Dim Verbindungsart_initialisieren As Boolean = True
            Antenne = GPS_Antenne_zu_Antennentyp(Antennentyp, Verbindungsart_initialisieren)

            If Verbindungsart_initialisieren AndAlso Not Antenne Is Nothing Then

                ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.GPS_Elevationswinkel) = Globale_Objekte.Parameter.GPS_Elevationswinkel
                ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.RefNetworkType) = INI_Wert_lesen(INIWert.GPS_RefNetworkType)
                ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.Alrinor_StaticMode) = INI_Wert_lesen(INIWert.Alrinor_StaticMode)
                ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.SOKKIA_GRIL_Referenzantenne) = INI_Wert_lesen(INIWert.SOKKIA_GRIL_Referenzantenne)
                ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.TPSDK_ControllerInternet) = INI_Wert_lesen(INIWert.TPSDK_ControllerInternet)
                ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.TRIMBLE_Funk_COM_Port) = INI_Wert_lesen(INIWert.TPSDK_Funk_COM_Port)

                ParameterGPS.Verbindung.Bluetooth_DeviceAddress = CStr(Globale_Objekte.Parameter.Bluetooth_DeviceAddress_GPS)
                ParameterGPS.Verbindung.Bluetooth_DeviceName = Globale_Objekte.Parameter.Bluetooth_DeviceName_GPS
                ' Com is set as the default and is overwritten below for Bluetooth.
                ParameterGPS.Verbindung.Verbindungsart = ParameterGPS.Verbindung.eVerbindungsart.Com
                If Schnittstelle Is Nothing OrElse Schnittstelle = Text_Bluetooth Then
                    ParameterGPS.Verbindung.Verbindungsart = ParameterGPS.Verbindung.eVerbindungsart.Bluetooth
                    Antenne.Verbindungsart = GPS_Antenne_Basis.mögliche_Verbindungsarten.Bluetooth
                Else
                    Antenne.Verbindungsart = GPS_Antenne_Basis.mögliche_Verbindungsarten.Com
                    Antenne.COMPort = Schnittstelle
                End If
            End If

            ' Written regardless of the flag, even when no antenna was found. After an exception
            ' the function still returns whatever Antenne held at that point.
            ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.internes_GPS_COM_Port) = INI_Wert_lesen(INIWert.internes_GPS_COM_Port)
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Initialisieren des GPS-Antennentreibers!")
        End Try

        Return Antenne

    End Function

    ''' <summary>
    ''' While the user has this combo selected and the form is visible, a change only sets a flag,
    ''' and the page is rebuilt once on LostFocus. Changes made at any other time rebuild the page
    ''' immediately.
    ''' </summary>
    Private Sub cmbGNSS_Antenne_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbGNSS_Antenne.Changed
        If DetailView1.SelectedItem Is cmbGNSS_Antenne AndAlso Me.Visible Then
            _cmbGNSS_Antenne_Changed = True
        Else
            GNSS_Seite_anhand_Antenne_aufbauen()
        End If
    End Sub

    ''' <summary>
    ''' Resets the flag so that only changes made during this focus period trigger a rebuild.
    ''' </summary>
    Private Sub cmbGNSS_Antenne_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbGNSS_Antenne.GotFocus
        _cmbGNSS_Antenne_Changed = False
    End Sub

    Private Sub cmbGNSS_Antenne_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbGNSS_Antenne.LostFocus
        ' Rebuilds only if the selection changed while focused, then clears the flag for the next
        ' focus period.
        If _cmbGNSS_Antenne_Changed Then GNSS_Seite_anhand_Antenne_aufbauen()
        _cmbGNSS_Antenne_Changed = False
    End Sub

    ''' <summary>
    ''' Derives three capability flags from the selected antenna; all three are False when the
    ''' lookup returns Nothing. It then sets item visibility, the placeholder height and the enabled
    ''' state of the interface, internet and RTK controls.
    ''' </summary>
    Private Sub GNSS_Seite_anhand_Antenne_aufbauen()
        Dim Antennentyp As String = cmbGNSS_Antenne.SelectedItem.ToString
        Dim Höhenoffset As Integer
        Dim Ist_Antenne_konfigurier_und_mit_Schnittstelle_verbindbar As Boolean
        Dim Ist_Antenne_konfigurier_und_mit_Ntrip_Internet_verbindbar As Boolean
        Dim Kann_eigene_Verbindungseinstellungen_ändern As Boolean
        Dim App_sperren As Boolean
        Dim Antenne As GPS_Antenne_Basis
        Dim i As Integer

        Antenne = GPS_Antenne_Basis.GNSS_Antenne_zu_Antennentyp(Antennentyp, False)
        Ist_Antenne_konfigurier_und_mit_Schnittstelle_verbindbar = Not Antenne Is Nothing AndAlso Antenne.Schnittstelle_konfigurierbar
        Ist_Antenne_konfigurier_und_mit_Ntrip_Internet_verbindbar = Not Antenne Is Nothing AndAlso Antenne.NTRIP_Verbindung_konfigurierbar
        Kann_eigene_Verbindungseinstellungen_ändern = Not Antenne Is Nothing AndAlso Antenne.hat_eigenen_Verbindungseinstellungen_Dialog

        ' Internet access controls start locked, which remains the case when no antenna type is
        ' found.
        App_sperren = True

        If Not Antenne Is Nothing Then
            Select Case Antenne.Antennentyp
                'Mit diesen Antennentypen kann mit eigener Internet-Oberfläche verbunden werden
                Case GPS_Antenne_Basis.mögliche_Antennentypen.Selvatro_HiPer_II, GPS_Antenne_Basis.mögliche_Antennentypen.Selvatro_Hyper_V_TPSDialog 'RTK-Rover über eigenen Controller mit TPS-Dialog
                    ' For these two types the internet controls are locked exactly when the INI
                    ' value equals "1", independent of NTRIP capability.
                    App_sperren = INI_Wert_lesen(INIWert.TPSDK_ControllerInternet) = "1"
                Case Else
                    App_sperren = Not Ist_Antenne_konfigurier_und_mit_Ntrip_Internet_verbindbar
            End Select
        End If

        'Werte aufbauen
        For i = cmbGNSS_Schnittstelle.Index To cmdGNSS_Schnittstelle_Konfigurieren.Index
            ' Items from the interface combo up to the configure button, except the placeholder,
            ' are shown only for antennas with a configurable interface. Hidden items that start a
            ' new line add their height to Höhenoffset so that the placeholder can take over their
            ' space.
            If Not DetailView1.Items(i) Is ItemGNSS_Platzhalter Then
                With DetailView1.Items(i)
                    .Visible = Ist_Antenne_konfigurier_und_mit_Schnittstelle_verbindbar
                    If Not .Visible AndAlso .NewLine Then Höhenoffset += .Height
                End With
            End If
        Next i

        ' Same accumulation for the NTRIP/internet block. Example: two hidden interface rows of 30
        ' and three hidden NTRIP rows of 30 give an offset of 150.
        For i = ItemGNSS_Trenner_1.Index To Item25.Index
            With DetailView1.Items(i)
                .Visible = Ist_Antenne_konfigurier_und_mit_Ntrip_Internet_verbindbar
                If Not .Visible AndAlso .NewLine Then Höhenoffset += .Height
            End With
        Next i

        If Kann_eigene_Verbindungseinstellungen_ändern Then
            cmdGNSS_Verbindung.Visible = True
            ' Continuing the example, a visible button of height 25 reduces the offset to 125.
            Höhenoffset -= cmdGNSS_Verbindung.Height 'Da der Platzhalter auch oberhalb endet
        Else
            cmdGNSS_Verbindung.Visible = False
        End If

        ' The placeholder absorbs the height of the hidden rows, so the items below keep their
        ' position.
        ItemGNSS_Platzhalter.Height = Höhenoffset

        'Ist_Antenne_konfigurier_und_mit_Schnittstelle_verbindbar
        cmbGNSS_Schnittstelle.Enabled = Ist_Antenne_konfigurier_und_mit_Schnittstelle_verbindbar
        ' The enabled state matches the visibility set in the first loop.
        cmdGNSS_Schnittstelle_Konfigurieren.Enabled = Ist_Antenne_konfigurier_und_mit_Schnittstelle_verbindbar

        'Ist_Antenne_konfigurier_und_mit_Ntrip_Internet_verbindbar
        cmbGNSS_Internetzugang.Enabled = Not App_sperren
        ' Internet profile controls follow App_sperren, while the RTK controls below follow NTRIP
        ' capability directly, so the two groups can differ for the two special antenna types.
        cmdGNSS_INET_neu.Enabled = Not App_sperren
        cmdGNSS_INET_bearbeiten.Enabled = Not App_sperren
        cmdGNSS_INET_löschen.Enabled = Not App_sperren

        cmbGNSS_RTK_Profil.Enabled = Ist_Antenne_konfigurier_und_mit_Ntrip_Internet_verbindbar
        cmdGNSS_RTK_neu.Enabled = Ist_Antenne_konfigurier_und_mit_Ntrip_Internet_verbindbar
        cmdGNSS_RTK_bearbeiten.Enabled = Ist_Antenne_konfigurier_und_mit_Ntrip_Internet_verbindbar
        cmdGNSS_RTK_löschen.Enabled = Ist_Antenne_konfigurier_und_mit_Ntrip_Internet_verbindbar
    End Sub

    ''' <summary>
    ''' The configure button is disabled with no selection. With Bluetooth it is enabled for any
    ''' antenna other than the first list entry (index 0). For any other interface it is enabled
    ''' only for one specific antenna type of the enumeration.
    ''' </summary>
    Private Sub cmbGNSS_Schnittstelle_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbGNSS_Schnittstelle.Changed
        If cmbGNSS_Schnittstelle.SelectedItem Is Nothing Then

            cmdGNSS_Schnittstelle_Konfigurieren.Enabled = False

        Else

            If cmbGNSS_Schnittstelle.SelectedItem.ToString = Text_Bluetooth Then
                cmdGNSS_Schnittstelle_Konfigurieren.Enabled = (cmbGNSS_Antenne.SelectedIndex > 0)
            ElseIf Not cmbGNSS_Antenne.SelectedItem Is Nothing AndAlso GPS_Antenne_Basis.GNSS_Index_zu_gewähltem_Antennentyp(cmbGNSS_Antenne.SelectedItem.ToString) = GPS_Antenne_Basis.mögliche_Antennentypen.SOKKIA_GRIL Then
                cmdGNSS_Schnittstelle_Konfigurieren.Enabled = True
            Else
                cmdGNSS_Schnittstelle_Konfigurieren.Enabled = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' The flag is set first so that the overlay key handlers forward keys to this control. The
    ''' control is created fresh, filled from the form's fields and shown non-modally in the
    ''' overlay; a polling loop then waits for it to close.
    ''' </summary>
    Private Sub cmdGNSS_Einstellungen_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdGNSS_Einstellungen.Clicked
        Try

            _GNSS_allgemeine_Einstellungen_werden_angezeigt = True

            Cursor_Waitcursor()
            System.Windows.Forms.Application.DoEvents()

            _OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm()
            _OverlayForm.KeyPreview = True

            ' A leftover instance, such as one not disposed after an earlier exception, is
            ' disposed before being replaced.
            If Not _ctrlGNSS_allgemeine_Einstellungen Is Nothing Then _ctrlGNSS_allgemeine_Einstellungen.Dispose()
            _ctrlGNSS_allgemeine_Einstellungen = New ctrlGNSS_allgemeine_Einstellungen()
            _ctrlGNSS_allgemeine_Einstellungen.Location = zentrierte_Location_für_Control(_ctrlGNSS_allgemeine_Einstellungen, Nothing)

            '           Werte setzen
            _ctrlGNSS_allgemeine_Einstellungen.KQ_prüfen = _KQ_Prüfen
            _ctrlGNSS_allgemeine_Einstellungen.KQ_Grenzwert = _KQ_Grenzwert
            _ctrlGNSS_allgemeine_Einstellungen.DOP_prüfen = _DOP_Prüfen
            _ctrlGNSS_allgemeine_Einstellungen.DOP_Grenzwert = _DOP_Grenzwert
            _ctrlGNSS_allgemeine_Einstellungen.Epochen_Grenzwert = _Epochen_Grenzwert
            _ctrlGNSS_allgemeine_Einstellungen.Elevationswinkel = _Elevationswinkel
            _ctrlGNSS_allgemeine_Einstellungen.Höhenoffset = _Höhenoffset
            _ctrlGNSS_allgemeine_Einstellungen.Messung_automatisch_beenden = _Messung_automatisch_beenden
            _ctrlGNSS_allgemeine_Einstellungen.Messung_automatisch_beenden_Epochen = _Messung_automatisch_beenden_Epochen
            _ctrlGNSS_allgemeine_Einstellungen.Transformationssatz = _Transformationssatz

            _OverlayForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            _OverlayForm.Controls.Add(_ctrlGNSS_allgemeine_Einstellungen)
            _OverlayForm.Show()

            Aktiviere_MDI_Hauptfenster_x86()
            Cursor_Default()
            Application.DoEvents()

            ' Dirty is cleared only after all values above were loaded; the OK branch later
            ' combines it with the change comparisons.
            _ctrlGNSS_allgemeine_Einstellungen.Dirty = False
            _ctrlGNSS_allgemeine_Einstellungen.cmbKQ.SetFocus()

            ' Waits in 20 ms steps for the control to set a DialogResult, pumping messages so the
            ' overlay stays usable. Only OK takes over the values; any other result discards the
            ' edits.
            Do Until _ctrlGNSS_allgemeine_Einstellungen.DialogResult <> Windows.Forms.DialogResult.None
                Threading.Thread.Sleep(20)
                System.Windows.Forms.Application.DoEvents()
            Loop

            If _ctrlGNSS_allgemeine_Einstellungen.DialogResult = Windows.Forms.DialogResult.OK Then
                'Neueinstellungen wurden übernommen

                Dim Transformationssatz_geändert, Höhenoffset_geändert As Boolean

                ' The change comparisons must run before the fields are overwritten below, or they
                ' would always be False.
                Transformationssatz_geändert = _Transformationssatz <> _ctrlGNSS_allgemeine_Einstellungen.Transformationssatz

                Höhenoffset_geändert = (_Höhenoffset <> _ctrlGNSS_allgemeine_Einstellungen.Höhenoffset)

                'Neueinstellungen in Variablen übertragen:
                _KQ_Prüfen = _ctrlGNSS_allgemeine_Einstellungen.KQ_prüfen
                _KQ_Grenzwert = _ctrlGNSS_allgemeine_Einstellungen.KQ_Grenzwert
                _DOP_Prüfen = _ctrlGNSS_allgemeine_Einstellungen.DOP_prüfen
                _DOP_Grenzwert = _ctrlGNSS_allgemeine_Einstellungen.DOP_Grenzwert
                _Epochen_Grenzwert = _ctrlGNSS_allgemeine_Einstellungen.Epochen_Grenzwert
                _Elevationswinkel = _ctrlGNSS_allgemeine_Einstellungen.Elevationswinkel
                _Höhenoffset = _ctrlGNSS_allgemeine_Einstellungen.Höhenoffset
                _Messung_automatisch_beenden = _ctrlGNSS_allgemeine_Einstellungen.Messung_automatisch_beenden
                _Messung_automatisch_beenden_Epochen = _ctrlGNSS_allgemeine_Einstellungen.Messung_automatisch_beenden_Epochen
                _Transformationssatz = _ctrlGNSS_allgemeine_Einstellungen.Transformationssatz

                ' Warnings are shown only if the user edited something, the transformation set or
                ' height offset changed, and at least one stored calculation of type GPS_erfassen
                ' exists. Exit For limits each message to one appearance.
                If _ctrlGNSS_allgemeine_Einstellungen.Dirty AndAlso (Transformationssatz_geändert OrElse Höhenoffset_geändert) Then

                    Dim Berechnungen As List(Of Berechnung)
                    Dim i As Integer
                    Berechnungen = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen("")

                    For i = 0 To Berechnungen.Count - 1
                        If Berechnungen(i).Typ = Berechnung.Typdefinitionen.GPS_erfassen Then
                            If Transformationssatz_geändert Then Messagebox_mit_Standardbuttons_anzeigen("Sie haben einen anderen Transformationssatz ausgewählt:" & Environment.NewLine & Environment.NewLine &
                                                                                                      "Bitte werten Sie den Meßstapel neu aus, damit die vorhandenen GPS-Messungen entsprechend transformiert bzw. neu berechnet werden.",
                                                                                                      MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                            If Höhenoffset_geändert Then Messagebox_mit_Standardbuttons_anzeigen("Sie haben ein anderes Höhenoffset eingestellt:" & Environment.NewLine & Environment.NewLine &
                                                                                                      "Bitte werten Sie den Meßstapel neu aus, damit die Höhen der vorhandenen GPS-Messungen entsprechend neu berechnet werden.",
                                                                                                      MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                            Exit For
                        End If
                    Next i

                End If
            End If

            ' Reached only without an exception; otherwise the control stays alive until the next
            ' opening disposes it.
            _ctrlGNSS_allgemeine_Einstellungen.Dispose()
            _ctrlGNSS_allgemeine_Einstellungen = Nothing
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Anzeige der GNSS-Fehlergrenzen-Einstellungen!")
        End Try

        ' Runs outside the Try so the overlay is closed even after an error. Clearing the flag
        ' stops key forwarding, and focus returns to the settings button.
        If Not _OverlayForm Is Nothing Then
            _OverlayForm.Close()
            _OverlayForm.Dispose()
        End If

        _GNSS_allgemeine_Einstellungen_werden_angezeigt = False
        Cursor_Default()
        Application.DoEvents()

        Me.DetailView1.Focus()
        Me.cmdGNSS_Einstellungen.SetFocus()

    End Sub

    ''' <summary>
    ''' Sends the overlay's keys to whichever hosted control is currently shown, checking the flags
    ''' in a fixed order: general settings, then internet profile, then RTK profile. If no flag is
    ''' set, the key is ignored.
    ''' </summary>
    Private Sub _OverlayForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _OverlayForm.KeyDown
        If _GNSS_allgemeine_Einstellungen_werden_angezeigt Then
            _ctrlGNSS_allgemeine_Einstellungen.KeyDown(sender, e)
        ElseIf _GNSS_Internetprofil_wird_angezeigt Then
            _ctrlGNSS_Internetzugang.KeyDown(sender, e)
        ElseIf _GNSS_RTK_Profil_wird_angezeigt Then
            _ctrlGNSS_RTK_Profil.KeyDown(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Same forwarding and priority order for KeyPress.
    ''' </summary>
    Private Sub _OverlayForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _OverlayForm.KeyPress
        If _GNSS_allgemeine_Einstellungen_werden_angezeigt Then
            _ctrlGNSS_allgemeine_Einstellungen.KeyPress(sender, e)
        ElseIf _GNSS_Internetprofil_wird_angezeigt Then
            _ctrlGNSS_Internetzugang.KeyPress(sender, e)
        ElseIf _GNSS_RTK_Profil_wird_angezeigt Then
            _ctrlGNSS_RTK_Profil.KeyPress(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' For Bluetooth, a lazily created Bluetooth dialog is set to the GPS device type. On OK the
    ''' device name may be copied into the serial number, and the connection proceeds only if the
    ''' stored GPS address is above zero. Any other interface proceeds directly.
    ''' </summary>
    Private Sub cmdGNSS_Bluetooth_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdGNSS_Schnittstelle_Konfigurieren.Clicked
        If Not cmbGNSS_Schnittstelle.SelectedItem Is Nothing Then

            Dim BT_An_Gerät_verbinden As Boolean = False

            If cmbGNSS_Schnittstelle.SelectedItem.ToString = Text_Bluetooth Then
                If myfrmParameter_Bluetooth Is Nothing Then myfrmParameter_Bluetooth = New frmParameter_Bluetooth
                Call myfrmParameter_Bluetooth.init_Gerätetyp(frmParameter_Bluetooth.Gerätetyp.GPS_Antenne)
                If myfrmParameter_Bluetooth.ShowDialog = Windows.Forms.DialogResult.OK Then
                    'Check, for whether the Name should be the serialnumber:
                    Try
                        If myfrmParameter_Bluetooth.chkKennungAlsSeriennummer.Checked Then
                            txtGNSS_Seriennummer.Text = Parameter.Bluetooth_DeviceName_GPS
                        End If
                    Catch ex As Exception
                        Fehlerdialog(ex, "Fehler beim Übernehmen der Bluetoothkennung als Seriennummer - bitte manuell eintragen!")
                    End Try

                    ' After OK the dialog has saved the address in Parameter; a value of zero or
                    ' below skips the connection.
                    If Parameter.Bluetooth_DeviceAddress_GPS > 0 Then BT_An_Gerät_verbinden = True
                End If
            Else
                BT_An_Gerät_verbinden = True
            End If

            If BT_An_Gerät_verbinden Then
                Dim Antenne As GPS_Antenne_Basis = GPS_Antenne_zu_Antennentyp(cmbGNSS_Antenne.SelectedItem.ToString, False)

                ' The basic configuration is offered only if the antenna supports it and has
                ' non-empty question text; No is the default button.
                If Not Antenne Is Nothing AndAlso Antenne.Unterstützt_Grundkonfiguration_durch_NorbeTia AndAlso Not String.IsNullOrEmpty(Antenne.Grundkonfiguration_durch_NorbeTia_Abfragetext) Then
                    Dim Antwort As MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen(Antenne.Grundkonfiguration_durch_NorbeTia_Abfragetext, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
                    If Antwort = MsgBoxResult.Yes Then
                        ' Brings the global driver in line with the current selections before it
                        ' is used for configuration.
                        GPS_Antenne_initialisieren()

                        If Not Globale_Objekte.GPS_Antenne Is Nothing Then
                        Globale_Objekte.GPS_Antenne.ParentForm = Me
                        Try
                            ' An existing connection is closed and the wait follows before
                            ' reconnecting.
                            If Globale_Objekte.GPS_Antenne.Antenne_verbunden Then
                                Globale_Objekte.GPS_Antenne.Antenne_trennen(False)
                                Threading.Thread.Sleep(2500) 'Es muss gewartet werden, bis Bluetooth-Verbindung als getrennt erkannt wird ....
                            End If
                            ' Configuration runs only if the connect call returns True and the
                            ' antenna also reports itself connected; otherwise a failure message
                            ' is shown.
                            If Globale_Objekte.GPS_Antenne.Antenne_verbinden(True) AndAlso Globale_Objekte.GPS_Antenne.Antenne_verbunden Then
                                Globale_Objekte.GPS_Antenne.Antenne_konfigurieren()
                                Messagebox_mit_Standardbuttons_anzeigen("Ihre Antenne wurde erfolgreich konfiguriert.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                            Else
                                Messagebox_mit_Standardbuttons_anzeigen("Verbindung zur Antenne konnte nicht erfolgreich hergestellt werden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                            End If
                        Catch ex As Exception
                            Fehlerdialog(ex, "Fehler beim Konfigurieren der Antenne!")
                        End Try

                        ' Outside the Try, so a connection left open by a failed configuration is
                        ' closed as well.
                        If Globale_Objekte.GPS_Antenne.Antenne_verbunden Then Globale_Objekte.GPS_Antenne.Antenne_trennen(True)
                        End If
                    End If
                End If
            End If

            ' Focus returns to the configure button after the dialogs.
            Me.DetailView1.Focus()
            Me.DetailView1.SelectedItem = Me.cmdGNSS_Schnittstelle_Konfigurieren
            Me.cmdGNSS_Schnittstelle_Konfigurieren.SetFocus()
        End If

        ' Runs on every click, including when no interface was selected.
        Form_Dispose_x86(myfrmParameter_Bluetooth)
    End Sub

End Class
