Imports NorbeTia.Tachymeter.Parameter

''' <summary>
''' Alrinor TPS/TS driven through the radio handle. GeoCOM like its base; the link is the radio
''' (Verbindungsart Funk) or whatever the settings choose.
''' </summary>
Public Class Alrinor_TPS_TS_RadioHandle
    Inherits Alrinor_TPS_TS_kompatibel

    Public Shared Shadows Tachymetername As String = "Alrinor TPS/TS+RadioHandle"

    Public Sub New()
        Tachytyp = Tachymeter_Basis.eTachymetertypen.Alrinor_TPS_TS_RadioHandle
        Tachynummer = 610
        Tachyname = Tachymetername
        Baudrate = 19200
        unterstützt_Telemetrie_lokal = True
        unterstützt_Anfahren_lokal = True
        unterstützt_ATR_Automatik_lokal = True
        unterstützt_Auto_einloggen_lokal = True
        unterstützt_Laserpointer_lokal = True
        unterstützt_Powersearch_lokal = True
        unterstützt_Prisma_einloggen_lokal = True
        unterstützt_Tracklight_lokal = True
        unterstützt_Trackingmodus_lokal = True
        unterstützt_Batteriestatus_lokal = True
        unterstützt_Libelle_lokal = True
    End Sub

End Class
