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
    ''' Landscape layout (320x240, scaled by Skalieren): six pages in the order the help texts and
    ''' the F1 key number them (Grundeinstellung, GNSS, Polar, LST, HST; Disto hidden by the code),
    ''' each "als Standard" link at the lower left beside OK and Abbrechen, which lie over the list.
    ''' </summary>
    Private Sub InitializeComponent()
        Const Knopf As Integer = 130 ' width of the "als Standard" links left of OK and Abbrechen
        Me.DetailView1 = New DetailView_MideVo With {.Name = "DetailView1", .Dock = System.Windows.Forms.DockStyle.Fill, .PagesLocation = Resco.Controls.DetailView.RescoPagesLocation.Top, .PagesNoPrefix = False, .UseGradient = True,
            .GradientBackColor = New Resco.Controls.DetailView.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Silver, Resco.Controls.DetailView.FillDirection.ToLeft)}

        'Grundeinstellung
        Me.ItemPageBreak1 = New ItemPageBreak_MideVo With {.Name = "ItemPageBreak1", .Text = " &Grundeinstellung "}
        Me.Item1 = Abstand(4)
        Me.cmbPNR_als_nächstes = New ItemCombobox_MideVo With {.Name = "cmbPNR_als_nächstes", .Label = "nächste Neu-PNR:", .LabelWidth = 120, .ItemWidth = 220, .Height = 20, .Visible = False}
        Me.txtPNR_als_nächstes = New ItemTextBox_MideVo With {.Name = "txtPNR_als_nächstes", .Label = "nächste Neu-PNR:", .LabelWidth = 120, .Height = 20, .ist_PNR_Feld = True}
        Me.Item29 = Abstand(4)
        Me.txtPNInkrement = New ItemNumeric_MideVo With {.Name = "txtPNInkrement", .Label = "PNR-Inkrement:", .LabelWidth = 120, .ItemWidth = 200, .Height = 20, .Minimum = 1, .Maximum = 9999}
        Me.Item2 = Abstand(4)
        Me.txtKMQ = New ItemTextBox_MideVo With {.Name = "txtKMQ", .Label = "KMQ:", .LabelWidth = 120, .ItemWidth = 200, .Height = 20}
        Me.Item22 = Abstand(4)
        Me.cmbSpeichernVorwahl = New ItemCombobox_MideVo With {.Name = "cmbSpeichernVorwahl", .Label = "Vorwahl Berechnung:", .LabelWidth = 120, .ItemWidth = 240, .Height = 20}
        Me.Item32 = Abstand(4)
        Me.cmbBundesland = New ItemCombobox_MideVo With {.Name = "cmbBundesland", .Label = "Bundesland:", .LabelWidth = 120, .ItemWidth = 200, .Height = 20}
        Me.Item30 = Abstand(4)
        Me.chkErsterStandpunktÖrtlich_Codierung_auswerten = New Resco.Controls.DetailView.ItemCheckBox With {.Name = "chkErsterStandpunktÖrtlich_Codierung_auswerten", .Text = "1. örtlicher Standpunkt: Punktcodes auswerten", .LabelWidth = 0, .Height = 20}
        Me.Item31 = Abstand(4)
        Me.Item27 = Abstand(40)
        Me.cmdGrund_als_Standard = New ItemLink_MideVo With {.Name = "cmdGrund_als_Standard", .Text = "als Standard", .ButtonLike = True, .LabelWidth = 0, .ItemWidth = Knopf, .Height = 28}

        'GNSS: the rows of the interface (cmbGNSS_Schnittstelle to cmdGNSS_Schnittstelle_Konfigurieren) and of internet and
        'RTK (ItemGNSS_Trenner_1 to Item25) are hidden as blocks, ItemGNSS_Platzhalter beside the general settings then
        'takes their height; each row is narrower than the list beside a scroll bar
        Me.ItemPageBreak_MideVo1 = New ItemPageBreak_MideVo With {.Name = "ItemPageBreak_MideVo1", .Text = " G&NSS "}
        Me.Item28 = Abstand(4)
        Me.cmbGNSS_Antenne = New ItemCombobox_MideVo With {.Name = "cmbGNSS_Antenne", .Label = "Antenne:", .LabelWidth = 80, .ItemWidth = 210, .Height = 20}
        Me.txtGNSS_Seriennummer = New ItemTextBox_MideVo With {.Name = "txtGNSS_Seriennummer", .Label = "SNR:", .LabelWidth = 35, .Height = 20, .NewLine = False, .Beschreibung_OnScreen_Tastatur = "Seriennummer:"}
        Me.cmbGNSS_Schnittstelle = New ItemCombobox_MideVo With {.Name = "cmbGNSS_Schnittstelle", .Label = "Schnittstelle:", .LabelWidth = 80, .ItemWidth = 210, .Height = 20}
        Me.ItemGNSS_SchnittstelleTrenner = New Resco.Controls.DetailView.Item With {.Name = "ItemGNSS_SchnittstelleTrenner", .Enabled = False, .ItemBorder = Resco.Controls.DetailView.ItemBorder.None, .ItemWidth = 4, .Height = 20, .NewLine = False}
        Me.cmdGNSS_Schnittstelle_Konfigurieren = New ItemLink_MideVo With {.Name = "cmdGNSS_Schnittstelle_Konfigurieren", .Text = "konfigurieren", .ButtonLike = True, .LabelWidth = 0, .Height = 20, .NewLine = False}
        Me.ItemGNSS_Trenner_1 = Abstand(4)
        Me.cmbGNSS_Internetzugang = New ItemCombobox_MideVo With {.Name = "cmbGNSS_Internetzugang", .Label = "Internet:", .LabelWidth = 80, .Height = 20}
        Me.ItemGNSS_Trenner_2 = Abstand(2)
        Me.ItemGNSS_Trenner_3 = New Resco.Controls.DetailView.Item With {.Name = "ItemGNSS_Trenner_3", .Enabled = False, .ItemBorder = Resco.Controls.DetailView.ItemBorder.None, .ItemWidth = 80, .Height = 20}
        Me.cmdGNSS_INET_neu = New ItemLink_MideVo With {.Name = "cmdGNSS_INET_neu", .Text = "neu", .ButtonLike = True, .LabelWidth = 0, .ItemWidth = 75, .Height = 20, .NewLine = False}
        Me.cmdGNSS_INET_bearbeiten = New ItemLink_MideVo With {.Name = "cmdGNSS_INET_bearbeiten", .Text = "bearbeiten", .ButtonLike = True, .LabelWidth = 0, .ItemWidth = 75, .Height = 20, .NewLine = False}
        Me.cmdGNSS_INET_löschen = New ItemLink_MideVo With {.Name = "cmdGNSS_INET_löschen", .Text = "löschen", .ButtonLike = True, .LabelWidth = 0, .ItemWidth = 75, .Height = 20, .NewLine = False}
        Me.ItemGNSS_Trenner_4 = Abstand(4)
        Me.cmbGNSS_RTK_Profil = New ItemCombobox_MideVo With {.Name = "cmbGNSS_RTK_Profil", .Label = "RTK-Profil:", .LabelWidth = 80, .Height = 20}
        Me.ItemGNSS_Trenner_5 = Abstand(2)
        Me.ItemGNSS_Trenner_6 = New Resco.Controls.DetailView.Item With {.Name = "ItemGNSS_Trenner_6", .Enabled = False, .ItemBorder = Resco.Controls.DetailView.ItemBorder.None, .ItemWidth = 80, .Height = 20}
        Me.cmdGNSS_RTK_neu = New ItemLink_MideVo With {.Name = "cmdGNSS_RTK_neu", .Text = "neu", .ButtonLike = True, .LabelWidth = 0, .ItemWidth = 75, .Height = 20, .NewLine = False}
        Me.cmdGNSS_RTK_bearbeiten = New ItemLink_MideVo With {.Name = "cmdGNSS_RTK_bearbeiten", .Text = "bearbeiten", .ButtonLike = True, .LabelWidth = 0, .ItemWidth = 75, .Height = 20, .NewLine = False}
        Me.cmdGNSS_RTK_löschen = New ItemLink_MideVo With {.Name = "cmdGNSS_RTK_löschen", .Text = "löschen", .ButtonLike = True, .LabelWidth = 0, .ItemWidth = 75, .Height = 20, .NewLine = False}
        Me.ItemGNSS_Trenner_7 = Abstand(2)
        Me.Item24 = Abstand(2)
        Me.Item25 = Abstand(2)
        Me.cmdGNSS_Verbindung = New ItemLink_MideVo With {.Name = "cmdGNSS_Verbindung", .Text = "Verbindungseinstellungen", .ButtonLike = True, .LabelWidth = 80, .ItemWidth = 290, .Height = 20}
        Me.Item26 = Abstand(2)
        Me.cmdGNSS_Einstellungen = New ItemLink_MideVo With {.Name = "cmdGNSS_Einstellungen", .Text = "allgemeine Einstellungen", .ButtonLike = True, .LabelWidth = 80, .ItemWidth = 290, .Height = 20}
        Me.ItemGNSS_Platzhalter = New Resco.Controls.DetailView.Item With {.Name = "ItemGNSS_Platzhalter", .Enabled = False, .ItemBorder = Resco.Controls.DetailView.ItemBorder.None, .ItemWidth = 4, .Height = 20, .NewLine = False}
        Me.Item20 = Abstand(24)
        Me.cmdGNSS_als_Standard = New ItemLink_MideVo With {.Name = "cmdGNSS_als_Standard", .Text = "als Standard", .ButtonLike = True, .LabelWidth = 0, .ItemWidth = Knopf, .Height = 28}

        'Polar: a radio link number, or channel and network, take the row of the Bluetooth button
        Me.ItemPageBreak2 = New ItemPageBreak_MideVo With {.Name = "ItemPageBreak2", .Text = " &Polar "}
        Me.Item9 = Abstand(4)
        Me.cmbTachymetertyp = New ItemCombobox_MideVo With {.Name = "cmbTachymetertyp", .Label = "Tachymetertyp:", .LabelWidth = 120, .Height = 20}
        Me.Item10 = Abstand(2)
        Me.cmbTachymeterSchnittstelle = New ItemCombobox_MideVo With {.Name = "cmbTachymeterSchnittstelle", .Label = "Schnittstelle:", .LabelWidth = 120, .Height = 20}
        Me.Item21 = Abstand(2)
        Me.ItemcmdBluetooth_Platzhalter = New Resco.Controls.DetailView.Item With {.Name = "ItemcmdBluetooth_Platzhalter", .Enabled = False, .ItemBorder = Resco.Controls.DetailView.ItemBorder.None, .ItemWidth = 120, .Height = 20}
        Me.cmdBluetooth = New ItemLink_MideVo With {.Name = "cmdBluetooth", .Text = "Bluetooth konfigurieren", .ButtonLike = True, .LabelWidth = 0, .Height = 20, .NewLine = False}
        Me.cmbFunkLinknummer = New ItemCombobox_MideVo With {.Name = "cmbFunkLinknummer", .Label = "Alrinor-Linknummer:", .LabelWidth = 120, .ItemWidth = 200, .Height = 20, .Visible = False}
        Me.cmbFunkKanal = New ItemCombobox_MideVo With {.Name = "cmbFunkKanal", .Label = "Funkkanal:", .LabelWidth = 120, .ItemWidth = 180, .Height = 20, .Visible = False}
        Me.cmbFunkNetzwerkID = New ItemCombobox_MideVo With {.Name = "cmbFunkNetzwerkID", .Label = "Netz-ID:", .LabelWidth = 60, .Height = 20, .NewLine = False, .Visible = False}
        Me.Item18 = Abstand(2)
        Me.chkVerbindungHalten = New Resco.Controls.DetailView.ItemCheckBox With {.Name = "chkVerbindungHalten", .Text = "Verbindung halten", .LabelWidth = 120, .Height = 20}
        Me.Item19 = Abstand(2)
        Me.Item14 = Abstand(2)
        Me.cmbLinExzArt = New ItemCombobox_MideVo With {.Name = "cmbLinExzArt", .Label = "Lin. Exzentrum:", .LabelWidth = 120, .Height = 20}
        Me.Item15 = Abstand(2)
        Me.cmbSollwertabsteckung = New ItemCombobox_MideVo With {.Name = "cmbSollwertabsteckung", .Label = "Sollwertabsteckung:", .LabelWidth = 120, .Height = 20}
        Me.Item16 = Abstand(2)
        Me.Item23 = Abstand(2)
        Me.Item17 = Abstand(48)
        Me.cmdPolar_als_Standard = New ItemLink_MideVo With {.Name = "cmdPolar_als_Standard", .Text = "als Standard", .ButtonLike = True, .LabelWidth = 0, .ItemWidth = Knopf, .Height = 28}

        'LST: the links in front of mean easting and terrain height compute them from the points
        Me.ItemPageBreak3 = New ItemPageBreak_MideVo With {.Name = "ItemPageBreak3", .Text = " &LST "}
        Me.Item11 = Abstand(4)
        Me.cmbLST = New ItemCombobox_MideVo With {.Name = "cmbLST", .Label = "aktueller LST:", .LabelWidth = 140, .Height = 20}
        Me.Item12 = Abstand(2)
        Me.txtoptionale_LST = New ItemTextBox_MideVo With {.Name = "txtoptionale_LST", .Label = "optionale LST:", .LabelWidth = 140, .ItemWidth = 250, .Height = 20}
        Me.cmdAuswahl = New ItemLink_MideVo With {.Name = "cmdAuswahl", .Text = "Auswahl", .ButtonLike = True, .LabelWidth = 0, .Height = 20, .NewLine = False}
        Me.Item3 = Abstand(4)
        Me.cmbVorschrift = New ItemCombobox_MideVo With {.Name = "cmbVorschrift", .Label = "Abbildung:", .LabelWidth = 140, .Height = 20}
        Me.Item4 = Abstand(2)
        Me.cmbFehlergrenze = New ItemCombobox_MideVo With {.Name = "cmbFehlergrenze", .Label = "Fehlergrenze:", .LabelWidth = 140, .Height = 20}
        Me.Item5 = Abstand(2)
        Me.cmdmittlRechtswert = New ItemLink_MideVo With {.Name = "cmdmittlRechtswert", .Text = "mittl. Rechtswert [km]:", .LabelWidth = 0, .ItemWidth = 140, .Height = 20}
        Me.txtmittlRechtswert = New ItemNumeric_MideVo With {.Name = "txtmittlRechtswert", .LabelWidth = 0, .Height = 20, .NewLine = False, .Maximum = 99999}
        Me.Item6 = Abstand(2)
        Me.cmdmittlGelHöhe = New ItemLink_MideVo With {.Name = "cmdmittlGelHöhe", .Text = "mittl. Geländehöhe [m]:", .LabelWidth = 0, .ItemWidth = 140, .Height = 20}
        Me.txtmittlGelHöhe = New ItemNumeric_MideVo With {.Name = "txtmittlGelHöhe", .LabelWidth = 0, .Height = 20, .NewLine = False, .DecimalPlaces = 2, .Minimum = -999, .Maximum = 9999}
        Me.ItemTrenner_Erdradius = New Resco.Controls.DetailView.Item With {.Name = "ItemTrenner_Erdradius", .Enabled = False, .ItemBorder = Resco.Controls.DetailView.ItemBorder.None, .Height = 2}
        Me.txtErdradius = New ItemNumeric_MideVo With {.Name = "txtErdradius", .Label = "Erdradius [km]:", .LabelWidth = 140, .ItemWidth = 210, .Height = 20, .Minimum = 6000, .Maximum = 7000}
        Me.ItemTrenner_Faktor = New Resco.Controls.DetailView.Item With {.Name = "ItemTrenner_Faktor", .Enabled = False, .ItemBorder = Resco.Controls.DetailView.ItemBorder.None, .Height = 20, .ItemWidth = 4, .NewLine = False, .Visible = False}
        Me.headerFakt = New Resco.Controls.DetailView.Item With {.Name = "headerFakt", .Label = "Faktor:", .LabelWidth = 50, .Height = 20, .NewLine = False, .ItemBorder = Resco.Controls.DetailView.ItemBorder.None}
        Me.Item7 = Abstand(2)
        Me.Item13 = Abstand(30)
        Me.cmdLSTalsStandard = New ItemLink_MideVo With {.Name = "cmdLSTalsStandard", .Text = "als Standard", .ButtonLike = True, .LabelWidth = 0, .ItemWidth = Knopf, .Height = 28}

        'HST
        Me.ItemPageBreak4 = New ItemPageBreak_MideVo With {.Name = "ItemPageBreak4", .Text = " &HST "}
        Me.Item8 = Abstand(4)
        Me.cmbHST = New ItemCombobox_MideVo With {.Name = "cmbHST", .Label = "aktueller HST:", .LabelWidth = 140, .Height = 20}
        Me.Item35 = Abstand(2)
        Me.itmHSTBeschreibung = New Resco.Controls.DetailView.Item With {.Name = "itmHSTBeschreibung", .Label = "Bezeichnung:", .LabelWidth = 140, .Height = 20, .ItemBorder = Resco.Controls.DetailView.ItemBorder.None}
        Me.Item33 = Abstand(2)
        Me.cmbUndulationstabelle = New ItemCombobox_MideVo With {.Name = "cmbUndulationstabelle", .Label = "Undulationstabelle:", .LabelWidth = 140, .Height = 20}
        Me.Item34 = Abstand(120)
        Me.cmdHSTalsStandard = New ItemLink_MideVo With {.Name = "cmdHSTalsStandard", .Text = "als Standard", .ButtonLike = True, .LabelWidth = 0, .ItemWidth = Knopf, .Height = 28}

        'Disto (hidden by the code)
        Me.ItemPageBreak_Disto = New ItemPageBreak_MideVo With {.Name = "ItemPageBreak_Disto", .Text = " &Disto "}
        Me.Item36 = Abstand(4)
        Me.cmbDistotyp = New ItemCombobox_MideVo With {.Name = "cmbDistotyp", .Label = "Disto:", .LabelWidth = 110, .Height = 20}
        Me.Item37 = Abstand(2)
        Me.cmdDisto_Bluetooth = New ItemLink_MideVo With {.Name = "cmdDisto_Bluetooth", .Text = "Bluetooth konfigurieren", .ButtonLike = True, .LabelWidth = 110, .Height = 20}
        Me.Item38 = Abstand(140)
        Me.cmdDisto_als_Standard = New ItemLink_MideVo With {.Name = "cmdDisto_als_Standard", .Text = "als Standard", .ButtonLike = True, .LabelWidth = 0, .ItemWidth = Knopf, .Height = 28}

        Me.DetailView1.Items.AddRange(New Resco.Controls.DetailView.Item() {
            Me.Item1, Me.cmbPNR_als_nächstes, Me.txtPNR_als_nächstes, Me.Item29, Me.txtPNInkrement, Me.Item2, Me.txtKMQ, Me.Item22, Me.cmbSpeichernVorwahl,
            Me.Item32, Me.cmbBundesland, Me.Item30, Me.chkErsterStandpunktÖrtlich_Codierung_auswerten, Me.Item31, Me.Item27, Me.cmdGrund_als_Standard,
            Me.ItemPageBreak1, Me.Item28, Me.cmbGNSS_Antenne, Me.txtGNSS_Seriennummer, Me.cmbGNSS_Schnittstelle, Me.ItemGNSS_SchnittstelleTrenner, Me.cmdGNSS_Schnittstelle_Konfigurieren,
            Me.ItemGNSS_Trenner_1, Me.cmbGNSS_Internetzugang, Me.ItemGNSS_Trenner_2, Me.ItemGNSS_Trenner_3, Me.cmdGNSS_INET_neu, Me.cmdGNSS_INET_bearbeiten, Me.cmdGNSS_INET_löschen,
            Me.ItemGNSS_Trenner_4, Me.cmbGNSS_RTK_Profil, Me.ItemGNSS_Trenner_5, Me.ItemGNSS_Trenner_6, Me.cmdGNSS_RTK_neu, Me.cmdGNSS_RTK_bearbeiten, Me.cmdGNSS_RTK_löschen,
            Me.ItemGNSS_Trenner_7, Me.Item24, Me.Item25, Me.cmdGNSS_Verbindung, Me.Item26, Me.cmdGNSS_Einstellungen, Me.ItemGNSS_Platzhalter, Me.Item20, Me.cmdGNSS_als_Standard,
            Me.ItemPageBreak_MideVo1, Me.Item9, Me.cmbTachymetertyp, Me.Item10, Me.cmbTachymeterSchnittstelle, Me.Item21, Me.ItemcmdBluetooth_Platzhalter, Me.cmdBluetooth,
            Me.cmbFunkLinknummer, Me.cmbFunkKanal, Me.cmbFunkNetzwerkID, Me.Item18, Me.chkVerbindungHalten, Me.Item19, Me.Item14, Me.cmbLinExzArt, Me.Item15, Me.cmbSollwertabsteckung,
            Me.Item16, Me.Item23, Me.Item17, Me.cmdPolar_als_Standard,
            Me.ItemPageBreak2, Me.Item11, Me.cmbLST, Me.Item12, Me.txtoptionale_LST, Me.cmdAuswahl, Me.Item3, Me.cmbVorschrift, Me.Item4, Me.cmbFehlergrenze, Me.Item5, Me.cmdmittlRechtswert,
            Me.txtmittlRechtswert, Me.Item6, Me.cmdmittlGelHöhe, Me.txtmittlGelHöhe, Me.ItemTrenner_Erdradius, Me.txtErdradius, Me.ItemTrenner_Faktor, Me.headerFakt, Me.Item7, Me.Item13,
            Me.cmdLSTalsStandard,
            Me.ItemPageBreak3, Me.Item8, Me.cmbHST, Me.Item35, Me.itmHSTBeschreibung, Me.Item33, Me.cmbUndulationstabelle, Me.Item34, Me.cmdHSTalsStandard,
            Me.ItemPageBreak4, Me.Item36, Me.cmbDistotyp, Me.Item37, Me.cmdDisto_Bluetooth, Me.Item38, Me.cmdDisto_als_Standard, Me.ItemPageBreak_Disto})
        ' Each item a font of its own, as Skalieren scales an item's font once (one taken from the list, scaled with it, would grow twice)
        Dim Schrift As New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        For Each Item As Resco.Controls.DetailView.Item In Me.DetailView1.Items : Item.LabelFont = Schrift : Item.TextFont = Schrift : Next

        Me.cmdOK = New MideVo_Controls.ImageButton_MideVo With {.Name = "cmdOK", .Text = "OK", .Location = New System.Drawing.Point(133, 208), .Size = New System.Drawing.Size(89, 29),
            .BackColor = System.Drawing.Color.Silver, .FocusedBackColor = System.Drawing.Color.Orange, .Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Haken}
        Me.cmdAbbrechen = New MideVo_Controls.ImageButton_MideVo With {.Name = "cmdAbbrechen", .Text = "Abbrechen", .Location = New System.Drawing.Point(228, 208), .Size = New System.Drawing.Size(89, 29),
            .BackColor = System.Drawing.Color.Silver, .FocusedBackColor = System.Drawing.Color.Orange, .Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Schließen}

        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(320, 240)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        ' The buttons first, so that the list added after them lies below them (as in frmParameter_Bluetooth)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.Controls.Add(Me.DetailView1)
        Me.Name = "frmParameter"
    End Sub

    ''' <summary>
    ''' An empty, unframed row of the given height that takes no focus.
    ''' </summary>
    Private Shared Function Abstand(Höhe As Integer) As Resco.Controls.DetailView.Item
        Return New Resco.Controls.DetailView.Item With {.Enabled = False, .Height = Höhe, .ItemBorder = Resco.Controls.DetailView.ItemBorder.None}
    End Function
End Class
