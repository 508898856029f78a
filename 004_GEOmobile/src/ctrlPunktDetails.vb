''' <summary>
''' Shows the details of one surveying point and lets the user pick a point info type.
''' initialisiere_Punkt fills the point, position and height fields from three optional objects. A
''' section whose object is Nothing is cleared and disabled, and the header gets an old-point or
''' new-point suffix. Two touch radio buttons are kept mutually exclusive by their CheckedChanged
''' handlers, and the second one enables cmbArt. Punktinfotyp reads that choice back as an integer.
''' The first Paint puts focus on cmdOK, and F10 runs the same handler as clicking cmdOK, which sets
''' the flag read through ist_Abgebrochen.
''' </summary>
Public Class ctrlPunktDetails

    Dim _ist_Abgebrochen As Boolean = False
    ''' <summary>
    ''' Set by the first Paint, so focus is moved to cmdOK only once and not on every repaint.
    ''' </summary>
    Dim _Fokus_gesetzt As Boolean = False


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If ist_Hochformat_Bildschirm() Then
            Me.Width = 240
            Me.cmdOK.Left -= 5
            Me.cmdOK.Width -= 35
            Me.txtSY.NewLine = True
            Me.txtSY.LabelWidth = 45
        End If
        Skalieren(Me, 0, 0)
        ' DropDownList allows only list items, so SelectedIndex alone carries the chosen type that
        ' Punktinfotyp returns.
        cmbArt.DropDownStyle = ComboBoxStyle.DropDownList
        Me.TouchRadioButton1.BackColor = Color.White
        Me.TouchRadioButton2.BackColor = Color.White
    End Sub

    Public ReadOnly Property ist_Abgebrochen() As Boolean
        Get
            Return Me._ist_Abgebrochen
        End Get
    End Property


    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me._ist_Abgebrochen = True
    End Sub
    Public Sub initialisiere_Punkt(ByVal P As Punkt, ByVal L As Lage, ByVal H As Höhe, ByVal PunktInfoTyp As String)
        ' Always three decimals, e.g. 1234.5 is shown as "1234.500".
        Dim Number_String_mit_3_Stellen As String = "0.000"

        If P IsNot Nothing Then
            Me.txtPNR.Text = P.Punktnummer
            Me.txtSY.Text = P.Symbolcode
            If P.ALKIS_Objektart = String.Empty Then
                Me.txtOA.Text = String.Empty
            Else
                ' If either lookup throws, the raw ALKIS_Objektart code is shown instead of its
                ' list text.
                Try
                    Me.txtOA.Text = Global.NorbeTia.Basis.Funktionen.Combobox_Liste_OA_Objektarten()(Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(P.ALKIS_Objektart))
                Catch ex As Exception
                    Me.txtOA.Text = P.ALKIS_Objektart
                End Try
            End If
            Me.txtALKIS_ABM.Text = P.ALKIS_Abmarkung
        End If

        If L IsNot Nothing Then
            Me.txtLST.Text = L.Lagestatus

            Me.txtALKIS_Genauigkeit.Text = L.ALKIS_Genauigkeitsstufe
            Me.txtALKIS_Koordstatus.Text = L.ALKIS_Koordinatenstatus
            Me.txtALKIS_Description.Text = L.ALKIS_Description
            Me.txtX.Text = L.X.ToString(Number_String_mit_3_Stellen)
            Me.txtY.Text = L.Y.ToString(Number_String_mit_3_Stellen)
            ' The colour reflects ist_Alt_Lage, and Y copies X's colour so both coordinates always
            ' match.
            Me.txtX.TextForeColor = If(L.ist_Alt_Lage, Farbe_Koordinaten_ALT, Farbe_Koordinaten_NEU)
            Me.txtY.TextForeColor = Me.txtX.TextForeColor
            Dim Color_GST As Color = Farbe_zu_GST(L.ALKIS_Genauigkeitsstufe)
            ' An empty Color from Farbe_zu_GST means no colour is assigned, so the background
            ' falls back to transparent.
            If Not Color_GST.IsEmpty Then
                Me.txtALKIS_Genauigkeit.TextBackColor = Color_GST
            Else
                Me.txtALKIS_Genauigkeit.TextBackColor = Color.Transparent
            End If
            Dim Color_DES As Color = Farbe_zu_DES(L.ALKIS_Description)
            If Not Color_DES.IsEmpty Then
                Me.txtALKIS_Description.TextBackColor = Color_DES
            Else
                Me.txtALKIS_Description.TextBackColor = Color.Transparent
            End If
            Lage_Bereich_enabled(True)
        Else
            Me.txtLST.Text = ""
            Me.txtALKIS_Genauigkeit.Text = ""
            Me.txtALKIS_Koordstatus.Text = ""
            Me.txtALKIS_Description.Text = ""
            Me.txtX.Text = ""
            Me.txtY.Text = ""
            Lage_Bereich_enabled(False)
            Me.txtALKIS_Genauigkeit.TextBackColor = Color.Transparent
        End If

        If H IsNot Nothing Then
            Me.txtHST.Text = H.Höhenstatus
            Me.txtZ.Text = H.ci.ToString(Number_String_mit_3_Stellen)
            Me.txtZ.TextForeColor = If(H.ist_Alt_Höhe, Farbe_Koordinaten_ALT, Farbe_Koordinaten_NEU)
            Höhe_Bereich_enabled(True)
        Else
            Me.txtHST.Text = ""
            Me.txtZ.Text = ""
            Höhe_Bereich_enabled(False)
        End If

        ' Lage wins over Höhe when both are present. When both are Nothing, the header keeps its
        ' text, and otherwise the suffix is appended to it.
        If L IsNot Nothing OrElse H IsNot Nothing Then
            If L IsNot Nothing Then
                Me.HeaderTitel.Label &= If(L.ist_Alt_Lage, " (Altpunkt)", " (Neupunkt)")
            Else
                Me.HeaderTitel.Label &= If(H.ist_Alt_Höhe, " (Altpunkt)", " (Neupunkt)")
            End If
        End If

        ' "1" to "4" check the second button and select index value minus one, e.g. "3" gives
        ' index 2. Any other value, including an empty string, checks the first button and resets
        ' the index to 0.
        Select Case PunktInfoTyp
            Case "1", "2", "3", "4"
                Me.TouchRadioButton2.Checked = True
                Me.cmbArt.SelectedIndex = CInt(PunktInfoTyp) - 1
            Case Else
                Me.TouchRadioButton1.Checked = True
                Me.cmbArt.SelectedIndex = 0
        End Select
    End Sub

    ''' <summary>
    ''' Enables or disables all position fields together, so they match whether a Lage was supplied.
    ''' </summary>
    Private Sub Lage_Bereich_enabled(ByVal enabled As Boolean)
        Me.txtLST.Enabled = enabled
        Me.txtALKIS_Genauigkeit.Enabled = enabled
        Me.txtALKIS_Koordstatus.Enabled = enabled
        Me.txtALKIS_Description.Enabled = enabled
        Me.txtX.Enabled = enabled
        Me.txtY.Enabled = enabled
    End Sub
    Private Sub Höhe_Bereich_enabled(ByVal enabled As Boolean)
        Me.txtHST.Enabled = enabled
        Me.txtZ.Enabled = enabled
    End Sub

    Private Sub ctrlPunktDetails_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' The key code is normalised before comparing. Only F10 is handled, and it is marked
        ' handled even when cmdOK is disabled.
        Select Case Tastaturbelegung.Bereinige_Keycode(e.KeyCode)
            Case Tastaturbelegung.Taste_F10
                e.Handled = True
                If Me.cmdOK.Enabled Then
                    Me.cmdOK_Click(Me.cmdOK, New System.EventArgs)
                End If
        End Select
    End Sub

    Private Sub ctrlPunktDetails_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        If Not _Fokus_gesetzt Then
            Me.cmdOK.Focus()
            Me._Fokus_gesetzt = True
        End If
    End Sub

    Private Sub TouchRadioButton1_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TouchRadioButton1.CheckedChanged
        If Me.TouchRadioButton1.Checked Then
            Me.TouchRadioButton2.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Unchecking the first button is done here because these touch buttons do not exclude each
    ''' other by themselves. Focus follows the enabled state of cmbArt.
    ''' </summary>
    Private Sub TouchRadioButton2_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TouchRadioButton2.CheckedChanged
        If Me.TouchRadioButton2.Checked Then
            Me.TouchRadioButton1.Checked = False
        End If
        Me.cmbArt.Enabled = Me.TouchRadioButton2.Checked

        If Me.cmbArt.Enabled Then
            Me.cmbArt.Focus()
        Else
            Me.cmdOK.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when the first button is checked, otherwise SelectedIndex plus one, so index 2
    ''' gives 3, which is the inverse of the mapping in initialisiere_Punkt.
    ''' </summary>
    Public Function Punktinfotyp() As Integer
        If Me.TouchRadioButton1.Checked Then
            Return 0
        Else
            Return Me.cmbArt.SelectedIndex + 1
        End If
    End Function

End Class
