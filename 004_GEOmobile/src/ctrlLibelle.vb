''' <summary>
''' A transparent control that paints the values CrossIncline and LengthIncline through
''' Libelle_zeichnen. While the shared Aktiv flag is set, each timer tick starts a background thread
''' that calls Tachymetertreiber.Neigungssensor_ermittle_Position. The UI thread then waits, pumping
''' messages, until that thread clears the running flag or 5 seconds pass. New readings are copied
''' into the public properties only when they differ from the stored ones, and then the control
''' repaints and raises NeueWerte. The running flag and the thread are Shared, so only one reading
''' runs across all instances.
''' </summary>
Public Class ctrlLibelle
    Private Shared _Aktiv As Boolean = False 'Ob das Tachymeterelement extra die Infos holen soll oder ob dies Extern passiert und daraufhin Werte zugewiesen werden.
    Private Shared _Thread_Neigungswinkel As Threading.Thread = Nothing

    Public Event NeueWerte(ByVal sender As Object, ByVal e As EventArgs)

    Private _CrossIncline As Double = 0
    Public ReadOnly Property CrossIncline() As Double
        Get
            Return _CrossIncline
        End Get
    End Property
    Private _LengthIncline As Double = 0
    Public ReadOnly Property LengthIncline() As Double
        Get
            Return _LengthIncline
        End Get
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        'Das Sorgt dafür dass der Hintergrund nicht immer neugezeichnet wird
        'da dies ein "Durchsichtiges" Element ist.
    End Sub
    Private Sub ctrlLibelle_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The frame is drawn into an off-screen bitmap and copied in one DrawImage call, which
        ' works together with the empty OnPaintBackground.
        Using Bild As New Bitmap(Me.Width, Me.Height)
            If ermittle_Neigungswinkel_ERFOLG Then
                Libelle_zeichnen(Bild, CrossIncline, LengthIncline, Nothing, False, 2, 2)
            Else
                ' After a failed reading, NaN is passed for both angles instead of the last stored
                ' values.
                Libelle_zeichnen(Bild, Double.NaN, Double.NaN, Nothing, False, 2, 2)
            End If

            e.Graphics.DrawImage(Bild, 0, 0)
        End Using
    End Sub
    Public Shared Property Aktiv() As Boolean
        Get
            Return _Aktiv
        End Get
        Set(ByVal Wert As Boolean)
            ' Only a real change acts. Before the flag flips, a running reader thread gets up to
            ' 5000 ms under a wait cursor, is then aborted, and any exception from Abort is
            ' swallowed.
            If _Aktiv <> Wert Then
                If _Thread_Neigungswinkel IsNot Nothing Then
                    Cursor_Waitcursor()
                    _Thread_Neigungswinkel.Join(5000)
                    Try
                        _Thread_Neigungswinkel.Abort()
                    Catch ex As Exception

                    End Try
                    _Thread_Neigungswinkel = Nothing
                    Cursor_Default()
                End If
                _Aktiv = Wert
            End If
        End Set
    End Property
    'Ist das Element aktiv läuft es - inkl. Neichnung - im Haupthread. 
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer stays off during the tick so that the blocking loop, which calls DoEvents,
        ' cannot re-enter this handler; it is re-enabled at the end on every path.
        Timer1.Enabled = False
        If Aktiv AndAlso Not _ermittle_Neigungswinkel_läuft AndAlso _Thread_Neigungswinkel Is Nothing Then

            _Thread_Neigungswinkel = New Threading.Thread(AddressOf ermittle_Neigungswinkel)
            _Thread_Neigungswinkel.IsBackground = True
            ' Both flags are set before Start, so the wait loop sees a running reading even before
            ' the thread is scheduled, and an earlier success is not reported again.
            _ermittle_Neigungswinkel_läuft = True
            _ermittle_Neigungswinkel_ERFOLG = False
            _Thread_Neigungswinkel.Start()
            Dim StoppUhr As Stopwatch = New Stopwatch
            StoppUhr.Start()

            ' The loop polls every 25 ms. If the driver hangs, the loop ends after just over 5000
            ' ms with the success flag still False.
            Do While _ermittle_Neigungswinkel_läuft
                Threading.Thread.Sleep(25)
                Application.DoEvents()
                If StoppUhr.ElapsedMilliseconds > 5000 Then 'Timeout nach 5 Sekunden
                    If _Thread_Neigungswinkel IsNot Nothing Then _Thread_Neigungswinkel.Abort()
                    _ermittle_Neigungswinkel_läuft = False
                End If
            Loop
            StoppUhr.Stop()
            _Thread_Neigungswinkel = Nothing
            ' A failed reading is always redrawn; otherwise redraw and event only on a change, and
            ' identical readings raise nothing.
            If Not _ermittle_Neigungswinkel_ERFOLG Then Me.Invalidate()
            ' The values are compared exactly. For example, a cross value changing from 0.0012 to
            ' 0.0013 copies both values, repaints and raises NeueWerte with Nothing as sender and
            ' args.
            If _CrossIncline <> _CrossIncline_Thread OrElse _LengthIncline <> _LengthIncline_Thread Then 'geändert
                _CrossIncline = _CrossIncline_Thread
                _LengthIncline = _LengthIncline_Thread
                Me.Invalidate()
                RaiseEvent NeueWerte(Nothing, Nothing)
            End If
        End If
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' This flag is Shared and set only by the timer and the reader thread. The three instance
    ''' fields below are written on the reader thread and read on the UI thread after the wait loop.
    ''' </summary>
    Private Shared _ermittle_Neigungswinkel_läuft As Boolean
    Private _ermittle_Neigungswinkel_ERFOLG As Boolean
    Private _CrossIncline_Thread As Double
    Private _LengthIncline_Thread As Double
    ''' <summary>
    ''' This runs on the background thread, and any exception from the driver counts as failure. The
    ''' running flag is cleared last, so the wait loop exits only after the result and both values
    ''' are written.
    ''' </summary>
    Private Sub ermittle_Neigungswinkel()
        Try
            _ermittle_Neigungswinkel_ERFOLG = Tachymetertreiber.Neigungssensor_ermittle_Position(_CrossIncline_Thread, _LengthIncline_Thread)
        Catch ex As Exception
            _ermittle_Neigungswinkel_ERFOLG = False
        End Try
        _ermittle_Neigungswinkel_läuft = False
    End Sub
    Public ReadOnly Property ermittle_Neigungswinkel_ERFOLG() As Boolean
        Get
            Return _ermittle_Neigungswinkel_ERFOLG
        End Get
    End Property
    Public Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub
End Class
