Partial Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

    Friend WithEvents cmbOA As GEO_mobile.ItemCombobox_MideVo
    Friend WithEvents txtSE As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents txtLEH As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents cmdLöschen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdHinzu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdRechtsNeu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdLinksNeu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Item2 As Resco.Controls.DetailView.Item
    Friend WithEvents txtMittelung_PNR As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents txtMittelung_DY As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtMittelung_DX As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtMittelung_DZ As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbMittel_Auswahl As GEO_mobile.ItemCombobox_MideVo

    Friend WithEvents chkFreieStationierung As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents Item5 As Resco.Controls.DetailView.Item
    Friend WithEvents Item8 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderMessung As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPageBreak3 As GEO_mobile.ItemPageBreak_MideVo
    Friend WithEvents HeaderAchsabsteckung As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAchsabsteckung2 As Resco.Controls.DetailView.Item
    Friend WithEvents Item9 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAPkt_Y As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAPkt_X As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderEPkt_Y As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderEPkt_X As Resco.Controls.DetailView.Item
    Friend WithEvents Item12 As Resco.Controls.DetailView.Item
    Friend WithEvents Item13 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderSG_Länge As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderSG_Winkel As Resco.Controls.DetailView.Item
    Friend WithEvents Item14 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdSG_OK As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdSG_Abbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdSG_Punkt_A As GEO_mobile.ItemLink_MideVo
    Friend WithEvents cmdSG_Punkt_E As GEO_mobile.ItemLink_MideVo
    Friend WithEvents txtSG_Sollwert_Y As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents txtSG_Sollwert_X As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents ItemPageBreak4 As GEO_mobile.ItemPageBreak_MideVo
    Friend WithEvents HeaderAbstPkt_Y As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAbstPkt_X As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAbsteckung As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAbsteckungPosition As Resco.Controls.DetailView.Item
    Friend WithEvents Item19 As Resco.Controls.DetailView.Item
    Friend WithEvents Item18 As Resco.Controls.DetailView.Item
    Friend WithEvents Item16 As Resco.Controls.DetailView.Item
    Friend WithEvents Item17 As Resco.Controls.DetailView.Item
    Friend WithEvents Item20 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAbsteckungStrecke As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAbsteckungRichtung As Resco.Controls.DetailView.Item
    Friend WithEvents Item21 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAbsteckungDQ As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAbsteckungDL As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAbsteckungDZ As Resco.Controls.DetailView.Item
    Friend WithEvents Item22 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAbsteckungDQPic As ItemPicture_MideVo
    Friend WithEvents HeaderAbsteckungDLPic As ItemPicture_MideVo

End Class
