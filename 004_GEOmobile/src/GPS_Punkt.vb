' A mutable record for one GPS-surveyed point. It holds attribute strings, projected and raw GPS
' coordinates, quality values kept as text, photo file names, line captures and raw measurement
' records, all as public fields. The constructor seeds the antenna height from its argument and
' GST from a configuration default. The two check functions tell callers whether GPS coordinates
' or any descriptive attributes are already filled in.
Imports System.Collections.Generic

Imports NorbeTia.GPS

Public NotInheritable Class GPS_Punkt

    'ACHTUNG: Bei neuen Eigenschaften oder neuen Datenanweisungen sind Anpassungen in der Klasse Linernerfassung nötig

    Public PNR As String = String.Empty
    Public OA As String = String.Empty
    Public OA_SelectedIndex As Integer
    Public SY As String = String.Empty
    Public ABM As String = String.Empty
    Public GST As String = String.Empty
    Public DES As String = String.Empty
    Public KST As String = String.Empty
    Public SH As Double

    Public X_Koordinate As Double
    Public Y_Koordinate As Double
    Public Z_Koordinate As Double

    Public X_Koordinate_GPS As Double
    Public Y_Koordinate_GPS As Double
    Public Z_Koordinate_GPS As Double

    Public Geoidundulation As Double

    Public Linienerfassungen As New List(Of Linienerfassung)

    Public Punktcode_SelectedIndex As Berechnungsschritt.mögliche_Punktcodes = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
    Public Bemerkung As String = String.Empty
    Public Bemerkung_intern As String = String.Empty

    ''' <summary>
    ''' Both IDs start at -1 and keep that value until a caller assigns them.
    ''' </summary>
    Public ID As Integer = -1
    Public BerechnungsschrittID As Integer = -1

    Public Foto_Dateinamen As New List(Of String)
    Public Schrägmessung_durchgeführt As Boolean

    Public Messdaten As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)

    Public Antennenhöhe As Double
    Public Anzahl_der_Epochen As Integer
    Public Datum As DateTime

    Public PDOP As String = String.Empty
    Public HDOP As String = String.Empty
    Public VDOP As String = String.Empty
    Public Genauigkeit_Höhe As String = String.Empty
    Public KQ2D As String = String.Empty
    Public KQ3D As String = String.Empty
    Public SV As String = String.Empty

    Public VRS As String = String.Empty


    ''' <summary>
    ''' Coordinates count as present only when both X and Y GPS values are non-zero, and Z is
    ''' ignored. A point with X = 0 and Y = 5 is therefore reported as having no GPS coordinates.
    ''' </summary>
    Public Function GPS_Koordinaten_vorhanden() As Boolean
        If Me.X_Koordinate_GPS <> 0 AndAlso Me.Y_Koordinate_GPS <> 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Returns True at the first attribute that is set. Whitespace-only strings count as empty, and
    ''' PNR, Bemerkung_intern and the coordinates are not consulted.
    ''' </summary>
    Public Function Eigenschaften_vorhanden() As Boolean
        'Prüfung, ob Eigenschaften vorhanden sind. OA, SY und weitere. Wird z.B. benötigt um manuelle Lage zu übernehmen.
        If Not Me.OA Is Nothing AndAlso Not Me.OA.Trim = String.Empty Then Return True
        If Not Me.SY Is Nothing AndAlso Not Me.SY.Trim = String.Empty Then Return True
        If Not Me.ABM Is Nothing AndAlso Not Me.ABM.Trim = String.Empty Then Return True
        If Not Me.GST Is Nothing AndAlso Not Me.GST.Trim = String.Empty Then Return True
        If Not Me.DES Is Nothing AndAlso Not Me.DES.Trim = String.Empty Then Return True
        If Not Me.KST Is Nothing AndAlso Not Me.KST.Trim = String.Empty Then Return True
        If Not Me.Bemerkung Is Nothing AndAlso Not Me.Bemerkung.Trim = String.Empty Then Return True
        ' SH counts as set only when non-zero, so a height of exactly 0 is treated like an empty
        ' attribute.
        If Me.SH <> 0 Then Return True

        Return False
    End Function

    Public Sub New(Optional ByVal Antennenhöhe_Vorschlag As Double = 0)
        Me.Antennenhöhe = Antennenhöhe_Vorschlag

        ' GST takes the configured default only if IsNumeric accepts it; otherwise GST stays
        ' empty.
        Dim GST_default As String = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Default_GST)
        If IsNumeric(GST_default) Then Me.GST = GST_default
    End Sub

End Class
