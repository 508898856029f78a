' Implements a dialog for choosing the Bluetooth device that belongs to one device kind, testing a
' connection to it and writing the choice into the global Parameter object. The caller sets the
' kind with init_Gerätetyp before the form loads. Load fills the list from the stored parameters.
' A search replaces the list with the results of DiscoverDevices_Thread, which runs on a worker
' thread while the UI thread polls a shared flag. Each list box row has a matching entry at the
' same index in _Bluetooth_Devices, and cmdOK_Click writes the selected entry back. After the
' dialog closes, the caller can read Verbindungstest_fehlgeschlagen to learn whether the last
' connection test failed.
Imports GEO_mobile.Globale_Objekte
Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Tachymeter
Imports NorbeTia.GPS
Imports System.Threading
Public Class frmParameter_Bluetooth

#Region "Deklarationen"
    ''' <summary>
    ''' The device kind decides which Parameter fields are read and written, which discovery path
    ''' cmdSuchen_Click takes and how cmdTest_Click opens a connection.
    ''' </summary>
    Public Enum Gerätetyp
        Tachymeter = 0
        GPS_Antenne = 1
        Tachymeter_per_ALRINOR_LongRangeBT = 2
        Disto = 3
        Disto_per_BluetoothLE = 4
    End Enum
    ''' <summary>
    ''' Stays Tachymeter unless init_Gerätetyp is called before the form loads.
    ''' </summary>
    Private _Gerätetyp As Gerätetyp = Gerätetyp.Tachymeter

    ''' <summary>
    ''' Holds one list entry. Adresse is the value that address matching and classic connection
    ''' tests use. Entries for Tachymeter_per_ALRINOR_LongRangeBT get a BluetoothDeviceInfo built on
    ''' address 0 and keep Adresse at 0, so those entries are matched and stored by Name.
    ''' </summary>
    Private Class TEMP_BluetoothDeviceInfo
        Public BluetoothDeviceInfo As InTheHand.Net.Sockets.BluetoothDeviceInfo = Nothing
        Public Adresse As ULong = 0
        Public Name As String = String.Empty
    End Class
    ''' <summary>
    ''' Runs parallel to lbGefunden.Items: row i of the list box belongs to element i. Every place
    ''' that fills one collection also fills the other in the same order, and the index lookups in
    ''' cmdOK_Click, cmdTest_Click and Letzte_Auswahl_wiederherstellen depend on this.
    ''' </summary>
    Private _Bluetooth_Devices As New List(Of TEMP_BluetoothDeviceInfo)
    ''' <summary>
    ''' Result array written by DiscoverDevices_Thread and read by the UI thread after
    ''' _DiscoverDevices_läuft drops to False. It is Nothing when nothing was found or discovery is
    ''' not supported for the device kind.
    ''' </summary>
    Private _Devices() As TEMP_BluetoothDeviceInfo
    ''' <summary>
    ''' Handshake flag. The UI thread sets it before starting the worker, and the worker clears it
    ''' as its final step, which ends the polling loops in cmdSuchen_Click.
    ''' </summary>
    Private _DiscoverDevices_läuft As Boolean
    ''' <summary>
    ''' Only set when the classic BluetoothClient discovery throws. The worker resets it at the
    ''' start of each run.
    ''' </summary>
    Private _DiscoverDevices_Exception As System.Exception
    ''' <summary>
    ''' Set only by cmdTest_Click, to the inverse of the last test result. Load resets it, so a
    ''' value from an earlier showing does not carry over.
    ''' </summary>
    Private _Verbindungstest_fehlgeschlagen As Boolean = False
#End Region

#Region "Properties"
    ''' <summary>
    ''' Must be called before the form is shown, because Load picks the stored device from
    ''' _Gerätetyp. The serial-number checkbox is shown only for GPS_Antenne.
    ''' </summary>
    Public Sub init_Gerätetyp(ByVal Typ As Gerätetyp)
        _Gerätetyp = Typ
        chkKennungAlsSeriennummer.Visible = _Gerätetyp = Gerätetyp.GPS_Antenne
    End Sub
#End Region

