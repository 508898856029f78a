''' <summary>
''' All behaviour comes from Alrinor_TPS_1100_kompatibel. Only identity and baud rate are set here.
''' </summary>
Public Class GeoMax_Zoom_30_35
  Inherits Alrinor_TPS_1100_kompatibel

  Public Shared Tachymetername As String = "GEOMAX ZOOM 30/35"

  Public Sub New()
    MyBase.New()
    Me.Tachytyp = eTachymetertypen.GeoMax_Zoom_30_35
    Me.Tachynummer = 900
    Me.unterstützt_Anfahren_lokal = True
    Me.Tachyname = Tachymetername
    Me.Baudrate = 9600
  End Sub

End Class
