' Part of the form that keeps a data record for a new point, translates point codes to and from
' entries of cmbNeupunktArt, and forwards events. The combo box layout depends on
' Parameter.Punktcode_Kontrollpunkt_anbieten: with it, index 0 is Neubestimmung, 1 Kontrollpunkt
' and 2 Ignorieren; without it, 0 is Neubestimmung and 1 Ignorieren. Edits to any of the three
' point-number fields go to Seite1_dirty, and closing the selection helper goes to
' Auswahlhilfe_geschlossen.
Partial Public Class frmKreis_Geraden_Schnitt
    Inherits MideVo_Controls.Form

    '''<summary>Klasse für Daten zur Neubestimmung der Schnittpunktes</summary>
    Private Class Neupunkt
        ''' <summary>
        ''' A new record starts as Neubestimmung until another code is assigned.
        ''' </summary>
        Public Punktcode As Berechnungsschritt.mögliche_Punktcodes = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
        Public Raute1, Radius As Double
        Public Parallelpunkt1_PNR As String = ""
        Public PNR As String = ""
        Public OA As String = ""
        Public OA_SelectedIndex As Integer
        ''' <summary>
        ''' Unlike PNR and OA, which start empty, these text fields start as Nothing, so readers
        ''' must handle Nothing.
        ''' </summary>
        Public SY As String = Nothing
        Public ABM As String = Nothing
        Public GST As String = Nothing
        Public DES As String = Nothing
        Public KST As String = Nothing
        Public X, Y, Z As Double
        Public Berechnungsschritt_ID As Integer = -1
    End Class

    ''' <summary>wählt einen Punktcode in der Combobox aus</summary>
    Private Property Punktcode_in_Combobox() As Berechnungsschritt.mögliche_Punktcodes
        Get
            If Parameter.Punktcode_Kontrollpunkt_anbieten Then
                ' Any other index, including -1 when nothing is selected, falls back to
                ' Neubestimmung.
                Select Case cmbNeupunktArt.SelectedIndex
                    Case 1 : Return Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                    Case 2 : Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Case Else : Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                End Select
            Else
                ' Without the option, Kontrollpunkt is never returned.
                Select Case cmbNeupunktArt.SelectedIndex
                    Case 1 : Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Case Else : Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                End Select
            End If
        End Get

        Set(ByVal value As Berechnungsschritt.mögliche_Punktcodes)
            If Parameter.Punktcode_Kontrollpunkt_anbieten Then
                ' Must use the same index layout as Get. Without the option, setting Kontrollpunkt
                ' selects index 0, so reading back gives Neubestimmung.
                Select Case value
                    Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren : cmbNeupunktArt.SelectedIndex = 2
                    Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt : cmbNeupunktArt.SelectedIndex = 1
                    Case Else : cmbNeupunktArt.SelectedIndex = 0
                End Select
            Else
                Select Case value
                    Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren : cmbNeupunktArt.SelectedIndex = 1
                    Case Else : cmbNeupunktArt.SelectedIndex = 0
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each of the three point-number fields calls Seite1_dirty on every change.
    ''' </summary>
    Private Sub txtPNR_1_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_1.Changed
        Seite1_dirty()
    End Sub

    Private Sub txtPNR_2_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_2.Changed
        Seite1_dirty()
    End Sub

    Private Sub txtPNR_3_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_3.Changed
        Seite1_dirty()
    End Sub

    Private Sub Auswahlhilfe_Fenster_geschlossen(ByVal sender As Object, ByVal e As EventArgs) Handles Auswahlhilfe.Fenster_geschlossen
        Auswahlhilfe_geschlossen()
    End Sub

End Class
