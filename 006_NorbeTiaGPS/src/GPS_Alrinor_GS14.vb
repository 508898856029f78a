' Connects and disconnects real-time correction data on a GS14-type antenna by sending fixed
' sequences of $PLEIS/$PLEIQ sentences through Schreibe_mit_Rückgabe, and reads a mountpoint list
' the same way. VerbindungAufbauen sizes a progress dialog from the connection type and stops NMEA
' output and automatic receiving. It then sends either the Internet or the Telefon command
' sequence and restarts NMEA and receiving. Every cancel check jumps to a shared label that
' disconnects the antenna and stores the outcome in _Echtzeitkorrekturen_verbunden.
' Mountpointliste_ermitteln reuses the Internet modem commands, queries the list and disconnects
' the antenna again. The modem name and antenna type come from overridable properties, so a
' subclass changes both command sequences through them.
Option Strict On
Option Explicit On
Option Infer Off

Imports NorbeTia.Basis
Imports System.Windows.Forms
Imports System.Diagnostics
Imports NorbeTia.Basis.Funktionen

''' <summary>
''' Supplies the device-specific parts of the base antenna class: the antenna type, GSM support, the
''' modem name spliced into command strings, and the two command sequences below.
''' </summary>
Public Class GPS_Alrinor_GS14
  Inherits GPS_Alrinor_OWIBasis

#Region "Konstruktoren"

  Public Sub New()
    MyBase.New()

  End Sub

#End Region

#Region "Eigenschaften"

  ''' <summary>
  ''' Always ALRINOR_GS14 here, so the ALRINOR_GS18 branches in VerbindungAufbauen only run in a
  ''' subclass that overrides this property.
  ''' </summary>
  Public Overrides ReadOnly Property Antennentyp As GPS_Antenne_Basis.mögliche_Antennentypen
    Get
      Return GPS_Antenne_Basis.mögliche_Antennentypen.ALRINOR_GS14
    End Get
  End Property

  Public Overrides ReadOnly Property Unterstützt_GSM_Telefonverbindung() As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Spliced verbatim into the DPM, NET, DCT, CTL and DCF commands of both sequences, so overriding
  ''' it changes every one of them.
  ''' </summary>
  Protected Overridable ReadOnly Property Modembezeichnung() As String
    Get
      Return "Cinterion PHS8"
    End Get
  End Property

#End Region

