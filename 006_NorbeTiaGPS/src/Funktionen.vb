' Groups cached NMEA records from a GNSS receiver into epochs, derives accuracy, DOP and satellite
' summaries from record lists, and converts coordinates, times and signal values.
' Hole_letzte_GPS_Daten_aus_Cache walks the cache backward from its end, and the two
' Hole_aktuellste wrappers reduce its result. The accuracy, DOP, VRS and satellite helpers take
' any record list and filter it by record type themselves. Which message types an epoch must
' contain depends on the capabilities of Globale_Objekte.GPS_Antenne, which must be set before any
' epoch can be found. The Alrinor helpers compute a 2D quality from a POS sentence, write it into
' GGQ lines and recompute the checksum through GetNMEAChecksum.
Option Explicit On
Option Strict On
Option Infer Off

Imports NorbeTia.Basis

''' <summary>
''' All members are Shared and keep no state of their own. fns and Runden come from the base class
''' in NorbeTia.Basis.
''' </summary>
Public NotInheritable Class Funktionen : Inherits NorbeTia.Basis.Funktionen

    ''' <summary>
    ''' Den aktuellsten Satz einer bestimmten Satzart aus dem Cache auslesen
    ''' </summary>
    ''' <param name="GPS_Daten">Referenz auf die Gesamtmenge der NMEA Messages</param>
    ''' <param name="Satzart">Angabe welche Satzart gefunden werden soll. Es wird der letzte Satz in der Liste dieses Typs zurückgegeben.</param>
    ''' <returns>Der letzte Satz mit der angegebenen Satzart, ansonsten NOTHING</returns>
    Public Shared Function Hole_aktuellsten_Satz_aus_Cache(ByVal GPS_Daten As List(Of GPS_Datensatz), ByVal Satzart As GPS_Datensatz.mögliche_Arten) As GPS_Datensatz
        ' Searches from the newest end, so the first match is the latest record of that type. An
        ' empty list or no match gives Nothing.
        If GPS_Daten.Count > 0 Then
            For i As Integer = GPS_Daten.Count - 1 To 0 Step -1
                If GPS_Daten(i).Art = Satzart Then
                    Return GPS_Daten(i)
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Die aktuellste Epoche der NMEA Daten aus dem Cache auslesen
    ''' </summary>
    ''' <param name="GPS_Daten">Referenz auf die Gesamtmenge der NMEA Messages</param>
    ''' <returns>Die letzte Epoche</returns>
    Public Shared Function Hole_aktuellste_Epoche_aus_Cache(ByRef GPS_Daten As List(Of GPS_Datensatz)) As GPS_Epoche
        ' Asks for exactly one epoch. Because the search returns epochs newest first, element 0 is
        ' the latest complete epoch, and Nothing means none was found.
        Dim Epochen As List(Of GPS_Epoche) = Hole_letzte_GPS_Daten_aus_Cache(GPS_Daten, 1)
        If Epochen.Count = 1 Then Return Epochen(0)
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs the same search for several epochs, newest first. Unlike the search itself, it returns
    ''' Nothing instead of an empty list when no complete epoch exists, so callers must check for
    ''' Nothing.
    ''' </summary>
    Public Shared Function Hole_aktuellste_Epochen_aus_Cache(ByRef GPS_Daten As List(Of GPS_Datensatz), ByVal Anzahl_Epochen As Integer) As List(Of GPS_Epoche)
        Dim Epochen As List(Of GPS_Epoche) = Hole_letzte_GPS_Daten_aus_Cache(GPS_Daten, Anzahl_Epochen)
        If Epochen.Count > 0 Then Return Epochen
        Return Nothing
    End Function

    ''' <summary>
    ''' Letzten Epochen des NMEA Daten aus dem Cache auslesen
    ''' </summary>
    ''' <param name="GPS_Daten">Referenz auf die Gesamtmenge der NMEA Messages</param>
    ''' <param name="Anzahl_Epochen">Anzahl der gewünschten Epochen. Es werden auch vollständige Epochen zurück gegeben, wenn es weniger sind als angefragt</param>
    ''' <returns>Liste mit aufbereiteten GPS_Epochen</returns>
    Public Shared Function Hole_letzte_GPS_Daten_aus_Cache(ByRef GPS_Daten As List(Of GPS_Datensatz),
                                                           ByVal Anzahl_Epochen As Integer, Optional ByVal GPS_Cache_Aufräumen As Boolean = False) As List(Of GPS_Epoche)
        'es wird in rückwärtsgehender Richtung nach jeder Epoche gesucht, welche aus folgenden Messages besteht:
        'GSV (mehrfach), GSA (mehrfach), GGA, GGQ, RMC, LLQ und GST (jeweils nur eine)
        '----------------------------------------------------------------------------------------------------------------------

        'fehlt eine Message ist die Epoche unvollständig
        '-----------------------------------------------------------------

        Dim Epochen As New List(Of GPS_Epoche)

        If GPS_Daten.Count = 0 Then Return Epochen
        ' Without antenna capabilities the required message set is unknown, so no epoch is built.
        If Globale_Objekte.GPS_Antenne Is Nothing Then Return Epochen

        ' Holds the smallest cache index put into any examined epoch, complete or not. It stays
        ' Integer.MaxValue when nothing was collected, and that value blocks the trimming below.
        Dim kleinster_Index As Integer = Integer.MaxValue
        Dim Position As Integer = GPS_Daten.Count - 1
        Dim Position_neu As Integer = Position
        Dim KANN_GSV As Boolean = Globale_Objekte.GPS_Antenne.KANN_GSV
        Dim KANN_GSA As Boolean = Globale_Objekte.GPS_Antenne.KANN_GSA
        Dim KANN_GGA As Boolean = Globale_Objekte.GPS_Antenne.KANN_GGA
        Dim KANN_GGQ As Boolean = Globale_Objekte.GPS_Antenne.KANN_GGQ
        ' RMC is never required here, so a missing RMC never makes an epoch incomplete. GST is not
        ' checked for completeness at all.
        Dim KANN_RMC As Boolean = False
        ' LLQ is required only when the antenna supports LLQ but not GGQ.
        Dim KANN_LLQ As Boolean = (Not KANN_GGQ) AndAlso Globale_Objekte.GPS_Antenne.KANN_LLQ

        ' diese_Epoche counts attempts. It is decremented below after an incomplete epoch, so that
        ' attempt is repeated on older data while enough records remain.
        For diese_Epoche As Integer = 1 To Anzahl_Epochen 'eine Epoche suchen

            ' Stops once the previous pass has reached the start of the cache, so index 0 never
            ' begins a new pass.
            If Position <= 0 Then Exit For
            Dim GSV_Sammlung As New List(Of GPS_Datensatz)
            Dim GSA_Sammlung As New List(Of GPS_Datensatz)
            Dim GGA_aktuell As GPS_Datensatz = Nothing
            Dim GGQ_aktuell As GPS_Datensatz = Nothing
            Dim RMC_aktuell As GPS_Datensatz = Nothing
            Dim LLQ_aktuell As GPS_Datensatz = Nothing
            Dim GST_aktuell As GPS_Datensatz = Nothing
            ' Position_neu follows the scan. After an Exit For it points at the record that ended
            ' the epoch, and that record becomes the newest record of the next, older epoch.
            Position_neu = Position

            For Index_Cache As Integer = Position To 0 Step -1
                Dim gpsSatz As GPS_Datensatz = GPS_Daten.Item(Index_Cache)
                Position_neu = Index_Cache

                ' A second record of a single-instance type ends the epoch, because the scan has
                ' crossed into the previous epoch. GSV and GSA may repeat, so they never end it
                ' and are collected newest first.
                Select Case gpsSatz.Art
                    Case GPS_Datensatz.mögliche_Arten.GSV_sichtbare_GNSS_Satelliten _
                        : GSV_Sammlung.Add(gpsSatz) ' Mehrfache mögliche ' sichtbare Satelliten
                        If Index_Cache < kleinster_Index Then kleinster_Index = Index_Cache

                    Case GPS_Datensatz.mögliche_Arten.GGA_GPS_Positionsdaten
                        ' A second GGA ends the epoch only if it has the same talker ID. A GGA
                        ' from another talker is skipped without being stored or counted for
                        ' trimming.
                        If GGA_aktuell Is Nothing Then
                            GGA_aktuell = gpsSatz ' Nur eine mögliche ' Positionsdaten
                            If Index_Cache < kleinster_Index Then kleinster_Index = Index_Cache
                        ElseIf GGA_aktuell.TalkerID = gpsSatz.TalkerID Then
                            Exit For
                        End If

                    Case GPS_Datensatz.mögliche_Arten.GGQ_Echtzeitposition_mit_Koordinatenqualität _
                        : If Not GGQ_aktuell Is Nothing Then Exit For
                        GGQ_aktuell = gpsSatz ' Nur eine mögliche ' Positionsdaten
                        If Index_Cache < kleinster_Index Then kleinster_Index = Index_Cache

                    Case GPS_Datensatz.mögliche_Arten.GSA_GNSS_DOP_und_aktive_Satelliten _
                        : GSA_Sammlung.Add(gpsSatz) ' Mehrfache mögliche ' aktive Satelliten und DOP-Werte
                        If Index_Cache < kleinster_Index Then kleinster_Index = Index_Cache

                    Case GPS_Datensatz.mögliche_Arten.RMC_empfohlene_Minimum_spezifische_GNSS_Daten _
                        : If Not RMC_aktuell Is Nothing Then Exit For
                        RMC_aktuell = gpsSatz ' Nur eine mögliche ' Satellitensignale
                        If Index_Cache < kleinster_Index Then kleinster_Index = Index_Cache

                    Case GPS_Datensatz.mögliche_Arten.LLQ_Alrinor_lokale_Position_und_Qualität _
                        : If Not LLQ_aktuell Is Nothing Then Exit For
                        LLQ_aktuell = gpsSatz ' Nur eine mögliche ' Positionsdaten
                        If Index_Cache < kleinster_Index Then kleinster_Index = Index_Cache

                    Case GPS_Datensatz.mögliche_Arten.GST_GNSS_Pseudorange_Error_STatistics _
                        : If Not GST_aktuell Is Nothing Then Exit For
                        GST_aktuell = gpsSatz ' Nur eine mögliche ' Pseudorange Fehlerstatistik
                        If Index_Cache < kleinster_Index Then kleinster_Index = Index_Cache
                End Select
            Next

            ' GSA is required only when the antenna supports it, and then at least one GSA must
            ' have been found.
            If (KANN_GSA AndAlso GSA_Sammlung.Count > 0) OrElse (Not KANN_GSA) Then
                ' Each supported single message must be present; unsupported ones may be Nothing.
                If (Not KANN_GGA OrElse Not GGA_aktuell Is Nothing) AndAlso
                    (Not KANN_GGQ OrElse Not GGQ_aktuell Is Nothing) AndAlso
                    (Not KANN_RMC OrElse Not RMC_aktuell Is Nothing) AndAlso
                    (Not KANN_LLQ OrElse Not LLQ_aktuell Is Nothing) Then
                    Dim Neue_Epoche As New GPS_Epoche
                    Neue_Epoche.GSA = GSA_Sammlung
                    Neue_Epoche.GSV = GSV_Sammlung
                    Neue_Epoche.GGA = GGA_aktuell
                    Neue_Epoche.GGQ = GGQ_aktuell
                    Neue_Epoche.RMC = RMC_aktuell
                    Neue_Epoche.LLQ = LLQ_aktuell
                    Neue_Epoche.GST = GST_aktuell
                    Epochen.Add(Neue_Epoche)
                    ' Leaves as soon as the requested count is reached, so the trimming below only
                    ' considers records of the epochs examined so far.
                    If Epochen.Count = Anzahl_Epochen Then Exit For
                Else
                    ' An incomplete epoch undoes this attempt while at least four records remain
                    ' before the scan position; the loop's increment then repeats the same attempt
                    ' number. Example: with 2 requested and the first pass incomplete at
                    ' Position_neu 50, diese_Epoche drops to 0, Next raises it to 1, and a new
                    ' search starts at 50.
                    If Position_neu >= 4 Then diese_Epoche -= 1
                End If
            Else
                If Position_neu >= 4 Then diese_Epoche -= 1
            End If
            ' The next pass starts at the record that ended this one, so that record is examined
            ' again as part of the older epoch. If the scan reached index 0, the check at the
            ' loop's top ends the search.
            Position = Position_neu
        Next

        ' Removes every record older than the oldest one used in an examined epoch. The list is
        ' changed in place, so the caller's cache shrinks. Example: with kleinster_Index 120 of
        ' 300 records, records 0 to 119 are removed and 180 remain.
        If GPS_Cache_Aufräumen Then
            ' Nothing is removed when no record was collected (MaxValue) or when the oldest used
            ' record is already at index 0.
            If kleinster_Index <= GPS_Daten.Count - 1 AndAlso kleinster_Index > 0 Then
                GPS_Daten.RemoveRange(0, kleinster_Index)
                GPS_Daten.TrimExcess()
            End If
        End If
        Return Epochen
    End Function

    ''' <summary>
    ''' Returns the base station field of the first GGA in list order, skipping Nothing entries. It
    ''' returns four spaces when the list holds no GGA.
    ''' </summary>
    Public Shared Function VRS(ByVal Messdaten_GGA_oder_alle As List(Of GPS_Datensatz)) As String
        For Schritt As Integer = 0 To Messdaten_GGA_oder_alle.Count - 1
            If Not Messdaten_GGA_oder_alle(Schritt) Is Nothing Then
                If Messdaten_GGA_oder_alle(Schritt).Art = GPS_Datensatz.mögliche_Arten.GGA_GPS_Positionsdaten Then
                    Return Messdaten_GGA_oder_alle(Schritt).Daten_GGA.Differentielle_Basisstation
                End If
            End If
        Next
        Return "    "
    End Function

    Public Shared Function Genauigkeit_Lage(ByVal Messdaten_GST_GGQ_LLQ_oder_alle As List(Of GPS_Datensatz), Optional ByVal Art As unterstützte_KQ_Werte = unterstützte_KQ_Werte.zweiDimensional) As Double
        ' A first pass checks whether any GST exists. If one does, only GST values count;
        ' otherwise GGQ or LLQ values are used.
        Dim GST_vorhanden As Boolean = False
        For Schritt As Integer = 0 To Messdaten_GST_GGQ_LLQ_oder_alle.Count - 1
            If Messdaten_GST_GGQ_LLQ_oder_alle(Schritt).Art = GPS_Datensatz.mögliche_Arten.GST_GNSS_Pseudorange_Error_STatistics Then
                GST_vorhanden = True : Exit For
            End If
        Next

        ' These two flags make the sources exclusive: whichever of GGQ or LLQ appears first in
        ' list order is the only type evaluated.
        Dim GGQ_verwendet As Boolean = False
        Dim LLQ_verwendet As Boolean = False
        ' -1 marks that no value has been found yet; the result is the largest value seen.
        Dim genauigkeit As Double = -1
        Dim wert As Double
        For Schritt As Integer = 0 To Messdaten_GST_GGQ_LLQ_oder_alle.Count - 1
            If Not Messdaten_GST_GGQ_LLQ_oder_alle(Schritt) Is Nothing Then
                If GST_vorhanden Then
                    If Messdaten_GST_GGQ_LLQ_oder_alle(Schritt).Art = GPS_Datensatz.mögliche_Arten.GST_GNSS_Pseudorange_Error_STatistics Then
                        ' A record whose parsed data cannot be read is skipped silently, and the
                        ' other records still count.
                        Try
                            Select Case Art
                                Case unterstützte_KQ_Werte.zweiDimensional : wert = Messdaten_GST_GGQ_LLQ_oder_alle(Schritt).Daten_GST.zweiDimensionaleGenauigkeit
                                Case unterstützte_KQ_Werte.dreiDimensional : wert = Messdaten_GST_GGQ_LLQ_oder_alle(Schritt).Daten_GST.dreiDimensionaleGenauigkeit
                            End Select
                            If wert > genauigkeit Then genauigkeit = wert
                        Catch ex As Exception
                        End Try
                    End If
                Else
                    If Messdaten_GST_GGQ_LLQ_oder_alle(Schritt).Art = GPS_Datensatz.mögliche_Arten.GGQ_Echtzeitposition_mit_Koordinatenqualität Then
                        If Not LLQ_verwendet Then
                            GGQ_verwendet = True
                            Try
                                Select Case Art
                                    Case unterstützte_KQ_Werte.zweiDimensional : wert = Messdaten_GST_GGQ_LLQ_oder_alle(Schritt).Daten_GGQ.Koordinatenqualität_in_Meter_2D
                                    Case unterstützte_KQ_Werte.dreiDimensional : wert = Messdaten_GST_GGQ_LLQ_oder_alle(Schritt).Daten_GGQ.Koordinatenqualität_in_Meter
                                End Select
                                If wert > genauigkeit Then genauigkeit = wert
                            Catch ex As Exception
                            End Try
                        End If
                    Else
                        If Messdaten_GST_GGQ_LLQ_oder_alle(Schritt).Art = GPS_Datensatz.mögliche_Arten.LLQ_Alrinor_lokale_Position_und_Qualität Then
                            If Not GGQ_verwendet Then
                                LLQ_verwendet = True
                                Try
                                    ' LLQ supplies a single quality value, which is used for both
                                    ' 2D and 3D requests.
                                    wert = Messdaten_GST_GGQ_LLQ_oder_alle(Schritt).Daten_LLQ.Koordinatenqualität_in_Meter
                                    If wert > genauigkeit Then genauigkeit = wert
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' Having no usable value yields 0, and the value is then passed through fns from the base
        ' class.
        If genauigkeit = -1 Then genauigkeit = 0
        Return NorbeTia.Basis.Funktionen.fns(genauigkeit)
    End Function

