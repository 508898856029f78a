' Handles stepping between fields of the GPS measurement detail view, looking up an existing point
' number near the current measurement, and turning raw GPS positions into local coordinates using
' antenna height, a global height offset, geoid undulation, a reference height difference and an
' optional transformation. Angezeigten_GPS_Punkt_in_Liste_aktualisieren is the hub: it builds a
' new GPS_Punkt from the detail view fields and from the list entry at Position_aktuell, and
' replaces that entry. It then runs averaging, the target/actual comparison and the control point
' checks, and saves the point. Initialisiere_Berechnung loads a stored calculation into
' _GPS_Punkte in edit mode. In automatic mode it calls Punkte_neu_berechnen, which shows each
' point in turn and sends it through the same hub inside one database transaction. The methods
' share _GPS_Punkte, Position_aktuell, _letzte_Höhendifferenz and the edit-mode flags.
Imports NorbeTia
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Tachymeter
Imports NorbeTia.GPS


Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

#Region "Steuerung"

    ''' <summary>
    ''' Writes the current detail view values back first, then picks the next focus target from the
    ''' selected item. Several items jump straight to a button, and any item not listed falls
    ''' through to the generic forward step of Funktionen.Detailview_Focus_NächstesControl.
    ''' </summary>
    Private Sub Nächstes_Control()
        'zum nächsten Control im Detailview weitergehen
        '-----------------------------------------------
        Aktualisiere_Detailview_Werte(True)

        ' Runs once after a point number search: with a usable PNR (not empty, not "0") focus goes
        ' to Hinzu, otherwise back into the PNR field so a number can be typed.
        If _PNR_Suchmessung_durchgeführt Then
            'es wurde die PNR von der Suchmessung übernommen
            If txtPNR_N.Text.Trim <> "" AndAlso txtPNR_N.Text.Trim <> "0" Then

                'cmdHinzu anzeigen
                cmdHinzu.Focus()
            Else
                'PNR ist jetzt beschreibbar -> Cursor dorthin setzen
                Me.DetailView1.SelectedItem = Me.txtPNR_N
                Me.DetailView1.Focus()
                Me.txtPNR_N.SetFocus()
            End If

            ' Clearing the flag limits this shortcut to the first forward step after a search;
            ' later steps follow the item rules below.
            _PNR_Suchmessung_durchgeführt = False

            ' Leaves here so none of the item-based rules below also move the focus.
            Exit Sub
        End If

        If Me.DetailView1.SelectedItem Is Me.txtPNR_N Then
            ' The start/stop button is used only when it is both visible and enabled, otherwise
            ' the antenna height field if enabled; if neither applies the focus stays where it is.
            If Me.cmdMessung_StartStop.Visible AndAlso Me.cmdMessung_StartStop.Enabled Then
                Me.cmdMessung_StartStop.Focus()

            ElseIf Me.txtAntennenhöhe.Enabled Then
                Me.txtAntennenhöhe.SetFocus()
            End If

        ElseIf Me.DetailView1.SelectedItem Is Me.txtSG_Punkt_E Then
            Me.cmdMessung_StartStop_SG.Focus()

        ElseIf Me.DetailView1.SelectedItem Is Me.txtAntennenhöhe Then
            'Bemerkung anzeigen
            Me.txtBemerkungZielpunkt.SetFocus()


        ElseIf Me.DetailView1.SelectedItem Is Me.cmbOA Then
            cmdHinzu.Focus()

        ElseIf Me.DetailView1.SelectedItem Is Me.txtSH AndAlso Me.cmbTopografieModus.SelectedIndex = 1 Then
            ' Only in topography mode index 1 does SH jump to a button, the line function if
            ' enabled, else the dialog; in other modes SH takes the generic forward step.
            If Me.cmdAGLinienfunktion.Enabled Then
                Me.cmdAGLinienfunktion.Focus()
            Else
                Me.cmdAGDialog.Focus()
            End If

        ElseIf Me.DetailView1.SelectedItem Is Me.cmbPunktcode AndAlso Not Me.txtPNR_N.Enabled Then
            '------------
            ' Messung -> GPS-Punkte
            '------------
            cmdMessung_StartStop.Focus()

        ElseIf Me.DetailView1.SelectedItem Is Me.txtPNR_Absteckung Then
            '-----------------
            ' Absteckung (dynamisches Fenster)
            '-----------------
            cmdMessung_StartStop_Absteckung.Focus()

        ElseIf Me.DetailView1.SelectedItem Is Me.txtAbsteckung_Bemerkung Then
            ' For both staking remark fields the take-over button is preferred and the cancel
            ' button is the fallback when take-over is disabled.
            If Me.cmdAbsteckung_Übernehmen.Enabled Then
                Me.cmdAbsteckung_Übernehmen.Focus()
            Else
                Me.cmdAbsteckung_Abbrechen.Focus()
            End If
        ElseIf Me.DetailView1.SelectedItem Is Me.txtAchsabsteckung_Bemerkung Then
            If Me.cmdSG_Übernehmen.Enabled Then
                Me.cmdSG_Übernehmen.Focus()
            Else
                Me.cmdSG_Abbrechen.Focus()
            End If

        ElseIf Me.DetailView1.SelectedItem Is Me.cmbAchse Then
            Me.cmdAchse_Hinzu.Focus()

        Else
            'normales Vorgehen
            Funktionen.Detailview_Focus_NächstesControl(Me.DetailView1, False, True, False)
        End If

    End Sub

    ''' <summary>
    ''' Mirror of Nächstes_Control for backward movement. At the first fields of the axis staking
    ''' (txtSG_Punkt_A, cmbAchse) focus goes to a button instead of wrapping around. Antenna height
    ''' jumps back to the start/stop button only outside edit mode; in edit mode it takes the
    ''' generic backward step.
    ''' </summary>
    Private Sub Vorheriges_Control()
        'zum vorherigen Control im Detailview gehen
        '-------------------------------------------
        If Me.DetailView1.SelectedItem Is Me.txtAntennenhöhe AndAlso Not _Bearbeiten_Modus Then
            Me.cmdMessung_StartStop.Focus()

        ElseIf Me.DetailView1.SelectedItem Is Me.txtBemerkungZielpunkt Then
            'Antennenhöhe anzeigen
            Me.txtAntennenhöhe.SetFocus()

        ElseIf Me.DetailView1.SelectedItem Is Me.txtPNR_Absteckung Then
            '-----------------
            ' Absteckung (dynamisches Fenster)
            '-----------------
            cmdAbsteckung_Abbrechen.Focus()
            cmdAbsteckung_Abbrechen.Focus()


        ElseIf Me.DetailView1.SelectedItem Is Me.txtAbsteckung_Antennenhöhe Then
            Me.cmdMessung_StartStop_Absteckung.Focus()

        ElseIf Me.DetailView1.SelectedItem Is Me.txtAchsabsteckung_Antennenhöhe Then
            Me.cmdMessung_StartStop_SG.Focus()

        ElseIf Me.DetailView1.SelectedItem Is Me.txtSG_Punkt_A Then
            'hier nicht weiterdrehen
            Me.cmdAchse_Maße.Focus()

        ElseIf Me.DetailView1.SelectedItem Is Me.cmbAchse Then
            'hier nicht weiterdrehen
            Me.cmdSG_Abbrechen.Focus()

        Else
            'normales Vorgehen
            _Verarbeite_Tastendruck = True
            ' _Verarbeite_Tastendruck is raised only for the duration of the generic backward step
            ' and lowered right after it.
            Funktionen.Detailview_Focus_NächstesControl(Me.DetailView1, True, True, False)
            _Verarbeite_Tastendruck = False
        End If


    End Sub

    ''' <summary>
    ''' Searches for a stored point number near the current point's Y/X and puts the chosen number
    ''' into the PNR field, then fills the property fields for that point and moves focus to Hinzu.
    ''' </summary>
    Private Sub PNR_Suchmessung()
        'Punktnummer im Umkreis der aktuellen Messung suchen und übernehmen
        '--------------------------
        Try

            ' AndAlso binds tighter than OrElse, so this reads as empty OrElse ("0" AndAlso not
            ' yet searched): an empty PNR always starts a search, while "0" starts one only while
            ' _PNR_Suchmessung_durchgeführt is False.
            If Me.txtPNR_N.Text.Trim = "" OrElse Me.txtPNR_N.Text.Trim = "0" AndAlso Not _PNR_Suchmessung_durchgeführt Then

                ' Set before the search so that Nächstes_Control takes its one-time shortcut after
                ' this method.
                _PNR_Suchmessung_durchgeführt = True

                ' Writes the current field values into the list entry without saving, averaging or
                ' recomputing coordinates, so the search below uses the point's already stored
                ' Y/X.
                Angezeigten_GPS_Punkt_in_Liste_aktualisieren(False, False, False, False)

                'Punktnummer im Umkreis suchen
                '-----------------------------
                Dim PNR_Suchmessung As String = Funktionen.PNR_im_Umkreis_suchen_mit_Auswahldialog(_GPS_Punkte(Me.Position_aktuell).Y_Koordinate, _GPS_Punkte(Me.Position_aktuell).X_Koordinate, 0)

                ' An empty result means nothing was chosen in the dialog, which leads to the Else
                ' branch and focus back on the PNR field.
                If PNR_Suchmessung <> "" Then

                    ' A leading N or A is a marker: "A17" stores True in Tag and leaves "17", "N
                    ' 17" stores False and leaves "17". Results without either letter are taken
                    ' unchanged and Tag is left as it was.
                    If PNR_Suchmessung.StartsWith("N") OrElse PNR_Suchmessung.StartsWith("A") Then
                        'Kennzeichen merken
                        Me.txtPNR_N.Tag = PNR_Suchmessung.StartsWith("A")
                        'PNR um das N oder A-Kennzeichen bereinigen
                        PNR_Suchmessung = PNR_Suchmessung.Substring(1).Trim
                    End If

                    'Suchmessung: PNR übernehmen
                    Me.txtPNR_N.Value = PNR_Suchmessung

                    'Neupunktnummer überprüfen
                    Me.Neupunktnummer_vorhanden_prüfen(Me.txtPNR_N.Text, Me.cmdPNR_N)
                    'Eigenschaften für erkannten Punkt vorbelegen (z.B. Referenzierung)
                    Funktionen.PNR_Eigenschaftsfelder_vorbelegen(Me.txtPNR_N.Value, Me.txtPNR_N.Tag, Me.txtSY, Me.txtABM, Me.cmbOA, Me.txtGST, Me.txtKST, Me.txtDES)
                    Funktionen.Beziehung_SY_Bemerkung(Me.txtSY, Me.txtBemerkungZielpunkt, True, False, Nothing, _GPS_Punkte, Me.Position_aktuell, Nothing)

                    'und Focus auf Hinzu
                    cmdHinzu.Focus()
                Else
                    'sonst zurück auf PNR
                    Me.DetailView1.SelectedItem = Me.txtPNR_N
                    Me.DetailView1.Focus()
                    Me.txtPNR_N.SetFocus()
                End If

            End If

        Catch ex As Exception
            ' Any exception is only reported; _PNR_Suchmessung_durchgeführt stays True if it was
            ' set before the failure.
            Funktionen.Fehlerdialog(ex, "Fehler beim Suchen der nächsten PNR!")
        End Try
    End Sub

#End Region


#Region "GPS-Berechnung"


    ''' <summary>
    ''' Y and X are copied from the GPS position. Z = GPS height - antenna height - GPS_Höhenoffset,
    ''' then minus the geoid undulation when requested. Example: 350.000 - 2.000 - 0.000 - 47.500 =
    ''' 300.500. The undulation is cached on the point: it is looked up only while it is 0.
    ''' </summary>
    Private Shared Sub ermittle_Koordinaten_aus_GPS_Messung(ByRef Punkt As GPS_Punkt, ByVal Antennenhöhe As Double, ByRef Y As Double, ByRef X As Double, ByRef Z As Double, Optional ByVal Geoidundulation_anbringen As Boolean = True)
        'Koordinaten aus der GPS-Messung mit Antennenhöhe und Höhenoffset ermitteln
        '---------------------------------------------------------------------------

        X = Punkt.X_Koordinate_GPS
        Y = Punkt.Y_Koordinate_GPS
        Z = Punkt.Z_Koordinate_GPS - Antennenhöhe - CDbl(Globale_Objekte.Parameter.GPS_Höhenoffset)

        'Geoid-Undulation ggf. anbringen
        '---------------------------------------
        If Geoidundulation_anbringen Then

            'Geoidundulation abfragen
            '------------------------
            If Punkt.Geoidundulation = 0 Then
                ' When the geoid database is closed it is opened for this single lookup and closed
                ' again. When a caller already opened it, as Initialisiere_Berechnung does around
                ' a full recalculation, it is left open.
                If Not Geoid_Höhen_SQLite.Geoid_DB_geöffnet Then
                    Geoid_Höhen_SQLite.Geoid_DB_öffnen(Nothing)
                    'aktuellen Geoidfaktor ermitteln
                    Punkt.Geoidundulation = Geoid_Höhen_SQLite.Geoid_Höhe(Punkt.Y_Koordinate_GPS, Punkt.X_Koordinate_GPS, False)
                    Geoid_Höhen_SQLite.Geoid_DB_schließen()
                Else
                    'aktuellen Geoidfaktor ermitteln
                    Punkt.Geoidundulation = Geoid_Höhen_SQLite.Geoid_Höhe(Punkt.Y_Koordinate_GPS, Punkt.X_Koordinate_GPS, False)
                End If
            End If

            'Berechnung
            '----------------
            Z = Z - Punkt.Geoidundulation
        End If

    End Sub

    ''' <summary>
    ''' Builds a new point tP from the form fields plus the list entry at Position_aktuell and
    ''' replaces the entry with it. Optionally it recomputes coordinates first. Afterwards it checks
    ''' averaging, shows target/actual differences, checks control points and saves the point.
    ''' Punktspeicher_updaten and Mittelungsabfrage_ggf_anzeigen switch off saving and averaging, as
    ''' PNR_Suchmessung does.
    ''' </summary>
    Private Sub Angezeigten_GPS_Punkt_in_Liste_aktualisieren(Optional ByVal Punktspeicher_updaten As Boolean = True, Optional ByVal Mittelungsabfrage_ggf_anzeigen As Boolean = True, Optional ByVal Neuberechnung_läuft As Boolean = False, Optional ByVal Koordinaten_neu_berechnen As Boolean = True)
        'aktuellen GPSPunkt in Liste aktualisieren
        '-----------------------------------------

        'Mittelungs-flag
        Dim MittelungPNR As Boolean


        'TempGPS-Punkt
        '-------------
        Dim tP As New GPS_Punkt : tP.PNR = Me.txtPNR_N.Value : If tP.PNR Is Nothing Then tP.PNR = "0"

        'statisch übernehmen
        '----------------------
        tP.SY = Me.txtSY.Value
        tP.ABM = Me.txtABM.Value
        tP.OA = Me.cmbOA.Value
        tP.OA_SelectedIndex = Me.cmbOA.SelectedIndex
        tP.GST = Me.txtGST.Value
        tP.DES = Me.txtDES.Value
        tP.KST = Me.txtKST.Value
        tP.SH = Me.txtSH.Value

        'Kommentar_TextBox und Punktcode_ComboBox nach Liste
        '------------------------------
        tP.Bemerkung = Me.txtBemerkungZielpunkt.Value
        ' The point code comes from the combobox, not from the list entry, so a changed code in
        ' the form wins.
        tP.Punktcode_SelectedIndex = Punktcode_in_Combobox

        'Jetzt dynamisch übernehmen
        '-------------------------
        tP.Antennenhöhe = Me.txtAntennenhöhe.Value

        'Koordinaten ermitteln
        '---------------------
        If Koordinaten_neu_berechnen Then
            ' Recomputes the entry's Y/X/Z in place from its raw GPS values with the antenna
            ' height from the field, before tP reads them. The reference height difference is then
            ' refreshed and subtracted. Example: Z 300.500 with difference 0.120 gives 300.380.
            ermittle_Koordinaten_aus_GPS_Messung(Me._GPS_Punkte(Me.Position_aktuell), tP.Antennenhöhe, Me._GPS_Punkte(Me.Position_aktuell).Y_Koordinate, Me._GPS_Punkte(Me.Position_aktuell).X_Koordinate, Me._GPS_Punkte(Me.Position_aktuell).Z_Koordinate, Globale_Objekte.Parameter.Geoidundulation_SQLite_anbringen)

            'Höhendifferenz anbringen
            '-------------------
            Höhendifferenz_anhand_Referenzhöhen(False)

            ' A difference of exactly 0 means no correction is applied.
            If Not _letzte_Höhendifferenz = 0 Then
                Me._GPS_Punkte(Me.Position_aktuell).Z_Koordinate -= _letzte_Höhendifferenz
            End If
        End If

        'Anzeige_TempGPS-Punkt
        '------------------------
        tP.X_Koordinate_GPS = Me._GPS_Punkte(Me.Position_aktuell).X_Koordinate_GPS
        tP.Y_Koordinate_GPS = Me._GPS_Punkte(Me.Position_aktuell).Y_Koordinate_GPS
        tP.Z_Koordinate_GPS = Me._GPS_Punkte(Me.Position_aktuell).Z_Koordinate_GPS

        ' Y/X are taken from the list entry as computed (or as stored when no recomputation was
        ' asked for).
        tP.X_Koordinate = Me._GPS_Punkte(Me.Position_aktuell).X_Koordinate
        tP.Y_Koordinate = Me._GPS_Punkte(Me.Position_aktuell).Y_Koordinate

        ' A non-zero SH marks a known height and replaces the computed Z, e.g. SH 301.25 gives Z
        ' 301.25. An SH of 0 always means the computed height is used.
        If tP.SH = 0 Then
            tP.Z_Koordinate = Me._GPS_Punkte(Me.Position_aktuell).Z_Koordinate 'Normalfall
        Else
            tP.Z_Koordinate = tP.SH 'Punktart wurde als Bekannt gekennzeichnet
        End If

        tP.Geoidundulation = Me._GPS_Punkte(Me.Position_aktuell).Geoidundulation
        tP.Bemerkung_intern = Me._GPS_Punkte(Me.Position_aktuell).Bemerkung_intern

        'transformieren
        '---------------
        If Koordinaten_neu_berechnen OrElse Neuberechnung_läuft Then
            ' The transformation acts on tP only, and tP later replaces the entry, so the entry
            ' ends up holding transformed coordinates. It runs only when coordinates were
            ' recomputed here or a recalculation is running (where the caller recomputed them).
            ' Calls with neither flag leave the already transformed values untouched, so they are
            ' not transformed twice.
            If Not Globale_Objekte.Transformationssatz_für_GPS Is Nothing Then
                'transformieren der Koordinaten
                Globale_Objekte.Transformationssatz_für_GPS.Transformiere_Einzelpunkt(tP.X_Koordinate, tP.Y_Koordinate, tP.Z_Koordinate)
            End If
        End If

        ' Quality and measurement metadata (epochs, DOP values, accuracies, satellites, VRS) are
        ' carried over from the entry unchanged.
        tP.BerechnungsschrittID = Me._GPS_Punkte(Me.Position_aktuell).BerechnungsschrittID
        tP.Anzahl_der_Epochen = Me._GPS_Punkte(Me.Position_aktuell).Anzahl_der_Epochen

        tP.Datum = Me._GPS_Punkte(Me.Position_aktuell).Datum

        tP.PDOP = Me._GPS_Punkte(Me.Position_aktuell).PDOP
        tP.HDOP = Me._GPS_Punkte(Me.Position_aktuell).HDOP
        tP.VDOP = Me._GPS_Punkte(Me.Position_aktuell).VDOP

        tP.KQ2D = Me._GPS_Punkte(Me.Position_aktuell).KQ2D
        tP.KQ3D = Me._GPS_Punkte(Me.Position_aktuell).KQ3D
        tP.Genauigkeit_Höhe = Me._GPS_Punkte(Me.Position_aktuell).Genauigkeit_Höhe
        tP.SV = Me._GPS_Punkte(Me.Position_aktuell).SV
        tP.VRS = Me._GPS_Punkte(Me.Position_aktuell).VRS

        'Messdaten leeren
        '------------------------
        Me._GPS_Punkte(Me.Position_aktuell).Messdaten.Clear()
        ' The raw measurement data of the entry being replaced is emptied and its capacity
        ' released; nothing of it is copied into tP.
        Me._GPS_Punkte(Me.Position_aktuell).Messdaten.TrimExcess()

        'Linienerfassung
        '----------------
        For Each Erfassung As Linienerfassung In Me._Linienerfassungen
            ' A line capture without a line function also loses its arc function, so an arc never
            ' remains without a line.
            If Erfassung.Linienfunktion = Linienerfassung.eLinienfunktion.ohne Then
                Erfassung.Bogenfunktion = Linienerfassung.eBogenfunktion.ohne
            End If
        Next

        tP.Linienerfassungen = Me._Linienerfassungen

        'Fotoinformation abgleichen
        '--------------------------
        tP.Foto_Dateinamen.Clear()
        ' Cleared before adding, so the point holds exactly the form's current photo list rather
        ' than an accumulated one.
        tP.Foto_Dateinamen.AddRange(Me._Foto_Dateinamen)

        'Schrägmessung_durchgeführt
        '------------------------
        tP.Schrägmessung_durchgeführt = Me._Schrägmessung_durchgeführt


        'temporären Records in Liste übertragen
        '--------------------------------------
        Me._GPS_Punkte(Me.Position_aktuell) = tP


        'Punkt für Speicher nachführen
        '-----------------------------
        tP = Me._GPS_Punkte(Me.Position_aktuell)

        'Mittelungsfunktion
        '------------------
        If Mittelungsabfrage_ggf_anzeigen Then
            ' The averaging result decides three things below: an early exit on cancellation,
            ' suppression of the target/actual message, and the flag passed when saving.
            MittelungPNR = GPS_Punkte_Mittelung_prüfen(tP.PNR)
        End If


        'Ergebnis der Mittelung verarbeiten
        '----------------------------------
        If MittelungPNR Then
            ' When averaging applied and the re-evaluation was cancelled, the method ends here and
            ' skips the checks, the save and the height difference update. Punkte_neu_berechnen
            ' reads the same property to stop its loop.
            If Neuauswertung_wurde_abgebrochen Then
                Exit Sub
            Else
                'übernehmen
                tP.Punktcode_SelectedIndex = Me._GPS_Punkte(Me.Position_aktuell).Punktcode_SelectedIndex
            End If
        End If


        'SOLL - IST - Vergleichs-Messages
        If Not MittelungPNR AndAlso _
           Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung AndAlso _
           (_Bearbeiten_Automatik_mit_Info OrElse Not _Bearbeiten_Modus) AndAlso _
            (tP.X_Koordinate <> 0 OrElse tP.Y_Koordinate <> 0) Then


            ' Only for non-averaged new determinations with a non-zero position, in interactive
            ' mode or automatic mode with info. No message is shown when the averaging query was
            ' switched off.
            If Mittelungsabfrage_ggf_anzeigen Then

                Dim Punkt_zu_PNR As Punkt
                'Neupunkt: bekannte Daten ermitteln
                Punkt_zu_PNR = Funktionen.Ermittle_Punkt_zu_PNR(tP.PNR, -1)


                ' Continues only when a stored point with this PNR exists and it has an old
                ' position or an old height in the configured LST/HST systems.
                If Not Punkt_zu_PNR Is Nothing Then

                    Dim Lage_2D_Alt As Lage = Nothing
                    Dim Höhe_Alt As Höhe = Nothing

                    'Lage_H1 - das ausgehende Lagefestpunktsystem
                    'Höhe_H1 - das ausgehende Höhensystem
                    Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt_zu_PNR, Lage_2D_Alt, Höhe_Alt, _
                                                                               Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, _
                                                                               False, True, True)


                    If Not Lage_2D_Alt Is Nothing OrElse Not Höhe_Alt Is Nothing Then


                        'Koordinaten zuteilen
                        'NEU
                        '---------------------
                        Dim Lage_2D_Neu As Lage = Nothing
                        Dim Höhe_Neu As Höhe = Nothing
                        Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Punkt_zu_PNR, Lage_2D_Neu, Höhe_Neu, _
                                                                                   Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, _
                                                                                   False, True, True)


                        'Differenzen anhand Soll-Koordinaten anbringen
                        '---------------------------------------------
                        Dim Kontrolle As Boolean = False


                        ' Kontrolle stays False only when stored new values exist and equal the
                        ' rounded measured ones. Both conditions must hold: the new position
                        ' matches in X and Y, and the new height matches Z. Example: stored Y
                        ' 1000.050 against measured 1000.050, with equal X and height, shows no
                        ' message; any missing new value or any mismatch shows it.
                        If Not Lage_2D_Neu Is Nothing Then
                            'Soll-Koordinaten vorhanden

                            If Lage_2D_Neu.X <> Global.NorbeTia.Basis.Funktionen.fns(tP.X_Koordinate) OrElse Lage_2D_Neu.Y <> Global.NorbeTia.Basis.Funktionen.fns(tP.Y_Koordinate) Then
                                Kontrolle = True
                            End If
                        Else
                            Kontrolle = True
                        End If

                        If Not Kontrolle AndAlso Not Höhe_Neu Is Nothing Then

                            If Global.NorbeTia.Basis.Funktionen.fns(Höhe_Neu.ci) <> Global.NorbeTia.Basis.Funktionen.fns(tP.Z_Koordinate) Then
                                Kontrolle = True
                            End If

                        Else
                            Kontrolle = True
                        End If

                        If Kontrolle Then

                            ' DiffY is built from the X coordinates and DiffX from the Y
                            ' coordinates, and the message swaps them back, so the "ΔY" line shows
                            ' the Y difference. A missing old value leaves the full measured
                            ' coordinate as the difference.
                            Dim DiffY, DiffX, DiffZ As Double
                            Dim DiffStr As Double
                            Dim Message As String

                            'Y-Diff zu ALT
                            '---------------
                            DiffY = tP.X_Koordinate
                            If Not Lage_2D_Alt Is Nothing Then
                                DiffY -= Lage_2D_Alt.X
                            End If

                            'X-Diff zu ALT
                            '---------------
                            DiffX = tP.Y_Koordinate
                            If Not Lage_2D_Alt Is Nothing Then
                                DiffX -= Lage_2D_Alt.Y
                            End If

                            'Höhen-Diff zu ALT
                            '-----------------
                            DiffZ = tP.Z_Koordinate
                            If Not Höhe_Alt Is Nothing Then
                                DiffZ -= Höhe_Alt.ci
                            End If


                            'Vorzeichen umkehren
                            '----------------------------
                            DiffY = DiffY * -1 : DiffX = DiffX * -1 : DiffZ = DiffZ * -1

                            'Strecke S berechnen
                            '-------------------
                            Dim DiffY2 As Double = DiffY
                            ' The sign flip above makes the shown values old minus measured, e.g.
                            ' measured Y 1000.050 and old 1000.000 show ΔY -0.050. S is the
                            ' horizontal length, divided by Rechenparameter.QStr. Example: ΔY
                            ' 0.030 and ΔX 0.040 give 0.050 before that division. A zero DiffY is
                            ' replaced by 1e-17, which changes the sum only negligibly.
                            If DiffY2 = 0 Then DiffY2 = 1.0E-17
                            DiffStr = Math.Sqrt((DiffX * DiffX) + (DiffY2 * DiffY2)) / Global.NorbeTia.Formeln.Rechenparameter.QStr

                            Message = "Differenzen zu PNR " & tP.PNR & Environment.NewLine & Environment.NewLine & _
                                        "ΔY: " & Global.NorbeTia.Basis.Funktionen.fns(DiffX).ToString("0.000") & Environment.NewLine & _
                                        "ΔX: " & Global.NorbeTia.Basis.Funktionen.fns(DiffY).ToString("0.000") & Environment.NewLine & _
                                        "ΔZ: " & Global.NorbeTia.Basis.Funktionen.fns(DiffZ).ToString("0.000") & Environment.NewLine & Environment.NewLine & _
                                        " S: " & Global.NorbeTia.Basis.Funktionen.fns(DiffStr).ToString("0.000")

                            ' Interactive mode shows a plain OK message. Automatic mode with info
                            ' offers a choice list, and any choice other than the first switches
                            ' info off for the rest of the run. That affects later points and the
                            ' control point check, and it is what Initialisiere_Berechnung returns
                            ' through Infos_Ausgeben.
                            If Not _Bearbeiten_Automatik_mit_Info Then
                                Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen(Message, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                            Else
                                If Funktionen.Messagebox_mit_Auswahlliste_anzeigen(Message, _
                                                            0, _
                                                            {frmMesswerte_Editieren.msgtxt_Button_OK, frmMesswerte_Editieren.msgtxt_Button_OK_ohne_weitere_Abfragen}, _
                                                            -1) <> 0 Then
                                    _Bearbeiten_Automatik_mit_Info = False
                                End If
                            End If


                        End If
                    End If


                End If

            End If

        End If

        'Kontrollpunkt-Check
        '--------------------------
        Select Case Punktcode_in_Combobox
            ' For the three control point codes the differences are checked under the same mode
            ' rule as the message above, and the info flag is passed along.
            Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt, _
                Berechnungsschritt.mögliche_Punktcodes.Abmarkungskontrolle, _
                Berechnungsschritt.mögliche_Punktcodes.GNSS_Kontrolle
                If _Bearbeiten_Automatik_mit_Info OrElse Not _Bearbeiten_Modus Then
                    Funktionen.Kontrollpunkt_Differenzen_prüfen(tP.PNR, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, tP.Y_Koordinate, tP.X_Koordinate, tP.Z_Koordinate, _Bearbeiten_Automatik_mit_Info)
                End If
        End Select


        'im Punktspeicher updaten
        '-------------------------
        If Punktspeicher_updaten AndAlso tP.PNR <> "" AndAlso tP.PNR <> "0" Then
            ' Saved only with a real point number, so an empty PNR or "0" never reaches the point
            ' store; the averaging result travels along.
            Punkt_im_Punktspeicher_speichern(tP, MittelungPNR)
        End If

        'Höhendifferenz ermitteln für spätere Anzeige
        '--------------------------------------------
        If Not Neuberechnung_läuft Then
            ' Skipped during a recalculation because Punkte_neu_berechnen computes the height
            ' difference once before its loop.
            Höhendifferenz_anhand_Referenzhöhen(Not Nicht_Speichern)
        End If


    End Sub

    ''' <summary>
    ''' True when _Nicht_Speichern is set. Otherwise it is True only in manual edit mode: edit
    ''' without automatic gives True, edit with automatic gives False, and outside edit mode it is
    ''' False.
    ''' </summary>
    Private ReadOnly Property Nicht_Speichern() As Boolean
        Get
            'Verwendung: nach Verstellen von Koordinaten, um ggf. eine neue Referenz auszuwählen, das Speichern jedoch abzubrechen

            If _Nicht_Speichern Then
                Return True
            Else
                Return _Bearbeiten_Modus And Not _Bearbeiten_Automatikmodus
            End If
        End Get
    End Property

    ''' <summary>
    ''' Initialisiere Berechnung zum Bearbeiten
    ''' </summary>
    ''' <param name="Berechnung_zum_Bearbeiten"></param>
    ''' <remarks></remarks>
    Public Sub Initialisiere_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung, ByVal Automatik As Boolean, ByRef Infos_Ausgeben As Boolean)
        ' Remembers whether a wait cursor was already showing, so the default cursor is restored
        ' at the end only when this method set the wait cursor itself.
        Dim MyWaitCursor As Boolean = (System.Windows.Forms.Cursor.Current Is System.Windows.Forms.Cursors.WaitCursor)
        If Not MyWaitCursor Then Call Funktionen.Cursor_Waitcursor()


        'Bearbeitungsmodus merken
        '-------------------------
        _Bearbeiten_Modus = True
        _Berechnung_zum_Bearbeiten = Berechnung_zum_Bearbeiten
        _Bearbeiten_Automatikmodus = Automatik
        ' Info output is possible only in automatic mode; in manual edit mode it is always off.
        _Bearbeiten_Automatik_mit_Info = If(Automatik, Infos_Ausgeben, False)

        'colorieren
        '-----------
        Me.DetailView1.BackgroundImage = Globale_Objekte.Image_Korrekturmodus

        'Punktcodes ergänzen
        '--------------------
        Call Funktionen.Combobox_optionale_Punktcodes_ergänzen(Me.cmbPunktcode, Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen, 1)

        'Punkte Leeren
        '--------------
        Me.Leeren(False)
        ' The form and the point list are emptied so the loaded steps replace earlier points
        ' instead of being appended; the count and the last height difference start from zero.
        _GPS_Punkte.Clear() : _GPS_Punkte.TrimExcess()
        Anzahl_Punkte_berechnet = 0

        'Höhendifferenzen zurücksetzen
        '------------------------------
        _letzte_Höhendifferenz = 0

        If Not Globale_Objekte.myfrmTransformation Is Nothing Then
            Globale_Objekte.myfrmTransformation.Neuauswertung_wurde_abgebrochen = False
        End If


        'Achsen laden, falls noch nicht bekannt
        '-----------------------------------------
        If _Achsabsteckung_Achsen Is Nothing Then
            ' The axis list is loaded only the first time, while _Achsabsteckung_Achsen is still
            ' Nothing.
            Call cmbAchse.Clear()
            Call Funktionen.Achsabsteckung_Achsen_auflisten(cmbAchse, _Achsabsteckung_Achsen)
        End If

        'Berechnung aus Datenbank laden
        '-----------------------
        Dim Count As Integer
        Dim Mengenzähler As Integer

        Dim Progresscontrol As ctrlBitteWarten = Nothing

        If Not Automatik Then

            Count = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritteAnzahl(Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen)

            ' A progress display appears only in interactive mode with more than 100 GPS points.
            If Count > 100 Then
                Progresscontrol = New ctrlBitteWarten

                Progresscontrol.Starten(Globale_Objekte.myfrmMesswerteEditieren, Count, "lese GPS-Punkte", "Bitte warten...", False, False)
            End If

        End If

        ' Steps are processed in the order returned: the starting values step is read and kept,
        ' GPS steps are appended to the list in sequence, and any other step type is ignored.
        Dim Berechnungsschritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)
        Dim GPS_Punkt As GPS_Punkt

        For i As Integer = 0 To Berechnungsschritte.Count - 1

            Select Case Berechnungsschritte(i).Typ
                Case Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen_Ausgangswerte
                    '----------------------
                    'Ausgangswerte
                    '----------------------
                    Me.Lese_Berechnungsschritt_Ausgangswerte(Berechnungsschritte(i))
                    _Berechnung_Ausgangswerte = Berechnungsschritte(i)


                Case Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen
                    '-------------------
                    'GPS-Punkte
                    '-------------------

                    GPS_Punkt = Me.Lese_Berechnungsschritt_GPS_Punkt(Berechnungsschritte(i))
                    _GPS_Punkte.Add(GPS_Punkt)

                    'Fortschrittsbalken
                    '--------------
                    If Not Progresscontrol Is Nothing Then
                        Mengenzähler += 1
                        ' Progress is reported in batches of 5. With 103 points, 20 steps of 5 are
                        ' reported and the last 3 are not passed on before the display stops.
                        If Mengenzähler >= 5 Then
                            Call Progresscontrol.PerformStep(Mengenzähler)
                            Mengenzähler = 0
                        End If
                    End If

            End Select

        Next

        If Not Progresscontrol Is Nothing Then
            'Fortschrittsbalken beenden
            '----------------
            Call Progresscontrol.Stoppen()
            Progresscontrol.Dispose()
        End If

        'Höhendifferenz ermitteln für spätere Anzeige
        '--------------------------------------------
        Dim Höhendifferenz As Double = Höhendifferenz_anhand_Referenzhöhen(False)

        ' Double.MinValue marks a faulty database. Edit mode is then left and the background image
        ' removed, while the loaded points stay in the list. Infos_Ausgeben still returns the
        ' current info flag.
        If Höhendifferenz = Double.MinValue Then
            'Datenbank fehlerhaft
            _Berechnung_zum_Bearbeiten = Nothing
            _Berechnung_Ausgangswerte = Nothing
            _Bearbeiten_Modus = False
            _Bearbeiten_Automatikmodus = False

            _Berechnung_zum_Bearbeiten = Nothing

            Me.DetailView1.BackgroundImage = Nothing

            Infos_Ausgeben = _Bearbeiten_Automatik_mit_Info

        Else

            ' The last loaded point becomes current. An empty calculation gets one blank point, so
            ' Position_aktuell always indexes a valid entry.
            If _GPS_Punkte.Count > 0 Then
                Me.Position_aktuell = _GPS_Punkte.Count - 1
            Else
                _GPS_Punkte.Add(New GPS_Punkt)
                Me.Position_aktuell = 0
            End If

            'Punkt anzeigen
            '--------------
            Call Me.Aktuellen_GPS_Punkt_anzeigen(False)

            Me.DetailView1.CurrentPageIndex = 1

            'Focus
            '---------------
            Me.cmdHinzu.Focus()
            '--------------


            'Automatikmodus
            '-------------
            If Automatik Then
                'Geoid-DB (re)öffnen
                Geoid_Höhen_SQLite.Geoid_DB_öffnen(Nothing)
                ' The geoid database stays open for the whole recalculation, so the lookups in
                ' Punkte_neu_berechnen and in ermittle_Koordinaten_aus_GPS_Messung use the open
                ' connection. Afterwards edit state is reset as in the error case.
                Punkte_neu_berechnen(True)
                Geoid_Höhen_SQLite.Geoid_DB_schließen()
                _Berechnung_zum_Bearbeiten = Nothing
                _Berechnung_Ausgangswerte = Nothing
                _Bearbeiten_Modus = False
                _Bearbeiten_Automatikmodus = False

                _Berechnung_zum_Bearbeiten = Nothing

                Me.DetailView1.BackgroundImage = Nothing

                Infos_Ausgeben = _Bearbeiten_Automatik_mit_Info

            End If

        End If


        If Not MyWaitCursor Then Call Funktionen.Cursor_Default()
    End Sub


#Region "Neuberechnung / Neukalkulation"

    ''' <summary>
    ''' Shows each point in turn so the form fields hold that point's values, which the update reads
    ''' back. The geoid undulation is always looked up anew here, replacing any cached value, and
    ''' the coordinates are recomputed. The point is then passed to the update with
    ''' Neuberechnung_läuft True, so the transformation runs, and Koordinaten_neu_berechnen False,
    ''' so the computation is not repeated.
    ''' </summary>
    Private Sub Punkte_neu_berechnen(Optional ByVal Höhendifferenz_neu_berechnen As Boolean = True)
        'Punkte neu berechnen bei z.B. Referenzhöhen oder Transformationsparameteränderung
        '---------------------------------------------------------------------------------
        Me.DetailView1.SuspendRedraw()

        If Höhendifferenz_neu_berechnen Then
            Höhendifferenz_anhand_Referenzhöhen(False)
        End If

        Dim Position_aktuell_gemerkt As Integer = Me.Position_aktuell

        ' All saves of the loop run in one transaction. The commit follows the Try block, so it is
        ' reached also after a reported error or a cancelled loop.
        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()

        Try

            For i As Integer = 0 To _GPS_Punkte.Count - 1
                'mit neuen Transformationsparametern auswerten

                Me.Position_aktuell = i
                Me.Aktuellen_GPS_Punkt_anzeigen(True)

                'Geoid-Undulation ermitteln
                Me._GPS_Punkte(Me.Position_aktuell).Geoidundulation = Geoid_Höhen_SQLite.Geoid_Höhe(Me._GPS_Punkte(Me.Position_aktuell).Y_Koordinate_GPS, Me._GPS_Punkte(Me.Position_aktuell).X_Koordinate_GPS, False)

                'Koordinaten ermitteln
                ermittle_Koordinaten_aus_GPS_Messung(Me._GPS_Punkte(Me.Position_aktuell), Me.txtAntennenhöhe.Value, Me._GPS_Punkte(Me.Position_aktuell).Y_Koordinate, Me._GPS_Punkte(Me.Position_aktuell).X_Koordinate, Me._GPS_Punkte(Me.Position_aktuell).Z_Koordinate, Globale_Objekte.Parameter.Geoidundulation_SQLite_anbringen)

                If Not _letzte_Höhendifferenz = 0 Then
                    Me._GPS_Punkte(Me.Position_aktuell).Z_Koordinate -= _letzte_Höhendifferenz
                End If


                'Punkt_intern berechnen
                Call Angezeigten_GPS_Punkt_in_Liste_aktualisieren(True, True, True, False)

                ' A cancelled re-evaluation, for example from the averaging step, stops the loop;
                ' the remaining points keep their previous values.
                If Neuauswertung_wurde_abgebrochen Then
                    Exit For
                End If

            Next

        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Neuberechnung der GPS-Punkte!")
        End Try


        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()

        ' Restores the point that was current before the loop and shows it again, because the loop
        ' left the last processed point in the fields.
        Me.Position_aktuell = Position_aktuell_gemerkt
        Call Me.Aktuellen_GPS_Punkt_anzeigen(False)


        Me.DetailView1.ResumeRedraw()

    End Sub

#End Region


#End Region

End Class
