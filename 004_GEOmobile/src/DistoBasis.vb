' Base for distance-meter drivers, with factories that map an enum value or display name to a
' driver instance. Each instance owns a Bluetooth interface object. InitialisiereVerbindung picks
' a device if none is stored, opens the link and starts a background thread running the
' overridable Thread_Daten, which loops while Datenthread_aktiv is set. Drivers store readings in
' Messwert, which raises a shared event. SchließeVerbindung clears the flag, stops the thread and
' closes Bluetooth.
Imports System.Threading
Imports InTheHand.Net

Public MustInherit Class DistoBasis
    Enum eDistotypen
        kein
        Alrinor_BluetoothLE
    End Enum

    ''' <summary>
    ''' A temporary driver instance supplies the name, so the text is defined only in the subclass;
    ''' kein and any other value give "kein Disto".
    ''' </summary>
    Public Shared Function getDistoname(ByVal Distotyp As eDistotypen) As String
        Select Case Distotyp
            Case eDistotypen.Alrinor_BluetoothLE
                Dim myDisto As New DistoAlrinorBluetoothLE
                Return myDisto.DistoName
            Case Else
                Return "kein Disto"
        End Select
    End Function

    ''' <summary>
    ''' Goes through the display name, so kein resolves to Nothing. DistoAlrinorGSI is not in the enum
    ''' and is never returned by either factory.
    ''' </summary>
    Public Shared Function getDistotreiber(ByVal Distotyp As eDistotypen) As DistoBasis
        Return getDistotreiber(DistoBasis.getDistoname(Distotyp))
    End Function
    ''' <summary>
    ''' The Case value is computed at run time from getDistoname, so names stay in step with
    ''' DistoName; unknown names and "kein Disto" fall through to Nothing.
    ''' </summary>
    Public Shared Function getDistotreiber(ByVal Name As String) As DistoBasis
        Select Case Name
            Case getDistoname(eDistotypen.Alrinor_BluetoothLE)
                Return New DistoAlrinorBluetoothLE
            Case Else
        End Select

        Return Nothing

    End Function

    Public ReadOnly MustOverride Property DistoName As String

    ' Bluetooth Connection
    Public ReadOnly Property Schnittstelle_Bluetooth As New Global.NorbeTia.Schnittstellen.Schnittstelle_Bluetooth

    ''' <summary>
    ''' One shared settings form is created on demand, set to the BLE disto device type, shown
    ''' modally and disposed, and its dialog result is returned.
    ''' </summary>
    Public Shared Function Bluetooth_Geräte_Auswahldialog() As DialogResult
        If myfrmParameter_Bluetooth Is Nothing Then myfrmParameter_Bluetooth = New frmParameter_Bluetooth
        myfrmParameter_Bluetooth.init_Gerätetyp(frmParameter_Bluetooth.Gerätetyp.Disto_per_BluetoothLE)
        Bluetooth_Geräte_Auswahldialog = myfrmParameter_Bluetooth.ShowDialog
        Form_Dispose_x86(myfrmParameter_Bluetooth)
    End Function

    Protected Function Bluetooth_Verbindung_Öffnen(Optional ByVal PIN As String = "") As Boolean
        ' Device address and name come from the global Parameter settings; by default the PIN is
        ' empty.
        Dim Bluetoothadresse As New BluetoothAddress(Parameter.Bluetooth_DeviceAddress_Disto)
        Bluetooth_Verbindung_Öffnen = Schnittstelle_Bluetooth.Öffnen(Bluetoothadresse, Parameter.Bluetooth_DeviceName_Disto, PIN, 10000)
    End Function

    Protected Sub Bluetooth_Verbindung_Schließen()
        Schnittstelle_Bluetooth.Schließen()

    End Sub

    ''' <summary>
    ''' The -1 defaults are passed on unchanged, so their meaning is left to the interface object.
    ''' </summary>
    Protected Function Bluetooth_empfange_Daten(ByRef Daten As String, Optional ByVal Endzeichen As Integer = -1, Optional ByVal Timeout As Integer = -1) As Boolean
        Bluetooth_empfange_Daten = Schnittstelle_Bluetooth.Empfange_Daten(Daten, Endzeichen, Timeout)
    End Function

    Protected Function Bluetooth_sende_Daten(ByVal Daten As String, Optional ByVal Timeout As Integer = -1) As Boolean
        Bluetooth_sende_Daten = Schnittstelle_Bluetooth.Sende_Daten(Daten, Timeout)
    End Function

    Protected Function Bluetooth_sende_Daten(ByVal Daten As Byte(), Optional ByVal Timeout As Integer = -1) As Boolean
        Bluetooth_sende_Daten = Schnittstelle_Bluetooth.Sende_Daten(Daten, Timeout, True)
    End Function

    Protected Sub Bluetooth_Flushbuffer()
        Schnittstelle_Bluetooth.FlushBuffer()
    End Sub

    Protected Function Bluetooth_ist_verbunden() As Boolean
        Bluetooth_ist_verbunden = Schnittstelle_Bluetooth.ist_verbunden()
    End Function

    Private WithEvents _myWarten As ctrlBitteWarten = Nothing

    Public Overridable Function InitialisiereVerbindung() As Boolean
        ' Device ermitteln
        If Parameter.Bluetooth_DeviceName_Disto = String.Empty Then
            If Bluetooth_Geräte_Auswahldialog() <> Windows.Forms.DialogResult.OK Then
                Return False
            Else
                ' An OK result alone is not enough, because the dialog may close without a device
                ' name being stored.
                If Parameter.Bluetooth_DeviceName_Disto = String.Empty Then Return False
            End If
        End If

        ' bluetooth verbinden
        If Not Bluetooth_ist_verbunden() Then
            If Not Bluetooth_Verbindung_Öffnen() Then Return False
        End If
        ' The flag must be set before the thread starts, or the loop in Thread_Daten would end at
        ' its first check.
        Datenthread_aktiv = True
        _Datenthread = New Thread(AddressOf Thread_Daten)
        ' As a background thread it does not keep the process alive on exit.
        _Datenthread.IsBackground = True
        _Datenthread.Start()
        Return True
    End Function

    ''' <summary>
    ''' Shared and without arguments, so it fires for every driver instance, even when the value is
    ''' unchanged; handlers read Messwert from their own driver.
    ''' </summary>
    Public Shared Event Messwert_erhalten()
    Private _Messwert As Double = 0
    Public Property Messwert() As Double
        Get
            Messwert = _Messwert
        End Get
        Set(ByVal value As Double)
            _Messwert = value
            RaiseEvent Messwert_erhalten()
        End Set
    End Property
    ''' <summary>
    ''' Written on the caller's thread and read by the worker loop as its only stop signal.
    ''' </summary>
    Protected Datenthread_aktiv As Boolean
    Private _Datenthread As Thread = Nothing
    Public Property Datenthread() As Thread
        Get
            Datenthread = _Datenthread
        End Get
        Set(ByVal value As Thread)
            _Datenthread = value
        End Set
    End Property
    ''' <summary>
    ''' Empty by default, so a driver that does not override it gets a thread that ends at once.
    ''' </summary>
    Public Overridable Sub Thread_Daten()

    End Sub

    Public Overridable Function SchließeVerbindung() As Boolean
        Try
            ' The flag is cleared first so the loop can exit at its next check. Join waits up to
            ' 5000 ms before Abort, and exceptions are swallowed, so True is returned in every
            ' case.
            If Datenthread_aktiv Then
                If Datenthread IsNot Nothing Then
                    Datenthread_aktiv = False
                    Datenthread.Join(5000)
                    Datenthread.Abort()
                    Datenthread = Nothing
                End If
            End If

            If Bluetooth_ist_verbunden() Then
                Bluetooth_Verbindung_Schließen()
            End If
        Catch ex As Exception

        End Try
        Return True
    End Function

End Class
