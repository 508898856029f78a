''' <summary>
''' Parses one NMEA text line into a record. The constructor trims the line and cuts off an optional
''' "|EXT|" tail. It then splits the rest at commas, separates the checksum after "*" and optionally
''' verifies it. Next it reads the talker and sentence code from a six-character first field and
''' hands the field array to the nested parser class for that code. Each nested class reads fixed
''' field positions in its constructor and keeps public results, and only the Daten_ field matching
''' Art gets filled. Datensatz_ok is set as the very last step and every exception is swallowed, so
''' callers must check it before reading anything else.
''' </summary>
Public NotInheritable Class GPS_Datensatz

    Public Enum eTalkerID
        GP_GPS = 0
        GL_GLONASS = 1
        GN_GPS_und_GLONASS = 2
        GA_GALILEO = 3
        BD_BEIDOU = 4
        nicht_definiert = 5
    End Enum

    Public Enum mögliche_Arten

        GSV_sichtbare_GNSS_Satelliten
        GSA_GNSS_DOP_und_aktive_Satelliten
        GGA_GPS_Positionsdaten
        GGQ_Echtzeitposition_mit_Koordinatenqualität
        LLQ_Alrinor_lokale_Position_und_Qualität
        RMC_empfohlene_Minimum_spezifische_GNSS_Daten
        GST_GNSS_Pseudorange_Error_STatistics

        nicht_definiert

        GGA_String = GGA_GPS_Positionsdaten ' 004's name

    End Enum

    Public Enum mögliche_Hemisphären
        Nord
        Süd
        Ost
        West
        nicht_definiert
    End Enum

    ''' <summary>
    ''' Separates an appended comma-separated tail from the sentence; only the GGA case uses the
    ''' tail, and only when the marker is found after position 0.
    ''' </summary>
    Public Const Extension As String = "|EXT|"
    ''' <summary>
    ''' Stays nicht_definiert unless the first field has exactly six characters; for "$GPGGA"
    ''' characters 1–2 give "GP".
    ''' </summary>
    Public TalkerID As eTalkerID = eTalkerID.nicht_definiert

    Public Art As mögliche_Arten = mögliche_Arten.nicht_definiert
    Public CheckSum As String
    Public Datensatz As String
    ''' <summary>
    ''' The last element has its "*checksum" suffix removed, so parsers can read the final field as
    ''' plain data.
    ''' </summary>
    Public Datensatz_Felder() As String
    Public Datensatz_ok As Boolean

    ''' <summary>
    ''' Local time at which the line was parsed, not a time taken from the sentence.
    ''' </summary>
    Public Datum_und_Uhrzeit As DateTime

    ''' <summary>
    ''' At most one of these is assigned per record, the one matching Art; the others stay Nothing.
    ''' </summary>
    Public Daten_GSV As GSV
    Public Daten_GSA As GSA
    Public Daten_GGA As GGA
    Public Daten_GGQ As GGQ
    Public Daten_RMC As RMC
    Public Daten_LLQ As LLQ
    Public Daten_GST As GST


    ''' <summary>
    ''' Datensatz_ok gibt an ob es eine valide NMEA Nachricht war, die Funktion darf nicht abgearbeitet werden wenn dies nicht der Fall ist.
    ''' </summary>
    Public Sub New(ByVal Daten As String, Optional ByVal Checksum_prüfen As Boolean = True)

        ' Trim runs before the Try, so a Nothing argument throws to the caller instead of being
        ' swallowed.
        Datensatz = Daten.Trim

        ' An empty line leaves Datensatz_ok False and Art nicht_definiert.
        If Datensatz = String.Empty Then Return

        Try

            Dim Erweiterung() As String = Nothing
            Dim ErweiterungsstarterPos As Integer = Datensatz.IndexOf(Extension)


            If ErweiterungsstarterPos > 0 Then
                Dim Erweiterungstext As String = Datensatz.Substring(ErweiterungsstarterPos + Extension.Length)
                Erweiterung = Erweiterungstext.Split(","c)
                Datensatz = Datensatz.Substring(0, ErweiterungsstarterPos)
            End If


            Datensatz_Felder = Datensatz.Split(","c)
            ' Example: a last field "D*0F" gives CheckSum "0F" and field "D"; without a "*" the
            ' whole last field is kept as CheckSum.
            CheckSum = Datensatz_Felder(Datensatz_Felder.Length - 1)
            Dim CheckSumsternPos As Integer = CheckSum.IndexOf("*")

            If CheckSumsternPos >= 0 Then
                CheckSum = CheckSum.Substring(CheckSumsternPos + 1)
                Datensatz_Felder(Datensatz_Felder.Length - 1) = Datensatz_Felder(Datensatz_Felder.Length - 1).Substring(0, CheckSumsternPos)
            End If

            If Checksum_prüfen Then
                ' A mismatch returns early with Datensatz_ok False; passing Checksum_prüfen False
                ' skips the comparison entirely.
                If Funktionen.GetNMEAChecksum(Datensatz) <> CheckSum Then Return
            End If


            ' Proprietary first fields of other lengths are not classified at all, leaving
            ' Datensatz_ok False.
            If Datensatz_Felder(0).Length = 6 Then

                Select Case Datensatz_Felder(0).Substring(1, 2)
                    Case "GL" : TalkerID = eTalkerID.GL_GLONASS
                    Case "GP" : TalkerID = eTalkerID.GP_GPS
                    Case "GN" : TalkerID = eTalkerID.GN_GPS_und_GLONASS
                    Case "GA" : TalkerID = eTalkerID.GA_GALILEO
                    Case "GB", "BD" : TalkerID = eTalkerID.BD_BEIDOU

                    Case Else : TalkerID = eTalkerID.nicht_definiert

                End Select

                ' Characters from index 3 on are the sentence code, e.g. "GGA" from "$GPGGA"; an
                ' unknown code still counts as a valid record with Art nicht_definiert.
                Select Case Datensatz_Felder(0).Substring(3)

                    Case "GSV"

                        Art = mögliche_Arten.GSV_sichtbare_GNSS_Satelliten
                        Daten_GSV = New GSV(Datensatz_Felder, TalkerID)

                    Case "GSA"
                        Art = mögliche_Arten.GSA_GNSS_DOP_und_aktive_Satelliten
                        Daten_GSA = New GSA(Datensatz_Felder, TalkerID)

                    Case "GGA"

                        Art = mögliche_Arten.GGA_GPS_Positionsdaten
                        If Erweiterung Is Nothing Then
                            Daten_GGA = New GGA(Datensatz_Felder)
                        Else
                            Daten_GGA = New GGA_Extended(Datensatz_Felder, Erweiterung)
                        End If
                    Case "GGQ"
                        Art = mögliche_Arten.GGQ_Echtzeitposition_mit_Koordinatenqualität
                        Daten_GGQ = New GGQ(Datensatz_Felder)

                    Case "RMC"
                        Art = mögliche_Arten.RMC_empfohlene_Minimum_spezifische_GNSS_Daten
                        Daten_RMC = New RMC(Datensatz_Felder)

                    Case "LLQ"
                        Art = mögliche_Arten.LLQ_Alrinor_lokale_Position_und_Qualität
                        Daten_LLQ = New LLQ(Datensatz_Felder)

                    Case "GST"
                        Art = mögliche_Arten.GST_GNSS_Pseudorange_Error_STatistics
                        Daten_GST = New GST(Datensatz_Felder)

                    Case Else
                        Art = mögliche_Arten.nicht_definiert
                End Select

                Datum_und_Uhrzeit = Now

                ' Reached only if the sub-parser did not throw; an out-of-range field index inside
                ' it lands in the Catch, although Art may already be set.
                Datensatz_ok = True
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Needs at least 6 characters and drops fractional seconds. "120002.00" and "120002" both
    ''' give "12:00:02", while a shorter string gives an empty string.
    ''' </summary>
    Private Shared Function Formatiere_UTC_Zeit(ByVal UTC_Zeit As String) As String
        If UTC_Zeit.Length >= 6 Then
            Return UTC_Zeit.Substring(0, 2) & ":" & UTC_Zeit.Substring(2, 2) & ":" & UTC_Zeit.Substring(4, 2)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Requires exactly six characters, swaps the first two pairs and prefixes the year with "20",
    ''' so "160412" gives "04.16.2012"; any other length gives an empty string.
    ''' </summary>
    Private Shared Function Formatiere_UTC_Datum(ByVal UTC_Datum As String) As String
        If UTC_Datum.Length = 6 Then
            Return UTC_Datum.Substring(2, 2) & "." & UTC_Datum.Substring(0, 2) & ".20" & UTC_Datum.Substring(4, 2)
        Else
            Return String.Empty
        End If
    End Function


    ''' <summary>
    ''' Returns text, not a number: it trims, maps empty or "nan" in any case to "0" and turns every
    ''' "." into ",", so "1.6" becomes "1,6" for a later CInt or CDbl under a decimal-comma culture.
    ''' </summary>
    Private Shared Function Numeric_String(ByVal str As String) As String
        str = str.Trim
        If str = "" OrElse str.ToLower = "nan" Then Return "0"

        Return str.Replace(".", ",")
    End Function

    ''' <summary>
    ''' Blank gives 0, but there is no "nan" check or "." replacement here, so non-numeric text
    ''' makes CInt throw into the record's Catch.
    ''' </summary>
    Private Shared Function String_To_Integer(ByVal str As String) As Integer
        str = str.Trim
        If str = "" Then Return 0

        Return CInt(str)
    End Function

    ''' <summary>
    ''' Same mapping as Numeric_String, then CDbl under the current culture; blank or "nan" gives 0.
    ''' </summary>
    Private Shared Function String_To_Double(ByVal str As String) As Double
        str = str.Trim
        If str = "" OrElse str.ToLower = "nan" Then Return 0

        Return CDbl(str.Replace(".", ","))
    End Function

    Private Shared Function String_To_Decimal(ByVal str As String) As Decimal
        str = str.Trim
        If str = "" OrElse str.ToLower = "nan" Then Return 0

        Return CDec(str.Replace(".", ","))
    End Function


#Region "GSV"

    ''' <summary>
    ''' Holds one message of a possibly multi-message GSV set; SAT_Daten lists only the satellites
    ''' carried in this message.
    ''' </summary>
    Public Class GSV

        Public Anzahl_Messages As Integer
        Public Message_Nummer As Integer

        Public Anzahl_theoretisch_sichtbare_Satelliten As Integer

        Public SAT_Daten As New List(Of clsSAT_Daten)

        Public Class clsSAT_Daten

            Public Satelliten_Nummer As Integer
            Public Elevation_in_Grad As Double
            Public Azimut_in_Grad As Double
            Public Signal_to_Noise_Ratio_dB As Double

            Public System As eTalkerID

        End Class

        Public Sub New(ByVal Felder() As String, ByVal TalkerID As eTalkerID)

            Anzahl_Messages = String_To_Integer(Felder(1))
            Message_Nummer = String_To_Integer(Felder(2))

            Anzahl_theoretisch_sichtbare_Satelliten = CInt(Numeric_String(Felder(3)))

            ' Fields after the first four come in blocks of four (number, elevation, azimuth,
            ' SNR); e.g. 20 fields give (20 − 4) / 4 = 4 satellites.
            Dim AnzahlSatDaten As Integer = CInt((Felder.Length - 4) / 4)
            Dim i As Integer = 4 ' Indexposition des ersten Sat 

            For j As Integer = 1 To AnzahlSatDaten

                Dim SatDaten As New clsSAT_Daten

                SatDaten.Satelliten_Nummer = CInt(Numeric_String(Felder(i)))
                ' An empty elevation, azimuth or SNR field leaves that value at 0.
                If Felder(i + 1).Trim <> "" Then SatDaten.Elevation_in_Grad = CDbl(Numeric_String(Felder(i + 1)))
                If Felder(i + 2).Trim <> "" Then SatDaten.Azimut_in_Grad = CDbl(Numeric_String(Felder(i + 2)))
                If Felder(i + 3).Trim <> "" Then SatDaten.Signal_to_Noise_Ratio_dB = CDbl(Numeric_String(Felder(i + 3)))

                ' For the combined talker GN the system is guessed from the number: up to 32 is
                ' GPS and anything above, e.g. 70, is GLONASS.
                If TalkerID = eTalkerID.GN_GPS_und_GLONASS Then

                    If SatDaten.Satelliten_Nummer <= 32 Then
                        SatDaten.System = eTalkerID.GP_GPS
                    Else
                        SatDaten.System = eTalkerID.GL_GLONASS
                    End If

                Else
                    SatDaten.System = TalkerID
                End If

                SAT_Daten.Add(SatDaten)

                i += 4
            Next

        End Sub

    End Class
#End Region

#Region "GSA"
    Public Class GSA

        Public verwendete_Satelliten As New List(Of verwendeter_Satellit)

        Public PDOP As Double
        Public HDOP As Double
        Public VDOP As Double

        Public Class verwendeter_Satellit

            Public Satelliten_Nummer As Integer

            Public Enum mögliche_Satelliten_Arten
                GPS
                SBAS
                GLONASS
                GALILEO
                BEIDOU
                nicht_definiert
                GPS_oder_GLONAS = GLONASS ' 004's name: counted in the total only
            End Enum

            Public Satelliten_Art As mögliche_Satelliten_Arten = mögliche_Satelliten_Arten.nicht_definiert

            ''' <summary>
            ''' Classifies by number range, e.g. 20 → GPS, 40 → SBAS, 70 → GLONASS, 310 → GALILEO,
            ''' 410 → BEIDOU; 0 or numbers between the ranges stay nicht_definiert.
            ''' </summary>
            Public Sub New(ByVal Satelliten_ID As Integer)
                Satelliten_Nummer = Satelliten_ID

                Select Case Satelliten_Nummer

                    Case 1 To 32 : Satelliten_Art = mögliche_Satelliten_Arten.GPS
                    Case 33 To 64 : Satelliten_Art = mögliche_Satelliten_Arten.SBAS
                    Case 65 To 96 : Satelliten_Art = mögliche_Satelliten_Arten.GLONASS
                    Case 301 To 336 : Satelliten_Art = mögliche_Satelliten_Arten.GALILEO
                    Case 401 To 437 : Satelliten_Art = mögliche_Satelliten_Arten.BEIDOU
                    Case Else : Satelliten_Art = mögliche_Satelliten_Arten.nicht_definiert
                End Select

            End Sub

        End Class

        ''' <summary>
        ''' The plain form has 18 fields: satellite slots 3–14 and PDOP, HDOP, VDOP at 15–17.
        ''' </summary>
        Public Sub New(ByVal Felder() As String, ByVal TalkerID As eTalkerID)

            Dim n As Integer

            ' More than 18 fields means a trailing system-ID field; with 19 fields n = 19 − 5 =
            ' 14, DOPs sit at 15–17 and the ID at 18.
            Dim HatGSTerweiterung As Boolean = Felder.Count > 18

            If HatGSTerweiterung Then
                n = Felder.Length - 5
            Else
                n = 14
            End If

            For i As Integer = 3 To n

                ' Empty slots are skipped, so the list holds only the filled slots in field order.
                If Felder(i) <> "" Then
                    Dim Sat As New verwendeter_Satellit(String_To_Integer(Felder(i)))

                    ' The talker overrides the range result. For GP and GN, numbers above 32
                    ' become GLONASS, except the SBAS range, which keeps the constructor's result.
                    ' Other talkers keep the constructor's result.
                    Select Case TalkerID
                        Case eTalkerID.GL_GLONASS : Sat.Satelliten_Art = verwendeter_Satellit.mögliche_Satelliten_Arten.GLONASS
                        Case eTalkerID.GA_GALILEO : Sat.Satelliten_Art = verwendeter_Satellit.mögliche_Satelliten_Arten.GALILEO
                        Case eTalkerID.BD_BEIDOU : Sat.Satelliten_Art = verwendeter_Satellit.mögliche_Satelliten_Arten.BEIDOU
                        Case eTalkerID.GN_GPS_und_GLONASS, eTalkerID.GP_GPS
                            ' Example with talker GP: 70 ends as GLONASS, while 40 keeps SBAS.
                            If Sat.Satelliten_Nummer <= 32 Then
                                Sat.Satelliten_Art = verwendeter_Satellit.mögliche_Satelliten_Arten.GPS
                            ElseIf Sat.Satelliten_Art <> verwendeter_Satellit.mögliche_Satelliten_Arten.SBAS Then
                                Sat.Satelliten_Art = verwendeter_Satellit.mögliche_Satelliten_Arten.GLONASS
                            End If
                    End Select

                    verwendete_Satelliten.Add(Sat)
                End If
            Next

            ' The final field then sets the kind for every listed satellite: "1" GPS, "2" GLONASS,
            ' "3" GALILEO, "4" BEIDOU; any other value keeps the talker-based result.
            If HatGSTerweiterung Then

                For Each Sat As verwendeter_Satellit In verwendete_Satelliten

                    Select Case Felder(Felder.Length - 1)

                        Case "1" : Sat.Satelliten_Art = verwendeter_Satellit.mögliche_Satelliten_Arten.GPS

                        Case "2" : Sat.Satelliten_Art = verwendeter_Satellit.mögliche_Satelliten_Arten.GLONASS

                        Case "3" : Sat.Satelliten_Art = verwendeter_Satellit.mögliche_Satelliten_Arten.GALILEO

                        Case "4" : Sat.Satelliten_Art = verwendeter_Satellit.mögliche_Satelliten_Arten.BEIDOU

                    End Select

                Next

                PDOP = String_To_Double(Felder(Felder.Length - 4))
                HDOP = String_To_Double(Felder(Felder.Length - 3))
                VDOP = String_To_Double(Felder(Felder.Length - 2))

            Else

                PDOP = String_To_Double(Felder(15))
                HDOP = String_To_Double(Felder(16))
                VDOP = String_To_Double(Felder(17))

            End If

        End Sub

    End Class

