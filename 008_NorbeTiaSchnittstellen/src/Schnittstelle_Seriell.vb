' Wraps a SerialPort behind open, close, send and receive calls that report failure as a Boolean
' instead of throwing. Öffnen applies all line settings on each call, can drop RTS handshaking on
' two device types, and empties the buffers once the port is open. Sende_Daten and Empfange_Daten
' set their timeouts per call and record any exception in _Timeout_aufgetreten, which the caller
' reads afterwards. _Schnittstelle_Geöffnet, not the port's IsOpen, decides whether Schließen
' acts, and it is what Offen reports.
Imports NorbeTia.Basis

Public NotInheritable Class Schnittstelle_Seriell
    Private WithEvents _Schnittstelle As New System.IO.Ports.SerialPort
    ''' <summary>
    ''' True only after an Öffnen call in which the port ended up open. It is cleared by Schließen.
    ''' </summary>
    Private _Schnittstelle_Geöffnet As Boolean = False

    Function Öffnen(ByVal Port As String, ByVal Baudrate As Integer, ByVal Parität As System.IO.Ports.Parity, ByVal Datenbits As Integer, ByVal Stopbits As System.IO.Ports.StopBits, ByVal Handshake As System.IO.Ports.Handshake, Optional ByVal ggf_Fehler_ausgeben As Boolean = True) As Boolean
        ' Cleared so that a flag left by earlier traffic is not read as a result of this open.
        _Timeout_aufgetreten = False
        If _Schnittstelle.IsOpen Then Schließen() 'Um sicherzustellen, dass die Schnittstelle mit den richtigen Einstellungen geöffnet wird.

        '// Auflösung GPS_Positionierung unter Alrinor Flexline TS06 (Geräte ohne Bluetooth und ohne parallele Schnittstelle) Anfang
        If Handshake = System.IO.Ports.Handshake.RequestToSend Then
            ' The device type is read only when plain RTS handshaking is requested. The radio
            ' class asks for RequestToSendXOnXOff or None, so this branch never applies to it.
            Dim _Gerätetyp As NorbeTia.Platforminfo.Platforminfo.mögliche_Gerätetypen = NorbeTia.Platforminfo.Platforminfo.Gerätetyp
            ' On these two device types the requested RTS handshaking is replaced by none.
            If _Gerätetyp = NorbeTia.Platforminfo.Platforminfo.mögliche_Gerätetypen.TC35_mit_Funkwiderstand_USBClient OrElse _Gerätetyp = NorbeTia.Platforminfo.Platforminfo.mögliche_Gerätetypen.TC1000_mit_gebrückter_RS232_Schnittstelle Then
                Handshake = System.IO.Ports.Handshake.None
            End If
        End If
        '// Auflösung GPS_Positionierung unter Alrinor Flexline TS06 (Geräte ohne Bluetooth und ohne parallele Schnittstelle) Ende

        _Schnittstelle.Encoding = System.Text.Encoding.ASCII
        ' All settings are applied on every open. With the ASCII encoding set just above,
        ' characters above code 127 are written as '?'.
        _Schnittstelle.PortName = Port
        _Schnittstelle.BaudRate = Baudrate
        _Schnittstelle.Parity = Parität
        _Schnittstelle.DataBits = Datenbits
        _Schnittstelle.StopBits = Stopbits
        _Schnittstelle.Handshake = Handshake 'Hardwaredurch Kabel realisiert (Pin_7_RTS >> Pin_8_CTS)
        Try
            'Bei Dialogfenstern, die nicht mit "yes/no" oder "ok/cancel" bestätigt wurden, werden einige Ereignisse 
            '(Paint, Resize und MouseDown) NICHT gelöscht. Ohne Prüfung auf offen kommt der Fehler "Port ist bereits offen"
            If _Schnittstelle.IsOpen = False Then _Schnittstelle.Open()
        Catch ex As Exception
            ' With ggf_Fehler_ausgeben False, or on a thread abort, no message box appears. The
            ' result is False either way.
            If TypeOf ex Is Threading.ThreadAbortException Then
                '// Wird bei Debugmodus, kommt konnte nicht geöffnet werden und Debug wird nach "OK" nicht beendet, automatisch ausgelöst.
            ElseIf ggf_Fehler_ausgeben Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Öffnen der Schnittstelle (seriell)!" & System.Environment.NewLine & System.Environment.NewLine & _
                                                                   "Meldung: " & ex.Message, _
                                                                   System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, _
                                                                   System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button3)
            End If
            Return False
        End Try
        ' Opening counts as successful only if the port really is open. The flush then drops any
        ' bytes that were waiting before this open.
        If _Schnittstelle.IsOpen Then
            Call FlushBuffer()
            _Schnittstelle_Geöffnet = True
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Pushes out pending output and then discards both the input and output buffers. It does
    ''' nothing on a closed port, and any error is swallowed.
    ''' </summary>
    Public Sub FlushBuffer()
        Try
            If _Schnittstelle.IsOpen Then
                _Schnittstelle.BaseStream.Flush()
                _Schnittstelle.DiscardInBuffer()
                _Schnittstelle.DiscardOutBuffer()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Schließen()
        ' Returns at once unless Öffnen succeeded, so a port that is open while the flag is False
        ' is left untouched.
        If _Schnittstelle_Geöffnet = False Then Exit Sub
        Try
            _Timeout_aufgetreten = False
            ' Unsent and unread bytes are discarded before the port closes.
            Call FlushBuffer()
            If _Schnittstelle.IsOpen Then _Schnittstelle.Close()
            _Schnittstelle_Geöffnet = False
        Catch ex As Exception
            If TypeOf ex Is Threading.ThreadAbortException Then
                '// Wird bei Debugmodus, kommt konnte nicht geöffnet werden und Debug wird nach "OK" nicht beendet, automatisch ausgelöst.
            Else
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Schließen der Schnittstelle (seriell)!" & System.Environment.NewLine & System.Environment.NewLine & _
                                                                   "Meldung: " & ex.Message, _
                                                                   System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, _
                                                                   System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button3)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Set by any exception in the last send or receive, such as a closed port, not only by an
    ''' elapsed timeout.
    ''' </summary>
    Private _Timeout_aufgetreten As Boolean = False
    ''' <summary>
    ''' Timeout is in milliseconds. -1 is the SerialPort infinite value, so the write blocks until
    ''' it is done.
    ''' </summary>
    Public Function Sende_Daten(ByVal Daten As String, Optional ByVal Timeout As Integer = -1) As Boolean
        _Timeout_aufgetreten = False
        _Schnittstelle.WriteTimeout = Timeout

        Try
            _Schnittstelle.Write(Daten)
        Catch ex As Exception
            _Timeout_aufgetreten = True
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Daten always starts as "", so a failed call never hands back text from an earlier call.
    ''' </summary>
    Public Function Empfange_Daten(ByRef Daten As String, Optional ByVal Endzeichen As Integer = -1, Optional ByVal Timeout As Integer = -1, Optional ByVal Flush_Buffer_falls_kein_Endzeichen_angegeben As Boolean = True) As Boolean
        Daten = ""
        _Timeout_aufgetreten = False
        _Schnittstelle.ReadTimeout = Timeout
        Try
            ' ReadTo blocks until the end character arrives or ReadTimeout runs out. The end
            ' character is consumed but not returned, for example Endzeichen 13 yields the text
            ' before the CR.
            If Endzeichen > -1 Then
                Daten = _Schnittstelle.ReadTo(Chr(Endzeichen).ToString)
            Else
                ' Without an end character the read does not block and Timeout has no effect. If
                ' nothing is waiting, Daten stays "" and the result is True.
                If _Schnittstelle.BytesToRead > 0 Then Daten = _Schnittstelle.ReadExisting()
                ' The flush discards bytes that arrived between the read and this line, but only
                ' when something was actually read.
                If Flush_Buffer_falls_kein_Endzeichen_angegeben = True AndAlso Daten <> "" Then FlushBuffer()
            End If
        Catch ex As Exception
            ' If ReadTo times out, Daten stays "" and the bytes already received remain in the
            ' port buffer for the next call.
            _Timeout_aufgetreten = True
            Return False
        End Try
        Return True
    End Function

    Public ReadOnly Property Timeout_aufgetreten() As Boolean
        Get
            Return _Timeout_aufgetreten
        End Get
    End Property

    ''' <summary>
    ''' Gives direct access to the port. Calls made through it bypass the open flag and the timeout
    ''' flag.
    ''' </summary>
    Public ReadOnly Property SerialPort() As System.IO.Ports.SerialPort
        Get
            Return _Schnittstelle
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag, not IsOpen. After an Öffnen call that failed it therefore stays False.
    ''' </summary>
    Public ReadOnly Property Offen() As Boolean
        Get
            Return _Schnittstelle_Geöffnet
        End Get
    End Property
End Class