#Region "Form"
    Public Sub New()
        InitializeComponent()
        ' On a portrait screen the list is narrowed by 80 pixels and the buttons are stacked under
        ' it at its new width. OK and Cancel move to fixed positions side by side near the bottom.
        If ist_Hochformat_Bildschirm() Then
            lbGefunden.Width -= 80
            cmdTest.Width = lbGefunden.Width
            cmdSuchen.Location = New Point(cmdTest.Left, cmdTest.Top + 40)
            cmdSuchen.Width = lbGefunden.Width
            cmdOK.Size = New Size(110, 29)
            cmdOK.Location = New Point(5, 288)
            cmdAbbrechen.Size = New Size(110, 29)
            cmdAbbrechen.Location = New Point(125, 288)
            Item2.Height += 50
            chkKennungAlsSeriennummer.Text = "BT-Kennung als Seriennummer"
        End If
    End Sub

    ''' <summary>
    ''' Saves the checkbox state on every close, including Cancel and Escape, and Load reads it back
    ''' from the same key.
    ''' </summary>
    Private Sub frmParameter_Bluetooth_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Funktionen.RegWrite_MIDEVO("Bluetooth", "Kennung_als_Seriennr", If(chkKennungAlsSeriennummer.Checked, "1", "0"))
    End Sub

    ''' <summary>
    ''' Keys the shared key table maps to Tab are turned into a real Tab, keeping Shift for
    ''' backwards movement. F10 acts as OK while OK is enabled. End jumps to OK on the first page
    ''' unless an input field is selected. F1 opens the help text.
    ''' </summary>
    Private Sub frmParameter_Bluetooth_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' A real Tab is excluded so that the Tab sent here is not caught and sent again.
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys((If(e.Shift, "+", "")) & "{TAB}")
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If cmdOK.Enabled = True Then cmdOK_Click(cmdOK, New EventArgs())
        Else
            If e.KeyCode = Keys.End Then
                If DetailView_Eingabefeld_selektiert(DetailView1) Then Exit Sub
                Dim Reiteritem As Integer = DetailView1.CurrentPageIndex
                If Reiteritem = 0 Then
                    cmdOK.Focus()
                End If
                e.Handled = True
            End If
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
                e.Handled = True
                RTF_anzeigen("Parameter_Bluetooth.rtf", Me, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' KeyPreview lets the form's key handlers see keys before the focused control does. The list
    ''' is rebuilt from the parameters stored for the current device kind, giving at most one entry.
    ''' </summary>
    Private Sub frmParameter_Bluetooth_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.KeyPreview = True
        Me.DialogResult = Windows.Forms.DialogResult.None
        Skalieren(Me, 0, 0)

        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

        _Bluetooth_Devices.Clear()
        lbGefunden.Items.Clear()
        _Verbindungstest_fehlgeschlagen = False
        Try
            ' Always true right after the Clear above. The branch is kept inside Try so that a
            ' failure while reading parameters leaves the list empty.
            If lbGefunden.Items.Count = 0 Then
                ' Long-range entries only carry a name, and selection is restored by name in
                ' Letzte_Auswahl_wiederherstellen.
                If _Gerätetyp = Gerätetyp.Tachymeter_per_ALRINOR_LongRangeBT Then
                    If Globale_Objekte.Parameter.TachymeterALRINOR_LongRange_Bluetooth_Device <> String.Empty Then
                        lbGefunden.Items.Add(Globale_Objekte.Parameter.TachymeterALRINOR_LongRange_Bluetooth_Device)
                        Dim b As New TEMP_BluetoothDeviceInfo()
                        b.Name = Globale_Objekte.Parameter.TachymeterALRINOR_LongRange_Bluetooth_Device
                        b.BluetoothDeviceInfo = New InTheHand.Net.Sockets.BluetoothDeviceInfo(New InTheHand.Net.BluetoothAddress(0))
                        b.BluetoothDeviceInfo.DeviceName = Globale_Objekte.Parameter.TachymeterALRINOR_LongRange_Bluetooth_Device
                        _Bluetooth_Devices.Add(b)
                    End If
                ElseIf _Gerätetyp = Gerätetyp.Disto_per_BluetoothLE Then
                    If Globale_Objekte.Parameter.Bluetooth_DeviceName_Disto <> String.Empty Then
                        lbGefunden.Items.Add(Globale_Objekte.Parameter.Bluetooth_DeviceName_Disto)
                        Dim b As New TEMP_BluetoothDeviceInfo()
                        b.Name = Globale_Objekte.Parameter.Bluetooth_DeviceName_Disto
                        b.Adresse = Globale_Objekte.Parameter.Bluetooth_DeviceAddress_Disto
                        _Bluetooth_Devices.Add(b)
                    End If
                ElseIf _Gerätetyp = Gerätetyp.Tachymeter Then
                    If Globale_Objekte.Parameter.Bluetooth_DeviceName_Tachymeter <> String.Empty Then
                        lbGefunden.Items.Add(Globale_Objekte.Parameter.Bluetooth_DeviceName_Tachymeter)
                        Dim b As New TEMP_BluetoothDeviceInfo()
                        b.BluetoothDeviceInfo = New InTheHand.Net.Sockets.BluetoothDeviceInfo(New InTheHand.Net.BluetoothAddress(Globale_Objekte.Parameter.Bluetooth_DeviceAddress_Tachymeter))
                        b.BluetoothDeviceInfo.DeviceName = Globale_Objekte.Parameter.Bluetooth_DeviceName_Tachymeter
                        b.Adresse = Globale_Objekte.Parameter.Bluetooth_DeviceAddress_Tachymeter
                        b.Name = Globale_Objekte.Parameter.Bluetooth_DeviceName_Tachymeter
                        _Bluetooth_Devices.Add(b)
                    End If
                ElseIf _Gerätetyp = Gerätetyp.GPS_Antenne Then
                    ' The stored GPS device is skipped when its name equals the stored Tachymeter
                    ' name. In that case the list starts empty and the user is sent to search.
                    If Globale_Objekte.Parameter.Bluetooth_DeviceName_GPS <> Globale_Objekte.Parameter.Bluetooth_DeviceName_Tachymeter AndAlso Globale_Objekte.Parameter.Bluetooth_DeviceName_GPS <> String.Empty Then
                        lbGefunden.Items.Add(Globale_Objekte.Parameter.Bluetooth_DeviceName_GPS)
                        Dim b As New TEMP_BluetoothDeviceInfo()
                        b.BluetoothDeviceInfo = New InTheHand.Net.Sockets.BluetoothDeviceInfo(New InTheHand.Net.BluetoothAddress(Globale_Objekte.Parameter.Bluetooth_DeviceAddress_GPS))
                        b.BluetoothDeviceInfo.DeviceName = Globale_Objekte.Parameter.Bluetooth_DeviceName_GPS
                        b.Adresse = Globale_Objekte.Parameter.Bluetooth_DeviceAddress_GPS
                        b.Name = Globale_Objekte.Parameter.Bluetooth_DeviceName_GPS
                        _Bluetooth_Devices.Add(b)
                    End If
                ElseIf _Gerätetyp = Gerätetyp.Disto Then
                    If Globale_Objekte.Parameter.Bluetooth_DeviceName_Disto <> String.Empty Then
                        lbGefunden.Items.Add(Globale_Objekte.Parameter.Bluetooth_DeviceName_Disto)
                        Dim b As New TEMP_BluetoothDeviceInfo()
                        b.BluetoothDeviceInfo = New InTheHand.Net.Sockets.BluetoothDeviceInfo(New InTheHand.Net.BluetoothAddress(Globale_Objekte.Parameter.Bluetooth_DeviceAddress_Disto))
                        b.BluetoothDeviceInfo.DeviceName = Globale_Objekte.Parameter.Bluetooth_DeviceName_Disto
                        b.Adresse = Globale_Objekte.Parameter.Bluetooth_DeviceAddress_Disto
                        b.Name = Globale_Objekte.Parameter.Bluetooth_DeviceName_Disto
                        _Bluetooth_Devices.Add(b)
                    End If
                End If
            End If
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
            ' On any failure the list box is emptied, so the focus logic below treats the dialog
            ' as having no stored device.
            lbGefunden.Items.Clear()
        End Try
        ' With no entry the search button gets focus. Otherwise the stored device is selected,
        ' which also enables OK and Test through SelectedIndexChanged.
        If lbGefunden.Items.Count = 0 Then
            cmdSuchen.Focus()
        Else
            Letzte_Auswahl_wiederherstellen()
            cmdAbbrechen.Focus()
        End If

        chkKennungAlsSeriennummer.Checked = RegRead_MIDEVO("Bluetooth", "Kennung_als_Seriennr", "0") = "1"
    End Sub

    ''' <summary>
    ''' Escape cancels and Enter acts on the focused control. From the list, Enter moves to OK only
    ''' when a row is selected. The letters v and s start a test or a search, in either case.
    ''' </summary>
    Private Sub frmParameter_Bluetooth_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = ChrW(Keys.Escape) AndAlso cmdAbbrechen.Enabled = True Then
            cmdAbbrechen_Click(cmdAbbrechen, Nothing)
        End If
        If e.KeyChar = ChrW(13) Then
            If lbGefunden.Focused Then
                If lbGefunden.SelectedIndex >= 0 Then
                    cmdOK.Focus()
                End If
            ElseIf cmdOK.Focused Then
                cmdOK_Click(cmdOK, Nothing)
            ElseIf cmdAbbrechen.Focused Then
                cmdAbbrechen_Click(cmdAbbrechen, Nothing)
            End If
        End If
        If Char.ToLower(e.KeyChar) = "v" Then
            e.Handled = True
            cmdTest_Click(cmdTest, New EventArgs())
        End If
        If Char.ToLower(e.KeyChar) = "s" Then
            e.Handled = True
            cmdSuchen_Click(cmdSuchen, New EventArgs)
        End If
    End Sub
#End Region

#Region "Click"
    ''' <summary>
    ''' Without a selection nothing is written, but the dialog still closes with OK.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If lbGefunden.Items.Count > 0 AndAlso lbGefunden.SelectedIndex >= 0 Then
            If _Gerätetyp = Gerätetyp.Tachymeter Then
                Globale_Objekte.Parameter.Bluetooth_DeviceAddress_Tachymeter = _Bluetooth_Devices(lbGefunden.SelectedIndex).Adresse
                Globale_Objekte.Parameter.Bluetooth_DeviceName_Tachymeter = _Bluetooth_Devices(lbGefunden.SelectedIndex).Name
            ElseIf _Gerätetyp = Gerätetyp.GPS_Antenne Then
                Globale_Objekte.Parameter.Bluetooth_DeviceAddress_GPS = _Bluetooth_Devices(lbGefunden.SelectedIndex).Adresse
                Globale_Objekte.Parameter.Bluetooth_DeviceName_GPS = _Bluetooth_Devices(lbGefunden.SelectedIndex).Name
            ElseIf _Gerätetyp = Gerätetyp.Disto_per_BluetoothLE OrElse _Gerätetyp = Gerätetyp.Disto Then
                Globale_Objekte.Parameter.Bluetooth_DeviceAddress_Disto = _Bluetooth_Devices(lbGefunden.SelectedIndex).Adresse
                Globale_Objekte.Parameter.Bluetooth_DeviceName_Disto = _Bluetooth_Devices(lbGefunden.SelectedIndex).Name
            ElseIf _Gerätetyp = Gerätetyp.Tachymeter_per_ALRINOR_LongRangeBT Then
                ' For the long-range kind only the displayed name is stored, never an address.
                Globale_Objekte.Parameter.TachymeterALRINOR_LongRange_Bluetooth_Device = lbGefunden.Items.Item(lbGefunden.SelectedIndex).ToString
            End If
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Clears both parallel collections and then fills them again from a discovery run. The wait
    ''' control and wait cursor stay up until all paths finish, including the classic retry and the
    ''' restore of the adapter state.
    ''' </summary>
    Private Sub cmdSuchen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSuchen.Click
        Dim warte_Thread As System.Threading.Thread
        Dim suche_Thread As System.Threading.Thread
        Dim erster_Durchlauf As Boolean
        Dim mehrfach_gefunden As Boolean
        Cursor_Waitcursor()
        Using warten As New ctrlBitteWarten
            warten.Starten(Me, 0, "suche Geräte...", "Bitte warten...", True, False)
            _Bluetooth_Devices.Clear()
            lbGefunden.Items.Clear()
            ' The long-range kind uses the separate long-range interface through the same worker
            ' method, and activation of the normal Bluetooth adapter is skipped.
            If _Gerätetyp = Gerätetyp.Tachymeter_per_ALRINOR_LongRangeBT Then
                _DiscoverDevices_läuft = True
                warte_Thread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf DiscoverDevices_Thread))
                warte_Thread.IsBackground = True
                warte_Thread.Start()
                ' Polling every 50 ms with DoEvents keeps the form painting while the worker runs.
                ' The shared fields are read only after the worker clears the flag.
                While _DiscoverDevices_läuft = True
                    System.Threading.Thread.Sleep(50)
                    Application.DoEvents()
                End While
                If _DiscoverDevices_Exception IsNot Nothing Then
                    Fehlerdialog(_DiscoverDevices_Exception, "Fehler bei der Gerätesuche (ALRINOR Long Range-Bluetooth)!")
                End If
                If _Devices IsNot Nothing Then
                    For Each dev In _Devices
                        lbGefunden.Items.Add(dev.Name)
                        _Bluetooth_Devices.Add(dev)
                    Next
                End If
                If lbGefunden.Items.Count > 0 Then
                    lbGefunden.Focus()
                    Letzte_Auswahl_wiederherstellen()
                Else
                    Messagebox_mit_Standardbuttons_anzeigen("Keine kompatiblen Long Range-Bluetooth-Geräte in der Umgebung gefunden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    cmdSuchen.Focus()
                End If
            ElseIf _Gerätetyp = Gerätetyp.Disto_per_BluetoothLE Then
                _DiscoverDevices_läuft = True
                warte_Thread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf DiscoverDevices_Thread))
                warte_Thread.IsBackground = True
                warte_Thread.Start()
                While _DiscoverDevices_läuft = True
                    System.Threading.Thread.Sleep(50)
                    Application.DoEvents()
                End While
                If _DiscoverDevices_Exception IsNot Nothing Then
                    Fehlerdialog(_DiscoverDevices_Exception, "Fehler bei der Gerätesuche (Bluetooth 4.0)!")
                End If
                If _Devices IsNot Nothing Then
                    For Each dev In _Devices
                        lbGefunden.Items.Add(dev.Name)
                        _Bluetooth_Devices.Add(dev)
                    Next
                End If
                If lbGefunden.Items.Count > 0 Then
                    lbGefunden.Focus()
                    Letzte_Auswahl_wiederherstellen()
                Else
                    Messagebox_mit_Standardbuttons_anzeigen("Keine kompatiblen Bluetooth 4.0 - Geräte in der Umgebung gefunden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    cmdSuchen.Focus()
                End If
            Else
                ' Classic discovery runs only if the adapter can be activated, and the adapter
                ' state is restored afterwards in either case.
                If Globale_Objekte.Schnittstelle_Bluetooth.Bluetooth_Aktivieren() Then
                    erster_Durchlauf = False
                    ' If any discovered name contains more than one colon, the search waits 2.5
                    ' seconds and runs exactly once more, and the second result is kept. For
                    ' example, a first pass that returns such a name sets mehrfach_gefunden,
                    ' sleeps, sets erster_Durchlauf to True, and the next pass exits at the check
                    ' below. An exception ends the loop at once.
                    Do
                        _DiscoverDevices_läuft = True
                        suche_Thread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf DiscoverDevices_Thread))
                        suche_Thread.IsBackground = True
                        suche_Thread.Start()
                        While _DiscoverDevices_läuft = True
                            System.Threading.Thread.Sleep(50)
                            Application.DoEvents()
                        End While
                        If _DiscoverDevices_Exception IsNot Nothing Then
                            Fehlerdialog(_DiscoverDevices_Exception, "Fehler bei der Gerätesuche (Bluetooth)!")
                            Exit Do
                        Else
                            If erster_Durchlauf Then
                                Exit Do
                            End If
                            mehrfach_gefunden = False
                            For i = 0 To _Devices.Length - 1
                                If Global.NorbeTia.Basis.Funktionen.String_Zeichenhäufigkeit(_Devices(i).Name, ":"c) > 1 Then
                                    mehrfach_gefunden = True
                                    Exit For
                                End If
                            Next
                            If Not mehrfach_gefunden Then Exit Do
                            System.Threading.Thread.Sleep(2500)
                            Application.DoEvents()
                            erster_Durchlauf = True
                        End If
                    Loop
                    If _Devices IsNot Nothing Then
                        For Each dev In _Devices
                            lbGefunden.Items.Add(dev.Name)
                            _Bluetooth_Devices.Add(dev)
                        Next
                    End If
                    If lbGefunden.Items.Count > 0 Then
                        lbGefunden.Focus()
                        Letzte_Auswahl_wiederherstellen()
                    Else
                        Messagebox_mit_Standardbuttons_anzeigen("Keine Bluetooth-Geräte in der Umgebung gefunden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                        cmdSuchen.Focus()
                    End If
                Else
                    cmdSuchen.Focus()
                End If
                ' Runs after both a successful and a failed activation, so the adapter returns to
                ' its state from before the search.
                Globale_Objekte.Schnittstelle_Bluetooth.Bluetooth_Status_wiederherstellen()
            End If
            warten.Stoppen()
        End Using
        Cursor_Default()
    End Sub
    ''' <summary>
    ''' Runs on the background thread and communicates only through _Devices,
    ''' _DiscoverDevices_Exception and the flag.
    ''' </summary>
    Private Sub DiscoverDevices_Thread()
        _DiscoverDevices_läuft = True
        _DiscoverDevices_Exception = Nothing

        If _Gerätetyp = Gerätetyp.Tachymeter_per_ALRINOR_LongRangeBT Then
            ' Each name from the long-range search becomes one entry with address 0. An empty
            ' result yields Nothing instead of an empty array.
            Dim devices As List(Of String) = Globale_Objekte.Schnittstelle_ALRINOR_LongRange_Bluetooth.Suche_Bluetooth_Devices
            Dim dev As TEMP_BluetoothDeviceInfo
            If devices.Count > 0 Then
                ReDim _Devices(devices.Count - 1)
                For i = 0 To devices.Count - 1
                    dev = New TEMP_BluetoothDeviceInfo
                    dev.BluetoothDeviceInfo = New InTheHand.Net.Sockets.BluetoothDeviceInfo(New InTheHand.Net.BluetoothAddress(0))
                    dev.Name = devices.Item(i)
                    dev.BluetoothDeviceInfo.DeviceName = dev.Name
                    _Devices(i) = dev
                Next
            Else
                _Devices = Nothing
            End If
        Else
            If _Gerätetyp = Gerätetyp.Disto_per_BluetoothLE Then
                _Devices = Nothing
            Else
                Using cli As New InTheHand.Net.Sockets.BluetoothClient
                    Dim btDevices As InTheHand.Net.Sockets.BluetoothDeviceInfo() = Nothing
                    Try
                        ' Asks the classic stack for up to 16 devices. A failure is stored for the
                        ' UI thread to show, and btDevices stays Nothing.
                        btDevices = cli.DiscoverDevices(16, True, True, True, True)
                    Catch ex As Exception
                        _DiscoverDevices_Exception = ex
                    End Try
                    If btDevices IsNot Nothing Then
                        ' When discovery returns an empty array, ReDim with -1 creates an empty
                        ' _Devices, so the list stays empty and the "none found" message appears.
                        ReDim _Devices(btDevices.Length - 1)
                        Dim dev As TEMP_BluetoothDeviceInfo
                        For i = 0 To btDevices.Length - 1
                            dev = New TEMP_BluetoothDeviceInfo
                            dev.BluetoothDeviceInfo = btDevices(i)
                            ' The 64-bit address is stored in the ULong Adresse field, and
                            ' cmdOK_Click copies that value into the parameters.
                            dev.Adresse = btDevices(i).DeviceAddress.ToInt64
                            dev.Name = btDevices(i).DeviceName
                            _Devices(i) = dev
                        Next
                    Else
                        _Devices = Nothing
                    End If
                    ' Closes the underlying socket and the client before Using disposes it.
                    cli.Client.Close()
                    cli.Close()
                End Using
            End If
        End If
        ' Must be the last step, because the UI thread reads _Devices and
        ' _DiscoverDevices_Exception as soon as this flag turns False.
        _DiscoverDevices_läuft = False
    End Sub

    ''' <summary>
    ''' Selects the row that matches the stored device, or the first row if none matches. The
    ''' long-range kind matches on the stored name. The other kinds match on the stored address, but
    ''' Disto_per_BluetoothLE loads no address here, so adresse stays 0 and only a row whose Adresse
    ''' is 0 can match.
    ''' </summary>
    Private Sub Letzte_Auswahl_wiederherstellen()
        If lbGefunden.Items.Count > 0 Then
            If _Gerätetyp <> Gerätetyp.Tachymeter_per_ALRINOR_LongRangeBT Then
                Dim adresse As ULong
                If _Gerätetyp = Gerätetyp.Tachymeter Then
                    adresse = Globale_Objekte.Parameter.Bluetooth_DeviceAddress_Tachymeter
                ElseIf _Gerätetyp = Gerätetyp.GPS_Antenne Then
                    adresse = Globale_Objekte.Parameter.Bluetooth_DeviceAddress_GPS
                ElseIf _Gerätetyp = Gerätetyp.Disto Then
                    adresse = Globale_Objekte.Parameter.Bluetooth_DeviceAddress_Disto
                End If
                ' The first row is the fallback. For example, with three found devices and a
                ' stored address that matches none of them, index 0 stays selected.
                lbGefunden.SelectedIndex = 0
                For i As Integer = 0 To lbGefunden.Items.Count - 1
                    If _Bluetooth_Devices(i).Adresse = adresse Then
                        lbGefunden.SelectedIndex = i
                        Exit For
                    End If
                Next
            Else
                lbGefunden.SelectedIndex = 0
                For i As Integer = 0 To lbGefunden.Items.Count - 1
                    If _Bluetooth_Devices(i).Name = Globale_Objekte.Parameter.TachymeterALRINOR_LongRange_Bluetooth_Device Then
                        lbGefunden.SelectedIndex = i
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a connection to the selected device and closes it again, and shows the result in a
    ''' message box. Disto_per_BluetoothLE is never actually tested and always reports failure,
    ''' together with a note about pairing.
    ''' </summary>
    Private Sub cmdTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTest.Click
        Try
            If lbGefunden.SelectedIndex <= -1 Then Exit Sub
            Dim result As Boolean
            Dim b_adresse As InTheHand.Net.BluetoothAddress
            If _Gerätetyp = Gerätetyp.Tachymeter_per_ALRINOR_LongRangeBT Then
                ' The long-range interface opens by the displayed name, and the form is passed
                ' along.
                result = Globale_Objekte.Schnittstelle_ALRINOR_LongRange_Bluetooth.Öffnen(lbGefunden.SelectedItem, Me)
                Globale_Objekte.Schnittstelle_ALRINOR_LongRange_Bluetooth.Schließen()
            ElseIf _Gerätetyp = Gerätetyp.Disto_per_BluetoothLE Then
                result = False
            Else
                Dim scho As Boolean
                b_adresse = New InTheHand.Net.BluetoothAddress(_Bluetooth_Devices(lbGefunden.SelectedIndex).Adresse)
                scho = False
                If Not scho Then
                    ' After a successful open, the connection is held for one second before it is
                    ' closed.
                    result = Globale_Objekte.Schnittstelle_Bluetooth.Öffnen(b_adresse, _Bluetooth_Devices(lbGefunden.SelectedIndex).Name, "", 10000)
                    If result Then System.Threading.Thread.Sleep(1000)
                    Globale_Objekte.Schnittstelle_Bluetooth.Schließen()
                End If
            End If
            ' The caller reads this through Verbindungstest_fehlgeschlagen after the dialog
            ' closes.
            _Verbindungstest_fehlgeschlagen = Not result
            Dim zusatztext As String = String.Empty
            If _Gerätetyp = Gerätetyp.Disto_per_BluetoothLE Then
                zusatztext = "Bitte stellen Sie für eine reibungslose Funktion auch sicher, dass das Gerät über die Bluetootheinstellungen in der Windows-Systemsteuerung gekoppelt wurde."
            End If
            If result Then
                Messagebox_mit_Standardbuttons_anzeigen("Verbindungstest erfolgreich!" & If(zusatztext = String.Empty, "", System.Environment.NewLine & System.Environment.NewLine & zusatztext), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Else
                Messagebox_mit_Standardbuttons_anzeigen("Verbindung konnte nicht aufgebaut werden!" & If(zusatztext = String.Empty, "", System.Environment.NewLine & System.Environment.NewLine & zusatztext), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            End If
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' False until a test fails. The flag shows only the outcome of the latest test run while the
    ''' dialog was open.
    ''' </summary>
    Public ReadOnly Property Verbindungstest_fehlgeschlagen As Boolean
        Get
            Return _Verbindungstest_fehlgeschlagen
        End Get
    End Property

    ''' <summary>
    ''' OK and Test are enabled only while a row is selected. This also runs on LostFocus, so the
    ''' buttons stay in line with the selection when it is set in code.
    ''' </summary>
    Private Sub lbGefunden_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbGefunden.SelectedIndexChanged, lbGefunden.LostFocus
        cmdOK.Enabled = lbGefunden.SelectedIndex >= 0
        cmdTest.Enabled = lbGefunden.SelectedIndex >= 0
    End Sub

#End Region

End Class