#Region "Öffentliche Methoden"

  ''' <summary>
  ''' Connect runs the configuration sequence and takes priority if both flags are True; Disconnect
  ''' only switches the reduced data format off. Nur_RTK skips every configuration write but still
  ''' advances the progress steps and still sends CTL,128,1. Exceptions do not escape: they are
  ''' shown in a dialog and leave the connection flag False.
  ''' </summary>
  Protected Overrides Sub VerbindungAufbauen(ByVal Connect As Boolean, ByVal Disconnect As Boolean, Optional ByVal Nur_RTK As Boolean = False)
    ' Starts at 0 as the Integer default and is only used in the GS18 tilt branch.
    Dim j As Integer
    Dim ErgString As String
    Dim Funkgeräteparameter As Integer = 0
    Dim vRTKverbunden As Boolean

    Cursor_Waitcursor()

    _Koordinatenqualität_2D = 0

    Try
      Dim Anzahl_Schritte As Integer
      Dim AntwortString As String
      Dim NmeaSource As String
      Dim NtripPort As String

      ' Progress steps are 2 base steps, plus 6 and 7 for an Internet connect (15), 6 and 10 for
      ' Telefon (18), or 1 for a disconnect (3).
      Anzahl_Schritte = 2

      If Connect Then
        Anzahl_Schritte += 6
        ' Settings are reloaded on each connect, so changes made since the last call reach the
        ' commands below.
        Einstellungen.Laden()

        Select Case Einstellungen.Verbindungsart

          Case RTK_Profil.mögliche_Profilarten.Internet
            Anzahl_Schritte += 7

          Case RTK_Profil.mögliche_Profilarten.Telefon
            Anzahl_Schritte += 10

          Case Else
            'nix machen

        End Select

        WarteDialogAnzeigen(ParentForm, Anzahl_Schritte, "verbinde NTRIP", "Bitte warten...", False, True)
      ElseIf Disconnect Then
        Anzahl_Schritte += 1
        WarteDialogAnzeigen(ParentForm, Anzahl_Schritte, "trenne NTRIP", "Bitte warten...", False, False)
      End If

      ' Automatic receiving stays off until the end of a successful connect turns it back on; the
      ' disconnect, cancel and failure paths leave it off.
      AutoReceive(False)

      ' If the antenna does not answer the NMEA stop, the antenna is disconnected and the shared
      ' exit path runs with Connect False.
      If Stop_NMEA() = False Then
        Messagebox_mit_Standardbuttons_anzeigen("Keine Rückmeldung von der Antenne erhalten - bitte Verbindung prüfen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3)
        Antenne_trennen(True)
        Connect = False
        GoTo Label_Finally
      End If

      WarteDialogPerformStep(1)

      Akkuabfrage(False)

      WarteDialogPerformStep(1)

      ' This MSG query is sent only during a connection test or with the IXRITRA license, the same
      ' condition as the MSG,0,0 command at the end of a connect.
      If _Verbindungstest_läuft OrElse istIXRITRALizenz() Then
        Schreibe_mit_Rückgabe("$PLEIQ,MSG,0,201,0", Timeout)
      End If

      ErgString = String.Empty

      If Connect Then
        NmeaSource = String.Empty
        NtripPort = String.Empty
        ' Both strings start empty and are handed to Korrektursignal_String_aus_Einstellungen;
        ' their values afterwards are spliced into the RTK,1 commands of both sequences.
        Korrektursignal_String_aus_Einstellungen(NmeaSource, NtripPort)

        Log_Verbindung.Verbindung_Internet_Start()

        Log_Verbindung.Verbindung_RTK_Start()

        ' With a debugger attached the position check is skipped and treated as passed.
        If Debugger.IsAttached Then
          vRTKverbunden = True
        Else
          vRTKverbunden = Position_prüfen(Connect)
        End If

        ' A failed position check sends nothing further and leaves Connect False.
        If vRTKverbunden Then
          WarteDialogPerformStep(1)
          Dim Wartezeit As Integer = 150

          Threading.Thread.Sleep(Wartezeit)

          If Nur_RTK = False Then
            ' Das "Cut" wird nur gesetzt, wenn wir keine RTK-Funk-Lösung verwenden
            ' In diesem Fall würde das Modem mit dieser Einstellung auf Funkverbindung programmiert werden
            ' und nicht mehr auf Internet
            ErgString = Schreibe_mit_Rückgabe("$PLEIS,CUT," & Einstellungen.ElevationsMaske, Timeout)

            Threading.Thread.Sleep(Wartezeit)
          End If

          WarteDialogPerformStep(1)

          ' Cancellation is polled between steps; each check jumps to Label_Finally, which reports
          ' the cancel and disconnects the antenna.
          If WarteDialogAbgebrochen() Then
            GoTo Label_Finally
          End If

          If Nur_RTK = False Then
            ' The flag word for CFG,64 always gets SetBit position 0. Positions 2 and 4 are added
            ' only when INF query 19 or 22 answers with exactly seven comma fields whose seventh
            ' starts with "1", e.g. "$PLEIQ,INF,0,200,0,19,1".
            Funkgeräteparameter = 0
            Funkgeräteparameter = SetBit(Funkgeräteparameter, 0)

            ErgString = Schreibe_mit_Rückgabe("$PLEIQ,INF,0,200,0,19", Timeout)
            Dim Arr() As String = ErgString.Split(CChar(","))

            If Arr.Length = 7 AndAlso Arr(6).StartsWith("1") Then
              Funkgeräteparameter = SetBit(Funkgeräteparameter, 2)
            End If

            ErgString = Schreibe_mit_Rückgabe("$PLEIQ,INF,0,200,0,22", Timeout)
            Arr = ErgString.Split(CChar(","))
            If Arr.Length = 7 AndAlso Arr(6).StartsWith("1") Then
              Funkgeräteparameter = SetBit(Funkgeräteparameter, 4)
            End If

            ErgString = Schreibe_mit_Rückgabe("$PLEIS,CFG,64," & CStr(Funkgeräteparameter), Timeout)
            Threading.Thread.Sleep(Wartezeit)
          End If

          WarteDialogPerformStep(1)

          If WarteDialogAbgebrochen() Then
            GoTo Label_Finally
          End If

          If Nur_RTK = False Then
            ErgString = Schreibe_mit_Rückgabe("$PLEIS,AHT,0,0,0", Timeout)
            ErgString = Schreibe_mit_Rückgabe("$PLEIS,AHT,0,0.00,0", Timeout)
            Threading.Thread.Sleep(Wartezeit)
            ErgString = Schreibe_mit_Rückgabe("$PLEIS,AHT,2,0,0", Timeout)
            Threading.Thread.Sleep(Wartezeit)
            ErgString = Schreibe_mit_Rückgabe("$PLEIS,AHT,3,0,0", Timeout)
            Threading.Thread.Sleep(Wartezeit)
          End If

          WarteDialogPerformStep(1)

          If WarteDialogAbgebrochen() Then
            GoTo Label_Finally
          End If

          ' Only reached where Antennentyp reports ALRINOR_GS18_mit_Schrägmessung; these two CFG
          ' writes use a fixed 1000 ms timeout instead of Timeout.
          If Antennentyp = GPS_Antenne_Basis.mögliche_Antennentypen.ALRINOR_GS18_mit_Schrägmessung Then
            j = SetBit(j, 2)

            ErgString = Schreibe_mit_Rückgabe("$PLEIS,CFG," & j & ",1", 1000)

            j = 0
            j = SetBit(j, 17)

            ErgString = Schreibe_mit_Rückgabe("$PLEIS,CFG," & j & ",1", 1000)
          End If

          ' The branches match the step counts chosen at the top, with seven cancel points for
          ' Internet and ten for Telefon; other connection types send no modem commands here.
          Select Case Einstellungen.Verbindungsart

            Case RTK_Profil.mögliche_Profilarten.Internet
              If Nur_RTK = False Then
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,RTK,2,0,3", Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              If Nur_RTK = False Then
                Select Case Antennentyp
                  Case GPS_Antenne_Basis.mögliche_Antennentypen.ALRINOR_GS18, GPS_Antenne_Basis.mögliche_Antennentypen.ALRINOR_GS18_mit_Schrägmessung
                    ' GS18 variants use DPM value 112, every other antenna type 102.
                    ErgString = Schreibe_mit_Rückgabe("$PLEIS,DPM,112," & Modembezeichnung & ",3", Timeout)

                  Case Else
                    ErgString = Schreibe_mit_Rückgabe("$PLEIS,DPM,102," & Modembezeichnung & ",3", Timeout)
                End Select
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              If Nur_RTK = False Then
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,NET,101," & Modembezeichnung & ",1,0," & Einstellungen.PIN & ",," & Einstellungen.APN & ",0,0", Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              If Nur_RTK = False Then
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,NET,100,3,1,0," & Einstellungen.APN_Benutzername & "," & Einstellungen.APN_Kennwort, Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If


              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              If Nur_RTK = False Then
                ' After this command the method waits 150 ms plus 15 s before continuing.
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,RTK,1,1,100," & NmeaSource & ",65535,,0,6," & NtripPort & ",1,1," & RefNetworkTyp() & ",0,0", Timeout)
                Threading.Thread.Sleep(Wartezeit)
                Threading.Thread.Sleep(15000)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              If Nur_RTK = False Then
                ' Uses the NTRIP address and port from the settings; Mountpointliste_ermitteln
                ' uses separate address and port settings and ends this command with 0 instead of
                ' 1.
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,PRT,100,2,0," & Einstellungen.NtripIpAdresse & "," & Einstellungen.NtripPort & ",1", Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If


              If Nur_RTK = False Then
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,NET,102,100,2,0," & Einstellungen.NtripMountPoint & "," & Einstellungen.NtripPasswort & "," & Einstellungen.NtripBenutzername, Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

            Case RTK_Profil.mögliche_Profilarten.Telefon
              ' Telefon replies are gathered in AntwortString so the wait loop at the end can
              ' search everything read so far; each append adds the current ErgString again
              ' together with any pending input from Lese.
              AntwortString = String.Empty

              ' Here the MSG query is sent only outside a connection test, the opposite of the
              ' condition used before the connect branch.
              If _Verbindungstest_läuft = False Then
                AntwortString &= ErgString & Schreibe_mit_Rückgabe("$PLEIQ,MSG,0,201,0", Timeout)
              End If

              AntwortString &= ErgString & Lese()

              If Nur_RTK = False Then
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,DCT,3," & Modembezeichnung & ",20,,1,0,3,1,0", Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              AntwortString &= ErgString & Lese()

              If Nur_RTK = False Then
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,RTK,2,0,100", Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              AntwortString &= ErgString & Lese()

              If Nur_RTK = False Then
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,RTK,2,0,3", Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              AntwortString &= ErgString & Lese()

              If Nur_RTK = False Then
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,NET,100,3,0,0", Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              AntwortString &= ErgString & Lese()

              If Nur_RTK = False Then
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,CTL,1024," & Modembezeichnung & ",0", Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              AntwortString &= ErgString & Lese()

              If Nur_RTK = False Then
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,DPM,102," & Modembezeichnung & ",3", Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              AntwortString &= ErgString & Lese()

              If Nur_RTK = False Then
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,DCF,1," & Modembezeichnung & ",20,10,0,8,1,2,23," & Einstellungen.PIN & ",", Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              AntwortString &= ErgString & Lese()

              If Nur_RTK = False Then
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,DCT,3," & Modembezeichnung & ",20," & Einstellungen.NtripBenutzername & ",1,0,3,1,0", Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              AntwortString &= ErgString & Lese()

              If Nur_RTK = False Then
                ErgString = Schreibe_mit_Rückgabe("$PLEIS,RTK,1,1,3," & NmeaSource & ",65535,,0,6," & NtripPort & ",1,1,1,0,0", Timeout)
                Threading.Thread.Sleep(Wartezeit)
              End If

              WarteDialogPerformStep(1)

              If WarteDialogAbgebrochen() Then
                GoTo Label_Finally
              End If

              If Nur_RTK = False Then
                ' Polls every 500 ms for up to 60 s until the gathered text contains "device
                ' initialized" in any letter case. DoEvents keeps the form responsive so a cancel
                ' can be noticed. Running out of time is not treated as failure, and the sequence
                ' simply continues.
                Dim Timer As Stopwatch

                Timer = New Stopwatch
                Timer.Start()

                Do While Timer.ElapsedMilliseconds < 60000
                  AntwortString &= Lese()
                  If AntwortString.ToLower.Contains("device initialized") Then
                    Exit Do
                  End If

                  Threading.Thread.Sleep(500)
                  Application.DoEvents()

                  If WarteDialogAbgebrochen() Then
                    GoTo Label_Finally
                  End If
                Loop

                Timer.Stop()
              End If

              WarteDialogPerformStep(1)

            Case Else
              'nix machen

          End Select

          'Einstellen des reduzierten Datenformats (mit RTK falls verfügbar)
          ErgString = Schreibe_mit_Rückgabe("$PLEIS,CTL,128,1", Timeout)
          Threading.Thread.Sleep(Wartezeit)

          WarteDialogPerformStep(1)

          If WarteDialogAbgebrochen() Then
            GoTo Label_Finally
          End If

          ' During a connection test there is an extra 5 s pause before the closing MSG command.
          If _Verbindungstest_läuft Then
            Threading.Thread.Sleep(5000)
          End If
          If _Verbindungstest_läuft OrElse istIXRITRALizenz() Then
            ErgString = Schreibe_mit_Rückgabe("$PLEIQ,MSG,0,0", Timeout)
          End If

          Log_Verbindung.Verbindung_RTK_Ende()

          Log_Verbindung.Verbindung_Internet_Ende()

          ' NMEA output restarts only on this successful path; every early exit leaves it stopped.
          Start_NMEA()

          WarteDialogPerformStep(1)

          AutoReceive(True)
        Else
          Connect = False
        End If

      ElseIf Disconnect Then
        Log_Verbindung.Verbindung_RTK_trennen_Start()

        Log_Verbindung.Verbindung_Internet_trennen_Start()

        ' Disconnect only switches off the format set by CTL,128,1; the modem and NTRIP settings
        ' written during connect are not reset here.
        ErgString = Schreibe_mit_Rückgabe("$PLEIS,CTL,128,0", Timeout)

        If WarteDialogAbgebrochen() = False Then
          WarteDialogPerformStep(1)
        End If

        Log_Verbindung.Verbindung_RTK_trennen_Ende()

        Log_Verbindung.Verbindung_Internet_trennen_Ende()
      End If

      If WarteDialogAbgebrochen() = False Then
        WarteDialogPerformStep(1)
      End If

    Catch ex As Exception
      Connect = False
      Fehlerdialog(ex, "Fehler bei Antennenverbindung!")
    End Try

' Reached by leaving the Try normally, through the Catch or by any GoTo. The cancel check here
' runs on every path, so a cancel noticed by WarteDialogAbgebrochen leaves Connect False even
' after the last step.
Label_Finally:
    If WarteDialogAbgebrochen() Then
      Connect = False

      Messagebox_mit_Standardbuttons_anzeigen("Verbindungsaufbau durch Benutzer abgebrochen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)

      Antenne_trennen(False)
    End If

    WarteDialogSchließen()

    Cursor_Default()

    ' The stored flag is only the final value of Connect: False after a cancel, an unanswered
    ' Stop_NMEA, a failed position check or an exception, otherwise the value passed in.
    _Echtzeitkorrekturen_verbunden = Connect

  End Sub

#End Region

  ''' <summary>
  ''' Returns the mountpoint names, or an empty list if the first RTK command gets an empty reply or
  ''' the answer has four fields or fewer. On success the antenna is disconnected at the end, even
  ''' if it was connected before the call.
  ''' </summary>
  Public Overrides Function Mountpointliste_ermitteln() As List(Of String)
    Dim Liste As New List(Of String)

    Einstellungen.Laden()
    ' The 11 steps match the PerformStep calls of the full path; an empty first reply skips seven
    ' of them.
    WarteDialogAnzeigen(ParentForm, 11, Mountpointliste_ermitteln_Text_frmProgress, "Bitte warten...", False, False)

    Try

      'Ntrip trennen, alte Tabelle kann sonst nicht gelöscht werden da die Verbindung aktiv ist
      If Antenne_verbunden Then

        Echtzeitkorrekturen_trennen()

        ' Pauses 5 x 500 ms = 2.5 s while still processing window messages after the disconnect.
        For i As Integer = 1 To 5
          Threading.Thread.Sleep(500)
          Application.DoEvents()
        Next
      Else
        Antenne_verbinden(True)
      End If

      WarteDialogPerformStep(1)

      AutoReceive(False)

      WarteDialogPerformStep(1)

      'RTK auf Intern einstellen (Nur interne Verbinduung aktiv)
      'siehe Telegramm Receiver_RTK
      Dim ErgString As String
      Dim Pause As Integer = 300

      ErgString = Schreibe_mit_Rückgabe("$PLEIS,RTK,2,0,3", 5000)

      Threading.Thread.Sleep(Pause)

      WarteDialogPerformStep(1)

      ' Only the RTK reply is checked; the later commands run whatever they answer.
      If ErgString <> String.Empty Then

        'APN Nummer einstellen
        'siehe Telegramm Modem_Einstellen
        ErgString = Schreibe_mit_Rückgabe("$PLEIS,DPM,102," & Modembezeichnung & ",3", 5000)

        Threading.Thread.Sleep(Pause)

        WarteDialogPerformStep(1)

        'APN Adresse und User/Passwort einstellen
        'siehe Telegramm Modem_Anmelden
        ErgString = Schreibe_mit_Rückgabe("$PLEIS,NET,101," & Modembezeichnung & ",1,0," & Einstellungen.PIN & ",," & Einstellungen.APN & ",0,0", 5000)

        Threading.Thread.Sleep(Pause)

        WarteDialogPerformStep(1)

        ErgString = Schreibe_mit_Rückgabe("$PLEIS,NET,100,3,1,0," & Einstellungen.APN_Benutzername & "," & Einstellungen.APN_Kennwort, 5000)

        Threading.Thread.Sleep(Pause)

        WarteDialogPerformStep(1)

        'NTRIP Sever Zugangsdaten einstellen
        'siehe Telegramm  NTRIP_Netzwerkprofil
        ErgString = Schreibe_mit_Rückgabe("$PLEIS,PRT,100,2,0," & Einstellungen.Mountpointliste_ermitteln_NtripIpAdresse & "," & Einstellungen.Mountpointliste_ermitteln_NtripPort & ",0", 5000)

        Threading.Thread.Sleep(Pause)

        WarteDialogPerformStep(1)

        'Warten auf Verbindungsaufbau erforderlich
        Threading.Thread.Sleep(5000)

        ' NMEA is stopped here after the modem setup and is not restarted; the antenna is
        ' disconnected afterwards.
        Stop_NMEA()

        WarteDialogPerformStep(1)

        'Anfrage Mountpointliste (Dauert bei QX10 sehr lange (ca. 30 s.)!!)
        Dim AntwortString As String
        Dim MountpointString() As String

        ' Waits up to 60 s for the list answer.
        AntwortString = Schreibe_mit_Rückgabe("$PLEIQ,NET,0,200,103", 60000)

        WarteDialogPerformStep(1)

        ' Everything from the first "*" on is cut off, the rest is split on commas and fields 0 to
        ' 3 are dropped, so "a,b,c,d,M1,M2*5A" gives M1 and M2.
        If AntwortString.Contains("*") Then
          Dim idx As Integer

          idx = AntwortString.IndexOf("*")
          AntwortString = AntwortString.Substring(0, idx)
        End If

        MountpointString = AntwortString.Split(CChar(","))

        'Liste im array übergeben ohne " $PLEIQ,,0,200,103,"
        If MountpointString.Length > 4 Then

          For j As Integer = 4 To MountpointString.Length - 1
            Liste.Add(MountpointString(j))
          Next
        End If

        WarteDialogPerformStep(1)
      End If

      ' Verbindung trennen
      Antenne_trennen(False)

      WarteDialogPerformStep(1)
    Catch
      ' Rethrows unchanged; the Finally still closes the progress dialog, but Antenne_trennen is
      ' skipped on this path.
      Throw

    Finally
      WarteDialogSchließen()
    End Try

    Return Liste

  End Function

End Class
