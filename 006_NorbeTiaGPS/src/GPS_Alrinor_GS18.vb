Imports NorbeTia.Basis
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Schnittstellen

''' <summary>
''' Like GS14, but it also reports bubble level and direction angle support and has its own
''' modem name. The connection sequence is inherited.
''' </summary>
Public Class GPS_Alrinor_GS18
    Inherits GPS_Alrinor_GS14

    Public Overrides ReadOnly Property Antennentyp As GPS_Antenne_Basis.mögliche_Antennentypen
        Get
            Antennentyp = GPS_Antenne_Basis.mögliche_Antennentypen.ALRINOR_GS18
        End Get
    End Property


    Public Overrides ReadOnly Property Unterstützt_Libelle As Boolean
        Get
            Unterstützt_Libelle = True
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_Richtungswinkel As Boolean
        Get
            Unterstützt_Richtungswinkel = True
        End Get
    End Property

    ''' <summary>
    ''' Bezeichnung des GSM-Moduls auf der Antenne, bei GS14, GS15 und CS10: Telit GSM(SLG1), bei GS18: Cinterion PLS8
    ''' </summary>
    Protected Overrides ReadOnly Property Modembezeichnung As String
        Get
            Modembezeichnung = "Cinterion PLS8"
        End Get
    End Property

End Class
