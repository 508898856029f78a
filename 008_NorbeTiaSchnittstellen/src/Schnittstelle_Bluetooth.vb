Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms
Imports System.Windows.Forms.Control
Imports System.Net.Sockets
Imports InTheHand
Imports InTheHand.Net
Imports InTheHand.Net.Sockets
Imports NorbeTia.Basis


''' <summary>
''' Stellt Funktionen für die Kommunikation über Bluetooth bereit.
''' </summary>
Public NotInheritable Class Schnittstelle_Bluetooth

#Region "Klassendeklarationen"
    Private Declare Sub CopyMemory Lib "kernel32.dll" Alias "RtlCopyMemory" (ByVal pDest As IntPtr, ByVal pSrce As Object, ByVal ByteLen As Integer)
#End Region

#Region "Member"
    Private _BluetoothAddress As BluetoothAddress
    Private _BluetoothClient As BluetoothClient
    Private _Timeout_aufgetreten As Boolean = False
    Private _Schnittstelle_Geöffnet As Boolean = False
    Private _Flushbuffer_TimeOut As Integer = 100
    Private _Thread_Daten As String = ""
    Private _Thread_Daten_Byte As Byte()
    Private _Thread_erfolgreich_beendet As Boolean = False
    Private _Thread_Timeout As Integer = -1
    Private _Thread_Endzeichen As Integer = -1
    Private _Thread_Daten_nur_Byte As Boolean = False
    Private _Bluetooth_Status_vor_Öffnen As Bluetooth.RadioMode = Bluetooth.RadioMode.Discoverable
    Private _Bluetooth_Status_geprüft As Boolean = False
    Private _Meldung_keine_unterstützte_Schnittstelle As Boolean = True
#End Region      

#Region "Funktionen zum Verbindungsaufbau"
    ''' <summary>
    ''' Die Bluetooth-Adresse der Bluetooth-Schnittstelle, mit welcher derzeit eine Verbindung besteht (Nothing, wenn keine Verbindung existiert.)
    ''' </summary>
    Public ReadOnly Property BluetoothAddress() As BluetoothAddress
        Get
            Return _BluetoothAddress
        End Get
    End Property

    ''' <summary>
    ''' Die für die Verbindung genutzte Bluetooth-Schnittstelle (Nothing, wenn nicht geöffnet)
    ''' </summary>
    Public ReadOnly Property BluetoothClient() As BluetoothClient
        Get
            Return _BluetoothClient
        End Get
    End Property

    ''' <summary>
    ''' Gibt an, ob beim ersten Verbindungsaufbau ein Timeout aufgetreten ist
    ''' oder nicht
    ''' </summary>
    Public ReadOnly Property Timeout_aufgetreten() As Boolean
        Get
            Return _Timeout_aufgetreten
        End Get
    End Property

    ''' <summary>
    ''' Gibt an, ob eine Verbindung zum Bluetooth-Gerät besteht
    ''' </summary>
    Public ReadOnly Property Schnittstelle_Geöffnet() As Boolean
        Get
            Return _Schnittstelle_Geöffnet
        End Get
    End Property

    ''' <summary>
    ''' Baut eine Verbindung zum Bluetooth-Gerät auf
    ''' </summary>
    ''' <param name="BluetoothAddress">Die Adresse des zu kontaktierenden Bluetooth-Geräts</param>
    ''' <param name="DeviceName">Optional: Benutzerfreundliche Bezeichnung des Bluetooth-Gerätes (wird zwecks besserer Fehlermeldungen optional angegeben)</param>
    ''' <param name="PIN">Optional: Die (erforderliche) PIN zur Authentifizierung am Gerät.</param>
    ''' <param name="Timeout">Optional: Ab dieser Zeit in Millisekunden wird der Verbindungsaufbau abgebrochen (Standardwert: 10000ms)</param>
    ''' <returns>True, wenn der Verbindungsaufbau erfolgreich war, False bei einem Timeout, Fehler oder Abbruch</returns>
    Public Function Öffnen(ByVal BluetoothAddress As BluetoothAddress, Optional ByVal DeviceName As String = "", Optional ByVal PIN As String = "", Optional ByVal Timeout As Integer = 10000) As Boolean

        _Timeout_aufgetreten = False
        ' Cleared so that ist_verbunden does not compare against an earlier device while
        ' connecting. It is set again only after a successful connect.
        _BluetoothAddress = Nothing

        Try
            ' Any earlier link is closed first, and errors are ignored. Schließen also puts the
            ' radio back in its earlier mode before Bluetooth_Aktivieren reads that mode again.
            If ist_verbunden() Then
                [Schließen]()
            End If
        Catch ex As Exception
        End Try

        If Not Bluetooth_Aktivieren() Then
            Return False
        End If

        Try
            _BluetoothClient = New Sockets.BluetoothClient()
        Catch ex As Exception
            If TypeOf ex Is Threading.ThreadAbortException Then
            Else
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Initialisieren der Schnittstelle (Bluetooth)!" & _
                                                                   Environment.NewLine & Environment.NewLine & _
                                                                   "Meldung: " & ex.Message & Environment.NewLine & Environment.NewLine & _
                                                                   If(DeviceName = "", "", "Gerät: " & DeviceName), _
                                                                   MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)
            End If
            Return False
        End Try

        Dim btoothEP As New BluetoothEndPoint(BluetoothAddress, Bluetooth.BluetoothService.SerialPort)

        Try
            If PIN <> "" Then

                'Bluetooth-Authentifizierung bei Angabe einer PIN
                _BluetoothClient.SetPin(btoothEP.Address, PIN)
            Else
                Select Case Platforminfo.Platforminfo.Gerätetyp
                    Case Platforminfo.Platforminfo.mögliche_Gerätetypen.IpaqWM2003_Mobile, Platforminfo.Platforminfo.mögliche_Gerätetypen.PocketPcWM2003_Mobile

                        'Bluetooth - Authentifizierung bei einem Ipaq oder Pocket-PC (zumindest ohne PIN)
                        ' (eventuell sind diese Geräte immer PIN-authentifiziert - insbesondere für den "Outdoor-Einsatz". Es kann aber nicht pauschal davon ausgegangen werden.
                        _BluetoothClient.SetPin(btoothEP.Address, "0000")
                    Case Else
                        'Tablets vom Typ Getac nicht automatisch mit 0000 authentifizieren
                End Select
            End If

            'Stopwatch für Timeout-Überwachung der asynchronen Verbindung.
            Dim stpw As New Stopwatch()
            stpw.Start()

            ' No callback is given, so the result is found by polling Connected every 10 ms.
            ' DoEvents keeps the form responsive. With the default 10000 ms this is about 1000
            ' polls.
            _BluetoothClient.BeginConnect(btoothEP, Nothing, Nothing)
            While Not _BluetoothClient.Connected
                Threading.Thread.Sleep(10)
                Application.DoEvents()
                If stpw.ElapsedMilliseconds > Timeout Then
                    _Timeout_aufgetreten = True

                    Try
                        ' Closing the client keeps Connected false, so the check after the loop
                        ' returns False.
                        _BluetoothClient.Close()
                    Catch
                    End Try
                    Exit While

                End If
            End While
        Catch ex As Exception
            Try
                _BluetoothClient.Close()
            Catch
            End Try
            If TypeOf ex Is Threading.ThreadAbortException Then
            Else
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Öffnen der Schnittstelle (Bluetooth)!" & _
                                                                   Environment.NewLine & Environment.NewLine & _
                                                                   "Meldung: " & ex.Message & Environment.NewLine & Environment.NewLine & _
                                                                   If(DeviceName = "", "", "Gerät: " & DeviceName), _
                                                                   MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)
            End If
            Return False
        End Try

        ' The 100 ms pause lets the device send its first output, and FlushBuffer then drops it.
        ' The address is stored first because FlushBuffer's ist_verbunden check compares against
        ' it.
        If ist_verbunden() Then
            System.Threading.Thread.Sleep(100)
            _BluetoothAddress = BluetoothAddress
            FlushBuffer()
            _Schnittstelle_Geöffnet = True
            Return True
        Else
            Return False
        End If

    End Function
