''' <summary>
''' Read-only record of one log entry for a measured value: the Berechnung it belongs to, the point
''' number PNR, an error text, the Meßstapel name and the calculation's index in that Meßstapel. The
''' constructor sets every value once, and the read-only properties only expose them. The string
''' fields start as empty strings but take whatever the constructor is given, including Nothing.
''' </summary>
Public NotInheritable Class Messwerte_Log_Eintrag
    Private _zugehörige_Berechnung As Berechnung
    Public ReadOnly Property zugehörige_Berechnung() As Berechnung
        Get
            Return _zugehörige_Berechnung
        End Get
    End Property
    Private _PNR As String = ""
    Public ReadOnly Property PNR() As String
        Get
            Return _PNR
        End Get
    End Property
    Private _FehlerInfo As String = ""
    Public ReadOnly Property FehlerInfo() As String
        Get
            Return _FehlerInfo
        End Get
    End Property
    Private _Meßstapel As String = ""
    Public ReadOnly Property Meßstapel() As String
        Get
            Return _Meßstapel
        End Get
    End Property
    Private _Berechnung_Index_in_Meßstapel As Int32 = 0
    Public ReadOnly Property Berechnung_Index_in_Meßstapel() As Int32
        Get
            Return _Berechnung_Index_in_Meßstapel
        End Get
    End Property
    Public Sub New(ByVal zugehörige_Berechnung As Berechnung, ByVal PNR As String, ByVal FehlerInfo As String, ByVal Meßstapelname As String, ByVal Berechnung_Index_in_Meßstapel As Int32)
        _zugehörige_Berechnung = zugehörige_Berechnung
        _PNR = PNR
        _FehlerInfo = FehlerInfo
        _Meßstapel = Meßstapelname
        _Berechnung_Index_in_Meßstapel = Berechnung_Index_in_Meßstapel
    End Sub
End Class
