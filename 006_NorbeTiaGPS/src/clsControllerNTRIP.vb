' Fetches RTK corrections from an NTRIP caster and keeps the latest GGA position and the latest
' correction block for other code. StartNTRIP stops any earlier session and makes sure the GPRS
' link is up. It then builds a fresh NTRIP client from the global antenna settings, sends the
' login and waits up to 30 seconds for the state handler to report success. After that, a timer
' sends MostRecentGGA to the caster every 8 seconds. Received data goes into
' MostRecentCorrections, which raises the shared CorrectionsUpdate event. Each value has its own
' lock, and logging happens only while a debugger is attached.
Option Explicit On
Option Strict On
Option Infer Off

Imports NorbeTia.Basis
Imports NorbeTia.Basis.Funktionen

Public Class clsControllerNTRIP

  ''' <summary>
  ''' In dieser Variable wird die letzte von der RTK-Antenne erhaltene Positionsmeldung gespeichert.
  ''' </summary>
  Public Property MostRecentGGA() As String
    Get
      ' Each value has a separate lock object, so GGA and correction updates never wait on each
      ' other.
      SyncLock _MostRecentGGALock
        Return _MostRecentGGA
      End SyncLock
    End Get
    Set(ByVal value As String)
      SyncLock _MostRecentGGALock
        If value IsNot Nothing Then
          Log("GGA: " & value)
        End If
        _MostRecentGGA = value
      End SyncLock
    End Set
  End Property
  Private _MostRecentGGA As String = String.Empty
  Private ReadOnly _MostRecentGGALock As New Object

  ''' <summary>
  ''' The event is Shared, so handlers are told about updates from every instance.
  ''' </summary>
  Public Shared Event CorrectionsUpdate()

  ''' <summary>
  ''' In dieser Variable wird der letzte vom NTRIP-Server empfangene Korrektursatz gespeichert.
  ''' </summary>
  Public Property MostRecentCorrections() As Byte()
    Get
      SyncLock _MostRecentCorrectionsLock
        Return _MostRecentCorrections
      End SyncLock
    End Get
    Set(ByVal value As Byte())
      SyncLock _MostRecentCorrectionsLock
        If value IsNot Nothing Then
          Log("RTK: " & Funktionen.ByteArrayToString(value))
        End If
        _MostRecentCorrections = value
      End SyncLock
      ' Raised after the lock is released, so handlers can read the property without blocking.
      ' DoEvents then lets the UI process pending messages.
      RaiseEvent CorrectionsUpdate()
      Application.DoEvents()
    End Set
  End Property
  ''' <summary>
  ''' Starts as a one-byte zero array, not Nothing.
  ''' </summary>
  Private _MostRecentCorrections As Byte() = New Byte(0) {}
  Private ReadOnly _MostRecentCorrectionsLock As New Object

  Private Shared Sub Log(ByVal txt As String)
    If Debugger.IsAttached Then
      Funktionen.Logdatei_Ausgabe(IO.Path.Combine(Globale_Objekte.ProgrammPfad, "RTK_Log.txt"), txt, Funktionen.eLogdatei_Datumsausgabe.Datum_und_Uhrzeit)
    End If
  End Sub

