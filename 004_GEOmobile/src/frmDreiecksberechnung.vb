''' <summary>
''' Triangle calculation (Dreiecksberechnung): from the three sides, or from two sides a, b and
''' the angle γ between them, the missing side, the three angles (gon) and the area. Numbers are
''' read and shown in the German format.
''' </summary>
Public Class frmDreiecksberechnung
    Inherits MideVo_Controls.Form

    Private txtA As New TextBox
    Private txtB As New TextBox
    Private txtC As New TextBox
    Private txtGamma As New TextBox
    Private WithEvents cmdBerechnen As New Button
    Private WithEvents cmdSchließen As New Button
    Private lblErgebnis As New Label

    Public Sub New()
        MyBase.New()
        Me.Text = "Dreiecksberechnung"
        Dim Tabelle As New TableLayoutPanel
        Tabelle.Dock = DockStyle.Fill
        Tabelle.ColumnCount = 2
        Dim Felder() As Control = {txtA, txtB, txtC, txtGamma}
        Dim Namen() As String = {"Seite a", "Seite b", "Seite c", "Winkel γ [gon]"}
        For i As Integer = 0 To Felder.Length - 1
            Dim L As New Label
            L.Text = Namen(i)
            L.AutoSize = True
            Tabelle.Controls.Add(L)
            Tabelle.Controls.Add(Felder(i))
        Next
        cmdBerechnen.Text = "Berechnen"
        cmdSchließen.Text = "Schließen"
        lblErgebnis.AutoSize = True
        Tabelle.Controls.Add(cmdBerechnen)
        Tabelle.Controls.Add(cmdSchließen)
        Tabelle.Controls.Add(lblErgebnis)
        Tabelle.SetColumnSpan(lblErgebnis, 2)
        Me.Controls.Add(Tabelle)
        Me.AcceptButton = cmdBerechnen
    End Sub

    Private Shared Function Wert(ByVal T As TextBox) As Double
        Dim d As Double
        If Double.TryParse(T.Text.Trim, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, d) AndAlso d > 0 Then Return d
        Return Double.NaN
    End Function

    Private Shared Function Gon(ByVal Bogen As Double) As Double
        Return Bogen * 200 / Math.PI
    End Function

    ''' <summary>
    ''' Fills the missing side from a, b and γ when c is empty, checks the triangle inequality and
    ''' shows the angles (law of cosines) and the area (Heron).
    ''' </summary>
    Private Sub Berechnen()
        Dim a As Double = Wert(txtA), b As Double = Wert(txtB), c As Double = Wert(txtC)
        If Double.IsNaN(c) AndAlso Not Double.IsNaN(a) AndAlso Not Double.IsNaN(b) AndAlso Not Double.IsNaN(Wert(txtGamma)) Then
            Dim g As Double = Wert(txtGamma) * Math.PI / 200
            c = Math.Sqrt(a * a + b * b - 2 * a * b * Math.Cos(g))
            txtC.Text = c.ToString("0.000")
        End If
        If Double.IsNaN(a) OrElse Double.IsNaN(b) OrElse Double.IsNaN(c) Then
            lblErgebnis.Text = "Bitte drei Seiten oder a, b und γ angeben."
            Exit Sub
        End If
        If a + b <= c OrElse a + c <= b OrElse b + c <= a Then
            lblErgebnis.Text = "Aus diesen Seiten lässt sich kein Dreieck bilden."
            Exit Sub
        End If
        Dim Alpha As Double = Math.Acos((b * b + c * c - a * a) / (2 * b * c))
        Dim Beta As Double = Math.Acos((a * a + c * c - b * b) / (2 * a * c))
        Dim Gamma As Double = Math.PI - Alpha - Beta
        Dim s As Double = (a + b + c) / 2
        Dim Fläche As Double = Math.Sqrt(s * (s - a) * (s - b) * (s - c))
        txtGamma.Text = Gon(Gamma).ToString("0.0000")
        lblErgebnis.Text = "α = " & Gon(Alpha).ToString("0.0000") & " gon, β = " & Gon(Beta).ToString("0.0000") &
                           " gon, γ = " & Gon(Gamma).ToString("0.0000") & " gon" & Environment.NewLine &
                           "Fläche = " & Fläche.ToString("0.000") & " m²"
    End Sub

    Private Sub cmdBerechnen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBerechnen.Click
        Berechnen()
    End Sub

    Private Sub cmdSchließen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSchließen.Click
        Me.Close()
    End Sub

End Class
