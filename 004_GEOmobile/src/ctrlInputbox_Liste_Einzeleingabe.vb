' A user control that pairs a caption label with a text box for entering a single value. The
' caption is set once by the constructor, and the entry is read and written through Texteingabe.
' Focus on the control is passed on to the text box, and Fontgröße_zurücksetzen can later resize
' both fonts.
Option Strict On
Public Class ctrlInputbox_Liste_Einzeleingabe
#Region "Eigenschaften"
    Public Property Texteingabe() As String
        Get
            Return TextBox1.Text
        End Get
        Set(ByVal value As String)
            TextBox1.Text = value
        End Set
    End Property
#End Region

#Region "Ereignisse"
    ''' <summary>
    ''' The handler covers both the control's and the text box's GotFocus, so focus always ends up
    ''' in the text box with its whole content selected.
    ''' </summary>
    Private Sub ctrlInputbox_Liste_Einzeleingabe_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus, TextBox1.GotFocus
        TextBox1.Focus()
        TextBox1.SelectAll()
    End Sub
#End Region
#Region "Konstruktor"
    Public Sub New(ByVal Beschriftung As String)

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        TransparentLabel1.Text = Beschriftung
    End Sub
#End Region
#Region "Sonstige Methoden"
    Public Sub Fontgröße_zurücksetzen()
        If Font_Scaling Then
            ' The base size 11 is scaled only vertically; for example, a factor of 1.5 gives 16.5.
            Dim Fontgröße As Single = CSng(11 * Skalierungsfaktor_Y)
            Dim Schriftart As Font

            'Beschriftungstext
            Schriftart = TransparentLabel1.Font
            ' A new Font is created only when the size differs, so repeated calls at the same
            ' scale leave the fonts unchanged.
            If Schriftart.Size <> Fontgröße Then
                TransparentLabel1.Font = New System.Drawing.Font(Schriftart.Name, Fontgröße, Schriftart.Style)
            End If
            Schriftart = Nothing

            'Textbox
            Schriftart = TextBox1.Font
            If Schriftart.Size <> Fontgröße Then
                TextBox1.Font = New System.Drawing.Font(Schriftart.Name, Fontgröße, Schriftart.Style)
            End If
            Schriftart = Nothing
        End If
    End Sub
#End Region

End Class
