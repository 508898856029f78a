''' <summary>
''' Holds the GPS antenna's connection settings as public fields with defaults, filled in by Laden.
''' Laden reads the elevation mask from the special GPS parameters, then copies values from the
''' global internet profile and the global RTK profile, trimming each string. Either profile may be
''' Nothing; its fields are then left unchanged. The mountpoint-list address and port start as
''' copies of the NTRIP address and port.
''' </summary>
Public Class GPS_Antenne_Einstellungen

  Public ControllerNTRIP As Boolean = False
  Public PIN As String = ""
  Public APN As String = ""
  Public APN_Benutzername As String = ""
  Public APN_Kennwort As String = ""
  ''' <summary>
  ''' Not set unless an RTK profile is present, so it keeps the enum default 0, which is CMR.
  ''' </summary>
  Public KorrekturSignal As eKorrekturSignal
  Public NtripBenutzername As String = ""
  Public NtripPasswort As String = ""
  Public NtripMountPoint As String = ""
  Public NtripIpAdresse As String = ""
  ''' <summary>
  ''' Kept as text, but StartNTRIP in clsControllerNTRIP runs Integer.Parse on it, so it must hold
  ''' digits only.
  ''' </summary>
  Public NtripPort As String = "80"
  Public ElevationsMaske As String = "10"
  Public Verbindungsart As RTK_Profil.mögliche_Profilarten = RTK_Profil.mögliche_Profilarten.Internet
  Public Mountpointliste_ermitteln_NtripIpAdresse As String = ""
  Public Mountpointliste_ermitteln_NtripPort As String = ""

  Public Sub Laden()

    ElevationsMaske = ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.GPS_Elevationswinkel)
    Initialisiere_Einstellungen_Internet(Globale_Objekte.GPS_Internetprofil)
    Initialisiere_Einstellungen_RTK(Globale_Objekte.GPS_RTK_Profil)

  End Sub

  Private Sub Initialisiere_Einstellungen_Internet(ByVal Profil As Internetprofil)

    If Profil IsNot Nothing Then
      ControllerNTRIP = Profil.ist_lokaler_Internetzugang
      PIN = Profil.PIN.Trim
      APN = Profil.APN.Trim
      APN_Benutzername = Profil.Benutzername.Trim
      APN_Kennwort = Profil.Kennwort.Trim
    End If

  End Sub

  Private Sub Initialisiere_Einstellungen_RTK(ByVal Profil As RTK_Profil)

    If Profil IsNot Nothing Then
      NtripBenutzername = Profil.Benutzername.Trim
      NtripPasswort = Profil.Kennwort.Trim
      NtripMountPoint = Profil.Mountpoint.Trim
      NtripIpAdresse = Profil.IP_Adresse.Trim
      NtripPort = Profil.Port.Trim
      KorrekturSignal = Profil.Korrektursignal
      Verbindungsart = Profil.Profilart
      ' The mountpoint-list lookup starts from the same caster address and port, but as separate
      ' fields the two pairs can differ later.
      Mountpointliste_ermitteln_NtripIpAdresse = NtripIpAdresse
      Mountpointliste_ermitteln_NtripPort = NtripPort
    End If

  End Sub

  ''' <summary>
  ''' The values are fixed integers 0 to 3, so they can be stored and compared as numbers.
  ''' </summary>
  Public Enum eKorrekturSignal As Integer
    CMR = 0
    CMRplus = 1
    RTCM_V2_3 = 2
    RTCM_V3 = 3
  End Enum

End Class