#Region " NTRIP-Verbindung "

  Private WithEvents GprsConnect As WebClassLib.GPRSConnect
  Private WithEvents gpsNtrip As WebClassLib.GpsNtripLib

  Private Sub InitGpsNtrip()

    If GprsConnect Is Nothing Then GprsConnect = New WebClassLib.GPRSConnect
    ' The GPRS object is kept across sessions because StopNTRIP does not clear it, and it connects
    ' only when not already connected.
    If GprsConnect.IsConnect = False Then GprsConnect.Connect()

    If gpsNtrip Is Nothing Then gpsNtrip = New WebClassLib.GpsNtripLib
    ' Timer um regelmäßig GGA-Sätze zum Server zu übertragen:
    If _NTRIP_GGA_Timer Is Nothing Then _NTRIP_GGA_Timer = New Windows.Forms.Timer : _NTRIP_GGA_Timer.Interval = 8000

    _verbunden = False

  End Sub

  Private Sub gpsNtrip_GpsNtripDataReceived(ByVal buffer() As Byte) Handles gpsNtrip.GpsNtripDataReceived

    ' RTK-Korrekturdaten:
    MostRecentCorrections = buffer

  End Sub

  Public Sub StartNTRIP()

    ' Dropping the old client lets InitGpsNtrip create a new one, and WithEvents binds the
    ' handlers to it.
    StopNTRIP()

    InitGpsNtrip()

    gpsNtrip.gpsNtripInfo.IPstring = Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.NtripIpAdresse
    ' Integer.Parse throws on an empty or non-numeric port, and nothing here catches it.
    gpsNtrip.gpsNtripInfo.Portname = Integer.Parse(Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.NtripPort)
    gpsNtrip.gpsNtripInfo.Username = Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.NtripBenutzername
    gpsNtrip.gpsNtripInfo.Password = Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.NtripPasswort
    gpsNtrip.gpsNtripInfo.SelectedPoint = Globale_Objekte.GPS_Antenne.Einstellungen_ReadOnly.NtripMountPoint

    gpsNtrip.SendGetLogin()

    Dim sw As New Stopwatch
    sw.Reset() : sw.Start()

    ' Polls every 250 ms, at most about 120 times. DoEvents keeps the UI thread's messages moving
    ' while it waits.
    Do While sw.ElapsedMilliseconds < 30000
      If _verbunden Then Exit Do
      Threading.Thread.Sleep(250)
      Application.DoEvents()
    Loop
    sw.Stop()

    If _verbunden = False Then

      ' A timeout only shows this notice; the GGA timer is still started below.
      Messagebox_mit_Standardbuttons_anzeigen("Die Korrekturdatenverbindung konnte noch nicht aufgebaut werden!" & System.Environment.NewLine & System.Environment.NewLine & _
        "Bitte warten Sie ggf. noch einen Moment oder überprüfen die eingestellten NTRIP-Zugangsdaten.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3)

    End If

    ' GGA-Satz regelmäßig senden...:
    _NTRIP_GGA_Timer.Enabled = True

  End Sub

  Private Sub gpsNtrip_GpsNtripStateChanged(ByVal ntripState As WebClassLib.GPS_NTRIP_STATE) Handles gpsNtrip.GpsNtripStateChanged

    Select Case ntripState

      ' A login acknowledgement sets the flag, the listed error states clear it, and any other
      ' state leaves it unchanged.
      Case WebClassLib.GPS_NTRIP_STATE.GpsNtripServerLoginAcknowlegde

        _verbunden = True

      Case WebClassLib.GPS_NTRIP_STATE.GpsServerGetSourceTableError, WebClassLib.GPS_NTRIP_STATE.GpsServerIsOffline, WebClassLib.GPS_NTRIP_STATE.GpsServerGetSourcetableLoginError, WebClassLib.GPS_NTRIP_STATE.GpsNtripServerLoginError

        _verbunden = False

    End Select

  End Sub

  Public Sub StopNTRIP()

    _verbunden = False
    If _NTRIP_GGA_Timer IsNot Nothing Then _NTRIP_GGA_Timer.Enabled = False

    If gpsNtrip Is Nothing Then Exit Sub
    gpsNtrip.DisConnect()
    gpsNtrip = Nothing

  End Sub

  Private _verbunden As Boolean = False

#Region " NTRIP-GGA-Tranmission-Timer "

  Private WithEvents _NTRIP_GGA_Timer As Windows.Forms.Timer

  Private Sub _NTRIP_GGA_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _NTRIP_GGA_Timer.Tick
    ' Disabled while sending so that ticks cannot overlap. Send errors are ignored and the timer
    ' restarts. Until a GGA is stored, MostRecentGGA is empty, so only a newline is sent.
    _NTRIP_GGA_Timer.Enabled = False
    Try
      gpsNtrip.SendMsg(MostRecentGGA & System.Environment.NewLine)
    Catch exp As Exception

    End Try
    _NTRIP_GGA_Timer.Enabled = True
  End Sub

#End Region

#End Region

End Class