#End Region

#Region "Funktionen zum Trennen der Verbindung"
    ''' <summary>
    ''' Bluetooth-Buffer leeren - TimeOut für Funktion Flushbuffer
    ''' </summary>
    Public Property Flushbuffer_TimeOut() As Integer
        Get
            Return _Flushbuffer_TimeOut
        End Get
        Set(ByVal Wert As Integer)
            _Flushbuffer_TimeOut = Wert
        End Set
    End Property

    ''' <summary>
    ''' Bluetooth-Eingangsbuffer leeren
    ''' </summary>
    Public Sub FlushBuffer()
        Try
            If ist_verbunden() Then
                _BluetoothClient.GetStream.Flush()
                If _BluetoothClient.GetStream.DataAvailable Then
                    Dim stpw_TimeOut As New Stopwatch()
                    stpw_TimeOut.Start()
                    ' Reads byte by byte until no data is left, the stream ends, or
                    ' Flushbuffer_TimeOut ms have passed. A device that sends without pause
                    ' therefore cannot hold this loop open.
                    While _BluetoothClient.GetStream.DataAvailable
                        If _BluetoothClient.GetStream.ReadByte() <= -1 Then
                            Exit While
                        End If
                        If stpw_TimeOut.ElapsedMilliseconds > _Flushbuffer_TimeOut Then
                            Exit While
                        End If
                    End While
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Schließt die Verbindung
    ''' </summary>
    Public Sub [Schließen]()
        ' The radio is restored even when no link was opened. Bluetooth_Aktivieren may have
        ' switched it on before a failed connect.
        If Not _Schnittstelle_Geöffnet Then
            Bluetooth_Status_wiederherstellen()
            Exit Sub                   'Bereits geschlossen           
        End If

        Try
            _Timeout_aufgetreten = False
            If ist_verbunden() Then
                FlushBuffer()
            End If
            If _BluetoothClient IsNot Nothing AndAlso _BluetoothClient.Client IsNot Nothing Then
                ' The socket is closed before the client.
                _BluetoothClient.Client.Close()
                _BluetoothClient.Close()
            End If
            Bluetooth_Status_wiederherstellen()
            _Schnittstelle_Geöffnet = False

        Catch ex As Exception
            If TypeOf ex Is Threading.ThreadAbortException Then
            Else
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Schließen der Schnittstelle (Bluetooth)!" & _
                                                                   Environment.NewLine & Environment.NewLine & _
                                                                   "Meldung: " & ex.Message, _
                                                                   MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)
            End If
        End Try
    End Sub

#End Region

#Region "Funktionen zur Datenübertragung"
    ''' <summary>
    ''' Liefert den NetworkStream zur Schnittstelle
    ''' </summary>
    ''' <value>NetworkStream</value>
    Public Function getBasisStream() As NetworkStream
        ' Needs an earlier Öffnen; before that _BluetoothClient is Nothing.
        Return _BluetoothClient.GetStream()
    End Function

#Region "Daten senden"

    ''' <summary>
    ''' Sendet Daten (String) über die Bluetooth-Verbindung.
    ''' </summary>
    ''' <param name="Daten">Die zu sendenden Daten</param>
    ''' <param name="Timeout">Optional: Timeout in Millisekunden (Nicht angegeben: Kein Timeout. Kleiner 0: Kein Timeout. Größer oder gleich "0": Variablen Timeout einsetzen.)</param>
    ''' <returns>True, wenn erfolgreich</returns>
    Public Function [Sende_Daten](ByVal Daten As String, Optional ByVal Timeout As Integer = -1) As Boolean
        ' The string overload always empties the input buffer before sending.
        Return [Sende_Daten](Basis.Funktionen.StringToByteArray(Daten), Timeout, True)
    End Function

    ''' <summary>
    ''' Sendet Daten (Byte()) über die Bluetooth-Verbindung.
    ''' </summary>
    ''' <param name="Daten">Die zu sendenden Daten</param>
    ''' <param name="Timeout">Optional: Timeout in Millisekunden (Nicht angegeben: Kein Timeout. Kleiner 0: Kein Timeout. Größer oder gleich "0": Variablen Timeout einsetzen.)</param>
    ''' <param name="Flushbuffer_durchführen">Optional: True=Vor dem Senden Buffer leeren</param>
    ''' <returns>True, wenn erfolgreich</returns>
    Public Function [Sende_Daten](ByVal Daten As Byte(), Optional ByVal Timeout As Integer = -1, Optional ByVal Flushbuffer_durchführen As Boolean = True) As Boolean
        _Timeout_aufgetreten = False
        ' The worker thread reads these instance fields, so only one transfer per instance may run
        ' at a time.
        _Thread_Daten_Byte = Daten
        _Thread_erfolgreich_beendet = False
        _Thread_Timeout = Timeout
        Try

            'Schnittstelle offen?
            If Not (ist_verbunden()) Then
                Return False
            End If

            If Flushbuffer_durchführen = True Then
                FlushBuffer()
            End If

            'Thread CW starten:
            Dim Thread As New Threading.Thread(New Threading.ThreadStart(AddressOf Thread_Sende_Daten))
            Thread.IsBackground = True
            Thread.Start()

            ' A negative Timeout waits without limit. Join(0) returns at once, so with 0 the call
            ' succeeds only if the worker has already finished.
            If Timeout < 0 Then
                Thread.Join()
            Else
                Thread.Join(Timeout)
            End If

            ' The flag is false both after a timeout and after a send error. Both cases are
            ' reported as Timeout_aufgetreten.
            If _Thread_erfolgreich_beendet = False Then
                Thread.Abort()
                _Timeout_aufgetreten = True

                Return False
            End If

        Catch ex As Exception
            _Timeout_aufgetreten = True
            Return False
        End Try
        Return True
    End Function

