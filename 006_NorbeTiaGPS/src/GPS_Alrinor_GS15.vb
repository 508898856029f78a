' Drives the ALRINOR_GS15 receiver through text commands. VerbindungAufbauen either sets up the
' receiver and its modem for an Internet or telephone correction link and starts RTK, or it stops
' RTK. Mountpointliste_ermitteln writes the same Internet profiles and then asks the receiver for
' its mount points. Both methods switch off automatic receiving and stop the NMEA stream before
' they send $PLEIS set commands and $PLEIQ queries through Schreibe_mit_Rückgabe. Only a
' successful connect turns both back on. Progress goes through the shared wait dialog: its step
' count is fixed up front, and its cancel state is checked between steps.
Imports NorbeTia.Basis
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Schnittstellen

''' <summary>
''' Reports the GS15 type, GSM telephone support and two batteries, and overrides the base
''' connection sequence and the mount point query.
''' </summary>
Public Class GPS_Alrinor_GS15
    Inherits GPS_Alrinor_OWIBasis


    Public Overrides ReadOnly Property Antennentyp As GPS_Antenne_Basis.mögliche_Antennentypen
        Get
            Antennentyp = GPS_Antenne_Basis.mögliche_Antennentypen.ALRINOR_GS15
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_GSM_Telefonverbindung As Boolean
        Get
            Unterstützt_GSM_Telefonverbindung = True
        End Get
    End Property

    Public Overrides ReadOnly Property Akkuabfrage_2_Akkus_vorhanden As Boolean
        Get
            Akkuabfrage_2_Akkus_vorhanden = True
        End Get
    End Property

    ''' <summary>
    ''' Connect takes priority over Disconnect. With neither set, only the NMEA stop and the battery
    ''' query run, and no dialog is shown. Nur_RTK skips every configuration command, so only the
    ''' RTK start is sent. Every exit from the Try reaches the Ende block, including cancellation
    ''' through GoTo Ende. That block closes the dialog, restores the cursor and records Connect as
    ''' the connection state.
    ''' </summary>
    Protected Overrides Sub VerbindungAufbauen(Connect As Boolean, Disconnect As Boolean, Optional Nur_RTK As Boolean = False)

        Funktionen.Cursor_Waitcursor()

        ' The quality value is cleared first, so a value from an earlier session does not outlive
        ' a reconnect or a failed attempt.
        _Koordinatenqualität_2D = 0.0#

        Try
            ' The dialog size is 2 base steps, plus 5 for a connect and then 7 more for Internet
            ' or 10 more for telephone. A phone link therefore uses 2+5+10 = 17 steps, and a
            ' disconnect uses 2+1 = 3.
            Dim Progresssteps As Integer = 2
            If Connect Then
                Progresssteps += 5
                Select Case Einstellungen.Verbindungsart
                    Case RTK_Profil.mögliche_Profilarten.Internet
                        Progresssteps += 7
                    Case RTK_Profil.mögliche_Profilarten.Telefon
                        Progresssteps += 10
                End Select
                Funktionen.WarteDialogAnzeigen(ParentForm, Progresssteps, "verbinde NTRIP", "Bitte warten...", False, True)
            ElseIf Disconnect Then
                Progresssteps += 1
                Funktionen.WarteDialogAnzeigen(ParentForm, Progresssteps, "trenne NTRIP", "Bitte warten...", False, False)
            End If

            ' Automatic receiving stays off for the whole command exchange. Only a successful
            ' connect, or an exception during a connect, switches it back on.
            AutoReceive(False)

            ' If the NMEA stop fails, this is treated as no response from the antenna. The antenna
            ' is disconnected and Connect is forced to False, so the final state reads as not
            ' connected.
            If Not Stop_NMEA() Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Keine Rückmeldung von der Antenne erhalten - bitte Verbindung prüfen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3)
                Antenne_trennen(True)
                Connect = False
                GoTo Ende 'wird bei Connect als Ende der Methode benötigt
            End If
            Funktionen.WarteDialogPerformStep(1)

            ' The battery query runs on connect and disconnect alike, before any link command.
            Akkuabfrage(False)
            Funktionen.WarteDialogPerformStep(1)

            Dim Antwort As String = String.Empty

            'Verbindung aufbauen oder trennen
            If Connect Then

                ' Settings are reloaded so that the commands below use the current profile values.
                Einstellungen.Laden()

                Dim NtripMountPoint As String = ""
                Dim MountPointPassword As String = ""
                ' Both strings are passed in to be filled. They are then used in the RTK profile
                ' command of either link type.
                Korrektursignal_String_aus_Einstellungen(NtripMountPoint, MountPointPassword)

                'Start Protokoll schreiben
                Call Log_Verbindung.Verbindung_Internet_Start()
                Call Log_Verbindung.Verbindung_RTK_Start()

                ' The modem name is placed into the modem, dial-up and network commands of both
                ' link types.
                Dim ModemBez As String = Modembezeichnung_ermitteln("Telit GSM(SLG1)")

                Funktionen.WarteDialogPerformStep(1)

                If Not Nur_RTK Then Antwort = Schreibe_mit_Rückgabe("$PLEIS,CUT," & Einstellungen.ElevationsMaske, Timeout)

                Funktionen.WarteDialogPerformStep(1)

                ' Cancellation is checked between command groups. A cancelled dialog jumps to
                ' Ende, which disconnects the antenna and records the link as not connected.
                If WarteDialogAbgebrochen() Then GoTo Ende

                'FRQ 1 = SBAS aktivieren (GBAS vorbereiten, geht z.Zt. ja eh noch nicht)
                'FRQ 2 = GLONASS aktivieren
                'FRQ 4 = nicht verwendete Frequenzen einblenden
                'FRQ 8 = dynamisches Modell ohne Beschleunigung (Fussgänger)

                If Not Nur_RTK Then
                    ' Bit 0 is always set. Bits 2 and 4 are added only when the matching INF query
                    ' returns exactly seven comma fields and the seventh starts with "1". A short
                    ' or garbled reply just leaves that bit clear and does not raise an error.
                    Dim FRQ_Code As Integer = 0
                    FRQ_Code = Funktionen.SetBit(FRQ_Code, 0)
                    Antwort = Schreibe_mit_Rückgabe("$PLEIQ,INF,0,200,0,19", Timeout)
                    Dim Antworten() As String = Antwort.Split(CChar(","))
                    If Antworten.Length = 7 Then
                        If Antworten(6).StartsWith("1") Then FRQ_Code = Funktionen.SetBit(FRQ_Code, 2)
                    End If
                    Antwort = Schreibe_mit_Rückgabe("$PLEIQ,INF,0,200,0,22", Timeout)
                    Antworten = Antwort.Split(CChar(","))
                    If Antworten.Length = 7 Then
                        If Antworten(6).StartsWith("1") Then FRQ_Code = Funktionen.SetBit(FRQ_Code, 4)
                    End If
                    ' The code is sent in one CFG command, so both queries above must finish
                    ' first.
                    Antwort = Schreibe_mit_Rückgabe("$PLEIS,CFG,64," & FRQ_Code, Timeout)
                    System.Threading.Thread.Sleep(200) 'wird benötigt weil die folgenden Befehle sonst Kauderwelsch zurückgeben, nach dem Wechsel von 19 auf 19 + 22
                End If

                'Auto Height Tracking ABSOLUT löschen!!!!!
                '$AHT, db, mask, layer
                'db: 0 - disable AHT, 1 - internal database (holds 5 entries), 2 - external database
                'mask: mask in dB (currently not used)
                'layer: altitude layer in meters
                Funktionen.WarteDialogPerformStep(1)

                If WarteDialogAbgebrochen() Then GoTo Ende

                If Not Nur_RTK Then
                    ' AHT is first switched to the external database and then disabled, in that
                    ' order.
                    Antwort = Schreibe_mit_Rückgabe("$PLEIS,AHT,2,0,0", Timeout)
                    Antwort = Schreibe_mit_Rückgabe("$PLEIS,AHT,0,0,0", Timeout)
                End If

                Funktionen.WarteDialogPerformStep(1)

                If WarteDialogAbgebrochen() Then GoTo Ende

                ' Any other connection type skips the link setup and goes straight to the RTK
                ' start.
                Select Case Einstellungen.Verbindungsart

                    Case RTK_Profil.mögliche_Profilarten.Internet

                        ' Internet setup writes, in this order: RTK init, modem dialer, no-APN
                        ' network profile, APN profile, RTK with mount point, dial-up address and
                        ' port, and NTRIP credentials. Each command is followed by a progress step
                        ' and a cancel check.
                        If Not Nur_RTK Then Antwort = Schreibe_mit_Rückgabe("$PLEIS,RTK,2,0,3", Timeout)

                        Funktionen.WarteDialogPerformStep(1)

                        If WarteDialogAbgebrochen() Then GoTo Ende

                        If Not Nur_RTK Then Antwort = Schreibe_mit_Rückgabe("$PLEIS,DPM,102," & ModemBez & ",3", Timeout) 'Modem Dialer Profile
                        Funktionen.WarteDialogPerformStep(1)

                        If WarteDialogAbgebrochen() Then GoTo Ende

                        If Not Nur_RTK Then Antwort = Schreibe_mit_Rückgabe("$PLEIS,NET,101," & ModemBez & ",1,0," & Einstellungen.PIN & ",," & Einstellungen.APN & ",0,0", Timeout) 'No APN Profile
                        Funktionen.WarteDialogPerformStep(1)

                        If WarteDialogAbgebrochen() Then GoTo Ende

                        If Not Nur_RTK Then Antwort = Schreibe_mit_Rückgabe("$PLEIS,NET,100,3,1,0," & Einstellungen.APN_Benutzername & "," & Einstellungen.APN_Kennwort, Timeout) 'APN Profile

                        Funktionen.WarteDialogPerformStep(1)

                        If WarteDialogAbgebrochen() Then GoTo Ende

                        ' The reference network type comes from RefNetworkTyp(). The telephone
                        ' variant sends a fixed 1 in the same position instead.
                        If Not Nur_RTK Then Antwort = Schreibe_mit_Rückgabe("$PLEIS,RTK,1,1,100," & NtripMountPoint & ",65535,,0,6," & MountPointPassword & ",1,1," & RefNetworkTyp() & ",0,0", Timeout)
                        Funktionen.WarteDialogPerformStep(1)

                        If WarteDialogAbgebrochen() Then GoTo Ende

                        If Not Nur_RTK Then Antwort = Schreibe_mit_Rückgabe("$PLEIS,PRT,100,2,0," & Einstellungen.NtripIpAdresse & "," & Einstellungen.NtripPort & ",0", Timeout) 'Dial-up Profile
                        Funktionen.WarteDialogPerformStep(1)

                        If WarteDialogAbgebrochen() Then GoTo Ende

                        ' This profile uses Einstellungen.NtripMountPoint directly, not the mount
                        ' point filled by Korrektursignal_String_aus_Einstellungen.
                        If Not Nur_RTK Then Antwort = Schreibe_mit_Rückgabe("$PLEIS,NET,102,100,2,0," & Einstellungen.NtripMountPoint & "," & Einstellungen.NtripPasswort & "," & Einstellungen.NtripBenutzername, Timeout) 'Ntrip Profile
                        Funktionen.WarteDialogPerformStep(1)

                        If WarteDialogAbgebrochen() Then GoTo Ende

                    Case RTK_Profil.mögliche_Profilarten.Telefon

                        ' Each telephone command is followed by a 150 ms pause. After each step,
                        ' the last reply and anything the receiver sent in the meantime are
                        ' appended to Telefonprotokoll, which is later searched for the modem's
                        ' ready text.
                        Dim verzögerung As Integer = 150
                        Dim Telefonprotokoll As String = String.Empty
                        If Not _Verbindungstest_läuft Then Telefonprotokoll &= Antwort & Schreibe_mit_Rückgabe("$PLEIQ,MSG,0,201,0", Timeout)
                        Telefonprotokoll &= Antwort & Lese()

                        If Not Nur_RTK Then
                            Antwort = Schreibe_mit_Rückgabe("$PLEIS,DCT,3," & ModemBez & ",20,,1,0,3,1,0", Timeout) 'Dial-up Profile
                            System.Threading.Thread.Sleep(verzögerung)
                        End If

                        Funktionen.WarteDialogPerformStep(1)
                        If WarteDialogAbgebrochen() Then GoTo Ende
                        Telefonprotokoll &= Antwort & Lese()

                        If Not Nur_RTK Then
                            Antwort = Schreibe_mit_Rückgabe("$PLEIS,RTK,2,0,100", Timeout) 'RTK Reset
                            System.Threading.Thread.Sleep(verzögerung)
                        End If

                        Funktionen.WarteDialogPerformStep(1)
                        If WarteDialogAbgebrochen() Then GoTo Ende
                        Telefonprotokoll &= Antwort & Lese()

                        If Not Nur_RTK Then
                            Antwort = Schreibe_mit_Rückgabe("$PLEIS,RTK,2,0,3", Timeout) 'RTK Init
                            System.Threading.Thread.Sleep(verzögerung)
                        End If

                        Funktionen.WarteDialogPerformStep(1)
                        If WarteDialogAbgebrochen() Then GoTo Ende
                        Telefonprotokoll &= Antwort & Lese()

                        If Not Nur_RTK Then
                            Antwort = Schreibe_mit_Rückgabe("$PLEIS,NET,100,3,0,0", Timeout) 'APN Profile erase
                            System.Threading.Thread.Sleep(verzögerung)
                        End If

                        Funktionen.WarteDialogPerformStep(1)
                        If WarteDialogAbgebrochen() Then GoTo Ende
                        Telefonprotokoll &= Antwort & Lese()

                        If Not Nur_RTK Then
                            Antwort = Schreibe_mit_Rückgabe("$PLEIS,CTL,1024," & ModemBez & ",0", Timeout) 'Switch Off Modem
                            System.Threading.Thread.Sleep(verzögerung)
                        End If

                        Funktionen.WarteDialogPerformStep(1)
                        If WarteDialogAbgebrochen() Then GoTo Ende
                        Telefonprotokoll &= Antwort & Lese()

                        If Not Nur_RTK Then
                            Antwort = Schreibe_mit_Rückgabe("$PLEIS,DPM,102," & ModemBez & ",3", Timeout) 'Switch On Modem
                            System.Threading.Thread.Sleep(verzögerung)
                        End If

                        Funktionen.WarteDialogPerformStep(1)
                        If WarteDialogAbgebrochen() Then GoTo Ende
                        Telefonprotokoll &= Antwort & Lese()

                        If Not Nur_RTK Then
                            Antwort = Schreibe_mit_Rückgabe("$PLEIS,DCF,1," & ModemBez & ",20,10,0,8,1,2,23," & Einstellungen.PIN & ",", Timeout) 'Modem Init
                            System.Threading.Thread.Sleep(verzögerung)
                        End If

                        Funktionen.WarteDialogPerformStep(1)
                        If WarteDialogAbgebrochen() Then GoTo Ende
                        Telefonprotokoll &= Antwort & Lese()

                        'Ntrip Profile
                        If Not Nur_RTK Then
                            Antwort = Schreibe_mit_Rückgabe("$PLEIS,DCT,3," & ModemBez & ",20," & Einstellungen.NtripBenutzername & ",1,0,3,1,0", Timeout) 'Dial-up Profile
                            System.Threading.Thread.Sleep(verzögerung)
                        End If

                        Funktionen.WarteDialogPerformStep(1)
                        If WarteDialogAbgebrochen() Then GoTo Ende
                        Telefonprotokoll &= Antwort & Lese()

                        'RTK GSM
                        If Not Nur_RTK Then
                            Antwort = Schreibe_mit_Rückgabe("$PLEIS,RTK,1,1,3," & NtripMountPoint & ",65535,,0,6," & MountPointPassword & ",1,1,1,0,0", Timeout)
                            System.Threading.Thread.Sleep(verzögerung)
                        End If

                        Funktionen.WarteDialogPerformStep(1)
                        If WarteDialogAbgebrochen() Then GoTo Ende

                        If Not Nur_RTK Then
                            Dim Stopuhr As New System.Diagnostics.Stopwatch
                            Stopuhr.Start()

                            ' Waits up to 60 s and polls every 500 ms until the collected text
                            ' contains "device initialized", in any letter case. DoEvents keeps
                            ' the dialog responsive, so cancelling still works. A timeout is not
                            ' treated as an error, and the RTK start is sent anyway.
                            While Stopuhr.ElapsedMilliseconds < 60000
                                Telefonprotokoll &= Lese()

                                If Telefonprotokoll.ToLower.Contains("device initialized") Then
                                    Exit While
                                End If

                                System.Threading.Thread.Sleep(500)
                                Application.DoEvents()
                                If WarteDialogAbgebrochen() Then GoTo Ende
                            End While

                            Stopuhr.Stop()
                        End If
                        Funktionen.WarteDialogPerformStep(1)

                End Select

                'Start RTK
                Antwort = Schreibe_mit_Rückgabe("$PLEIS,CTL,128,1", Timeout) 'Start RTK
                ' The RTK start is sent even when Nur_RTK is set; it is the only link command in
                ' that mode.
                Funktionen.WarteDialogPerformStep(1)
                If WarteDialogAbgebrochen() Then GoTo Ende

                ' During a connection test, the receiver runs for 5 s after the RTK start before
                ' its display messages are switched off.
                If _Verbindungstest_läuft Then
                    System.Threading.Thread.Sleep(5000)
                    Antwort = Schreibe_mit_Rückgabe("$PLEIQ,MSG,0,0", Timeout) 'Displayrückmeldungen ausschalten
                End If

                'Ende Protokoll schreiben
                Call Log_Verbindung.Verbindung_RTK_Ende()
                Call Log_Verbindung.Verbindung_Internet_Ende()

                ' NMEA output and then automatic receiving are restarted only on this successful
                ' connect path.
                Start_NMEA()
                Funktionen.WarteDialogPerformStep(1)
                AutoReceive(True)

            ElseIf Disconnect Then

                'Start Protokoll schreiben
                Call Log_Verbindung.Verbindung_RTK_trennen_Start()
                Call Log_Verbindung.Verbindung_Internet_trennen_Start()

                ' A disconnect sends only the RTK stop. Modem and network profiles stay as they
                ' were written, and NMEA output is not restarted here.
                Antwort = Schreibe_mit_Rückgabe("$PLEIS,CTL,128,0", Timeout) 'Stop RTK

                If Not WarteDialogAbgebrochen() Then Funktionen.WarteDialogPerformStep(1)

                'Ende Protokoll schreiben
                Call Log_Verbindung.Verbindung_RTK_trennen_Ende()
                Call Log_Verbindung.Verbindung_Internet_trennen_Ende()

            End If

            If Not WarteDialogAbgebrochen() Then Funktionen.WarteDialogPerformStep(1)

        Catch ex As Exception
            ' On a failure during connect, automatic receiving is restored and the link is
            ' recorded as not connected. A failure during disconnect keeps the Connect value that
            ' was passed in.
            If Connect Then
                Connect = False
                AutoReceive(True)
            End If
            Funktionen.Fehlerdialog(ex, "Fehler bei Antennenverbindung!")
        End Try


Ende:
        ' Cancellation is checked again here because most jumps to Ende come from cancel checks.
        ' In that case the antenna is disconnected and Connect is cleared before the message is
        ' shown.
        If WarteDialogAbgebrochen() Then
            Connect = False
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Verbindungsaufbau durch Benutzer abgebrochen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
            Antenne_trennen(False)
        End If
        WarteDialogSchließen()
        Funktionen.Cursor_Default()

        ' Connect ends as True only when the connect path ran with no failed NMEA stop, exception
        ' or cancellation. In every other case it is False.
        _Echtzeitkorrekturen_verbunden = Connect 'Proporty wird hier manuell gesetzt und nicht über Status ermittelt, weil die Verbinung dialog-gesteuert erfolgt

    End Sub

    ''' <summary>
    ''' Builds the mount point list by writing the same Internet profiles that a connect uses, but
    ''' with the separate address and port settings meant for the mount point list. It then queries
    ''' the receiver. The antenna is disconnected at the end whether or not it was connected before.
    ''' </summary>
    Public Overrides Function Mountpointliste_ermitteln() As List(Of String)
        Mountpointliste_ermitteln = New List(Of String)

        Einstellungen.Laden()

        ' The 11 steps match the eleven WarteDialogPerformStep calls below.
        WarteDialogAnzeigen(ParentForm, 11, Mountpointliste_ermitteln_Text_frmProgress, "Bitte warten...", False, False)

        'Antenne verbinden
        If Antenne_verbunden Then
            'wenn die Antenne bereits verbunden ist, kann es sein dass eine aktive RTK-Sesson die Kommunikation stört,
            'deshalb: Korrektursignal trennen
            Echtzeitkorrekturen_trennen()
            ' Five pauses of 500 ms give about 2.5 s of idle time, and DoEvents keeps the dialog
            ' responsive during that time.
            For i As Integer = 1 To 5 'Leerlaufen der aktuellen Sendungen abwarten
                System.Threading.Thread.Sleep(500)
                Application.DoEvents()
            Next
        Else
            Antenne_verbinden(True)
        End If

        WarteDialogPerformStep(1)

        ' Automatic receiving is switched off after the antenna is connected and before the
        ' profile commands. This method does not switch it back on itself.
        AutoReceive(False)
        WarteDialogPerformStep(1)

        'Profile einlesen
        Dim Modembez As String = Modembezeichnung_ermitteln("Telit GSM(SLG1)")

        ' This 300 ms pause follows each profile command and is twice the 150 ms pause used in the
        ' telephone connect sequence.
        Dim Wartezeit As Integer = 300 'Wartezeit zwischen Befehlen

        Dim Antwort As String = Schreibe_mit_Rückgabe("$PLEIS,RTK,2,0,3", Timeout)
        System.Threading.Thread.Sleep(Wartezeit)
        WarteDialogPerformStep(1)
        Antwort = Schreibe_mit_Rückgabe("$PLEIS,DPM,102," & Modembez & ",3", Timeout)
        System.Threading.Thread.Sleep(Wartezeit)
        WarteDialogPerformStep(1)
        Antwort = Schreibe_mit_Rückgabe("$PLEIS,NET,101," & Modembez & ",1,0," & Einstellungen.PIN & ",," & Einstellungen.APN & ",0,0", Timeout)
        System.Threading.Thread.Sleep(Wartezeit)
        WarteDialogPerformStep(1)
        Antwort = Schreibe_mit_Rückgabe("$PLEIS,NET,100,3,1,0," & Einstellungen.APN_Benutzername & "," & Einstellungen.APN_Kennwort, Timeout)
        System.Threading.Thread.Sleep(Wartezeit)
        WarteDialogPerformStep(1)
        Antwort = Schreibe_mit_Rückgabe("$PLEIS,PRT,100,2,0," & Einstellungen.Mountpointliste_ermitteln_NtripIpAdresse & "," & Einstellungen.Mountpointliste_ermitteln_NtripPort & ",0", Timeout)
        System.Threading.Thread.Sleep(Wartezeit)
        WarteDialogPerformStep(1)

        'NMEA stoppen
        Stop_NMEA()
        WarteDialogPerformStep(1)

        Dim NTRIP_Liste As String = Schreibe_mit_Rückgabe("$PLEIQ,NET,0,200,103", Timeout)
        WarteDialogPerformStep(1)

        ' Everything from the first "*" onwards is dropped; in NMEA-style replies this is where
        ' the checksum starts. This keeps the checksum from sticking to the last mount point name.
        If NTRIP_Liste.Contains("*") Then
            Dim Pos As Integer = NTRIP_Liste.IndexOf("*")
            NTRIP_Liste = NTRIP_Liste.Substring(0, Pos)
        End If

        Dim Antworten() As String = NTRIP_Liste.Split(CChar(","))

        ' Fields 0 to 3 are skipped, and each later field becomes one entry. For example,
        ' "A,B,C,D,MP1,MP2" yields MP1 and MP2, and a reply with four or fewer fields gives an
        ' empty list.
        If Antworten.Length > 4 Then
            For i As Integer = 4 To Antworten.Length - 1
                Mountpointliste_ermitteln.Add(Antworten(i))
            Next
        End If
        WarteDialogPerformStep(1)

        Antenne_trennen(False)
        WarteDialogPerformStep(1)

        WarteDialogSchließen()

    End Function

End Class
