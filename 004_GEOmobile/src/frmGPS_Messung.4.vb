' Handles the closing of the GPS measurement form and shuts down the measurement session. Any
' running measurement is stopped first, then timer, buffers, replay reader and log streams are
' released, and a file-replay test antenna is replaced by the configured one. Unprocessed points
' are then evaluated automatically, empty calculation steps or calculations are deleted, and
' settings are written to the registry. Compass, geoid database and antenna are closed, and the
' form fields are reset so the next opening starts clean.
Imports NorbeTia
Imports NorbeTia.Platforminfo
Imports NorbeTia.GPS
Imports System.IO
Imports NorbeTia.Schnittstellen
Imports Microsoft.WindowsCE.Forms
Imports Softlock

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form


    Private Sub frmGPS_Messung_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Cursor_Waitcursor()

        ' The measurement is stopped through the button handler with a Nothing sender, so the
        ' normal stop path runs before timer and streams are torn down.
        If Messung_läuft = True Then
            cmdMessung_StartStop_Click(Nothing, New System.EventArgs)
        End If

        ' The timer is disabled before the buffer is cleared, so no further tick can refill
        ' _GPS_Daten; TrimExcess then releases the list's capacity.
        tmr_GPS_Daten.Enabled = False
        _GPS_Daten.Clear()
        _GPS_Daten.TrimExcess()

        If _Daten_aus_Datei_StreamReader Is Nothing = False Then
            _Daten_aus_Datei_StreamReader.Close()
            _Daten_aus_Datei_StreamReader = Nothing
        End If
        ' In test mode the antenna object was used for file replay, so it is rebuilt from the
        ' parameter antenna type and interface.
        If _Daten_aus_Datei_Testmodus = True Then
            GPS_Antenne = Nothing
            GPS_Antenne = myfrmParameter.GPS_Antenne_aktivieren(Parameter.GPS_Antennentyp, Parameter.GPS_Schnittstelle)
        End If
        _Daten_aus_Datei_Testmodus = False
        GPS_Daten_werden_aus_Datei_eingelesen = False

        ' The writer is closed before its underlying FileStream.
        If _Daten_Log_Modus_StreamWriter Is Nothing = False Then
            _Daten_Log_Modus_StreamWriter.Close()
            _Daten_Log_Modus_StreamWriter = Nothing
        End If
        If _Daten_Log_Modus_FileStream Is Nothing = False Then
            _Daten_Log_Modus_FileStream.Close()
            _Daten_Log_Modus_FileStream = Nothing
        End If
        _Daten_Log_Modus = False

        Angezeigten_GPS_Punkt_in_Liste_aktualisieren(True, True, False, True)

        '############################################################################################################################
        '###   Wenn das Programm ohne weitere Eingabe beendet wurde (Messung starten und sofortiges Beenden, kommt in der Praxis sehr 
        '###   häufig vor!) ist die Messung automatisch zu bearbeiten, soweit Messdaten vorhanden sind.
        '############################################################################################################################
        If _Bearbeiten_Modus = False AndAlso _GPS_Punkte.Count > 1 Then
            ' This first pass only looks for a point with BerechnungsschrittID <= 0 and
            ' measurement data. A transaction is opened only if one exists, and this whole block
            ' needs at least two points.
            Dim Auszuwertende_Messungen As Boolean = False
            For i As Integer = 0 To _GPS_Punkte.Count - 1
                If _GPS_Punkte(i).BerechnungsschrittID <= 0 AndAlso _GPS_Punkte(i).Messdaten.Count > 0 Then
                    Auszuwertende_Messungen = True
                    Exit For
                End If
            Next

            If Auszuwertende_Messungen = True Then
                ' All automatic evaluations share one transaction, which is committed once after
                ' the loop.
                Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()

                ' These flags make the display and list update calls below run as a silent
                ' automatic edit; they are cleared again after the commit.
                _Bearbeiten_Modus = True
                _Bearbeiten_Automatikmodus = True
                _Bearbeiten_Automatik_mit_Info = False

                For i As Integer = 0 To _GPS_Punkte.Count - 1
                    If _GPS_Punkte(i).BerechnungsschrittID <= 0 AndAlso _GPS_Punkte(i).Messdaten.Count > 0 Then
                        ' Example: with points 0 to 3, where only 1 and 3 are unprocessed and have
                        ' data, point 1 and then point 3 become current, are shown and written
                        ' back.
                        _Position_aktuell = i
                        Aktuellen_GPS_Punkt_anzeigen(False)
                        Angezeigten_GPS_Punkt_in_Liste_aktualisieren(True, False, True, True)
                    End If
                Next

                Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
                _Bearbeiten_Modus = False
                _Bearbeiten_Automatikmodus = False
                _Bearbeiten_Automatik_mit_Info = False
            End If
        End If

        ' With more than one point, a last point that has a stored step (ID > -1) but no
        ' coordinates is deleted from the database.
        If _GPS_Punkte.Count > 1 AndAlso _
                        _GPS_Punkte(_GPS_Punkte.Count - 1).BerechnungsschrittID > -1 AndAlso _
                        _GPS_Punkte(_GPS_Punkte.Count - 1).GPS_Koordinaten_vorhanden() = False Then
            Globale_Objekte.SQL_Datenbankzugriff.deleteBerechnungsschritt(_GPS_Punkte(_GPS_Punkte.Count - 1).BerechnungsschrittID)
        End If

        ' _Bearbeiten_Modus was reset after the automatic pass, so this check is skipped only when
        ' the form was already in edit mode. With one point the calculation is deleted if that
        ' point has ID -1 or no coordinates, and with zero points it is always deleted.
        If _Bearbeiten_Modus = False AndAlso Not _Berechnung_zum_Bearbeiten Is Nothing Then
            Dim Berechnung_löschen As Boolean = False
            If _GPS_Punkte.Count = 1 Then
                If _GPS_Punkte(0).BerechnungsschrittID = -1 OrElse _
                                _GPS_Punkte(0).GPS_Koordinaten_vorhanden() = False Then
                    Berechnung_löschen = True
                End If
            ElseIf _GPS_Punkte.Count = 0 Then
                Berechnung_löschen = True
            End If
            If Berechnung_löschen = True Then
                _Berechnung_zum_Bearbeiten.Löschen()
            End If
        End If

        ' The height is stored only when set and nonzero, so a 0 never overwrites the last stored
        ' value.
        If _Bearbeiten_Modus = False AndAlso txtAntennenhöhe.Value Is Nothing = False AndAlso Not txtAntennenhöhe.Value = 0 Then
            RegWrite_MIDEVO("GNSS_Einstellungen_Default", "letzte_Antennenhöhe", txtAntennenhöhe.Value)
        End If

        If _Bearbeiten_Modus = False Then
            ' The enum is stored as its integer value.
            RegWrite_MIDEVO("GNSS_Einstellungen_Default", "Absteckmodus", Convert.ToInt32(Absteckwerte_Bestimmungsart))
            RegWrite_MIDEVO("GNSS_Einstellungen_Default", "Absteckmodus_Bezugsrichtung", _Absteckwerte_Bezugsrichtung)
        End If

        ' The axis and the stakeout axes are saved in every mode; _Achsabsteckung_Achsen is
        ' released afterwards.
        RegWrite_MIDEVO("GPS", "letzte_Achse", cmbAchse.Text)
        Globale_Objekte.SQL_Datenbankzugriff.setAchsen_für_Achsabsteckung(_Achsabsteckung_Achsen, MeßstapelIndex)
        _Achsabsteckung_Achsen = Nothing

        ' The compass is closed only on the device types listed here.
        Select Case Platforminfo.Gerätetyp
            Case Platforminfo.mögliche_Gerätetypen.Trimble_Ranger3, Platforminfo.mögliche_Gerätetypen.Trimble_TSC2
                Trimble_Ranger3.CompassClose()
            Case Platforminfo.mögliche_Gerätetypen.GETAC_PS_336
                GETAC_PS_336.CompassClose()
        End Select

        Geoid_Höhen_SQLite.Geoid_DB_schließen()

        Transformationssatz_prüfen_und_ggf_laden()
        cmbTransformationssatz.Clear()

        ' Only a connected Trimble5700 antenna is disconnected here.
        If GPS_Antenne Is Nothing = False AndAlso _
                        GPS_Antenne.Antennentyp = GPS_Antenne_Basis.mögliche_Antennentypen.Trimble5700 AndAlso _
                        GPS_Antenne.Antenne_verbunden = True Then
            GPS_Antenne.Antenne_trennen(False)
        End If

        ' Position, height difference, edit state and detail view are reset so the next opening
        ' does not reuse values from this session.
        CtrlGpsSkyPlot1.GSV_zurücksetzen()
        GPS_Position_aktuell = Nothing
        _letzte_Höhendifferenz = 0
        _Berechnung_zum_Bearbeiten = Nothing
        _Berechnung_Ausgangswerte = Nothing
        _Bearbeiten_Modus = False
        _Bearbeiten_Automatikmodus = False
        DetailView1.BackgroundImage = Nothing
        DetailView1.CurrentPageIndex = 0
        _Verarbeite_Tastendruck = False
        Cursor_Default()
    End Sub

End Class
