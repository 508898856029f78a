Partial Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer


    Public Sub New()
        InitializeComponent()
        Funktionen.Skalieren(Me, 0, 0)
        ' The lists and arrays the dialog fills: points of the setup, two axis points, three
        ' line/angle measurements.
        _Polarpunkte = New List(Of Polarpunkt)
        _Fortgesetzte_Messung_vorherige_Punkte = New List(Of Polarpunkt)
        _letzte_Paßpunkte_freie_Stationierung = New List(Of Polarpunkt)
        ReDim _Achsabsteckung_Punkt(1) : ReDim _Achsabsteckung_Punkt_Lagen(1) : ReDim _Achsabsteckung_Punkt_Höhen(1)
        _Trafo_PNR_Liste_Ursprung = New List(Of String) : _Trafo_PNR_Liste_Ziel = New List(Of String) : _Trafo_PNR_Liste_Aktiv = New List(Of String)
        _Linienerfassungen = New List(Of Linienerfassung)
        _Foto_Dateinamen = New List(Of String) : _Foto_Dateinamen_Absteckung = New List(Of String)
        ReDim _GW_Messdaten(2)
        _cmd_Messung_MouseDown = New Stopwatch
        tmrTrackingmessung = New System.Windows.Forms.Timer(Me.components)
    End Sub

    ''' <summary>
    ''' Creates the controls declared for this form: the detail view items page by page (station,
    ''' new points, stakeout, axis stakeout), the panel views and buttons, the other controls on the form.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ItemPageBreak1 = New ItemPageBreak_MideVo
        Me.HeaderTitel = New Resco.Controls.DetailView.Item
        Me.HeaderTitel2 = New Resco.Controls.DetailView.Item
        Me.Item4 = New Resco.Controls.DetailView.Item
        Me.cmdPNR_1 = New ItemLink_MideVo
        Me.Header1Pkt_Y = New Resco.Controls.DetailView.Item
        Me.Header1Pkt_X = New Resco.Controls.DetailView.Item
        Me.Item32 = New Resco.Controls.DetailView.Item
        Me.txtBeobachter = New ItemTextBox_MideVo
        Me.Item33 = New Resco.Controls.DetailView.Item
        Me.txtBemerkungStandpunkt = New ItemTextBox_MideVo
        Me.Item10 = New Resco.Controls.DetailView.Item
        Me.Item48 = New Resco.Controls.DetailView.Item
        Me.chkMitHöhenberechnung = New Resco.Controls.DetailView.ItemCheckBox
        Me.txtInstrumentenhöhe = New ItemNumeric_MideVo
        Me.Item40 = New Resco.Controls.DetailView.Item
        Me.txtStandpunkthöhe = New ItemNumeric_MideVo
        Me.Item49 = New Resco.Controls.DetailView.Item
        Me.Item38 = New Resco.Controls.DetailView.Item
        Me.Item36 = New Resco.Controls.DetailView.Item
        Me.cmdSeiteWechseln = New ItemLink_MideVo
        Me.chkFreieStationierung = New Resco.Controls.DetailView.ItemCheckBox
        Me.Item1_XY = New Resco.Controls.DetailView.Item
        Me.Item23 = New Resco.Controls.DetailView.Item
        Me.chkFortgesetzteMessung = New Resco.Controls.DetailView.ItemCheckBox
        Me.Item24 = New Resco.Controls.DetailView.Item
        Me.txtPNR_1 = New GEO_mobile.ItemTextBox_MideVo
        Me.ItemPageBreak2 = New ItemPageBreak_MideVo
        Me.HeaderNeupunkte = New Resco.Controls.DetailView.Item
        Me.Item6 = New Resco.Controls.DetailView.Item
        Me.cmbPunktcode = New ItemCombobox_MideVo
        Me.Item50 = New Resco.Controls.DetailView.Item
        Me.cmdPNR_N = New ItemLink_MideVo
        Me.Item44 = New Resco.Controls.DetailView.Item
        Me.Item51 = New Resco.Controls.DetailView.Item
        Me.txtS = New ItemNumeric_MideVo
        Me.Item52 = New Resco.Controls.DetailView.Item
        Me.txtR = New ItemNumeric_MideVo
        Me.Item53 = New Resco.Controls.DetailView.Item
        Me.txtZ = New ItemNumeric_MideVo
        Me.Item43 = New Resco.Controls.DetailView.Item
        Me.Item7 = New Resco.Controls.DetailView.Item
        Me.Item46 = New Resco.Controls.DetailView.Item
        Me.Item47 = New Resco.Controls.DetailView.Item
        Me.Item11 = New Resco.Controls.DetailView.Item
        Me.txtReflektorhöhe = New ItemNumeric_MideVo
        Me.txtBemerkungZielpunkt = New GEO_mobile.ItemTextBox_MideVo
        Me.txtABM = New GEO_mobile.ItemNumeric_MideVo
        Me.txtGST = New GEO_mobile.ItemNumeric_MideVo
        Me.txtDES = New GEO_mobile.ItemNumeric_MideVo
        Me.txtKST = New GEO_mobile.ItemNumeric_MideVo
        Me.cmbOA = New GEO_mobile.ItemCombobox_MideVo
        Me.txtSE = New GEO_mobile.ItemNumeric_MideVo
        Me.txtLEH = New GEO_mobile.ItemNumeric_MideVo
        Me.Item2 = New Resco.Controls.DetailView.Item
        Me.txtMittelung_PNR = New GEO_mobile.ItemTextBox_MideVo
        Me.Item3 = New Resco.Controls.DetailView.Item
        Me.txtMittelung_DY = New GEO_mobile.ItemTextBox_MideVo
        Me.txtMittelung_DX = New GEO_mobile.ItemTextBox_MideVo
        Me.txtMittelung_DZ = New GEO_mobile.ItemTextBox_MideVo
        Me.Item1 = New Resco.Controls.DetailView.Item
        Me.cmbMittel_Auswahl = New GEO_mobile.ItemCombobox_MideVo
        Me.Item5 = New Resco.Controls.DetailView.Item
        Me.Item8 = New Resco.Controls.DetailView.Item
        Me.HeaderMessung = New Resco.Controls.DetailView.Item
        Me.Item35 = New Resco.Controls.DetailView.Item
        Me.Item37 = New Resco.Controls.DetailView.Item
        Me.ItemPicture_Dummy = New ItemPicture_MideVo
        Me.ItemPicture_Dummy2 = New ItemPicture_MideVo
        Me.Item39 = New Resco.Controls.DetailView.Item
        Me.Item41 = New Resco.Controls.DetailView.Item
        Me.Item42 = New Resco.Controls.DetailView.Item
        Me.Item45 = New Resco.Controls.DetailView.Item
        Me.ItemAbst_XY = New Resco.Controls.DetailView.Item
        Me.ItemSGA_XY = New Resco.Controls.DetailView.Item
        Me.ItemSGE_XY = New Resco.Controls.DetailView.Item
        Me.txtSE_Hochformat = New ItemNumeric_MideVo
        Me.txtLEH_Hochformat = New ItemNumeric_MideVo
        Me.Item54 = New Resco.Controls.DetailView.Item
        Me.Item55 = New Resco.Controls.DetailView.Item
        Me.Item56 = New Resco.Controls.DetailView.Item
        Me.Item57 = New Resco.Controls.DetailView.Item
        Me.ItemAGLinienartOben = New Resco.Controls.DetailView.Item
        Me.ItemAGLinienartUnten = New Resco.Controls.DetailView.Item
        Me.ItmAGLinienart = New ItemTextBox_MideVo
        Me.cmbTopografieModus = New ItemCombobox_MideVo
        Me.txtSY = New GEO_mobile.ItemTextBox_MideVo
        Me.Item29 = New Resco.Controls.DetailView.Item
        Me.Item30 = New Resco.Controls.DetailView.Item
        Me.Item31 = New Resco.Controls.DetailView.Item
        Me.Item34 = New Resco.Controls.DetailView.Item
        Me.cmdNeuAuswerten = New GEO_mobile.ItemLink_MideVo
        Me.txtPNR_N = New GEO_mobile.ItemTextBox_MideVo
        Me.cmdNeupunktePosition = New GEO_mobile.ItemLink_MideVo
        Me.Item15 = New Resco.Controls.DetailView.Item
        Me.Item28 = New Resco.Controls.DetailView.Item
        Me.ItemPageBreak4 = New GEO_mobile.ItemPageBreak_MideVo
        Me.HeaderAbstPkt_Y = New Resco.Controls.DetailView.Item
        Me.HeaderAbstPkt_X = New Resco.Controls.DetailView.Item
        Me.HeaderAbsteckung = New Resco.Controls.DetailView.Item
        Me.HeaderAbsteckungPosition = New Resco.Controls.DetailView.Item
        Me.Item19 = New Resco.Controls.DetailView.Item
        Me.Item18 = New Resco.Controls.DetailView.Item
        Me.Item16 = New Resco.Controls.DetailView.Item
        Me.Item17 = New Resco.Controls.DetailView.Item
        Me.Item20 = New Resco.Controls.DetailView.Item
        Me.HeaderAbsteckungStrecke = New Resco.Controls.DetailView.Item
        Me.HeaderAbsteckungRichtung = New Resco.Controls.DetailView.Item
        Me.Item21 = New Resco.Controls.DetailView.Item
        Me.HeaderAbsteckungDQ = New Resco.Controls.DetailView.Item
        Me.HeaderAbsteckungDL = New Resco.Controls.DetailView.Item
        Me.HeaderAbsteckungDZ = New Resco.Controls.DetailView.Item
        Me.Item22 = New Resco.Controls.DetailView.Item
        Me.HeaderAbsteckungDQPic = New ItemPicture_MideVo
        Me.HeaderAbsteckungDLPic = New ItemPicture_MideVo
        Me.txtAbsteckung_LEH = New ItemNumeric_MideVo
        Me.txtAbsteckung_SE = New ItemNumeric_MideVo
        Me.txtAbsteckung_SY = New ItemTextBox_MideVo
        Me.txtAbsteckung_Bemerkung = New ItemTextBox_MideVo
        Me.HeaderAbsteckungDZPic = New GEO_mobile.ItemPicture_MideVo
        Me.cmdAbsteckung_Anfahren = New GEO_mobile.ItemLink_MideVo
        Me.HeaderMessungAbsteckmodus = New Resco.Controls.DetailView.Item
        Me.cmdPNR_Absteckung = New GEO_mobile.ItemLink_MideVo
        Me.txtPNR_Absteckung = New GEO_mobile.ItemTextBox_MideVo
        Me.txtAbsteckung_RH = New GEO_mobile.ItemNumeric_MideVo
        Me.ItemPageBreak3 = New GEO_mobile.ItemPageBreak_MideVo
        Me.HeaderAchsabsteckung = New Resco.Controls.DetailView.Item
        Me.HeaderAchsabsteckung2 = New Resco.Controls.DetailView.Item
        Me.Item9 = New Resco.Controls.DetailView.Item
        Me.HeaderAPkt_Y = New Resco.Controls.DetailView.Item
        Me.HeaderAPkt_X = New Resco.Controls.DetailView.Item
        Me.HeaderEPkt_Y = New Resco.Controls.DetailView.Item
        Me.HeaderEPkt_X = New Resco.Controls.DetailView.Item
        Me.Item12 = New Resco.Controls.DetailView.Item
        Me.Item13 = New Resco.Controls.DetailView.Item
        Me.HeaderSG_Länge = New Resco.Controls.DetailView.Item
        Me.HeaderSG_Winkel = New Resco.Controls.DetailView.Item
        Me.Item14 = New Resco.Controls.DetailView.Item
        Me.cmdSG_Punkt_A = New GEO_mobile.ItemLink_MideVo
        Me.cmdSG_Punkt_E = New GEO_mobile.ItemLink_MideVo
        Me.txtSG_Sollwert_Y = New GEO_mobile.ItemNumeric_MideVo
        Me.txtSG_Sollwert_X = New GEO_mobile.ItemNumeric_MideVo
        Me.txtAchsabsteckung_LEH = New ItemNumeric_MideVo
        Me.txtAchsabsteckung_SE = New ItemNumeric_MideVo
        Me.txtSG_Sollwert_Z = New ItemNumeric_MideVo
        Me.cmbAchse = New ItemCombobox_MideVo
        Me.HeaderSG_Strecke = New Resco.Controls.DetailView.Item
        Me.HeaderSG_Richtung = New Resco.Controls.DetailView.Item
        Me.txtSG_Punkt_A = New GEO_mobile.ItemTextBox_MideVo
        Me.txtSG_Punkt_E = New GEO_mobile.ItemTextBox_MideVo
        Me.Header_pnl_SG_Z = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_dZ_Pic = New ItemPicture_MideVo
        Me.Header_pnl_SG_dZ = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_X_Pic_Dummy = New ItemPicture_MideVo
        Me.Header_pnl_SG_Z_Pic_Dummy = New ItemPicture_MideVo
        Me.Header_pnl_SG_Verbesserung = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_VerbesserungPic = New ItemPicture_MideVo
        Me.Header_pnl_SG_Verbesserung2 = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_PNR = New Resco.Controls.DetailView.Item
        Me.Item26 = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_Y = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_X = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_dY_Pic = New GEO_mobile.ItemPicture_MideVo
        Me.Item27 = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_dY = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_dX_Pic = New GEO_mobile.ItemPicture_MideVo
        Me.Header_pnl_SG_dX = New Resco.Controls.DetailView.Item
        Me.Item25 = New Resco.Controls.DetailView.Item
        Me.ItemÜbernehmenFrage = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_Y_Pic = New GEO_mobile.ItemPicture_MideVo
        Me.Header_pnl_SG_MessungLäuft = New Resco.Controls.DetailView.Item
        Me.HeaderGW = New Resco.Controls.DetailView.Item
        Me.Item59 = New Resco.Controls.DetailView.Item
        Me.Item58 = New Resco.Controls.DetailView.Item
        Me.Item60 = New Resco.Controls.DetailView.Item
        Me.Header_HP1_Messwerte = New Resco.Controls.DetailView.Item
        Me.Item61 = New Resco.Controls.DetailView.Item
        Me.Header_HP2_Messwerte = New Resco.Controls.DetailView.Item
        Me.Item62 = New Resco.Controls.DetailView.Item
        Me.Header_P_Messwerte = New Resco.Controls.DetailView.Item
        Me.Item63 = New Resco.Controls.DetailView.Item
        Me.Header_GW_Messen = New Resco.Controls.DetailView.Item
        Me.Item64 = New Resco.Controls.DetailView.Item
        Me.Header_P_gerechnet = New Resco.Controls.DetailView.Item
        Me.Item65 = New Resco.Controls.DetailView.Item
        Me.Header_P_Abstand = New Resco.Controls.DetailView.Item
        Me.ItemPicture_MideVo1 = New GEO_mobile.ItemPicture_MideVo
        Me.Header_GW_Länge = New Resco.Controls.DetailView.Item
        Me.ItemPageBreak_GWS_P_Messen = New GEO_mobile.ItemPageBreak_MideVo
        Me.ItemPageBreak_GWS_P_Abstand = New GEO_mobile.ItemPageBreak_MideVo
        Me.HeaderGW2 = New Resco.Controls.DetailView.Item
        Me.Item66 = New Resco.Controls.DetailView.Item
        Me.Header_HP1_Messwerte2 = New Resco.Controls.DetailView.Item
        Me.Item67 = New Resco.Controls.DetailView.Item
        Me.Header_HP2_Messwerte2 = New Resco.Controls.DetailView.Item
        Me.Item69 = New Resco.Controls.DetailView.Item
        Me.cmbAbstand_P_HP1HP2 = New GEO_mobile.ItemCombobox_MideVo
        Me.txtAbstand_P_HP1HP2 = New GEO_mobile.ItemNumeric_MideVo
        Me.Item70 = New Resco.Controls.DetailView.Item
        Me.Header_GW_Messen2 = New Resco.Controls.DetailView.Item
        Me.Item71 = New Resco.Controls.DetailView.Item
        Me.Header_P_gerechnet2 = New Resco.Controls.DetailView.Item
        Me.Item72 = New Resco.Controls.DetailView.Item
        Me.Header_P_Abstand2 = New Resco.Controls.DetailView.Item
        Me.ItemPicture_MideVo2 = New GEO_mobile.ItemPicture_MideVo
        Me.DetailView1 = New DetailView_MideVo
        Me.cmdMessung_W = New MideVo_Controls.ImageButton_MideVo
        Me.cmdMessung_R = New MideVo_Controls.ImageButton_MideVo
        Me.cmdMessung_I = New MideVo_Controls.ImageButton_MideVo
        Me.cmdMessung_E = New MideVo_Controls.ImageButton_MideVo
        Me.cmdLöschen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdHinzu = New MideVo_Controls.ImageButton_MideVo
        Me.cmdRechtsNeu = New MideVo_Controls.ImageButton_MideVo
        Me.cmdLinksNeu = New MideVo_Controls.ImageButton_MideVo
        Me.cmdSG_OK = New MideVo_Controls.ImageButton_MideVo
        Me.cmdSG_Abbrechen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAbsteckung_T = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAchsabsteckung_T = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAchsabsteckung_I = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAchsabsteckung_O = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAchse_Hinzu = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAchse_Löschen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAchse_Maße = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAGBogenfunktion = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAGLinienfunktion = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAGLinienarten = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAGDialog = New MideVo_Controls.ImageButton_MideVo
        Me.pnlAchsabsteckung_Messwerte = New System.Windows.Forms.Panel
        Me.cmdAbsteckung_I = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAbsteckung_R = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAbsteckung_Übernehmen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAbsteckung_Abbrechen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdFoto = New MideVo_Controls.ImageButton_MideVo
        Me.pnlGeradeWinkelMessung = New System.Windows.Forms.Panel
        Me.cmdMessung_GW = New MideVo_Controls.ImageButton_MideVo
        Me.tmr_Messung = New System.Windows.Forms.Timer(Me.components)
        Me.ImageList_Messbutton_Spezialfunktionen = New System.Windows.Forms.ImageList
        Me.ImageList_Pfeile = New System.Windows.Forms.ImageList
        Me.DetailView2 = New GEO_mobile.DetailView_MideVo
        Me.cmdAchsabsteckung_Meßwerte_Abbrechen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAchsabsteckung_Meßwerte_OK = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAchsabsteckung_Meßwerte_neu_Messen = New MideVo_Controls.ImageButton_MideVo
        Me.DetailView3 = New GEO_mobile.DetailView_MideVo
        Me.cmdGW_Abbrechen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdGW_OK = New MideVo_Controls.ImageButton_MideVo
        Me.cmdGW_Messung_I = New MideVo_Controls.ImageButton_MideVo
        Me.cmdGW_Messung_W = New MideVo_Controls.ImageButton_MideVo
        Me.cmdGW_Messung_O = New MideVo_Controls.ImageButton_MideVo
        Me.TouchRadioButton_P = New Resco.Controls.CommonControls.TouchRadioButton
        Me.TouchRadioButton_HP2 = New Resco.Controls.CommonControls.TouchRadioButton
        Me.TouchRadioButton_HP1 = New Resco.Controls.CommonControls.TouchRadioButton
        ' The choices of the combo items (point codes as Punktcode_in_Combobox maps them; the
        ' others as in the sibling calculation forms).
        Me.cmbPunktcode.StringData = New String() {"Neubestimmung", "Anschluss YXZ", "Anschluss YX", "Anschluss Z", "Ignorieren", "Kanalprisma"}
        Me.cmbOA.StringData = New String() {"", "LageFP", "GrenzPkt", "SicherPkt", "SonstVP", "BesGebP", "BesBWP", "BesTopP"}
        Me.cmbMittel_Auswahl.StringData = New String() {"Mittel bilden", "alten Punkt halten", "neuen Punkt einführen", "Y/X (alt) / Z (neu)", "Y/X (neu) / Z (alt)"}
        Me.cmbTopografieModus.StringData = New String() {"Einzelpunkte", "Topografie"}
        ' The images of the lists are not in the sources: blank placeholders, as many as the code
        ' indexes (four stakeout arrows, one special-function mark).
        For i As Integer = 1 To 4
            Me.ImageList_Pfeile.Images.Add(New Bitmap(16, 16))
        Next
        Me.ImageList_Messbutton_Spezialfunktionen.Images.Add(New Bitmap(16, 16))
        Me.pnlAchsabsteckung_Messwerte.Visible = False
        Me.pnlGeradeWinkelMessung.Visible = False
        ' Layout on the 320x240 landscape design that Skalieren scales to the screen: the detail view
        ' fills the form, each page's buttons lie along its bottom (x 2 + 32 a place; the stakeout
        ' buttons R, I, T take the places of the measuring buttons W, R, I, as Load expects), the
        ' line-capture buttons in a row above them; the two panels as the code sizes them.
        Me.DetailView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailView1.Bounds = New System.Drawing.Rectangle(0, 0, 320, 240) : Me.DetailView1.PagesLocation = Resco.Controls.DetailView.RescoPagesLocation.Top ' the tabs on top, the buttons along the bottom
        Me.cmdLinksNeu.Bounds = New System.Drawing.Rectangle(2, 208, 29, 29) : Me.cmdLinksNeu.Text = "<"
        Me.cmdRechtsNeu.Bounds = New System.Drawing.Rectangle(34, 208, 29, 29) : Me.cmdRechtsNeu.Text = ">"
        Me.cmdLöschen.Bounds = New System.Drawing.Rectangle(66, 208, 29, 29) : Me.cmdLöschen.Text = "Lösch."
        Me.cmdHinzu.Bounds = New System.Drawing.Rectangle(98, 208, 29, 29) : Me.cmdHinzu.Text = "Hinzu"
        Me.cmdMessung_W.Bounds = New System.Drawing.Rectangle(130, 208, 29, 29) : Me.cmdMessung_W.Text = "W"
        Me.cmdMessung_R.Bounds = New System.Drawing.Rectangle(162, 208, 29, 29) : Me.cmdMessung_R.Text = "R"
        Me.cmdMessung_I.Bounds = New System.Drawing.Rectangle(194, 208, 29, 29) : Me.cmdMessung_I.Text = "I"
        Me.cmdMessung_E.Bounds = New System.Drawing.Rectangle(226, 208, 29, 29) : Me.cmdMessung_E.Text = "E"
        Me.cmdMessung_GW.Bounds = New System.Drawing.Rectangle(226, 208, 29, 29) : Me.cmdMessung_GW.Text = "GW"
        Me.cmdFoto.Bounds = New System.Drawing.Rectangle(274, 208, 29, 29) : Me.cmdFoto.Text = "Foto"
        Me.cmdAGLinienarten.Bounds = New System.Drawing.Rectangle(2, 176, 93, 29)
        Me.cmdAGLinienfunktion.Bounds = New System.Drawing.Rectangle(98, 176, 61, 29)
        Me.cmdAGBogenfunktion.Bounds = New System.Drawing.Rectangle(162, 176, 61, 29)
        Me.cmdAGDialog.Bounds = New System.Drawing.Rectangle(226, 176, 29, 29) : Me.cmdAGDialog.Text = "AG"
        Me.cmdAbsteckung_Übernehmen.Bounds = New System.Drawing.Rectangle(2, 208, 61, 29) : Me.cmdAbsteckung_Übernehmen.Text = "Übernehmen"
        Me.cmdAbsteckung_Abbrechen.Bounds = New System.Drawing.Rectangle(66, 208, 61, 29) : Me.cmdAbsteckung_Abbrechen.Text = "Abbrechen"
        Me.cmdAbsteckung_R.Bounds = New System.Drawing.Rectangle(130, 208, 29, 29) : Me.cmdAbsteckung_R.Text = "R"
        Me.cmdAbsteckung_I.Bounds = New System.Drawing.Rectangle(162, 208, 29, 29) : Me.cmdAbsteckung_I.Text = "I"
        Me.cmdAbsteckung_T.Bounds = New System.Drawing.Rectangle(194, 208, 29, 29) : Me.cmdAbsteckung_T.Text = "T"
        Me.cmdSG_OK.Bounds = New System.Drawing.Rectangle(2, 208, 61, 29) : Me.cmdSG_OK.Text = "OK"
        Me.cmdSG_Abbrechen.Bounds = New System.Drawing.Rectangle(66, 208, 61, 29) : Me.cmdSG_Abbrechen.Text = "Abbrechen"
        Me.cmdAchse_Hinzu.Bounds = New System.Drawing.Rectangle(130, 208, 29, 29) : Me.cmdAchse_Hinzu.Text = "Hinzu"
        Me.cmdAchse_Löschen.Bounds = New System.Drawing.Rectangle(162, 208, 29, 29) : Me.cmdAchse_Löschen.Text = "Lösch."
        Me.cmdAchse_Maße.Bounds = New System.Drawing.Rectangle(194, 208, 29, 29) : Me.cmdAchse_Maße.Text = "Maße"
        Me.pnlAchsabsteckung_Messwerte.Bounds = New System.Drawing.Rectangle(10, 28, 300, 185)
        Me.DetailView2.Bounds = New System.Drawing.Rectangle(0, 0, 300, 153)
        Me.cmdAchsabsteckung_Meßwerte_OK.Bounds = New System.Drawing.Rectangle(2, 155, 61, 29) : Me.cmdAchsabsteckung_Meßwerte_OK.Text = "OK"
        Me.cmdAchsabsteckung_Meßwerte_Abbrechen.Bounds = New System.Drawing.Rectangle(66, 155, 61, 29) : Me.cmdAchsabsteckung_Meßwerte_Abbrechen.Text = "Abbrechen"
        Me.cmdAchsabsteckung_Meßwerte_neu_Messen.Bounds = New System.Drawing.Rectangle(130, 155, 61, 29) : Me.cmdAchsabsteckung_Meßwerte_neu_Messen.Text = "neu messen"
        Me.cmdAchsabsteckung_I.Bounds = New System.Drawing.Rectangle(194, 155, 29, 29) : Me.cmdAchsabsteckung_I.Text = "I"
        Me.cmdAchsabsteckung_O.Bounds = New System.Drawing.Rectangle(226, 155, 29, 29) : Me.cmdAchsabsteckung_O.Text = "O"
        Me.cmdAchsabsteckung_T.Bounds = New System.Drawing.Rectangle(258, 155, 29, 29) : Me.cmdAchsabsteckung_T.Text = "T"
        Me.pnlGeradeWinkelMessung.Bounds = New System.Drawing.Rectangle(40, 5, 240, 230)
        Me.DetailView3.Bounds = New System.Drawing.Rectangle(0, 0, 240, 165)
        Me.TouchRadioButton_HP1.Bounds = New System.Drawing.Rectangle(2, 167, 61, 29) : Me.TouchRadioButton_HP1.Text = "HP1"
        Me.TouchRadioButton_HP2.Bounds = New System.Drawing.Rectangle(66, 167, 61, 29) : Me.TouchRadioButton_HP2.Text = "HP2"
        Me.TouchRadioButton_P.Bounds = New System.Drawing.Rectangle(130, 167, 61, 29) : Me.TouchRadioButton_P.Text = "P"
        Me.cmdGW_OK.Bounds = New System.Drawing.Rectangle(2, 199, 61, 29) : Me.cmdGW_OK.Text = "OK"
        Me.cmdGW_Abbrechen.Bounds = New System.Drawing.Rectangle(66, 199, 61, 29) : Me.cmdGW_Abbrechen.Text = "Abbrechen"
        Me.cmdGW_Messung_W.Bounds = New System.Drawing.Rectangle(130, 199, 29, 29) : Me.cmdGW_Messung_W.Text = "W"
        Me.cmdGW_Messung_I.Bounds = New System.Drawing.Rectangle(162, 199, 29, 29) : Me.cmdGW_Messung_I.Text = "I"
        Me.cmdGW_Messung_O.Bounds = New System.Drawing.Rectangle(194, 199, 29, 29) : Me.cmdGW_Messung_O.Text = "O"
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(320, 240)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.ControlBox = False
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        ' The items a job uses, page by page, with their captions (what the code sets at run time is left
        ' out); the portrait fields stay hidden in the landscape design.
        Me.ItemPageBreak1.Text = "Standpunkt"
        Me.ItemPageBreak2.Text = "Neupunkte"
        Me.ItemPageBreak4.Text = "Absteckung"
        Me.ItemPageBreak3.Text = "Achsabsteckung"
        Me.cmdPNR_1.Text = "StPkt"
        Me.txtPNR_1.Label = "Standpunkt:"
        Me.txtBeobachter.Label = "Beobachter:"
        Me.txtBemerkungStandpunkt.Label = "Bemerkung:"
        Me.chkMitHöhenberechnung.Label = "mit Höhen:"
        Me.txtInstrumentenhöhe.Label = "Instr.-Höhe:"
        Me.txtStandpunkthöhe.Label = "StPkt-Höhe:"
        Me.chkFreieStationierung.Label = "freie Stat.:"
        Me.chkFortgesetzteMessung.Label = "fortsetzen:"
        Me.cmdSeiteWechseln.Text = "Neupunkte"
        Me.cmbPunktcode.Label = "Punktcode:"
        Me.cmdPNR_N.Text = "N.Pkt"
        Me.txtPNR_N.Label = "N.Pkt:"
        Me.txtS.Label = "Strecke:"
        Me.txtR.Label = "Richtung:"
        Me.txtZ.Label = "Zenit:"
        Me.txtSE.Label = "Exz. seitl.:"
        Me.txtSE_Hochformat.Label = "Exz. seitl.:"
        Me.txtLEH_Hochformat.Visible = False
        Me.txtSE_Hochformat.Visible = False
        Me.txtBemerkungZielpunkt.Label = "Bemerkung:"
        Me.txtSY.Label = "SY:"
        Me.txtABM.Label = "ABM:"
        Me.txtGST.Label = "GST:"
        Me.txtDES.Label = "DES:"
        Me.txtKST.Label = "KST:"
        Me.cmbOA.Label = "OA:"
        Me.cmbTopografieModus.Label = "Modus:"
        Me.ItmAGLinienart.Label = "Linienart:"
        Me.cmdNeuAuswerten.Text = "neu auswerten"
        Me.cmdPNR_Absteckung.Text = "Abst.Pkt"
        Me.txtPNR_Absteckung.Label = "Abst.Pkt:"
        Me.txtAbsteckung_RH.Label = "Refl.-Höhe:"
        Me.cmdAbsteckung_Anfahren.Text = "Anfahren"
        Me.HeaderAbsteckungStrecke.Label = "Strecke:"
        Me.HeaderAbsteckungRichtung.Label = "Richtung:"
        Me.HeaderAbsteckungDQ.Label = "ΔQ:"
        Me.HeaderAbsteckungDL.Label = "ΔL:"
        Me.HeaderAbsteckungDZ.Label = "ΔZ"
        Me.txtAbsteckung_SE.Label = "Exz. seitl.:"
        Me.txtAbsteckung_SY.Label = "SY:"
        Me.txtAbsteckung_Bemerkung.Label = "Bemerkung:"
        Me.cmbAchse.Label = "Achse:"
        Me.cmdSG_Punkt_A.Text = "A.Pkt"
        Me.txtSG_Punkt_A.Label = "A.Pkt:"
        Me.cmdSG_Punkt_E.Text = "E.Pkt"
        Me.txtSG_Punkt_E.Label = "E.Pkt:"
        Me.HeaderSG_Länge.Label = "Länge:"
        Me.HeaderSG_Winkel.Label = "Winkel:"
        Me.txtSG_Sollwert_Y.Label = "Soll quer:"
        Me.txtSG_Sollwert_X.Label = "Soll längs:"
        Me.txtSG_Sollwert_Z.Label = "Soll Z:"
        Me.txtAchsabsteckung_LEH.Label = "Exz. längs:"
        Me.txtAchsabsteckung_SE.Label = "Exz. seitl.:"
        Me.HeaderSG_Strecke.Label = "Strecke:"
        Me.HeaderSG_Richtung.Label = "Richtung:"
        Me.Header_pnl_SG_X.Label = "X:"
        Me.Header_pnl_SG_dX.Label = "ΔX:"
        Me.Header_pnl_SG_dY.Label = "ΔY:"
        Me.Header_pnl_SG_Z.Label = "Z:"
        Me.Header_pnl_SG_dZ.Label = "ΔZ:"
        Me.ItemPageBreak_GWS_P_Messen.Text = "P messen"
        Me.ItemPageBreak_GWS_P_Abstand.Text = "P Abstand"
        Me.Header_HP1_Messwerte.Label = "HP1:"
        Me.Header_HP2_Messwerte.Label = "HP2:"
        Me.Header_P_Messwerte.Label = "P:"
        Me.Header_P_gerechnet.Label = "P ber.:"
        Me.Header_GW_Länge.Label = "Länge:"
        Me.Header_HP1_Messwerte2.Label = "HP1:"
        Me.Header_HP2_Messwerte2.Label = "HP2:"
        Me.cmbAbstand_P_HP1HP2.Label = "Abstand zu:"
        Me.txtAbstand_P_HP1HP2.Label = "Abstand:"
        Me.Header_P_gerechnet2.Label = "P ber.:"
        Me.Header_P_Abstand2.Label = "Abstand:"
        ' The number fields show their places as the sibling calculation forms do: lengths and heights
        ' to the millimetre, angles in gon to four places (ABM, GST, DES, KST are codes and stay whole).
        For Each Zahl As ItemNumeric_MideVo In New ItemNumeric_MideVo() {Me.txtInstrumentenhöhe, Me.txtStandpunkthöhe, Me.txtS, Me.txtReflektorhöhe, Me.txtLEH, Me.txtSE,
                Me.txtLEH_Hochformat, Me.txtSE_Hochformat, Me.txtAbsteckung_RH, Me.txtAbsteckung_LEH, Me.txtAbsteckung_SE, Me.txtSG_Sollwert_Y, Me.txtSG_Sollwert_X,
                Me.txtSG_Sollwert_Z, Me.txtAchsabsteckung_LEH, Me.txtAchsabsteckung_SE, Me.txtAbstand_P_HP1HP2}
            Zahl.DecimalPlaces = 3 : Zahl.DisplayFormat = "{0:0.###}"
        Next
        Me.txtR.DecimalPlaces = 4 : Me.txtR.DisplayFormat = "{0:0.####}"
        Me.txtZ.DecimalPlaces = 4 : Me.txtZ.DisplayFormat = "{0:0.####}"
        ' Each point's Y and X side by side below its number (the code puts the stake-out point's X
        ' beside its Y); the point count and the axis panel's title and axis points get room for their text.
        For Each Y As Resco.Controls.DetailView.Item In New Resco.Controls.DetailView.Item() {Me.Header1Pkt_Y, Me.HeaderAbstPkt_Y, Me.HeaderAPkt_Y, Me.HeaderEPkt_Y}
            Y.ItemWidth = 150
        Next
        Me.Header1Pkt_X.NewLine = False : Me.HeaderAbstPkt_X.NewLine = False : Me.HeaderAPkt_X.NewLine = False : Me.HeaderEPkt_X.NewLine = False
        Me.HeaderAbsteckungPosition.LabelWidth = 120
        Me.Header_pnl_SG.LabelWidth = 150 : Me.Header_pnl_SG_PNR.LabelWidth = 150 : Me.Header_pnl_SG_PNR.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        ' Each page of the view ends in a blank row as high as the button rows, so its last field scrolls clear of them.
        Me.Item24.Height = 64 : Me.Item28.Height = 64 : Me.Item22.Height = 64 : Me.Item14.Height = 64
        Me.DetailView1.Items.Add(Me.cmdPNR_1)
        Me.DetailView1.Items.Add(Me.txtPNR_1)
        Me.DetailView1.Items.Add(Me.Header1Pkt_Y)
        Me.DetailView1.Items.Add(Me.Header1Pkt_X)
        Me.DetailView1.Items.Add(Me.txtBeobachter)
        Me.DetailView1.Items.Add(Me.txtBemerkungStandpunkt)
        Me.DetailView1.Items.Add(Me.chkMitHöhenberechnung)
        Me.DetailView1.Items.Add(Me.txtInstrumentenhöhe)
        Me.DetailView1.Items.Add(Me.txtStandpunkthöhe)
        Me.DetailView1.Items.Add(Me.chkFreieStationierung)
        Me.DetailView1.Items.Add(Me.chkFortgesetzteMessung)
        Me.DetailView1.Items.Add(Me.cmdSeiteWechseln)
        Me.DetailView1.Items.Add(Me.Item24)
        Me.DetailView1.Items.Add(Me.ItemPageBreak1)
        Me.DetailView1.Items.Add(Me.HeaderMessung)
        Me.DetailView1.Items.Add(Me.cmbPunktcode)
        Me.DetailView1.Items.Add(Me.cmdPNR_N)
        Me.DetailView1.Items.Add(Me.txtPNR_N)
        Me.DetailView1.Items.Add(Me.cmdNeupunktePosition)
        Me.DetailView1.Items.Add(Me.txtS)
        Me.DetailView1.Items.Add(Me.txtR)
        Me.DetailView1.Items.Add(Me.txtZ)
        Me.DetailView1.Items.Add(Me.txtReflektorhöhe)
        Me.DetailView1.Items.Add(Me.txtLEH)
        Me.DetailView1.Items.Add(Me.txtSE)
        Me.DetailView1.Items.Add(Me.txtLEH_Hochformat)
        Me.DetailView1.Items.Add(Me.txtSE_Hochformat)
        Me.DetailView1.Items.Add(Me.txtBemerkungZielpunkt)
        Me.DetailView1.Items.Add(Me.txtSY)
        Me.DetailView1.Items.Add(Me.txtABM)
        Me.DetailView1.Items.Add(Me.Item46)
        Me.DetailView1.Items.Add(Me.txtGST)
        Me.DetailView1.Items.Add(Me.txtDES)
        Me.DetailView1.Items.Add(Me.txtKST)
        Me.DetailView1.Items.Add(Me.cmbOA)
        Me.DetailView1.Items.Add(Me.cmbTopografieModus)
        Me.DetailView1.Items.Add(Me.ItemAGLinienartOben)
        Me.DetailView1.Items.Add(Me.ItmAGLinienart)
        Me.DetailView1.Items.Add(Me.ItemAGLinienartUnten)
        Me.DetailView1.Items.Add(Me.cmdNeuAuswerten)
        Me.DetailView1.Items.Add(Me.Item28)
        Me.DetailView1.Items.Add(Me.ItemPageBreak2)
        Me.DetailView1.Items.Add(Me.HeaderMessungAbsteckmodus)
        Me.DetailView1.Items.Add(Me.cmdPNR_Absteckung)
        Me.DetailView1.Items.Add(Me.txtPNR_Absteckung)
        Me.DetailView1.Items.Add(Me.HeaderAbstPkt_Y)
        Me.DetailView1.Items.Add(Me.HeaderAbstPkt_X)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungPosition)
        Me.DetailView1.Items.Add(Me.txtAbsteckung_RH)
        Me.DetailView1.Items.Add(Me.cmdAbsteckung_Anfahren)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungStrecke)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungRichtung)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungDQPic)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungDQ)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungDLPic)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungDL)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungDZPic)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungDZ)
        Me.DetailView1.Items.Add(Me.txtAbsteckung_LEH)
        Me.DetailView1.Items.Add(Me.txtAbsteckung_SE)
        Me.DetailView1.Items.Add(Me.txtAbsteckung_SY)
        Me.DetailView1.Items.Add(Me.txtAbsteckung_Bemerkung)
        Me.DetailView1.Items.Add(Me.Item22)
        Me.DetailView1.Items.Add(Me.ItemPageBreak4)
        Me.DetailView1.Items.Add(Me.cmbAchse)
        Me.DetailView1.Items.Add(Me.cmdSG_Punkt_A)
        Me.DetailView1.Items.Add(Me.txtSG_Punkt_A)
        Me.DetailView1.Items.Add(Me.HeaderAPkt_Y)
        Me.DetailView1.Items.Add(Me.HeaderAPkt_X)
        Me.DetailView1.Items.Add(Me.cmdSG_Punkt_E)
        Me.DetailView1.Items.Add(Me.txtSG_Punkt_E)
        Me.DetailView1.Items.Add(Me.HeaderEPkt_Y)
        Me.DetailView1.Items.Add(Me.HeaderEPkt_X)
        Me.DetailView1.Items.Add(Me.HeaderSG_Länge)
        Me.DetailView1.Items.Add(Me.HeaderSG_Winkel)
        Me.DetailView1.Items.Add(Me.txtSG_Sollwert_Y)
        Me.DetailView1.Items.Add(Me.txtSG_Sollwert_X)
        Me.DetailView1.Items.Add(Me.txtSG_Sollwert_Z)
        Me.DetailView1.Items.Add(Me.txtAchsabsteckung_LEH)
        Me.DetailView1.Items.Add(Me.txtAchsabsteckung_SE)
        Me.DetailView1.Items.Add(Me.HeaderSG_Strecke)
        Me.DetailView1.Items.Add(Me.HeaderSG_Richtung)
        Me.DetailView1.Items.Add(Me.Item14)
        Me.DetailView1.Items.Add(Me.ItemPageBreak3)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_PNR)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_MessungLäuft)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_Y_Pic)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_Y)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_X)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_dY_Pic)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_dY)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_dX_Pic)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_dX)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_Z)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_dZ_Pic)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_dZ)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_Verbesserung)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_VerbesserungPic)
        Me.DetailView2.Items.Add(Me.Header_pnl_SG_Verbesserung2)
        Me.DetailView2.Items.Add(Me.ItemÜbernehmenFrage)
        Me.DetailView3.Items.Add(Me.Header_HP1_Messwerte)
        Me.DetailView3.Items.Add(Me.Header_HP2_Messwerte)
        Me.DetailView3.Items.Add(Me.Header_P_Messwerte)
        Me.DetailView3.Items.Add(Me.Header_P_gerechnet)
        Me.DetailView3.Items.Add(Me.Header_P_Abstand)
        Me.DetailView3.Items.Add(Me.Header_GW_Länge)
        Me.DetailView3.Items.Add(Me.ItemPageBreak_GWS_P_Messen)
        Me.DetailView3.Items.Add(Me.Header_HP1_Messwerte2)
        Me.DetailView3.Items.Add(Me.Header_HP2_Messwerte2)
        Me.DetailView3.Items.Add(Me.cmbAbstand_P_HP1HP2)
        Me.DetailView3.Items.Add(Me.txtAbstand_P_HP1HP2)
        Me.DetailView3.Items.Add(Me.Header_P_gerechnet2)
        Me.DetailView3.Items.Add(Me.Header_P_Abstand2)
        Me.DetailView3.Items.Add(Me.ItemPageBreak_GWS_P_Abstand)
        Me.pnlAchsabsteckung_Messwerte.Controls.Add(Me.cmdAchsabsteckung_Meßwerte_Abbrechen)
        Me.pnlAchsabsteckung_Messwerte.Controls.Add(Me.cmdAchsabsteckung_Meßwerte_OK)
        Me.pnlAchsabsteckung_Messwerte.Controls.Add(Me.cmdAchsabsteckung_Meßwerte_neu_Messen)
        Me.pnlAchsabsteckung_Messwerte.Controls.Add(Me.cmdAchsabsteckung_T)
        Me.pnlAchsabsteckung_Messwerte.Controls.Add(Me.cmdAchsabsteckung_I)
        Me.pnlAchsabsteckung_Messwerte.Controls.Add(Me.cmdAchsabsteckung_O)
        Me.pnlAchsabsteckung_Messwerte.Controls.Add(Me.DetailView2)
        Me.pnlGeradeWinkelMessung.Controls.Add(Me.cmdGW_Abbrechen)
        Me.pnlGeradeWinkelMessung.Controls.Add(Me.cmdGW_OK)
        Me.pnlGeradeWinkelMessung.Controls.Add(Me.cmdGW_Messung_I)
        Me.pnlGeradeWinkelMessung.Controls.Add(Me.cmdGW_Messung_W)
        Me.pnlGeradeWinkelMessung.Controls.Add(Me.cmdGW_Messung_O)
        Me.pnlGeradeWinkelMessung.Controls.Add(Me.TouchRadioButton_P)
        Me.pnlGeradeWinkelMessung.Controls.Add(Me.TouchRadioButton_HP2)
        Me.pnlGeradeWinkelMessung.Controls.Add(Me.TouchRadioButton_HP1)
        Me.pnlGeradeWinkelMessung.Controls.Add(Me.DetailView3)
        Me.Controls.Add(Me.cmdMessung_W)
        Me.Controls.Add(Me.cmdMessung_R)
        Me.Controls.Add(Me.cmdMessung_I)
        Me.Controls.Add(Me.cmdMessung_E)
        Me.Controls.Add(Me.cmdLöschen)
        Me.Controls.Add(Me.cmdHinzu)
        Me.Controls.Add(Me.cmdRechtsNeu)
        Me.Controls.Add(Me.cmdLinksNeu)
        Me.Controls.Add(Me.cmdSG_OK)
        Me.Controls.Add(Me.cmdSG_Abbrechen)
        Me.Controls.Add(Me.cmdAbsteckung_T)
        Me.Controls.Add(Me.cmdAchse_Hinzu)
        Me.Controls.Add(Me.cmdAchse_Löschen)
        Me.Controls.Add(Me.cmdAchse_Maße)
        Me.Controls.Add(Me.cmdAGBogenfunktion)
        Me.Controls.Add(Me.cmdAGLinienfunktion)
        Me.Controls.Add(Me.cmdAGLinienarten)
        Me.Controls.Add(Me.cmdAGDialog)
        Me.Controls.Add(Me.pnlAchsabsteckung_Messwerte)
        Me.Controls.Add(Me.cmdAbsteckung_I)
        Me.Controls.Add(Me.cmdAbsteckung_R)
        Me.Controls.Add(Me.cmdAbsteckung_Übernehmen)
        Me.Controls.Add(Me.cmdAbsteckung_Abbrechen)
        Me.Controls.Add(Me.cmdFoto)
        Me.Controls.Add(Me.pnlGeradeWinkelMessung)
        Me.Controls.Add(Me.cmdMessung_GW)
        Me.Controls.Add(Me.DetailView1)
        ' Fonts as the sibling screens give them (Skalieren scales them); a page's buttons show with
        ' their page (PageChanged), so the form opens on page 0 without them.
        For Each Ansicht As DetailView_MideVo In New DetailView_MideVo() {Me.DetailView1, Me.DetailView2, Me.DetailView3}
            For Each Item As Resco.Controls.DetailView.Item In Ansicht.Items
                Item.LabelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
                Item.TextFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
                If Item.GetType() Is GetType(Resco.Controls.DetailView.Item) Then Item.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
                If TypeOf Item Is ItemPicture_MideVo Then DirectCast(Item, ItemPicture_MideVo).Stretch_Image = False
            Next
        Next
        For Each Fläche As Control In New Control() {Me, Me.pnlAchsabsteckung_Messwerte, Me.pnlGeradeWinkelMessung}
            For Each Knopf As Control In Fläche.Controls
                If Not TypeOf Knopf Is MideVo_Controls.ImageButton_MideVo Then Continue For
                Knopf.Font = New System.Drawing.Font("Tahoma", 6.0!, System.Drawing.FontStyle.Regular)
                DirectCast(Knopf, MideVo_Controls.ImageButton_MideVo).WordWrap = True
                If Fläche Is Me Then Knopf.Visible = Knopf Is Me.cmdFoto
            Next
        Next
    End Sub
End Class