#End Region


#Region "GGA"

    Public Class GGA

        Public UTC_Zeit As String = ""

        Public Function UTC_Zeit_interpretiert() As String
            Return Formatiere_UTC_Zeit(UTC_Zeit)
        End Function

        ''' <summary>
        ''' The date comes from the device clock in UTC and only the time from the sentence. CDate must
        ''' accept the dd.MM.yyyy form in the current culture.
        ''' </summary>
        Public Function getDatumUhrzeit() As DateTime
            Return CDate(DateTime.UtcNow.ToString("dd.MM.yyyy") & " " & Formatiere_UTC_Zeit(UTC_Zeit))
        End Function

        Public Breite As String
        Public Länge As String

        Public Höhe_über_bzw_unter_Meeresspiegel As Double
        Public Geoidundulation As Double

        Public Differentielle_Basisstation As String = ""

        ''' <summary>
        ''' Reads fields 1, 2, 4, 9, 11 and 14, so fewer than 15 fields throws into the record's
        ''' Catch.
        ''' </summary>
        Public Sub New(ByVal Felder() As String)

            UTC_Zeit = Felder(1)

            ' Latitude and longitude stay strings with a decimal comma, e.g. "4846.5760359"
            ' becomes "4846,5760359"; an empty field gives "0".
            Breite = Numeric_String(Felder(2))
            Länge = Numeric_String(Felder(4))

            Höhe_über_bzw_unter_Meeresspiegel = String_To_Double(Felder(9))
            Geoidundulation = CDbl(Numeric_String(Felder(11)))

            Differentielle_Basisstation = Felder(14)

        End Sub

    End Class

    ''' <summary>
    ''' Built only when the line had an "|EXT|" tail; it needs two tail values, e.g. "1.5,270" gives
    ''' TiltAngle 1.5 and TiltOrientation 270.
    ''' </summary>
    Public Class GGA_Extended
        Inherits GPS_Datensatz.GGA

        Public TiltAngle As Double
        Public TiltOrientation As Double

        Public Sub New(ByVal Felder() As String, ByVal Erweiterung() As String)
            MyBase.New(Felder)

            TiltAngle = String_To_Double(Erweiterung(0))
            TiltOrientation = String_To_Double(Erweiterung(1))
        End Sub

    End Class
