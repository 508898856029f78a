' Shows a modal-looking "please wait" box on top of a form or centered on screen, with a title, an
' info text, a progress bar and an optional cancel button. Callers open it with Starten, advance
' it with PerformStep, poll ist_abgebrochen and close it with Stoppen. In marquee mode a
' background thread asks the UI thread every 200 ms to repaint, so the animation keeps moving
' while the caller's work blocks the UI thread. The refresh thread and its _Aktualisieren_aktiv
' flag are shared by the start and stop methods, and each start first stops any earlier thread.
Imports System.Threading

Public Class ctrlBitteWarten

    Private _Thread_Refresh_Marquee As Thread

    Private _ist_Abbruch_möglich As Boolean
    Private _ist_abgebrochen As Boolean

    Private ReadOnly Property ist_Abbruch_möglich() As Boolean
        Get
            Return _ist_Abbruch_möglich
        End Get
    End Property

    Public ReadOnly Property ist_abgebrochen() As Boolean
        Get
            Return _ist_abgebrochen
        End Get
    End Property

    ''' <param name="ParentForm">Form auf der die BitteWartenBox aufgepoppt werden soll (dort wird sie zentriert); bei Nothing (alte Version) wird BitteWarten-Box zentriert auf dem Bildschirm angezeigt</param>
    Public Sub Starten(ByRef ParentForm As Form, ByVal Anzahl_Schritte As Integer, Optional ByVal Text_Überschrift As String = "", _
                Optional ByVal Text_Info As String = "Bitte warten...", _
                Optional ByVal Marquee As Boolean = False, Optional ByVal Abbruch_möglich As Boolean = False)

        ' Clear the cancel flag so that a cancel from an earlier run does not end the new one.
        _ist_abgebrochen = False
        cmdAbbrechen.Visible = Abbruch_möglich
        _ist_Abbruch_möglich = Abbruch_möglich

        itmTitel.Label = If(Text_Überschrift = "", "NorbeTia", Text_Überschrift)

        itmInfotext.Label = Text_Info

        ' Any refresh thread from an earlier run is ended here; Start_Marquee then starts a fresh
        ' one if needed.
        Aktualisieren_Stop()

        If Marquee Then
            Start_Marquee(Abbruch_möglich)
        Else
            Stop_Marquee()
        End If

        ' If the step count is not above Minimum, Maximum falls back to 0. For example,
        ' Anzahl_Schritte 10 gives Maximum 10, while 0 gives Maximum 0 and every step clamps to 0.
        ProgressBar1.Maximum = If(Anzahl_Schritte > ProgressBar1.Minimum, Anzahl_Schritte, 0)
        ProgressBar1.Value = 0

        If Not ParentForm Is Nothing Then

            Me.Parent = ParentForm

            ' Centers the box on the parent's size. For example, a parent 240 wide and a box 200
            ' wide give X = 20.
            Location = New Point((ParentForm.Width / 2) - (Width / 2), (ParentForm.Height / 2) - (Height / 2))

            ' The parent stays enabled so the cancel button can still receive clicks.
            If Abbruch_möglich Then
                Me.Parent.Enabled = True
            End If
            
        Else
            Location = zentrierte_Location_für_Control(Me, Nothing)
        End If

        If Abbruch_möglich Then Cursor_Default()

        Show()
        BringToFront()

        ' Lets the box paint before the caller's blocking work begins.
        Application.DoEvents()
    End Sub

    Public Sub Start_Marquee(Optional ByVal Abbruch_möglich As Boolean = False)
        _ist_abgebrochen = False

        cmdAbbrechen.Visible = Abbruch_möglich
        _ist_Abbruch_möglich = Abbruch_möglich

        If Abbruch_möglich Then Cursor_Default()

        ProgressBar1.BarStyle = Resco.Controls.ProgressBar.ProgressBarBarStyle.Marquee
        ProgressBar1.MarqueeBlockCount = 6 * Skalierungsfaktor_X
        ProgressBar1.StartMarquee()
        ProgressBar1.ShowText = False

        Aktualisieren_Start()
    End Sub

    Public Sub Stop_Marquee()
        Try
            If Not ProgressBar1 Is Nothing Then
                ProgressBar1.StopMarquee()
                ProgressBar1.BarStyle = Resco.Controls.ProgressBar.ProgressBarBarStyle.Normal
                ProgressBar1.ShowText = True
                Application.DoEvents()

                Aktualisieren_Stop()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub PerformStep(Optional ByVal Add As Integer = 1)
        If ist_Abbruch_möglich Then
            Cursor_Default()
        Else
            Cursor_Waitcursor()
        End If

        ' In marquee mode steps are ignored. Otherwise the value is clamped, so Value 8 plus Add 5
        ' with Maximum 10 ends at 10.
        If Not ProgressBar1.BarStyle = Resco.Controls.ProgressBar.ProgressBarBarStyle.Marquee Then
            If ProgressBar1.Value + Add < ProgressBar1.Maximum Then
                ProgressBar1.Value += Add
            Else
                ProgressBar1.Value = ProgressBar1.Maximum
            End If

            Me.Refresh()
        End If

        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Replaces the info text, then advances exactly one step.
    ''' </summary>
    Public Sub PerformStep(ByVal InfoText As String)
        itmInfotext.Label = InfoText
        PerformStep(1)
    End Sub

    Private _Aktualisieren_aktiv As Boolean

    Private Sub Aktualisieren_Start()

        _Aktualisieren_aktiv = True

        _Thread_Refresh_Marquee = New Thread(AddressOf Aktualisieren)
        ' A background thread does not keep the application alive if Stoppen is never called.
        _Thread_Refresh_Marquee.IsBackground = True
        _Thread_Refresh_Marquee.Start()
    End Sub

    Private Sub Aktualisieren_Stop()
        _Aktualisieren_aktiv = False

        If Not _Thread_Refresh_Marquee Is Nothing Then
            ' Abort ends the thread even while it sleeps; clearing the flag alone would only end
            ' it on the next loop pass.
            _Thread_Refresh_Marquee.Abort()
            _Thread_Refresh_Marquee = Nothing
        End If
    End Sub

    Private Sub Aktualisieren()
        Try

            ' Controls may only be touched on the UI thread, hence Invoke. Any exception,
            ' including the one raised by Abort, silently ends the loop.
            Do While _Aktualisieren_aktiv
                Thread.Sleep(200)
                Me.Invoke(New EventHandler(AddressOf Aktualisieren_UI))
            Loop

        Catch ex As Exception
        End Try
    End Sub

    Private Sub Aktualisieren_UI(ByVal sender As Object, ByVal e As EventArgs)
        ' The cursor is reset on every tick so the user sees a normal pointer for the cancel
        ' button.
        If ist_Abbruch_möglich Then
            Cursor_Default()
        End If
        Me.Refresh()
        Me.Invalidate()
        Me.Update()
        Application.DoEvents()
    End Sub

    Public Sub Stoppen()
        Aktualisieren_Stop()
        Me.Hide()
        Application.DoEvents()
    End Sub

    Public Sub New()

        InitializeComponent()

        ' On a portrait screen the box, the progress bar and the button position are shrunk before
        ' scaling.
        If ist_Hochformat_Bildschirm() Then
            Me.Size = New Size(220, 108)

            ProgressBar1.Width -= 25

            cmdAbbrechen.Location = New Point(cmdAbbrechen.Location.X - 12, cmdAbbrechen.Location.Y)
        End If

        Skalieren(Me, 0, 0)
    End Sub

    Public Sub Init_Infotext(ByVal Infotext As String)
        itmInfotext.Label = Infotext
    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        ' Only sets the flag; the running work must poll ist_abgebrochen and stop by itself.
        _ist_abgebrochen = True
    End Sub
End Class
