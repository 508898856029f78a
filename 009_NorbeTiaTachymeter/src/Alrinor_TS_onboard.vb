Imports NorbeTia.Tachymeter.Parameter

''' <summary>
''' Alrinor TS with the program running on the instrument itself. GeoCOM like its base; the
''' instrument's GeoCOM server is reached over TCP/IP at 127.0.0.1:50000.
''' </summary>
Public Class Alrinor_TS_onboard
    Inherits Alrinor_TPS_TS_kompatibel

    Public Shared Shadows Tachymetername As String = "Alrinor TS onboard"

    Public Sub New()
        Tachytyp = Tachymeter_Basis.eTachymetertypen.Alrinor_TS_onboard
        Tachynummer = 611
        Tachyname = Tachymetername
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