#End Region


#Region "GGQ"
    Public Class GGQ

        Public Enum mögliche_Positionsqualitäten

            Position_nicht_verfügbar_oder_ungültig
            keine_Echtzeitposition_Navigationslösung

            Echtzeitposition_Mehrdeutigkeit_nicht_fixiert
            Echtzeitposition_Mehrdeutigkeit_fixiert

            nicht_definiert

        End Enum

        Public Positionsqualität As mögliche_Positionsqualitäten = mögliche_Positionsqualitäten.nicht_definiert

        Public Koordinatenqualität_in_Meter As Double
        Public Koordinatenqualität_in_Meter_2D As Double

        Public Sub New(ByVal Felder() As String)

            ' Matches the exact text "0" to "3"; anything else, including a padded value such as "
            ' 3", gives nicht_definiert.
            Select Case Felder(7)

                Case "0"
                    Positionsqualität = mögliche_Positionsqualitäten.Position_nicht_verfügbar_oder_ungültig
                Case "1"
                    Positionsqualität = mögliche_Positionsqualitäten.keine_Echtzeitposition_Navigationslösung
                Case "2"
                    Positionsqualität = mögliche_Positionsqualitäten.Echtzeitposition_Mehrdeutigkeit_nicht_fixiert
                Case "3"
                    Positionsqualität = mögliche_Positionsqualitäten.Echtzeitposition_Mehrdeutigkeit_fixiert

                Case Else
                    Positionsqualität = mögliche_Positionsqualitäten.nicht_definiert

            End Select

            Koordinatenqualität_in_Meter = String_To_Double(Felder(9))

            ' Without field 12 the 2D quality falls back to the field-9 value.
            If Felder.Length > 12 Then
                Koordinatenqualität_in_Meter_2D = String_To_Double(Felder(12))
            Else
                Koordinatenqualität_in_Meter_2D = Koordinatenqualität_in_Meter
            End If

        End Sub

    End Class
