' Wraps a 2.4 GHz radio modem that is driven through native driver exports and reached as a serial
' line. Öffnen switches the radio on, sets its mode and channel, and then opens the serial port.
' Sende_Daten, Empfange_Daten, FlushBuffer and Timeout_aufgetreten pass straight through to one
' Schnittstelle_Seriell instance. Schließen undoes Öffnen in reverse: it closes the serial line
' first and then switches the radio off. Each failed driver call shows a message box that includes
' the driver's result code as text.
Imports NorbeTia.Basis

Public NotInheritable Class Schnittstelle_Alrinor_Funk_CS10_CS15
    Public NotInheritable Class NativeMethods
        ''' <summary>
        ''' Channel bounds: MAX is (1 &lt;&lt; 4) - 1 = 15, so the valid channels are 0 to 15, which
        ''' is 16 values.
        ''' </summary>
        Friend Enum RadioChannelRangeT
            RADIO2450_CHANNEL_MIN = 0
            RADIO2450_CHANNEL_MAX = (1 << &H4) - 1
        End Enum

        ''' <summary>
        ''' Driver result codes: 0 to 6 are numbered in sequence, and GENERIC_ERROR is pinned to 10.
        ''' Radio2450ResultT_zu_String prints these same numbers in brackets.
        ''' </summary>
        Friend Enum Radio2450ResultT
            RADIO2450_OK = 0
            RADIO2450_NO_RESPONSE
            RADIO2450_WRITE_ERROR
            RADIO2450_BAD_RESULT
            RADIO2450_INVALID_PARAM
            RADIO2450_GPIO_FAULT
            RADIO2450_PORT_FAULT
            RADIO2450_GENERIC_ERROR = 10
        End Enum

        ''' <summary>
        ''' REMOTE = 0, BASE = 1, WithoutHandshakingCS = 2. Öffnen sends the chosen value to
        ''' SetRadioMode as is, and it also uses WithoutHandshakingCS to open the serial line
        ''' without handshaking.
        ''' </summary>
        Public Enum RadioTransceiverModeT
            RADIO2450_REMOTE = 0
            RADIO2450_BASE
            WithoutHandshakingCS
        End Enum

        ' Die C++-Namen der Exporte (...@@YA...) weisen sie als __cdecl aus.
        <Runtime.InteropServices.DllImport("Wit2450Driver.dll", EntryPoint:="?SwitchOnRadio2450@@YA?AW4Radio2450ResultT@@I@Z", CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
        Friend Shared Function SwitchOnRadio2450(Optional ByVal uiTimeOut As UInteger = 1000) As Radio2450ResultT
        End Function

        ''' <summary>
        ''' Called only from Schließen, after the serial line has been closed.
        ''' </summary>
        <Runtime.InteropServices.DllImport("Wit2450Driver.dll", EntryPoint:="?SwitchOffRadio2450@@YA?AW4Radio2450ResultT@@XZ", CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
        Friend Shared Function SwitchOffRadio2450() As Radio2450ResultT
        End Function


        ''' <summary>
        ''' ByRef makes the driver receive a pointer, and the driver writes the current channel
        ''' number into it.
        ''' </summary>
        <Runtime.InteropServices.DllImport("Wit2450Driver.dll", EntryPoint:="?GetChannelRadio2450@@YA?AW4Radio2450ResultT@@PAI@Z", CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
        Friend Shared Function GetChannelRadio2450(ByRef puiChannelNum As UInteger) As Radio2450ResultT
        End Function


        ''' <summary>
        ''' The channel is passed by value. Öffnen passes its Kanal argument here.
        ''' </summary>
        <Runtime.InteropServices.DllImport("Wit2450Driver.dll", EntryPoint:="?SetChannelRadio2450@@YA?AW4Radio2450ResultT@@I@Z", CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
        Friend Shared Function SetChannelRadio2450(ByVal puiChannelNum As UInteger) As Radio2450ResultT
        End Function

        ''' <summary>
        ''' ByRef hands the driver a pointer that it fills with the current mode.
        ''' </summary>
        <Runtime.InteropServices.DllImport("Wit2450Driver.dll", EntryPoint:="?GetRadioMode@@YA?AW4Radio2450ResultT@@PAW4RadioTransceiverModeT@@@Z", CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
        Friend Shared Function GetRadioMode(ByRef peRadioMode As RadioTransceiverModeT) As Radio2450ResultT
        End Function

        <Runtime.InteropServices.DllImport("Wit2450Driver.dll", EntryPoint:="?SetRadioMode@@YA?AW4Radio2450ResultT@@W4RadioTransceiverModeT@@@Z", CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
        Friend Shared Function SetRadioMode(ByVal eRadioMode As RadioTransceiverModeT) As Radio2450ResultT
        End Function

        <Runtime.InteropServices.DllImport("Wit2450Driver.dll", EntryPoint:="?SaveRadio2450Settings@@YA?AW4Radio2450ResultT@@XZ", CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
        Friend Shared Function SaveRadio2450Settings() As Radio2450ResultT
        End Function

        ''' <summary>
        ''' This is the only import without a result code; it takes the response timeout by value as
        ''' an Integer.
        ''' </summary>
        <Runtime.InteropServices.DllImport("Wit2450Driver.dll", EntryPoint:="?SetTimeOutForResponse@@YAXH@Z", CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
        Friend Shared Sub SetTimeOutForResponse(ByVal uiTimeOutForRsponse As Integer)
        End Sub
    End Class

    ''' <summary>
    ''' Set only at the end of a successful Öffnen run. Schließen checks it so that the radio and
    ''' the port are not shut down twice.
    ''' </summary>
    Private _Schnittstelle_Geöffnet As Boolean = False
    ''' <summary>
    ''' Created once with this object and reused each time Öffnen runs again.
    ''' </summary>
    Private _Serielle_Schnittstelle As New Schnittstelle_Seriell

    ''' <summary>
    ''' Turns a driver code into its name plus the number, for example GENERIC_ERROR gives "GENERIC
    ''' ERROR (10)". Any value outside the enum falls into Case Else and returns "", so the message
    ''' then ends right after its label.
    ''' </summary>
    Private Shared Function Radio2450ResultT_zu_String(ByVal result As NativeMethods.Radio2450ResultT) As String
        Dim _Rückgabe As String = ""
        Select Case result
            Case NativeMethods.Radio2450ResultT.RADIO2450_OK
                _Rückgabe = "OK (0)"
            Case NativeMethods.Radio2450ResultT.RADIO2450_NO_RESPONSE
                _Rückgabe = "NO RESPONSE (1)"
            Case NativeMethods.Radio2450ResultT.RADIO2450_WRITE_ERROR
                _Rückgabe = "WRITE ERROR (2)"
            Case NativeMethods.Radio2450ResultT.RADIO2450_BAD_RESULT
                _Rückgabe = "BAD RESULT (3)"
            Case NativeMethods.Radio2450ResultT.RADIO2450_INVALID_PARAM
                _Rückgabe = "INVALID PARAM (4)"
            Case NativeMethods.Radio2450ResultT.RADIO2450_GPIO_FAULT
                _Rückgabe = "GPIO FAULT (5)"
            Case NativeMethods.Radio2450ResultT.RADIO2450_PORT_FAULT
                _Rückgabe = "PORT FAULT (6)"
            Case NativeMethods.Radio2450ResultT.RADIO2450_GENERIC_ERROR
                _Rückgabe = "GENERIC ERROR (10)"
            Case Else
         End Select
        Return _Rückgabe
    End Function

    ''' <summary>
    ''' Builds the message from Ortbeschreibung, the radio suffix, a blank line and the driver's
    ''' result text. When Ortbeschreibung is "", as the switch-on and switch-off paths pass, the
    ''' message begins directly with the suffix.
    ''' </summary>
    Private Shared Sub Fehlermeldung_Rückgabewert(ByVal Ortbeschreibung As String, ByVal result As NativeMethods.Radio2450ResultT)
        Funktionen.Messagebox_mit_Standardbuttons_anzeigen(Ortbeschreibung & " (Funk: Alrinor CS)!" & System.Environment.NewLine & System.Environment.NewLine & _
                                                           "Rückgabewert des Funktreibers: " & Radio2450ResultT_zu_String(result), _
                                                           System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, _
                                                           System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button3)
    End Sub

    ''' <summary>
    ''' The order is fixed: power on, then mode, then channel, then the serial port. The defaults
    ''' are channel 0, COM2 and remote mode. Returns False at the first step that fails.
    ''' </summary>
    Public Function Öffnen(Optional ByVal Kanal As Integer = 0, Optional ByVal COM_Port As String = "COM2", Optional ByVal RadioTransceiverMode As NativeMethods.RadioTransceiverModeT = NativeMethods.RadioTransceiverModeT.RADIO2450_REMOTE) As Boolean
        Try
            ' Reopening first closes the serial line and switches the radio off, so the new mode
            ' and channel start from a switched-off radio.
            If _Schnittstelle_Geöffnet Then Schließen()
            Dim result As NativeMethods.Radio2450ResultT = NativeMethods.Radio2450ResultT.RADIO2450_NO_RESPONSE
            ' 1000 is passed explicitly and equals the parameter's default.
            result = NativeMethods.SwitchOnRadio2450(1000)
            ' Each driver step returns at once when it fails, so none of the later steps are
            ' attempted.
            If Not result = NativeMethods.Radio2450ResultT.RADIO2450_OK Then
                Fehlermeldung_Rückgabewert("", result)
                Return False
            End If
            result = NativeMethods.SetRadioMode(RadioTransceiverMode)
            If Not result = NativeMethods.Radio2450ResultT.RADIO2450_OK Then
                Fehlermeldung_Rückgabewert("Fehler beim Öffnen der Schnittstelle (SetRadioMode: " & CType(RadioTransceiverMode, Integer) & ")", result)
                Return False
            End If
            result = NativeMethods.SetChannelRadio2450(Kanal)
            If Not result = NativeMethods.Radio2450ResultT.RADIO2450_OK Then
                Fehlermeldung_Rückgabewert("Fehler beim Öffnen der Schnittstelle (SetChannelRadio2450: " & Kanal & ")", result)
                Return False
            End If
            ' The serial line runs at 115200 baud with 8 data bits, no parity and 1 stop bit.
            ' WithoutHandshakingCS selects Handshake.None, and both other modes select RTS plus
            ' XON/XOFF. The final True lets the serial class show its own message when opening
            ' fails.
            _Serielle_Schnittstelle.Öffnen(COM_Port, 115200, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One, If(RadioTransceiverMode = NativeMethods.RadioTransceiverModeT.WithoutHandshakingCS, IO.Ports.Handshake.None, IO.Ports.Handshake.RequestToSendXOnXOff), True)
            _Schnittstelle_Geöffnet = True
        Catch ex As Exception
            ' A thread abort shows no message box but still ends in Return False.
            If TypeOf ex Is Threading.ThreadAbortException Then
            Else
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Öffnen der Schnittstelle (Funk: Alrinor CS)!" & System.Environment.NewLine & System.Environment.NewLine & _
                                                                   "Meldung: " & ex.Message, _
                                                                   System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, _
                                                                   System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button3)
            End If
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Does nothing unless Öffnen completed. Otherwise it closes the serial line and then switches
    ''' the radio off.
    ''' </summary>
    Public Sub Schließen()
        Try
            If _Schnittstelle_Geöffnet = False Then Exit Sub
            _Serielle_Schnittstelle.Schließen()
            Dim result As NativeMethods.Radio2450ResultT = NativeMethods.Radio2450ResultT.RADIO2450_NO_RESPONSE
            result = NativeMethods.SwitchOffRadio2450()
            ' A failed switch-off is reported, but the flag is still cleared, so the next Öffnen
            ' does not try to close again.
            If Not result = NativeMethods.Radio2450ResultT.RADIO2450_OK Then Fehlermeldung_Rückgabewert("", result)
            _Schnittstelle_Geöffnet = False
        Catch ex As Exception
            If TypeOf ex Is Threading.ThreadAbortException Then
            Else
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Schließen der Schnittstelle (Funk: Alrinor CS)!" & System.Environment.NewLine & System.Environment.NewLine & _
                                                                   "Meldung: " & ex.Message, _
                                                                   System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, _
                                                                   System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button3)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Timeout is in milliseconds, and -1 leaves the write unlimited.
    ''' </summary>
    Public Function Sende_Daten(ByVal Daten As String, Optional ByVal Timeout As Integer = -1) As Boolean
        Return _Serielle_Schnittstelle.Sende_Daten(Daten, Timeout)
    End Function

    ''' <summary>
    ''' Passes True, so that after a read without an end character (Endzeichen -1), whatever else is
    ''' still pending in the buffer is discarded.
    ''' </summary>
    Public Function Empfange_Daten(ByRef Daten As String, Optional ByVal Endzeichen As Integer = -1, Optional ByVal Timeout As Integer = -1) As Boolean
        Return _Serielle_Schnittstelle.Empfange_Daten(Daten, Endzeichen, Timeout, True)
    End Function

    Public Sub FlushBuffer()
        _Serielle_Schnittstelle.FlushBuffer()
    End Sub

    ''' <summary>
    ''' Mirrors the serial class flag. That flag is set by any exception in the last send or
    ''' receive, not only by timeouts.
    ''' </summary>
    Public ReadOnly Property Timeout_aufgetreten() As Boolean
        Get
            Return _Serielle_Schnittstelle.Timeout_aufgetreten
        End Get
    End Property
End Class
