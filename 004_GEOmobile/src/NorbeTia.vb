Imports System.Environment
Imports System.Data.SQLite
Imports System.Globalization
Imports GEO_mobile.Funktionen
Imports NorbeTia.Platforminfo.Platforminfo

Module NorbeTia

#Region "Main"

    ''' <summary>
    ''' Every check that can end startup comes before the registry changes and helper programs. An
    ''' early exit therefore leaves nothing to undo or kill.
    ''' </summary>
    Public Sub Main(ByVal args() As String)
        ' Funktionen testen
        Test_neue_Funktionen()

        ' Gerätespezifische Einstellungen und Variablen bzw. Konstanten initialisieren
        Gerätespezifische_Tastatur_und_Einstellungen_initialisieren()

        ' Skalierungsfaktoren für Bildschirm ermitteln und evtl. Formskalierung initialisieren
        If Skalierung_initialisieren() = False Then
            Exit Sub
        End If

        'Resco Messagebox initialisieren
        Initialisiere_Resco_Messagebox()

        'GEORGTOGO Programmpfad initialisieren
        GEORGTOGO_Programmpfad_initialisieren()

        ' Prüfung auf gültige Lizenz
        If Prüfe_Lizenz() = False Then
            ' The cursor is reset before leaving, since no window follows.
            Cursor_Default()
            Exit Sub
        End If
        'ab hier muss eine gültige Lizenz vorliegen

        ' Start Programm
        Dim startgefunden As Boolean = False
        If args.Length > 0 Then
            ' Arguments are read in order, so with several ".db" arguments the last one sets the
            ' start project.
            For i As Integer = 0 To args.Length - 1
                Select Case args(i).ToLower()
                    Case "start"
                        Vollbildmodus_initialisieren = False
                        startgefunden = True
                        Call Vollbildmodus_initialisiere_Status(True)
                    Case Else
                        If args(i).Contains(".db") Then
                            Dim Startprojektname As String = args(i)

                            ' A bare ".db" (length 3) is skipped. "x.db" (length 4) passes and
                            ' gives "x".
                            If Startprojektname.Length > 3 Then
                                ' Cuts at the first ".db", so "Projekt.db" becomes "Projekt" and
                                ' "a.db.db" becomes "a". The match is case-sensitive, so ".DB" is
                                ' not taken, and any directory part stays in the name.
                                Startprojektname = Startprojektname.Substring(0, Startprojektname.IndexOf(".db")).Trim
                                Globale_Objekte.Startprojektname = Startprojektname
                            End If
                        End If
                End Select
            Next
        End If
        ' Without a "start" argument, startup stops unless a debugger is attached.
        If startgefunden = False Then
            If System.Diagnostics.Debugger.IsAttached = False Then
                ' no start requested and running in real operation
                Call Messagebox_mit_Standardbuttons_anzeigen("Bitte starten Sie NorbeTia über die 'Start.exe'.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
                Exit Sub
            End If
        End If

        ' Startup requires a comma as the decimal separator in the current culture. Any other
        ' region is refused.
        If NumberFormatInfo.CurrentInfo.NumberDecimalSeparator <> "," Then
            Call Messagebox_mit_Standardbuttons_anzeigen("Regionaleinstellung nicht unterstützt!" & Environment.NewLine & Environment.NewLine & "Bitte prüfen Sie unter Systemsteuerung -> Ländereinstellungen, welche Region eingestellt ist (empfohlen: 'Deutsch')." & Environment.NewLine & Environment.NewLine & "Insbesondere ist als Dezimaltrennzeichen ein Komma festzulegen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
            Exit Sub
        End If

        Try
            ' Zuerst die SQLite.dll vorab initialisieren, ansonsten kommt es zur Meldung "Unhandled Exception: System.BadImageFormat Exception: Das Programm lädt keine gültige Image-Komponente. (Ausnahme von HRESULT: 0x8007000B)" beim Anzeigen eines Formulars, dass SQLite verwendet und zwar unabhängig von der konkreten ausgeführten Abfrage!
            Dim sqlitedummyName As String = System.IO.Path.Combine(ProgrammPfad, "sql.tmp")
            ' Delete errors below are ignored, so the file may be left behind. It is then reused
            ' on the next start instead of being created again.
            If System.IO.File.Exists(sqlitedummyName) = False Then
                System.Data.SQLite.SQLiteConnection.CreateFile(sqlitedummyName)
            End If
            ' Opening and closing once is enough to load the engine before the first form uses it.
            Using verbindung As New Data.SQLite.SQLiteConnection("Data Source=" & sqlitedummyName & ";Version=3;")
                verbindung.Open()
                verbindung.Close()
            End Using
            Try
                IO.File.Delete(sqlitedummyName)
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' A failed pre-initialisation is only logged. Startup continues either way.
            Fehler_Log_Datei_schreiben(ex, "Hinweis: SQLite Vorab-Initialisierung fehlgeschlagen", False)
        End Try

        'Hardware-Keys in der Registrierung ggf. umbiegen
        If Gerätetyp = mögliche_Gerätetypen.Juniper_MESA Then
            Juniper_MESA.Hardwarekeys_in_Registrierung_anpassen()
        End If

        ' Prozessliste für die im Hintergrund zu startenden Programme
        Dim Hintergrundprozesse As New List(Of Process)

        ' Controller DISTO von ALRINOR initialisieren
        If Gerätetyp = mögliche_Gerätetypen.Trimble_Nomad_2 AndAlso GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Controller_Disto) = "1" Then
            Dim CS20_Disto As New Process
            CS20_Disto.StartInfo.FileName = System.IO.Path.Combine(ProgrammPfad, "CS20Disto.exe")
            If IO.File.Exists(CS20_Disto.StartInfo.FileName) Then
                CS20_Disto.Start()
                ' Only processes that were actually started are listed, so only those are killed
                ' on exit.
                Hintergrundprozesse.Add(CS20_Disto)
            End If
        End If


        ' Event-Handler für die Klasse 'Funktionen' zuweisen -> dadurch kann eine Fehlerdialog per Logdateieinstellung automatisch auf Debug-Show umgeschaltet werden
        AddHandler Global.NorbeTia.Basis.Funktionen.EventFehlerdialog, AddressOf GEO_mobile.Funktionen.Fehlerdialog
        AddHandler Global.NorbeTia.Basis.Funktionen.EventFehlerlogDateiSchreiben, AddressOf GEO_mobile.Funktionen.Fehler_Log_Datei_schreiben
        AddHandler Global.NorbeTia.Basis.Funktionen.EventHinweis_mit_Timeout_schließen, AddressOf GEO_mobile.Funktionen.Hinweis_mit_Timeout_schließen
        AddHandler Global.NorbeTia.Basis.Funktionen.EventHinweisMitTimeoutAnzeigen, AddressOf GEO_mobile.Funktionen.Hinweis_mit_Timeout_anzeigen
        AddHandler Global.NorbeTia.Basis.Funktionen.EventStatusMeldung, AddressOf GEO_mobile.Funktionen.StatusMeldung
        AddHandler Global.NorbeTia.Basis.Funktionen.EventMessagebox, AddressOf GEO_mobile.Funktionen.Messagebox_mit_Standardbuttons_anzeigen_mit_ByRef_Rückgabe
        AddHandler Global.NorbeTia.Basis.Funktionen.EventMessagebox_mit_Auswahlliste_anzeigen, AddressOf GEO_mobile.Funktionen.Messagebox_mit_Auswahlliste_anzeigen_mit_ByRef_Rückgabe

        AddHandler Global.NorbeTia.Basis.Funktionen.EventWarteDialogAnzeigen, AddressOf GEO_mobile.Funktionen.WarteDialogAnzeigen
        AddHandler Global.NorbeTia.Basis.Funktionen.EventWarteDialogPerformStep, AddressOf GEO_mobile.Funktionen.WarteDialogPerformStep
        AddHandler Global.NorbeTia.Basis.Funktionen.EventWarteDialogPerformStepMitInfoText, AddressOf GEO_mobile.Funktionen.WarteDialogPerformStepMitInfoText
        AddHandler Global.NorbeTia.Basis.Funktionen.EventWarteDialogAbgebrochenPrüfen, AddressOf GEO_mobile.Funktionen.WarteDialogAbgebrochenPrüfen
        AddHandler Global.NorbeTia.Basis.Funktionen.EventWarteDialogSchließen, AddressOf GEO_mobile.Funktionen.WarteDialogSchließen

        AddHandler Global.NorbeTia.Basis.Funktionen.EventBluetooth_Geräte_Auswahldialog, AddressOf GEO_mobile.Funktionen.GPS.Bluetooth_Geräte_Auswahldialog_GPS
        AddHandler Global.NorbeTia.Basis.Funktionen.EventInit_Verbindungstest_GPS, AddressOf GEO_mobile.Funktionen.GPS.Init_Verbindungstest_GPS
        AddHandler Global.NorbeTia.Basis.Funktionen.EventLog_Verbindungstest_GPS, AddressOf GEO_mobile.Funktionen.GPS.Log_Verbindungstest_GPS
        AddHandler Global.NorbeTia.Basis.Funktionen.EventLog_Verbindungstest_anzeigen_GPS, AddressOf GEO_mobile.Funktionen.GPS.Log_Verbindungstest_anzeigen_GPS

        AddHandler Global.NorbeTia.Basis.Funktionen.EventCursor_Default, AddressOf GEO_mobile.Funktionen.Cursor_Default
        AddHandler Global.NorbeTia.Basis.Funktionen.EventCursor_Waitcursor, AddressOf GEO_mobile.Funktionen.Cursor_Waitcursor
        AddHandler Global.NorbeTia.Basis.Funktionen.EventGetVersionsnummer, AddressOf GEO_mobile.Funktionen.GetVersionsnummer
        AddHandler Global.NorbeTia.Basis.Funktionen.EventistIXRITRALizenz, AddressOf GEO_mobile.Funktionen.ist_IXRITRA_Lizenz_mit_ByRef_Rückgabe


        ' Start Hauptprogrammfenster
        Try
            ' ShowDialog blocks until the main window closes. An error is shown, and then the
            ' cleanup below still runs.
            myfrmMain = New frmMain
            myfrmMain.ShowDialog()
        Catch ex As Exception
            Call Fehlerdialog(ex, "Unbehandelter Fehler aufgetreten. NorbeTia wird beendet.")
        End Try
        Try
            ' Vollbildmodus deaktivieren
            If IsNothing(myfrmMain) = False Then
                ' Full-screen mode is turned off before the form is disposed.
                Vollbildmodus_deaktivieren()
                myfrmMain.Dispose()
            End If
        Catch ex As Exception

        End Try

        ' Prozesse beenden
        For Each myProcess As Process In Hintergrundprozesse
            Try
                ' Errors are ignored, for example when the helper program has already exited.
                myProcess.Kill()
            Catch ex As Exception

            End Try
        Next

        ' Anpassungen in der Registrierung für die Downloadfeld-Programme rückgängig machen
        If Gerätetyp = mögliche_Gerätetypen.Juniper_MESA Then
            Juniper_MESA.Hardwarekeys_in_Registrierung_zurücksetzen()
        End If

    End Sub

#End Region

#Region "Initialisierungen"

    ''' <summary>
    ''' Only the listed device types change the key assignments. All other devices keep the
    ''' defaults.
    ''' </summary>
    Private Sub Gerätespezifische_Tastatur_und_Einstellungen_initialisieren()
        'Tastatur je nach Gerätetyp bzw. Barcodescanner initialisieren
        Select Case Gerätetyp
            Case mögliche_Gerätetypen.Juniper_Archer
                ' Prüfung auf DT-179
                If RegRead_LocalMachine("System\State\Keyboard", "CustomInputMode", "0") <> "0" Then
                    ' dt-179
                    Tastaturbelegung.Taste_F4 = Keys.F3
                    Tastaturbelegung.Taste_F8 = Keys.F2
                    Tastaturbelegung.Taste_F9 = Keys.F4
                    Tastaturbelegung.Taste_F10 = Keys.F5
                    Tastaturbelegung.Taste_F2 = Keys.F7
                    Tastaturbelegung.Taste_F3 = Keys.F9
                End If
            Case mögliche_Gerätetypen.JuniperSP20_am_iPAQ214_Android
                ' Das Mapping der F-Tasten muss wie folgt geändert werden:
                ' F1 = F5, F4 = F14, F6 = F13
                Tastaturbelegung.Taste_F1 = Keys.F5
                Tastaturbelegung.Taste_F4 = Keys.F14
                Tastaturbelegung.Taste_F6 = Keys.F13
            Case mögliche_Gerätetypen.Juniper_SP25_am_iPAQ_214_Android
                Tastaturbelegung.Taste_F4 = Keys.F14
            Case mögliche_Gerätetypen.Juniper_SP25_am_Samsung_A201_XP
                ' Das Mapping der F-Tasten muss wie folgt geändert werden:
                ' F1 = F5, F4 = F14, F6 = F13
                Tastaturbelegung.Taste_F1 = Keys.F5
                Tastaturbelegung.Taste_F4 = Keys.F14
                Tastaturbelegung.Taste_F6 = Keys.F13
            Case mögliche_Gerätetypen.JuniperSP25_am_iPAQ214_Android
                ' Das Mapping der F-Tasten muss wie folgt geändert werden:
                ' F4 = F2, F6 = F13
                Tastaturbelegung.Taste_F4 = Keys.F2
                Tastaturbelegung.Taste_F6 = Keys.F13
            Case mögliche_Gerätetypen.Trimble_Nomad_2
                ' Das Mapping der F-Tasten muss wie folgt geändert werden:
                ' F8 = F9, F9 = F10
                Tastaturbelegung.Taste_F8 = Keys.F9
                Tastaturbelegung.Taste_F9 = Keys.F10
            Case mögliche_Gerätetypen.Trimble_Zeug_10
                Tastaturbelegung.Taste_F8 = Keys.F2
                Tastaturbelegung.Taste_F9 = Keys.F5
                Tastaturbelegung.Taste_F2 = Keys.F8
                Tastaturbelegung.Taste_F3 = Keys.F9
            Case mögliche_Gerätetypen.Juniper_MESA_am_Samsung_S5836_Folio100_Android
                Tastaturbelegung.Taste_F4 = Keys.F16
                Tastaturbelegung.Taste_F8 = CType(195, Keys)
                Tastaturbelegung.Taste_F9 = CType(196, Keys)
                Tastaturbelegung.Taste_F1 = CType(193, Keys)
                Tastaturbelegung.Taste_F6 = CType(194, Keys)
            Case mögliche_Gerätetypen.Symbol_MC35, mögliche_Gerätetypen.Symbol_MC55
                ' Bluetooth Token-Problem bei Windows Mobile beheben (offline-Laden des Bluetooth-Treiber verhindern)
                Try
                    ' "-1" is the default when the value is missing. A non-numeric value makes
                    ' CInt throw, which is caught, and the registry is left unchanged.
                    Dim LiveSuspend As Integer = CInt(Funktionen.RegRead_LocalMachine("Software\AWC\Bluetooth", "LiveSuspend", "-1"))
                    Select Case LiveSuspend
                        Case 1
                            ' Live suspend aktiv - ok
                        Case -1
                            ' Live Suspend Flag fehlt - nichts ändern
                        Case Else ' 0
                            ' neu aktivieren
                            Funktionen.RegWrite_LocalMachine("Software\AWC\Bluetooth", "LiveSuspend", 1)
                    End Select
                Catch ex As Exception
                End Try
                Tastaturbelegung.Taste_F2 = Keys.F13
            Case mögliche_Gerätetypen.South_X6
                ' Powers the GPS on when the reported state is False.
                If Softlock.South_X6.GPSPowerState() = False Then
                    ' GPS ausgeschaltet bzw. Status undefiniert -> aktivieren
                    Softlock.South_X6.GPSPowerOn()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Factors are measured against a 240x320 portrait or 320x240 landscape base. For example, a
    ''' 480x640 portrait screen gives 2.0 for X and 2.0 for Y.
    ''' </summary>
    Private Function Skalierung_initialisieren() As Boolean
        ' Auflösung und Querformat prüfen, ob speziell bei Windows Mobile zu skalieren ist (Version prüfen und gegebenenfall Registrykey ändern)
        Skalierung_prüfe_auf_Windows_Mobile_65()
        ' Skalierung prüfen und initialisieren
        If ist_Hochformat_Bildschirm() = True Then
            ' Hochformat
            Skalierungsfaktor_X = Bildschirm_width() / 240
            Skalierungsfaktor_Y = Bildschirm_height() / 320
        Else
            'Querformat
            Skalierungsfaktor_X = Bildschirm_width() / 320
            Skalierungsfaktor_Y = Bildschirm_height() / 240
        End If
        Return True
    End Function

    Private Sub GEORGTOGO_Programmpfad_initialisieren()
    End Sub

#End Region
    Private Sub Test_neue_Funktionen()
    End Sub

End Module
