' Identifies the antenna as ALRINOR_GS16 and takes all other behaviour unchanged from
' GPS_Alrinor_GS14.
Imports NorbeTia.Basis
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Schnittstellen

Public Class GPS_Alrinor_GS16 : Inherits GPS_Alrinor_GS14

    Public Overrides ReadOnly Property Antennentyp As GPS_Antenne_Basis.mögliche_Antennentypen
        Get
            Antennentyp = GPS_Antenne_Basis.mögliche_Antennentypen.ALRINOR_GS16
        End Get
    End Property

End Class