#End Region

#Region "Daten empfangen"

    ''' <summary>
    ''' Empfängt Daten (String) über die Bluetooth-Verbindung.
    ''' </summary>
    ''' <param name="Daten">Die empfangenen Daten</param>
    ''' <param name="Endzeichen">Optional: Nach Empfang dieses Zeichens werden keine weiteren Daten mehr empfangen.</param>
    ''' <param name="Timeout">Optional: Timeout in Millisekunden (Nicht angegeben: Kein Timeout. Kleiner 0: Kein Timeout. Größer oder gleich "0": Variablen Timeout einsetzen.)</param>
    ''' <returns>True, wenn erfolgreich</returns>
    Public Function [Empfange_Daten](ByRef Daten As String, Optional ByVal Endzeichen As Integer = -1, Optional ByVal Timeout As Integer = -1) As Boolean
        Daten = ""
        _Thread_Daten_nur_Byte = False

        _Timeout_aufgetreten = False
        ' The worker fills _Thread_Daten only just before it sets the success flag. After a
        ' timeout, Daten therefore usually keeps the empty value set here.
        _Thread_Daten = Daten
        _Thread_erfolgreich_beendet = False
        _Thread_Timeout = Timeout
        _Thread_Endzeichen = Endzeichen
        Try

            'Schnittstelle offen?
            If Not (ist_verbunden()) Then
                Return False
            End If


            'Thread CW starten:
            Dim Thread As New Threading.Thread(New Threading.ThreadStart(AddressOf Thread_Empfange_Daten))
            Thread.IsBackground = True
            Thread.Start()

            If Timeout < 0 Then
                Thread.Join()
            Else
                Thread.Join(Timeout)
            End If
            ' The result is copied before the success check, so it is handed back even on failure.
            Daten = _Thread_Daten
            If _Thread_erfolgreich_beendet = False Then
                Thread.Abort()
                _Timeout_aufgetreten = True

                Return False
            End If

        Catch ex As Exception
            _Timeout_aufgetreten = True
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Empfängt Daten (Byte()) über die Bluetooth-Verbindung.
    ''' </summary>
    ''' <param name="Daten">Die empfangenen Daten</param>
    ''' <param name="Endzeichen">Optional: Nach Empfang dieses Zeichens werden keine weiteren Daten mehr empfangen.</param>
    ''' <param name="Timeout">Optional: Timeout in Millisekunden (Nicht angegeben: Kein Timeout. Kleiner 0: Kein Timeout. Größer oder gleich "0": Variablen Timeout einsetzen.</param>
    ''' <returns>True, wenn erfolgreich</returns>
    Public Function [Empfange_Daten](ByRef Daten As Byte(), Optional ByVal Endzeichen As Integer = -1, Optional ByVal Timeout As Integer = -1) As Boolean
        Daten = Nothing
        _Thread_Daten_nur_Byte = True

        _Timeout_aufgetreten = False
        ' In byte mode _Thread_Daten is not written; only the byte array is returned.
        _Thread_Daten_Byte = Daten
        _Thread_erfolgreich_beendet = False
        _Thread_Timeout = Timeout
        _Thread_Endzeichen = Endzeichen
        Try

            'Schnittstelle offen?
            If Not (ist_verbunden()) Then
                Return False
            End If

            'Thread starten:
            Dim Thread As New Threading.Thread(New Threading.ThreadStart(AddressOf Thread_Empfange_Daten))
            Thread.IsBackground = True
            Thread.Start()

            If Timeout < 0 Then
                Thread.Join()
            Else
                Thread.Join(Timeout)
            End If

            ' After a timeout this is usually still Nothing.
            Daten = _Thread_Daten_Byte
            If _Thread_erfolgreich_beendet = False Then
                Thread.Abort()
                _Timeout_aufgetreten = True
                Return False
            End If

        Catch ex As Exception
            _Timeout_aufgetreten = True
            Return False
        End Try
        Return True
    End Function
