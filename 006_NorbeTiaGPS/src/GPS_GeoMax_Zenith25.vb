''' <summary>
''' Built on GPS_Alrinor_GS14 behaviour, with its own receiver type and modem name.
''' </summary>
Public Class GPS_GeoMax_Zenith25

    Inherits GPS_Alrinor_GS14

    '**************************************************************
    ' Modembezeichnung
    '**************************************************************
    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.GEOMAX_ZENITH25
        End Get
    End Property

    ''' <summary>
    ''' Cache for the modem name. On the first read it is filled by calling
    ''' Modembezeichnung_ermitteln with "Cinterion PHS8", and it is looked up again on every later
    ''' read while the result is still null or empty.
    ''' </summary>
    Private _Modembezeichnung As String
    Protected Overrides ReadOnly Property Modembezeichnung() As String
        Get
            If String.IsNullOrEmpty(_Modembezeichnung) Then
                _Modembezeichnung = Modembezeichnung_ermitteln("Cinterion PHS8")
            End If

            Return _Modembezeichnung
        End Get
    End Property

End Class
