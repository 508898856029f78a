Imports System.Text.RegularExpressions
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Basis.Funktionen

''' <summary>
''' Common serial and Bluetooth handling for receivers driven with $PLEIQ/$PLEIS commands. A
''' background thread splits incoming data into cards, keeps tilt data from POS cards and queues
''' other NMEA lines; device classes implement VerbindungAufbauen.
''' </summary>
Public MustInherit Class GPS_Alrinor_OWIBasis
  Inherits GPS_Antenne_Basis

#Region "Variablendeklaration"

  Protected WithEvents SerialPort As New Schnittstelle_Seriell

  ''' <summary>
  ''' Reply wait for the battery query.
  ''' </summary>
  Protected Timeout As Integer = 45000

  <CLSCompliant(False)>
  Protected _Verbindungstest_läuft As Boolean = False

#End Region
  ''' <summary>
  ''' Sets the command codes for the chosen correction format. For any other value both ByRef
  ''' arguments keep what the caller passed in.
  ''' </summary>
  Public Sub Korrektursignal_String_aus_Einstellungen(ByRef Signal As String, ByRef RTCM_Version As String)

    If Einstellungen.KorrekturSignal = GPS_Antenne_Einstellungen.eKorrekturSignal.CMR Then
      Signal = "9"
      RTCM_Version = "0"
    ElseIf Einstellungen.KorrekturSignal = GPS_Antenne_Einstellungen.eKorrekturSignal.CMRplus Then
      Signal = "12"
      RTCM_Version = "0"
    ElseIf Einstellungen.KorrekturSignal = GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V2_3 Then
      Signal = "11"
      RTCM_Version = "3"
    ElseIf Einstellungen.KorrekturSignal = GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V3 Then
      Signal = "13"
      RTCM_Version = "4"
    End If

  End Sub
  ''' <summary>
  ''' The special setting takes precedence over the mount point. The mount point prefix is
  ''' compared case-sensitively and untrimmed, and with no match the result is "1", the same as
  ''' VRS.
  ''' </summary>
  Protected Function RefNetworkTyp() As String

    Dim RefNetworkType As String = ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.GPS_RefNetworkType).Trim.ToUpper

    If RefNetworkType = "VRS" Then
      Return "1"
    ElseIf RefNetworkType = "FKP" Then
      Return "2"
    ElseIf RefNetworkType = "MAC" Then
      Return "6"
    Else
      If Einstellungen.NtripMountPoint IsNot Nothing Then
        If Einstellungen.NtripMountPoint.StartsWith("VRS") Then
          Return "1"
        ElseIf Einstellungen.NtripMountPoint.StartsWith("FKP") Then
          Return "2"
        ElseIf Einstellungen.NtripMountPoint.StartsWith("MAC") Then
          Return "6"
        End If
      End If
      Return "1"
    End If

  End Function
  Public Overrides ReadOnly Property KANN_GSV() As Boolean
    Get
      Return True
    End Get
  End Property
  Public Overrides ReadOnly Property KANN_GSA() As Boolean
    Get
      Return True
    End Get
  End Property
  Public Overrides ReadOnly Property KANN_GGA() As Boolean
    Get
      Return True
    End Get
  End Property
  Public Overrides ReadOnly Property KANN_GGQ() As Boolean
    Get
      Return True
    End Get
  End Property
  Public Overrides ReadOnly Property Unterstützt_Verbindungstest() As Boolean
    Get
      Return True
    End Get
  End Property
  Public Overrides ReadOnly Property Höhenoffset() As Double
    Get
      Return 0.0
    End Get
  End Property
  Public Overrides ReadOnly Property Akkuabfrage_Prüfuhrzeit() As DateTime
    Get
      Return _Akkuabfrage_Prüfuhrzeit
    End Get
  End Property
  Private _Akkuabfrage_Prüfuhrzeit As DateTime = DateTime.MinValue
  Private _AkkuStatus1 As Single
  ''' <summary>
  ''' -1 means no query support. With two batteries the result is their mean, so 1 and 0 give 0.5;
  ''' a sum of 0 or less gives 0.
  ''' </summary>
  Public Overrides ReadOnly Property AkkuStatus() As Single
    Get
      If Unterstützt_Akkuabfrage = True Then
        If Akkuabfrage_2_Akkus_vorhanden Then
          Dim AkkuStatus_Gesamt As Double = AkkuStatus1 + AkkuStatus2
          If AkkuStatus_Gesamt > 0 Then
            Return CSng(AkkuStatus_Gesamt / 2)
          Else
            Return 0
          End If
        Else
          Return AkkuStatus1
        End If
      Else
        Return -1
      End If
    End Get
  End Property
  Private _AkkuStatus2 As Single
  Public Overrides ReadOnly Property AkkuStatus1() As Single
    Get
      ' Values above 1 are cut to 1 and stored back, so later reads see 1 as well.
      If _AkkuStatus1 > 1 Then _AkkuStatus1 = 1
      Return _AkkuStatus1
    End Get
  End Property
  Public Overrides ReadOnly Property AkkuStatus2() As Single
    Get
      If Akkuabfrage_2_Akkus_vorhanden Then
        If _AkkuStatus2 > 1 Then _AkkuStatus2 = 1
        Return _AkkuStatus2
      Else
        Return 0
      End If
    End Get
  End Property
  Public Overrides Sub Akkuabfrage(Optional ByVal mit_Progressbar As Boolean = False)

    Dim Antwort As String = Schreibe_mit_Rückgabe("$PLEIQ,BAT,0,200", Timeout)
    If Antwort.StartsWith("$PLEIR,BAT") Then
      Dim Daten As String() = Antwort.Split(CChar(","))
      ' Only a reply of exactly nine comma-separated parts is used; otherwise the old values and
      ' the check time stay.
      If Daten.Length = 9 Then

        ' $PLEIR,BAT
        '        1 Power Unit Status                  "OK", "CHARGING", "DRAINING"
        '        2 Power Unit Level                   "GOOD", "LOW", "EMPTY", "NOTPRESENT", "NOTSUPPORTED", "UNKNOWN"
        '        3 Battery #1 Level                   In units of 0.1V, -1 if unavailable. 0 if source is not present or is not supported.
        '        4 Battery #2 Level                   In units of 0.1V, -1 if unavailable. 0 if source is not present or is not supported.
        '        5 Compass Level                      In units of 0.1V, -1 in case of unavailable compass. 0 if source is not present or is not supported.
        '        6 Laser Measure Unit Level           In units of 0.1V, -1 if unavailable. 0 if source is not present or is not supported.
        '        7 Total number of connected sources
        '        8 Bitfield indicating connected sources. Bit numbering starts from 0, with LSB (less significant bit) numbered 0.
        '            Position      Source
        '               0          Battery #1
        '               1          Battery #2
        '               2          Compass
        '               3          Laser Measure Unit
        '           Bit value = 0 means source not connected.
        '           Bit value = 1 means source connected.
        '        9 Checksum

        Dim Akkuwert1 As String
        Dim Akkuwert2 As String

        Akkuwert1 = Daten(3).Trim
        If IsNumeric(Akkuwert1) AndAlso Akkuwert1 <> "-1" Then
          ' Field 3 is in 0.1 V units, so "75" stores 7.5. "-1" and non-numeric text store 0.
          _AkkuStatus1 = CSng(CInt(Akkuwert1) / 10)
        Else
          _AkkuStatus1 = 0
        End If

        ' Field 4 is read only with two batteries. Otherwise _AkkuStatus2 keeps its value, and
        ' AkkuStatus2 returns 0 anyway.
        If Akkuabfrage_2_Akkus_vorhanden Then
          Akkuwert2 = Daten(4).Trim
          If IsNumeric(Akkuwert2) AndAlso Akkuwert2 <> "-1" Then
            _AkkuStatus2 = CSng(CInt(Akkuwert2) / 10)
          Else
            _AkkuStatus2 = 0
          End If
        End If

        ' Set only after a parsed reply, so it marks the last successful query.
        _Akkuabfrage_Prüfuhrzeit = Now

      End If
    End If

  End Sub
  Public Overrides ReadOnly Property Unterstützt_Akkuabfrage() As Boolean
    Get
      Return True
    End Get
  End Property
  ''' <summary>
  ''' The flag makes Schreibe log MSG lines and lets Position_prüfen log a missing position
  ''' instead of asking the user.
  ''' </summary>
  Public Overrides Sub Verbindungstest()

    _Verbindungstest_läuft = True

    ' An open connection is closed first so the test goes through a fresh connect.
    If Antenne_verbunden = True Then
      Antenne_trennen()
    End If

    ' Verbindung einmal aufbauen zur Abfrage der Inhalte
    Log_Verbindung.Logeinträge.Clear()
    Log_Verbindung.Init_Verbindungstest()

    Try

      ' Mit Empfänger verbinden 
      Antenne_verbinden()

      ' Empfänger verbunden
      If Antenne_verbunden = True Then
        Log_Verbindung.Log("Antennenverbindung OK", False)
        Antenne_trennen()

        ' Prüfen ob RTK in letzter Version möglich ist 
        If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Internet Then
          Log_Verbindung.Log("Abfrage der Mountpointliste...", False)
          ' Queried after the antenna is disconnected; only a non-empty list counts as a working
          ' internet connection.
          Dim Liste_der_Mountpoints As List(Of String) = Me.Mountpointliste_ermitteln()
          If Liste_der_Mountpoints.Count > 0 Then
            Log_Verbindung.Log("Internetverbindung OK", False)
          Else
            Log_Verbindung.Log("Internetverbindung fehlgeschlagen!", True)
          End If

          ' Empfänger trennen
          If Antenne_verbunden = True Then
            Antenne_trennen()
          End If
        End If

      End If

    Catch ex As Exception
      Fehler_Log_Datei_schreiben(ex, "Fehler beim Verbindungstest!", False)
    End Try

    ' Log anzeigen 
    Log_Verbindung.Log_anzeigen()
    ' Errors from the test itself are caught above, so the flag is also reset after a failed
    ' test.
    _Verbindungstest_läuft = False

  End Sub
  Public Overrides Function Antenne_verbinden(Optional ByVal nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean

    Log_Verbindung.Verbindung_Start()
    Cursor_Waitcursor()

    ' Verbindung mit GPS öffnen
    Dim Verbindung_Offen As Boolean = False
    Select Case Verbindungsart
      Case mögliche_Verbindungsarten.serielle_Schnittstelle
        ' Fixed at 115200 baud, 8 data bits, no parity, one stop bit and no handshake.
        Verbindung_Offen = SerialPort.Öffnen(COMPort, 115200, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One, IO.Ports.Handshake.None, True)
      Case mögliche_Verbindungsarten.Bluetooth
        Verbindung_Offen = Bluetooth_Verbindung_Öffnen("0000")
    End Select

    ' Anzeige 
    If Verbindung_Offen = True Then
      Log_Verbindung.Log("Antennenverbindung OK", False)
    Else
      Log_Verbindung.Log("Antenne konnte nicht verbunden werden!", True)
    End If

    Log_Verbindung.Verbindung_Ende()

    ' Empfängerbefehle
    If Verbindung_Offen Then

      ' Wartezeit nach Verbindung
      System.Threading.Thread.Sleep(250)

      ' Mit Mobilfunkdaten  verbinden 
      If nur_Geräteverbindung_initialisieren = False Then
        ' Runs after a 250 ms pause, and is skipped when only the device link is wanted.
        Echtzeitkorrekturen_verbinden()
      End If

    End If

    Cursor_Default()

    ' Returns the live link state, not Verbindung_Offen.
    Return Antenne_verbunden
  End Function
  Public Overrides Sub Antenne_trennen(Optional ByVal nur_Geräteverbindung_trennen As Boolean = False)

    Log_Verbindung.Verbindung_trennen_Start()

    ' The device-only variant just stops the reader thread; the full variant also ends the
    ' correction link through the subclass.
    If nur_Geräteverbindung_trennen Then
      ' nur Verbindung trennen
      AutoReceive(False)
    Else
      ' Korrektursignal trennen
      Echtzeitkorrekturen_trennen()
    End If

    ' GPS Schnittstelle trennen
    Select Case Verbindungsart
      Case mögliche_Verbindungsarten.serielle_Schnittstelle
        SerialPort.Schließen()
      Case mögliche_Verbindungsarten.Bluetooth
        Bluetooth_Verbindung_Schließen()
    End Select

    Log_Verbindung.Verbindung_trennen_Ende()

  End Sub
  ''' <summary>
  ''' Implemented by the device class. It is called with (True, False) to connect corrections and
  ''' (False, True) to disconnect them.
  ''' </summary>
  Protected MustOverride Sub VerbindungAufbauen(ByVal Connect As Boolean, ByVal Disconnect As Boolean, Optional ByVal Nur_RTK As Boolean = False)
  Public Overrides Sub Echtzeitkorrekturen_verbinden()

    ' PP-Modus ausschalten
    _letzter_PointOccupationMode = ePointOccupation.Quit

    ' The point-occupation state is reset to Quit first, so after a reconnect a Quit request is
    ' skipped and a Begin request is sent.
    VerbindungAufbauen(True, False)

  End Sub
  Public Overrides Sub Echtzeitkorrekturen_trennen()

    ' PP-Modus ausschalten
    _letzter_PointOccupationMode = ePointOccupation.Quit

    VerbindungAufbauen(False, True)

  End Sub
  Public Overrides ReadOnly Property Antenne_verbunden() As Boolean
    Get
      Select Case Verbindungsart
        Case mögliche_Verbindungsarten.serielle_Schnittstelle
          Return SerialPort.Offen
        Case mögliche_Verbindungsarten.Bluetooth
          Return Bluetooth_ist_verbunden()
        Case Else
          Return False
      End Select
    End Get
  End Property
  <CLSCompliant(False)>
  Protected _Echtzeitkorrekturen_verbunden As Boolean = False
  Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden() As Boolean
    Get
      ' True only while the flag is set and the antenna link is still open.
      If _Echtzeitkorrekturen_verbunden = False OrElse Antenne_verbunden = False Then
        Return False
      Else
        Return True
      End If
    End Get
  End Property
  Private _Libelle_Faktor As Double = 3.0
  <CLSCompliant(False)>
  Protected _Koordinatenqualität_2D As Double = 0.0
  <CLSCompliant(False)>
  Protected NmeaLines As New List(Of String)
  ''' <summary>
  ''' Handles the first complete card in the buffer and returns the remaining text. AutoReceive2
  ''' calls this repeatedly.
  ''' </summary>
  Protected Function GetNmeaString(ByVal strNMEA As String) As String

    strNMEA = strNMEA.Replace(vbLf, "").Replace(vbCr, "")
    Dim idx As Integer = strNMEA.IndexOf("$")
    ' With no "$", or a "$" as the second-to-last character, the text is returned unchanged,
    ' which ends the caller's loop.
    If idx < 0 OrElse idx = strNMEA.Length - 2 Then Return strNMEA

    Dim idx_next As Integer = strNMEA.IndexOf("$", idx + 1)
    ' A card is handled only once the next "$" has arrived, because that marks where it ends.
    ' The last card in the buffer waits for the next read.
    If idx_next > -1 Then

      Dim strCard As String = strNMEA.Substring(idx, idx_next - idx).Trim
      ' A card is accepted only with "*" three characters from the end, i.e. a two-character
      ' checksum. Cards that fail this check are still removed from the buffer.
      If strCard.Length > 3 AndAlso strCard.StartsWith("$") AndAlso
          strCard(strCard.Length - 3) = "*" Then
        ' Of the $PLEI cards only POS is evaluated. Other $PLEI cards and GGA/GGQ from GP or GL
        ' are dropped, and everything else is queued for Hole_NMEA_Daten.
        If strCard.StartsWith("$PLEI") Then

          ' $PLEIR,POS
          If strCard.StartsWith("$PLEIR,POS") Then

            ' Prüfen, ob Libellen-Daten vorhanden sind 
            Dim Libelle_vorhanden As Boolean = False
            Dim Libelle_Winkel_X As Double = Double.NaN
            Dim Libelle_Winkel_Y As Double = Double.NaN
            Dim Schrägstellung_Winkel As Double = Double.NaN
            Funktionen.Alrinor_POS_berechne_Koordinatenqualität(strCard, _Koordinatenqualität_2D, 0, True)

            ' Libelle 
            If Unterstützt_Libelle Then

              ' $PLEIR,POS,<0:lat>,<1:lon>,<2:hgt>,<3:sUndulation>,
              '            <4:hPosType>,<5:hHorizontalSTD>,<6:hVerticalSTD>,
              '            <7:s3DRMS>,<8:sMaxSemiMajorAxis>,<9:sMaxSemiMinorAxis>,<10:sOrientationAngle>,
              '            <11:hSystemStatus>,<12:hOpenFields>,
              '            <13:iEnable3Dmode>,<14:iFilterType>,<15:iFilterFreq>,<16:rClip_<3D>,<17:iClip_<VDT>
              '            *,<ck> CR LF
              '            *,<ck>,<m8>,<cmd3>,<?1>,<t1> CR LF

              ' Subfield 13: Solution Type, can take one of the following values:
              '                1     SPP
              '                2     DGPS
              '                17    Float RTK,  also used with RTK is not operational or not enabled
              '                18    Fixed RTK,  also used with RTK is not operational or not enabled
              '                20    DGPS (no CMR available)


              Dim Antwortzeilen As String() = strCard.Split(CChar(","))

              If Antwortzeilen.Length >= 13 Then
                ' Only cards with "10" in field 10 and a numeric field 12 are searched for tilt
                ' data. Start_NMEA requests POS with 10 and a bit mask when tilt is supported,
                ' and field 12 is the open-field mask tested below.
                If Antwortzeilen(10) = "10" AndAlso IsNumeric(Antwortzeilen(12)) Then

                  Dim OpenFields As Integer = CInt(Antwortzeilen(12))

                  ' The tilt block sits after a run of optional fields, so its index is built
                  ' up: 13, plus 7 when bit 6 is set, plus 3 always, plus 1 and 3 per clip flag
                  ' when bit 7 is set. With bit 6 set and bit 7 clear the flags are at 23 and
                  ' 24; with neither bit set they are at 16 and 17.
                  If IsBitSet(OpenFields, 8) Then

                    ' Offset to CCS Quality
                    Dim Offset As Integer = 13
                    '    Offset for frontOF [0/1] if bit6 = 1
                    If IsBitSet(OpenFields, 6) Then
                      Offset += 7
                    End If
                    '    Offset for CCS Easting [m], CCS Northing [m], Orientation angle of clip [rad]
                    Offset += 3
                    '    Offset for Typ of Clip Algorithm [1/2] and three clips
                    If IsBitSet(OpenFields, 7) Then

                      ' The clip-type field is read only when bit 7 is set, and each of its clip
                      ' flags 0 to 3 adds three more fields.
                      Dim Clip As Integer = If(Antwortzeilen.Length > Offset, CInt(Antwortzeilen(Offset)), 0)
                      Offset += 1
                      '       Flag for CCS Up - Parameter [0/1] + 2 Clips
                      If IsBitSet(Clip, 0) Then
                        Offset += 3
                      End If
                      '       Further clip flags, each with three fields
                      If IsBitSet(Clip, 1) Then
                        Offset += 3
                      End If
                      If IsBitSet(Clip, 2) Then
                        Offset += 3
                      End If
                      If IsBitSet(Clip, 3) Then
                        Offset += 3
                      End If

                    End If

                    If Antwortzeilen.Length > Offset Then

                      Libelle_vorhanden = (Antwortzeilen(Offset) = "1")

                      ' Field Offset is the tilt-available flag, and Offset + 1 must be "1"
                      ' before any angle is read. The offset angle, tilt angle and back azimuth
                      ' then sit at Offset + 3, + 5 and + 7, so the fields between them are
                      ' skipped. With Offset 23 that is 26, 28 and 30.
                      If Antwortzeilen.Length > Offset + 7 AndAlso Antwortzeilen(Offset + 1) = "1" Then


                        ' The values are parsed with the invariant culture, so the dot is read as
                        ' the decimal point whatever the current culture.
                        Dim Offset_Angle As Double = Double.Parse(Antwortzeilen(Offset + 3), System.Globalization.CultureInfo.InvariantCulture)
                        Dim Tilt_Angle As Double = Double.Parse(Antwortzeilen(Offset + 5), System.Globalization.CultureInfo.InvariantCulture)
                        Dim Back_Azimuth_BASE As Double = Double.Parse(Antwortzeilen(Offset + 7), System.Globalization.CultureInfo.InvariantCulture)

                        ' The direction is taken relative to the back azimuth and brought into 0
                        ' to 2π by a single add or subtract. For example, tilt 0.5 and azimuth
                        ' 1.0 give -0.5, which becomes about 5.78.
                        Tilt_Angle -= Back_Azimuth_BASE
                        If Tilt_Angle > Math.PI * 2 Then
                          Tilt_Angle -= Math.PI * 2
                        ElseIf Tilt_Angle < 0 Then
                          Tilt_Angle += Math.PI * 2
                        End If

                        ' The offset angle is split into its two tilt components. Offset 0.01
                        ' and direction π/2 give X 0.01 and Y about 0; after conversion to
                        ' degrees (about 0.573) and the factors 0.9 and _Libelle_Faktor 3.0, X
                        ' ends near 1.55.
                        Libelle_Winkel_X = Math.Sin(Tilt_Angle) * Offset_Angle
                        Libelle_Winkel_Y = Math.Cos(Tilt_Angle) * Offset_Angle

                        Libelle_Winkel_X = Bogenmaß_zu_Gradmaß(Libelle_Winkel_X) * 0.9
                        Libelle_Winkel_Y = Bogenmaß_zu_Gradmaß(Libelle_Winkel_Y) * 0.9

                        Libelle_Winkel_X *= _Libelle_Faktor
                        Libelle_Winkel_Y *= _Libelle_Faktor

                        ' Schrägstellung_Winkel keeps the raw offset angle, without the degree
                        ' conversion or the factors used for the two bubble values.
                        Schrägstellung_Winkel = Offset_Angle

                        _Richtungswinkel = Bogenmaß_zu_Gradmaß(Back_Azimuth_BASE)

                      End If
                    End If

                  End If
                End If
              End If
            End If

            ' These four are written on every POS card, so a card without tilt data resets them
            ' to False and NaN instead of keeping the last values.
            _Antenne_korrigiert_aktuell_Schrägstellung = Libelle_vorhanden
            _Libelle_Winkel_X = Libelle_Winkel_X
            _Libelle_Winkel_Y = Libelle_Winkel_Y
            _Schrägstellung_Winkel = Schrägstellung_Winkel
          End If

        ElseIf strCard.StartsWith("$GPGGA") OrElse
                strCard.StartsWith("$GLGGA") Then

        ElseIf strCard.StartsWith("$GPGGQ") OrElse
                strCard.StartsWith("$GLGGQ") Then

        Else
          SyncLock NmeaLines
            NmeaLines.Add(strCard)
          End SyncLock

        End If

      End If

      ' Anything before the first "$" and the card just handled are discarded; the rest starts
      ' at the next "$".
      Return strNMEA.Substring(idx_next)

    Else
      Return strNMEA
    End If

  End Function
  Protected Sub ACK_für_Log_auswerten(ByVal ACK As String)

    ' $PLEIR,ACK,<msgId>,<errCode>*ck
    ' <1:msgId>    Command ID (CMD) or Message ID (MSG)
    ' <2:errCode>
    ' See below:   .. 0 = message accepted
    '                 1 = bad checksum
    '                 2 = illegal value
    '                 3 = unrecognized ID
    '                 4 = data not yet available/internal use only
    '                 5 = invalid operation
    '                 6 = port not available for remote
    '                 8 = unknown internal error
    '                 9 = file access error
    '                10 = not enough space on requested device
    '                11 = time out

    Dim ACK_Fields() As String = ACK.Split(CChar(","))

    ' Exactly four comma fields are required, and the code is the text before "*" in field 3.
    ' "$PLEIR,ACK,POS,2*xx" gives "2" and logs "ILLEGAL VALUE".
    If ACK_Fields.Length = 4 AndAlso ACK_Fields(1).ToLower.Trim = "ack" AndAlso
        ACK_Fields(3).Contains("*") Then

      Dim msgErrCode As String = ACK_Fields(3).Substring(0, ACK_Fields(3).IndexOf("*")).Trim
      Dim Error_Code_Beschreibung As String = ""


      Select Case msgErrCode
        Case "0"
          Error_Code_Beschreibung = "Message accepted"
        Case "1"
          Error_Code_Beschreibung = "Bad Checksum"
        Case "2"
          Error_Code_Beschreibung = "Illegal Value"
        Case "3"
          Error_Code_Beschreibung = "Unrecognized ID"
        Case "4"
          Error_Code_Beschreibung = "Data not yet available"
        Case "5"
          Error_Code_Beschreibung = "Invalid Operation"
        Case "6"
          Error_Code_Beschreibung = "Port not available for remote"
        Case "8"
          Error_Code_Beschreibung = "Unknown internal error"
        Case "9"
          Error_Code_Beschreibung = "File access error"
        Case "10"
          Error_Code_Beschreibung = "Not enough space on requested device"
        Case "11"
          Error_Code_Beschreibung = "Time Out"
        Case "12"
          Error_Code_Beschreibung = "Message not allowed"
      End Select

      ' Code 0 is not logged, and neither are codes without a description, such as 7.
      If Error_Code_Beschreibung <> "" AndAlso msgErrCode <> "0" Then
        Log_Verbindung.Log(Error_Code_Beschreibung.ToUpper & Environment.NewLine, True)
      End If

    End If

  End Sub
  Public Overrides Function Hole_NMEA_Daten() As System.Collections.Generic.List(Of String)

    Dim NMEA As New List(Of String)

    SyncLock NmeaLines

      ' The queue is copied and cleared under the lock, so each line is returned once. Lines the
      ' reader thread adds in the meantime wait for the next call.
      NMEA.AddRange(Funktionen.Alrinor_2DKQ_in_GGQ_message_ergänzen(NmeaLines, _Koordinatenqualität_2D))
      NmeaLines.Clear()
      NmeaLines.TrimExcess()

    End SyncLock

    Return NMEA
  End Function
  Protected lesen As Boolean = True
  Protected Sub AutoReceive(ByVal NMEA As Boolean)

    Try

      ' Start der Antennendatenauswertung (Falls verwendet)
      lesen = NMEA

      ' Each call with True starts a new background reader thread. False only clears lesen,
      ' which a running AutoReceive2 sees at its next loop check; the thread is not joined.
      If lesen Then
        Dim AutoReceiveThread As New System.Threading.Thread(AddressOf AutoReceive2)
        AutoReceiveThread.IsBackground = True
        AutoReceiveThread.Start()
      Else
        ' gefundene Threads beenden
        System.Threading.Thread.Sleep(100)
      End If

    Catch ex As Exception
    End Try

  End Sub
  Protected Sub AutoReceive2()

    Dim msg As String = ""

    ' lesen is shared with AutoReceive. The loop reads every 200 ms and carries incomplete text
    ' over in msg.
    Do While lesen

      Try

        ' Vorhandene Daten in Puffer lesen
        msg &= Lese()

        ' Solange Puffer abarbeiten,  als Puffer immer wieder verändert wird
        Dim tmpmsg As String = ""
        ' Each call removes at most one card, so the call is repeated until the text stops
        ' changing and no complete card is left.
        Do Until tmpmsg = msg
          tmpmsg = msg
          msg = GetNmeaString(msg)
        Loop

        ' Bischen pausieren... 
        System.Threading.Thread.Sleep(200)

      Catch ex As Exception
        ' A ThreadAbortException is not logged and leaves lesen unchanged. Any other error
        ' clears lesen, which ends this loop, and is logged.
        If Not TypeOf ex Is Threading.ThreadAbortException Then
          lesen = False
          Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung der Antennendaten!", False)
        End If
      End Try

    Loop

  End Sub
  Protected Function Lese() As String

    Dim Antwort As String = String.Empty

    ' Antwort lesen
    If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then

      ' Serielle Schnittstelle
      Dim Need_to_read As Integer = SerialPort.SerialPort.BytesToRead
      If Need_to_read > 0 Then
        Dim Buffer((Need_to_read + 1) - 1) As Byte
        SerialPort.SerialPort.ReadTimeout = 5000
        ' Reads exactly what BytesToRead reported, so one call returns only what has arrived.
        ' Splitting into cards happens in GetNmeaString.
        Need_to_read = SerialPort.SerialPort.Read(Buffer, 0, Need_to_read) ' Increase SerialPort.ReadBufferSize if necessary
        Antwort &= System.Text.Encoding.ASCII.GetString(Buffer, 0, Need_to_read)
      End If

    ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then

      ' GPS-Daten einlesen
      Dim MaxTime As Stopwatch = New Stopwatch
      MaxTime.Start()
      ' Reads for about 100 ms at most per call while the stream reports data, so a steady
      ' stream cannot hold up the caller.
      Do While Schnittstelle_Bluetooth.getBasisStream().DataAvailable = True AndAlso MaxTime.ElapsedMilliseconds < 100

        ' Daten in Buffer lesen und auswerten 
        Dim Need_to_read As Integer = Schnittstelle_Bluetooth.BluetoothClient.Client.Available
        If Need_to_read > 0 Then
          Dim Buffer((Need_to_read + 1) - 1) As Byte
          Need_to_read = Schnittstelle_Bluetooth.getBasisStream().Read(Buffer, 0, Need_to_read)
          Antwort &= System.Text.Encoding.ASCII.GetString(Buffer, 0, Need_to_read)
        End If

      Loop

    End If

    'MSG_Q, MSG_R aufzeichnen
    Log_IXRITRA(Antwort)

    Return Antwort
  End Function
  Protected Sub Schreibe(ByVal text As String, ByVal Time As Integer)


    If text.Length > 0 Then

      ' Linefeed dazufügen
      If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then

        SerialPort.SerialPort.WriteTimeout = _Timeout_schreiben
        SerialPort.SerialPort.WriteLine(text & Environment.NewLine)

      ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then

        ' Buffer löschen
        Dim Rückgabe As String = Lese()
        If _Verbindungstest_läuft AndAlso Rückgabe.ToLower.Contains("msg") Then
          Log_Verbindung.Log(Rückgabe.Trim, True)
        End If
        Bluetooth_Flushbuffer()

        ' Nochmal Buffer löschen
        Rückgabe = Lese()
        If _Verbindungstest_läuft AndAlso Rückgabe.ToLower.Contains("msg") Then
          Log_Verbindung.Log(Rückgabe.Trim, True)
        End If

        ' Befehl senden 
        Bluetooth_sende_Daten(text & Environment.NewLine, _Timeout_schreiben)

      End If

      ' Time is a pause after sending. Schreibe_mit_Rückgabe passes 0 and waits through
      ' Lese_mit_Timeout instead.
      If Time > 0 Then
        System.Threading.Thread.Sleep(Time)
      End If

      Log_IXRITRA(text)

    End If

  End Sub
  ''' <summary>
  ''' Logdatei für IXRITRA-Import
  ''' </summary>
  ''' <param name="txt"></param>
  ''' <remarks></remarks>
  Private Shared Sub Log_IXRITRA(ByVal txt As String)

    If txt Is Nothing OrElse txt.Trim = String.Empty Then Exit Sub

    If istIXRITRALizenz() Then

      Dim filename As String = String.Empty
      filename = "GPS_Log_OWI.txt"

      Logdatei_Ausgabe(IO.Path.Combine(Globale_Objekte.ProgrammPfad, filename), txt, eLogdatei_Datumsausgabe.Datum_und_Uhrzeit)

    End If

  End Sub
  Protected Function Schreibe_mit_Rückgabe(ByVal text As String, ByVal TimeOut As Integer) As String

    ' check sum berechnen
    text &= "*"
    text &= Funktionen.GetNMEAChecksum(text)

    ' Log 
    Log_Verbindung.Sende_Befehl(text)

    ' Befehl senden 
    Schreibe(text, 0)

    ' Rückgabe abrufen
    Dim Rückgabe As String = Lese_mit_Timeout(TimeOut)
    ' Only an empty reply with TimeOut 0 skips the pause and the logging.
    ' Modembezeichnung_ermitteln uses this form and reads the reply itself.
    If Rückgabe <> "" OrElse TimeOut <> 0 Then

      ' kurz warten, damit MSG Befehle nicht überschrieben werden
      ' zB. $PLEIQ,CMR,0,200,1*79761363$PLEIR,CMR,0,200,1,1.0.0E*15
      System.Threading.Thread.Sleep(50)
      System.Windows.Forms.Application.DoEvents()

      ' Log Empfangsdaten
      Log_Verbindung.Empfange_Rückgabe(Rückgabe.Replace(Environment.NewLine, ""))

      ' Check, ob Daten OK sind 
      If Rückgabe.ToLower.Contains("$pleir,ack") Then
        ACK_für_Log_auswerten(Rückgabe)
      End If

    End If

    Return Rückgabe
  End Function
  Protected Function Lese_mit_Timeout(ByVal TimeOut As Integer) As String

    Dim Daten As String = String.Empty

    Dim sw As Stopwatch = New Stopwatch
    sw.Start()

    ' The loop runs at least once, also for TimeOut 0. On timeout the data gathered so far is
    ' returned, which may be empty or partial.
    Do While sw.ElapsedMilliseconds <= TimeOut

      ' Daten an Puffer hängen
      Daten &= Lese()
      System.Windows.Forms.Application.DoEvents()

      Dim Daten_Klein_geschrieben As String = Daten.ToLower

      ' Check, ob fertig
      If Not (Daten_Klein_geschrieben.Contains("pleir,msg") AndAlso
          Regex.Matches(Daten_Klein_geschrieben, "pleir,").Count = 1) AndAlso
          (Daten_Klein_geschrieben.Contains("pleir,") AndAlso
          Daten_Klein_geschrieben.Contains("*")) Then
        Exit Do
      End If

    Loop

    Return Daten
  End Function

  Private _Timeout_schreiben As Integer = 2500
  ''' <summary>
  ''' Sets each output to rate 0 in turn and returns False at the first empty reply; outputs after
  ''' that one keep running. TPV and VEL are stopped twice, with a last field of 0 and then 1.
  ''' </summary>
  Protected Function Stop_NMEA() As Boolean

    ' PLEIQ, <Source Type><Source Number>,<Rate>
    '            Source Type   Required   This field takes one of the following values (case sensitive):
    '                                          M     Message
    '                                          B     Broadcaster
    '                                          R     Receiver
    '            Source Num    Required   This field is a zero based indexing number and therefore takes values ranging from 0 to N-1 where N is the
    '                                       number of messages produced by the source type. The value of N is specific to the source type.
    '             Rate         Required    This field takes integer values ranging from 0 to ± 200 (note the possibility of negative values).The 
    '                                      transmission will be at 10 messages per second for large values of the “rate” field (i.e. compared to
    '                                      200) and will taper off for small values of the “rate” field to reach one message every 20 seconds for a
    '                                      value of 1 (following the formula 20 seconds/value). The default value is 1.
    '                                         Rate = 0 stops message transmission, thus overriding any negative value set here below.
    '                                         Rate = + n starts message transmission for messages source that are on InputMode (e.g. RTK Base and
    '                                               RTK Rover UHF IN modes).
    '                                         Rate = -n starts message transmission for message source that are on OutputMode or BiDirectionalMode
    '                                               (e.g. RTK Base in UHF OUT/GSM modes, Rover in UHF OUT/GSM modes). 


    ' Stop GPRMC/NMEA messages
    Dim Daten As String = Schreibe_mit_Rückgabe("$PLEIQ,SVP," & _StartStop_NMEA_Port & ",0", _Timeout_StartStop_NMEA)
    ' kürzer gehen nicht, da Rückgabe $PLEIQ,NMEA,0,8,0*4C$PLEIR,NMEA,0,8,0,1.0.0F*0F
    If Daten = "" Then
      Return False
    End If

    ' ---------------------------------------------------------------------------------------------------------
    ' GGA-Meldung
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,GGA," & _StartStop_NMEA_Port & ",0", _Timeout_StartStop_NMEA)
    ' kürzer gehen nicht, da Rückgabe $PLEIQ,NMEA,0,8,0*4C$PLEIR,NMEA,0,8,0,1.0.0F*0F
    If Daten = "" Then
      Return False
    End If

    ' ---------------------------------------------------------------------------------------------------------
    ' GSV-Meldung
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,GSV," & _StartStop_NMEA_Port & ",0", _Timeout_StartStop_NMEA)
    ' kürzer gehen nicht, da Rückgabe $PLEIQ,NMEA,0,8,0*4C$PLEIR,NMEA,0,8,0,1.0.0F*0F
    If Daten = "" Then
      Return False
    End If

    ' ---------------------------------------------------------------------------------------------------------
    ' GSA-Meldung
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,GSA," & _StartStop_NMEA_Port & ",0", _Timeout_StartStop_NMEA)
    ' kürzer gehen nicht, da Rückgabe $PLEIQ,NMEA,0,8,0*4C$PLEIR,NMEA,0,8,0,1.0.0F*0F
    If Daten = "" Then
      Return False
    End If
    ' ---------------------------------------------------------------------------------------------------------

    ' $PLEIQ,LLQ,<IFSource>,<Rate> CR LF
    '                                  <IFSource> = IF from which the message is transmitted (the table 7.17 describes the interface assignments),
    '                                  <Rate> = Message rate. Contrary to other PLEI... messages there will be only one message per request and
    '                                   not 3 messages per requests (initial, partial and final).
    '                                 Rate = 0 stops message transmission, thus overriding any negative value set here below.

    ' Stop $PLEIR,LLQ
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,LLQ," & _StartStop_NMEA_Port & ",0", _Timeout_StartStop_NMEA)
    If Daten = "" Then
      Return False
    End If

    ' Stop $PLEIR,LLK (Datenausschluss, da Koordinatenqualität nicht ermittelt)
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,LLK," & _StartStop_NMEA_Port & ",0", _Timeout_StartStop_NMEA)
    If Daten = "" Then
      Return False
    End If

    ' ---------------------------------------------------------------------------------------------------------
    ' GGQ-Meldung
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,GGQ," & _StartStop_NMEA_Port & ",0", _Timeout_StartStop_NMEA)
    ' kürzer gehen nicht, da Rückgabe $PLEIQ,NMEA,0,8,0*4C$PLEIR,NMEA,0,8,0,1.0.0F*0F
    If Daten = "" Then
      Return False
    End If

    ' RMC-Meldung
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,RMC," & _StartStop_NMEA_Port & ",0", _Timeout_StartStop_NMEA)
    ' kürzer gehen nicht, da Rückgabe $PLEIQ,NMEA,0,8,0*4C$PLEIR,NMEA,0,8,0,1.0.0F*0F
    If Daten = "" Then
      Return False
    End If

    ' ---------------------------------------------------------------------------------------------------------
    ' TPV-Meldung
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,TPV," & _StartStop_NMEA_Port & ",0,0", _Timeout_StartStop_NMEA)
    ' kürzer gehen nicht, da Rückgabe $PLEIQ,NMEA,0,8,0*4C$PLEIR,NMEA,0,8,0,1.0.0F*0F
    If Daten = "" Then
      Return False
    End If

    Daten = Schreibe_mit_Rückgabe("$PLEIQ,TPV," & _StartStop_NMEA_Port & ",0,1", _Timeout_StartStop_NMEA)
    ' kürzer gehen nicht, da Rückgabe $PLEIQ,NMEA,0,8,0*4C$PLEIR,NMEA,0,8,0,1.0.0F*0F
    If Daten = "" Then
      Return False
    End If
    ' ---------------------------------------------------------------------------------------------------------

    ' ---------------------------------------------------------------------------------------------------------
    ' VEL-Meldung
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,VEL," & _StartStop_NMEA_Port & ",0,0", _Timeout_StartStop_NMEA)
    ' kürzer gehen nicht, da Rückgabe $PLEIQ,NMEA,0,8,0*4C$PLEIR,NMEA,0,8,0,1.0.0F*0F
    If Daten = "" Then
      Return False
    End If

    Daten = Schreibe_mit_Rückgabe("$PLEIQ,VEL," & _StartStop_NMEA_Port & ",0,1", _Timeout_StartStop_NMEA)
    ' kürzer gehen nicht, da Rückgabe $PLEIQ,NMEA,0,8,0*4C$PLEIR,NMEA,0,8,0,1.0.0F*0F
    If Daten = "" Then
      Return False
    End If
    ' ---------------------------------------------------------------------------------------------------------

    ' ---------------------------------------------------------------------------------------------------------
    ' POS-Meldung
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,POS," & _StartStop_NMEA_Port & ",0", _Timeout_StartStop_NMEA)
    ' kürzer gehen nicht, da Rückgabe $PLEIQ,NMEA,0,8,0*4C$PLEIR,NMEA,0,8,0,1.0.0F*0F
    If Daten = "" Then
      Return False
    End If
    ' ---------------------------------------------------------------------------------------------------------

    Return True
  End Function
  Private _StartStop_NMEA_Port As String = "0"
  Private _Timeout_StartStop_NMEA As Integer = 5000
  ''' <summary>
  ''' Replies are not checked, so a failed command leaves that output as it was. Every output is
  ''' started at rate 4 on the same port that Stop_NMEA uses.
  ''' </summary>
  Protected Sub Start_NMEA()

    ' Status-Flag für Antenne setzen
    ' Send PQTM messages - Use this bitfield to choose PQTM messages to be sent


    ' Bit number      Bit value      Meaning

    '    0              0x1          $PQTMEPE
    '    1              0x2          $PQTMVELNED
    '    2              0x4          $PQTMSVINFO
    '    3              0x8          $PQTMSAT
    '    4              0x10         $PQTMSBAS
    '    5              0x20         $PQTMDOP
    '    6              0x40         $PQTMRECMEAS
    '    7              0x80         $PQTMVELBODY
    '    8              0x100        $PQTMCOV
    '    9              0x200        $PQTMPMC 
    '   10              0x400        $PQTMAR
    '   11              0x800        $PQTMALM
    '   12              0x1000       $PQTMEPH

    ' Daher als Status-Bit den Wert 13 (0x2000) verwenden
    Dim Statusbit As Int32 = 0
    ' SetBit's numbering decides the value sent; the sample lines below show 8192 being sent.
    Statusbit = SetBit(Statusbit, 14)

    '$PLEIS,CFG,8192,1*18
    '$PLEIR,CFG,8192,1,1.2.4*23
    Dim Daten As String = Schreibe_mit_Rückgabe("$PLEIS,CFG," & Statusbit & ",1", 5000)

    ' ---------------------------------------------------------------------------------------------------------
    ' GGA-Meldung
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,GGA," & _StartStop_NMEA_Port & ",4", _Timeout_StartStop_NMEA)

    ' ---------------------------------------------------------------------------------------------------------
    ' GSV-Meldung
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,GSV," & _StartStop_NMEA_Port & ",4", _Timeout_StartStop_NMEA)

    ' ---------------------------------------------------------------------------------------------------------
    ' GSA-Meldung
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,GSA," & _StartStop_NMEA_Port & ",4", _Timeout_StartStop_NMEA)
    ' ---------------------------------------------------------------------------------------------------------

    ' ---------------------------------------------------------------------------------------------------------
    ' GGQ-Meldung
    Daten = Schreibe_mit_Rückgabe("$PLEIQ,GGQ," & _StartStop_NMEA_Port & ",4", _Timeout_StartStop_NMEA)

    ' ---------------------------------------------------------------------------------------------------------

    If Unterstützt_Libelle Then
      ' GET_POS
      ' msgRate = 4 gibt Format am IF1 aus ähnlich GPGGA, die erste Zeile mit $PLEIR zurück. Die zweite und 
      ' dritte Zeile  wird vom Empfänger nicht zurückgegeben (soll aber lt. Dokumentation zurückgegeben werden).
      Dim GET_Daten As Int32 = 0
      ' GetNmeaString tests bits 6, 7 and 8 of field 12 to find the tilt fields, so this mask
      ' must stay in step with that parser.
      GET_Daten = SetBit(GET_Daten, 0)
      GET_Daten = SetBit(GET_Daten, 4)
      GET_Daten = SetBit(GET_Daten, 6)
      GET_Daten = SetBit(GET_Daten, 7)
      GET_Daten = SetBit(GET_Daten, 8)
      ' $PLEIS,POS,<msgIF>,<msgRate><;msgOutputField;...>,<msgOutputField>*ck
      Daten = Schreibe_mit_Rückgabe("$PLEIQ,POS," & _StartStop_NMEA_Port & ",4,10," & GET_Daten, _Timeout_StartStop_NMEA)
    Else
      ' POS-Meldung
      Daten = Schreibe_mit_Rückgabe("$PLEIQ,POS," & _StartStop_NMEA_Port & ",4,7", _Timeout_StartStop_NMEA)
    End If

  End Sub
  Protected Function Modembezeichnung_ermitteln(ByVal Defaultname As String) As String

    Dim Modeminfo As String = String.Empty

    If Modeminfo.Trim = String.Empty Then

      ' Modembezeichnung abfragen, auf die Antwort max. 2 Sekunden warten
      '$PLEIQ,DCT,0,200,3 CR LF
      '$PLEIR,DCT,0,200,3,*ck CR LF

      Dim sw As Stopwatch = New Stopwatch
      sw.Start()

      ' Sent with timeout 0; the loop below then waits for the reply for up to 2 s.
      Schreibe_mit_Rückgabe("$PLEIQ,DCT,0,200,3", 0)
      Dim Daten As String = String.Empty

      Do While Not (Daten.Contains("$PLEIR") AndAlso Daten.Contains("*"))
        Daten &= Lese()
        ' nur max. 2 Sekunden warten
        If sw.ElapsedMilliseconds > 2000 Then
          Exit Do
        End If
      Loop

      Log_Verbindung.Log(Daten, False)

      If Daten.Contains("$PLEIR") AndAlso Daten.Contains("*") Then
        Try
          ' Field 3 holds the name with "|" removed. A "*" in it means the checksum is attached,
          ' so the name is dropped, and a missing field raises an error that is caught.
          Modeminfo = Daten.Split(CChar(","))(3).Replace("|", String.Empty)
          ' aus der Checksumme kommen dann bei manchen Receivern 
          ' Müll wie "NAMEN*6F"
          If Modeminfo.Contains("*") Then Modeminfo = String.Empty

        Catch ex As Exception
          If Debugger.IsAttached Then
            Debugger.Break()
          End If
        End Try
      End If

      sw.Stop()

    End If

    If Modeminfo.Trim = String.Empty Then
      ' An empty or unreadable name falls back to Defaultname.
      Modeminfo = Defaultname
    End If

    Return Modeminfo
  End Function
  ''' <summary>
  ''' Polls POS until a reply arrives that is neither empty nor an ACK. When the user cancels,
  ''' Connect is set False, only the device link is closed, and the result is False.
  ''' </summary>
  Protected Function Position_prüfen(ByRef Connect As Boolean) As Boolean

    Dim Position_OK As Boolean = False
    Dim sw As Stopwatch = New Stopwatch
    sw.Start()
    Do While Position_OK = False

      ' benutzerdefinierter Abbruch
      If WarteDialogAbgebrochen() Then
        Connect = False
        Antenne_trennen(True)
        Exit Do
      End If

      ' Position abfragen
      ' Mit $PLEIQ,POS,0,200,0 prüfen, ob die Antenne Positionsdaten oder eine Fehlermeldung liefert
      Dim Daten As String = Schreibe_mit_Rückgabe("$PLEIQ,POS," & _StartStop_NMEA_Port & ",200,0", 2500)

      ' An empty reply means timeout and an ACK card means the request was rejected; both count
      ' as no position.
      If Daten.Trim = "" OrElse Daten.Contains("$PLEIR,ACK,POS") Then
        ' Antwortdaten sind "", wenn ein Timeout auftritt
        ' Antwortdaten sind "$PLEIR,ACK,1,*31" wenn: 1 = bad checksum
        ' Antwortdaten sind "$PLEIR,ACK,2,*30" wenn: 2 = illegal value

      Else

        ' Warten, um nächste Anforderung zu senden
        ' Wenn die Antenne die erste Position geliefert hat, funzt es auch mit dem Timeout der GPS-Schnittstelle
        System.Threading.Thread.Sleep(2500)
        ' Position OK
        Position_OK = True
      End If

      If Position_OK = False Then

        ' Aktive Anzeige, wenn die Antenne aktuell keine position findet 
        ' und Fehlermeldungen liefert
        If _Verbindungstest_läuft OrElse sw.ElapsedMilliseconds > 30000 Then

          If _Verbindungstest_läuft = False Then
            Dim Nachricht As String = "Die Antenne hat noch keine aktuelle Position ermittelt!" & Environment.NewLine &
                                      "Dies ist jedoch erforderlich, damit die NTRIP-Verbindung aufgebaut werden kann." &
                                      Environment.NewLine & Environment.NewLine &
                                      "Möchten Sie nun weiter warten oder den Vorgang abbrechen?"

            Dim Auswahl As String() = {"Warten", "Abbrechen"}

            Dim Result As Integer = Messagebox_mit_Auswahlliste_anzeigen(Nachricht, 1, Auswahl, 1)
            ' Index 1 is "Abbrechen"; "Warten" restarts the 30 s count.
            If Result = 1 Then
              ' Abbrechen
              Connect = False
              Antenne_trennen(True)
              Exit Do
            Else
              ' Zeitmessung wieder aufsetzen, am anderen Gerät kann ja auf Knopfdruck gedrückt werden...
              sw.Stop()
              sw.Reset()
              sw.Start()
            End If

          Else

            ' Log-Datei schreiben und Verbindungsaufbau fortsetzen
            Log_Verbindung.Log("Antenne hat keine aktuelle Position ermittelt!", True)
            Position_OK = True

          End If

        Else

          ' Timeout der GPS-Schnittstelle vermeiden
          System.Threading.Thread.Sleep(1000)
          ' Waits 1 s between polls, and DoEvents keeps the form responsive meanwhile.
          System.Windows.Forms.Application.DoEvents()

        End If

      End If


    Loop

    Return Position_OK
  End Function
  Public Overrides ReadOnly Property Unterstützt_StatischenModus() As Boolean
    Get
      Select Case Antennentyp
        Case mögliche_Antennentypen.ALRINOR_GS14,
        mögliche_Antennentypen.ALRINOR_GS15,
        mögliche_Antennentypen.ALRINOR_GS16,
        mögliche_Antennentypen.ALRINOR_GS18

          ' For these models static mode is available only when the special setting is exactly
          ' "1".
          Return ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.Alrinor_StaticMode) = "1"

        Case mögliche_Antennentypen.ALRINOR_GS18_mit_Schrägmessung

          ' static mode ist immer deaktiviert
          ' POB kann verwendet werden --> Skip
          Return True

        Case Else
          Return False
      End Select
    End Get
  End Property
  ''' <summary>
  ''' Statischen Modus ein-/ausschalten
  ''' </summary>
  ''' <param name="an_aus">an=true, aus=false</param>
  ''' <returns>true, wenn erfolgreich</returns>
  ''' <remarks></remarks>
  Public Overrides Function StatischerModus(an_aus As Boolean, Optional Antennenhöhe As Double = Double.MinValue) As Boolean

    ' Off sends Quit before the antenna height is reset to 0; on sets the height before Begin.
    ' Double.MinValue leaves the height unchanged.
    Dim OK As Boolean

    If Unterstützt_StatischenModus Then

      ' Statischen Modus ausschalten + Messung abbrechen 
      If an_aus = False Then
        OK = SetPointOccupation(ePointOccupation.Quit)
      End If

      ' Init Antennenhöhe setzen für Schrägmessung
      If Me.Verwendet_Schrägmessung AndAlso Me.Echtzeitkorrekturen_verbunden Then
        If an_aus Then
          If Antennenhöhe <> Double.MinValue Then
            Schrägmessung_initialisiere_Antennenhöhe(Antennenhöhe)
          End If
        Else
          Schrägmessung_initialisiere_Antennenhöhe(0)
        End If
      End If

      ' einschalten
      If an_aus = True Then
        OK = SetPointOccupation(ePointOccupation.Begin)
      End If

      Return OK

    Else
      Return False
    End If

  End Function
  ''' <summary>
  ''' The comma is replaced because ToString uses the current culture and the height must be sent
  ''' with a decimal point. Nothing is sent without tilt measuring and a live correction link.
  ''' </summary>
  Public Overrides Sub Schrägmessung_initialisiere_Antennenhöhe(ByVal Antennenhöhe As Double)

    ' Muss ohne den PLEIQ,DYN,0,200 Befehl ausgeführt werden

    If Me.Verwendet_Schrägmessung AndAlso Me.Echtzeitkorrekturen_verbunden Then
      ' Set the antenna height
      Dim Daten As String = Schreibe_mit_Rückgabe("$PLEIS,AHT,0," & Antennenhöhe.ToString.Replace(",", ".") & ",0", 5000)
    End If

  End Sub

  Private Enum eCurrentDynamics As Integer
    StaticMode = 1
    KinematicMode = 2
  End Enum
  Private Function GetCurrentDynamics() As eCurrentDynamics
    Try

      Dim Result As String = Schreibe_mit_Rückgabe("$PLEIQ,DYN,0,200", 5000)

      If Not String.IsNullOrEmpty(Result) Then
        Dim ResultParts As String() = Result.Split(CChar(","))
        If ResultParts.Length >= 3 Then
          ' Only the first character of field 2 counts, and "1" means static. Any other value,
          ' an empty reply or an error gives kinematic.
          Dim CurrentDynamics As String = ResultParts(2).Substring(0, 1)
          If CurrentDynamics = "1" Then
            Return eCurrentDynamics.StaticMode
          Else
            Return eCurrentDynamics.KinematicMode
          End If
        End If
      End If

    Catch ex As Exception
      If Debugger.IsAttached Then Debugger.Break()
    End Try
    Return eCurrentDynamics.KinematicMode
  End Function

