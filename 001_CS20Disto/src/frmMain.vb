' Runs as a hidden form that reacts to global hotkeys from a keyboard hook, drives a laser
' distance meter through AlrinorCS20Disto, and types results into whatever window has focus. F7
' alternates between switching the laser on and taking a measurement. The measurement runs on a
' background thread while the UI thread polls a completion flag, then adds the configured
' reference offset, rounds, and sends the text with SendKeys. F8 shows the same form as a settings
' dialog for the reference point and decimal places, which are saved through Einstellungen. Errors
' beep and are appended to a log file in the Parameter folder.
Option Explicit On
Option Strict On

Imports System.Math
Imports System.Reflection.Assembly
Imports System.Reflection.Binder
Imports System.IO
Imports System.Threading
Imports OpenNETCF.Windows.Forms
Imports OpenNETCF.Win32

Public Class frmMain

    Private Delegate Sub StartDistoEventHandler()
    Private Delegate Sub StartEinstellungenEventHandler()

    Private _Offset_Vorne As Double
    Private _Offset_Mitte As Double
    Private _Offset_Hinten As Double
    ''' <summary>
    ''' The first Activated event hides the form, so the program starts invisible and only listens
    ''' to the hook.
    ''' </summary>
    Private _FirstActivation As Boolean = True

    Private Event StartDisto As StartDistoEventHandler
    Private Event StartEinstellungen As StartEinstellungenEventHandler
    ''' <summary>
    ''' The hook is enabled in the constructor and keeps delivering keys while the form is hidden.
    ''' </summary>
    Public WithEvents KeyHook As New KeyboardHook

    ''' <summary>
    ''' When True, the next F7 press only switches the laser on. When False, it takes a measurement.
    ''' Disto flips it after every press, including failed ones.
    ''' </summary>
    Private _Laser As Boolean = True

    ''' <summary>
    ''' These fields are written by DistoThread and read by Disto only after
    ''' _DistoThreadAbgeschlossen becomes True, so the worker must set that flag last.
    ''' </summary>
    Private _DistoThreadAbgeschlossen As Boolean = False
    Private _DistoThreadReturnCode As Integer = 0
    Private _DistoThreadException As Exception = Nothing
    Private _DistoThreadSlopeDistance As Double = 0.0
    Private _DistoThreadInclination As Double = 0.0
    ''' <summary>
    ''' Guards against re-entry, because the DoEvents calls inside Disto can dispatch another hotkey
    ''' event while a measurement is pending.
    ''' </summary>
    Private _DistoLaeuft As Boolean = False


    Public Shared Sub Main()
        Application.Run(My.Forms.frmMain)
    End Sub

    Public Sub New()
        MyBase.new()

        'Dieser Aufruf ist erforderlich für den Designer.
        InitializeComponent()
        ' The laser is switched off at start, so the first F7 press, with _Laser True, turns it
        ' on.
        AlrinorCS20Disto.SwitchLaser(False)

        'Add any initialization after the InitializeComponent() call.
        Einstellungen.Laden()

        ' Settings must be loaded first because the labels embed the offsets. For example,
        ' Offset_Vorne 0.12345 becomes "0.123m", with the decimal separator taken from the current
        ' culture.
        rbVorne.Text = rbVorne.Text.Replace("@offset@", Math.Round(Einstellungen.Offset_Vorne, 3) & "m")
        rbMitte.Text = rbMitte.Text.Replace("@offset@", Math.Round(Einstellungen.Offset_Mitte, 3) & "m")
        rbHinten.Text = rbHinten.Text.Replace("@offset@", Math.Round(Einstellungen.Offset_Hinten, 3) & "m")

        Me.KeyHook.Enabled = True
        AddHandler Me.StartDisto, AddressOf Disto
        AddHandler Me.StartEinstellungen, AddressOf Einstellungen_anzeigen
    End Sub

    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If Me._FirstActivation Then
            Me.Hide()
            Me._FirstActivation = False
        End If
    End Sub

    Private Sub KeyHook_KeyDetected(ByVal keyMessage As WM, ByVal keyData As KeyData) Handles KeyHook.KeyDetected

        ' Only key-up is handled, so auto-repeated key-down messages from a held key do not start
        ' several actions.
        If keyMessage = WM.KEYUP Then

            ' button detect code goes here 
            Select Case keyData.KeyCode
                Case Keys.F7
                    If Me.Visible = False Then
                        ' While the settings dialog is open (visible and TopMost), both hotkeys
                        ' are ignored.
                        If Me.TopMost Then Exit Sub
                        RaiseEvent StartDisto()
                    End If

                Case Keys.F8
                    If Me.Visible = False Then
                        If Me.TopMost Then Exit Sub
                        RaiseEvent StartEinstellungen()
                    End If

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Switching the laser off and resetting _Laser means the first F7 after the dialog aims again
    ''' before measuring. Any stored decimal count other than 1 or 2 is shown as 3.
    ''' </summary>
    Private Sub Einstellungen_anzeigen()
        AlrinorCS20Disto.SwitchLaser(False)
        Me._Laser = True

        Select Case Einstellungen.Referenz
            Case Einstellungen.eReferenz.Vorne
                rbVorne.Checked = True

            Case Einstellungen.eReferenz.Mitte
                rbMitte.Checked = True

            Case Else
                rbHinten.Checked = True

        End Select
        Select Case Einstellungen.Nachkommastellen
            Case 1 : rbNK1.Checked = True
            Case 2 : rbNK2.Checked = True
            Case Else : rbNK3.Checked = True
        End Select

        Me.Form_zentrieren(Me)
        Me.TopMost = True
        Me.Show()
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Example: a 240x320 screen and a 200x100 form give the location (20, 110).
    ''' </summary>
    Private Sub Form_zentrieren(ByRef frm As Form)
        Dim bounds As Drawing.Rectangle
        bounds = Screen.PrimaryScreen.Bounds
        frm.Location = New System.Drawing.Point(CInt(bounds.Width / 2 - frm.Width / 2), _
                                          CInt(bounds.Height / 2 - frm.Height / 2))
    End Sub

    Private Sub Disto()

        ' Ignores a hotkey press that arrives while a measurement is still running.
        If Me._DistoLaeuft Then Exit Sub
        Me._DistoLaeuft = True

        Try
            ' The first press of a pair only switches the laser on. The GoTo skips the measurement
            ' but still reaches the toggle at the end of the method.
            If _Laser = True Then

                Dim ReturnCode As Integer
                ReturnCode = AlrinorCS20Disto.SwitchLaser(True)
                If ReturnCode = 0 Then

                Else
                    Fehlermeldung(ReturnCode)
                End If

                'Es wird nur der Laser eingeschaltet;
                'danach sofort abbrechen!
                GoTo Ende_Disto_Sub

            End If

            Using frm As New frmMessung
                Form_zentrieren(frm)
                frm.Show()
                ' DoEvents lets the progress form paint before the blocking work starts.
                Application.DoEvents()

                Dim messThread As Thread

                ' The flag is cleared before the thread starts, so the wait loop cannot see a
                ' stale True from the previous run.
                Me._DistoThreadAbgeschlossen = False
                messThread = New Thread(New System.Threading.ThreadStart(AddressOf DistoThread))
                messThread.IsBackground = True
                messThread.Start()

                ' Polling every 50 ms keeps the UI pumping messages while the device works.
                While Me._DistoThreadAbgeschlossen = False
                    Thread.Sleep(50)
                    Application.DoEvents()
                End While

                Dim SlopeDistance As Double
                Dim Neigung As Double
                Dim messReturnCode As Integer

                SlopeDistance = Me._DistoThreadSlopeDistance
                Neigung = Me._DistoThreadInclination
                messReturnCode = Me._DistoThreadReturnCode

                ' A worker exception is rethrown here so the Catch below logs it. In that case no
                ' error text is shown and nothing is typed, and Using still disposes the progress
                ' form.
                If Me._DistoThreadException IsNot Nothing Then
                    Throw Me._DistoThreadException
                End If

                If Me._DistoThreadReturnCode <> 0 Then
                    Fehlermeldung(Me._DistoThreadReturnCode)
                End If

                frm.Close()

                If messReturnCode = 0 Then
                    Dim Messung As String

                    Dim offset As Double
                    ' Case Else covers Hinten and any other stored value.
                    Select Case Einstellungen.Referenz
                        Case Einstellungen.eReferenz.Vorne
                            offset = Einstellungen.Offset_Vorne

                        Case Einstellungen.eReferenz.Mitte
                            offset = Einstellungen.Offset_Mitte

                        Case Else
                            offset = Einstellungen.Offset_Hinten

                    End Select

                    ' Example: a distance of 2.3456 with offset 0.1 and 2 decimals rounds 2.4456
                    ' to 2.45, formatted with "0.00". The separator follows the current culture.
                    Messung = Format(Math.Round(SlopeDistance + offset, Einstellungen.Nachkommastellen), "0." & New String("0"c, Einstellungen.Nachkommastellen)).Trim
                    If Messung.StartsWith(",") Then Messung = "0" & Messung
                    ' The form is hidden, so the keystrokes go to the focused application.
                    OpenNETCF.Windows.Forms.SendKeys.Send(Messung)
                    Application.DoEvents()

                End If

            End Using

