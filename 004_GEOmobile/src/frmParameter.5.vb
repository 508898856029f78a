' Checks the parameter dialog's selections when OK is pressed and, only if every check passes,
' stores them and reinitialises the shared calculation and device state. The checks run in a fixed
' order: telemetry licence, USB support, Bluetooth search for antenna and total station, RTK and
' internet profiles, HST, linear eccentric type, geoid table licence and finally an HST change.
' The first failing check shows a message, moves the DetailView to the field at fault and returns
' without saving. Cancel calls Laden instead and rebuilds Rechenparameter and the antenna, and
' Berechnen writes the projection fields straight into the static Rechenparameter to show the
' resulting scale factor.
Option Explicit On
Option Strict Off

Imports NorbeTia.Tachymeter
Imports NorbeTia.Formeln
Imports NorbeTia.GPS
Imports NorbeTia.Schnittstellen
Imports InTheHand.Net.Sockets
Imports Resco.Controls.DetailView
Imports InTheHand.Net.Bluetooth

Partial Public Class frmParameter
    Inherits MideVo_Controls.Form

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        ' The driver check runs only while the telemetry module is unlicensed. It blocks a driver
        ' that supports telemetry or is a Trimble TPSDK driver, and it lets the selection pass if
        ' getTachymetertreiber returns Nothing.
        If Lizenz.Modul_Telemetrietreiber = Softlock.Lizenz.Modulstatus.nicht_lizenziert Then

            'Prüfe auf Lizenzprobleme:
            Dim _Treiber As Tachymeter_Basis = Tachymeter_Basis.getTachymetertreiber(cmbTachymetertyp.Text)
            If Not _Treiber Is Nothing AndAlso (_Treiber.unterstützt_Telemetrie OrElse _Treiber.ist_Trimble_TPSDK_Treiber) Then
                Messagebox_mit_Standardbuttons_anzeigen("Die Telemetrietachymetertreiber-Lizenz liegt nicht vor!" & Environment.NewLine & Environment.NewLine & _
                                                                 "Bitte wählen Sie einen anderen Tachymetertreiber aus.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                ' Every rejection moves focus in the same three steps: focus the DetailView,
                ' select the offending item, then call SetFocus on that item so the user lands on
                ' the field to change.
                Me.DetailView1.Focus()
                Me.DetailView1.SelectedItem = Me.cmbTachymetertyp
                Me.cmbTachymetertyp.SetFocus()
                Exit Sub
            End If

        End If

        'Falls kein Trimble-Tachymetertreiber ausgewählt, dann USB-Schnittstelle nicht auswählbar:
        If Not cmbTachymetertyp.Text.Trim.ToLower.StartsWith("trimble") Then
            ' The driver name is trimmed and lowercased before the prefix test, so only drivers
            ' whose name starts with "trimble" in any letter case may keep the USB interface.
            If cmbTachymeterSchnittstelle.SelectedItem = Text_USB Then
                Messagebox_mit_Standardbuttons_anzeigen("Die USB-Schnittstelle wird vom gewählten Tachymetertreiber nicht unterstützt." & Environment.NewLine & Environment.NewLine & _
                                                        "Bitte wählen Sie eine andere Verbindungsart aus.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Me.DetailView1.Focus()
                Me.DetailView1.SelectedItem = Me.cmbTachymeterSchnittstelle
                Me.cmbTachymeterSchnittstelle.SetFocus()
                Exit Sub
            End If
        End If


        'GPS-Schnittstellenauswahl prüfen:
        If cmbGNSS_Antenne.SelectedIndex > 0 AndAlso _
           cmbGNSS_Schnittstelle.SelectedItem = Text_Bluetooth AndAlso
           Globale_Objekte.Parameter.Bluetooth_DeviceName_GPS = String.Empty AndAlso _
           cmbGNSS_Schnittstelle.Enabled AndAlso
           Not cmbGNSS_Antenne.SelectedItem.ToString.ToLower.Contains("test") Then
            ' This hint appears only when all five conditions hold: an antenna other than index 0
            ' is chosen, Bluetooth is selected, no GPS device name is stored yet, the interface
            ' combo is enabled, and the antenna name does not contain "test" in any letter case.
            ' Focus goes to the configure button, because that is where the device search is
            ' started.
            Messagebox_mit_Standardbuttons_anzeigen("Um eine Bluetooth-Verbindung zur gewählten GPS-Antenne herzustellen, muss zunächst eine Suche nach dem Gerät durchgeführt werden." & System.Environment.NewLine & System.Environment.NewLine & _
                                                    "Bitte klicken Sie hierzu auf den Button 'konfigurieren', starten den Suchlauf und wählen die Antenne in der Liste aus.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Me.DetailView1.Focus()
            Me.DetailView1.SelectedItem = Me.cmdGNSS_Schnittstelle_Konfigurieren
            Me.cmdGNSS_Schnittstelle_Konfigurieren.SetFocus()
            Exit Sub
        End If


        'Tachymeter-Schnittstellenauswahl prüfen:
        If cmbTachymetertyp.SelectedIndex > 0 AndAlso _
           cmbTachymeterSchnittstelle.SelectedItem = Text_Bluetooth AndAlso
           Globale_Objekte.Parameter.Bluetooth_DeviceName_Tachymeter = String.Empty AndAlso _
           cmbTachymeterSchnittstelle.Enabled AndAlso
           Not cmbTachymetertyp.SelectedItem.ToString.ToLower.Contains("test") Then
            ' This is the same rule as for the GNSS antenna, applied to the total station with its
            ' own stored device name. Focus goes to cmdBluetooth.
            Messagebox_mit_Standardbuttons_anzeigen("Um eine Bluetooth-Verbindung zum gewählten Tachymeter herzustellen, muss zunächst eine Suche nach dem Gerät durchgeführt werden." & System.Environment.NewLine & System.Environment.NewLine & _
                                                    "Bitte klicken Sie hierzu auf den Button 'Bluetooth konfigurieren', starten den Suchlauf und wählen das Gerät in der Liste aus.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Me.DetailView1.Focus()
            Me.DetailView1.SelectedItem = Me.cmdBluetooth
            Me.cmdBluetooth.SetFocus()
            Exit Sub
        End If


        'GPS-Telefon-bzw-Internetoptionen abklären:
        Dim _Antenne As GPS_Antenne_Basis = Nothing

        ' The RTK profile is read from _RTK_Profile by the combo's SelectedIndex, so the combo
        ' entries must stay in the same order as that list. The GSM check applies only to profiles
        ' of type Telefon, and it is skipped if no antenna driver is found for the selected name.
        If Not cmbGNSS_Antenne.SelectedItem Is Nothing AndAlso Not cmbGNSS_RTK_Profil.SelectedItem Is Nothing AndAlso
           cmbGNSS_RTK_Profil.SelectedIndex >= 0 AndAlso _RTK_Profile.Item(cmbGNSS_RTK_Profil.SelectedIndex).Profilart = RTK_Profil.mögliche_Profilarten.Telefon Then

            _Antenne = GPS_Antenne_zu_Antennentyp(cmbGNSS_Antenne.SelectedItem.ToString, False)
            If Not _Antenne Is Nothing AndAlso Not _Antenne.Unterstützt_GSM_Telefonverbindung Then
                Messagebox_mit_Standardbuttons_anzeigen("Eine GSM-Telefonverbindung wird vom gewählten Antennentreiber nicht unterstützt." & Environment.NewLine & Environment.NewLine & _
                                                        "Bitte wählen Sie ein anderes RTK-Profil aus.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Me.DetailView1.Focus()
                Me.DetailView1.SelectedItem = Me.cmbGNSS_RTK_Profil
                Me.cmbGNSS_RTK_Profil.SetFocus()
                Exit Sub
            End If

        End If

        ' The internet profile checks run only while cmbGNSS_Internetzugang is visible. Like the
        ' RTK profile, the profile is taken from _Internetprofile by SelectedIndex, which requires
        ' the same ordering.
        If Not cmbGNSS_Antenne.SelectedItem Is Nothing AndAlso Not cmbGNSS_Internetzugang.SelectedItem Is Nothing AndAlso
           cmbGNSS_Internetzugang.SelectedIndex >= 0 AndAlso cmbGNSS_Internetzugang.Visible Then

            'Internetzugang gewählt:
            _Antenne = GPS_Antenne_zu_Antennentyp(cmbGNSS_Antenne.SelectedItem.ToString, False)
            ' There are two cases, and they exclude each other. A local internet profile is
            ' rejected if the antenna lacks controller NTRIP. A non-local profile is rejected if
            ' the antenna requires controller NTRIP.
            If Not _Antenne Is Nothing Then

                'Unterstützt die GPS-Antenne das gewählte Internetprofil?
                If _Internetprofile.Item(cmbGNSS_Internetzugang.SelectedIndex).ist_lokaler_Internetzugang AndAlso Not _Antenne.Unterstützt_ControllerNTRIP Then
                    Messagebox_mit_Standardbuttons_anzeigen("Das Internetprofil '" & _Internetprofile.Item(cmbGNSS_Internetzugang.SelectedIndex).Profilname & "' wird vom ausgewählten Antennentreiber nicht unterstützt:" & Environment.NewLine & Environment.NewLine & _
                                                            "Bitte wählen Sie ein anderes Internetprofil bzw. einen anderen Antennentreiber aus.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    Me.DetailView1.Focus()
                    Me.DetailView1.SelectedItem = Me.cmbGNSS_Internetzugang
                    Me.cmbGNSS_Internetzugang.SetFocus()
                    Exit Sub
                ElseIf Not _Internetprofile.Item(cmbGNSS_Internetzugang.SelectedIndex).ist_lokaler_Internetzugang AndAlso _Antenne.ControllerNTRIPErforderlich Then
                    Messagebox_mit_Standardbuttons_anzeigen("Der gewählte Antennentreiber unterstützt ausschließlich das Internetprofil 'Internetzugang des Tablets' (d.h. Internetverbindung über Controller/TABLET):" & Environment.NewLine & Environment.NewLine & _
                                                            "Bitte stellen Sie dieses Internetprofil ein oder wählen einen anderen Antennentreiber aus.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    Me.DetailView1.Focus()
                    Me.DetailView1.SelectedItem = Me.cmbGNSS_Internetzugang
                    Me.cmbGNSS_Internetzugang.SetFocus()
                    Exit Sub
                End If

            End If

        End If

        ' The later calls to cmbHST.SelectedItem.ToString depend on this early return, so this
        ' check has to stay ahead of them.
        If cmbHST.SelectedItem Is Nothing Then
            Messagebox_mit_Standardbuttons_anzeigen("Bitte wählen Sie einen HST aus!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Me.DetailView1.Focus()
            Me.DetailView1.SelectedItem = Me.cmbHST
            Me.cmbHST.SetFocus()
            Exit Sub
        End If

        ' A change in the linear eccentric type only matters if data already uses it. Every
        ' Ziele_erfassen calculation is scanned for a step with a nonzero Linie value. The inner
        ' Exit For and the test below it stop both loops at the first hit.
        If Globale_Objekte.Parameter.LinExzArt <> cmbLinExzArt.SelectedItem.ToString Then
            'Linearer Exzentrumstyp wurde geändert:
            Dim werte_bereits_vorhanden As Boolean = False
            For Each _Berechnung As Berechnung In Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen("")
                If _Berechnung.Typ = Berechnung.Typdefinitionen.Ziele_erfassen Then
                    For Each _Schritt As Berechnungsschritt In Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(_Berechnung.ID)
                        ' A Linie value of exactly 0 counts as "no eccentric entered", so projects
                        ' with only zeros change the type without a warning.
                        If _Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Linie) <> 0 Then
                            werte_bereits_vorhanden = True
                            Exit For
                        End If
                    Next
                End If
                If werte_bereits_vorhanden Then Exit For
            Next
            If werte_bereits_vorhanden Then
                ' Any answer other than Ok aborts the save and returns focus to the eccentric type
                ' combo. Ok continues with the remaining checks.
                If Messagebox_mit_Standardbuttons_anzeigen("Art des linearen Exzentrums umgestellt:" & Environment.NewLine & Environment.NewLine & _
                                                           Globale_Objekte.Parameter.LinExzArt & " => " & cmbLinExzArt.SelectedItem.ToString & Environment.NewLine & Environment.NewLine & _
                                                           "Bitte überprüfen Sie die bereits eingegebenen linearen Exzentren, da sich dieser Schalter auf das gesamte Projekt auswirkt.",
                                                           MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button2) <> MsgBoxResult.Ok Then

                    Me.DetailView1.Focus()
                    Me.DetailView1.SelectedItem = Me.cmbLinExzArt
                    Me.cmbLinExzArt.SetFocus()
                    Exit Sub
                End If
            End If
        End If

        ' Index 0 is exempt from the licence check. A licence-free table passes regardless of
        ' licence, while any other table requires the Geoid module to be licensed.
        If cmbUndulationstabelle.SelectedIndex > 0 Then
            'Prüfung, ob die gewählte Undulationstabelle lizenziert ist:
            Dim _Tabellenname As String = cmbUndulationstabelle.SelectedItem.ToString

            If Not Geoid_Höhen_SQLite.ist_Undulationstabelle_lizenzfrei(_Tabellenname) AndAlso
               Lizenz.Modul_Geoid = Softlock.Lizenz.Modulstatus.nicht_lizenziert Then
                'Es wird eine lizenzpflichtige Undulationstabelle eingestellt!
                Messagebox_mit_Standardbuttons_anzeigen("Für die eingestellte Undulationstabelle '" & _Tabellenname & "' liegt keine Lizenz vor!" & Environment.NewLine & Environment.NewLine & _
                                                        "Bitte wählen Sie ggf. eine andere Tabelle aus.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Me.DetailView1.Focus()
                Me.DetailView1.SelectedItem = Me.cmbUndulationstabelle
                Me.cmbUndulationstabelle.SetFocus()
                Exit Sub

            End If

            'Keine Warnung bzgl. Neuberechnung der Höhen hier ausgeben. Dies wird weiter unten bei der Prüfung auf Veränderung des HSTs mitgehandhabt.
        End If


        ' The warning appears only when an HST was stored before (non-empty) and differs from the
        ' new selection. Choosing an HST for the first time never triggers it.
        If Globale_Objekte.Parameter.HST <> String.Empty AndAlso Globale_Objekte.Parameter.HST <> cmbHST.SelectedItem.ToString Then
            'HST bzw. Undulationstabelle wurde verändert

            'Prüfe, ob schon GPS-Punkte oder Kugelanschlusspunkte ausgewertet wurden:
            Dim gibt_es_GPS_Sollhöhen, gibt_es_Anschlusshöhen As Boolean
            gibt_es_GPS_Sollhöhen = False : gibt_es_Anschlusshöhen = False
            ' The two flags are set differently. Any GPS_erfassen calculation sets
            ' gibt_es_GPS_Sollhöhen, even if all its heights are zero, and only a nonzero
            ' GPS_Sollhöhe in its steps sets gibt_es_Anschlusshöhen. Example: a GPS calculation
            ' whose steps are all zero, followed by a Ziele_erfassen calculation with a height in
            ' a remark. The first sets only the GPS flag and the scan continues; the second sets
            ' gibt_es_Anschlusshöhen, the outer loop stops, and the message gains the extra
            ' sentence about connection heights.
            For Each _Berechnung As Berechnung In Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen("")
                Select Case _Berechnung.Typ
                    Case Berechnung.Typdefinitionen.GPS_erfassen
                        gibt_es_GPS_Sollhöhen = True
                        For Each _Schritt As Berechnungsschritt In Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(_Berechnung.ID)
                            If _Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_Sollhöhe) <> 0D Then
                                gibt_es_Anschlusshöhen = True
                                Exit For
                            End If
                        Next
                    Case Berechnung.Typdefinitionen.Ziele_erfassen
                        For Each _Schritt As Berechnungsschritt In Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(_Berechnung.ID)
                            Dim _Bemerkung_Schritt As String = _Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung)
                            ' HP_aus_Bemerkung returns Double.MinValue when it finds no height in
                            ' the remark. Any other value counts as an entered connection height.
                            If HP_aus_Bemerkung(_Bemerkung_Schritt) <> Double.MinValue Then
                                gibt_es_Anschlusshöhen = True
                                Exit For
                            End If
                        Next
                End Select
                ' Only gibt_es_Anschlusshöhen ends the scan early, because finding GPS target
                ' heights alone still leaves the connection-height sentence undecided.
                If gibt_es_Anschlusshöhen Then Exit For
            Next

            If gibt_es_GPS_Sollhöhen OrElse gibt_es_Anschlusshöhen Then
                'Es existieren bereits Sollhöhen von GPS-Punkten oder Kugelanschlüssen.
                Dim _Anschlusshöhen_Satz As String = String.Empty
                If gibt_es_Anschlusshöhen Then
                    _Anschlusshöhen_Satz &= Environment.NewLine & Environment.NewLine
                    _Anschlusshöhen_Satz &= "Bitte kontrollieren Sie auch, ob die bereits eingetragenen Anschlusshöhen zum jetzt eingestellten HST " & cmbHST.SelectedItem.ToString & " passen."
                End If
                Messagebox_mit_Standardbuttons_anzeigen("HST bzw. Undulationstabelle gewechselt:" & Environment.NewLine & Environment.NewLine & _
                                                        "Bitte werten Sie nun alle Meßstapel mit GPS- bzw. Polarpunktberechnungen neu aus, damit die Höhen entsprechend angepasst werden." & _Anschlusshöhen_Satz, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                ' Both the flag and the closing of the geoid database happen only in this warned
                ' branch. An HST change in a project without such heights does neither.
                Springe_zu_Neuauswertung = True
                'Geoid-DB-Verbindung schließen:
                Geoid_Höhen_SQLite.Geoid_DB_schließen()
            End If

        End If


        ' Initialisiere_Rechenparameter reads only Globale_Objekte.Parameter, not the controls, so
        ' it follows Speichern. The antenna, total station driver and Disto are reinitialised
        ' after that, once the new settings are in place.
        Speichern()
        Initialisiere_Rechenparameter()
        GPS_Antenne_initialisieren()
        Tachymeter.Globalen_Tachymetertreiber_laden_und_initialisieren()
        Disto_initialisieren(Nothing)
        ' Setting DialogResult on a modally shown form closes it with OK. It is reached only after
        ' every check above has passed.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    ''' <summary>
    ''' Cancel calls Laden and rebuilds Rechenparameter and the GPS antenna, but unlike OK it does
    ''' not reload the total station driver or the Disto.
    ''' </summary>
    Private Sub cmdAbbrechen_Click(sender As Object, e As EventArgs) Handles cmdAbbrechen.Click

        ' The DetailView is disabled and its layout and redraw are suspended while Laden refills
        ' the fields. It is resumed afterwards in the reverse order.
        Me.DetailView1.Enabled = False
        Me.DetailView1.SuspendLayout()
        Me.DetailView1.SuspendRedraw()

        Laden()
        Initialisiere_Rechenparameter()
        GPS_Antenne_initialisieren()

        Me.DetailView1.ResumeLayout()
        Me.DetailView1.ResumeRedraw()
        Me.DetailView1.Enabled = True

        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    ''' <summary>
    ''' Rebuilds the static Rechenparameter from the project settings in Globale_Objekte.Parameter.
    ''' It does not use the dialog's text fields, unlike Berechnen.
    ''' </summary>
    Private Sub Initialisiere_Rechenparameter()

        'LST in Projekt ist gewählt worden, Lagestatus aufsuchen und eintragen:
        If Globale_Objekte.Parameter.Lagestati.Count > 0 Then
            ' The first Lagestatus whose LST equals the project LST supplies the projection, earth
            ' radius, mean easting and mean terrain height, and the loop then stops. If none
            ' matches, those four values keep whatever Rechenparameter held before.
            For _Index As Integer = 0 To Globale_Objekte.Parameter.Lagestati.Count - 1
                If Globale_Objekte.Parameter.Lagestati(_Index).LST = Globale_Objekte.Parameter.LST Then
                    ' Any mapping rule not listed here falls back to a local projection, just like
                    ' the explicit lokal case.
                    Select Case Globale_Objekte.Parameter.Lagestati(_Index).Abbildungsvorschrift
                        Case Lagestatus.Abbildungsvorschriften.GK
                            Rechenparameter.Abbildung = Rechenparameter.Abbildungen.GaußKrüger
                        Case Lagestatus.Abbildungsvorschriften.lokal
                            Rechenparameter.Abbildung = Rechenparameter.Abbildungen.lokal
                        Case Lagestatus.Abbildungsvorschriften.UTM
                            Rechenparameter.Abbildung = Rechenparameter.Abbildungen.UTM
                        Case Else
                            Rechenparameter.Abbildung = Rechenparameter.Abbildungen.lokal
                    End Select
                    Rechenparameter.Erdradius = Globale_Objekte.Parameter.Lagestati(_Index).Erdradius
                    Rechenparameter.MRW = Globale_Objekte.Parameter.Lagestati(_Index).mittlerer_Rechtswert
                    Rechenparameter.MGH = Globale_Objekte.Parameter.Lagestati(_Index).mittlere_Gelände_Höhe
                    Exit For
                End If
            Next
        End If

        ' The federal state is copied whether or not a Lagestatus matched. Factor calculation and
        ' the transformation set then run with whatever values are in place.
        Rechenparameter.Land = Globale_Objekte.Parameter.Bundesland

        'Weitere Parameter initialisieren
        Rechenparameter.MFaktorenBerechnen(False)

        'Transformationssätze initialisieren (ÜH)
        Transformationssatz_für_Projekt_initialisieren(_Transformationssatz)

    End Sub

    ''' <summary>
    ''' Recomputes the scale factor from the current field values and shows it in the header. The
    ''' _Berechnung_läuft flag makes a call that arrives while one is already running return at
    ''' once.
    ''' </summary>
    Private Sub Berechnen()

        If _Berechnung_läuft Then Exit Sub
        _Berechnung_läuft = True

        ' The combo index determines the projection: 0 gives Gauß-Krüger, 1 gives UTM, and 2 gives
        ' local. Any other index, including -1 for no selection, also gives local.
        Select Case cmbVorschrift.SelectedIndex
            Case 0
                Rechenparameter.Abbildung = Rechenparameter.Abbildungen.GaußKrüger
            Case 2
                Rechenparameter.Abbildung = Rechenparameter.Abbildungen.lokal
            Case 1
                Rechenparameter.Abbildung = Rechenparameter.Abbildungen.UTM
            Case Else
                Rechenparameter.Abbildung = Rechenparameter.Abbildungen.lokal
        End Select

        'Wert aus Textfeld an globale Variable weitergeben
        Rechenparameter.Erdradius = txtErdradius.Value
        Rechenparameter.MRW = txtmittlRechtswert.Value
        Rechenparameter.MGH = txtmittlGelHöhe.Value
        ' Both coordinate-distance flags are forced to True here, whatever their earlier values
        ' were.
        Rechenparameter.KooStreckenMRW = True
        Rechenparameter.KooStreckenMGH = True

        Rechenparameter.MFaktorenBerechnen(True)

        ' QStr is shown with seven decimals, for example 1.0000123 as "1.0000123". On a portrait
        ' screen the value is immediately overwritten with the same number prefixed by "Faktor: ".
        headerFakt.Value = Rechenparameter.QStr.ToString("0.0000000")
        If Ist_Hochformat_Bildschirm() Then headerFakt.Value = "Faktor: " & Rechenparameter.QStr.ToString("0.0000000")

        _Berechnung_läuft = False

    End Sub


End Class
