' Keeps the GPS status icons and quality readouts of the measurement form current, and starts or
' stops a stakeout measurement. GPS_Status_anzeigen reads the newest cached epoch and derives a
' satellite count, the worst DOP, a coordinate quality and a fix code from 0 to 3. It hands these
' to the Zeige_ helpers, which pick an icon by Skalierungsfaktor_X and copy it to the matching
' pictures on the other pages. It compares against the _letzte_/_letzter_ fields and
' _GPS_Status_Ausgangswerte_angezeigt so that it redraws only on change, which is why those fields
' are written at its end. The stakeout button handler toggles Messung_läuft, clears the _Messung_
' collections on start and, on stop, evaluates them and shows the distance and height difference
' to the target point.
Option Strict Off
Option Explicit On

Imports NorbeTia.GPS

Partial Public Class frmGPS_Messung

    Inherits MideVo_Controls.Form


#Region "GPS-Verbindungs- status"

    ''' <summary>
    ''' Hier wird der GPS Verbindungsstatus angezeigt
    ''' </summary>
    Private Sub GPS_Status_anzeigen()

        ' Assigning Nothing to these value types gives their defaults, so both satellite counters
        ' start at 0, which the += accumulation below relies on, and the flags start as False.
        Dim AnzahlSatelliten As Integer = Nothing
        Dim AnzahlSatelliten_verwendet As Integer = Nothing
        Dim GPS_Datensatz_aktuell As GPS_Epoche = Nothing
        Dim PDOP_Maximal As Double = Nothing
        Dim i As Integer = Nothing
        Dim PDOP_Wert As Double = Nothing
        Dim KQ_Maximal As Double = Nothing
        Dim Fix_Status As Integer = Nothing
        Dim Uhr_verborgen As Boolean = Nothing

        ' Zeige_Libelle runs before anything else. Its result later decides whether the fix icon
        ' may be redrawn, and a True value also forces the connection status refresh near the end.
        Uhr_verborgen = Zeige_Libelle()

        'Versuchen, Daten aus der GPS-Cache-Liste zu holen
        'Vergl. Anzahl-Satelliten-Anzeige im Hauptbildschirm
        GPS_Datensatz_aktuell = Nothing
        ' Without an active data transfer no epoch is read, so every readout below falls to its
        ' empty state: 0 satellites, "-" for DOP and quality, and fix code 3.
        If _GPS_Daten_Übertragung_aktiv Then
            GPS_Datensatz_aktuell = Global.NorbeTia.GPS.Funktionen.Hole_aktuellste_Epoche_aus_Cache(_GPS_Daten)
        End If

        ' Epochs whose first GSA record is more than 15 seconds old are treated as absent.
        ' Example: a GSA time of 10:00:00 with Now at 10:00:16 gives DateDiff 1 > 0, so the epoch
        ' is dropped; at 10:00:15 the difference is 0 and the epoch is kept.
        If GPS_Datensatz_aktuell IsNot Nothing AndAlso GPS_Datensatz_aktuell.GSA.Count > 0 AndAlso DateDiff(DateInterval.Second, GPS_Datensatz_aktuell.GSA.Item(0).Datum_und_Uhrzeit.AddSeconds(15), Now) > 0 Then
            GPS_Datensatz_aktuell = Nothing
        End If

        If GPS_Datensatz_aktuell IsNot Nothing Then
            If GPS_Datensatz_aktuell.GSA.Count > 0 Then
                ' The used satellites come back grouped by constellation, and each group's list
                ' length is what gets counted.
                Dim verwendeteSatelliten As Dictionary(Of GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten, List(Of GPS_Datensatz.GSA.verwendeter_Satellit)) = Global.NorbeTia.GPS.Funktionen.getVerwendeteSatelliten(GPS_Datensatz_aktuell.GSA)
                For Each verwendeteSatellitenArt As KeyValuePair(Of GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten, List(Of GPS_Datensatz.GSA.verwendeter_Satellit)) In verwendeteSatelliten
                    Select Case verwendeteSatellitenArt.Key
                        Case GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GPS
                            ' Only GPS satellites count toward both totals. GLONASS, Galileo and
                            ' BeiDou count only toward the overall total, and any other
                            ' constellation key is ignored.
                            AnzahlSatelliten += verwendeteSatellitenArt.Value.Count
                            AnzahlSatelliten_verwendet += verwendeteSatellitenArt.Value.Count
                        Case GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GLONASS, _
                        GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.Galileo, _
                        GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.BeiDou
                            AnzahlSatelliten += verwendeteSatellitenArt.Value.Count
                    End Select
                Next
            Else
                'Verwendet zuvor ermittelte Satelliten (damit wird verhindert, daß ab Glonass die Sallietenanzahl wieder auf 0 springt)
                AnzahlSatelliten = _letzte_Anzahl_Satelliten_Gesamt
            End If
        Else
            ' Without a usable epoch the count is forced to 0 rather than kept. Only the branch
            ' with an epoch but no GSA records reuses the previous total, and in that branch
            ' AnzahlSatelliten_verwendet stays 0.
            AnzahlSatelliten = 0
            AnzahlSatelliten_verwendet = 0
        End If

        'Satelitensumme anzeigen
        If _letzte_Anzahl_Satelliten_Gesamt <> AnzahlSatelliten OrElse _
        _GPS_Status_Ausgangswerte_angezeigt = False Then
            ' The sum icon is redrawn only when the count changed or on the first call, when
            ' _GPS_Status_Ausgangswerte_angezeigt is still False.
            Zeige_Satelliten_Summe(AnzahlSatelliten)
        End If

        'Fix-Status bestimmen und anzeigen

        'Maximalen Wert der DOPs, KQs bestimmen
        PDOP_Maximal = -1D
        If GPS_Datensatz_aktuell IsNot Nothing Then
            If GPS_Datensatz_aktuell.GSA.Count > 0 Then
                ' Each GSA record of the epoch is visited, and the largest HDOP or PDOP is kept,
                ' so the worst value is shown. Example: PDOP values 1.8 and 2.4 display as "2.4".
                For i = 0 To GPS_Datensatz_aktuell.GSA.Count - 1

                    'PDOP
                    Select Case _GPS_DOP_prüfen_DB
                        Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.HDOP
                            PDOP_Wert = GPS_Datensatz_aktuell.GSA.Item(i).Daten_GSA.HDOP
                            If PDOP_Maximal < PDOP_Wert Then
                                PDOP_Maximal = PDOP_Wert
                            End If

                        Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.PDOP
                            PDOP_Wert = GPS_Datensatz_aktuell.GSA.Item(i).Daten_GSA.PDOP
                            If PDOP_Maximal < PDOP_Wert Then
                                PDOP_Maximal = PDOP_Wert
                            End If

                        Case Else
                            'nicht prüfen

                    End Select

                Next
            End If
        End If

        ' A maximum of 0 or less also counts as not determinable, so a receiver reporting a DOP of
        ' 0 shows "-".
        If PDOP_Maximal <= 0 Then
            'DOP-Wert nicht feststellbar
            txtDOP.Value = "-"
        Else
            'DOP anzeigen
            txtDOP.Value = PDOP_Maximal.ToString("0.0")
        End If

        'DOP-Wert auch in Hochformat und Vermessung anzeigen
        txtDOP_Absteckung.Value = txtDOP.Value
        ' Each DOP field on the other pages mirrors txtDOP.Value, so they always show the same
        ' text as the main field.
        txtDOP_Achsabsteckung.Value = txtDOP.Value
        txtDOP_Hochformat.Value = txtDOP.Value
        txtDOP_Absteckung_Hochformat.Value = txtDOP.Value
        txtDOP_Achsabsteckung_Hochformat.Value = txtDOP.Value
        txtDOP_Antennentest.Value = txtDOP.Value

        'Maximales KQ bestimmen
        If GPS_Datensatz_aktuell IsNot Nothing AndAlso AnzahlSatelliten > 0 Then
            ' Double.MaxValue marks "no quality value". The sources are tried in order GST, then
            ' GGQ, then LLQ, and only the first one present is read, even if it carries no value
            ' for the current mode.
            KQ_Maximal = Double.MaxValue
            ' _GPS_KQ_prüfen_DB selects the 2D value for position only and the 3D value for
            ' position and height; in any other mode the sentinel remains.
            If GPS_Datensatz_aktuell.GST IsNot Nothing Then
                Select Case _GPS_KQ_prüfen_DB
                    Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
                        '2D KErr auslesen
                        KQ_Maximal = GPS_Datensatz_aktuell.GST.Daten_GST.zweiDimensionaleGenauigkeit

                    Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
                        '3D KErr auslesen
                        KQ_Maximal = GPS_Datensatz_aktuell.GST.Daten_GST.dreiDimensionaleGenauigkeit

                    Case Else
                        'nicht prüfen
                End Select
            ElseIf GPS_Datensatz_aktuell.GGQ IsNot Nothing Then
                Select Case _GPS_KQ_prüfen_DB
                    Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
                        '2D KErr auslesen
                        KQ_Maximal = GPS_Datensatz_aktuell.GGQ.Daten_GGQ.Koordinatenqualität_in_Meter_2D

                    Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
                        '3D KErr auslesen
                        KQ_Maximal = GPS_Datensatz_aktuell.GGQ.Daten_GGQ.Koordinatenqualität_in_Meter

                    Case Else
                        'nicht prüfen
                End Select
            ElseIf GPS_Datensatz_aktuell.LLQ IsNot Nothing Then
                Select Case _GPS_KQ_prüfen_DB
                    Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
                        '2D KErr auslesen
                        KQ_Maximal = GPS_Datensatz_aktuell.LLQ.Daten_LLQ.Koordinatenqualität_in_Meter

                    ' LLQ supplies only a horizontal quality, so the same value is used for the 3D
                    ' mode as well.
                    Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
                        'Die 3D-Qualität muss mindestens dem Lagewert entsprechen.
                        'Also KGL = LLQ.
                        KQ_Maximal = GPS_Datensatz_aktuell.LLQ.Daten_LLQ.Koordinatenqualität_in_Meter

                    Case Else
                        'nicht prüfen
                End Select
            End If

            ' The fix code comes from the quality against the configured limit. Example with a
            ' limit of 0.05: 0.03 gives 2 (fix), 0.8 gives 1 (float), 7 gives 0. A remaining
            ' Double.MaxValue lands in code 0 unless the limit itself is that large.
            If KQ_Maximal <= _GPS_KQ_Grenzwert Then
                'Gutes KQ
                Fix_Status = 2
            ElseIf KQ_Maximal < 5 Then
                'Float-Status
                Fix_Status = 1
            Else
                'kein Fix
                Fix_Status = 0
            End If

            ' The sentinel shows as "-". Any real value is shown with three decimals, such as
            ' "0.030".
            If KQ_Maximal = Double.MaxValue Then
                'KQ nicht feststellbar
                txtKQ_2D_3D.Value = "-"
            Else
                'KQ anzeigen
                txtKQ_2D_3D.Value = KQ_Maximal.ToString("0.000")
            End If

        Else
            'keine Satelliten empfangen
            Fix_Status = 3
            'KQ nicht anzeigen
            txtKQ_2D_3D.Value = "-"
        End If

        'KQ-Wert auch in Hochformat und Achsabsteckung anzeigen
        txtKQ_2D_3D_Absteckung.Value = txtKQ_2D_3D.Value
        ' The quality fields on the other pages all copy txtKQ_2D_3D.Value after it has been set
        ' in either branch above.
        txtKQ_2D_3D_Achsabsteckung.Value = txtKQ_2D_3D.Value

        txtKQ_2D_3D_Hochformat.Value = txtKQ_2D_3D.Value
        txtKQ_2D_3D_Absteckung_Hochformat.Value = txtKQ_2D_3D.Value
        txtKQ_2D_3D_Achsabsteckung_Hochformat.Value = txtKQ_2D_3D.Value

        txtKQ_2D_3D_Antennentest.Value = txtKQ_2D_3D.Value

        ' The fix icon is left untouched while Zeige_Libelle returned True. The cached fix code is
        ' still updated at the end, so a change made during that time is not redrawn until the
        ' code changes again.
        If Uhr_verborgen = False Then
            If _letzter_Fix_Status <> Fix_Status OrElse _
            _GPS_Status_Ausgangswerte_angezeigt = False Then
                Zeige_Fix_Status(Fix_Status)
            End If
        End If

        'Onlinestatus bestimmen und anzeigen
        If Not GPS_Antenne Is Nothing Then

            'Antenne
            If (GPS_Antenne.Antenne_verbunden = False AndAlso _
            _Daten_aus_Datei_Testmodus = False AndAlso _
            _GPS_Dummymodus_Daten Is Nothing) = False Then
                ' The antenna counts as online when it reports a connection, when file test mode
                ' is on, or when dummy data is set. Even then it is shown as connected only if the
                ' epoch has a GGA record whose latitude text is not "0".
                If Not GPS_Datensatz_aktuell Is Nothing AndAlso Not GPS_Datensatz_aktuell.GGA Is Nothing AndAlso _
                GPS_Datensatz_aktuell.GGA.Daten_GGA.Breite <> "0" Then
                    Zeige_Verbindung_Antenne(True)
                Else
                    Zeige_Verbindung_Antenne(False)
                End If
            Else
                'Keine Verbindung zur Antenne
                Zeige_Verbindung_Antenne(False)
            End If

            'Datenverbindung
            If (GPS_Antenne.Echtzeitkorrekturen_verbunden = False AndAlso _
            _Daten_aus_Datei_Testmodus = False AndAlso _
            _GPS_Dummymodus_Daten Is Nothing) = False Then
                ' The data link icon shows as connected only while the fix code is 2, even when
                ' correction data is reported as connected.
                Zeige_Verbindung_Daten(Fix_Status = 2)
            Else
                Zeige_Verbindung_Daten(False)
            End If
        Else
            ' Without an antenna object both icons show disconnected.
            Zeige_Verbindung_Antenne(False)
            Zeige_Verbindung_Daten(False)
        End If

        'GSV-Sätze (SkyPlot) laufend neu zeichnen

        'Nur jeden vierten Vorgange durchführen
        _SkyPlot_Aktualisierungsdurchlauf += 1
        ' The counter advances on every call, even while the sky plot is hidden, and is reset only
        ' when a plot is drawn. The plot therefore updates on every fourth call, or at once when
        ' it becomes visible after a long hidden period.
        If CtrlGpsSkyPlot1.Visible AndAlso _SkyPlot_Aktualisierungsdurchlauf >= 4 Then
            _SkyPlot_Aktualisierungsdurchlauf = 0

            Dim plottGSV As New List(Of GPS_Datensatz)
            If GPS_Datensatz_aktuell IsNot Nothing Then
                ' The GSV records of the five newest cached epochs are combined with the current
                ' GSA records into one list, so the plot shows both visible and used satellites.
                Dim epochenCache As List(Of GPS_Epoche) = Global.NorbeTia.GPS.Funktionen.Hole_aktuellste_Epochen_aus_Cache(_GPS_Daten, 5)
                For Each epoche As GPS_Epoche In epochenCache
                    plottGSV.AddRange(epoche.GSV) 'aktuellen Satellitenstand plotten
                Next

                plottGSV.AddRange(GPS_Datensatz_aktuell.GSA) 'aktuellen Satellitenstand plotten
            End If

            ' The plot also receives the current quality and DOP label and value texts and the fix
            ' image, so the fix icon must already be set above.
            CtrlGpsSkyPlot1.PlottGSV(plottGSV, txtKQ_2D_3D.Label, txtKQ_2D_3D.Value, txtDOP.Label, txtDOP.Value, ItemPic_Fix.Image)
            ' The list is emptied and its capacity released once the plot has drawn it.
            plottGSV.Clear()
            plottGSV.TrimExcess()

            DetailView1.Invalidate()
        End If

        'Synchonisierung und Puls
        If DetailView1.CurrentPageIndex <> 2 AndAlso DetailView1.CurrentPageIndex <> 3 Then

            ' On pages 2 and 3 this refresh is skipped. Elsewhere it runs on the first call, while
            ' the Libelle display is active, or when any status differs from the values cached
            ' from the previous call, so it must run before those caches are overwritten below.
            If _GPS_Status_Ausgangswerte_angezeigt = False OrElse _
            Uhr_verborgen = True OrElse _
            _letzte_Anzahl_Satelliten_Gesamt <> AnzahlSatelliten OrElse _
            _letzter_Fix_Status <> Fix_Status OrElse _
            (Not GPS_Antenne Is Nothing AndAlso _letzter_Antennen_Status <> GPS_Antenne.Antenne_verbunden) OrElse _
            (Not GPS_Antenne Is Nothing AndAlso _letzter_Daten_Status <> (GPS_Antenne.Echtzeitkorrekturen_verbunden AndAlso _
            Fix_Status = 2)) Then

                Aktualisiere_GPS_Verbindungsstatus()
                DetailView1.Invalidate()

            End If

        End If

        If Antennentest_läuft Then
            ' While an antenna test runs, the view is repainted on every call, regardless of
            ' changes.
            DetailView1.Invalidate()
        End If

        'Werte zwischenspeichern!
        _letzte_Anzahl_Satelliten_Gesamt = AnzahlSatelliten
        ' The caches are written only after every comparison above, so the next call detects
        ' changes against this call's values.
        _letzter_Fix_Status = Fix_Status
        If Not GPS_Antenne Is Nothing Then
            _letzter_Antennen_Status = GPS_Antenne.Antenne_verbunden
            _letzter_Daten_Status = (GPS_Antenne.Echtzeitkorrekturen_verbunden AndAlso _
            Fix_Status = 2)
        Else
            ' Without an antenna both cached link states become False, matching the disconnected
            ' icons shown above.
            _letzter_Antennen_Status = False
            _letzter_Daten_Status = False
        End If

        'Initiale Statusanzeige sind erfolgt
        _GPS_Status_Ausgangswerte_angezeigt = True

    End Sub

    ''' <summary>
    ''' The fix code indexes one of four status images. Codes 0, 1 and 2 map to no fix, float and
    ''' fix, and every other value, including code 3, shows the "no connection" image.
    ''' </summary>
    Private Sub Zeige_Fix_Status(ByVal Fix As Integer)

        'Fix-Status anzeigen
        If Skalierungsfaktor_X = 1 Then
            ' A scale factor of exactly 1 uses the normal image list; any other factor uses the 64
            ' list.
            Select Case Fix
                Case 0 'Kein Fix
                    ItemPic_Fix.Image = ImageList_FixStatus.Images(enumGPS_Status.kein_Fix)
                Case 1 'Float
                    ItemPic_Fix.Image = ImageList_FixStatus.Images(enumGPS_Status.Float)
                Case 2 'Fix
                    ItemPic_Fix.Image = ImageList_FixStatus.Images(enumGPS_Status.Fix)
                Case Else 'Antenne offline
                    ItemPic_Fix.Image = ImageList_FixStatus.Images(enumGPS_Status.keine_Verbindung)
            End Select
        Else
            Select Case Fix
                Case 0 'Kein Fix
                    ItemPic_Fix.Image = ImageList_FixStatus64.Images(enumGPS_Status.kein_Fix)
                Case 1 'Float
                    ItemPic_Fix.Image = ImageList_FixStatus64.Images(enumGPS_Status.Float)
                Case 2 'Fix
                    ItemPic_Fix.Image = ImageList_FixStatus64.Images(enumGPS_Status.Fix)
                Case Else 'Antenne offline
                    ItemPic_Fix.Image = ImageList_FixStatus64.Images(enumGPS_Status.keine_Verbindung)
            End Select
        End If

        'Fix-Status auch in Hochformat und Achsabsteckung anzeigen
        ItemPic_Fix_Absteckung.Image = ItemPic_Fix.Image
        ' The chosen image is copied to the stakeout, axis stakeout and antenna test pictures.
        ItemPic_Fix_Achsabsteckung.Image = ItemPic_Fix.Image

        ItemPic_Fix_Antennentest.Image = ItemPic_Fix.Image


    End Sub

    ''' <summary>
    ''' The count is used directly as the image index. Counts from 0 to 32 pick their own image, so
    ''' the image lists must hold at least 33 entries, and larger counts show the last image; for
    ''' example, 40 satellites show the same image as the highest entry.
    ''' </summary>
    Private Sub Zeige_Satelliten_Summe(ByVal Anzahl As Integer)

        'Satellitensumme anzeigen
        If Skalierungsfaktor_X = 1 Then
            If Anzahl <= 32 Then
                ItemPic_Satelliten_Summe.Image = ImageList_Sat_S.Images(Anzahl)
            Else
                If Anzahl < 0 Then
                    ItemPic_Satelliten_Summe.Image = ImageList_Sat_S.Images(0)
                Else
                    ItemPic_Satelliten_Summe.Image = ImageList_Sat_S.Images(ImageList_Sat_S.Images.Count - 1)
                End If
            End If
        Else
            If Anzahl <= 32 Then
                ItemPic_Satelliten_Summe.Image = ImageList_Sat_S64.Images(Anzahl)
            Else
                If Anzahl < 0 Then
                    ItemPic_Satelliten_Summe.Image = ImageList_Sat_S64.Images(0)
                Else
                    ItemPic_Satelliten_Summe.Image = ImageList_Sat_S64.Images(ImageList_Sat_S64.Images.Count - 1)
                End If
            End If
        End If

        'Summenstatus auch in Hochformat und Absteckung anzeigen
        ItemPic_Satelliten_Summe_Verbindung.Image = ItemPic_Satelliten_Summe.Image
        ' The sum image is copied to the connection, axis stakeout, stakeout, sky plot and antenna
        ' test pictures.
        ItemPic_Satelliten_Summe_Achsabsteckung.Image = ItemPic_Satelliten_Summe.Image
        ItemPic_Satelliten_Summe_Absteckung.Image = ItemPic_Satelliten_Summe.Image
        ItemPic_Satelliten_Summe_SkyPlot.Image = ItemPic_Satelliten_Summe.Image

        ItemPic_Satelliten_Summe_Antennentest.Image = ItemPic_Satelliten_Summe.Image

    End Sub

    ''' <summary>
    ''' Images 0 and 1 of the connection list are the antenna's connected and disconnected states;
    ''' the data link uses images 2 and 3 of the same list.
    ''' </summary>
    Private Sub Zeige_Verbindung_Antenne(ByVal Verbunden As Boolean)

        'Antennenverbindung anzeigen
        If Skalierungsfaktor_X = 1 Then
            If Verbunden = True Then
                ItemPic_Antennenstatus.Image = ImageList_Verbindung.Images(0)
            Else
                ItemPic_Antennenstatus.Image = ImageList_Verbindung.Images(1)
            End If
        Else
            If Verbunden = True Then
                ' At any scale factor other than 1, the icon is taken from the 32 list instead.
                ItemPic_Antennenstatus.Image = ImageList_Verbindung32.Images(0)
            Else
                ItemPic_Antennenstatus.Image = ImageList_Verbindung32.Images(1)
            End If
        End If

        'AT-Telegrammstatus auch in Hochformat und Absteckung anzeigen
        ItemPic_Antennenstatus_Verbindung.Image = ItemPic_Antennenstatus.Image
        ' The antenna image is copied to the connection, axis stakeout, stakeout, sky plot and
        ' antenna test pictures.
        ItemPic_Antennenstatus_Achsabsteckung.Image = ItemPic_Antennenstatus.Image
        ItemPic_Antennenstatus_Absteckung.Image = ItemPic_Antennenstatus.Image
        ItemPic_Antennenstatus_SkyPlot.Image = ItemPic_Antennenstatus.Image

        ItemPic_Antennenstatus_Antennentest.Image = ItemPic_Antennenstatus.Image

    End Sub

    ''' <summary>
    ''' Images 2 (connected) and 3 (disconnected) are used, sharing the list with the antenna icons.
    ''' </summary>
    Private Sub Zeige_Verbindung_Daten(ByVal Verbunden As Boolean)

        'Datenverbindung anzeigen
        If Skalierungsfaktor_X = 1 Then
            If Verbunden = True Then
                ItemPic_Datenstatus.Image = ImageList_Verbindung.Images(2)
            Else
                ItemPic_Datenstatus.Image = ImageList_Verbindung.Images(3)
            End If
        Else
            If Verbunden = True Then
                ItemPic_Datenstatus.Image = ImageList_Verbindung32.Images(2)
            Else
                ItemPic_Datenstatus.Image = ImageList_Verbindung32.Images(3)
            End If
        End If

        'AT-Telegrammstatus auch in Hochformat und Absteckung anzeigen
        ItemPic_Datenstatus_Verbindung.Image = ItemPic_Datenstatus.Image
        ' The data link image is copied to the same set of pages as the antenna image.
        ItemPic_Datenstatus_Achsabsteckung.Image = ItemPic_Datenstatus.Image
        ItemPic_Datenstatus_Absteckung.Image = ItemPic_Datenstatus.Image
        ItemPic_Datenstatus_SkyPlot.Image = ItemPic_Datenstatus.Image

        ItemPic_Datenstatus_Antennentest.Image = ItemPic_Datenstatus.Image

    End Sub


#End Region 'GPS-Verbindungsstatus


#Region "Absteckung"

    ''' <summary>
    ''' One button toggles the stakeout measurement, and its current state is read from
    ''' Messung_läuft. Starting requires target coordinates, may save or discard values left from
    ''' another point, clears the accumulated records and checks the license and the data link.
    ''' Stopping evaluates the collected GGA records and shows the horizontal and height difference
    ''' to the target.
    ''' </summary>
    Private Sub cmdMessung_StartStop_Absteckung_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim Messung_starten As Boolean = Nothing
        Dim Mess_Antwort As Integer = Nothing
        Dim Nebenpunkt_Nummer_zwischenspeicher As String = Nothing
        Dim l_Differenz As Double = Nothing
        Dim Abstecken_Nebenpunkt_Y As Double = Nothing
        Dim Y_Messung_Lage As Double = Nothing
        Dim X_Messung_Lage As Double = Nothing
        Dim Z_Messung As Double = Nothing
        Dim Geoidundulation As Double = Nothing

        '******************************************************************
        '(so kann auch die Nachmessung unterbrochen werden)
        If _Nachmessung_läuft = True Then
            'Nachmessung unterbrechen
            Messung_läuft = False
            ' While a re-measurement runs, a click only clears Messung_läuft and returns, so none
            ' of the start or stop handling below runs.
            Exit Sub
        End If
        '******************************************************************

        'Messung starten oder stoppen
        If Messung_läuft = False Then
            ' Before a start, both the target point and its position must exist. A blank or "0"
            ' point number first triggers a search measurement, and the check is then repeated.
            If _Absteckpunkt Is Nothing OrElse _Absteckpunkt_Lage Is Nothing Then
                If txtPNR_Absteckung.Text.Trim = "" OrElse txtPNR_Absteckung.Text.Trim = "0" Then
                    'Zielpunkt suchen, falls keine Punktnummer eingegeben wurde
                    PNR_Suchmessung_Absteckung()
                    cmdMessung_StartStop_Absteckung.Focus()
                End If
                'Wenn Absteckung, dann müssen Soll-wert vorhanden sein
                If _Absteckpunkt Is Nothing OrElse _Absteckpunkt_Lage Is Nothing Then
                    Messagebox_mit_Standardbuttons_anzeigen("Keine Koordinaten zum Absteckpunkt vorhanden!", _
                    MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    txtPNR_Absteckung.SetFocus()
                    Exit Sub
                End If
            End If
        End If

        ' The button toggles, so a start is requested exactly when no measurement is running.
        Messung_starten = Not Messung_läuft

        ' The prompt appears only if a previous stakeout left values for a different point number;
        ' with no earlier point or the same number, no question is asked.
        If Messung_starten AndAlso _zuletzt_gemessene_PNR_Absteckung <> "" AndAlso _
        _zuletzt_gemessene_PNR_Absteckung.Trim <> txtPNR_Absteckung.Text.Trim Then
            'Meßwerte zu anderem Punkt vorhanden
            Mess_Antwort = Messagebox_mit_Auswahlliste_anzeigen("Meßwerte zu PNR " & _zuletzt_gemessene_PNR_Absteckung & " vorhanden!", _
            2, New String() {"Meßwerte speichern", "Meßwerte verwerfen", "Abbrechen"}, -1)

            Select Case Mess_Antwort
                Case 0 'Meßwerte Speichern
                    ' To save the old values, the field briefly holds the old point number during
                    ' the transfer, then gets back the number the user entered. A failed transfer
                    ' restores it and aborts the start.
                    Nebenpunkt_Nummer_zwischenspeicher = txtPNR_Absteckung.Text.Trim
                    txtPNR_Absteckung.Value = _zuletzt_gemessene_PNR_Absteckung
                    If Not Aktuelle_Absteckung_zu_Zielpunkten_übertragen(True) Then
                        txtPNR_Absteckung.Value = Nebenpunkt_Nummer_zwischenspeicher
                        Exit Sub
                    End If

                    txtPNR_Absteckung.Value = Nebenpunkt_Nummer_zwischenspeicher

                Case 1 'Meßwerte Verwerfen

                Case 2 ' Abbrechen
                    ' Cancel puts the previous point number back into the field and abandons the
                    ' start.
                    txtPNR_Absteckung.Value = _zuletzt_gemessene_PNR_Absteckung
                    txtPNR_Absteckung.SetFocus()
                    Exit Sub
            End Select

        End If

        If Messung_starten Then
            'Messung starten!

            'Messwerte löschen
            _Messung_letzter_GGA_Satz = Nothing
            ' All accumulated records and the running maxima are reset so the new measurement
            ' starts from zero.
            _Messung_GGA.Clear()
            _Messung_LLQ.Clear()
            _Messung_GGQ.Clear()
            _Messung_GSA.Clear()
            _Messung_GST.Clear()
            _Messung_SV = 0
            _Messung_max_KQ = 0
            _Messung_max_DOP = 0
            _Messung_max_Abweichung_Epochen = 0
            _Messung_max_Abweichung_Mittel = 0
            _Messung_letzte_BasisStation = ""

            'Bei neuer Messung ist noch keine Meßwert vorhanden zur Absteckung
            _zuletzt_gemessene_PNR_Absteckung = txtPNR_Absteckung.Text.Trim

            _Schrägmessung_Absteckung_durchgeführt = False

            ' On page 2, the old dS and dZ results are hidden until this measurement ends.
            If DetailView1.CurrentPageIndex = 2 Then
                ItemAbsteckung_Ergebnis_dS.Visible = False
                ItemAbsteckung_Ergebnis_dZ.Visible = False

                ItemAbsteckung_Ergebnis_dS_Hochformat.Visible = False
                ItemAbsteckung_Ergebnis_dZ_Hochformat.Visible = False
            End If

        Else
            'Messung stoppen!
            Messung_läuft = False

        End If

        'Sucheknopf wieder einblenden
        XYZ_Koordinatenbutton_aktualisieren()

        ' The license and data link checks come after the reset, so a refused start has still
        ' cleared the previous records. Each refusal leaves Messung_läuft False and returns.
        If Messung_starten AndAlso Lizenz.Modul_GPS_Erfassung = Softlock.Lizenz.Modulstatus.Nicht_lizensiert Then
            Messung_läuft = False
            Messagebox_mit_Standardbuttons_anzeigen("Für das Modul 'GPS-Erfassung' liegt keine Lizenz vor!" & System.Environment.NewLine & System.Environment.NewLine & _
            "Bitte wenden Sie sich an IXRITRA, um eine (Demo-) Lizenz zu erhalten.", _
            MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Exit Sub

        ElseIf Messung_starten AndAlso _GPS_Daten_Übertragung_aktiv = False Then
            'kann selten passieren (Absturz oder wenn Verbindung erstmalig hergestellt wurde)
            Messung_läuft = False
            Messagebox_mit_Standardbuttons_anzeigen("Keine aktuellen GPS-Daten vorhanden!" & System.Environment.NewLine & System.Environment.NewLine & _
            "Bitte prüfen Sie, ob eine Verbindung zum Empfänger besteht.", _
            MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Exit Sub

        End If

        ' This cache call runs for both starting and stopping.
        Global.NorbeTia.GPS.Funktionen.Hole_letzte_GPS_Daten_aus_Cache(_GPS_Daten, 3, True)

        If Messung_starten Then

            ' On a start, the delay, the start sound and the "Stop (0)" caption happen before
            ' Messung_läuft becomes True at the very end.
            Funktionen.GPS.Messungsverzögerung(cmdMessung_StartStop_Absteckung)

            'Neue Messung akustisch starten
            Sound_abspielen(Midevo_Sound.Messung_läuft)

            'Messung ist gestartet
            cmdMessung_StartStop_Absteckung.Text = "Stop (0)"
            cmdMessung_StartStop_Absteckung.Focus() 'Kein Editierfeld => kein Worksheet mehr scrollen!
        Else

            ' On a stop, Nachmessung_prüfen runs before the stop sound and the evaluation.
            Nachmessung_prüfen()

            'Messung beendet akustisch signalisieren
            Sound_abspielen(Midevo_Sound.Messung_beendet)

            cmdMessung_StartStop_Absteckung.Text = "Messung starten"


            'Eine Messwertauswertung vornehmen (ohne KQ-Berechnung)
            GPS_Messdaten_auswerten(_Messung_GGQ, _Messung_GGA, _Messung_GSA, _Messung_LLQ, _
            _Messung_GST, True, Double.MinValue)

            'Bei der Absteckung eine Dimension bezüglich des Sollmaßes anzeigen
            If DetailView1.CurrentPageIndex = 2 Then
                ' The stakeout result appears only on page 2, with a known target and at least one
                ' recorded GGA record.
                If _Absteckpunkt IsNot Nothing AndAlso _Absteckpunkt_Lage IsNot Nothing Then
                    If _Messung_GGA.Count > 0 Then

                        'Besser Abweichung im Sollmaß anzeigen
                        Funktionen.GPS.Koordinaten_aus_Messdaten(_Messung_GGA, _
                        X_Messung_Lage, Y_Messung_Lage, Z_Messung, _
                        txtAbsteckung_Antennenhöhe.Value, False, False, Double.MinValue, _
                        Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, _
                        Geoidundulation, False, Double.MinValue, Double.MinValue, Antennenhöhe_für_Koordinatenkorrektur())

                        ' The geoid undulation is set to 0 unless the parameter enables it, so dZ
                        ' then uses the height as computed.
                        If Not Globale_Objekte.Parameter.Geoidundulation_SQLite_anbringen Then
                            Geoidundulation = 0
                        End If

                        Abstecken_Nebenpunkt_Y = Nothing

                        ' l_Differenz receives the horizontal value shown as dS, computed between
                        ' the measured position and the target position.
                        Funktionen.Richtungswinkel(l_Differenz, Abstecken_Nebenpunkt_Y, X_Messung_Lage, Y_Messung_Lage, _
                        _Absteckpunkt_Lage.Y, _Absteckpunkt_Lage.X, True, Double.MaxValue)

                        ItemAbsteckung_Ergebnis_dS.Text = l_Differenz.ToString("0.000") & "m"
                        If Not GPS_Antenne Is Nothing AndAlso GPS_Antenne.Verwendet_Schrägmessung AndAlso GPS_Antenne.Unterstützt_StatischenModus Then
                            ' With tilt measurement on an antenna that supports static mode, the
                            ' antenna height is added back to the measured height before dZ is
                            ' formed.
                            Z_Messung += txtAbsteckung_Antennenhöhe.Value
                        End If
                        If Not _Absteckpunkt_Höhe Is Nothing Then
                            ' dZ is the measured height minus the undulation minus the target
                            ' height. Example: 105.320 − 47.100 − 58.200 shows "0.020m". Without a
                            ' target height, only the undulation is subtracted.
                            ItemAbsteckung_Ergebnis_dZ.Text = (Z_Messung - Geoidundulation - _Absteckpunkt_Höhe.ci).ToString("0.000") & "m"
                        Else
                            ItemAbsteckung_Ergebnis_dZ.Text = (Z_Messung - Geoidundulation).ToString("0.000") & "m"
                        End If

                        ' In landscape the result labels are shown directly; in portrait their
                        ' texts are copied into the Hochformat labels and those labels are shown
                        ' instead.
                        If ist_Hochformat_Bildschirm() = False Then
                            ItemAbsteckung_Ergebnis_dS.Visible = True
                            ItemAbsteckung_Ergebnis_dZ.Visible = True
                        Else
                            ItemAbsteckung_Ergebnis_dS_Hochformat.Text = ItemAbsteckung_Ergebnis_dS.Text
                            ItemAbsteckung_Ergebnis_dZ_Hochformat.Text = ItemAbsteckung_Ergebnis_dZ.Text

                            ItemAbsteckung_Ergebnis_dS_Hochformat.Visible = True
                            ItemAbsteckung_Ergebnis_dZ_Hochformat.Visible = True
                        End If
                    End If
                End If
            End If


        End If

        ' The button is redrawn and pending messages are processed, so the new caption appears
        ' before the state flag changes.
        cmdMessung_StartStop_Absteckung.Update()
        cmdMessung_StartStop_Absteckung.Refresh()
        cmdMessung_StartStop_Absteckung.Invalidate()
        System.Windows.Forms.Application.DoEvents()

        ' Only here does a start set Messung_läuft to True; every early return above leaves it
        ' False.
        Messung_läuft = Messung_starten

    End Sub

#End Region 'Absteckung

End Class
