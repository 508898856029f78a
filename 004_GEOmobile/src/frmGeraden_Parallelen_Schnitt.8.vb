' Routes change events from the two point-number fields and the close event of the Auswahlhilfe
' window into the form's shared handlers, and defines Neupunkt, a record holding one new point's
' inputs and coordinates.
Imports GEO.Geometrie

Partial Public Class frmGeraden_Parallelen_Schnitt
    Inherits MideVo_Controls.Form

    Private Sub txtPNR_3_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_3.Changed
        ' Both point-number fields call this same routine, so an edit to either one gets identical
        ' handling.
        Seite1_dirty()
    End Sub

    Private Sub txtPNR_4_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_4.Changed
        Seite1_dirty()
    End Sub

    Private Sub Auswahlhilfe_Fenster_geschlossen(ByVal sender As Object, ByVal e As System.EventArgs) Handles Auswahlhilfe.Fenster_geschlossen
        Auswahlhilfe_geschlossen()
    End Sub

    Private Class Neupunkt
        Public Punktcode As Berechnungsschritt.mögliche_Punktcodes = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
        Public Raute1 As Double
        Public Raute2 As Double
        Public Parallelpunkt1_PNR As String = ""
        Public Parallelpunkt2_PNR As String = ""
        Public PNR As String = ""
        Public OA As String = ""
        Public OA_SelectedIndex As Integer
        ''' <summary>
        ''' Unlike the fields above, which start as empty strings, SY through KST start as Nothing,
        ''' so readers must handle both.
        ''' </summary>
        Public SY As String = Nothing
        Public ABM As String = Nothing
        Public GST As String = Nothing
        Public DES As String = Nothing
        Public KST As String = Nothing
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public Berechnungsschritt_ID As Integer = -1
    End Class

End Class
