Imports NorbeTia.GPS
Imports Xunit

Public Class FabrikTests

    ' Each listed antenna type gives its driver class, "keine" gives none.
    <Fact>
    Public Sub Antennentyp_zu_Treiber()
        ' The keys must match the list's display names exactly, because the check below indexes
        ' this dictionary with each unchanged name; with 28 entries the list must hold 29.
        Dim erwartet As New Dictionary(Of String, Type) From {
            {"Antennendummy (Datei)", GetType(GPS_Antennendummy)}, {"internes GPS", GetType(GPS_internes_Modul)},
            {"externe NMEA-Daten", GetType(GPS_externes_Tool)}, {"ALTUS APS-NR2", GetType(GPS_Altus_APS_NR2)},
            {"ALTUS APS-NR3", GetType(GPS_Altus_APS_NR3)}, {"ALTUS APS3 V2", GetType(GPS_Altus_APS3_V2)},
            {"EMLID REACH RS2", GetType(GPS_Emlid_Reach_RS2)}, {"GEOMAX ZENITH20", GetType(GPS_GeoMax_Zenith20)},
            {"GEOMAX ZENITH25", GetType(GPS_GeoMax_Zenith25)}, {"GEOMAX ZENITH35", GetType(GPS_GeoMax_Zenith35)},
            {"ALRINOR GG02 / GG03", GetType(GPS_Alrinor_GG02_03)}, {"ALRINOR GS14", GetType(GPS_Alrinor_GS14)},
            {"ALRINOR GS15", GetType(GPS_Alrinor_GS15)}, {"ALRINOR GS16", GetType(GPS_Alrinor_GS16)},
            {"ALRINOR GS18", GetType(GPS_Alrinor_GS18)}, {"ALRINOR GS18 (schräg)", GetType(GPS_Alrinor_GS18_mit_Schrägmessung)},
            {"SOUTH GALAXY G1", GetType(GPS_South_Galaxy_G1)}, {"SOUTH GALAXY G1 V2", GetType(GPS_South_Galaxy_G1_V2)},
            {"SOUTH GALAXY G1 PLUS", GetType(GPS_South_Galaxy_G1_Plus)}, {"SOUTH S82V", GetType(GPS_South_S82V)},
            {"STONEX S9", GetType(GPS_Stonex_S9)}, {"STONEX S9i", GetType(GPS_Stonex_S9i)},
            {"STONEX S9 III", GetType(GPS_Stonex_S9_III)}, {"STONEX S10", GetType(GPS_Stonex_S10)},
            {"STONEX S10 (schräg)", GetType(GPS_Stonex_S10_mit_Schrägmessung)}, {"TRIMBLE R6 / R8", GetType(GPS_Trimble_R8)},
            {"TRIMBLE R10", GetType(GPS_Trimble_R10)}, {"TRIMBLE TEST", GetType(GPS_Trimble_MOCK)}}
        Dim Liste As List(Of String) = GPS_Antenne_Basis.GNSS_Antennentypen()
        ' The list holds one extra first entry ahead of the driver types, which the loop skips.
        Assert.Equal(erwartet.Count + 1, Liste.Count)
        For Each Bezeichnung As String In Liste.Skip(1)
            Dim init As Boolean
            ' Padding the name with spaces and lowercasing it checks that the lookup ignores
            ' surrounding whitespace and letter case.
            Dim a As GPS_Antenne_Basis = GPS_Antenne_Basis.GNSS_Antenne_zu_Antennentyp(" " & Bezeichnung.ToLower & " ", init)
            Assert.IsType(erwartet(Bezeichnung), a)
            ' The output flag must be False only for the internal module and the GG02/03 driver
            ' and True for every other type; the name is passed as the failure message.
            Assert.True(init = Not (TypeOf a Is GPS_internes_Modul OrElse TypeOf a Is GPS_Alrinor_GG02_03), Bezeichnung)
        Next
        ' The flag starts as True so the check after the call proves the lookup clears it rather
        ' than leaving it untouched.
        Dim Verbindungsart_initialisieren As Boolean = True
        Assert.Null(GPS_Antenne_Basis.GNSS_Antenne_zu_Antennentyp("keine", Verbindungsart_initialisieren))
        Assert.False(Verbindungsart_initialisieren)
        Verbindungsart_initialisieren = True
        ' An unknown name also yields Nothing rather than an exception, and it clears the flag as
        ' well.
        Assert.Null(GPS_Antenne_Basis.GNSS_Antenne_zu_Antennentyp("unbekannt", Verbindungsart_initialisieren))
        Assert.False(Verbindungsart_initialisieren)
    End Sub

End Class
