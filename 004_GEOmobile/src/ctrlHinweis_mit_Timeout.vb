''' <summary>
''' Shows a message text with an optional status icon and records whether the user clicked it. After
''' designer setup the constructor passes the control to Skalieren. Hinweistext reads and writes
''' ItemHinweis.Text directly. Setting IconIndex chooses an image, the label width and the text
''' alignment, then places the picture. A click on DetailView1 sets Abgebrochen.
''' </summary>
Public Class ctrlHinweis_mit_Timeout

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Skalieren(Me, 0, 0)
    End Sub

    Public Property Hinweistext() As String
        Get
            Return ItemHinweis.Text
        End Get
        Set(ByVal value As String)
            ItemHinweis.Text = value
        End Set
    End Property


    Enum Icon
        keins
        OK
        Fehler
        Info
    End Enum

    Private _IconIndex As Icon = Icon.keins
    Public Property IconIndex As Icon
        Get
            Return _IconIndex
        End Get
        Set(ByVal value As Icon)
            _IconIndex = value

            ' Default label width for every icon case, scaled; with a factor of 2 it becomes 100.
            ' The keins case then overrides it to 0 and centers the text.
            ItemHinweis.LabelWidth = 50 * Skalierungsfaktor_X
            ItemHinweis.TextAlign = HorizontalAlignment.Left

            Select Case _IconIndex
                Case Icon.keins
                    ItemPicture_MideVo1.Image = Nothing
                    ItemHinweis.LabelWidth = 0
                    ItemHinweis.TextAlign = HorizontalAlignment.Center
                Case Icon.OK
                    ' Only an exact factor of 1 uses ImageList1; any other factor uses
                    ' ImageList_VGA. Index 0 is OK, 1 is Fehler and 2 is Info.
                    If Skalierungsfaktor_X = 1 Then
                        ItemPicture_MideVo1.Image = ImageList1.Images(0)
                    Else
                        ItemPicture_MideVo1.Image = ImageList_VGA.Images(0)
                    End If
                Case Icon.Fehler
                    If Skalierungsfaktor_X = 1 Then
                        ItemPicture_MideVo1.Image = ImageList1.Images(1)
                    Else
                        ItemPicture_MideVo1.Image = ImageList_VGA.Images(1)
                    End If
                Case Icon.Info
                    If Skalierungsfaktor_X = 1 Then
                        ItemPicture_MideVo1.Image = ImageList1.Images(2)
                    Else
                        ItemPicture_MideVo1.Image = ImageList_VGA.Images(2)
                    End If
            End Select

            ' The keins case leaves Image as Nothing, so the picture position is left unchanged.
            If Not ItemPicture_MideVo1.Image Is Nothing Then
                ' Centers the picture vertically using the control's current height: with Height
                ' 60 and an image 32 high, the top is 60/2 - 32/2 = 14.
                ItemPicture_MideVo1.XY_Position_auf_Detailview = New Rectangle(16 * Skalierungsfaktor_X, Me.Height / 2 - ItemPicture_MideVo1.Image.Height / 2, ItemPicture_MideVo1.Image.Width, ItemPicture_MideVo1.Image.Height)
            End If

        End Set
    End Property

    Private _Abgebrochen As Boolean
    Public ReadOnly Property Abgebrochen As Boolean
        Get
            Return _Abgebrochen
        End Get
    End Property


    Private Sub DetailView1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailView1.Click
        _Abgebrochen = True
    End Sub
End Class
