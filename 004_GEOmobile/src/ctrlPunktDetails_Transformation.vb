''' <summary>
''' Displays two points side by side, each with point number, object type, accuracy, description and
''' coordinates, and sets the ist_Abgebrochen flag when OK or F10 is pressed. A caller fills the
''' panel through initialisiere_Punkte, which also clears the flag, and then reads the property. F10
''' goes through the same click handler, but only while cmdOK is enabled. The first Paint puts focus
''' on cmdOK once, and the constructor adjusts the layout for portrait screens before the general
''' scaling.
''' </summary>
Public Class ctrlPunktDetails_Transformation

    Private _ist_Abgebrochen As Boolean = False
    Public ReadOnly Property ist_Abgebrochen() As Boolean
        Get
            Return _ist_Abgebrochen
        End Get
    End Property

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        If Funktionen.ist_Hochformat_Bildschirm() Then
            'Skalieren:
            Me.Width = 240
            Me.Height += 20
            cmdOK.Left -= 40
            cmdOK.Top += 20
        End If

        Funktionen.Skalieren(Me, 0, 0)


    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' The only place the flag is set to True; initialisiere_Punkte resets it when the panel
        ' is reused for another run.
        _ist_Abgebrochen = True
    End Sub

    Public Sub initialisiere_Punkte(ByVal PNR1 As String, ByVal OA1 As String, ByVal GST1 As String, ByVal DES1 As String, ByVal Y1 As Double, ByVal X1 As Double, ByVal PNR2 As String, ByVal OA2 As String, ByVal GST2 As String, ByVal DES2 As String, ByVal Y2 As Double, ByVal X2 As Double, ByVal PNR1_ist_alt As Boolean, ByVal PNR2_ist_alt As Boolean)

        ' Three decimals, so 5432.1 becomes "5432.100". No culture is given, so the current
        ' culture's decimal separator is used.
        Dim formatstring As String = "0.000"

        _ist_Abgebrochen = False

        txtPNR.Text = PNR1
        If OA1 = String.Empty Then
            txtOA.Text = String.Empty
        Else
            ' The object type code is mapped to a combobox index and then to its display text. If
            ' either lookup throws, for example on an unknown code or an index out of range, the
            ' raw code is shown instead.
            Try
                txtOA.Text = Global.NorbeTia.Basis.Funktionen.Combobox_Liste_OA_Objektarten()(Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(OA1))
            Catch ex As Exception
                txtOA.Text = OA1
            End Try
        End If

        txtALKIS_Genauigkeit.Text = GST1
        txtALKIS_Description.Text = DES1
        txtX.Text = X1.ToString(formatstring)
        txtY.Text = Y1.ToString(formatstring)
        ' A point flagged as old gets the ALT colour and any other point gets NEU. Y copies X's
        ' colour so both always match.
        txtX.TextForeColor = If(PNR1_ist_alt, Farbe_Koordinaten_ALT, Farbe_Koordinaten_NEU)
        txtY.TextForeColor = txtX.TextForeColor

        Dim Farbe As Drawing.Color

        ' An empty Color means there is no colour for this value. The field is then set
        ' transparent rather than keeping the colour from a previous call.
        Farbe = Funktionen.Farbe_zu_GST(GST1)
        If Not (Farbe.IsEmpty) Then
            txtALKIS_Genauigkeit.TextBackColor = Farbe
        Else
            txtALKIS_Genauigkeit.TextBackColor = Color.Transparent
        End If

        Farbe = Funktionen.Farbe_zu_DES(DES1)
        If Not (Farbe.IsEmpty) Then
            txtALKIS_Description.TextBackColor = Farbe
        Else
            txtALKIS_Description.TextBackColor = Color.Transparent
        End If


        ' The second point repeats the same steps on its own set of controls.
        txtPNR2.Text = PNR2
        If OA2 = String.Empty Then
            txtOA2.Text = String.Empty
        Else
            Try
                txtOA2.Text = Global.NorbeTia.Basis.Funktionen.Combobox_Liste_OA_Objektarten()(Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(OA2))
            Catch ex As Exception
                txtOA2.Text = OA2
            End Try
        End If

        txtALKIS_Genauigkeit2.Text = GST2
        txtALKIS_Description2.Text = DES2
        txtX2.Text = X2.ToString(formatstring)
        txtY2.Text = Y2.ToString(formatstring)
        txtX2.TextForeColor = If(PNR2_ist_alt, Farbe_Koordinaten_ALT, Farbe_Koordinaten_NEU)
        txtY2.TextForeColor = txtX2.TextForeColor

        Farbe = Funktionen.Farbe_zu_GST(GST2)
        If Not (Farbe.IsEmpty) Then
            txtALKIS_Genauigkeit2.TextBackColor = Farbe
        Else
            txtALKIS_Genauigkeit2.TextBackColor = Color.Transparent
        End If

        Farbe = Funktionen.Farbe_zu_DES(DES2)
        If Not (Farbe.IsEmpty) Then
            txtALKIS_Description2.TextBackColor = Farbe
        Else
            txtALKIS_Description2.TextBackColor = Color.Transparent
        End If
    End Sub

    'Tastenabfragen:
    Private Sub ctrlPunktDetails_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Key codes are normalised before the comparison. F10 is marked handled even when cmdOK is
        ' disabled, so the key is consumed without any effect.
        Select Case Tastaturbelegung.Bereinige_Keycode(e.KeyCode)
            Case Tastaturbelegung.Taste_F10
                e.Handled = True
                If cmdOK.Enabled Then
                    'OK!
                    cmdOK_Click(cmdOK, New System.EventArgs)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Focus moves to cmdOK only on the first paint, so later repaints do not pull focus back from
    ''' other controls.
    ''' </summary>
    Private _Fokus_gesetzt As Boolean = False
    Private Sub ctrlPunktDetails_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        If Not (_Fokus_gesetzt) Then
            cmdOK.Focus()
            _Fokus_gesetzt = True
        End If
    End Sub
End Class