Ende_Disto_Sub:

        Catch ex As Exception
            ' Every failure only beeps and logs. Execution continues below, so the flags are still
            ' reset and the next hotkey works.
            Beep()
            Fehler_Log_Datei_schreiben(ex, "Fehler bei der Messung")
        End Try

        ' After a laser-on press, the next press measures. After a measurement, which switches the
        ' laser off in DistoThread, the next press aims again.
        Me._Laser = Not _Laser
        Me._DistoLaeuft = False

    End Sub

    ''' <summary>
    ''' Runs on the background thread. The outputs are reset first, so values from an earlier run
    ''' are never reported.
    ''' </summary>
    Private Sub DistoThread()
        Me._DistoThreadReturnCode = 0
        Me._DistoThreadException = Nothing
        Me._DistoThreadSlopeDistance = 0.0
        Me._DistoThreadInclination = 0.0

        Try
            Me._DistoThreadReturnCode = AlrinorCS20Disto.DoMeasure(Me._DistoThreadSlopeDistance, Me._DistoThreadInclination)

        Catch ex As Exception
            ' A return code still at 0 is set to -1, so Disto treats the run as failed.
            If Me._DistoThreadReturnCode = 0 Then Me._DistoThreadReturnCode = -1
            Me._DistoThreadException = ex
        End Try

        ' The laser is switched off whether or not the measurement succeeded. The completion flag
        ' is set last, so all result fields are written before Disto reads them.
        AlrinorCS20Disto.SwitchLaser(False)
        Me._DistoThreadAbgeschlossen = True
    End Sub

    ''' <summary>
    ''' Code 0 means success and is ignored. Other codes are translated to a text and logged
    ''' together with a new InvalidOperationException. That exception was never thrown, so it has no
    ''' stack trace and the log gets a blank line instead.
    ''' </summary>
    Private Sub Fehlermeldung(ByVal Fehlercode As Integer)
        If Fehlercode = 0 Then Exit Sub

        Dim s As String = String.Empty
        Select Case Fehlercode
            Case AlrinorCS20Disto.eFehlercode.Error_APD_Adjust : s = "APD can't be adjusted to reference signal"
            Case AlrinorCS20Disto.eFehlercode.Error_APD_Break : s = "APD reaches break"
            Case AlrinorCS20Disto.eFehlercode.Error_BGND_Light : s = "Too much background light"
            Case AlrinorCS20Disto.eFehlercode.Error_COMM_Fail : s = "Serial communication failed"
            Case AlrinorCS20Disto.eFehlercode.Error_FLASH_Config : s = "Flash configuration error"
            Case AlrinorCS20Disto.eFehlercode.Error_Invalid : s = "Bad command or no permission"
            Case AlrinorCS20Disto.eFehlercode.Error_Laser : s = "Laser error"
            Case AlrinorCS20Disto.eFehlercode.Error_Oscillator : s = "Oscillator ASIC doesn't work"
            Case AlrinorCS20Disto.eFehlercode.Error_PHASE_Mismatch : s = "The coarse phases 3,4,5,6 don't match"
            Case AlrinorCS20Disto.eFehlercode.Error_SIGNAL_High : s = "Signal too high"
            Case AlrinorCS20Disto.eFehlercode.Error_SIGNAL_Low : s = "Signal too low or distance not in range"
            Case AlrinorCS20Disto.eFehlercode.Error_SIGNAL_Ref : s = "Reference signal out of range"
            Case AlrinorCS20Disto.eFehlercode.Error_TEMP_High : s = "Temperature too high"
            Case AlrinorCS20Disto.eFehlercode.Error_TEMP_Low : s = "Temperature too low"
            Case Else : s = "Unbekannter Fehler."
        End Select

        Beep()
        Fehler_Log_Datei_schreiben(New InvalidOperationException, "Fehlercode " & Fehlercode & ": " & s)
    End Sub

    Private Shared _ProgrammPfad_CACHE As String
    ''' <summary>
    ''' The path is computed once and cached. Concurrent first calls would simply compute the same
    ''' value twice.
    ''' </summary>
    Public Shared ReadOnly Property ProgrammPfad() As String
        Get
            If _ProgrammPfad_CACHE IsNot Nothing Then Return _ProgrammPfad_CACHE

            Dim pfad As String = Path.GetDirectoryName(GetExecutingAssembly.Location)
            _ProgrammPfad_CACHE = pfad
            Return pfad
        End Get
    End Property

    Private Shared _ParameterPfad_CACHE As String
    Public Shared ReadOnly Property ParameterPfad() As String
        Get
            If _ParameterPfad_CACHE IsNot Nothing Then Return _ParameterPfad_CACHE

            Dim pfad As String

            ' The Parameter folder is created on first access, so writing the log never fails for
            ' lack of a directory.
            pfad = Path.Combine(ProgrammPfad, "Parameter\")
            If Not Directory.Exists(pfad) Then Directory.CreateDirectory(pfad)

            _ParameterPfad_CACHE = pfad
            Return pfad

        End Get
    End Property

    ''' <summary>
    ''' Each entry is appended, and the file stays shared for read and write. Any failure while
    ''' writing is swallowed, so logging never throws back into the measurement code. Each close and
    ''' dispose is wrapped separately, so one failing does not skip the others.
    ''' </summary>
    Public Shared Sub Fehler_Log_Datei_schreiben(ByVal ex_Log As Exception, Optional ByVal InfoText As String = "")
        Dim Stream As FileStream = Nothing
        Dim Writer As StreamWriter = Nothing
        Dim FilePath As String = Path.Combine(ParameterPfad, "MideVo_Fehlerlog.txt")
        Try
            Stream = New FileStream(FilePath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
            Writer = New StreamWriter(Stream, System.Text.Encoding.Default)
            Writer.AutoFlush = True

            ' The timestamp is written with minute precision, for example "05.03.2021 14:07 Uhr".
            Writer.WriteLine(Format(Now(), "dd.MM.yyyy HH:mm") & " Uhr")
            Writer.WriteLine("Fehler im Hintergrundprozess '" & "Alrinor CS20Disto" & "'")
            Writer.WriteLine("Version: " & GetExecutingAssembly.GetName.Version.ToString())
            If InfoText <> "" Then Writer.WriteLine("Info: " & InfoText)
            Writer.WriteLine("Fehlerbeschreibung (LOG): " & ex_Log.Message)
            If ex_Log.StackTrace IsNot Nothing AndAlso ex_Log.StackTrace.Trim <> "" Then
                Writer.WriteLine("StackTrace:")
                Writer.WriteLine(ex_Log.StackTrace)
            Else
                Writer.WriteLine()
            End If
            Writer.WriteLine()

        Catch savEx As Exception
            'Fehler beim Erstellen des Logs
            '-> ignorieren
        End Try

        If Writer IsNot Nothing Then
            Try : Writer.Close() : Catch : End Try
            Try : Writer.Dispose() : Catch : End Try
        End If
        If Stream IsNot Nothing Then
            Try : Stream.Close() : Catch : End Try
            Try : Stream.Dispose() : Catch : End Try
        End If
    End Sub


    ''' <summary>
    ''' Unchecked combinations fall through to Hinten and 3 decimals. After saving, TopMost is
    ''' cleared and the form hidden, which makes both hotkeys active again.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        '-> Einstellung übernehmen:
        If Me.rbVorne.Checked Then
            Einstellungen.Referenz = Einstellungen.eReferenz.Vorne
        ElseIf Me.rbMitte.Checked Then
            Einstellungen.Referenz = Einstellungen.eReferenz.Mitte
        Else
            Einstellungen.Referenz = Einstellungen.eReferenz.Hinten
        End If
        '-> Einstellung übernehmen:
        If Me.rbNK1.Checked Then
            Einstellungen.Nachkommastellen = 1
        ElseIf Me.rbNK2.Checked Then
            Einstellungen.Nachkommastellen = 2
        Else
            Einstellungen.Nachkommastellen = 3
        End If

        Einstellungen.Speichern()

        Me.TopMost = False
        Me.SendToBack()
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Settings stay unchanged. Einstellungen_anzeigen reloads the radio buttons from the stored
    ''' values the next time the dialog opens.
    ''' </summary>
    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        Me.TopMost = False
        Me.SendToBack()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Escape and Enter reuse the button handlers. Marking the key as handled stops the default
    ''' processing.
    ''' </summary>
    Private Sub frmEinstellungen_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            'ohne Speichern verlassen
            Call cmdAbbrechen_Click(Nothing, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Enter Then
            Call cmdOK_Click(Nothing, Nothing)
            e.Handled = True
        End If

    End Sub

End Class
