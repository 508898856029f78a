Imports System.Windows.Forms
Imports NorbeTia.Formeln
Imports NorbeTia.Radialpunktberechnung
Imports NorbeTia.Stringfunktionen
Imports Microsoft.WindowsCE.Forms
Imports NorbeTia.Orthogonale_Kleinpunkte
Imports NorbeTia
Imports Resco.Controls.AdvancedList
Imports GeoInt_Controls
Imports NorbeTia.Symbolfunktionen
Imports NorbeTia.Divfunktionen
Imports GeoInt_Objekte
Partial Public Class frmOrthogonale_Kleinpunkte
    Inherits GeoInt_Controls.Form

    Private WithEvents DetailView1 As DetailView_GeoInt
    Friend WithEvents Item2 As Resco.Controls.DetailView.Item
    Friend WithEvents txtMittelung_PNR As GeoInt_Controls.ItemTextBox_GeoInt
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents txtMittelung_DY As GeoInt_Controls.ItemTextBox_GeoInt
    Friend WithEvents txtMittelung_DX As GeoInt_Controls.ItemTextBox_GeoInt
    Friend WithEvents txtMittelung_DZ As GeoInt_Controls.ItemTextBox_GeoInt
    Friend WithEvents Item4 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbMittel_Auswahl As GeoInt_Controls.ItemCombobox_GeoInt
    Friend WithEvents HeaderTitel As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderTitel2 As Resco.Controls.DetailView.Item
    Friend WithEvents Item40 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_A As GeoInt_Controls.ItemLink_GeoInt
    Friend WithEvents HeaderAPkt_Y As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAPkt_X As Resco.Controls.DetailView.Item
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_E As GeoInt_Controls.ItemLink_GeoInt
    Friend WithEvents HeaderEPkt_Y As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderEPkt_X As Resco.Controls.DetailView.Item
    Friend WithEvents Item8 As Resco.Controls.DetailView.Item
    Friend WithEvents txtMass_A As GeoInt_Controls.ItemNumeric_GeoInt
    Friend WithEvents txtMass_A_seitl As GeoInt_Controls.ItemNumeric_GeoInt
    Friend WithEvents Item38 As Resco.Controls.DetailView.Item
    Friend WithEvents txtMass_E As GeoInt_Controls.ItemNumeric_GeoInt
    Friend WithEvents txtMass_E_seitl As GeoInt_Controls.ItemNumeric_GeoInt
    Friend WithEvents Item37 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderGerEM As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderdSErl As Resco.Controls.DetailView.Item
    Friend WithEvents Item39 As Resco.Controls.DetailView.Item
    Friend WithEvents Item15 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderdSIst As Resco.Controls.DetailView.Item
    Friend WithEvents Item18 As Resco.Controls.DetailView.Item
    Friend WithEvents Page1 As GeoInt_Controls.ItemPageBreak_GeoInt
    Friend WithEvents HeaderNeupunkte As Resco.Controls.DetailView.Item
    Friend WithEvents Item41 As Resco.Controls.DetailView.Item
    Friend WithEvents txtLinie As GeoInt_Controls.ItemNumeric_GeoInt
    Friend WithEvents txtLinie_seitl As GeoInt_Controls.ItemNumeric_GeoInt
    Friend WithEvents Item9 As Resco.Controls.DetailView.Item
    Friend WithEvents Item47 As Resco.Controls.DetailView.Item
    Friend WithEvents txtY As Resco.Controls.DetailView.Item
    Friend WithEvents txtX As Resco.Controls.DetailView.Item
    Friend WithEvents Item42 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbOA As GeoInt_Controls.ItemCombobox_GeoInt
    Friend WithEvents Item5 As Resco.Controls.DetailView.Item
    Friend WithEvents txtSY As GeoInt_Controls.ItemTextBox_GeoInt
    Friend WithEvents Item46 As Resco.Controls.DetailView.Item
    Friend WithEvents txtABM As GeoInt_Controls.ItemNumeric_GeoInt
    Friend WithEvents txtGST As GeoInt_Controls.ItemNumeric_GeoInt
    Friend WithEvents txtDES As GeoInt_Controls.ItemNumeric_GeoInt
    Friend WithEvents txtKST As GeoInt_Controls.ItemNumeric_GeoInt
    Friend WithEvents Page2 As GeoInt_Controls.ItemPageBreak_GeoInt
    Friend WithEvents cmdNeupunktseite As GeoInt_Controls.ItemLink_GeoInt
    Friend WithEvents cmbNeupunktArt As GeoInt_Controls.ItemCombobox_GeoInt
    Friend WithEvents Item6 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_N As GeoInt_Controls.ItemLink_GeoInt
    Friend WithEvents Item10 As Resco.Controls.DetailView.Item
    Friend WithEvents Item7 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdLinksNeu As GeoInt_Controls.ImageButton_GeoInt
    Friend WithEvents cmdRechtsNeu As GeoInt_Controls.ImageButton_GeoInt
    Friend WithEvents cmdHinzu As GeoInt_Controls.ImageButton_GeoInt
End Class