#Region "Alrinor_POS_berechne_Koordinatenqualität"
    ''' <summary>
    ''' Berechnung der 2D/3D-Koordinatenqualität bei Alrinor-Instrumenten, welche kein GGQ unterstützen über GST-, GSA- Und POS-Nachrichten
    ''' </summary>
    ''' <param name="KQ2D">Die berechnete 2D Koordinaten Qualität</param>
    ''' <param name="KQ3D">Die berechnete 3D Koordinaten Qualität</param>
    ''' <remarks>Inhalt der $PLEIR,POS als Beispielwerte
    ''' Satzkennung   PLEIR,POS
    ''' Zeitaufzeichnung  195506.20
    ''' Latitude  5128.47478
    ''' N/S Indikator N
    ''' Longitude 01158.27347
    ''' E/W Indikator E
    ''' Positionsmodus    1
    ''' Satelliten in Lösung  12
    ''' Positionsgeschwindigkeit  0.362
    ''' Horizontale Dilution der Position   0.9
    ''' Antennenhöhe  58.36
    ''' Lage N der Antenne    66.99
    ''' Lage E der Antenne    28.78
    ''' Höhe der Antenne  68.96
    ''' Code der RTK-Lösung   10
    ''' Standardabweichung  2.1
    ''' Standardabweichung  1.4
    ''' Standardabweichung  1.9
    ''' Basislinienvektor X-Komponente    0.0
    ''' Basislinienvektor Y-Komponente    0.0
    ''' Basislinienvektor Z-Komponente    0.0
    ''' Standardabweichungs-Skalenfaktor  1
    ''' Standard Abweichung Richtung  0.0
    ''' Status    9999
    ''' RTK-Fix-Status    9999
    ''' RTK-Fix-Kriterium 9999.0
    ''' Keine Standardabweichungen 10000.0
    ''' Modell-Standardabweichung 0.0
    ''' RTK-Zeit seit letztem    4.4
    ''' Stop- und Go-Zeit seit letztem    0.28
    ''' Stop- und Go-Abstand seit letztem 0.07
    ''' Keine RTK Korrekturen aktiv?   52.3338980266667 
    '''Prüfsumme  *3E        
    ''' </remarks>
    Public Shared Sub Alrinor_POS_berechne_Koordinatenqualität(ByVal POS_message As String,
                                                             ByRef KQ2D As Double, ByRef KQ3D As Double, Optional ByVal nur_KQ2D_berechnen As Boolean = False)
        ' Any parse or index failure is caught, and KQ2D and KQ3D then keep the values the caller
        ' passed in. KQ2D is assigned last, so it is not written if the 3D parse fails first.
        Try
            If POS_message.StartsWith("$PLEIR,POS") Then
                Dim Werte() As String = POS_message.Split(New Char() {","c})
                ' More than 18 comma-separated fields are required before any value is read.
                If Werte.Length > 18 Then
                    ' Horizontal Dilution of Precision
                    Dim HDOP_Index As Integer = 12
                    ' When field 10 is exactly "10", all following fields are read one position
                    ' later.
                    If Werte(10) = "10" Then HDOP_Index += 1
                    ' The values are parsed with the invariant culture, so the dot is read as
                    ' the decimal point whatever the current culture.
                    Dim HDOP As Double = Double.Parse(Werte(HDOP_Index), System.Globalization.CultureInfo.InvariantCulture)

                    'Standardabweichungen
                    Dim SABN As Double = Double.Parse(Werte(HDOP_Index + 1), System.Globalization.CultureInfo.InvariantCulture)
                    ' Example: HDOP 0.9, SABN 2.1 and SABO 1.4 give KQ2D = 0.9 × √3.5 ≈ 1.684.
                    ' Adding SAHÖ 1.9 gives KQ3D = 0.9 × √5.4 ≈ 2.091.
                    Dim SABO As Double = Double.Parse(Werte(HDOP_Index + 4), System.Globalization.CultureInfo.InvariantCulture)

                    ' When only KQ2D is wanted, the height field is not parsed and KQ3D stays
                    ' unchanged.
                    If Not nur_KQ2D_berechnen Then
                        Dim SAHÖ As Double = Double.Parse(Werte(HDOP_Index + 6), System.Globalization.CultureInfo.InvariantCulture)

                        ' Formel für die 3D-Koordinatenqualität
                        KQ3D = HDOP * Math.Sqrt(SABN + SABO + SAHÖ)
                    End If

                    ' Formel für die 2D-Koordinatenqualität
                    KQ2D = HDOP * Math.Sqrt(SABN + SABO)
                End If
            End If
        Catch ex As Exception
            ' Failures only break into an attached debugger and are otherwise ignored.
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub
#End Region

    Public Shared Function Alrinor_2DKQ_in_GGQ_message_ergänzen(ByVal NMEALines As List(Of String), KQ2D As Double) As List(Of String)
        ' A KQ2D of 0 leaves the lines unchanged. Matching lines are replaced in the passed list
        ' itself, which is also returned.
        If KQ2D <> 0 Then
            Dim SB As New Text.StringBuilder
            For index As Integer = 0 To NMEALines.Count - 1
                ' Only lines starting with $GNGGQ are extended. Each must contain '*', because the
                ' text before it is kept and the old checksum after it is dropped.
                If NMEALines.Item(index).StartsWith("$GNGGQ") Then 'GGQ message gefunden
                    ' die ursprüngliche Prüfsumme entfernen > nur die Prüfsumme ab dem $-Zeichen bis zum Sternchen berücksichtigen
                    SB.Remove(0, SB.Length)
                    SB.Append(NMEALines.Item(index).Substring(0, NMEALines.Item(index).IndexOf("*")))
                    ' Writes the value with three decimals and a dot as separator, whatever the
                    ' culture, then recomputes the checksum over the new content. Example: KQ2D
                    ' 1.6836 appends ",1.684*" followed by two hex digits.
                    SB.Append("," + KQ2D.ToString("0.000").Replace(",", ".") + "*")
                    SB.Append(GetNMEAChecksum(SB.ToString))
                    NMEALines.Item(index) = SB.ToString
                End If
            Next
        End If
        Return NMEALines
    End Function

    Public Shared Function GetNMEAChecksum(sentence As String) As String
        ' XORs every character between '$' and '*', both excluded, and formats the result as two
        ' uppercase hex digits. Example: for "$AB*", 0x41 XOR 0x42 = 0x03, giving "03".
        ' Convert.ToByte throws for characters above 255.
        Dim checksum As Integer = Convert.ToByte(sentence(sentence.IndexOf("$"c) + 1))
        For index As Integer = sentence.IndexOf("$"c) + 2 To sentence.IndexOf("*"c) - 1
            checksum = checksum Xor Convert.ToByte(sentence(index))
        Next
        Return checksum.ToString("X2")
    End Function

    Public Shared Function DOP(ByVal Messdaten_GSA_oder_alle As List(Of GPS_Datensatz), 
                               Optional ByVal Art As unterstützte_DOP_Werte = unterstützte_DOP_Werte.PDOP) As Double
        ' Returns the largest value of the chosen DOP type over all GSA records, skipping Nothing
        ' entries and unreadable records. It returns 0 when there is no GSA, and the value is
        ' passed through Runden with 1.
        Dim genauigkeit As Double = -1
        Dim wert As Double
        For Schritt As Integer = 0 To Messdaten_GSA_oder_alle.Count - 1
            If Not Messdaten_GSA_oder_alle(Schritt) Is Nothing Then
                If Messdaten_GSA_oder_alle(Schritt).Art = GPS_Datensatz.mögliche_Arten.GSA_GNSS_DOP_und_aktive_Satelliten Then
                    Try
                        Select Case Art
                            Case unterstützte_DOP_Werte.HDOP : wert = Messdaten_GSA_oder_alle(Schritt).Daten_GSA.HDOP
                            Case unterstützte_DOP_Werte.PDOP : wert = Messdaten_GSA_oder_alle(Schritt).Daten_GSA.PDOP
                            Case unterstützte_DOP_Werte.VDOP : wert = Messdaten_GSA_oder_alle(Schritt).Daten_GSA.VDOP
                        End Select
                        If wert > genauigkeit Then genauigkeit = wert
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next
        If genauigkeit = -1 Then genauigkeit = 0
        Return NorbeTia.Basis.Funktionen.Runden(genauigkeit, 1)
    End Function

    ''' <summary>
    ''' Signalstärke aus dBM umrechnen
    ''' </summary>
    ''' <returns>liefert Werte zwischen 0 und 1 zurück. 1 steht für die vorhandene Signalstärke, wenn 3 Balken angezeigt werden</returns>
    ''' <remarks>https://www.whizznet.com.au/calculating-signal-strength-dbm-percent-and-bars/</remarks>
    Public Shared Function SignalstärkeAusRSSI(ByVal RSSI_dBM As Integer, Optional ByVal Min As Integer = 25, Optional ByVal Max As Integer = 117) As Single
        Dim SignalstärkeInProzent As Single
        Dim Differenz As Integer = RSSI_dBM - Min
        ' RSSI is treated as a positive magnitude where larger means weaker, mapped linearly so
        ' that Min gives 1 and Max gives 0, then clamped. Example with the defaults: RSSI 71 gives
        ' 1 − 46/92 = 0.5, and RSSI 20 gives about 1.05, clamped to 1.
        SignalstärkeInProzent = CSng(1 - (Differenz / (Max - Min)))
        If SignalstärkeInProzent > 1 Then SignalstärkeInProzent = 1
        If SignalstärkeInProzent < 0 Then SignalstärkeInProzent = 0
        Return SignalstärkeInProzent
    End Function

    Public Shared Function Convert_Decimal(ByVal sDegrees As String, ByVal sMinutes As String, ByVal sSeconds As String) As Double
        ' Val reads the leading number with '.' as decimal point regardless of culture and gives 0
        ' for an empty string, so the seconds may be passed as "". Example: "51", "28.47478", ""
        ' gives 51.4745797.
        Return Val(sDegrees) + Val(sMinutes) / 60 + Val(sSeconds) / 3600
    End Function

    Public Shared Function Breite_ToDouble(ByVal strBreite As String) As Double
        Try
            Dim strGrad As String
            Dim strMinuten As String
            ' Expects the ddmm.mmmm layout with a comma as separator; removing the comma lets the
            ' code insert its own dot after the two minute digits. Example: "5128,47478" becomes
            ' "512847478", read as degrees "51" and minutes "28.47478", giving 51.4745797. Input
            ' too short for Substring throws and returns 0.
            strBreite = strBreite.Replace(",", "")
            strGrad = strBreite.Substring(0, 2)
            strMinuten = strBreite.Substring(2, 2) & "." & strBreite.Substring(4)
            Return Convert_Decimal(strGrad, strMinuten, "")
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Shared Function Länge_ToDouble(ByVal strLänge As String) As Double
        Try
            Dim strGrad As String
            Dim strMinuten As String
            ' Works like the latitude version but with three degree digits. Example: "01158,27347"
            ' splits into "011" and "58.27347", giving 11.9712245.
            strLänge = strLänge.Replace(",", "")
            strGrad = strLänge.Substring(0, 3)
            strMinuten = strLänge.Substring(3, 2) & "." & strLänge.Substring(5)
            Return Convert_Decimal(strGrad, strMinuten, "")
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Shared Function Breite_FromDouble(ByVal dBreite As Double) As String
        Dim strBreite As String
        ' Degrees come from Floor, and minutes from the remainder times 60, passed through Runden
        ' with 8. The parts are joined without padding the minutes, and CStr uses the current
        ' culture, so the separator may be a comma. Example: 51.5 gives "51" & "30", i.e. "5130".
        Dim strGrad As String = CStr(Math.Floor(dBreite))
        Dim strMinuten As String = CStr(NorbeTia.Basis.Funktionen.Runden((dBreite - Math.Floor(dBreite)) * 60, 8))
        strBreite = strGrad & strMinuten
        Return strBreite
    End Function

    Public Shared Function Länge_FromDouble(ByVal dLänge As Double) As String
        Dim strLänge As String
        Dim strGrad As String = CStr(Math.Floor(dLänge))
        Dim strMinuten As String = CStr(NorbeTia.Basis.Funktionen.Runden((dLänge - Math.Floor(dLänge)) * 60, 8))
        ' Degrees are padded to three digits. Example: 8.25 gives "008" & "15", i.e. "00815".
        strLänge = strGrad.PadLeft(3, "0"c) & strMinuten
        Return strLänge
    End Function

    Public Shared Function GGA_Uhrzeit(ByVal GGA_Time As String) As DateTime
        Try
            Dim d As DateTime
            ' Starts from today's local date at midnight and reads the first six characters as
            ' hhmmss; fractional seconds are ignored. Example: "195506.20" gives 19:55:06 today. A
            ' non-numeric or shorter value returns midnight today, and an exception returns Now.
            d = New DateTime(Now.Year, Now.Month, Now.Day)
            If GGA_Time.Length >= 6 Then
                If IsNumeric(GGA_Time) Then
                    d = d.AddHours(CDbl(GGA_Time.Substring(0, 2)))
                    d = d.AddMinutes(CDbl(GGA_Time.Substring(2, 2)))
                    d = d.AddSeconds(CDbl(GGA_Time.Substring(4, 2)))
                    ' Adds one hour, or two when the local zone is in daylight saving time at that
                    ' moment.
                    If d.IsDaylightSavingTime Then d = d.AddHours(+2) Else d = d.AddHours(1)
                End If
            End If
            Return d
        Catch ex As Exception
            Return Now
        End Try
    End Function

    Public Shared Function Get_Date_from_GPS(weeknumber As Integer, seconds As Integer) As DateTime
        Const abzuziehendeSekunden As Integer = 18 ' Differenz zwischen GPS-Zeit und UTC in Sekunden
        Dim Wochenüberläufe As New List(Of DateTime)
        Wochenüberläufe.Add(New DateTime(1980, 1, 6, 0, 0, 0))
        Wochenüberläufe.Add(New DateTime(1999, 8, 22, 0, 0, 0))
        Wochenüberläufe.Add(New DateTime(2019, 4, 7, 0, 0, 0))
        Dim ausgangsdatum As DateTime
        ' Weeks above 1023 count from the first listed start. Smaller numbers count from the
        ' latest listed start earlier than today: the loop overwrites ausgangsdatum, so the list
        ' must stay in ascending order.
        If weeknumber > 1023 Then
            ausgangsdatum = Wochenüberläufe(0)
        Else
            Dim heute As DateTime = Now.Date
            For Each Überlauf As DateTime In Wochenüberläufe
                If DateTime.Compare(heute, Überlauf) > 0 Then ausgangsdatum = Überlauf
            Next
        End If
        ' Example: week 2 and 60 seconds give the start plus 14 days and 60 s. After +1 h (or +2 h
        ' in daylight saving time) and −18 s, the result is the start plus 14 days 01:00:42.
        Dim Neu As DateTime = ausgangsdatum.AddDays(weeknumber * 7)
        Dim d As DateTime = Neu.AddSeconds(seconds)
        If d.IsDaylightSavingTime Then
            d = d.AddHours(+2)
        Else
            d = d.AddHours(+1)
        End If
        ' The 18-second correction is applied after the hour offset, so the daylight saving check
        ' uses the uncorrected time.
        d = d.AddSeconds(-abzuziehendeSekunden)
        Return d
    End Function

#Region "throwaway"

    Public Shared Function GGA_Extension(ByVal GGA As String, ByVal TiltAngle As Double, ByVal TiltOrientation As Double) As String
        Try
            ' Appends "|EXT|" and the tilt angle and orientation, separated by a comma, with any
            ' decimal comma turned into a dot. Example: "X", 2.5 and 90 give "X|EXT|2.5,90".
            GGA_Extension = GGA & "|EXT|" & TiltAngle.ToString.Replace(",", ".") & "," & TiltOrientation.ToString.Replace(",", ".")
        Catch ex As Exception
            GGA_Extension = GGA
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Selects which accuracy value Genauigkeit_Lage reads; zweiDimensional is its default.
    ''' </summary>
    Public Enum unterstützte_KQ_Werte
        zweiDimensional = 0
        dreiDimensional
    End Enum

    ''' <summary>
    ''' Selects which GSA field DOP reads; PDOP is its default.
    ''' </summary>
    Public Enum unterstützte_DOP_Werte
        PDOP = 0
        HDOP
        VDOP
    End Enum

    Public Shared Function Genauigkeit_Höhe(ByVal Messdaten_GST_oder_alle As List(Of GPS_Datensatz)) As Double
        Dim GST_vorhanden As Boolean = False
        For Schritt As Integer = 0 To Messdaten_GST_oder_alle.Count - 1
            ' Only GST records carry a height accuracy, so without any GST the result is 0.
            ' Otherwise the largest HöhenGenauigkeit is passed through fns.
            If Messdaten_GST_oder_alle(Schritt).Art = GPS_Datensatz.mögliche_Arten.GST_GNSS_Pseudorange_Error_STatistics Then GST_vorhanden = True : Exit For
        Next

        Dim genauigkeit As Double = -1
        Dim wert As Double
        For Schritt As Integer = 0 To Messdaten_GST_oder_alle.Count - 1
            If Not Messdaten_GST_oder_alle(Schritt) Is Nothing Then
                If GST_vorhanden Then
                    If Messdaten_GST_oder_alle(Schritt).Art = GPS_Datensatz.mögliche_Arten.GST_GNSS_Pseudorange_Error_STatistics Then
                        Try
                            wert = Messdaten_GST_oder_alle(Schritt).Daten_GST.HöhenGenauigkeit
                            If wert > genauigkeit Then genauigkeit = wert
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
        Next
        If genauigkeit = -1 Then genauigkeit = 0
        Return NorbeTia.Basis.Funktionen.fns(genauigkeit)
    End Function

    Public Shared Function getVorhandeneSatelliten(ByVal NMEA As List(Of GPS_Datensatz)) As Dictionary(Of GPS_Datensatz.eTalkerID, List(Of GPS_Datensatz.GSV.clsSAT_Daten))
        ' The four main systems are pre-seeded so they are present even without satellites. Any
        ' other system gets a list when it first occurs.
        Dim l As New Dictionary(Of GPS_Datensatz.eTalkerID, List(Of GPS_Datensatz.GSV.clsSAT_Daten))
        l.Add(GPS_Datensatz.eTalkerID.GP_GPS, New List(Of GPS_Datensatz.GSV.clsSAT_Daten))
        l.Add(GPS_Datensatz.eTalkerID.GL_GLONASS, New List(Of GPS_Datensatz.GSV.clsSAT_Daten))
        l.Add(GPS_Datensatz.eTalkerID.GA_GALILEO, New List(Of GPS_Datensatz.GSV.clsSAT_Daten))
        l.Add(GPS_Datensatz.eTalkerID.BD_BEIDOU, New List(Of GPS_Datensatz.GSV.clsSAT_Daten))

        For Each GSV As GPS_Datensatz In NMEA
            If GSV.Art = GPS_Datensatz.mögliche_Arten.GSV_sichtbare_GNSS_Satelliten Then
                For Each Satellit As GPS_Datensatz.GSV.clsSAT_Daten In GSV.Daten_GSV.SAT_Daten
                    ' Only satellites with a positive number are considered.
                    If Satellit.Satelliten_Nummer > 0 Then
                        ' Sentinel-Werte auslassen
                        If Satellit.Azimut_in_Grad <> 0 OrElse
                           Satellit.Elevation_in_Grad <> 0 Then
                            Dim liste As List(Of GPS_Datensatz.GSV.clsSAT_Daten) = Nothing
                            ' A satellite already listed for its system is removed and the newer
                            ' entry appended, so each number appears once and the latest entry in
                            ' list order wins. The Exit For right after Remove is required,
                            ' because enumerating a changed list would throw.
                            If l.TryGetValue(Satellit.System, liste) = False Then liste = New List(Of GPS_Datensatz.GSV.clsSAT_Daten)
                            For Each s As GPS_Datensatz.GSV.clsSAT_Daten In liste
                                If s.Satelliten_Nummer = Satellit.Satelliten_Nummer Then liste.Remove(s) : Exit For
                            Next
                            liste.Add(Satellit)
                            l(Satellit.System) = liste
                        End If
                    End If
                Next
            End If
        Next
        Return l
    End Function
    Public Shared Function getVerwendeteSatelliten(ByVal NMEA As List(Of GPS_Datensatz)) As Dictionary(Of GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten, List(Of GPS_Datensatz.GSA.verwendeter_Satellit))
        Dim l As New Dictionary(Of GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten, List(Of GPS_Datensatz.GSA.verwendeter_Satellit))
        l.Add(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GPS, New List(Of GPS_Datensatz.GSA.verwendeter_Satellit))
        l.Add(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GLONASS, New List(Of GPS_Datensatz.GSA.verwendeter_Satellit))
        l.Add(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GALILEO, New List(Of GPS_Datensatz.GSA.verwendeter_Satellit))
        l.Add(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.BEIDOU, New List(Of GPS_Datensatz.GSA.verwendeter_Satellit))

        For Each GSA As GPS_Datensatz In NMEA
            If GSA.Art = GPS_Datensatz.mögliche_Arten.GSA_GNSS_DOP_und_aktive_Satelliten Then
                For Each Satellit As GPS_Datensatz.GSA.verwendeter_Satellit In GSA.Daten_GSA.verwendete_Satelliten
                    ' Uses the same merge for GSA active satellites, keyed by satellite type, with
                    ' no position filter.
                    If Satellit.Satelliten_Nummer > 0 Then
                        Dim liste As List(Of GPS_Datensatz.GSA.verwendeter_Satellit) = Nothing
                        If l.TryGetValue(Satellit.Satelliten_Art, liste) = False Then liste = New List(Of GPS_Datensatz.GSA.verwendeter_Satellit)
                        For Each s As GPS_Datensatz.GSA.verwendeter_Satellit In liste
                            If s.Satelliten_Nummer = Satellit.Satelliten_Nummer Then liste.Remove(s) : Exit For
                        Next
                        liste.Add(Satellit)
                        l(Satellit.Satelliten_Art) = liste
                    End If
                Next
            End If
        Next

        Return l
    End Function

    Public Shared Function GPS_Koordinatenkorrektur(ByRef Y As Double, ByRef X As Double, ByRef DeltaZ As Double, ByVal GGAExtendedMessage As GPS_Datensatz.GGA_Extended, ByVal Antennenhöhe As Double) As Boolean
        Try
            ' Compensates for a pole of length Antennenhöhe tilted by TiltAngle. The horizontal
            ' offset h·sin(tilt) is split into X by cos(orientation) and Y by sin(orientation) and
            ' subtracted, and DeltaZ = h·(1 − cos tilt). Example: h 2, tilt 30° and orientation 0°
            ' give X −1, Y unchanged and DeltaZ ≈ 0.268. It returns False, with inputs unchanged,
            ' for NaN or non-positive heights.
            If Not Double.IsNaN(Antennenhöhe) AndAlso Antennenhöhe > 0 Then
                Dim TiltAngle As Double = GGAExtendedMessage.TiltAngle
                Dim TiltOrientation As Double = GGAExtendedMessage.TiltOrientation
                Dim deltaX As Double = Antennenhöhe * Math.Sin(TiltAngle * Math.PI / 180) * Math.Cos(TiltOrientation * Math.PI / 180)
                Dim deltaY As Double = Antennenhöhe * Math.Sin(TiltAngle * Math.PI / 180) * Math.Sin(TiltOrientation * Math.PI / 180)
                Y = Y - deltaY
                X = X - deltaX
                DeltaZ = Antennenhöhe - Antennenhöhe * Math.Cos(TiltAngle * Math.PI / 180)
                Return True
            End If
        Catch ex As Exception
            ' An exception, such as GGAExtendedMessage being Nothing, only breaks into an attached
            ' debugger, and the function returns False.
            If Debugger.IsAttached Then Debugger.Break()
        End Try
        Return False
    End Function

End Class
