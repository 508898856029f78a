Imports System.Windows.Forms
Imports NorbeTia.Formeln
Imports NorbeTia.Radialpunktberechnung
Imports NorbeTia.Stringfunktionen
Imports Microsoft.WindowsCE.Forms
Imports NorbeTia.Orthogonale_Kleinpunkte
Imports NorbeTia
Imports Resco.Controls.AdvancedList
Imports MideVo_Controls
Imports NorbeTia.Symbolfunktionen
Imports NorbeTia.Divfunktionen
Imports GeoInt_Objekte
Partial Public Class frmOrthogonale_Kleinpunkte
    Inherits MideVo_Controls.Form

    Private WithEvents DetailView1 As DetailView_MideVo
    Friend WithEvents Item2 As Resco.Controls.DetailView.Item
    Friend WithEvents txtMittelung_PNR As ItemTextBox_MideVo
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents txtMittelung_DY As ItemTextBox_MideVo
    Friend WithEvents txtMittelung_DX As ItemTextBox_MideVo
    Friend WithEvents txtMittelung_DZ As ItemTextBox_MideVo
    Friend WithEvents Item4 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbMittel_Auswahl As ItemCombobox_MideVo
    Friend WithEvents HeaderTitel As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderTitel2 As Resco.Controls.DetailView.Item
    Friend WithEvents Item40 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_A As ItemLink_MideVo
    Friend WithEvents HeaderAPkt_Y As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAPkt_X As Resco.Controls.DetailView.Item
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_E As ItemLink_MideVo
    Friend WithEvents HeaderEPkt_Y As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderEPkt_X As Resco.Controls.DetailView.Item
    Friend WithEvents Item8 As Resco.Controls.DetailView.Item
    Friend WithEvents txtMass_A As ItemNumeric_MideVo
    Friend WithEvents txtMass_A_seitl As ItemNumeric_MideVo
    Friend WithEvents Item38 As Resco.Controls.DetailView.Item
    Friend WithEvents txtMass_E As ItemNumeric_MideVo
    Friend WithEvents txtMass_E_seitl As ItemNumeric_MideVo
    Friend WithEvents Item37 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderGerEM As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderdSErl As Resco.Controls.DetailView.Item
    Friend WithEvents Item39 As Resco.Controls.DetailView.Item
    Friend WithEvents Item15 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderdSIst As Resco.Controls.DetailView.Item
    Friend WithEvents Item18 As Resco.Controls.DetailView.Item
    Friend WithEvents Page1 As ItemPageBreak_MideVo
    Friend WithEvents HeaderNeupunkte As Resco.Controls.DetailView.Item
    Friend WithEvents Item41 As Resco.Controls.DetailView.Item
    Friend WithEvents txtLinie As ItemNumeric_MideVo
    Friend WithEvents txtLinie_seitl As ItemNumeric_MideVo
    Friend WithEvents Item9 As Resco.Controls.DetailView.Item
    Friend WithEvents Item47 As Resco.Controls.DetailView.Item
    Friend WithEvents txtY As Resco.Controls.DetailView.Item
    Friend WithEvents txtX As Resco.Controls.DetailView.Item
    Friend WithEvents Item42 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbOA As ItemCombobox_MideVo
    Friend WithEvents Item5 As Resco.Controls.DetailView.Item
    Friend WithEvents txtSY As ItemTextBox_MideVo
    Friend WithEvents Item46 As Resco.Controls.DetailView.Item
    Friend WithEvents txtABM As ItemNumeric_MideVo
    Friend WithEvents txtGST As ItemNumeric_MideVo
    Friend WithEvents txtDES As ItemNumeric_MideVo
    Friend WithEvents txtKST As ItemNumeric_MideVo
    Friend WithEvents Page2 As ItemPageBreak_MideVo
    Friend WithEvents cmdNeupunktseite As ItemLink_MideVo
    Friend WithEvents cmbNeupunktArt As ItemCombobox_MideVo
    Friend WithEvents Item6 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_N As ItemLink_MideVo
    Friend WithEvents Item10 As Resco.Controls.DetailView.Item
    Friend WithEvents Item7 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdLinksNeu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdRechtsNeu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdHinzu As MideVo_Controls.ImageButton_MideVo
End Class