#End Region

#Region "Threads"
    Private Sub Thread_Sende_Daten()
        Try

            _BluetoothClient.Client.Send(_Thread_Daten_Byte)

            _Thread_erfolgreich_beendet = True
        Catch ex As Exception
            If TypeOf ex Is Threading.ThreadAbortException Then
            Else
                ' A send error shows a dialog and closes the link, so the caller must call Öffnen
                ' again.
                Funktionen.Fehlerdialog(ex, "Fehler bei der Datenübertragung (Bluetooth / sende Daten):")
                [Schließen]()
            End If
        End Try
    End Sub

    Private Sub Thread_Empfange_Daten()
        Try

            ' Only a positive timeout makes the worker wait for data, polling every 1 ms. With 0
            ' or a negative timeout, an empty input returns success at once with no data.
            If _Thread_Timeout > 0 Then
                While Not _BluetoothClient.GetStream.DataAvailable
                    Threading.Thread.Sleep(1)    'Warten
                End While
            Else
                If _BluetoothClient.GetStream.DataAvailable = False Then
                    _Thread_erfolgreich_beendet = True
                    Exit Sub
                End If
            End If

            ' Without an end character, one Read of at most 256 bytes is done. Whatever is in the
            ' buffer at that moment is the whole result.
            If _Thread_Endzeichen = -1 Then

                'Daten empfangen

                Dim Bytes(255) As [Byte]
                Dim Bytes_empfangen As Integer

                'Lese Daten aus Stream
                Bytes_empfangen = _BluetoothClient.GetStream.Read(Bytes, 0, 256)
                If Bytes_empfangen > 0 Then
                    ' The array is cut to the bytes actually read, e.g. 40 bytes gives Bytes(39).
                    ReDim Preserve Bytes(Bytes_empfangen - 1)

                End If

                _Thread_Daten_Byte = Bytes
                If _Thread_Daten_nur_Byte = False Then
                    _Thread_Daten = Funktionen.ByteArrayToString(Bytes)
                End If
            Else

                'Daten bis zu einem bestimmten Zeichen empfangen

                Dim Bytes(255) As [Byte]
                Dim Bytes_empfangen As Integer
                Dim actByte As Integer
                With _BluetoothClient.GetStream
                    Do
                        ' Reads one byte at a time until the end character arrives. The end
                        ' character is kept as the last byte of the result.
                        actByte = .ReadByte
                        If actByte >= 0 Then
                            Bytes(Bytes_empfangen) = actByte
                            Bytes_empfangen += 1

                            ' The array grows by 256 each time it is one short of full. Length 256
                            ' becomes 512 after 255 bytes, then 768 after 511.
                            If Bytes_empfangen >= Bytes.Length - 1 Then
                                ReDim Preserve Bytes(Bytes_empfangen + 256)
                            End If
                        Else
                            Throw New IO.IOException("Verbindung vom Gerät getrennt.")
                        End If
                    Loop While actByte <> _Thread_Endzeichen
                End With
                If Bytes_empfangen > 0 Then
                    ' Cuts the array to the received count, end character included.
                    ReDim Preserve Bytes(Bytes_empfangen - 1)

                End If
                _Thread_Daten_Byte = Bytes
                If _Thread_Daten_nur_Byte = False Then
                    _Thread_Daten = Funktionen.ByteArrayToString(Bytes)
                End If
            End If

            _Thread_erfolgreich_beendet = True

        Catch ex As Exception
            If TypeOf ex Is Threading.ThreadAbortException Then
            Else
                ' A receive error closes the link without a message. A ThreadAbortException from a
                ' timeout leaves the link open.
                [Schließen]()
            End If
        End Try
    End Sub
