' Exchanges survey points with a project database through native library calls, using temporary
' CSV files to pass the data. Reading has the native side write a project's points into a temp
' file. Each line becomes a Punkte object, whose WGS84 ellipsoidal radian coordinates are
' converted to zone-prefixed UTM, and the list is then filtered. Writing turns points into CSV
' lines in a temp file and hands that file's path to the native side. Each native entry point is
' declared twice, and a version check in Basis.Funktionen decides which library is called.
Imports System.Runtime.InteropServices
Imports NorbeTia
Imports NorbeTia.Basis

Public NotInheritable Class AlrinorDBX

#Region "Unmanaged Code"

    ''' <summary>
    ''' Every entry point takes a folder, a database name and a file or job name as UTF-16 strings
    ''' (LPWStr). The _alt variants bind the same exported names in the second library and are
    ''' called only when the version check returns False.
    ''' </summary>
    Friend Class NativeMethods

        Friend Declare Sub setPunkteFuerGeointMobileWINCE Lib "Supersonic CS15.dll" Alias "setPunkteFuerGeointMobile" (<MarshalAs(UnmanagedType.LPWStr)> ByVal Ordnername As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal Datenbankname As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal CSVDatei As String)
        Friend Declare Sub getPunkteFuerGeointMobileWINCE Lib "Supersonic CS15.dll" Alias "getPunkteFuerGeointMobile" (<MarshalAs(UnmanagedType.LPWStr)> ByVal Ordnername As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal Datenbankname As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal CSVDatei As String)

        Friend Declare Sub ErstelleProjektFuerGeointMobileWINCE Lib "Supersonic CS15.dll" Alias "ErstelleProjektFuerGeointMobile" (<MarshalAs(UnmanagedType.LPWStr)> ByVal Ordnername As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal Datenbankname As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal Jobname As String)

        Friend Declare Sub setPunkteFuerGeointMobileWINCE_alt Lib "Supersonic CS15_comp.dll" Alias "setPunkteFuerGeointMobile" (<MarshalAs(UnmanagedType.LPWStr)> ByVal Ordnername As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal Datenbankname As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal CSVDatei As String)
        Friend Declare Sub getPunkteFuerGeointMobileWINCE_alt Lib "Supersonic CS15_comp.dll" Alias "getPunkteFuerGeointMobile" (<MarshalAs(UnmanagedType.LPWStr)> ByVal Ordnername As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal Datenbankname As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal CSVDatei As String)

        Friend Declare Sub ErstelleProjektFuerGeointMobileWINCE_alt Lib "Supersonic CS15_comp.dll" Alias "ErstelleProjektFuerGeointMobile" (<MarshalAs(UnmanagedType.LPWStr)> ByVal Ordnername As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal Datenbankname As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal Jobname As String)

    End Class
#End Region

#Region "Helfer"

    ''' <summary>
    ''' Overwrites Zieldatei (append is False) with one line per list entry. Encoding.UTF8 also
    ''' writes a byte order mark at the start of the file.
    ''' </summary>
    Private Shared Sub WriteAllText(ByVal Zieldatei As String, ByVal lines As List(Of String))
        Using sw As IO.StreamWriter = New IO.StreamWriter(Zieldatei, False, System.Text.Encoding.UTF8)
            For i As Int32 = 0 To lines.Count - 1
                sw.WriteLine(lines(i))
            Next
            sw.Flush()
        End Using
    End Sub

#End Region

#Region "Read"

    ''' <summary>
    ''' Projekt is a full path; only its folder and its name without extension reach the native
    ''' call. With nur_gemessene_Punkte True, the measurement fields are parsed, reference IDs are
    ''' propagated and unmeasured points are dropped. With False, entries that are both measured and
    ''' unmeasured are resolved instead. Exceptions from parsing a line are not caught here.
    ''' </summary>
    Public Shared Function leseGEOIntPunkte(ByVal Projekt As String, Optional ByVal nur_gemessene_Punkte As Boolean = False) As List(Of Punkte)
        Dim Datenverzeichnis As String
        Datenverzeichnis = System.IO.Path.GetDirectoryName(Projekt)
        Projekt = System.IO.Path.GetFileNameWithoutExtension(Projekt)

        Dim lst As New List(Of Punkte)

        ' GetTempFileName already creates an empty file, so the native call writes into an
        ' existing file, which is deleted after parsing.
        Dim tmp As String = System.IO.Path.GetTempFileName
        If Global.NorbeTia.Basis.Funktionen.ist_aktuelle_SmartworX_Version_installiert() Then
            NativeMethods.getPunkteFuerGeointMobileWINCE(Datenverzeichnis, Projekt, tmp)
        Else
            NativeMethods.getPunkteFuerGeointMobileWINCE_alt(Datenverzeichnis, Projekt, tmp)
        End If

        If IO.File.Exists(tmp) Then
            Dim lines As List(Of String) = Global.NorbeTia.Basis.Funktionen.ReadAllLines(tmp)
            Dim tmp_punkt As Punkte

            For Each line As String In lines
                line = line.Trim
                ' Only lines ending in ';' are treated as point records; any other line is
                ' skipped. The semicolon is stripped before parsing.
                If line.EndsWith(";") Then
                    line = line.Remove(line.Length - 1, 1)
                    tmp_punkt = Punkte.Von_CSV_Zeile(line, nur_gemessene_Punkte)
                    ' getKoordinate returns Nothing for every datum/system pair except WGS84
                    ' ellipsoidal, so such points never enter the list.
                    If tmp_punkt.ETRSKoordinate IsNot Nothing Then lst.Add(tmp_punkt)
                End If
            Next
            IO.File.Delete(tmp)
        End If

        If lst.Count > 0 Then
            If nur_gemessene_Punkte Then
                ' IDs follow file order. A 'RTCM-Ref' entry sets the current ID from the text
                ' after its eight-character prefix ('RTCM-Ref 17' gives 17), and every later point
                ' takes that ID until the next reference entry. Points before the first reference
                ' keep -1. A non-numeric suffix throws, is caught below, and leaves the previous
                ' ID in force.
                Dim RTCM_Ref_ID As Int32 = 0
                For i As Int32 = 0 To lst.Count - 1
                    Try
                        If lst(i).Punktnummer.StartsWith("RTCM-Ref") Then
                            RTCM_Ref_ID = CInt(lst(i).Punktnummer.Substring(8).Trim)
                        Else
                            If RTCM_Ref_ID > 0 Then
                                lst(i).virtuelle_ReferenzstationID = RTCM_Ref_ID
                            End If
                        End If
                    Catch ex As Exception
                        ' Conversion errors are swallowed; execution stops here only when a
                        ' debugger is attached.
                        If Debugger.IsAttached Then Debugger.Break()
                    End Try
                Next
            End If
        End If

        If lst.Count > 0 Then
            If nur_gemessene_Punkte = False Then    ' Doppeltgemessene Punkte entfernen
                ' verw_Punkte1 collects the numbers of measured points and verw_Punkte2 those of
                ' unmeasured ones, each without repeats.
                Dim verw_Punkte1 As New List(Of String)
                Dim verw_Punkte2 As New List(Of String)
                For Each punkt In lst
                    If punkt.ist_gemessen Then
                        If verw_Punkte1.Contains(punkt.Punktnummer) = False Then verw_Punkte1.Add(punkt.Punktnummer)
                    Else
                        If verw_Punkte2.Contains(punkt.Punktnummer) = False Then verw_Punkte2.Add(punkt.Punktnummer)
                    End If
                Next
                ' A measured point is dropped when an unmeasured point shares its number, and an
                ' unmeasured point is dropped when no measured point has its number. Example:
                ' measured A, unmeasured A, unmeasured B, measured C leaves unmeasured A and
                ' measured C.
                Dim Ids_zum_löschen As New List(Of Int32)
                For i As Integer = 0 To lst.Count - 1
                    With lst(i)
                        If .ist_gemessen Then
                            If verw_Punkte2.Contains(.Punktnummer) Then Ids_zum_löschen.Add(i)
                        Else
                            If verw_Punkte1.Contains(.Punktnummer) = False Then Ids_zum_löschen.Add(i)
                        End If
                    End With
                Next
                If Ids_zum_löschen.Count > 0 Then
                    ' Indices were collected in ascending order, so removing from the end keeps
                    ' the remaining indices valid.
                    For j As Int32 = Ids_zum_löschen.Count - 1 To 0 Step -1
                        lst.RemoveAt(Ids_zum_löschen(j))
                    Next
                End If
            Else
                ' Iterating backwards keeps RemoveAt from skipping the element that slides into
                ' the freed slot.
                For i = lst.Count - 1 To 0 Step -1
                    If lst(i).ist_gemessen = False Then lst.RemoveAt(i)
                Next
            End If
        End If

        Return lst
    End Function

#End Region

#Region "Write"

    ''' <summary>
    ''' Acts only when ProjektDatei does not exist yet: it issues the native call and returns True
    ''' without checking that a file was created. If the file already exists, it returns False. The
    ''' job name is the file name up to the first underscore, so a file named Nord_A gives database
    ''' 'Nord_A' and job 'Nord'.
    ''' </summary>
    Public Shared Function ErstelleProjekt(ByVal ProjektDatei As String) As Boolean
        Dim Datenverzeichnis As String = System.IO.Path.GetDirectoryName(ProjektDatei)
        Dim Projekt As String = System.IO.Path.GetFileNameWithoutExtension(ProjektDatei)
        Dim Projektname As String = Projekt
        If Projektname.Contains("_") Then Projektname = Projektname.Split("_"c)(0)
        If System.IO.File.Exists(ProjektDatei) = False Then
            If Global.NorbeTia.Basis.Funktionen.ist_aktuelle_SmartworX_Version_installiert() Then
                NativeMethods.ErstelleProjektFuerGeointMobileWINCE(Datenverzeichnis, Projekt, Projektname)
            Else
                NativeMethods.ErstelleProjektFuerGeointMobileWINCE_alt(Datenverzeichnis, Projekt, Projektname)
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Instance method, unlike the other public members. Writes To_CSV_Zeile for each point into a
    ''' temp file and passes its path, together with Projekt's folder and extension-less name, to
    ''' the native set call. It then deletes the file. The result is True regardless of what the
    ''' native call does.
    ''' </summary>
    Public Function SchreibeGeoIntPunkte(ByVal Projekt As String, ByVal lst As List(Of Punkte)) As Boolean
        Dim lines As New List(Of String)
        For Each punkt As Punkte In lst
            lines.Add(punkt.To_CSV_Zeile())
        Next

        Dim tmp As String = System.IO.Path.GetTempFileName
        WriteAllText(tmp, lines)

        Dim Datenverzeichnis As String = System.IO.Path.GetDirectoryName(Projekt)
        Projekt = System.IO.Path.GetFileNameWithoutExtension(Projekt)
        If Global.NorbeTia.Basis.Funktionen.ist_aktuelle_SmartworX_Version_installiert() Then
            NativeMethods.setPunkteFuerGeointMobileWINCE(Datenverzeichnis, Projekt, tmp)
        Else
            NativeMethods.setPunkteFuerGeointMobileWINCE_alt(Datenverzeichnis, Projekt, tmp)
        End If
        If System.IO.File.Exists(tmp) Then System.IO.File.Delete(tmp)

        Return True
    End Function

#End Region

#Region "Hilfsmethoden"

    ''' <summary>
    ''' Rounds to a whole number, then reads the zone from the digits. Eight digits yield the first
    ''' two: 33412345.6 becomes '33412346', giving 33. Seven digits yield '3' followed by the first
    ''' digit: 3512345 gives 33. Any other length returns Nothing, which is 0 for Int32.
    ''' </summary>
    Public Shared Function UTMZoneErmittelnAusRW(ByVal RW As Double) As Int32
        Dim RW_Text As String = Convert.ToInt64(RW).ToString
        If RW_Text.Length = 8 Then
            Return CInt(RW_Text.Substring(0, 2))
        ElseIf RW_Text.Length = 7 Then
            Return CInt("3" & CInt(RW_Text.Substring(0, 1)))
        End If
        Return Nothing
    End Function

