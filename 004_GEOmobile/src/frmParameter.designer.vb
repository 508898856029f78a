Partial Class frmParameter
    Inherits MideVo_Controls.Form

    Friend WithEvents DetailView1 As DetailView_MideVo
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents txtPNInkrement As ItemNumeric_MideVo
    Friend WithEvents Item2 As Resco.Controls.DetailView.Item
    Friend WithEvents txtKMQ As ItemTextBox_MideVo
    Friend WithEvents ItemPageBreak1 As ItemPageBreak_MideVo
    Friend WithEvents cmbLST As ItemCombobox_MideVo
    Friend WithEvents Item12 As Resco.Controls.DetailView.Item
    Friend WithEvents Item11 As Resco.Controls.DetailView.Item
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbVorschrift As ItemCombobox_MideVo
    Friend WithEvents Item4 As Resco.Controls.DetailView.Item
    Friend WithEvents txtmittlRechtswert As ItemNumeric_MideVo
    Friend WithEvents txtErdradius As ItemNumeric_MideVo
    Friend WithEvents Item5 As Resco.Controls.DetailView.Item
    Friend WithEvents txtmittlGelHöhe As ItemNumeric_MideVo
    Friend WithEvents headerFakt As Resco.Controls.DetailView.Item
    Friend WithEvents Item6 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbFehlergrenze As ItemCombobox_MideVo
    Friend WithEvents Item7 As Resco.Controls.DetailView.Item
    Friend WithEvents Item13 As Resco.Controls.DetailView.Item
    Friend WithEvents txtoptionale_LST As ItemTextBox_MideVo
    Friend WithEvents cmdAuswahl As ItemLink_MideVo
    Friend WithEvents ItemPageBreak2 As ItemPageBreak_MideVo
    Friend WithEvents Item9 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbTachymetertyp As ItemCombobox_MideVo
    Friend WithEvents Item10 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbTachymeterSchnittstelle As ItemCombobox_MideVo
    Friend WithEvents Item14 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbLinExzArt As ItemCombobox_MideVo
    Friend WithEvents Item15 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbSollwertabsteckung As ItemCombobox_MideVo

    Friend WithEvents Item16 As Resco.Controls.DetailView.Item

    Friend WithEvents ItemPageBreak3 As ItemPageBreak_MideVo

    Friend WithEvents ItemPageBreak4 As ItemPageBreak_MideVo

    Friend WithEvents cmbHST As ItemCombobox_MideVo
    Friend WithEvents Item8 As Resco.Controls.DetailView.Item
    Friend WithEvents Item18 As Resco.Controls.DetailView.Item
    Friend WithEvents chkVerbindungHalten As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents Item19 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemcmdBluetooth_Platzhalter As Resco.Controls.DetailView.Item
    Friend WithEvents Item21 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdBluetooth As ItemLink_MideVo
    Friend WithEvents cmdOK As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAbbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdmittlRechtswert As ItemLink_MideVo
    Friend WithEvents cmdmittlGelHöhe As ItemLink_MideVo
    Friend WithEvents Item23 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPolar_als_Standard As ItemLink_MideVo
    Friend WithEvents Item17 As Resco.Controls.DetailView.Item
    Friend WithEvents Item22 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbSpeichernVorwahl As ItemCombobox_MideVo
    Friend WithEvents cmbFunkLinknummer As ItemCombobox_MideVo
    Friend WithEvents ItemPageBreak_MideVo1 As ItemPageBreak_MideVo
    Friend WithEvents Item28 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbGNSS_Antenne As ItemCombobox_MideVo
    Friend WithEvents cmbGNSS_Schnittstelle As ItemCombobox_MideVo
    Friend WithEvents cmdGNSS_Schnittstelle_Konfigurieren As ItemLink_MideVo
    Friend WithEvents ItemGNSS_Trenner_1 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbGNSS_Internetzugang As ItemCombobox_MideVo
End Class