#End Region


#Region "RMC"
    Public Class RMC

        Public Sub New(ByVal Felder() As String)

            ' Beispiele:
            ' $--RMC,120000.00,V,                ,,                 ,,000.0,000.0,160412,000.0,W,N,V*19
            ' $--RMC,120002,A,4846.5760359,N,1223.5154219,E,166,1.6,160412,2.7,E,D*0F

        End Sub

    End Class
#End Region


#Region "LLQ"
    Public Class LLQ

        '$PTNL,LLQ,015218.80,161412,1715110.9926,N,05026221747,E, 3, 09, 0.00*13
        Public Enum mögliche_Positionsqualitäten

            Position_nicht_verfügbar_oder_ungültig
            keine_Echtzeitposition_Navigationslösung

            Echtzeitposition_Mehrdeutigkeit_nicht_fixiert
            Echtzeitposition_Mehrdeutigkeit_fixiert

            nicht_definiert

        End Enum

        Public Positionsqualität As mögliche_Positionsqualitäten = mögliche_Positionsqualitäten.nicht_definiert

        Public Koordinatenqualität_in_Meter As Double

        Public Sub New(ByVal Felder() As String)

            ' Same quality mapping as GGQ, with the coordinate quality from field 9.
            Select Case Felder(7)

                Case "0"
                    Positionsqualität = mögliche_Positionsqualitäten.Position_nicht_verfügbar_oder_ungültig
                Case "1"
                    Positionsqualität = mögliche_Positionsqualitäten.keine_Echtzeitposition_Navigationslösung
                Case "2"
                    Positionsqualität = mögliche_Positionsqualitäten.Echtzeitposition_Mehrdeutigkeit_nicht_fixiert
                Case "3"
                    Positionsqualität = mögliche_Positionsqualitäten.Echtzeitposition_Mehrdeutigkeit_fixiert

                Case Else
                    Positionsqualität = mögliche_Positionsqualitäten.nicht_definiert

            End Select

            Koordinatenqualität_in_Meter = String_To_Double(Felder(9))
        End Sub

    End Class