#End Region

#Region "Umrechnungen"

#Region "Datentypen"

    ''' <summary>
    ''' Fields left at -1 were not read from the CSV line. Parsing fills only Punktnummer,
    ''' ist_gemessen and ETRSKoordinate for every line; Lagestatus and Höhenstatus keep their
    ''' defaults.
    ''' </summary>
    Public Class Punkte
        Public Punktnummer As String = String.Empty
        Public ETRSKoordinate As New Koordinate
        Public PDOP As Double = -1
        Public HDOP As Double = -1
        Public Lagestatus As String = "489"
        Public Höhenstatus As String = "100"
        Public ist_gemessen As Boolean
        Public Antennenhöhe As Double = -1
        Public Satelliten_Gesamt As Int32 = -1
        Public Satelliten_GPS As Int32 = -1
        Public KQ_2D As Double = -1
        Public KQ_3D As Double = -1
        Public virtuelle_ReferenzstationID As Int32 = -1
        Public GPS_Woche As Int32 = 0
        <CLSCompliant(False)>
        Public GPS_Zeit_seit_Wochenbeginn_in_ms As ULong = 0
        <CLSCompliant(False)>
        Public Epochen_in_ms As ULong = 0
        ''' <summary>
        ''' Field 0 is the measured flag ('1' means measured), field 1 the point number, fields 2
        ''' and 3 the integer codes of GeodeticDatumKindT and CoordSystemKindT, and fields 4 to 6
        ''' the ordinates. Dots are replaced by commas before CDbl, which parses by the current
        ''' culture, so these values parse as decimals only where the comma is the decimal
        ''' separator.
        ''' </summary>
        Public Shared Function Von_CSV_Zeile(line As String, Optional ByVal alle_Messdaten_einlesen As Boolean = False) As Punkte
            Dim Felder() As String = line.Split(","c)
            Felder(Felder.Length - 1) = Felder(Felder.Length - 1).Replace(";", String.Empty)
            Dim punkt As New Punkte
            punkt.ist_gemessen = (Felder(0) = "1")
            punkt.Punktnummer = Felder(1)
            Dim x As Double = CDbl(Felder(4).Replace(".", ","))
            Dim y As Double = CDbl(Felder(5).Replace(".", ","))
            Dim h As Double = CDbl(Felder(6).Replace(".", ","))
            punkt.ETRSKoordinate = getKoordinate(CType(CInt(Felder(2)), GeodeticDatumKindT), CType(CInt(Felder(3)), CoordSystemKindT), x, y, h)
            ' Fields 7 to 16 are read only on request, and the line must then have at least 17
            ' fields or indexing throws. An empty or non-numeric field keeps its default. PDOP and
            ' HDOP are rounded to 1 decimal, Antennenhöhe to 2, and KQ_2D and KQ_3D to 3.
            If alle_Messdaten_einlesen Then
                If Felder(7) <> String.Empty Then
                    If IsNumeric(Felder(7)) Then punkt.PDOP = Global.NorbeTia.Basis.Funktionen.Runden(Convert.ToDouble(Felder(7).Replace(".", ",")), 1)
                End If
                If Felder(8) <> String.Empty Then
                    If IsNumeric(Felder(8)) Then punkt.HDOP = Global.NorbeTia.Basis.Funktionen.Runden(Convert.ToDouble(Felder(8).Replace(".", ",")), 1)
                End If
                If Felder(9) <> String.Empty Then
                    If IsNumeric(Felder(9)) Then punkt.Antennenhöhe = Global.NorbeTia.Basis.Funktionen.Runden(Convert.ToDouble(Felder(9).Replace(".", ",")), 2)
                End If
                If Felder(10) <> String.Empty Then
                    If IsNumeric(Felder(10)) Then punkt.Satelliten_Gesamt = CInt(Felder(10).Replace(".", ","))
                End If
                If Felder(11) <> String.Empty Then
                    If IsNumeric(Felder(11)) Then punkt.Satelliten_GPS = CInt(Felder(11).Replace(".", ","))
                End If
                If Felder(12) <> String.Empty Then
                    If IsNumeric(Felder(12)) Then punkt.KQ_2D = Global.NorbeTia.Basis.Funktionen.Runden(Convert.ToDouble(Felder(12).Replace(".", ",")), 3)
                End If
                If Felder(13) <> String.Empty Then
                    If IsNumeric(Felder(13)) Then punkt.KQ_3D = Global.NorbeTia.Basis.Funktionen.Runden(Convert.ToDouble(Felder(13).Replace(".", ",")), 3)
                End If
                If Felder(14) <> String.Empty Then
                    If IsNumeric(Felder(14)) Then punkt.GPS_Zeit_seit_Wochenbeginn_in_ms = CULng(Felder(14).Replace(".", ","))
                End If
                If Felder(15) <> String.Empty Then
                    If IsNumeric(Felder(15)) Then punkt.GPS_Woche = CInt(Felder(15).Replace(".", ","))
                End If
                If Felder(16) <> String.Empty Then
                    If IsNumeric(Felder(16)) Then punkt.Epochen_in_ms = CULng(Felder(16).Replace(".", ","))
                End If
                ' Only this branch adjusts the height by Antennenhöhe; lines read without
                ' measurement data keep the height from field 6.
                If punkt.ETRSKoordinate IsNot Nothing Then punkt.ETRSKoordinate.H += punkt.Antennenhöhe
            End If
            Return punkt
        End Function
        ''' <summary>
        ''' Writes the number, then the fixed values 1, 3 and 2, then X, Y and H with '.' as decimal
        ''' separator, closed by ';'. This layout differs from the one Von_CSV_Zeile reads, which
        ''' starts with the measured flag.
        ''' </summary>
        Public Function To_CSV_Zeile() As String
            Dim txt As New System.Text.StringBuilder
            txt.Append(Punktnummer)
            txt.Append(",")
            txt.Append("1")
            txt.Append(",")
            txt.Append("3")
            txt.Append(",")
            txt.Append("2")
            txt.Append(",")
            txt.Append(ETRSKoordinate.X.ToString.Replace(",", "."))
            txt.Append(",")
            txt.Append(ETRSKoordinate.Y.ToString.Replace(",", "."))
            txt.Append(",")
            txt.Append(ETRSKoordinate.H.ToString.Replace(",", "."))
            txt.Append(";")
            Return txt.ToString
        End Function
        ''' <summary>
        ''' Seconds plus one, rounded by CInt to the nearest integer with ties to even: 3000 ms
        ''' gives 4, and 2500 ms gives 3.5, which rounds to 4.
        ''' </summary>
        Public ReadOnly Property Epochen As Int32
            Get
                Return CInt(Me.Epochen_in_ms / 1000 + 1)
            End Get
        End Property
        ''' <summary>
        ''' Needs both the week and the time of week above zero; otherwise it returns the default
        ''' Date. Milliseconds are rounded to whole seconds before the conversion.
        ''' </summary>
        Public ReadOnly Property Datum As Date
            Get
                If Me.GPS_Woche > 0 AndAlso Me.GPS_Zeit_seit_Wochenbeginn_in_ms > 0 Then
                    Return Global.NorbeTia.GPS.Funktionen.Get_Date_from_GPS(Me.GPS_Woche, CInt(Me.GPS_Zeit_seit_Wochenbeginn_in_ms / 1000))
                End If
                Return Nothing
            End Get
        End Property
    End Class
    ''' <summary>
    ''' The meaning of the fields depends on the caller. After getKoordinate, Y holds the
    ''' zone-prefixed Rechtswert and X the Hochwert; the transform methods use Y and X for
    ''' geographic values in degrees.
    ''' </summary>
    Public Class Koordinate
        Public X As Double
        Public Y As Double
        Public H As Double
    End Class
    ''' <summary>
    ''' Values match the integer codes in CSV field 2; getKoordinate handles only GD_WGS84.
    ''' </summary>
    Private Enum GeodeticDatumKindT
        GD_WGS84 = 0
        GD_Local = 1
        GD_Local2 = 2
    End Enum
    ''' <summary>
    ''' Values match CSV field 3; only CS_Ellipsoidal combined with GD_WGS84 yields a coordinate.
    ''' </summary>
    Private Enum CoordSystemKindT
        CS_Undefined = 0
        CS_Cartesian = 1
        CS_Ellipsoidal = 2
        CS_Grid = 3
        CS_Vertical = 4
    End Enum

