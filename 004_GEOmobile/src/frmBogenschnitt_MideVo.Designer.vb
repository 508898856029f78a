Partial Class frmBogenschnitt
    Inherits MideVo_Controls.Form

    Friend WithEvents DetailView1 As DetailView_MideVo

    Friend WithEvents HeaderTitel As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderTitel2 As Resco.Controls.DetailView.Item
    Friend WithEvents Item4 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_1 As ItemLink_MideVo
    Friend WithEvents Header1Pkt_Y As Resco.Controls.DetailView.Item
    Friend WithEvents Header1Pkt_X As Resco.Controls.DetailView.Item
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_2 As ItemLink_MideVo
    Friend WithEvents Header2Pkt_Y As Resco.Controls.DetailView.Item
    Friend WithEvents Header2Pkt_X As Resco.Controls.DetailView.Item
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents lbS_1_2 As Resco.Controls.DetailView.Item
    Friend WithEvents lbDY As Resco.Controls.DetailView.Item
    Friend WithEvents lbDX As Resco.Controls.DetailView.Item
    Friend WithEvents Item10 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdSeiteWechseln As ItemLink_MideVo
    Friend WithEvents ItemPageBreak1 As ItemPageBreak_MideVo
    Friend WithEvents HeaderNeupunkte As Resco.Controls.DetailView.Item
    Friend WithEvents Item6 As Resco.Controls.DetailView.Item
    Friend WithEvents txtRadius1 As ItemNumeric_MideVo
    Friend WithEvents txtRadius2 As ItemNumeric_MideVo
    Friend WithEvents Item7 As Resco.Controls.DetailView.Item
    Friend WithEvents lbYX As Resco.Controls.DetailView.Item
    Friend WithEvents Item12 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbOA As ItemCombobox_MideVo
    Friend WithEvents txtSY As ItemTextBox_MideVo
    Friend WithEvents txtABM As ItemNumeric_MideVo
    Friend WithEvents txtGST As ItemNumeric_MideVo
    Friend WithEvents txtDES As ItemNumeric_MideVo
    Friend WithEvents txtKST As ItemNumeric_MideVo
    Friend WithEvents Item11 As Resco.Controls.DetailView.Item

    Friend WithEvents ItemPageBreak2 As ItemPageBreak_MideVo
    Friend WithEvents cmdLöschen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdHinzu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdRechtsNeu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdLinksNeu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Item8 As Resco.Controls.DetailView.Item
    Friend WithEvents txtMittelung_PNR As ItemTextBox_MideVo
    Friend WithEvents Item9 As Resco.Controls.DetailView.Item
    Friend WithEvents txtMittelung_DY As ItemTextBox_MideVo
    Friend WithEvents txtMittelung_DX As ItemTextBox_MideVo
    Friend WithEvents txtMittelung_DZ As ItemTextBox_MideVo
    Friend WithEvents Item13 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbMittel_Auswahl As ItemCombobox_MideVo
    Friend WithEvents Item2 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbNeupunktArt As ItemCombobox_MideVo
    Friend WithEvents ItemPicture_Speichern1 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern2 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern11 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern12 As ItemPicture_MideVo
    Friend WithEvents Item5 As Resco.Controls.DetailView.Item
    Friend WithEvents Item14 As Resco.Controls.DetailView.Item
    Friend WithEvents Item15 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_N As ItemLink_MideVo
    Friend WithEvents txtPNR_1 As ItemTextBox_MideVo
    Friend WithEvents txtPNR_2 As ItemTextBox_MideVo
    Friend WithEvents txtPNR_N As ItemTextBox_MideVo
    Friend WithEvents cmdNeupunktposition As ItemLink_MideVo
End Class
