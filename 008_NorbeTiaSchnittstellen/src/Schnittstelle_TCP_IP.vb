' Wraps a TcpClient behind open, close, send and receive calls that report failure as a Boolean.
' Öffnen creates a fresh client on every call and connects synchronously. Sende_Daten and
' Empfange_Daten each start a background worker thread, wait for it up to Timeout, and abort it if
' it has not finished. The caller and the worker share _Thread_Daten and
' _Thread_erfolgreich_beendet, so only one send or receive can run at a time. A call that fails
' for any reason raises Timeout_aufgetreten.
Imports NorbeTia.Basis

Public NotInheritable Class Schnittstelle_TCP_IP
    ''' <summary>
    ''' Replaced by a new client on every call to Öffnen.
    ''' </summary>
    Private _Schnittstelle As New System.Net.Sockets.TcpClient
    Private _Timeout_aufgetreten As Boolean = False

    Public ReadOnly Property Timeout_aufgetreten() As Boolean
        Get
            Return _Timeout_aufgetreten
        End Get
    End Property

    ''' <summary>
    ''' Set only when Öffnen ends with a connected socket. Schließen checks it.
    ''' </summary>
    Private _Schnittstelle_Geöffnet As Boolean = False

    Public Function Öffnen(ByVal Hostname As String, ByVal Port As Integer) As Boolean
        _Timeout_aufgetreten = False
        ' Schließen acts only if the flag is set, and any error during this check is ignored.
        Try
            '// Schnittstelle ist offen, obwohl sie eigentlich nicht offen sein sollte,
            '// also schließen wir sie hier noch mal zur Sicherheit
            If _Schnittstelle IsNot Nothing AndAlso _Schnittstelle.Client IsNot Nothing AndAlso _Schnittstelle.Client.Connected Then Schließen()
        Catch ex As Exception
        End Try
        Try
            ' A closed TcpClient is disposed and cannot connect again, so each open builds a new
            ' one.
            _Schnittstelle = New System.Net.Sockets.TcpClient
        Catch ex As Exception
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Initialisieren der Schnittstelle (TCP/IP)!" & System.Environment.NewLine & System.Environment.NewLine & "Meldung: " & ex.Message, _
                                                               System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, _
                                                               System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button3)
            Return False
        End Try
        Try
            ' Connect blocks until it connects or fails, with no timeout of its own here.
            _Schnittstelle.Connect(Hostname, Port)
        Catch ex As Exception
            ' The failed client is closed so that its socket is released before returning.
            _Schnittstelle.Close()
            If TypeOf ex Is Threading.ThreadAbortException Then
                '// Wird bei Debugmodus, kommt konnte nicht geöffnet werden und Debug wird nach "OK" nicht beendet, automatisch
                '// ausgelöst.
            Else
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Öffnen der Schnittstelle (TCP/IP)!" & System.Environment.NewLine & System.Environment.NewLine & "Meldung: " & ex.Message, _
                                                                   System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, _
                                                                   System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button3)
            End If
            Return False
        End Try
        ' Success requires a socket that reports itself connected. Only then is the flag set.
        If _Schnittstelle.Client IsNot Nothing Then
            '// IP-Schnittstellen werden als geöffnet betrachtet auch wenn sie keine Funktion mit der IP_Adresse haben.
            '// Dauert zu lange und der Anwender soll selbst entscheiden, ob die Soft- bzw. Hardware einschaltet ist.
            If _Schnittstelle.Client.Connected Then
                Call FlushBuffer()
                _Schnittstelle_Geöffnet = True
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Flushing a NetworkStream does not discard received bytes. Errors, such as GetStream on an
    ''' unconnected client, are swallowed.
    ''' </summary>
    Public Sub FlushBuffer()
        Try
            If _Schnittstelle IsNot Nothing Then _Schnittstelle.GetStream.Flush()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Schließen()
        ' Returns at once unless Öffnen succeeded.
        If _Schnittstelle_Geöffnet = False Then Exit Sub
        Try
            _Timeout_aufgetreten = False
            If _Schnittstelle IsNot Nothing Then
                If _Schnittstelle.Client IsNot Nothing Then
                    Call FlushBuffer()
                    ' The socket is closed first, then the client that owns it.
                    If _Schnittstelle.Client.Connected Then _Schnittstelle.Client.Close()
                End If
                _Schnittstelle.Close()
            End If
            _Schnittstelle_Geöffnet = False
        Catch ex As Exception
            If TypeOf ex Is Threading.ThreadAbortException Then
                '// Wird bei Debugmodus, kommt konnte nicht geöffnet werden und Debug wird nach "OK" nicht beendet, automatisch
                '// ausgelöst.
            Else
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Schließen der Schnittstelle (TCP/IP)!" & System.Environment.NewLine & System.Environment.NewLine & "Meldung: " & ex.Message, _
                                                                   System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, _
                                                                   System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button3)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Input and output shared between the calling thread and the worker. A second call overwrites
    ''' both while the first is still running.
    ''' </summary>
    Private _Thread_Daten As String = ""
    Private _Thread_erfolgreich_beendet As Boolean = False
    ''' <summary>
    ''' Sends on a worker thread so that a blocking Send can be cut off after Timeout milliseconds.
    ''' </summary>
    Public Function Sende_Daten(ByVal Daten As String, Optional ByVal Timeout As Integer = -1) As Boolean
        _Timeout_aufgetreten = False
        _Thread_Daten = Daten
        _Thread_erfolgreich_beendet = False
        Try
            ' With no connected socket it returns False, and the timeout flag stays False.
            If _Schnittstelle Is Nothing OrElse _Schnittstelle.Client Is Nothing OrElse _Schnittstelle.Client.Connected = False Then Return False
            Call FlushBuffer()
            Dim _thread As New System.Threading.Thread(AddressOf Me.Thread_Sende_Daten)
            _thread.IsBackground = True
            _thread.Start()
            ' A negative Timeout waits as long as the worker needs.
            If Timeout < 0 Then
                _thread.Join()
            Else
                _thread.Join(Timeout)
            End If
            ' The worker did not report success, either because it is still blocked or because it
            ' threw. The worker is aborted, and the call is reported as a timeout.
            If _Thread_erfolgreich_beendet = False Then
                _thread.Abort()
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
    ''' Receives one chunk of at most 256 bytes on a worker thread. Endzeichen is not used here.
    ''' </summary>
    Public Function Empfange_Daten(ByRef Daten As String, Optional ByVal Endzeichen As Integer = -1, Optional ByVal Timeout As Integer = -1) As Boolean
        Daten = ""
        _Timeout_aufgetreten = False
        _Thread_Daten = Daten 'Hier muss Daten verwendet werden, da bei einem Timeout trotzdem ein Teilstring empfangen werden kann 
        _Thread_erfolgreich_beendet = False
        Try
            If _Schnittstelle Is Nothing OrElse _Schnittstelle.Client Is Nothing OrElse _Schnittstelle.Client.Connected = False Then Return False
            Call FlushBuffer()
            ' For example, Timeout -1 becomes 0, which means no limit for a socket and matches the
            ' unlimited Join. Timeout 500 limits both the read and the Join to 500 ms.
            _Schnittstelle.ReceiveTimeout = Math.Max(Timeout, 0) 'Abort beendet kein blockiertes Lesen, der Lesevorgang endet daher selbst mit dem Timeout
            Dim _thread As New System.Threading.Thread(AddressOf Me.Thread_Empfange_Daten)
            _thread.IsBackground = True
            _thread.Start()
            If Timeout < 0 Then
                _thread.Join()
            Else
                _thread.Join(Timeout)
            End If
            ' Copied before the success check, so whatever the worker stored is returned even when
            ' the call reports False.
            Daten = _Thread_Daten
            If _Thread_erfolgreich_beendet = False Then
                _thread.Abort()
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
    ''' Converts the shared text with Funktionen.StringToByteArray and hands it to the socket.
    ''' Success is flagged only after Send returns.
    ''' </summary>
    Private Sub Thread_Sende_Daten()
        Try
            _Schnittstelle.Client.Send(Funktionen.StringToByteArray(_Thread_Daten))
            _Thread_erfolgreich_beendet = True
        Catch ex As Exception
            ' Any error is swallowed and the success flag stays False, so the caller reports it as
            ' a timeout.
            If TypeOf ex Is Threading.ThreadAbortException Then
            Else
            End If
        End Try
    End Sub

    Private Sub Thread_Empfange_Daten()
        Try
            ' Index 255 gives a 256-byte buffer, filled by a single Read call.
            Dim _Daten(255) As Byte 'Bei Alrinor TPS1200 wird der Wert auf 252 gesetzt, also nehme ich mal für die Sicherheit 256
            ' The buffer is cut to the byte count that Read returns. For example, 10 gives ReDim
            ' _Daten(9), which is 10 bytes, and 0 gives ReDim _Daten(-1), which is an empty array.
            ReDim Preserve _Daten(_Schnittstelle.GetStream.Read(_Daten, 0, 256) - 1)
            _Thread_Daten = Funktionen.ByteArrayToString(_Daten)
            _Thread_erfolgreich_beendet = _Daten.Length > 0 'Kein Byte gelesen: die Gegenstelle hat die Verbindung beendet
        Catch ex As Exception
            ' An elapsed ReceiveTimeout or a dropped connection ends up here. The success flag
            ' stays False.
            If TypeOf ex Is Threading.ThreadAbortException Then
            Else
            End If
        End Try
    End Sub
End Class