#Region "PointOccupation"

  Private Enum ePointOccupation As Integer
    Begin = 0
    Quit = 1
  End Enum
  Private _letzter_PointOccupationMode As ePointOccupation = ePointOccupation.Quit
  Private Function SetPointOccupation(ByVal Art As ePointOccupation) As Boolean
    ' Without a correction link nothing is sent and False is returned.
    If Me.Echtzeitkorrekturen_verbunden = False Then Return False

    ' A repeat of the last mode returns True without sending anything.
    If _letzter_PointOccupationMode = Art Then
      Return True
    End If

    Dim Daten As String = String.Empty
    Dim rq As Int32
    Select Case Art
      Case ePointOccupation.Begin
        Daten = Schreibe_mit_Rückgabe("$PLEIS,POB", 5000)

      Case ePointOccupation.Quit
        '$PLEIS, POQ
        rq = SetBit(rq, 1)
        Daten = Schreibe_mit_Rückgabe("$PLEIS,POQ," & rq, 5000)

    End Select

    ' The mode is recorded as sent whatever the reply, so the result is True once a command has
    ' gone out.
    _letzter_PointOccupationMode = Art

    Return True
  End Function

#End Region

#Region "Libelle"

  ''' <summary>
  ''' NaN until a POS card with tilt data arrives, and reset to NaN by every POS card without it.
  ''' </summary>
  Private _Libelle_Winkel_X As Double = Double.NaN
  Public Overrides ReadOnly Property Libelle_Winkel_X() As Double
    Get
      Return _Libelle_Winkel_X
    End Get
  End Property
  Private _Libelle_Winkel_Y As Double = Double.NaN
  Public Overrides ReadOnly Property Libelle_Winkel_Y() As Double
    Get
      Return _Libelle_Winkel_Y
    End Get
  End Property
  Private _Richtungswinkel As Double = Double.NaN
  Public Overrides ReadOnly Property Richtungswinkel() As Double
    Get
      Return _Richtungswinkel
    End Get
  End Property
  Private _Antenne_korrigiert_aktuell_Schrägstellung As Boolean = False
  Public Overrides ReadOnly Property Antenne_korrigiert_aktuell_Schrägstellung() As Boolean
    Get
      Return _Antenne_korrigiert_aktuell_Schrägstellung
    End Get
  End Property
  Private _Schrägstellung_Winkel As Double = Double.NaN
  Public Overrides ReadOnly Property Schrägstellung_Winkel() As Double
    Get
      Return _Schrägstellung_Winkel
    End Get
  End Property

#End Region

End Class
