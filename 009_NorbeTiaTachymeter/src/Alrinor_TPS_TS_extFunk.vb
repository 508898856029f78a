' Declares an instrument type that reuses all instrument communication of
' Alrinor_TPS_TS_kompatibel and only sets its own identity, baud rate and feature flags.
Imports NorbeTia.Tachymeter.Parameter

Public Class Alrinor_TPS_TS_extFunk
    Inherits Alrinor_TPS_TS_kompatibel

    Public Shared Tachymetername As String = "Alrinor TPS/TS+ext. Funk"

    ''' <summary>
    ''' Enables local support for telemetry, turning to points, ATR automatics, logging in, laser
    ''' pointer, power search, prism login, tracklight and tracking mode.
    ''' </summary>
    Public Sub New()
        Tachytyp = Tachymeter_Basis.eTachymetertypen.Alrinor_TPS_TS_extFunk
        Tachynummer = 609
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
    End Sub

End Class
