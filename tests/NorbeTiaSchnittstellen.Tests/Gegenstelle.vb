Imports System.IO
Imports System.Threading

''' <summary>
''' Stand-in peer of the tests: reads one request up to CR, answers it, then reads on until the
''' link ends.
''' </summary>
Friend Class Gegenstelle
    ''' <summary>
    ''' Holds every byte read up to and including the CR. It stays partial if the stream ends first.
    ''' </summary>
    Public Anfrage As String = ""
    ''' <summary>
    ''' Set only when the read reaches end of stream after the answer. An IOException leaves it
    ''' False.
    ''' </summary>
    Public Ende_gesehen As Boolean = False
    Private ReadOnly _Antwort As String

    Public Sub New(ByVal Antwort As String)
        _Antwort = Antwort
    End Sub

    ''' <summary>
    ''' Connecting happens on the new thread because AcceptTcpClient blocks until the driver
    ''' connects. The same stream is used for reading and writing.
    ''' </summary>
    Public Function Starte(ByVal Verbinden As Func(Of Stream)) As Thread
        Dim t As New Thread(Sub()
                                Dim Strom As Stream = Verbinden()
                                Bediene(Strom, Strom)
                            End Sub)
        ' A background thread does not keep the test run alive if the driver never connects or
        ' never closes.
        t.IsBackground = True
        t.Start()
        Return t
    End Function

    ''' <summary>Serves the peer end of a pty pair (read and written through two streams, as Mono's FileStream on a tty mixes its buffer otherwise).</summary>
    Public Function Starte(ByVal pty As PtyPaar) As Thread
        Dim t As New Thread(Sub() Bediene(pty.Öffne_B(FileAccess.Read), pty.Öffne_B(FileAccess.Write)))
        t.IsBackground = True
        t.Start()
        Return t
    End Function

    Private Sub Bediene(ByVal Strom As Stream, ByVal Ausgang As Stream)
        Try
            Dim b As Integer
            Do
                b = Strom.ReadByte()
                ' If the stream ends before a CR, no answer is sent.
                If b < 0 Then Exit Sub
                Anfrage &= ChrW(b)
            Loop Until b = 13
            Dim Daten As Byte() = Text.Encoding.ASCII.GetBytes(_Antwort)
            Ausgang.Write(Daten, 0, Daten.Length)
            ' Without Flush the answer could stay in the stream's buffer, and the driver's read
            ' would wait.
            Ausgang.Flush()
            ' Reading on until -1 is how the peer sees that the driver closed its end.
            Do
                b = Strom.ReadByte()
            Loop While b >= 0
            Ende_gesehen = True
        Catch ex As IOException
        End Try
    End Sub
End Class

''' <summary>
''' A pty pair from socat: A is the program's end, B the peer's end.
''' </summary>
Friend Class PtyPaar
    Implements IDisposable

    Private ReadOnly _Ordner As String = Path.Combine(Path.GetTempPath(), "pty_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _socat As Process

    Public ReadOnly Property A As String
        Get
            Return Path.Combine(_Ordner, "a")
        End Get
    End Property

    Public ReadOnly Property B As String
        Get
            Return Path.Combine(_Ordner, "b")
        End Get
    End Property

    Public Sub New()
        Directory.CreateDirectory(_Ordner)
        ' socat links A and B to two connected ptys. raw and echo=0 pass bytes unchanged and echo
        ' nothing back.
        _socat = Process.Start(New ProcessStartInfo("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", A, B)) With {.UseShellExecute = False})
        Dim sw As Stopwatch = Stopwatch.StartNew()
        ' The links appear some time after socat starts. The loop polls every 20 ms and gives up
        ' after 5 s.
        While Not (File.Exists(A) AndAlso File.Exists(B))
            If sw.ElapsedMilliseconds > 5000 Then Throw New TimeoutException("socat")
            Thread.Sleep(20)
        End While
    End Sub

    Public Function Öffne_B(ByVal Zugriff As FileAccess) As Stream
        ' A buffer of 1 moves each byte at once. FileShare.ReadWrite lets the read and write
        ' streams open B together.
        Return New FileStream(B, FileMode.Open, Zugriff, FileShare.ReadWrite, 1)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _socat.HasExited Then _socat.Kill()
        _socat.WaitForExit(2000)
        Directory.Delete(_Ordner, True)
    End Sub
End Class

''' <summary>
''' Collects the messages that 005's Funktionen hands to the host.
''' </summary>
Friend Module Meldungen
    Private ReadOnly _Liste As New List(Of String)
    Private _angemeldet As Boolean = False

    Public Sub Anmelden()
        SyncLock _Liste
            ' The flag keeps repeated calls from adding the handler twice, which would record each
            ' message twice.
            If Not _angemeldet Then AddHandler NorbeTia.Basis.Funktionen.EventMessagebox, AddressOf Merken
            _angemeldet = True
        End SyncLock
    End Sub

    Private Sub Merken(ByVal text As String, ByVal buttons As Windows.Forms.MessageBoxButtons, ByVal defaultButton As Windows.Forms.MessageBoxDefaultButton, ByVal icon As Windows.Forms.MessageBoxIcon, ByVal cancelButton As Windows.Forms.MessageBoxDefaultButton, ByRef ret As MsgBoxResult)
        SyncLock _Liste
            _Liste.Add(text)
        End SyncLock
    End Sub

    ''' <summary>
    ''' This is a substring check. The list is never cleared, so a message from an earlier test also
    ''' matches.
    ''' </summary>
    Public Function Gemeldet(ByVal Teil As String) As Boolean
        SyncLock _Liste
            Return _Liste.Exists(Function(m) m.Contains(Teil))
        End SyncLock
    End Function
End Module