#End Region


#Region "GST"
    Public Class GST
        Public zweiDimensionaleGenauigkeit As Double
        Public dreiDimensionaleGenauigkeit As Double
        Public HöhenGenauigkeit As Double

        'Example
        '$GPGST,185015.000,0.243,0.394,0.167,178.959,0.394,0.167,2.936*43
        'Nachzulesen unter:
        'http://gpsinformation.net/main/gpsstats.htm
        'oder
        'http://www.novatel.com/assets/Documents/Bulletins/GPS_error_stats.pdf

        Public Sub New(ByVal Felder() As String)

            ' Fields 6 and 7 are combined as root-sum-square, e.g. 0.394 and 0.167 give √(0.155236
            ' + 0.027889) ≈ 0.428; if either is not numeric, all three results stay 0.
            If IsNumeric(Felder(6)) AndAlso IsNumeric(Felder(7)) Then

                Dim x As Double = String_To_Double(Felder(6))
                x *= x

                Dim y As Double = String_To_Double(Felder(7))
                y *= y

                zweiDimensionaleGenauigkeit = Math.Sqrt(x + y)

                ' Field 8 is added to the 3D value, e.g. 2.936 gives √(0.183125 + 8.620096) ≈
                ' 2.967, and is also kept unchanged as HöhenGenauigkeit.
                If IsNumeric(Felder(8)) Then
                    Dim z As Decimal = String_To_Decimal(Felder(8))
                    z *= z
                    dreiDimensionaleGenauigkeit = Math.Sqrt(x + y + CDbl(z))

                    HöhenGenauigkeit = CDbl(String_To_Decimal(Felder(8)))
                End If
            End If
        End Sub
    End Class
#End Region

End Class
