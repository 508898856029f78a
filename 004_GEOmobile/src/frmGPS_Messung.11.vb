Imports System.IO.Ports
Imports System.Math
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Basis.GEOINT_INI
Imports NorbeTia.GPS.Funktionen

Imports NorbeTia.GPS

Partial Public Class frmGPS_Messung
  Inherits MideVo_Controls.Form

  Private Function Aktuelle_Absteckung_zu_Zielpunkten_übertragen(ByVal direkt_neuen_Zielpunkt_anlegen As Boolean) As Boolean

    'Prüfe auf Aktualisierung durch Cursorneupositionierung:
    If Messung_läuft Then
      ' A transfer while a measurement is running is refused without changing anything.
      Beep()
      Return False
    End If
    ' Evaluation needs GGA data, so a point without a finished measurement cannot be transferred.
    If _Messung_GGA.Count = 0 Then
      Beep()
      Messagebox_mit_Standardbuttons_anzeigen("Keine Messwerte vorhanden, bitte zunächst Messung durchführen!")
      Return False
    End If

    ' The limit counts every entry in the list, so it is reached once the count equals the
    ' maximum.
    If Demomodus AndAlso _GPS_Punkte.Count >= Demomodus_Berechnungspunkte_maximal Then
      Beep()
      Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & Demomodus_Berechnungspunkte_maximal & " Punkten je Berechnung in der Demoversion wurde erreicht!")
      Return False
    End If

    'Daten von Detailview übernehmen:
    Aktualisiere_Detailview_Werte(True)

    'Absteckpunktmeßdaten auswerten
    '------------------------------
    'Prüfe, ob Punktnummer angegeben ist:
    If txtPNR_Absteckung.Value IsNot Nothing Then
      ' A number of "0" counts as missing, the same as blank or Nothing.
      If txtPNR_Absteckung.Value.ToString.Trim = "0" OrElse txtPNR_Absteckung.Value.ToString.Trim = "" Then
        Beep()
        Messagebox_mit_Standardbuttons_anzeigen("Bitte erst eine Punktnummer für diesen Punkt eingeben.")
        txtPNR_Absteckung.SetFocus()
        Return False
      End If
    Else
      Beep()
      Messagebox_mit_Standardbuttons_anzeigen("Bitte erst eine Punktnummer für diesen Punkt eingeben.")
      txtPNR_Absteckung.SetFocus()
      Return False
    End If

    'Absteckungsschrägmaß anbringen:
    Dim Absteckungs_PNR As String = PNR_Absteckungszuschlag_anbringen(txtPNR_Absteckung.Value, "")

    'Prüfe, ob autom. PNR-Zuschlag nach Abfrage erhöht werden soll, Popup-Abfrage
    If INI_Wert_lesen(INIWert.Absteckung_PNR_Zuschlag_Abfragen) = "1" Then
      Dim Abbruch As Boolean
      Dim Cursor_Position As Integer = 0
      Dim PNR_Zuschlag As String = INI_Wert_lesen(INIWert.Absteckung_PNR_Zuschlag).Trim
      ' For a suffix starting with "." the cursor lands on the first character after the dot.
      ' Example: PNR "1234.01" with suffix ".01" gives 7 - 3 + 1 = 5, the zero-based index of the
      ' "0" after the dot.
      If PNR_Zuschlag.StartsWith(".") Then
        'Alphanumerischer Zuschlag: Cursor von hinten auf erstes änderbare Zeichen setzen:
        Cursor_Position = Absteckungs_PNR.Length - PNR_Zuschlag.Length + 1 ' (1. Zeichen= 0)
      End If
      ' Cancelling returns False before the point list or the input fields are touched.
      Absteckungs_PNR = Inputbox("PNR für Neupunkt", True, Absteckungs_PNR, "PNR:", Abbruch, , Cursor_Position, True)
      If Abbruch Then
        Return False
      End If
    End If

    ' DoEvents lets the wait cursor appear before the long work below blocks the UI thread.
    Cursor_Waitcursor()
    Application.DoEvents()

    'Vorhandenen Bermerkungsdialog zurücksetzen:
    _GPS_Punkte(Position_aktuell).Bemerkung_intern = String.Empty

    'Prüfen, ob "zurückgebliebene" Änderungen an bestehenden Punktmessungen vorliegen und übernehmen:
    'Hinweis: dies dürfte nur dann stattfinden können, wenn der Benutzer entgegen den Vorgaben manuell die Position wechselt (beim Drücken des zugehörigen Buttons wird auf die letzte Position (=Absteckpunktposition) gewechselt)
    If Position_aktuell <> _GPS_Punkte.Count - 1 Then
      ' The user moved off the last entry, so pending edits of the shown point are saved first.
      ' Switching straight to the last position would drop them.
      Angezeigten_GPS_Punkt_in_Liste_aktualisieren(True, True, , True)

      'Cursor auf letzte Position eigenständig umschalten:
      Position_aktuell = _GPS_Punkte.Count - 1
      Aktuellen_GPS_Punkt_anzeigen(False)
    Else
      'Neue Messung zulassen:
      If _GPS_Punkte(Position_aktuell).GPS_Koordinaten_vorhanden Then
        Angezeigten_GPS_Punkt_in_Liste_aktualisieren(True, , True, True)
      End If
    End If

    'Beim Absteckpunkt Koordinaten eingegeben:
    'Neupunkt an der nächsten Listenposition anlegen:
    If _GPS_Punkte(Position_aktuell).GPS_Koordinaten_vorhanden Then
      Neupunkt_hinzu(-1, False, , False) 'Hinweis: bei wiederholten Absteckungen darf keine Warnmeldung wg. unvollständiger Messung ausgegeben werden (alle bereits abgesteckten Zielpunkte verfügen über einen "unvollst. Messung" mit 0 Wiederholungen, auch mit Messwerten)
    End If

    'Werte für Neuberechung anzeigen und Absteckpunkt zurücksetzen:
    txtPNR_N.Value = Absteckungs_PNR
    Try
      ' If the INI value is not a valid integer, the point code falls back to Neubestimmung.
      Punktcode_in_Combobox = CInt(INI_Wert_lesen(INIWert.Absteckung_Punktcode))
    Catch ex As Exception
      Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
    End Try

    ' The stakeout inputs become the measured point's values, so the stored point keeps the
    ' projected antenna height, SY and remark.
    txtAntennenhöhe.Value = txtAbsteckung_Antennenhöhe.Value
    txtSY.Value = txtAbsteckung_SY.Value
    txtBemerkungZielpunkt.Value = txtAbsteckung_Bemerkung.Value

    'projektierte Fotos aus Absteckungseingabe in Messwerteingabe übernehmen:
    _Foto_Dateinamen.Clear()
    ' The photos are copied into the measurement list, so clearing the stakeout list later does
    ' not affect this point.
    _Foto_Dateinamen.AddRange(_Foto_Dateinamen_Absteckung)

    _Schrägmessung_durchgeführt = _Schrägmessung_Absteckung_durchgeführt

    ' Must follow the field copies above, so the point is evaluated with the stakeout antenna
    ' height and slant-measure state rather than the measurement page values.
    GPS_Messdaten_auswerten(_Messung_GGQ, _Messung_GGA, _Messung_GSA, _Messung_LLQ, _Messung_GST, False, CDbl(txtAbsteckung_Antennenhöhe.Value))

    Sound_abspielen(Midevo_Sound.Messung_gespeichert)

    'Detailview aktualisieren (inkl. Listenanzeige):
    Angezeigten_GPS_Punkt_in_Liste_aktualisieren(True, True, , True)

    'Cursor eine Position weiter verschieben für eine neue Bestimmung (=letzte Position)
    If direkt_neuen_Zielpunkt_anlegen Then

      'Neupunkt an der nächsten Listenposition anlegen:
      Neupunkt_hinzu(-1, False, , False)

    End If

    ' This runs only after the point has been evaluated and written to the list above, so
    ' discarding the live measurement data loses nothing stored.
    Messung_Verwerfen(True)

    'vorhandene Absteckpunktwerte zurücksetzen:
    Absteckpunkt_zurücksetzen()

    'dieser Zeile nicht aktuell:
    HeaderAbstPkt_Y.Visible = False
    HeaderAbstPkt_X.Visible = False

    'Standardrichtung abstecken:
    HeaderAbsteckungPosition.Label = Neupunktposition_Buttontext(_GPS_Punkte.Count, _GPS_Punkte.Count)

    ' The stakeout fields are refilled with defaults only after the reset above, which would
    ' otherwise clear them again.
    Absteckung_Felder_vorbelegen()

    XYZ_Koordinatenbutton_aktualisieren()
    Cursor_Default()

    '"PNR" focusieren:
    txtPNR_Absteckung.SetFocus()

    Return True

  End Function

  Private Sub frmGPS_Messung_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    ' DoEvents lets the wait cursor appear before the form's setup work runs.
    Cursor_Waitcursor()
    Application.DoEvents()

    Me.KeyPreview = True

    ' Older GPS data is discarded before the timer starts filling the list again.
    _GPS_Daten.Clear()
    _GPS_Daten.TrimExcess()

    tmr_GPS_Daten.Enabled = True
    Skalieren(Me)

    Combobox_optionale_Punktcodes_ergänzen(cmbPunktcode, Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen)

    'Forcierung der virtuellen, numerischen On-Screen Tastatur:
    TABLET_numerische_Tastatur_anzeigen()

    'Batteriestatuslabel neu zeichnen, Backcolor wurde nicht mehr komplett übernommen (nur Label sichtbar, rest vom Label transparent):
    Antenne_Batteriestatus.BackColor = Color.White

    Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

    cmdMessung_StartStop.Text = "Messung starten"
    cmdMessung_StartStop_Absteckung.Text = "Messung starten"

    itmAntennenverbindung.TextAlign = HorizontalAlignment.Center
    itmUndulationstabelle.TextAlign = HorizontalAlignment.Center

    itmAntennenverbindung.Text = "GPS-Antennenverbindung:"
    itmUndulationstabelle.Text = String.Empty

    Dim Feldbezeichnung As String = "Undulation: " '"Undulationstabelle: " - hat zuviel Platz benötigt!
    ' With no geoid table, heights stay ellipsoidal, and the label says so.
    If Not Parameter.Geoidundulationstabelle = String.Empty Then
      itmUndulationstabelle.Text = Feldbezeichnung & Parameter.Geoidundulationstabelle
    Else
      itmUndulationstabelle.Text = Feldbezeichnung & "keine (ell. Höhe)"
    End If

    If GPS_Antenne IsNot Nothing Then
      itmAntennenverbindung.Text = GPS_Antenne_Basis.Bezeichnung_zu_Antennentyp(GPS_Antenne.Antennentyp)

      'If format linksbündig erst nach Verbindungsaufbau
      If GPS_Antenne.Unterstützt_Akkuabfrage Then
        itmAntennenverbindung.TextAlign = HorizontalAlignment.Left
        itmUndulationstabelle.TextAlign = HorizontalAlignment.Left
      Else
        itmAntennenverbindung.TextAlign = HorizontalAlignment.Center
        itmUndulationstabelle.TextAlign = HorizontalAlignment.Center
      End If
    End If
    Antenne_prüfe_Batterieanzeige()

    'Header inkl. der Satelliten-Signalliste ermitteln:
    Dim Listenhöhe As Integer = HeaderSkyPlot.LabelHeight
    'Falls ein zweiter Header existiert:
    If ist_Hochformat_Bildschirm() Then Listenhöhe += HeaderSkyPlot2.LabelHeight

    _GPS_Status_Ausgangswerte_angezeigt = False
    GPS_Status_anzeigen()

    Initialisiere_allgemeine_GNSS_Einstellungen()

    CtrlGpsSkyPlot1.Location = New Point(0, Listenhöhe)
    ' The sky plot fills the space between the header(s) and the pager. Example: form height 320,
    ' pager 30, headers 40 give a plot height of 250.
    CtrlGpsSkyPlot1.Size = New Size(Me.Width, Me.Height - DetailView1.PagerHeight - Listenhöhe)
    CtrlGpsSkyPlot1.PlottGSV(New List(Of GPS_Datensatz), txtKQ_2D_3D.Label, "-", txtDOP.Label, "-", ItemPic_Fix.Image)
    cmdMessung_StartStop.Enabled = (Not _Bearbeiten_Modus)
    cmdMessung_StartStop_Absteckung.Enabled = (Not _Bearbeiten_Modus)
    cmdMessung_StartStop_SG.Enabled = (Not _Bearbeiten_Modus)
    cmdAbsteckung_Übernehmen.Enabled = (Not _Bearbeiten_Modus)

    ' Page 1 is left out here, so it stays reachable in edit mode, where it is opened as the start
    ' page.
    DetailView1.Pages(0).PagingItem.Enabled = (Not _Bearbeiten_Modus)
    DetailView1.Pages(2).PagingItem.Enabled = (Not _Bearbeiten_Modus)
    DetailView1.Pages(3).PagingItem.Enabled = (Not _Bearbeiten_Modus)
    DetailView1.Pages(4).PagingItem.Enabled = (Not _Bearbeiten_Modus)

    DetailView1.Focus()

    If Not _Bearbeiten_Modus Then

      'Parameter und Werte für Neubestimmung setzen:
      _Bearbeiten_Automatik_mit_Info = True

      'vorhandene Werte löschen:
      Leeren()

      'Liste der Achsen auflisten:
      If _Achsabsteckung_Achsen Is Nothing Then
        cmbAchse.Clear()
        Achsabsteckung_Achsen_auflisten(cmbAchse, _Achsabsteckung_Achsen)
      End If

      'die zuletzt eingestellte Achse in die Kombobox einblenden
      Combobox_FindeWert(cmbAchse, RegRead_MIDEVO("GPS", "letzte_Achse"))

      'Prüfung auf fortgesetzte Messung:
      If Prüfe_fortgesetzte_Messung() Then
        ' Edit mode is switched on only around the height-difference call, so it runs as an edit
        ' without info. Both flags are restored right after.
        _Bearbeiten_Modus = True
        _Bearbeiten_Automatik_mit_Info = False

        Höhendifferenz_anhand_Referenzhöhen(False)
        _Bearbeiten_Modus = False
        _Bearbeiten_Automatik_mit_Info = True

        'Berechnungsdatum bei Bearbeitungszeittag auf aktuelles Datum aktualisieren um
        'Überprüfung auf Trackingeinhaltung o.k. machen zu können:
        If _Berechnung_zum_Bearbeiten IsNot Nothing Then
          ' Only the calendar day is compared, and the calculation is saved again only when the
          ' day has changed.
          If _Berechnung_zum_Bearbeiten.Datum.Date <> Now.Date Then
            _Berechnung_zum_Bearbeiten.Datum = Now
            _Berechnung_zum_Bearbeiten.Speichern()
          End If
        End If

        'Cursor auf neue Messung (plus eine Position) falls nicht unbestimmte Position angekommen ist,
        'vorhandene Positionen von Dialogfeldern prüfen:
        If txtPNR_N.Value IsNot Nothing AndAlso
           txtPNR_N.Value.ToString.Trim <> "0" AndAlso
           txtPNR_N.Value.ToString.Trim <> "" AndAlso
           _GPS_Punkte(Position_aktuell).X_Koordinate <> 0 AndAlso
           _GPS_Punkte(Position_aktuell).Y_Koordinate <> 0 Then

          ' A new entry is appended only when the shown point already has a PNR and nonzero X and
          ' Y. Otherwise the cursor stays on the unfinished point.
          Neupunkt_hinzu(-1, False, , True)

        End If
      End If

      'Start-Seite me dem Messbutton falls der Messbutton frei ist nach dem Laden des Forms wählen:
      If GPS_Antenne IsNot Nothing AndAlso GPS_Antenne.Antenne_verbunden AndAlso GPS_Antenne.Echtzeitkorrekturen_verbunden Then
        ' The measurement page opens only with both the antenna and the correction data connected.
        ' Otherwise page 0 opens with focus on the next missing connection.
        DetailView1.CurrentPageIndex = 1
        txtPNR_N.SetFocus()
      Else
        DetailView1.CurrentPageIndex = 0

        If GPS_Antenne IsNot Nothing AndAlso GPS_Antenne.Antenne_verbunden Then
          cmdGPS_Korrekturdaten_verbinden.SetFocus()
        Else
          cmdGPS_Antenne_verbinden.SetFocus()
        End If

        If GPS_Antenne Is Nothing Then
          ' With no antenna, this overrides the focus set just above.
          cmdSeiteWechseln.SetFocus()
        End If
      End If
    Else
      'Bei aufrufen bestehender Berechnungen soll immer der erste Reiter angezeigt werden:
      DetailView1.CurrentPageIndex = 1
      txtPNR_N.SetFocus()
    End If

    Dim Absteckung_Absteckmodus As String = RegRead_MIDEVO("GNSS_Einstellungen_Default", "Absteckmodus", "0")
    ' IsNumeric also accepts values CInt cannot hold, for example "1e20". The overflow then falls
    ' back to Nord.
    If IsNumeric(Absteckung_Absteckmodus) Then
      Try
        Absteckwerte_Bestimmungsart = CInt(Absteckung_Absteckmodus)
      Catch ex As Exception
        Absteckwerte_Bestimmungsart = Absteckwerte_mögliche_Bestimmungsarten.Nord
      End Try
    Else
      Absteckwerte_Bestimmungsart = Absteckwerte_mögliche_Bestimmungsarten.Nord
    End If

    Dim Absteckung_Absteckmodus_Bezugsrichtung As String = RegRead_MIDEVO("GNSS_Einstellungen_Default", "Absteckmodus_Bezugsrichtung", "0")
    If IsNumeric(Absteckung_Absteckmodus_Bezugsrichtung) Then
      ' A non-numeric registry value leaves the current reference direction unchanged.
      _Absteckwerte_Bezugsrichtung = CDbl(Absteckung_Absteckmodus_Bezugsrichtung)
    End If

    Geoid_Höhen_SQLite.Geoid_DB_öffnen()

    _Bearbeiten_Automatik_mit_Info = False
    cmdMessung_StartStop.Enabled = Not _Bearbeiten_Modus
    cmdMessung_StartStop_Absteckung.Enabled = Not _Bearbeiten_Modus
    cmdMessung_StartStop_SG.Enabled = Not _Bearbeiten_Modus

    cmdGPS_Antenne_verbinden.Enabled = GPS_Antenne IsNot Nothing
    ' If there is no antenna, the left operand is False, so AndAlso never reads
    ' GPS_Antenne.Echtzeitkorrekturen_unterstützt on Nothing.
    cmdGPS_Korrekturdaten_verbinden.Enabled = cmdGPS_Antenne_verbinden.Enabled AndAlso GPS_Antenne.Echtzeitkorrekturen_unterstützt

    If GPS_Antenne Is Nothing Then

      ' With no antenna, measuring stays disabled even outside edit mode.
      cmdMessung_StartStop.Enabled = False
      cmdMessung_StartStop_Absteckung.Enabled = False
      cmdMessung_StartStop_SG.Enabled = False
    End If

    'bereits vorbelegte Transformationssätze erst nach dem Anzeigen des Forms anzeigen (Bug in C2kperso 4.14
    If Not Transformationssatz_für_GPS Is Nothing AndAlso Not _Bearbeiten_Modus Then
      Transformationssätze_auflisten(cmbTransformationssatz)

      'Transformationssatz für GPS-Bestimmung vorauswählen:
      For i As Integer = 0 To cmbTransformationssatz.Items.Length - 1
        ' The comparison ignores case and surrounding spaces, and the first match wins. With no
        ' match the selection is left as it was.
        If cmbTransformationssatz.Items(i).ToString.ToLower.Trim = Parameter.GPS_Transformationssatz.ToLower.Trim Then
          cmbTransformationssatz.SelectedIndex = i
          Exit For
        End If
      Next

      Transformationssatz_Auswahl_anzeigen(True)
    Else
      Transformationssatz_Auswahl_anzeigen(False)
    End If

    Cursor_Default()

  End Sub

  ''' <summary>
  ''' Transformationssatzauswahl einblenden/ausblenden; entsprechend angepaßte Zeilenhöhen setzen
  ''' </summary>
  ''' <param name="Anzeigen"></param>
  ''' <remarks></remarks>
  Private Sub Transformationssatz_Auswahl_anzeigen(ByVal Anzeigen As Boolean)
    If Anzeigen Then
      'Transformationssatzauswahl einblenden:
      Item10.Height = 10 * Skalierungsfaktor_Y 'Status 3D
      cmdSeiteWechseln.Height = 16 * Skalierungsfaktor_Y 'Button
      cmbTransformationssatz.Visible = True
      cmdTransformationssatz_Info.Visible = True
      Item49.Visible = True
    Else
      'Transformationssatzauswahl ausblenden:
      Item10.Height = 18 * Skalierungsfaktor_Y 'Status 3D
      cmdSeiteWechseln.Height = 22 * Skalierungsfaktor_Y 'Button
      cmbTransformationssatz.Visible = False
      cmdTransformationssatz_Info.Visible = False
      Item49.Visible = False
    End If
  End Sub

  ''' <summary>
  ''' Initialisierung aller allgemeiner GNSS-Einstellungen. Diese werden nur einmalig nach dem Programmstart
  ''' oder bei Erfordernis geprüft und übernommen und nicht mehr bei jeder Messung neu eingelesen, da sich durch Programmierung
  ''' ansonsten z.B. die GSA-Messgenauigkeit ändern könnte und eine fortgesetzte Messung in der Folge je nach Abbruchkriterium
  ''' nach der ersten Lage/Höhenmessung auf eine vorhandene GLA- bzw. LLS-Auswertung aufsetzen könnten
  ''' </summary>
  ''' <remarks>Unabhängig von der aktuell durchgeführten Messung</remarks>
  Private Sub Initialisiere_allgemeine_GNSS_Einstellungen()
    'GSA:
    _GPS_KQ_prüfen_DB = Parameter.GPS_KQ_prüfen_interpretiert
    ' These limits are copied into fields once, so later measurements in this form keep using them
    ' even if the parameters change.
    _GPS_DOP_prüfen_DB = Parameter.GPS_DOP_prüfen_interpretiert
    _GPS_KQ_Grenzwert = Parameter.GPS_KQ_max
    _GPS_DOP_Grenzwert = Parameter.GPS_DOP_max
    _GPS_Epochen_Grenzwert = Parameter.GPS_Abweichung_Epochen_max

    ' For any other setting the label keeps its current text.
    Select Case _GPS_KQ_prüfen_DB
      Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
        txtKQ_2D_3D.Label = "2D KQ:"
      Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
        txtKQ_2D_3D.Label = "3D KQ:"
    End Select
    ' All landscape and portrait views share the one label set above.
    txtKQ_2D_3D_Absteckung.Label = txtKQ_2D_3D.Label
    txtKQ_2D_3D_Achsabsteckung.Label = txtKQ_2D_3D.Label
    txtKQ_2D_3D_Hochformat.Label = txtKQ_2D_3D.Label
    txtKQ_2D_3D_Absteckung_Hochformat.Label = txtKQ_2D_3D.Label
    txtKQ_2D_3D_Achsabsteckung_Hochformat.Label = txtKQ_2D_3D.Label

    Select Case _GPS_DOP_prüfen_DB
      Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.HDOP
        txtDOP.Label = "HDOP:"
      Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.PDOP
        txtDOP.Label = "PDOP:"
    End Select
    txtDOP_Absteckung.Label = txtDOP.Label
    txtDOP_Achsabsteckung.Label = txtDOP.Label
    txtDOP_Hochformat.Label = txtDOP.Label
    txtDOP_Absteckung_Hochformat.Label = txtDOP.Label
    txtDOP_Achsabsteckung_Hochformat.Label = txtDOP.Label

  End Sub

  ''' <summary>
  ''' Prüfung, ob letzte Messung (im aktuellen Meßdurchgang) (z.B. nach abgebrochener Gebäudeabsteckung oder Gebrauch der Plus-Taste, aber auch nach Öffnen einer
  ''' vorhandenen Berechnung aus der Berechnungsverwaltung) fortgesetzt werden kann
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function Prüfe_fortgesetzte_Messung() As Boolean
    'Neuer Eintrag (Automatische Suche der letzten Eingaben)
    Dim BitteWarten As ctrlBitteWarten = Nothing
    Try

      Dim Berechnung_fortgesetzte_Messung As Berechnung
      'Prüfen, ob vorherige Messung im aktuellen Messdurchgang gefunden wurde:
      Berechnung_fortgesetzte_Messung = GPS.GPS_Messung_im_aktuellen_Meßstapel_ermitteln()
      If Berechnung_fortgesetzte_Messung IsNot Nothing Then
        _Berechnung_zum_Bearbeiten = Berechnung_fortgesetzte_Messung

        BitteWarten = Nothing
        Dim Schritte As Integer
        Dim MaxStep As Integer = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritteAnzahl(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen)
        ' The wait form is shown only for more than 100 stored steps. For smaller calculations it
        ' stays Nothing and no progress is reported.
        If MaxStep > 100 Then
          'Bitte warten-Form anzeigen:
          BitteWarten = New ctrlBitteWarten
          BitteWarten.Starten(Globale_Objekte.myfrmMain, MaxStep, "lese GPS-Punkte")
        End If

        'einzelne Punkte aus aktueller GPS-Messung aktualisieren und vorhandene einlesen:
        Dim Berechnungsschritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(_Berechnung_zum_Bearbeiten.ID)
        ' The list is cleared only when steps were read. With none, the points already in memory
        ' are kept.
        If Berechnungsschritte.Count > 0 Then
          _GPS_Punkte.Clear()
          _GPS_Punkte.TrimExcess()
        End If
        'bestehende GPS_Punkte einlesen:
        'Hinweis: einzige Änderung an der Punktanzahl wird durch Anlegen der letzten Absteckpunktposition erfolgen,
        'und diese ist immer unbestimmt, d.h. sie wird in der Liste der GPS-Punkte immer als letzter Listeneintrag
        'geführt. Deshalb erfolgt nur ein Anfügen (bei erneut durchgeführter Messung)
        For i As Integer = 0 To Berechnungsschritte.Count - 1
          Select Case Berechnungsschritte(i).Typ
            Case Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen_Ausgangswerte
              'Dialogfeldwerte aus DB-Berechnungsschritt lesen:
              Lese_Berechnungsschritt_Ausgangswerte(Berechnungsschritte(i))
              _Berechnung_Ausgangswerte = Berechnungsschritte(i)
            Case Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen
              Dim GPS_Punkt As GPS_Punkt = Lese_Berechnungsschritt_GPS_Punkt(Berechnungsschritte(i))
              _GPS_Punkte.Add(GPS_Punkt)
              If BitteWarten IsNot Nothing Then
                Schritte += 1
                ' Progress is reported in batches of 5. Example: 103 points give 20 reports, and
                ' the last 3 are not reported before Stoppen.
                If Schritte >= 5 Then
                  BitteWarten.PerformStep(Schritte)
                  Schritte = 0
                End If
              End If
          End Select
        Next
        If BitteWarten IsNot Nothing Then
          BitteWarten.Stoppen()
          BitteWarten.Dispose()
          BitteWarten = Nothing
        End If

        'GPS_Punkte mit gleicher PNR zusammenfassen:
        PNR_gemittelte_Koordinaten_zurücksetzen()

        'mitteln:
        For i As Integer = 0 To _GPS_Punkte.Count - 1
          Dim gemittelt As PNR_gemittelte_Koordinaten = Nothing
          ' Each PNR is averaged only once. A Nothing result is not stored, so a later point with
          ' the same PNR computes it again.
          If Not _PNR_gemittelte_Koordinaten.TryGetValue(_GPS_Punkte(i).PNR, gemittelt) Then

            gemittelt = PNR_Mittelung_aus_GPS_Punkten_berechnen(_GPS_Punkte(i).PNR)
            If gemittelt IsNot Nothing Then
              _PNR_gemittelte_Koordinaten(_GPS_Punkte(i).PNR) = gemittelt
            End If
          End If
        Next

        'Anzeigen, notwendiges Objekt des ersten Listeneintrags erzeugen:
        If _GPS_Punkte.Count > 0 Then
          'letzten vorhandenen Messungspunkt anzeigen:
          Position_aktuell = _GPS_Punkte.Count - 1
        Else
          ' An empty calculation still gets one point with antenna height 0, so position 0 is
          ' always valid for display.
          _GPS_Punkte.Add(New GPS_Punkt(0))
          Position_aktuell = 0
        End If

        Aktuellen_GPS_Punkt_anzeigen(False)
        Return True
      End If
      Return False
    Catch ex As Exception
      If BitteWarten IsNot Nothing Then
        BitteWarten.Stoppen()
        BitteWarten.Dispose()
      End If
      ' Clearing the edit target keeps Load from treating a half-read calculation as a continued
      ' one.
      _Berechnung_zum_Bearbeiten = Nothing
      Fehlerdialog(ex, "Fehler beim Prüfen auf Möglichkeit, vorherige GPS-Messung fortzusetzen!")
      Return False
    End Try

  End Function

  Private Sub Leeren(Optional nur_Achsabsteckung As Boolean = False)

    Neuauswertung_wurde_abgebrochen = False

    'Gelände (Durchmesser)
    'Anzeige Durchmesser bzw. Geländelänge im Bereich Absteckung löschen:
    HeaderSG_Länge2.Label = "-"
    HeaderSG_Länge_Hochformat.Text = "-"

    txtSG_Punkt_A.Value = Nothing
    txtSG_Punkt_E.Value = Nothing
    txtSG_Punkt_A.Tag = False
    txtSG_Punkt_E.Tag = False
    txtSG_Punkt_N.Tag = False
    _Achsabsteckung_Punkt(0) = Nothing
    _Achsabsteckung_Punkt_Lagen(0) = Nothing
    _Achsabsteckung_Punkt_Höhen(0) = Nothing
    _Achsabsteckung_Punkt(1) = Nothing
    _Achsabsteckung_Punkt_Lagen(1) = Nothing
    _Achsabsteckung_Punkt_Höhen(1) = Nothing

    Me.HeaderAchsabsteckungDL.Text = ""
    HeaderAchsabsteckungDLPic.Visible = False
    Me.HeaderAchsabsteckungDQ.Text = ""
    HeaderAchsabsteckungDQPic.Visible = False
    Me.HeaderAchsabsteckungDZ.Text = ""
    HeaderAchsabsteckungDZPic.Visible = False
    cmdPNR_N.TextForeColor = Color.Black
    _Achsabsteckung_Achse_Maß_A = 0
    _Achsabsteckung_Achse_Maß_E = 0

    ' With only the axis stakeout requested, the point list, input fields and antenna heights stay
    ' as they are.
    If nur_Achsabsteckung Then
      Exit Sub
    End If

    Me.Messung_läuft = False
    Me.cmbPunktcode.SelectedIndex = 0
    txtPNR_N.Value = ""
    txtPNR_Absteckung.Value = ""
    txtPNR_Absteckung.Tag = False
    txtBemerkungZielpunkt.Value = ""
    txtSY.Value = Nothing
    txtABM.Value = Nothing
    txtDES.Value = Nothing
    txtGST.Value = Nothing
    txtKST.Value = Nothing
    txtSH.Value = Nothing
    cmbOA.SelectedIndex = 0
    cmdPNR_N.TextForeColor = Color.Black


    'GNSS_fixe_Antennenhöhe gesetzt: dh Antennenhöhe wird NICHT abgefragt!
    Dim Antennenhöhe_Dialog As Double
    If Double.IsNaN(GNSS_fixe_Antennenhöhe) Then
      ' Precedence is fixed height, then default height, then the last height from the registry
      ' with "0" as the fallback.
      If Not Double.IsNaN(Default_Antennenhöhe) Then
        Antennenhöhe_Dialog = Default_Antennenhöhe
      Else
        'reg-Wert verwenden:
        Antennenhöhe_Dialog = RegRead_MIDEVO("GNSS_Einstellungen_Default", "letzte_Antennenhöhe", "0")
      End If
    Else
      Antennenhöhe_Dialog = GNSS_fixe_Antennenhöhe
    End If

    ' In edit mode only the measurement field is set, to 0, and the stakeout fields keep their
    ' values.
    If Not _Bearbeiten_Modus Then

      txtAntennenhöhe.Value = Antennenhöhe_Dialog
      txtAbsteckung_Antennenhöhe.Value = Antennenhöhe_Dialog '19.02.2010
      txtAchsabsteckung_Antennenhöhe.Value = Antennenhöhe_Dialog

    Else
      'Antennenhöhe im Suchbildschirm nicht mit Defaultwerten vorbelegen:
      txtAntennenhöhe.Value = 0

    End If

    'Vorbelegung mit Default-Wert vornehmen falls INI-Eintrag vorhanden ist:
    Dim INI_Default_GST As String = INI_Wert_lesen(INIWert.GPS_Default_GST)
    ' The GST default is applied only if the INI value is numeric.
    If IsNumeric(INI_Default_GST) Then
      Me.txtGST.Value = INI_Default_GST
    End If

    Me.DetailView1.CurrentPageIndex = 0

    _GPS_Punkte.Clear()
    _GPS_Punkte.TrimExcess()
    ' After a reset the list always holds exactly one point, carrying the antenna height just set,
    ' and position 0 points at it.
    _GPS_Punkte.Add(New GPS_Punkt(txtAntennenhöhe.Value))
    Position_aktuell = 0

    Me.Enabled = True
  End Sub

End Class
