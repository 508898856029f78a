''' <summary>
''' Shows either the contents of an RTF file or plain text in a rich text box, with one OK button
''' that callers use to close the display. Clicking OK, pressing Escape in the text box or pressing
''' the key mapped to F10 sets ist_Abgebrochen, which callers read to see that the user is done. On
''' the first paint, focus moves to OK. Every selection in the text box is collapsed at once, so
''' users cannot select text there.
''' </summary>
Public Class ctrlRTF_Anzeige

    Private _ist_Abgebrochen As Boolean = False
    Private _Fokus_gesetzt As Boolean = False

    Public Sub New()
        InitializeComponent()
        If Funktionen.ist_Hochformat_Bildschirm Then
            ' In portrait mode the control is shrunk to 240x220, and the button and text box are
            ' shifted and narrowed to fit.
            Me.Size = New Size(240, 220)
            cmdOK.Left = cmdOK.Left - 30
            RichTextBox1.Width = RichTextBox1.Width - 60
        End If


        ' Skalieren can change the detail view's gradient, so it is saved first and put back
        ' afterwards.
        Dim GradientColor As Resco.Controls.DetailView.GradientColor = DetailView_MideVo1.GradientBackColor
        Funktionen.Skalieren(Me, 0, 0)
        DetailView_MideVo1.GradientBackColor = GradientColor
    End Sub

    Public Sub Lade_Datei(ByVal RTF As String)

        ' das autom. Skalieren von RTF deaktivieren:

        Dim Zoom As Double = RichTextBox1.ZoomFactor


        ' If the file is missing, the box keeps whatever it showed before.
        If IO.File.Exists(RTF) Then
            RichTextBox1.LoadFile(RTF)
        End If

        ' The zoom is read before loading and restored afterwards, so the loaded RTF does not
        ' change the current scaling.
        If Font_Scaling Then
            RichTextBox1.ZoomFactor = Zoom
        End If
    End Sub

    Public Sub Zeige_freien_Text(ByVal Text As String)
        RichTextBox1.ZoomFactor = 1
        RichTextBox1.Text = Text
    End Sub
    ''' <summary>
    ''' nur Text, kein RTF !
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Zeige_freien_Text_APPEND(ByVal Text As String, Optional ByVal als_Fehler_markieren As Boolean = False)
        RichTextBox1.ZoomFactor = 1

        If als_Fehler_markieren Then
            ' Putting the caret at the end and setting colour and font there makes the appended
            ' text red and bold.
            RichTextBox1.SelectionStart = RichTextBox1.TextLength
            RichTextBox1.SelectionLength = Text.Length
            RichTextBox1.SelectionColor = System.Drawing.Color.Red
            RichTextBox1.SelectionFont = New Font(RichTextBox1.Font.Name, RichTextBox1.Font.Size, Drawing.FontStyle.Bold)
        End If

        RichTextBox1.AppendText(Text)

        If als_Fehler_markieren Then
            ' The caret moves past the new text and goes back to black regular, so later appends
            ' are not marked.
            RichTextBox1.SelectionStart = RichTextBox1.TextLength
            RichTextBox1.SelectionColor = System.Drawing.Color.Black
            RichTextBox1.SelectionFont = New Font(RichTextBox1.Font.Name, RichTextBox1.Font.Size, Drawing.FontStyle.Regular)
        End If
    End Sub

    Public ReadOnly Property ist_Abgebrochen() As Boolean
        Get
            Return _ist_Abgebrochen
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        _ist_Abgebrochen = True
    End Sub

    Private Sub ctrlKontextHilfe_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, cmdOK.KeyDown, RichTextBox1.KeyDown
        ' A device key that maps to Tab but is not Tab itself is re-sent as a real Tab, and Shift
        ' adds "+" for a backward Tab.
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys((If(e.Shift, "+", "")) & "{TAB}")
        ElseIf e.KeyCode = Keys.Tab Then
            e.Handled = True

            ' A real Tab only toggles focus between the text box and OK.
            If cmdOK.Focused Then RichTextBox1.Focus() Else cmdOK.Focus()
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If cmdOK.Enabled Then cmdOK_Click(cmdOK, New EventArgs)
        End If
    End Sub

    Private Sub ctrl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If _Fokus_gesetzt = False Then
            cmdOK.Focus()
            _Fokus_gesetzt = True
        End If
    End Sub
    Private Sub RichTextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RichTextBox1.KeyDown
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            cmdOK.Focus()
        End If
    End Sub
    Private Sub RichTextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RichTextBox1.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.Chr(27) Then
            e.Handled = True
            If cmdOK.Enabled Then cmdOK_Click(cmdOK, Nothing)
        End If
    End Sub

    Private Sub RichTextBox1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RichTextBox1.SelectionChanged
        RichTextBox1.SelectionLength = 0
    End Sub

End Class
