' Specialises the GS18 antenna class for tilt measurement. It reports its own antenna type and
' returns True from Verwendet_Schrägmessung and Unterstützt_Absteckung_in_Antennenrichtung. It
' takes the modem name and all connection behaviour unchanged from GPS_Alrinor_GS18.
Imports NorbeTia.Basis
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Schnittstellen

Public Class GPS_Alrinor_GS18_mit_Schrägmessung
    Inherits GPS_Alrinor_GS18

    Public Overrides ReadOnly Property Antennentyp As GPS_Antenne_Basis.mögliche_Antennentypen
        Get
            Antennentyp = GPS_Antenne_Basis.mögliche_Antennentypen.ALRINOR_GS18_mit_Schrägmessung
        End Get
    End Property


    Public Overrides ReadOnly Property Verwendet_Schrägmessung As Boolean
        Get
            Verwendet_Schrägmessung = True
        End Get
    End Property


    Public Overrides ReadOnly Property Unterstützt_Absteckung_in_Antennenrichtung As Boolean
        Get
            Unterstützt_Absteckung_in_Antennenrichtung = True
        End Get
    End Property

End Class