#End Region

    ''' <summary>
    ''' Ord1 and Ord2 arrive in radians and are converted to degrees; Ord3 is kept as the height.
    ''' The zone comes from the longitude, and zone × 1,000,000 is added to Y: Rechtswert 412345.6
    ''' in zone 33 becomes 33412345.6, the form UTMZoneErmittelnAusRW reads back.
    ''' </summary>
    Private Shared Function getKoordinate(DatumKind As GeodeticDatumKindT, SystemKind As CoordSystemKindT, Ord1 As Double, Ord2 As Double, Ord3 As Double) As Koordinate
        Select Case DatumKind
            Case GeodeticDatumKindT.GD_WGS84
                Select Case SystemKind
                    Case CoordSystemKindT.CS_Ellipsoidal
                        Dim Koordinaten_Etrs As New Koordinate
                        Dim lat, lon As Double
                        lat = Ord1 * (180 / Math.PI)
                        lon = Ord2 * (180 / Math.PI)
                        Koordinaten_Etrs.H = Ord3

                        Dim UtmZone = UTMZoneErmittelnAusBreite(lon)
                        ' Latitude goes into Y and longitude into X. TransformGEOgrafToUTM passes
                        ' Y first and X second to LatLonToUTMXY and overwrites both with the
                        ' result.
                        Dim UTM As New Koordinate : UTM.Y = lat : UTM.X = lon
                        TransformGEOgrafToUTM(UtmZone, UTM)
                        Koordinaten_Etrs.Y = UTM.Y + UtmZone * 1000000
                        Koordinaten_Etrs.X = UTM.X
                        Return Koordinaten_Etrs
                End Select
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Forced zone per value of Globale_Objekte.Parameter.Bundesland: 33 for MV, BB and SN, 32 for
    ''' TH and NW, and 0 (no override) for anything else.
    ''' </summary>
    Private Shared ReadOnly Property Streifenkennung_erzwingen As Int32
        Get
            Select Case Globale_Objekte.Parameter.Bundesland
                Case "MV", "BB", "SN"
                    Return 33
                Case "TH", "NW"
                    Return 32
            End Select
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Despite the parameter name, getKoordinate passes a longitude in degrees. Above 5 up to 12
    ''' gives 32, above 12 up to 18 gives 33, and anything else gives 0. A non-zero result is
    ''' replaced by the forced zone when one is set: 13.4 gives 33, but 32 when Bundesland is NW. A
    ''' 0 result is never overridden.
    ''' </summary>
    Public Shared Function UTMZoneErmittelnAusBreite(Breite As Double) As Int32
        Dim UtmZone As Int32

        If Breite > 5 AndAlso Breite <= 12 Then UtmZone = 32     ' Zone 32
        If Breite > 12 AndAlso Breite <= 18 Then UtmZone = 33    ' Zone 33

        If UtmZone > 0 Then
            Dim ombc_api = Streifenkennung_erzwingen
            If ombc_api > 0 Then Return ombc_api
        End If
        Return UtmZone
    End Function

    ''' <summary>
    ''' Converts every coordinate in place. When UTMZone is 0, the zone is picked from the first
    ''' coordinate's Y (below 9 gives 32, otherwise 33). Because the parameter is reassigned, that
    ''' zone stays for all later coordinates. A single UTMUmrechner is reused, with WGS84() called
    ''' before each conversion.
    ''' </summary>
    Public Shared Sub TransformGEOgrafToUTM(ByVal UTMZone As Int32, ByVal ParamArray Koordinaten() As Koordinate)
        Dim Laengengrad, Breitengrad As Double
        Dim u As New UTMUmrechner
        Dim Rechtswert, Hochwert As Double
        For Each Koords In Koordinaten
            Laengengrad = Koords.Y
            Breitengrad = Koords.X
            If UTMZone = 0 Then
                If Laengengrad < 9 Then UTMZone = 32 Else UTMZone = 33
            End If
            u.WGS84()
            u.LatLonToUTMXY(Laengengrad, Breitengrad, UTMZone, Rechtswert, Hochwert)
            Koords.Y = Rechtswert
            Koords.X = Hochwert
        Next
    End Sub

    ''' <summary>
    ''' Converts zone-prefixed coordinates back in place, turning the outputs from radians into
    ''' degrees. When UTMZone is 0, the zone comes from the first two digits of Y (33412345.6 gives
    ''' 33) and is kept for later coordinates. A Y below 32000000 sets that coordinate to 0/0 and
    ''' ends the loop, leaving the remaining coordinates unchanged.
    ''' </summary>
    Public Shared Sub TransformUTMToGEOgraf(ByVal UTMZone As Int32, ByVal ParamArray Koordinaten() As Koordinate)
        Dim Laengengrad, Breitengrad As Double
        For Each Koords In Koordinaten
            Dim u As New UTMUmrechner
            u.WGS84()
            If UTMZone = 0 Then
                If Koords.Y < 32000000 Then
                    Koords.Y = 0 : Koords.X = 0
                    Exit For
                Else
                    UTMZone = CInt(Val(Koords.Y.ToString.Substring(0, 2)))
                End If
            End If
            u.UTMXYToLatLon(Koords.Y, Koords.X, UTMZone, False, Laengengrad, Breitengrad)
            Laengengrad = Laengengrad * (180 / Math.PI)
            Breitengrad = Breitengrad * (180 / Math.PI)
            Koords.Y = Laengengrad
            Koords.X = Breitengrad
        Next
    End Sub

#End Region

End Class
