''' <summary>
''' Holds one polar measurement point: PNR and text fields, computed coordinates, measurement
''' settings, attached Linienerfassungen and photo file names, with the raw readings in a nested
''' clsMessdaten that is created with the object. The constructor only presets LST, HST and
''' Reflektorhöhe. The _vorhanden functions report whether readings or text properties were entered,
''' and they treat unset defaults as empty.
''' </summary>
Public NotInheritable Class Polarpunkt
    Public PNR As String = String.Empty
    Public OA As String = String.Empty
    Public OA_SelectedIndex As Int32
    Public SY As String = String.Empty
    Public ABM As String = String.Empty
    Public GST As String = String.Empty
    Public DES As String = String.Empty
    Public KST As String = String.Empty

    ''' <summary>
    ''' True if S or R is non-zero or Z is neither 0 nor 100.0, so a Z of exactly 100.0 alone does
    ''' not count.
    ''' </summary>
    Public Function Messdaten_SRZ_vorhanden() As Boolean
        If Messdaten.S <> 0.0 Then Return True
        If Messdaten.R <> 0.0 Then Return True
        If Messdaten.Z <> 0.0 AndAlso Messdaten.Z <> 100.0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Same rule for the second set, and since Z2 starts at 100.0, a fresh object returns False.
    ''' </summary>
    Public Function Messdaten_S2R2Z2_vorhanden() As Boolean
        If Messdaten.S2 <> 0.0 Then Return True
        If Messdaten.R2 <> 0.0 Then Return True
        If Messdaten.Z2 <> 0.0 AndAlso Messdaten.Z2 <> 100.0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Nothing and whitespace-only text count as empty. PNR, LST, HST and the numeric fields are
    ''' not checked.
    ''' </summary>
    Public Function Eigenschaften_vorhanden() As Boolean
        If Not (OA Is Nothing) AndAlso OA.Trim <> String.Empty Then Return True
        If Not (SY Is Nothing) AndAlso SY.Trim <> String.Empty Then Return True
        If Not (ABM Is Nothing) AndAlso ABM.Trim <> String.Empty Then Return True
        If Not (GST Is Nothing) AndAlso GST.Trim <> String.Empty Then Return True
        If Not (DES Is Nothing) AndAlso DES.Trim <> String.Empty Then Return True
        If Not (KST Is Nothing) AndAlso KST.Trim <> String.Empty Then Return True
        If Not (Bemerkung Is Nothing) AndAlso Bemerkung.Trim <> String.Empty Then Return True
        Return False
    End Function

    Public NotInheritable Class clsMessdaten
        Public S As Double
        Public R As Double
        Public Z As Double

        Public S2 As Double
        Public R2 As Double
        ''' <summary>
        ''' Starts at 100.0, a value the _vorhanden checks treat as no reading.
        ''' </summary>
        Public Z2 As Double = 100.0

        Public Exz_Lin As Double
        Public Exz_Seit As Double
    End Class

    Public LST As String = String.Empty
    Public HST As String = String.Empty
    Public X_Koordinate As Double
    Public Y_Koordinate As Double
    Public Z_Koordinate As Double
    Public Punktcode_SelectedIndex As Berechnungsschritt.mögliche_Punktcodes = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
    Public Reflektorhöhe As Double
    Public Bemerkung As String = String.Empty
    Public ID As Int32 = -1
    Public BerechnungsschrittID As Int32 = -1
    Public Ziel_ALT_Koordinaten As Boolean

    Public Linienerfassungen As New List(Of Linienerfassung)
    Public Sub New(ByVal Default_LST As String, ByVal Default_HST As String, ByVal Reflektorhöhe_Vorschlag As Double)
        LST = Default_LST
        HST = Default_HST
        Reflektorhöhe = Reflektorhöhe_Vorschlag
    End Sub

    Public Messung_PPM As Double
    Public Messung_Prismenkonstante As Double
    Public Messung_Datum As Date
    Public Messung_Prismenname As String = String.Empty
    Public Foto_Dateinamen As New List(Of String)


    Public Messdaten As New clsMessdaten
End Class