#End Region

#End Region

#Region "Bluetooth-Hardware aktivieren."
    ''' <summary>
    ''' Aktiviere Bluetooth automatisch.
    ''' </summary>
    ''' <returns>True, wenn Bluetooth eingeschaltet ist. Anderenfalls False.</returns>
    Public Function Bluetooth_Aktivieren() As Boolean
        ' Set only after this class switched the radio on itself. Later calls then skip the radio
        ' check until the mode is restored.
        If _Bluetooth_Status_geprüft Then
            Return True
        End If

        If Bluetooth.BluetoothRadio.PrimaryRadio Is Nothing Then
            ' The "no interface" message is shown only once per instance. Later calls return False
            ' silently.
            If _Meldung_keine_unterstützte_Schnittstelle Then
                _Meldung_keine_unterstützte_Schnittstelle = False
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Keine unterstützte Bluetooth-Schnittstelle gefunden!" & Environment.NewLine & Environment.NewLine & _
                                                                "Bitte stellen Sie ggf. sicher, dass Bluetooth eingeschaltet und betriebsbereit ist.", _
                                                                MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
            End If
            Return False
        End If
        ' Remembered so that Bluetooth_Status_wiederherstellen can switch the radio back off
        ' afterwards.
        _Bluetooth_Status_vor_Öffnen = Bluetooth.BluetoothRadio.PrimaryRadio.Mode

        ' Only a radio that is off gets switched on. One that is already on leaves
        ' _Bluetooth_Status_geprüft false, so restoring then changes nothing.
        If _Bluetooth_Status_vor_Öffnen = Bluetooth.RadioMode.PowerOff Then
            Try
                Bluetooth.BluetoothRadio.PrimaryRadio.Mode = Bluetooth.RadioMode.Connectable

                Dim stpw As New Stopwatch
                stpw.Start()
                ' Polls every 50 ms for up to 5000 ms, which is about 100 checks.
                While Bluetooth.BluetoothRadio.PrimaryRadio.Mode = Bluetooth.RadioMode.PowerOff
                    If stpw.ElapsedMilliseconds > 5000 Then
                        Throw New TimeoutException("Bluetooth - Aktivierung hat Timeout (5 Sek.) überschritten.")
                    End If
                    Threading.Thread.Sleep(50)
                End While

                _Bluetooth_Status_geprüft = True

            Catch ex As Exception
                If Not TypeOf ex Is Threading.ThreadAbortException Then
                    Funktionen.Fehlerdialog(ex, "Bluetooth ist ausgeschaltet und konnte nicht automatisiert aktiviert werden! Bitte ggf. manuell über die Systemsteuerung einschalten.")
                End If
            End Try
        End If

        ' The answer comes from the current mode, so a radio switched on by hand during the dialog
        ' still counts.
        If Bluetooth.BluetoothRadio.PrimaryRadio.Mode <> Bluetooth.RadioMode.PowerOff Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Stelle den Bluetooth-Status vor dem Einschalten bei der Nutzung der Schnittstelle wieder her (alten Zustand wieder herstellen).
    ''' </summary>
    Public Sub Bluetooth_Status_wiederherstellen()
        Try
            ' Only a radio switched on by Bluetooth_Aktivieren is put back into its earlier mode.
            If _Bluetooth_Status_geprüft Then
                If Not (_Bluetooth_Status_vor_Öffnen = Bluetooth.BluetoothRadio.PrimaryRadio.Mode) Then
                    Bluetooth.BluetoothRadio.PrimaryRadio.Mode = _Bluetooth_Status_vor_Öffnen

                    Dim stpw As New Stopwatch
                    stpw.Start()

                    ' Waits up to 5000 ms in 50 ms steps for the mode change to take effect.
                    While Bluetooth.BluetoothRadio.PrimaryRadio.Mode <> _Bluetooth_Status_vor_Öffnen
                        If stpw.ElapsedMilliseconds > 5000 Then
                            Throw New TimeoutException("Timeout überschritten.")
                        End If
                        Threading.Thread.Sleep(50)
                    End While
                End If
            End If

            ' Not reached when restoring throws. The flag then stays set, and the next
            ' Bluetooth_Aktivieren returns True without checking.
            _Bluetooth_Status_geprüft = False
        Catch ex As Exception
            ' Logged without a dialog, so that closing the link does not stop on a radio error.
            If Not TypeOf ex Is Threading.ThreadAbortException AndAlso _Bluetooth_Status_vor_Öffnen = Bluetooth.RadioMode.PowerOff Then
                Funktionen.Fehler_Log_Datei_schreiben(ex, "Bluetooth konnte nicht automatisiert ausgeschaltet werden! Bitte ggf. manuell über die Systemsteuerung ausschalten.", False)
            End If
        End Try
    End Sub
#End Region

#Region "Überprüfungsfunktionen"
    ''' <summary>
    '''  Überprüft, ob eine Verbindung mit der Hardware bzw. einem Bluetooth-Gerät besteht.
    ''' </summary>
    Public Function ist_verbunden() As Boolean
        ' Counts as connected when the client is connected and the remote address matches the
        ' stored one. If either address is missing, the match is skipped, so during Öffnen
        ' (address still Nothing) only Connected is checked.
        Return (Not _BluetoothClient Is Nothing) AndAlso (_BluetoothClient.Connected AndAlso (_BluetoothAddress Is Nothing OrElse _BluetoothClient.RemoteEndPoint Is Nothing OrElse _BluetoothClient.RemoteEndPoint.Address Is Nothing OrElse _BluetoothClient.RemoteEndPoint.Address.ToInt64 = _BluetoothAddress.ToInt64()))
    End Function
#End Region

End Class
