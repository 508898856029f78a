''' <summary>
''' Triangle calculation (Dreiecksberechnung): from the three sides, or from two sides a, b and
''' the angle γ between them, the missing side, the three angles (gon) and the area. The triangle
''' is laid into local coordinates and computed with the Formeln classes: the third corner as arc
''' intersection (KreisBogenschnitt) or polar point, the angles from the bearings, the area with
''' the area calculation (Flächenberechnung).
''' </summary>
Public Class frmDreiecksberechnung
    Inherits MideVo_Controls.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmDreiecksberechnung_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.KeyPreview = True 'Taste SHIFT + ESC für Form schließen benötigt dies
        Call Funktionen.Skalieren(Me, 0, 0)
        Call Funktionen.Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
        Call Funktionen.TABLET_numerische_Tastatur_anzeigen()
        Me.DetailView1.SelectedItem = txtSeite_a
    End Sub

    Private Sub frmDreiecksberechnung_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then e.Handled = True : Me.Close()
    End Sub

    ''' <summary>The value of a field, NaN where it is empty or not above 0.</summary>
    Private Shared Function Wert(ByVal Feld As Resco.Controls.DetailView.Item) As Double
        Dim d As Double
        If Double.TryParse(Feld.Text.Trim, d) AndAlso d > 0 Then Return d
        Return Double.NaN
    End Function

    ''' <summary>
    ''' c stays empty with a, b and γ given: C is the origin, A lies at b in direction 0, B at a in
    ''' direction γ, and c is the distance A-B. With three sides A is the origin, B lies at c in
    ''' direction 0 and C is the arc intersection of b around A and a around B.
    ''' </summary>
    Private Sub Berechnen()
        lbWinkel.Value = "" : lbFläche.Value = ""
        Dim a As Double = Wert(txtSeite_a), b As Double = Wert(txtSeite_b), c As Double = Wert(txtSeite_c)
        If Double.IsNaN(a) OrElse Double.IsNaN(b) OrElse (Double.IsNaN(c) AndAlso Double.IsNaN(Wert(txtWinkel_Gamma))) Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte geben Sie drei Seiten oder die Seiten a, b und den Winkel γ an!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Exit Sub
        End If
        Dim PA, PB, PC As Global.NorbeTia.Formeln.Ortho
        If Double.IsNaN(c) Then
            Dim Polar_A As New Global.NorbeTia.Formeln.Polar With {.Strecke = b, .Richtung = 0}
            Dim Polar_B As New Global.NorbeTia.Formeln.Polar With {.Strecke = a, .Richtung = Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(Wert(txtWinkel_Gamma))}
            PC = New Global.NorbeTia.Formeln.Ortho(0, 0, 0)
            PA = New Global.NorbeTia.Formeln.Ortho(Polar_A, True)
            PB = New Global.NorbeTia.Formeln.Ortho(Polar_B, True)
            c = PA.Delta(PB).StreckeOert
            txtSeite_c.Value = CDec(Math.Round(c, 4))
        Else
            PA = New Global.NorbeTia.Formeln.Ortho(0, 0, 0)
            PB = New Global.NorbeTia.Formeln.Ortho(0, c, 0)
            Dim Bogenschnitt As New Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt
            Bogenschnitt.MP1 = PA : Bogenschnitt.MP2 = PB
            Bogenschnitt.R1 = b : Bogenschnitt.R2 = a
            Bogenschnitt.Init()
            Bogenschnitt.Rechnen()
            If Bogenschnitt.Status = Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt.InitCodes.KeinSchnittMöglich OrElse Bogenschnitt.Werte Is Nothing Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Aus diesen Seiten lässt sich kein Dreieck bilden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Exit Sub
            End If
            PC = Bogenschnitt.Werte
        End If
        Dim Alpha As Double = Innenwinkel(PA, PB, PC), Beta As Double = Innenwinkel(PB, PC, PA), Gamma As Double = Innenwinkel(PC, PA, PB)
        txtWinkel_Gamma.Value = CDec(Math.Round(Gamma, 4))
        lbWinkel.Value = Alpha.ToString("0.0000") & " / " & Beta.ToString("0.0000") & " / " & Gamma.ToString("0.0000")
        Dim Fläche As New Global.NorbeTia.Formeln.Formeln.Flächenberechnung(3)
        Dim Ecken() As Global.NorbeTia.Formeln.Ortho = {PA, PB, PC}
        For i As Integer = 0 To 2
            Fläche.Eckpunkte(i) = New Global.NorbeTia.Formeln.Formeln.EckpunktFLFormeln
            Fläche.Eckpunkte(i).Punkt = New Global.NorbeTia.Formeln.Ortho(Ecken(i))
        Next
        Fläche.FlächeRechnen()
        lbFläche.Value = Math.Abs(Fläche.Fläche).ToString("0.000") & " m²"
    End Sub

    ''' <summary>Angle in gon at Scheitel between the bearings to the two other corners.</summary>
    Private Shared Function Innenwinkel(ByVal Scheitel As Global.NorbeTia.Formeln.Ortho, ByVal P1 As Global.NorbeTia.Formeln.Ortho, ByVal P2 As Global.NorbeTia.Formeln.Ortho) As Double
        Dim w As Double = Math.Abs(Scheitel.Delta(P1).Richtung - Scheitel.Delta(P2).Richtung)
        If w > Math.PI Then w = 2 * Math.PI - w
        Return Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(w)
    End Function

    Private Sub cmdOK_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdOK.Clicked
        Berechnen()
    End Sub

End Class
