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

    ''' <summary>
    ''' Creates the controls declared for this form; the items go into the detail view in the
    ''' order they are declared, the other controls onto the form.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.DetailView1 = New DetailView_MideVo
        Me.Item1 = New Resco.Controls.DetailView.Item
        Me.txtPNInkrement = New ItemNumeric_MideVo
        Me.Item2 = New Resco.Controls.DetailView.Item
        Me.txtKMQ = New ItemTextBox_MideVo
        Me.ItemPageBreak1 = New ItemPageBreak_MideVo
        Me.cmbLST = New ItemCombobox_MideVo
        Me.Item12 = New Resco.Controls.DetailView.Item
        Me.Item11 = New Resco.Controls.DetailView.Item
        Me.Item3 = New Resco.Controls.DetailView.Item
        Me.cmbVorschrift = New ItemCombobox_MideVo
        Me.Item4 = New Resco.Controls.DetailView.Item
        Me.txtmittlRechtswert = New ItemNumeric_MideVo
        Me.txtErdradius = New ItemNumeric_MideVo
        Me.Item5 = New Resco.Controls.DetailView.Item
        Me.txtmittlGelHöhe = New ItemNumeric_MideVo
        Me.headerFakt = New Resco.Controls.DetailView.Item
        Me.Item6 = New Resco.Controls.DetailView.Item
        Me.cmbFehlergrenze = New ItemCombobox_MideVo
        Me.Item7 = New Resco.Controls.DetailView.Item
        Me.Item13 = New Resco.Controls.DetailView.Item
        Me.txtoptionale_LST = New ItemTextBox_MideVo
        Me.cmdAuswahl = New ItemLink_MideVo
        Me.ItemPageBreak2 = New ItemPageBreak_MideVo
        Me.Item9 = New Resco.Controls.DetailView.Item
        Me.cmbTachymetertyp = New ItemCombobox_MideVo
        Me.Item10 = New Resco.Controls.DetailView.Item
        Me.cmbTachymeterSchnittstelle = New ItemCombobox_MideVo
        Me.Item14 = New Resco.Controls.DetailView.Item
        Me.cmbLinExzArt = New ItemCombobox_MideVo
        Me.Item15 = New Resco.Controls.DetailView.Item
        Me.cmbSollwertabsteckung = New ItemCombobox_MideVo
        Me.Item16 = New Resco.Controls.DetailView.Item
        Me.ItemPageBreak3 = New ItemPageBreak_MideVo
        Me.ItemPageBreak4 = New ItemPageBreak_MideVo
        Me.cmbHST = New ItemCombobox_MideVo
        Me.Item8 = New Resco.Controls.DetailView.Item
        Me.Item18 = New Resco.Controls.DetailView.Item
        Me.chkVerbindungHalten = New Resco.Controls.DetailView.ItemCheckBox
        Me.Item19 = New Resco.Controls.DetailView.Item
        Me.ItemcmdBluetooth_Platzhalter = New Resco.Controls.DetailView.Item
        Me.Item21 = New Resco.Controls.DetailView.Item
        Me.cmdBluetooth = New ItemLink_MideVo
        Me.cmdOK = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAbbrechen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdmittlRechtswert = New ItemLink_MideVo
        Me.cmdmittlGelHöhe = New ItemLink_MideVo
        Me.Item23 = New Resco.Controls.DetailView.Item
        Me.cmdPolar_als_Standard = New ItemLink_MideVo
        Me.Item17 = New Resco.Controls.DetailView.Item
        Me.Item22 = New Resco.Controls.DetailView.Item
        Me.cmbSpeichernVorwahl = New ItemCombobox_MideVo
        Me.cmbFunkLinknummer = New ItemCombobox_MideVo
        Me.ItemPageBreak_MideVo1 = New ItemPageBreak_MideVo
        Me.Item28 = New Resco.Controls.DetailView.Item
        Me.cmbGNSS_Antenne = New ItemCombobox_MideVo
        Me.cmbGNSS_Schnittstelle = New ItemCombobox_MideVo
        Me.cmdGNSS_Schnittstelle_Konfigurieren = New ItemLink_MideVo
        Me.ItemGNSS_Trenner_1 = New Resco.Controls.DetailView.Item
        Me.cmbGNSS_Internetzugang = New ItemCombobox_MideVo
        Me.ItemGNSS_Trenner_2 = New Resco.Controls.DetailView.Item
        Me.cmdGNSS_INET_neu = New ItemLink_MideVo
        Me.cmdGNSS_INET_bearbeiten = New ItemLink_MideVo
        Me.cmdGNSS_INET_löschen = New ItemLink_MideVo
        Me.ItemGNSS_Trenner_3 = New Resco.Controls.DetailView.Item
        Me.ItemGNSS_Trenner_4 = New Resco.Controls.DetailView.Item
        Me.cmbGNSS_RTK_Profil = New ItemCombobox_MideVo
        Me.ItemGNSS_Trenner_5 = New Resco.Controls.DetailView.Item
        Me.ItemGNSS_Trenner_6 = New Resco.Controls.DetailView.Item
        Me.cmdGNSS_RTK_neu = New ItemLink_MideVo
        Me.cmdGNSS_RTK_bearbeiten = New ItemLink_MideVo
        Me.cmdGNSS_RTK_löschen = New ItemLink_MideVo
        Me.ItemGNSS_Trenner_7 = New Resco.Controls.DetailView.Item
        Me.cmdGNSS_Einstellungen = New ItemLink_MideVo
        Me.cmdGNSS_Verbindung = New ItemLink_MideVo
        Me.Item20 = New Resco.Controls.DetailView.Item
        Me.cmdGNSS_als_Standard = New ItemLink_MideVo
        Me.txtGNSS_Seriennummer = New ItemTextBox_MideVo
        Me.Item24 = New Resco.Controls.DetailView.Item
        Me.Item25 = New Resco.Controls.DetailView.Item
        Me.Item26 = New Resco.Controls.DetailView.Item
        Me.Item27 = New Resco.Controls.DetailView.Item
        Me.cmdGrund_als_Standard = New ItemLink_MideVo
        Me.txtPNR_als_nächstes = New ItemTextBox_MideVo
        Me.Item29 = New Resco.Controls.DetailView.Item
        Me.ItemGNSS_SchnittstelleTrenner = New Resco.Controls.DetailView.Item
        Me.ItemTrenner_Erdradius = New Resco.Controls.DetailView.Item
        Me.ItemTrenner_Faktor = New Resco.Controls.DetailView.Item
        Me.Item30 = New Resco.Controls.DetailView.Item
        Me.chkErsterStandpunktÖrtlich_Codierung_auswerten = New Resco.Controls.DetailView.ItemCheckBox
        Me.Item31 = New Resco.Controls.DetailView.Item
        Me.cmbPNR_als_nächstes = New ItemCombobox_MideVo
        Me.Item32 = New Resco.Controls.DetailView.Item
        Me.cmbBundesland = New ItemCombobox_MideVo
        Me.cmbFunkKanal = New ItemCombobox_MideVo
        Me.cmbFunkNetzwerkID = New ItemCombobox_MideVo
        Me.ItemGNSS_Platzhalter = New Resco.Controls.DetailView.Item
        Me.Item33 = New Resco.Controls.DetailView.Item
        Me.cmbUndulationstabelle = New ItemCombobox_MideVo
        Me.Item34 = New Resco.Controls.DetailView.Item
        Me.cmdHSTalsStandard = New ItemLink_MideVo
        Me.cmdLSTalsStandard = New ItemLink_MideVo
        Me.Item35 = New Resco.Controls.DetailView.Item
        Me.itmHSTBeschreibung = New Resco.Controls.DetailView.Item
        Me.ItemPageBreak_Disto = New ItemPageBreak_MideVo
        Me.Item36 = New Resco.Controls.DetailView.Item
        Me.cmbDistotyp = New ItemCombobox_MideVo
        Me.Item37 = New Resco.Controls.DetailView.Item
        Me.cmdDisto_Bluetooth = New ItemLink_MideVo
        Me.cmdDisto_als_Standard = New ItemLink_MideVo
        Me.Item38 = New Resco.Controls.DetailView.Item
        Me.DetailView1.Items.Add(Me.Item1)
        Me.DetailView1.Items.Add(Me.txtPNInkrement)
        Me.DetailView1.Items.Add(Me.Item2)
        Me.DetailView1.Items.Add(Me.txtKMQ)
        Me.DetailView1.Items.Add(Me.ItemPageBreak1)
        Me.DetailView1.Items.Add(Me.cmbLST)
        Me.DetailView1.Items.Add(Me.Item12)
        Me.DetailView1.Items.Add(Me.Item11)
        Me.DetailView1.Items.Add(Me.Item3)
        Me.DetailView1.Items.Add(Me.cmbVorschrift)
        Me.DetailView1.Items.Add(Me.Item4)
        Me.DetailView1.Items.Add(Me.txtmittlRechtswert)
        Me.DetailView1.Items.Add(Me.txtErdradius)
        Me.DetailView1.Items.Add(Me.Item5)
        Me.DetailView1.Items.Add(Me.txtmittlGelHöhe)
        Me.DetailView1.Items.Add(Me.headerFakt)
        Me.DetailView1.Items.Add(Me.Item6)
        Me.DetailView1.Items.Add(Me.cmbFehlergrenze)
        Me.DetailView1.Items.Add(Me.Item7)
        Me.DetailView1.Items.Add(Me.Item13)
        Me.DetailView1.Items.Add(Me.txtoptionale_LST)
        Me.DetailView1.Items.Add(Me.cmdAuswahl)
        Me.DetailView1.Items.Add(Me.ItemPageBreak2)
        Me.DetailView1.Items.Add(Me.Item9)
        Me.DetailView1.Items.Add(Me.cmbTachymetertyp)
        Me.DetailView1.Items.Add(Me.Item10)
        Me.DetailView1.Items.Add(Me.cmbTachymeterSchnittstelle)
        Me.DetailView1.Items.Add(Me.Item14)
        Me.DetailView1.Items.Add(Me.cmbLinExzArt)
        Me.DetailView1.Items.Add(Me.Item15)
        Me.DetailView1.Items.Add(Me.cmbSollwertabsteckung)
        Me.DetailView1.Items.Add(Me.Item16)
        Me.DetailView1.Items.Add(Me.ItemPageBreak3)
        Me.DetailView1.Items.Add(Me.ItemPageBreak4)
        Me.DetailView1.Items.Add(Me.cmbHST)
        Me.DetailView1.Items.Add(Me.Item8)
        Me.DetailView1.Items.Add(Me.Item18)
        Me.DetailView1.Items.Add(Me.chkVerbindungHalten)
        Me.DetailView1.Items.Add(Me.Item19)
        Me.DetailView1.Items.Add(Me.ItemcmdBluetooth_Platzhalter)
        Me.DetailView1.Items.Add(Me.Item21)
        Me.DetailView1.Items.Add(Me.cmdBluetooth)
        Me.DetailView1.Items.Add(Me.cmdmittlRechtswert)
        Me.DetailView1.Items.Add(Me.cmdmittlGelHöhe)
        Me.DetailView1.Items.Add(Me.Item23)
        Me.DetailView1.Items.Add(Me.cmdPolar_als_Standard)
        Me.DetailView1.Items.Add(Me.Item17)
        Me.DetailView1.Items.Add(Me.Item22)
        Me.DetailView1.Items.Add(Me.cmbSpeichernVorwahl)
        Me.DetailView1.Items.Add(Me.cmbFunkLinknummer)
        Me.DetailView1.Items.Add(Me.ItemPageBreak_MideVo1)
        Me.DetailView1.Items.Add(Me.Item28)
        Me.DetailView1.Items.Add(Me.cmbGNSS_Antenne)
        Me.DetailView1.Items.Add(Me.cmbGNSS_Schnittstelle)
        Me.DetailView1.Items.Add(Me.cmdGNSS_Schnittstelle_Konfigurieren)
        Me.DetailView1.Items.Add(Me.ItemGNSS_Trenner_1)
        Me.DetailView1.Items.Add(Me.cmbGNSS_Internetzugang)
        Me.DetailView1.Items.Add(Me.ItemGNSS_Trenner_2)
        Me.DetailView1.Items.Add(Me.cmdGNSS_INET_neu)
        Me.DetailView1.Items.Add(Me.cmdGNSS_INET_bearbeiten)
        Me.DetailView1.Items.Add(Me.cmdGNSS_INET_löschen)
        Me.DetailView1.Items.Add(Me.ItemGNSS_Trenner_3)
        Me.DetailView1.Items.Add(Me.ItemGNSS_Trenner_4)
        Me.DetailView1.Items.Add(Me.cmbGNSS_RTK_Profil)
        Me.DetailView1.Items.Add(Me.ItemGNSS_Trenner_5)
        Me.DetailView1.Items.Add(Me.ItemGNSS_Trenner_6)
        Me.DetailView1.Items.Add(Me.cmdGNSS_RTK_neu)
        Me.DetailView1.Items.Add(Me.cmdGNSS_RTK_bearbeiten)
        Me.DetailView1.Items.Add(Me.cmdGNSS_RTK_löschen)
        Me.DetailView1.Items.Add(Me.ItemGNSS_Trenner_7)
        Me.DetailView1.Items.Add(Me.cmdGNSS_Einstellungen)
        Me.DetailView1.Items.Add(Me.cmdGNSS_Verbindung)
        Me.DetailView1.Items.Add(Me.Item20)
        Me.DetailView1.Items.Add(Me.cmdGNSS_als_Standard)
        Me.DetailView1.Items.Add(Me.txtGNSS_Seriennummer)
        Me.DetailView1.Items.Add(Me.Item24)
        Me.DetailView1.Items.Add(Me.Item25)
        Me.DetailView1.Items.Add(Me.Item26)
        Me.DetailView1.Items.Add(Me.Item27)
        Me.DetailView1.Items.Add(Me.cmdGrund_als_Standard)
        Me.DetailView1.Items.Add(Me.txtPNR_als_nächstes)
        Me.DetailView1.Items.Add(Me.Item29)
        Me.DetailView1.Items.Add(Me.ItemGNSS_SchnittstelleTrenner)
        Me.DetailView1.Items.Add(Me.ItemTrenner_Erdradius)
        Me.DetailView1.Items.Add(Me.ItemTrenner_Faktor)
        Me.DetailView1.Items.Add(Me.Item30)
        Me.DetailView1.Items.Add(Me.chkErsterStandpunktÖrtlich_Codierung_auswerten)
        Me.DetailView1.Items.Add(Me.Item31)
        Me.DetailView1.Items.Add(Me.cmbPNR_als_nächstes)
        Me.DetailView1.Items.Add(Me.Item32)
        Me.DetailView1.Items.Add(Me.cmbBundesland)
        Me.DetailView1.Items.Add(Me.cmbFunkKanal)
        Me.DetailView1.Items.Add(Me.cmbFunkNetzwerkID)
        Me.DetailView1.Items.Add(Me.ItemGNSS_Platzhalter)
        Me.DetailView1.Items.Add(Me.Item33)
        Me.DetailView1.Items.Add(Me.cmbUndulationstabelle)
        Me.DetailView1.Items.Add(Me.Item34)
        Me.DetailView1.Items.Add(Me.cmdHSTalsStandard)
        Me.DetailView1.Items.Add(Me.cmdLSTalsStandard)
        Me.DetailView1.Items.Add(Me.Item35)
        Me.DetailView1.Items.Add(Me.itmHSTBeschreibung)
        Me.DetailView1.Items.Add(Me.ItemPageBreak_Disto)
        Me.DetailView1.Items.Add(Me.Item36)
        Me.DetailView1.Items.Add(Me.cmbDistotyp)
        Me.DetailView1.Items.Add(Me.Item37)
        Me.DetailView1.Items.Add(Me.cmdDisto_Bluetooth)
        Me.DetailView1.Items.Add(Me.cmdDisto_als_Standard)
        Me.DetailView1.Items.Add(Me.Item38)
        ' Landscape geometry as the other 320x240 settings screens (frmParameter_Bluetooth): the list fills
        ' the form, the buttons lie over its lower right corner.
        Me.DetailView1.Size = New System.Drawing.Size(320, 240)
        Me.cmdOK.Location = New System.Drawing.Point(133, 208) : Me.cmdOK.Size = New System.Drawing.Size(89, 29) : Me.cmdOK.Text = "OK"
        Me.cmdAbbrechen.Location = New System.Drawing.Point(228, 208) : Me.cmdAbbrechen.Size = New System.Drawing.Size(89, 29) : Me.cmdAbbrechen.Text = "Abbrechen"
        Me.ClientSize = New System.Drawing.Size(320, 240)
        Me.Controls.Add(Me.DetailView1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdAbbrechen)
    End Sub
End Class
