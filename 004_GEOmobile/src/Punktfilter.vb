' Holds the criteria for selecting points: number range, status and code strings, a choice between
' new and old points, and two flags. istFilterLeer reports whether the filter would restrict
' anything.
Option Explicit On
Option Strict On


Public NotInheritable Class Punktfilter
    Public PNR_von As String = ""
    Public PNR_bis As String = ""
    Public LST As String = ""
    Public HST As String = ""
    Public SY As String = ""
    Public OA As String = ""
    Public ABM As String = ""
    Public GST As String = ""
    Public KST As String = ""
    Public DES As String = ""
    Enum mögliche_PunktArten
        Neu_und_Alt = 0
        nur_Neu = 1
        nur_Alt = 2
    End Enum
    Public PunktArt As mögliche_PunktArten = mögliche_PunktArten.Neu_und_Alt
    Public nur_aktuelle_LSTs As Boolean
    Public genaue_Entsprechung As Boolean

    ''' <summary>
    ''' True only when every text field is blank after trimming, PunktArt is Neu_und_Alt and
    ''' nur_aktuelle_LSTs is True. genaue_Entsprechung is not checked.
    ''' </summary>
    Public Function istFilterLeer() As Boolean
        If PNR_von.Trim <> "" Then Return False
        If PNR_bis.Trim <> "" Then Return False
        If LST.Trim <> "" Then Return False
        If HST.Trim <> "" Then Return False
        If SY.Trim <> "" Then Return False
        If OA.Trim <> "" Then Return False
        If ABM.Trim <> "" Then Return False
        If GST.Trim <> "" Then Return False
        If KST.Trim <> "" Then Return False
        If DES.Trim <> "" Then Return False
        If PunktArt <> mögliche_PunktArten.Neu_und_Alt Then Return False
        ' nur_aktuelle_LSTs defaults to False, so a newly created filter counts as not empty until
        ' this flag is set.
        If Not nur_aktuelle_LSTs Then Return False
        Return True
    End Function
End Class
