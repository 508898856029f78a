Partial Public Class frmMain

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.UiPanelManager1 = New Janus.Windows.UI.Dock.UIPanelManager(Me.components)
        Me.uiPanel0 = New Janus.Windows.UI.Dock.UIPanel()
        Me.uiPanel0Container = New Janus.Windows.UI.Dock.UIPanelInnerContainer()
        Me.OfficeFormAdorner1 = New Janus.Windows.Ribbon.OfficeFormAdorner(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.picDevice = New System.Windows.Forms.PictureBox()
        Me.lbVerbindungsstatus = New System.Windows.Forms.Label()
        Me.cmdHandbuch = New Janus.Windows.EditControls.UIButton()
        Me.cmdÄnderungsliste = New Janus.Windows.EditControls.UIButton()
        Me.cmdUpdate_Download = New Janus.Windows.EditControls.UIButton()
        Me.cmdFernwartung = New Janus.Windows.EditControls.UIButton()
        Me.cmdGerätebildschirm = New Janus.Windows.EditControls.UIButton()
        Me.TabControl2 = New Janus.Windows.UI.Tab.UITab()
        Me.Tab_Installation = New Janus.Windows.UI.Tab.UITabPage()
        Me.Tab_Einrichtung = New Janus.Windows.UI.Tab.UITabPage()
        Me.Tab_Lizenz = New Janus.Windows.UI.Tab.UITabPage()
        Me.Tab_Datenaustausch = New Janus.Windows.UI.Tab.UITabPage()
        Me.lvInstallationen = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.cmdInstallieren = New Janus.Windows.EditControls.UIButton()
        Me.chkInstallStandardpfad = New Janus.Windows.EditControls.UICheckBox()
        Me.rbWinCE = New Janus.Windows.EditControls.UIRadioButton()
        Me.rbWinMobile = New Janus.Windows.EditControls.UIRadioButton()
        Me.cmdCompactFrameworkInstallieren = New Janus.Windows.EditControls.UIButton()
        Me.cmdCompactFramework_Meldungen_Installieren = New Janus.Windows.EditControls.UIButton()
        Me.cmdWindowsMobile_TodayScreen_Verknüpfung = New Janus.Windows.EditControls.UIButton()
        Me.cmdSoftlock = New Janus.Windows.EditControls.UIButton()
        Me.txtLizenzdatei = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdLizenzDateiSuchen = New Janus.Windows.EditControls.UIButton()
        Me.cmdLizenzAktualisieren = New Janus.Windows.EditControls.UIButton()
        Me.cmdDatenaustauschExport = New Janus.Windows.EditControls.UIButton()
        Me.cmdDatenaustauschImport = New Janus.Windows.EditControls.UIButton()
        Me.cmbGEOINTInstallation_Einrichtung = New Janus.Windows.EditControls.UIComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.cmdHoleDateien = New Janus.Windows.EditControls.UIButton()
        Me.TabControl1 = New Janus.Windows.UI.Tab.UITab()
        Me.cmdOK = New Janus.Windows.EditControls.UIButton()
        Me.cmdLöschen = New Janus.Windows.EditControls.UIButton()
        Me.cmdHoch = New Janus.Windows.EditControls.UIButton()
        Me.cmdRunter = New Janus.Windows.EditControls.UIButton()
        Me.cmdImport = New Janus.Windows.EditControls.UIButton()
        Me.cmdExport = New Janus.Windows.EditControls.UIButton()
        Me.TabPage_GEOINT_INI_allgemein = New Janus.Windows.UI.Tab.UITabPage()
        Me.TabPage_GEOINT_INI_Erfassung = New Janus.Windows.UI.Tab.UITabPage()
        Me.TabPage_SY_XML = New Janus.Windows.UI.Tab.UITabPage()
        Me.DataGridView_SY = New System.Windows.Forms.DataGridView()
        Me.TabPage_GEOINT_INI_Grafik = New Janus.Windows.UI.Tab.UITabPage()
        Me.TabPage_AUTOgraf = New Janus.Windows.UI.Tab.UITabPage()
        Me.TabPage_LST_XML = New Janus.Windows.UI.Tab.UITabPage()
        Me.DataGridView_LST = New System.Windows.Forms.DataGridView()
        Me.TabPage_HST_XML = New Janus.Windows.UI.Tab.UITabPage()
        Me.DataGridView_HST = New System.Windows.Forms.DataGridView()
        Me.TabPage_RH_XML = New Janus.Windows.UI.Tab.UITabPage()
        Me.DataGridView_AH_RH = New System.Windows.Forms.DataGridView()
        Me.TabPage_Exzentren_XML = New Janus.Windows.UI.Tab.UITabPage()
        Me.DataGridView_Exzentren = New System.Windows.Forms.DataGridView()
        Me.TabPage_Prismen_XML = New Janus.Windows.UI.Tab.UITabPage()
        Me.DataGridView_Prismen = New System.Windows.Forms.DataGridView()
        Me.TabPage_ABM_XML = New Janus.Windows.UI.Tab.UITabPage()
        Me.DataGridView_ABM = New System.Windows.Forms.DataGridView()
        Me.TabPage_DES_XML = New Janus.Windows.UI.Tab.UITabPage()
        Me.DataGridView_DES = New System.Windows.Forms.DataGridView()
        Me.TabPage_GST_XML = New Janus.Windows.UI.Tab.UITabPage()
        Me.DataGridView_GST = New System.Windows.Forms.DataGridView()
        Me.TabPage_KST_XML = New Janus.Windows.UI.Tab.UITabPage()
        Me.DataGridView_KST = New System.Windows.Forms.DataGridView()
        Me.TabPage_Bemerkungen_XML = New Janus.Windows.UI.Tab.UITabPage()
        Me.DataGridView_Bemerkungen = New System.Windows.Forms.DataGridView()
        Me.TabPage_Meßstapel_XML = New Janus.Windows.UI.Tab.UITabPage()
        Me.DataGridView_Meßstapel = New System.Windows.Forms.DataGridView()
        Me.TabPage_GEOID = New Janus.Windows.UI.Tab.UITabPage()
        Me.txtPNRSuchradius = New NumericUpDownPELVOMEX()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cmbArtDerRestklaffenverteilung = New Janus.Windows.EditControls.UIComboBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.chkDatenbankenKomprimieren = New Janus.Windows.EditControls.UICheckBox()
        Me.cmbBundesland = New Janus.Windows.EditControls.UIComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cmbBeziehung_SY_BEM = New Janus.Windows.EditControls.UIComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.txtErdradius = New NumericUpDownPELVOMEX()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.cmbVorwahlBerechnung = New Janus.Windows.EditControls.UIComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtPNR_Inkrement = New NumericUpDownPELVOMEX()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkAuswertung_Mittelung_Punktcodes = New Janus.Windows.EditControls.UICheckBox()
        Me.chkAuswahllisten_Auswahl_merken = New Janus.Windows.EditControls.UICheckBox()
        Me.chkAuswertung_erster_Standpunkt_örtlich = New Janus.Windows.EditControls.UICheckBox()
        Me.chkPNR_OA_Automatik_je_Objektart = New Janus.Windows.EditControls.UICheckBox()
        Me.chkKontrollpunkt_anbieten = New Janus.Windows.EditControls.UICheckBox()
        Me.chkDatenaustausch_Kontrollpunkt_Prüfung = New Janus.Windows.EditControls.UICheckBox()
        Me.cmbSicherungsintervall = New Janus.Windows.EditControls.UIComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbSicherungslaufwerk = New Janus.Windows.EditControls.UIComboBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.chkProjekteSichern = New Janus.Windows.EditControls.UICheckBox()
        Me.txtSicherungsverzeichnis = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.cmdSicherungsverzeichnis = New Janus.Windows.EditControls.UIButton()
        Me.chkAuswertung_Standpunkt_ohne_Ziele = New Janus.Windows.EditControls.UICheckBox()
        Me.chkKanal_FehlerVerteilen = New Janus.Windows.EditControls.UICheckBox()
        Me.txtKanal_KonstanterAbstand = New NumericUpDownPELVOMEX()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.txtKanal_Fehlertoleranz = New NumericUpDownPELVOMEX()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.txtKanal_Prismenabstand = New NumericUpDownPELVOMEX()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.txtGPS_Höhenoffset = New NumericUpDownPELVOMEX()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.txtGPS_Elevationsmaske = New NumericUpDownPELVOMEX()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.cmbGPS_Kontrolle_DOP = New Janus.Windows.EditControls.UIComboBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.txtGPS_Kontrolle_DOP = New NumericUpDownPELVOMEX()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtGPS_Kontrolle_KQ = New NumericUpDownPELVOMEX()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.cmbGPS_Kontrolle_Qualität = New Janus.Windows.EditControls.UIComboBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtGPS_Messung_automatisch_beenden_Epochen = New NumericUpDownPELVOMEX()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.chkGPS_Messung_automatisch_beenden = New Janus.Windows.EditControls.UICheckBox()
        Me.txtAbsteckung_PNR_Zuschlag = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.cmbBildschirmTastatur = New Janus.Windows.EditControls.UIComboBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.chkGPS_PunkteSortiertExportieren = New Janus.Windows.EditControls.UICheckBox()
        Me.chkInternesGPSnutzen = New Janus.Windows.EditControls.UICheckBox()
        Me.txtGPS_Nachmessung_Anzahl = New NumericUpDownPELVOMEX()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.chkTastenton = New Janus.Windows.EditControls.UICheckBox()
        Me.txtGPS_Einzelmessung_im_Durchmesser = New NumericUpDownPELVOMEX()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cmbEMessung_Winkel = New Janus.Windows.EditControls.UIComboBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.txtGPS_Messung_Messungsverzögerung = New NumericUpDownPELVOMEX()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.tbFotos_Projekt = New Janus.Windows.EditControls.UITrackBar()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.lbFotos_Projekt = New System.Windows.Forms.Label()
        Me.tbFotos_Messung = New Janus.Windows.EditControls.UITrackBar()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.lbFotos_Messung = New System.Windows.Forms.Label()
        Me.chkAbsteckung_PNR_ZuschlagAbfragen = New Janus.Windows.EditControls.UICheckBox()
        Me.cmbGPS_DefaultGST = New Janus.Windows.EditControls.UIComboBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.txtGPS_Antennenhöhe_Fix = New NumericUpDownPELVOMEX()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.chkGPS_Antennenhöhe_Fix = New Janus.Windows.EditControls.UICheckBox()
        Me.chkGPS_Mittelung_ZeitlicherAbstand = New Janus.Windows.EditControls.UICheckBox()
        Me.chkGPS_Mittelung_VRS = New Janus.Windows.EditControls.UICheckBox()
        Me.txtGPS_Mittelung_ZeitlicherAbstand = New NumericUpDownPELVOMEX()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.cmbKompasskorrektur = New Janus.Windows.EditControls.UIComboBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.cmbAbsteckungPunktcode = New Janus.Windows.EditControls.UIComboBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.chkGPS_Messung_schlechte_Epochen_verwerfen = New Janus.Windows.EditControls.UICheckBox()
        Me.txtPunktMaximalgröße = New NumericUpDownPELVOMEX()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.txtTextMaximalgröße = New NumericUpDownPELVOMEX()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.txtTextMinimalgröße = New NumericUpDownPELVOMEX()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.txtLinieMaximalbreite = New NumericUpDownPELVOMEX()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.chkGrafik_Farbe_anhand_DES = New Janus.Windows.EditControls.UICheckBox()
        Me.txtGrafik_Details = New NumericUpDownPELVOMEX()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.txtGrafik_Umringsfaktor_Berechnungszoom = New NumericUpDownPELVOMEX()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.cmbGrafik_Punktauswahl_AltNeu = New Janus.Windows.EditControls.UIComboBox()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.cmbGrafik_Schnittstelle = New Janus.Windows.EditControls.UIComboBox()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.chkPunktliste_GST_anzeigen = New Janus.Windows.EditControls.UICheckBox()
        Me.cmbPunktliste_GST_anzeigen = New Janus.Windows.EditControls.UIComboBox()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.chkPNRFelder_GST_anzeigen = New Janus.Windows.EditControls.UICheckBox()
        Me.cmbPNRFelder_GST_anzeigen = New Janus.Windows.EditControls.UIComboBox()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.cmbLinienart_Standard = New Janus.Windows.EditControls.UIComboBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.cmbLiniensortierung = New Janus.Windows.EditControls.UIComboBox()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.txtHilfspunkte_StartPNR = New NumericUpDownPELVOMEX()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.txtHilfspunkte_GST = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.chkHilfspunkte_Suchen = New Janus.Windows.EditControls.UICheckBox()
        Me.cmdLinienarten_G8L_importieren = New Janus.Windows.EditControls.UIButton()
        Me.txtGST_Farbe_1 = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.cmdGST_Farbe_1 = New Janus.Windows.EditControls.UIButton()
        Me.txtGST_Farbe_2 = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.cmdGST_Farbe_2 = New Janus.Windows.EditControls.UIButton()
        Me.txtGST_Farbe_3 = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.cmdGST_Farbe_3 = New Janus.Windows.EditControls.UIButton()
        Me.txtGST_Farbe_4 = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.cmdGST_Farbe_4 = New Janus.Windows.EditControls.UIButton()
        Me.txtGST_Farbe_5 = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.cmdGST_Farbe_5 = New Janus.Windows.EditControls.UIButton()
        Me.txtDES_Farbe_1 = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.cmdDES_Farbe_1 = New Janus.Windows.EditControls.UIButton()
        Me.txtDES_Farbe_2 = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.cmdDES_Farbe_2 = New Janus.Windows.EditControls.UIButton()
        Me.txtDES_Farbe_3 = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cmdDES_Farbe_3 = New Janus.Windows.EditControls.UIButton()
        Me.txtDES_Farbe_4 = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cmdDES_Farbe_4 = New Janus.Windows.EditControls.UIButton()
        Me.txtDES_Farbe_5 = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cmdDES_Farbe_5 = New Janus.Windows.EditControls.UIButton()
        Me.txtSY31 = New NumericUpDownPELVOMEX()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtSY32 = New NumericUpDownPELVOMEX()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtSY81 = New NumericUpDownPELVOMEX()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtSY82 = New NumericUpDownPELVOMEX()
        Me.Label96 = New System.Windows.Forms.Label()
        Me.txtSY83 = New NumericUpDownPELVOMEX()
        Me.Label80 = New System.Windows.Forms.Label()
        Me.txtSY6 = New NumericUpDownPELVOMEX()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.cmbLinienart_SY_31_32 = New Janus.Windows.EditControls.UIComboBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.cmbLinienart_SY_6 = New Janus.Windows.EditControls.UIComboBox()
        Me.Label83 = New System.Windows.Forms.Label()
        Me.DataGridView_AUTOgraf = New System.Windows.Forms.DataGridView()
        Me.cStartcode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cLinienart = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cVorschau = New System.Windows.Forms.DataGridViewImageColumn()
        Me.txtGeoidundulationsdatei = New Janus.Windows.GridEX.EditControls.EditBox()
        Me.Label86 = New System.Windows.Forms.Label()
        Me.cmdGeoidtabelle_Suchen = New Janus.Windows.EditControls.UIButton()
        Me.cmdGeoidtabelle_Übertragen = New Janus.Windows.EditControls.UIButton()
        CType(Me.UiPanelManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uiPanel0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OfficeFormAdorner1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_SY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_LST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_HST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_AH_RH, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_Exzentren, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_Prismen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_ABM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_DES, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_GST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_KST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_Bemerkungen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_Meßstapel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPNRSuchradius, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtErdradius, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPNR_Inkrement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtKanal_KonstanterAbstand, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtKanal_Fehlertoleranz, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtKanal_Prismenabstand, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGPS_Höhenoffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGPS_Elevationsmaske, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGPS_Kontrolle_DOP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGPS_Kontrolle_KQ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGPS_Messung_automatisch_beenden_Epochen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGPS_Nachmessung_Anzahl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGPS_Einzelmessung_im_Durchmesser, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGPS_Messung_Messungsverzögerung, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbFotos_Projekt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbFotos_Messung, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGPS_Antennenhöhe_Fix, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGPS_Mittelung_ZeitlicherAbstand, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPunktMaximalgröße, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTextMaximalgröße, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTextMinimalgröße, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLinieMaximalbreite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrafik_Details, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrafik_Umringsfaktor_Berechnungszoom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHilfspunkte_StartPNR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSY31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSY32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSY81, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSY82, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSY83, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSY6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_AUTOgraf, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.uiPanel0.SuspendLayout()
        Me.uiPanel0Container.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.Tab_Installation.SuspendLayout()
        Me.Tab_Lizenz.SuspendLayout()
        Me.Tab_Datenaustausch.SuspendLayout()
        Me.Tab_Einrichtung.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage_SY_XML.SuspendLayout()
        Me.TabPage_LST_XML.SuspendLayout()
        Me.TabPage_HST_XML.SuspendLayout()
        Me.TabPage_RH_XML.SuspendLayout()
        Me.TabPage_Exzentren_XML.SuspendLayout()
        Me.TabPage_Prismen_XML.SuspendLayout()
        Me.TabPage_ABM_XML.SuspendLayout()
        Me.TabPage_DES_XML.SuspendLayout()
        Me.TabPage_GST_XML.SuspendLayout()
        Me.TabPage_KST_XML.SuspendLayout()
        Me.TabPage_Bemerkungen_XML.SuspendLayout()
        Me.TabPage_Meßstapel_XML.SuspendLayout()
        Me.TabPage_GEOINT_INI_allgemein.SuspendLayout()
        Me.TabPage_GEOINT_INI_Erfassung.SuspendLayout()
        Me.TabPage_GEOINT_INI_Grafik.SuspendLayout()
        Me.TabPage_AUTOgraf.SuspendLayout()
        Me.TabPage_GEOID.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 2000
        '
        'Timer2
        '
        Me.Timer2.Interval = 500
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList1.Images.Add(System.Drawing.SystemIcons.Information.ToBitmap())
        Me.ImageList1.Images.Add(System.Drawing.SystemIcons.Warning.ToBitmap())
        '
        'OfficeFormAdorner1
        '
        Me.OfficeFormAdorner1.EnableGlassEffect = False
        Me.OfficeFormAdorner1.Form = Me
        Me.OfficeFormAdorner1.OfficeColorScheme = Janus.Windows.Ribbon.OfficeColorScheme.DarkGray
        Me.OfficeFormAdorner1.VisualStyle = Janus.Windows.Ribbon.VisualStyle.Office2007
        '
        'UiPanelManager1
        '
        Me.UiPanelManager1.ContainerControl = Me
        Me.UiPanelManager1.OfficeColorScheme = Janus.Windows.UI.OfficeColorScheme.DarkGray
        Me.UiPanelManager1.VisualStyle = Janus.Windows.UI.Dock.PanelVisualStyle.Office2007
        '
        'uiPanel0
        '
        Me.uiPanel0.Id = New System.Guid("3f1c2b7e-5d8a-4c61-9b0e-7a2d4e6f8c10")
        Me.UiPanelManager1.Panels.Add(Me.uiPanel0)
        Me.UiPanelManager1.BeginPanelInfo()
        Me.UiPanelManager1.AddDockPanelInfo(New System.Guid("3f1c2b7e-5d8a-4c61-9b0e-7a2d4e6f8c10"), Janus.Windows.UI.Dock.PanelDockStyle.Fill, New System.Drawing.Size(1100, 720), True)
        Me.UiPanelManager1.EndPanelInfo()
        Me.uiPanel0.CaptionVisible = Janus.Windows.UI.InheritableBoolean.[False]
        Me.uiPanel0.InnerAreaStyle = Janus.Windows.UI.Dock.PanelInnerAreaStyle.Flat
        Me.uiPanel0.InnerContainer = Me.uiPanel0Container
        Me.uiPanel0.InnerContainerFormatStyle.BackColor = System.Drawing.Color.WhiteSmoke
        Me.uiPanel0.Location = New System.Drawing.Point(0, 0)
        Me.uiPanel0.Name = "uiPanel0"
        Me.uiPanel0.Size = New System.Drawing.Size(1100, 720)
        Me.uiPanel0.TabIndex = 0
        '
        'uiPanel0Container
        '
        Me.uiPanel0Container.Location = New System.Drawing.Point(0, 0)
        Me.uiPanel0Container.Name = "uiPanel0Container"
        Me.uiPanel0Container.Size = New System.Drawing.Size(1100, 720)
        '
        'picLogo
        '
        Me.picLogo.Location = New System.Drawing.Point(10, 8)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(140, 48)
        '
        'picDevice
        '
        Me.picDevice.Location = New System.Drawing.Point(160, 8)
        Me.picDevice.Name = "picDevice"
        Me.picDevice.Size = New System.Drawing.Size(48, 48)
        Me.picDevice.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'lbVerbindungsstatus
        '
        Me.lbVerbindungsstatus.Location = New System.Drawing.Point(215, 24)
        Me.lbVerbindungsstatus.Name = "lbVerbindungsstatus"
        Me.lbVerbindungsstatus.Size = New System.Drawing.Size(300, 20)
        Me.lbVerbindungsstatus.Text = "Kein Gerät verbunden"
        '
        'cmdHandbuch
        '
        Me.cmdHandbuch.Location = New System.Drawing.Point(530, 12)
        Me.cmdHandbuch.Name = "cmdHandbuch"
        Me.cmdHandbuch.Size = New System.Drawing.Size(108, 40)
        Me.cmdHandbuch.Text = "Handbuch"
        Me.cmdHandbuch.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdÄnderungsliste
        '
        Me.cmdÄnderungsliste.Location = New System.Drawing.Point(642, 12)
        Me.cmdÄnderungsliste.Name = "cmdÄnderungsliste"
        Me.cmdÄnderungsliste.Size = New System.Drawing.Size(108, 40)
        Me.cmdÄnderungsliste.Text = "Änderungsliste"
        Me.cmdÄnderungsliste.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdUpdate_Download
        '
        Me.cmdUpdate_Download.Location = New System.Drawing.Point(754, 12)
        Me.cmdUpdate_Download.Name = "cmdUpdate_Download"
        Me.cmdUpdate_Download.Size = New System.Drawing.Size(108, 40)
        Me.cmdUpdate_Download.Text = "Update"
        Me.cmdUpdate_Download.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdFernwartung
        '
        Me.cmdFernwartung.Location = New System.Drawing.Point(866, 12)
        Me.cmdFernwartung.Name = "cmdFernwartung"
        Me.cmdFernwartung.Size = New System.Drawing.Size(108, 40)
        Me.cmdFernwartung.Text = "Fernwartung"
        Me.cmdFernwartung.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdGerätebildschirm
        '
        Me.cmdGerätebildschirm.Location = New System.Drawing.Point(978, 12)
        Me.cmdGerätebildschirm.Name = "cmdGerätebildschirm"
        Me.cmdGerätebildschirm.Size = New System.Drawing.Size(108, 40)
        Me.cmdGerätebildschirm.Text = "Gerätebildschirm"
        Me.cmdGerätebildschirm.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'TabControl2
        '
        Me.TabControl2.Location = New System.Drawing.Point(10, 64)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.Size = New System.Drawing.Size(1080, 646)
        Me.TabControl2.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'Tab_Installation
        '
        Me.Tab_Installation.Name = "Tab_Installation"
        Me.Tab_Installation.Text = "Installation"
        '
        'Tab_Einrichtung
        '
        Me.Tab_Einrichtung.Name = "Tab_Einrichtung"
        Me.Tab_Einrichtung.Text = "Einrichtung"
        '
        'Tab_Lizenz
        '
        Me.Tab_Lizenz.Name = "Tab_Lizenz"
        Me.Tab_Lizenz.Text = "Lizenz"
        '
        'Tab_Datenaustausch
        '
        Me.Tab_Datenaustausch.Name = "Tab_Datenaustausch"
        Me.Tab_Datenaustausch.Text = "Datenaustausch"
        '
        'lvInstallationen
        '
        Me.lvInstallationen.Location = New System.Drawing.Point(10, 10)
        Me.lvInstallationen.Name = "lvInstallationen"
        Me.lvInstallationen.Size = New System.Drawing.Size(700, 300)
        Me.ColumnHeader1.Text = "Installationsverzeichnis"
        Me.ColumnHeader1.Width = 400
        Me.ColumnHeader2.Text = "Version"
        Me.ColumnHeader2.Width = 140
        Me.ColumnHeader3.Text = ""
        Me.ColumnHeader3.Width = 150
        Me.lvInstallationen.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvInstallationen.View = System.Windows.Forms.View.Details
        Me.lvInstallationen.OwnerDraw = True
        Me.lvInstallationen.FullRowSelect = True
        '
        'cmdInstallieren
        '
        Me.cmdInstallieren.Location = New System.Drawing.Point(730, 10)
        Me.cmdInstallieren.Name = "cmdInstallieren"
        Me.cmdInstallieren.Size = New System.Drawing.Size(300, 40)
        Me.cmdInstallieren.Text = "NorbeTia installieren"
        '
        'chkInstallStandardpfad
        '
        Me.chkInstallStandardpfad.Location = New System.Drawing.Point(730, 60)
        Me.chkInstallStandardpfad.Name = "chkInstallStandardpfad"
        Me.chkInstallStandardpfad.Size = New System.Drawing.Size(400, 22)
        Me.chkInstallStandardpfad.Text = "im Standardverzeichnis installieren"
        Me.chkInstallStandardpfad.Checked = True
        '
        'rbWinCE
        '
        Me.rbWinCE.Location = New System.Drawing.Point(10, 330)
        Me.rbWinCE.Name = "rbWinCE"
        Me.rbWinCE.Size = New System.Drawing.Size(130, 22)
        Me.rbWinCE.Text = "Windows CE"
        '
        'rbWinMobile
        '
        Me.rbWinMobile.Location = New System.Drawing.Point(150, 330)
        Me.rbWinMobile.Name = "rbWinMobile"
        Me.rbWinMobile.Size = New System.Drawing.Size(160, 22)
        Me.rbWinMobile.Text = "Windows Mobile"
        '
        'cmdCompactFrameworkInstallieren
        '
        Me.cmdCompactFrameworkInstallieren.Location = New System.Drawing.Point(10, 360)
        Me.cmdCompactFrameworkInstallieren.Name = "cmdCompactFrameworkInstallieren"
        Me.cmdCompactFrameworkInstallieren.Size = New System.Drawing.Size(300, 40)
        Me.cmdCompactFrameworkInstallieren.Text = ".NET Compact Framework 3.5 installieren"
        '
        'cmdCompactFramework_Meldungen_Installieren
        '
        Me.cmdCompactFramework_Meldungen_Installieren.Location = New System.Drawing.Point(320, 360)
        Me.cmdCompactFramework_Meldungen_Installieren.Name = "cmdCompactFramework_Meldungen_Installieren"
        Me.cmdCompactFramework_Meldungen_Installieren.Size = New System.Drawing.Size(300, 40)
        Me.cmdCompactFramework_Meldungen_Installieren.Text = "Compact-Framework-Meldungen installieren"
        '
        'cmdWindowsMobile_TodayScreen_Verknüpfung
        '
        Me.cmdWindowsMobile_TodayScreen_Verknüpfung.Location = New System.Drawing.Point(630, 360)
        Me.cmdWindowsMobile_TodayScreen_Verknüpfung.Name = "cmdWindowsMobile_TodayScreen_Verknüpfung"
        Me.cmdWindowsMobile_TodayScreen_Verknüpfung.Size = New System.Drawing.Size(300, 40)
        Me.cmdWindowsMobile_TodayScreen_Verknüpfung.Text = "Heute-Bildschirm-Verknüpfung installieren"
        '
        'cmdSoftlock
        '
        Me.cmdSoftlock.Location = New System.Drawing.Point(10, 10)
        Me.cmdSoftlock.Name = "cmdSoftlock"
        Me.cmdSoftlock.Size = New System.Drawing.Size(300, 40)
        Me.cmdSoftlock.Text = "Softlock erzeugen"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(10, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(230, 18)
        Me.Label2.Text = "Lizenzdatei:"
        '
        'txtLizenzdatei
        '
        Me.txtLizenzdatei.Location = New System.Drawing.Point(245, 70)
        Me.txtLizenzdatei.Name = "txtLizenzdatei"
        Me.txtLizenzdatei.Size = New System.Drawing.Size(500, 22)
        Me.txtLizenzdatei.AllowDrop = True
        '
        'cmdLizenzDateiSuchen
        '
        Me.cmdLizenzDateiSuchen.Location = New System.Drawing.Point(755, 68)
        Me.cmdLizenzDateiSuchen.Name = "cmdLizenzDateiSuchen"
        Me.cmdLizenzDateiSuchen.Size = New System.Drawing.Size(120, 26)
        Me.cmdLizenzDateiSuchen.Text = "Suchen..."
        '
        'cmdLizenzAktualisieren
        '
        Me.cmdLizenzAktualisieren.Location = New System.Drawing.Point(10, 110)
        Me.cmdLizenzAktualisieren.Name = "cmdLizenzAktualisieren"
        Me.cmdLizenzAktualisieren.Size = New System.Drawing.Size(300, 40)
        Me.cmdLizenzAktualisieren.Text = "Lizenz übertragen"
        '
        'cmdDatenaustauschExport
        '
        Me.cmdDatenaustauschExport.Location = New System.Drawing.Point(10, 10)
        Me.cmdDatenaustauschExport.Name = "cmdDatenaustauschExport"
        Me.cmdDatenaustauschExport.Size = New System.Drawing.Size(300, 40)
        Me.cmdDatenaustauschExport.Text = "Einstellungen exportieren (ZIP)..."
        '
        'cmdDatenaustauschImport
        '
        Me.cmdDatenaustauschImport.Location = New System.Drawing.Point(10, 60)
        Me.cmdDatenaustauschImport.Name = "cmdDatenaustauschImport"
        Me.cmdDatenaustauschImport.Size = New System.Drawing.Size(300, 40)
        Me.cmdDatenaustauschImport.Text = "Einstellungen importieren (ZIP)..."
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(10, 15)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(230, 18)
        Me.Label17.Text = "NorbeTia-Installation:"
        '
        'cmbGEOINTInstallation_Einrichtung
        '
        Me.cmbGEOINTInstallation_Einrichtung.Location = New System.Drawing.Point(245, 12)
        Me.cmbGEOINTInstallation_Einrichtung.Name = "cmbGEOINTInstallation_Einrichtung"
        Me.cmbGEOINTInstallation_Einrichtung.Size = New System.Drawing.Size(400, 22)
        '
        'cmdHoleDateien
        '
        Me.cmdHoleDateien.Location = New System.Drawing.Point(655, 9)
        Me.cmdHoleDateien.Name = "cmdHoleDateien"
        Me.cmdHoleDateien.Size = New System.Drawing.Size(160, 28)
        Me.cmdHoleDateien.Text = "Dateien neu laden"
        '
        'TabControl1
        '
        Me.TabControl1.Location = New System.Drawing.Point(10, 44)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Size = New System.Drawing.Size(900, 560)
        Me.TabControl1.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(920, 44)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(150, 40)
        Me.cmdOK.Text = "Speichern"
        Me.cmdOK.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdLöschen
        '
        Me.cmdLöschen.Location = New System.Drawing.Point(920, 92)
        Me.cmdLöschen.Name = "cmdLöschen"
        Me.cmdLöschen.Size = New System.Drawing.Size(150, 40)
        Me.cmdLöschen.Text = "Löschen"
        Me.cmdLöschen.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdHoch
        '
        Me.cmdHoch.Location = New System.Drawing.Point(920, 140)
        Me.cmdHoch.Name = "cmdHoch"
        Me.cmdHoch.Size = New System.Drawing.Size(150, 40)
        Me.cmdHoch.Text = "Nach oben"
        Me.cmdHoch.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdRunter
        '
        Me.cmdRunter.Location = New System.Drawing.Point(920, 188)
        Me.cmdRunter.Name = "cmdRunter"
        Me.cmdRunter.Size = New System.Drawing.Size(150, 40)
        Me.cmdRunter.Text = "Nach unten"
        Me.cmdRunter.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdImport
        '
        Me.cmdImport.Location = New System.Drawing.Point(920, 236)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(150, 40)
        Me.cmdImport.Text = "Importieren..."
        Me.cmdImport.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'cmdExport
        '
        Me.cmdExport.Location = New System.Drawing.Point(920, 284)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(150, 40)
        Me.cmdExport.Text = "Exportieren..."
        Me.cmdExport.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'TabPage_GEOINT_INI_allgemein
        '
        Me.TabPage_GEOINT_INI_allgemein.Name = "TabPage_GEOINT_INI_allgemein"
        Me.TabPage_GEOINT_INI_allgemein.Text = "Allgemein"
        '
        'TabPage_GEOINT_INI_Erfassung
        '
        Me.TabPage_GEOINT_INI_Erfassung.Name = "TabPage_GEOINT_INI_Erfassung"
        Me.TabPage_GEOINT_INI_Erfassung.Text = "Erfassung"
        '
        'TabPage_SY_XML
        '
        Me.TabPage_SY_XML.Name = "TabPage_SY_XML"
        Me.TabPage_SY_XML.Text = "Symbolcodes"
        '
        'DataGridView_SY
        '
        Me.DataGridView_SY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_SY.Name = "DataGridView_SY"
        '
        'TabPage_GEOINT_INI_Grafik
        '
        Me.TabPage_GEOINT_INI_Grafik.Name = "TabPage_GEOINT_INI_Grafik"
        Me.TabPage_GEOINT_INI_Grafik.Text = "Grafik"
        '
        'TabPage_AUTOgraf
        '
        Me.TabPage_AUTOgraf.Name = "TabPage_AUTOgraf"
        Me.TabPage_AUTOgraf.Text = "AUTOgraf"
        '
        'TabPage_LST_XML
        '
        Me.TabPage_LST_XML.Name = "TabPage_LST_XML"
        Me.TabPage_LST_XML.Text = "LST"
        '
        'DataGridView_LST
        '
        Me.DataGridView_LST.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_LST.Name = "DataGridView_LST"
        '
        'TabPage_HST_XML
        '
        Me.TabPage_HST_XML.Name = "TabPage_HST_XML"
        Me.TabPage_HST_XML.Text = "HST"
        '
        'DataGridView_HST
        '
        Me.DataGridView_HST.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_HST.Name = "DataGridView_HST"
        '
        'TabPage_RH_XML
        '
        Me.TabPage_RH_XML.Name = "TabPage_RH_XML"
        Me.TabPage_RH_XML.Text = "Reflektor-/Antennenhöhen"
        '
        'DataGridView_AH_RH
        '
        Me.DataGridView_AH_RH.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_AH_RH.Name = "DataGridView_AH_RH"
        '
        'TabPage_Exzentren_XML
        '
        Me.TabPage_Exzentren_XML.Name = "TabPage_Exzentren_XML"
        Me.TabPage_Exzentren_XML.Text = "Exzentren"
        '
        'DataGridView_Exzentren
        '
        Me.DataGridView_Exzentren.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_Exzentren.Name = "DataGridView_Exzentren"
        '
        'TabPage_Prismen_XML
        '
        Me.TabPage_Prismen_XML.Name = "TabPage_Prismen_XML"
        Me.TabPage_Prismen_XML.Text = "Prismen"
        '
        'DataGridView_Prismen
        '
        Me.DataGridView_Prismen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_Prismen.Name = "DataGridView_Prismen"
        '
        'TabPage_ABM_XML
        '
        Me.TabPage_ABM_XML.Name = "TabPage_ABM_XML"
        Me.TabPage_ABM_XML.Text = "Abmarkungsarten"
        '
        'DataGridView_ABM
        '
        Me.DataGridView_ABM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_ABM.Name = "DataGridView_ABM"
        '
        'TabPage_DES_XML
        '
        Me.TabPage_DES_XML.Name = "TabPage_DES_XML"
        Me.TabPage_DES_XML.Text = "Herkunft"
        '
        'DataGridView_DES
        '
        Me.DataGridView_DES.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_DES.Name = "DataGridView_DES"
        '
        'TabPage_GST_XML
        '
        Me.TabPage_GST_XML.Name = "TabPage_GST_XML"
        Me.TabPage_GST_XML.Text = "Genauigkeitsstufen"
        '
        'DataGridView_GST
        '
        Me.DataGridView_GST.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_GST.Name = "DataGridView_GST"
        '
        'TabPage_KST_XML
        '
        Me.TabPage_KST_XML.Name = "TabPage_KST_XML"
        Me.TabPage_KST_XML.Text = "Koordinatenstatus"
        '
        'DataGridView_KST
        '
        Me.DataGridView_KST.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_KST.Name = "DataGridView_KST"
        '
        'TabPage_Bemerkungen_XML
        '
        Me.TabPage_Bemerkungen_XML.Name = "TabPage_Bemerkungen_XML"
        Me.TabPage_Bemerkungen_XML.Text = "Bemerkungen"
        '
        'DataGridView_Bemerkungen
        '
        Me.DataGridView_Bemerkungen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_Bemerkungen.Name = "DataGridView_Bemerkungen"
        '
        'TabPage_Meßstapel_XML
        '
        Me.TabPage_Meßstapel_XML.Name = "TabPage_Meßstapel_XML"
        Me.TabPage_Meßstapel_XML.Text = "Meßstapel"
        '
        'DataGridView_Meßstapel
        '
        Me.DataGridView_Meßstapel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_Meßstapel.Name = "DataGridView_Meßstapel"
        '
        'TabPage_GEOID
        '
        Me.TabPage_GEOID.Name = "TabPage_GEOID"
        Me.TabPage_GEOID.Text = "Geoid"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(10, 13)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(230, 18)
        Me.Label15.Text = "PNR-Suchradius [m]:"
        '
        'txtPNRSuchradius
        '
        Me.txtPNRSuchradius.Location = New System.Drawing.Point(245, 10)
        Me.txtPNRSuchradius.Name = "txtPNRSuchradius"
        Me.txtPNRSuchradius.Size = New System.Drawing.Size(110, 22)
        Me.txtPNRSuchradius.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtPNRSuchradius.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        Me.txtPNRSuchradius.DecimalPlaces = 3
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(10, 43)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(230, 18)
        Me.Label19.Text = "Restklaffenverteilung:"
        '
        'cmbArtDerRestklaffenverteilung
        '
        Me.cmbArtDerRestklaffenverteilung.Location = New System.Drawing.Point(245, 40)
        Me.cmbArtDerRestklaffenverteilung.Name = "cmbArtDerRestklaffenverteilung"
        Me.cmbArtDerRestklaffenverteilung.Size = New System.Drawing.Size(170, 22)
        Me.cmbArtDerRestklaffenverteilung.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("keine", 0), New Janus.Windows.EditControls.UIComboBoxItem("Wichtung 1/s", 1), New Janus.Windows.EditControls.UIComboBoxItem("Wichtung 1/s²", 2)})
        '
        'chkDatenbankenKomprimieren
        '
        Me.chkDatenbankenKomprimieren.Location = New System.Drawing.Point(10, 70)
        Me.chkDatenbankenKomprimieren.Name = "chkDatenbankenKomprimieren"
        Me.chkDatenbankenKomprimieren.Size = New System.Drawing.Size(400, 22)
        Me.chkDatenbankenKomprimieren.Text = "Datenbanken komprimieren"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(10, 103)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(230, 18)
        Me.Label18.Text = "Bundesland:"
        '
        'cmbBundesland
        '
        Me.cmbBundesland.Location = New System.Drawing.Point(245, 100)
        Me.cmbBundesland.Name = "cmbBundesland"
        Me.cmbBundesland.Size = New System.Drawing.Size(170, 22)
        Me.cmbBundesland.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("Baden-Württemberg", "BW"), New Janus.Windows.EditControls.UIComboBoxItem("Bayern", "BY"), New Janus.Windows.EditControls.UIComboBoxItem("Berlin", "BE"), New Janus.Windows.EditControls.UIComboBoxItem("Brandenburg", "BB"), New Janus.Windows.EditControls.UIComboBoxItem("Bremen", "HB"), New Janus.Windows.EditControls.UIComboBoxItem("Hamburg", "HH"), New Janus.Windows.EditControls.UIComboBoxItem("Hessen", "HE"), New Janus.Windows.EditControls.UIComboBoxItem("Mecklenburg-Vorpommern", "MV"), New Janus.Windows.EditControls.UIComboBoxItem("Niedersachsen", "NI"), New Janus.Windows.EditControls.UIComboBoxItem("Nordrhein-Westfalen", "NW"), New Janus.Windows.EditControls.UIComboBoxItem("Rheinland-Pfalz", "RP"), New Janus.Windows.EditControls.UIComboBoxItem("Saarland", "SL"), New Janus.Windows.EditControls.UIComboBoxItem("Sachsen", "SN"), New Janus.Windows.EditControls.UIComboBoxItem("Sachsen-Anhalt", "ST"), New Janus.Windows.EditControls.UIComboBoxItem("Schleswig-Holstein", "SH"), New Janus.Windows.EditControls.UIComboBoxItem("Thüringen", "TH")})
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(10, 133)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(230, 18)
        Me.Label25.Text = "Beziehung SY - Bemerkung:"
        '
        'cmbBeziehung_SY_BEM
        '
        Me.cmbBeziehung_SY_BEM.Location = New System.Drawing.Point(245, 130)
        Me.cmbBeziehung_SY_BEM.Name = "cmbBeziehung_SY_BEM"
        Me.cmbBeziehung_SY_BEM.Size = New System.Drawing.Size(170, 22)
        Me.cmbBeziehung_SY_BEM.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("keine", 0), New Janus.Windows.EditControls.UIComboBoxItem("Symbolcode - Bemerkung", 1), New Janus.Windows.EditControls.UIComboBoxItem("Bemerkung - Symbolcode", 2)})
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(10, 163)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(230, 18)
        Me.Label26.Text = "Erdradius [km]:"
        '
        'txtErdradius
        '
        Me.txtErdradius.Location = New System.Drawing.Point(245, 160)
        Me.txtErdradius.Name = "txtErdradius"
        Me.txtErdradius.Size = New System.Drawing.Size(110, 22)
        Me.txtErdradius.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtErdradius.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(10, 193)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(230, 18)
        Me.Label3.Text = "Vorwahl Berechnung:"
        '
        'cmbVorwahlBerechnung
        '
        Me.cmbVorwahlBerechnung.Location = New System.Drawing.Point(245, 190)
        Me.cmbVorwahlBerechnung.Name = "cmbVorwahlBerechnung"
        Me.cmbVorwahlBerechnung.Size = New System.Drawing.Size(170, 22)
        Me.cmbVorwahlBerechnung.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("keine", 0), New Janus.Windows.EditControls.UIComboBoxItem("Polarpunktberechnung", 1), New Janus.Windows.EditControls.UIComboBoxItem("Freie Stationierung", 2)})
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(10, 223)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(230, 18)
        Me.Label1.Text = "PNR-Inkrement:"
        '
        'txtPNR_Inkrement
        '
        Me.txtPNR_Inkrement.Location = New System.Drawing.Point(245, 220)
        Me.txtPNR_Inkrement.Name = "txtPNR_Inkrement"
        Me.txtPNR_Inkrement.Size = New System.Drawing.Size(110, 22)
        Me.txtPNR_Inkrement.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtPNR_Inkrement.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'chkAuswertung_Mittelung_Punktcodes
        '
        Me.chkAuswertung_Mittelung_Punktcodes.Location = New System.Drawing.Point(10, 250)
        Me.chkAuswertung_Mittelung_Punktcodes.Name = "chkAuswertung_Mittelung_Punktcodes"
        Me.chkAuswertung_Mittelung_Punktcodes.Size = New System.Drawing.Size(400, 22)
        Me.chkAuswertung_Mittelung_Punktcodes.Text = "Auswertung: Mittelung nach Punktcodes"
        '
        'chkAuswahllisten_Auswahl_merken
        '
        Me.chkAuswahllisten_Auswahl_merken.Location = New System.Drawing.Point(10, 280)
        Me.chkAuswahllisten_Auswahl_merken.Name = "chkAuswahllisten_Auswahl_merken"
        Me.chkAuswahllisten_Auswahl_merken.Size = New System.Drawing.Size(400, 22)
        Me.chkAuswahllisten_Auswahl_merken.Text = "Auswahl in Auswahllisten merken"
        '
        'chkAuswertung_erster_Standpunkt_örtlich
        '
        Me.chkAuswertung_erster_Standpunkt_örtlich.Location = New System.Drawing.Point(10, 310)
        Me.chkAuswertung_erster_Standpunkt_örtlich.Name = "chkAuswertung_erster_Standpunkt_örtlich"
        Me.chkAuswertung_erster_Standpunkt_örtlich.Size = New System.Drawing.Size(400, 22)
        Me.chkAuswertung_erster_Standpunkt_örtlich.Text = "Auswertung: erster Standpunkt örtlich"
        '
        'chkPNR_OA_Automatik_je_Objektart
        '
        Me.chkPNR_OA_Automatik_je_Objektart.Location = New System.Drawing.Point(10, 340)
        Me.chkPNR_OA_Automatik_je_Objektart.Name = "chkPNR_OA_Automatik_je_Objektart"
        Me.chkPNR_OA_Automatik_je_Objektart.Size = New System.Drawing.Size(400, 22)
        Me.chkPNR_OA_Automatik_je_Objektart.Text = "PNR-Automatik je Objektart"
        '
        'chkKontrollpunkt_anbieten
        '
        Me.chkKontrollpunkt_anbieten.Location = New System.Drawing.Point(10, 370)
        Me.chkKontrollpunkt_anbieten.Name = "chkKontrollpunkt_anbieten"
        Me.chkKontrollpunkt_anbieten.Size = New System.Drawing.Size(400, 22)
        Me.chkKontrollpunkt_anbieten.Text = "Kontrollpunkt anbieten"
        '
        'chkDatenaustausch_Kontrollpunkt_Prüfung
        '
        Me.chkDatenaustausch_Kontrollpunkt_Prüfung.Location = New System.Drawing.Point(10, 400)
        Me.chkDatenaustausch_Kontrollpunkt_Prüfung.Name = "chkDatenaustausch_Kontrollpunkt_Prüfung"
        Me.chkDatenaustausch_Kontrollpunkt_Prüfung.Size = New System.Drawing.Size(400, 22)
        Me.chkDatenaustausch_Kontrollpunkt_Prüfung.Text = "Datenaustausch: Kontrollpunkt prüfen"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(10, 433)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(230, 18)
        Me.Label5.Text = "Sicherungsintervall:"
        '
        'cmbSicherungsintervall
        '
        Me.cmbSicherungsintervall.Location = New System.Drawing.Point(245, 430)
        Me.cmbSicherungsintervall.Name = "cmbSicherungsintervall"
        Me.cmbSicherungsintervall.Size = New System.Drawing.Size(170, 22)
        Me.cmbSicherungsintervall.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("5 Minuten", "5"), New Janus.Windows.EditControls.UIComboBoxItem("10 Minuten", "10"), New Janus.Windows.EditControls.UIComboBoxItem("20 Minuten", "20")})
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(10, 463)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(230, 18)
        Me.Label28.Text = "Sicherungslaufwerk:"
        '
        'cmbSicherungslaufwerk
        '
        Me.cmbSicherungslaufwerk.Location = New System.Drawing.Point(245, 460)
        Me.cmbSicherungslaufwerk.Name = "cmbSicherungslaufwerk"
        Me.cmbSicherungslaufwerk.Size = New System.Drawing.Size(170, 22)
        Me.cmbSicherungslaufwerk.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("\SD Card", "\SD Card"), New Janus.Windows.EditControls.UIComboBoxItem("\Storage Card", "\Storage Card")})
        '
        'chkProjekteSichern
        '
        Me.chkProjekteSichern.Location = New System.Drawing.Point(440, 10)
        Me.chkProjekteSichern.Name = "chkProjekteSichern"
        Me.chkProjekteSichern.Size = New System.Drawing.Size(400, 22)
        Me.chkProjekteSichern.Text = "Projekte automatisch sichern"
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(440, 43)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(230, 18)
        Me.Label29.Text = "Sicherungsverzeichnis:"
        '
        'txtSicherungsverzeichnis
        '
        Me.txtSicherungsverzeichnis.Location = New System.Drawing.Point(675, 40)
        Me.txtSicherungsverzeichnis.Name = "txtSicherungsverzeichnis"
        Me.txtSicherungsverzeichnis.Size = New System.Drawing.Size(170, 22)
        '
        'cmdSicherungsverzeichnis
        '
        Me.cmdSicherungsverzeichnis.Location = New System.Drawing.Point(850, 40)
        Me.cmdSicherungsverzeichnis.Name = "cmdSicherungsverzeichnis"
        Me.cmdSicherungsverzeichnis.Size = New System.Drawing.Size(24, 22)
        Me.cmdSicherungsverzeichnis.Text = "..."
        '
        'chkAuswertung_Standpunkt_ohne_Ziele
        '
        Me.chkAuswertung_Standpunkt_ohne_Ziele.Location = New System.Drawing.Point(440, 70)
        Me.chkAuswertung_Standpunkt_ohne_Ziele.Name = "chkAuswertung_Standpunkt_ohne_Ziele"
        Me.chkAuswertung_Standpunkt_ohne_Ziele.Size = New System.Drawing.Size(400, 22)
        Me.chkAuswertung_Standpunkt_ohne_Ziele.Text = "Auswertung: Standpunkt ohne Ziele immer örtlich"
        '
        'chkKanal_FehlerVerteilen
        '
        Me.chkKanal_FehlerVerteilen.Location = New System.Drawing.Point(10, 10)
        Me.chkKanal_FehlerVerteilen.Name = "chkKanal_FehlerVerteilen"
        Me.chkKanal_FehlerVerteilen.Size = New System.Drawing.Size(400, 22)
        Me.chkKanal_FehlerVerteilen.Text = "Kanal: Fehler verteilen"
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(10, 43)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(230, 18)
        Me.Label37.Text = "Kanal: konstanter Abstand [m]:"
        '
        'txtKanal_KonstanterAbstand
        '
        Me.txtKanal_KonstanterAbstand.Location = New System.Drawing.Point(245, 40)
        Me.txtKanal_KonstanterAbstand.Name = "txtKanal_KonstanterAbstand"
        Me.txtKanal_KonstanterAbstand.Size = New System.Drawing.Size(110, 22)
        Me.txtKanal_KonstanterAbstand.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtKanal_KonstanterAbstand.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        Me.txtKanal_KonstanterAbstand.DecimalPlaces = 3
        '
        'Label45
        '
        Me.Label45.Location = New System.Drawing.Point(10, 73)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(230, 18)
        Me.Label45.Text = "Kanal: Fehlertoleranz [m]:"
        '
        'txtKanal_Fehlertoleranz
        '
        Me.txtKanal_Fehlertoleranz.Location = New System.Drawing.Point(245, 70)
        Me.txtKanal_Fehlertoleranz.Name = "txtKanal_Fehlertoleranz"
        Me.txtKanal_Fehlertoleranz.Size = New System.Drawing.Size(110, 22)
        Me.txtKanal_Fehlertoleranz.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtKanal_Fehlertoleranz.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        Me.txtKanal_Fehlertoleranz.DecimalPlaces = 3
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(10, 103)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(230, 18)
        Me.Label34.Text = "Kanal: Prismenabstand [m]:"
        '
        'txtKanal_Prismenabstand
        '
        Me.txtKanal_Prismenabstand.Location = New System.Drawing.Point(245, 100)
        Me.txtKanal_Prismenabstand.Name = "txtKanal_Prismenabstand"
        Me.txtKanal_Prismenabstand.Size = New System.Drawing.Size(110, 22)
        Me.txtKanal_Prismenabstand.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtKanal_Prismenabstand.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        Me.txtKanal_Prismenabstand.DecimalPlaces = 3
        '
        'Label35
        '
        Me.Label35.Location = New System.Drawing.Point(10, 133)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(230, 18)
        Me.Label35.Text = "GPS: Höhenoffset [m]:"
        '
        'txtGPS_Höhenoffset
        '
        Me.txtGPS_Höhenoffset.Location = New System.Drawing.Point(245, 130)
        Me.txtGPS_Höhenoffset.Name = "txtGPS_Höhenoffset"
        Me.txtGPS_Höhenoffset.Size = New System.Drawing.Size(110, 22)
        Me.txtGPS_Höhenoffset.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtGPS_Höhenoffset.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        Me.txtGPS_Höhenoffset.DecimalPlaces = 3
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(10, 163)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(230, 18)
        Me.Label32.Text = "GPS: Elevationsmaske [°]:"
        '
        'txtGPS_Elevationsmaske
        '
        Me.txtGPS_Elevationsmaske.Location = New System.Drawing.Point(245, 160)
        Me.txtGPS_Elevationsmaske.Name = "txtGPS_Elevationsmaske"
        Me.txtGPS_Elevationsmaske.Size = New System.Drawing.Size(110, 22)
        Me.txtGPS_Elevationsmaske.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtGPS_Elevationsmaske.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(10, 193)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(230, 18)
        Me.Label33.Text = "GPS: DOP prüfen:"
        '
        'cmbGPS_Kontrolle_DOP
        '
        Me.cmbGPS_Kontrolle_DOP.Location = New System.Drawing.Point(245, 190)
        Me.cmbGPS_Kontrolle_DOP.Name = "cmbGPS_Kontrolle_DOP"
        Me.cmbGPS_Kontrolle_DOP.Size = New System.Drawing.Size(170, 22)
        Me.cmbGPS_Kontrolle_DOP.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("keine", "keine"), New Janus.Windows.EditControls.UIComboBoxItem("PDOP", "PDOP"), New Janus.Windows.EditControls.UIComboBoxItem("HDOP", "HDOP"), New Janus.Windows.EditControls.UIComboBoxItem("VDOP", "VDOP"), New Janus.Windows.EditControls.UIComboBoxItem("GDOP", "GDOP")})
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(10, 223)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(230, 18)
        Me.Label16.Text = "GPS: max. DOP:"
        '
        'txtGPS_Kontrolle_DOP
        '
        Me.txtGPS_Kontrolle_DOP.Location = New System.Drawing.Point(245, 220)
        Me.txtGPS_Kontrolle_DOP.Name = "txtGPS_Kontrolle_DOP"
        Me.txtGPS_Kontrolle_DOP.Size = New System.Drawing.Size(110, 22)
        Me.txtGPS_Kontrolle_DOP.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtGPS_Kontrolle_DOP.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        Me.txtGPS_Kontrolle_DOP.DecimalPlaces = 1
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(10, 253)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(230, 18)
        Me.Label31.Text = "GPS: max. Koordinatenqualität [m]:"
        '
        'txtGPS_Kontrolle_KQ
        '
        Me.txtGPS_Kontrolle_KQ.Location = New System.Drawing.Point(245, 250)
        Me.txtGPS_Kontrolle_KQ.Name = "txtGPS_Kontrolle_KQ"
        Me.txtGPS_Kontrolle_KQ.Size = New System.Drawing.Size(110, 22)
        Me.txtGPS_Kontrolle_KQ.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtGPS_Kontrolle_KQ.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        Me.txtGPS_Kontrolle_KQ.DecimalPlaces = 3
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(10, 283)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(230, 18)
        Me.Label30.Text = "GPS: Qualität prüfen:"
        '
        'cmbGPS_Kontrolle_Qualität
        '
        Me.cmbGPS_Kontrolle_Qualität.Location = New System.Drawing.Point(245, 280)
        Me.cmbGPS_Kontrolle_Qualität.Name = "cmbGPS_Kontrolle_Qualität"
        Me.cmbGPS_Kontrolle_Qualität.Size = New System.Drawing.Size(170, 22)
        Me.cmbGPS_Kontrolle_Qualität.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("keine", "keine"), New Janus.Windows.EditControls.UIComboBoxItem("nur Pos.", "nur Pos."), New Janus.Windows.EditControls.UIComboBoxItem("Pos. und Höhe", "Pos. und Höhe")})
        '
        'Label46
        '
        Me.Label46.Location = New System.Drawing.Point(10, 313)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(230, 18)
        Me.Label46.Text = "GPS: Messung beenden nach Epochen:"
        '
        'txtGPS_Messung_automatisch_beenden_Epochen
        '
        Me.txtGPS_Messung_automatisch_beenden_Epochen.Location = New System.Drawing.Point(245, 310)
        Me.txtGPS_Messung_automatisch_beenden_Epochen.Name = "txtGPS_Messung_automatisch_beenden_Epochen"
        Me.txtGPS_Messung_automatisch_beenden_Epochen.Size = New System.Drawing.Size(110, 22)
        Me.txtGPS_Messung_automatisch_beenden_Epochen.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtGPS_Messung_automatisch_beenden_Epochen.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'chkGPS_Messung_automatisch_beenden
        '
        Me.chkGPS_Messung_automatisch_beenden.Location = New System.Drawing.Point(10, 340)
        Me.chkGPS_Messung_automatisch_beenden.Name = "chkGPS_Messung_automatisch_beenden"
        Me.chkGPS_Messung_automatisch_beenden.Size = New System.Drawing.Size(400, 22)
        Me.chkGPS_Messung_automatisch_beenden.Text = "GPS: Messung automatisch beenden"
        '
        'Label47
        '
        Me.Label47.Location = New System.Drawing.Point(10, 373)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(230, 18)
        Me.Label47.Text = "Absteckung: PNR-Zuschlag [%]:"
        '
        'txtAbsteckung_PNR_Zuschlag
        '
        Me.txtAbsteckung_PNR_Zuschlag.Location = New System.Drawing.Point(245, 370)
        Me.txtAbsteckung_PNR_Zuschlag.Name = "txtAbsteckung_PNR_Zuschlag"
        Me.txtAbsteckung_PNR_Zuschlag.Size = New System.Drawing.Size(170, 22)
        '
        'Label43
        '
        Me.Label43.Location = New System.Drawing.Point(10, 403)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(230, 18)
        Me.Label43.Text = "Bildschirmtastatur:"
        '
        'cmbBildschirmTastatur
        '
        Me.cmbBildschirmTastatur.Location = New System.Drawing.Point(245, 400)
        Me.cmbBildschirmTastatur.Name = "cmbBildschirmTastatur"
        Me.cmbBildschirmTastatur.Size = New System.Drawing.Size(170, 22)
        Me.cmbBildschirmTastatur.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("nie", 0), New Janus.Windows.EditControls.UIComboBoxItem("immer", 1), New Janus.Windows.EditControls.UIComboBoxItem("automatisch", 2)})
        '
        'chkGPS_PunkteSortiertExportieren
        '
        Me.chkGPS_PunkteSortiertExportieren.Location = New System.Drawing.Point(10, 430)
        Me.chkGPS_PunkteSortiertExportieren.Name = "chkGPS_PunkteSortiertExportieren"
        Me.chkGPS_PunkteSortiertExportieren.Size = New System.Drawing.Size(400, 22)
        Me.chkGPS_PunkteSortiertExportieren.Text = "GPS: Punkte sortiert exportieren"
        '
        'chkInternesGPSnutzen
        '
        Me.chkInternesGPSnutzen.Location = New System.Drawing.Point(10, 460)
        Me.chkInternesGPSnutzen.Name = "chkInternesGPSnutzen"
        Me.chkInternesGPSnutzen.Size = New System.Drawing.Size(400, 22)
        Me.chkInternesGPSnutzen.Text = "internes GPS-Modul nutzen"
        '
        'Label42
        '
        Me.Label42.Location = New System.Drawing.Point(10, 493)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(230, 18)
        Me.Label42.Text = "GPS: max. Nachmessungen:"
        '
        'txtGPS_Nachmessung_Anzahl
        '
        Me.txtGPS_Nachmessung_Anzahl.Location = New System.Drawing.Point(245, 490)
        Me.txtGPS_Nachmessung_Anzahl.Name = "txtGPS_Nachmessung_Anzahl"
        Me.txtGPS_Nachmessung_Anzahl.Size = New System.Drawing.Size(110, 22)
        Me.txtGPS_Nachmessung_Anzahl.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtGPS_Nachmessung_Anzahl.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'chkTastenton
        '
        Me.chkTastenton.Location = New System.Drawing.Point(440, 10)
        Me.chkTastenton.Name = "chkTastenton"
        Me.chkTastenton.Size = New System.Drawing.Size(400, 22)
        Me.chkTastenton.Text = "Tastenton ausgeben"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(440, 43)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(230, 18)
        Me.Label13.Text = "GPS: Abweichung Epochen max. [m]:"
        '
        'txtGPS_Einzelmessung_im_Durchmesser
        '
        Me.txtGPS_Einzelmessung_im_Durchmesser.Location = New System.Drawing.Point(675, 40)
        Me.txtGPS_Einzelmessung_im_Durchmesser.Name = "txtGPS_Einzelmessung_im_Durchmesser"
        Me.txtGPS_Einzelmessung_im_Durchmesser.Size = New System.Drawing.Size(110, 22)
        Me.txtGPS_Einzelmessung_im_Durchmesser.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtGPS_Einzelmessung_im_Durchmesser.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        Me.txtGPS_Einzelmessung_im_Durchmesser.DecimalPlaces = 3
        '
        'Label40
        '
        Me.Label40.Location = New System.Drawing.Point(440, 73)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(230, 18)
        Me.Label40.Text = "Exzentrische Messung: Winkel:"
        '
        'cmbEMessung_Winkel
        '
        Me.cmbEMessung_Winkel.Location = New System.Drawing.Point(675, 70)
        Me.cmbEMessung_Winkel.Name = "cmbEMessung_Winkel"
        Me.cmbEMessung_Winkel.Size = New System.Drawing.Size(170, 22)
        Me.cmbEMessung_Winkel.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("Hz", "0"), New Janus.Windows.EditControls.UIComboBoxItem("Hz und V", "1")})
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(440, 103)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(230, 18)
        Me.Label41.Text = "GPS: Messungsverzögerung [s]:"
        '
        'txtGPS_Messung_Messungsverzögerung
        '
        Me.txtGPS_Messung_Messungsverzögerung.Location = New System.Drawing.Point(675, 100)
        Me.txtGPS_Messung_Messungsverzögerung.Name = "txtGPS_Messung_Messungsverzögerung"
        Me.txtGPS_Messung_Messungsverzögerung.Size = New System.Drawing.Size(110, 22)
        Me.txtGPS_Messung_Messungsverzögerung.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtGPS_Messung_Messungsverzögerung.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        Me.txtGPS_Messung_Messungsverzögerung.DecimalPlaces = 1
        '
        'Label39
        '
        Me.Label39.Location = New System.Drawing.Point(440, 133)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(230, 18)
        Me.Label39.Text = "Fotoqualität Projekt:"
        '
        'tbFotos_Projekt
        '
        Me.tbFotos_Projekt.Location = New System.Drawing.Point(675, 130)
        Me.tbFotos_Projekt.Name = "tbFotos_Projekt"
        Me.tbFotos_Projekt.Size = New System.Drawing.Size(150, 30)
        Me.tbFotos_Projekt.Maximum = 100
        Me.tbFotos_Projekt.Minimum = 10
        Me.tbFotos_Projekt.TickFrequency = 10
        Me.tbFotos_Projekt.Value = 80
        '
        'lbFotos_Projekt
        '
        Me.lbFotos_Projekt.Location = New System.Drawing.Point(830, 135)
        Me.lbFotos_Projekt.Name = "lbFotos_Projekt"
        Me.lbFotos_Projekt.Size = New System.Drawing.Size(40, 18)
        Me.lbFotos_Projekt.Text = "80%"
        '
        'Label38
        '
        Me.Label38.Location = New System.Drawing.Point(440, 171)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(230, 18)
        Me.Label38.Text = "Fotoqualität Messung:"
        '
        'tbFotos_Messung
        '
        Me.tbFotos_Messung.Location = New System.Drawing.Point(675, 168)
        Me.tbFotos_Messung.Name = "tbFotos_Messung"
        Me.tbFotos_Messung.Size = New System.Drawing.Size(150, 30)
        Me.tbFotos_Messung.Maximum = 100
        Me.tbFotos_Messung.Minimum = 10
        Me.tbFotos_Messung.TickFrequency = 10
        Me.tbFotos_Messung.Value = 80
        '
        'lbFotos_Messung
        '
        Me.lbFotos_Messung.Location = New System.Drawing.Point(830, 173)
        Me.lbFotos_Messung.Name = "lbFotos_Messung"
        Me.lbFotos_Messung.Size = New System.Drawing.Size(40, 18)
        Me.lbFotos_Messung.Text = "80%"
        '
        'chkAbsteckung_PNR_ZuschlagAbfragen
        '
        Me.chkAbsteckung_PNR_ZuschlagAbfragen.Location = New System.Drawing.Point(440, 206)
        Me.chkAbsteckung_PNR_ZuschlagAbfragen.Name = "chkAbsteckung_PNR_ZuschlagAbfragen"
        Me.chkAbsteckung_PNR_ZuschlagAbfragen.Size = New System.Drawing.Size(400, 22)
        Me.chkAbsteckung_PNR_ZuschlagAbfragen.Text = "Absteckung: PNR-Zuschlag abfragen"
        '
        'Label48
        '
        Me.Label48.Location = New System.Drawing.Point(440, 239)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(230, 18)
        Me.Label48.Text = "GPS: Standard-GST:"
        '
        'cmbGPS_DefaultGST
        '
        Me.cmbGPS_DefaultGST.Location = New System.Drawing.Point(675, 236)
        Me.cmbGPS_DefaultGST.Name = "cmbGPS_DefaultGST"
        Me.cmbGPS_DefaultGST.Size = New System.Drawing.Size(170, 22)
        '
        'Label49
        '
        Me.Label49.Location = New System.Drawing.Point(440, 269)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(230, 18)
        Me.Label49.Text = "GPS: feste Antennenhöhe [m]:"
        '
        'txtGPS_Antennenhöhe_Fix
        '
        Me.txtGPS_Antennenhöhe_Fix.Location = New System.Drawing.Point(675, 266)
        Me.txtGPS_Antennenhöhe_Fix.Name = "txtGPS_Antennenhöhe_Fix"
        Me.txtGPS_Antennenhöhe_Fix.Size = New System.Drawing.Size(110, 22)
        Me.txtGPS_Antennenhöhe_Fix.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtGPS_Antennenhöhe_Fix.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        Me.txtGPS_Antennenhöhe_Fix.DecimalPlaces = 3
        '
        'chkGPS_Antennenhöhe_Fix
        '
        Me.chkGPS_Antennenhöhe_Fix.Location = New System.Drawing.Point(440, 296)
        Me.chkGPS_Antennenhöhe_Fix.Name = "chkGPS_Antennenhöhe_Fix"
        Me.chkGPS_Antennenhöhe_Fix.Size = New System.Drawing.Size(400, 22)
        Me.chkGPS_Antennenhöhe_Fix.Text = "GPS: feste Antennenhöhe"
        '
        'chkGPS_Mittelung_ZeitlicherAbstand
        '
        Me.chkGPS_Mittelung_ZeitlicherAbstand.Location = New System.Drawing.Point(440, 326)
        Me.chkGPS_Mittelung_ZeitlicherAbstand.Name = "chkGPS_Mittelung_ZeitlicherAbstand"
        Me.chkGPS_Mittelung_ZeitlicherAbstand.Size = New System.Drawing.Size(400, 22)
        Me.chkGPS_Mittelung_ZeitlicherAbstand.Text = "GPS: Mittelung mit zeitlichem Abstand"
        '
        'chkGPS_Mittelung_VRS
        '
        Me.chkGPS_Mittelung_VRS.Location = New System.Drawing.Point(440, 356)
        Me.chkGPS_Mittelung_VRS.Name = "chkGPS_Mittelung_VRS"
        Me.chkGPS_Mittelung_VRS.Size = New System.Drawing.Size(400, 22)
        Me.chkGPS_Mittelung_VRS.Text = "GPS: Mittelung VRS"
        '
        'Label50
        '
        Me.Label50.Location = New System.Drawing.Point(440, 389)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(230, 18)
        Me.Label50.Text = "GPS: zeitlicher Abstand [min]:"
        '
        'txtGPS_Mittelung_ZeitlicherAbstand
        '
        Me.txtGPS_Mittelung_ZeitlicherAbstand.Location = New System.Drawing.Point(675, 386)
        Me.txtGPS_Mittelung_ZeitlicherAbstand.Name = "txtGPS_Mittelung_ZeitlicherAbstand"
        Me.txtGPS_Mittelung_ZeitlicherAbstand.Size = New System.Drawing.Size(110, 22)
        Me.txtGPS_Mittelung_ZeitlicherAbstand.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtGPS_Mittelung_ZeitlicherAbstand.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label51
        '
        Me.Label51.Location = New System.Drawing.Point(440, 419)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(230, 18)
        Me.Label51.Text = "Kompasskorrektur:"
        '
        'cmbKompasskorrektur
        '
        Me.cmbKompasskorrektur.Location = New System.Drawing.Point(675, 416)
        Me.cmbKompasskorrektur.Name = "cmbKompasskorrektur"
        Me.cmbKompasskorrektur.Size = New System.Drawing.Size(170, 22)
        Me.cmbKompasskorrektur.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("0°", "0"), New Janus.Windows.EditControls.UIComboBoxItem("90°", "90"), New Janus.Windows.EditControls.UIComboBoxItem("180°", "180"), New Janus.Windows.EditControls.UIComboBoxItem("270°", "270")})
        '
        'Label52
        '
        Me.Label52.Location = New System.Drawing.Point(440, 449)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(230, 18)
        Me.Label52.Text = "Absteckung: Punktcode:"
        '
        'cmbAbsteckungPunktcode
        '
        Me.cmbAbsteckungPunktcode.Location = New System.Drawing.Point(675, 446)
        Me.cmbAbsteckungPunktcode.Name = "cmbAbsteckungPunktcode"
        Me.cmbAbsteckungPunktcode.Size = New System.Drawing.Size(170, 22)
        Me.cmbAbsteckungPunktcode.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("kein Punktcode", "0"), New Janus.Windows.EditControls.UIComboBoxItem("Punktcode der Vorgabe", "1")})
        '
        'chkGPS_Messung_schlechte_Epochen_verwerfen
        '
        Me.chkGPS_Messung_schlechte_Epochen_verwerfen.Location = New System.Drawing.Point(440, 476)
        Me.chkGPS_Messung_schlechte_Epochen_verwerfen.Name = "chkGPS_Messung_schlechte_Epochen_verwerfen"
        Me.chkGPS_Messung_schlechte_Epochen_verwerfen.Size = New System.Drawing.Size(400, 22)
        Me.chkGPS_Messung_schlechte_Epochen_verwerfen.Text = "GPS: schlechte Epochen verwerfen"
        '
        'Label54
        '
        Me.Label54.Location = New System.Drawing.Point(10, 13)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(230, 18)
        Me.Label54.Text = "Punkt Maximalgröße:"
        '
        'txtPunktMaximalgröße
        '
        Me.txtPunktMaximalgröße.Location = New System.Drawing.Point(245, 10)
        Me.txtPunktMaximalgröße.Name = "txtPunktMaximalgröße"
        Me.txtPunktMaximalgröße.Size = New System.Drawing.Size(110, 22)
        Me.txtPunktMaximalgröße.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtPunktMaximalgröße.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label53
        '
        Me.Label53.Location = New System.Drawing.Point(10, 43)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(230, 18)
        Me.Label53.Text = "Text Maximalgröße:"
        '
        'txtTextMaximalgröße
        '
        Me.txtTextMaximalgröße.Location = New System.Drawing.Point(245, 40)
        Me.txtTextMaximalgröße.Name = "txtTextMaximalgröße"
        Me.txtTextMaximalgröße.Size = New System.Drawing.Size(110, 22)
        Me.txtTextMaximalgröße.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtTextMaximalgröße.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label55
        '
        Me.Label55.Location = New System.Drawing.Point(10, 73)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(230, 18)
        Me.Label55.Text = "Text Minimalgröße:"
        '
        'txtTextMinimalgröße
        '
        Me.txtTextMinimalgröße.Location = New System.Drawing.Point(245, 70)
        Me.txtTextMinimalgröße.Name = "txtTextMinimalgröße"
        Me.txtTextMinimalgröße.Size = New System.Drawing.Size(110, 22)
        Me.txtTextMinimalgröße.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtTextMinimalgröße.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label56
        '
        Me.Label56.Location = New System.Drawing.Point(10, 103)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(230, 18)
        Me.Label56.Text = "Linie Maximalbreite:"
        '
        'txtLinieMaximalbreite
        '
        Me.txtLinieMaximalbreite.Location = New System.Drawing.Point(245, 100)
        Me.txtLinieMaximalbreite.Name = "txtLinieMaximalbreite"
        Me.txtLinieMaximalbreite.Size = New System.Drawing.Size(110, 22)
        Me.txtLinieMaximalbreite.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtLinieMaximalbreite.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'chkGrafik_Farbe_anhand_DES
        '
        Me.chkGrafik_Farbe_anhand_DES.Location = New System.Drawing.Point(10, 130)
        Me.chkGrafik_Farbe_anhand_DES.Name = "chkGrafik_Farbe_anhand_DES"
        Me.chkGrafik_Farbe_anhand_DES.Size = New System.Drawing.Size(400, 22)
        Me.chkGrafik_Farbe_anhand_DES.Text = "Farbe anhand DES"
        '
        'Label67
        '
        Me.Label67.Location = New System.Drawing.Point(10, 163)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(230, 18)
        Me.Label67.Text = "Detailmodus ab [m]:"
        '
        'txtGrafik_Details
        '
        Me.txtGrafik_Details.Location = New System.Drawing.Point(245, 160)
        Me.txtGrafik_Details.Name = "txtGrafik_Details"
        Me.txtGrafik_Details.Size = New System.Drawing.Size(110, 22)
        Me.txtGrafik_Details.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtGrafik_Details.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label68
        '
        Me.Label68.Location = New System.Drawing.Point(10, 193)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(230, 18)
        Me.Label68.Text = "Umringfaktor Berechnungszoom:"
        '
        'txtGrafik_Umringsfaktor_Berechnungszoom
        '
        Me.txtGrafik_Umringsfaktor_Berechnungszoom.Location = New System.Drawing.Point(245, 190)
        Me.txtGrafik_Umringsfaktor_Berechnungszoom.Name = "txtGrafik_Umringsfaktor_Berechnungszoom"
        Me.txtGrafik_Umringsfaktor_Berechnungszoom.Size = New System.Drawing.Size(110, 22)
        Me.txtGrafik_Umringsfaktor_Berechnungszoom.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtGrafik_Umringsfaktor_Berechnungszoom.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        Me.txtGrafik_Umringsfaktor_Berechnungszoom.DecimalPlaces = 2
        '
        'Label65
        '
        Me.Label65.Location = New System.Drawing.Point(10, 223)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(230, 18)
        Me.Label65.Text = "Punktauswahl alt/neu:"
        '
        'cmbGrafik_Punktauswahl_AltNeu
        '
        Me.cmbGrafik_Punktauswahl_AltNeu.Location = New System.Drawing.Point(245, 220)
        Me.cmbGrafik_Punktauswahl_AltNeu.Name = "cmbGrafik_Punktauswahl_AltNeu"
        Me.cmbGrafik_Punktauswahl_AltNeu.Size = New System.Drawing.Size(170, 22)
        Me.cmbGrafik_Punktauswahl_AltNeu.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("alte und neue Punkte", 0), New Janus.Windows.EditControls.UIComboBoxItem("nur neue Punkte", 1), New Janus.Windows.EditControls.UIComboBoxItem("nur alte Punkte", 2)})
        '
        'Label66
        '
        Me.Label66.Location = New System.Drawing.Point(10, 253)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(230, 18)
        Me.Label66.Text = "Grafik-Schnittstelle:"
        '
        'cmbGrafik_Schnittstelle
        '
        Me.cmbGrafik_Schnittstelle.Location = New System.Drawing.Point(245, 250)
        Me.cmbGrafik_Schnittstelle.Name = "cmbGrafik_Schnittstelle"
        Me.cmbGrafik_Schnittstelle.Size = New System.Drawing.Size(170, 22)
        Me.cmbGrafik_Schnittstelle.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("GDI", 0), New Janus.Windows.EditControls.UIComboBoxItem("GDI+", 1)})
        '
        'chkPunktliste_GST_anzeigen
        '
        Me.chkPunktliste_GST_anzeigen.Location = New System.Drawing.Point(10, 280)
        Me.chkPunktliste_GST_anzeigen.Name = "chkPunktliste_GST_anzeigen"
        Me.chkPunktliste_GST_anzeigen.Size = New System.Drawing.Size(400, 22)
        Me.chkPunktliste_GST_anzeigen.Text = "Punktliste: GST anzeigen"
        '
        'Label63
        '
        Me.Label63.Location = New System.Drawing.Point(10, 313)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(230, 18)
        Me.Label63.Text = "Punktliste: Anzeige:"
        '
        'cmbPunktliste_GST_anzeigen
        '
        Me.cmbPunktliste_GST_anzeigen.Location = New System.Drawing.Point(245, 310)
        Me.cmbPunktliste_GST_anzeigen.Name = "cmbPunktliste_GST_anzeigen"
        Me.cmbPunktliste_GST_anzeigen.Size = New System.Drawing.Size(170, 22)
        Me.cmbPunktliste_GST_anzeigen.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("Genauigkeitsstufe (GST)", "GST"), New Janus.Windows.EditControls.UIComboBoxItem("Koordinatenstatus (KST)", "KST"), New Janus.Windows.EditControls.UIComboBoxItem("Herkunft (DES)", "DES")})
        '
        'chkPNRFelder_GST_anzeigen
        '
        Me.chkPNRFelder_GST_anzeigen.Location = New System.Drawing.Point(10, 340)
        Me.chkPNRFelder_GST_anzeigen.Name = "chkPNRFelder_GST_anzeigen"
        Me.chkPNRFelder_GST_anzeigen.Size = New System.Drawing.Size(400, 22)
        Me.chkPNRFelder_GST_anzeigen.Text = "Punktfelder: Info anzeigen"
        '
        'Label64
        '
        Me.Label64.Location = New System.Drawing.Point(10, 373)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(230, 18)
        Me.Label64.Text = "Punktfelder: Anzeige:"
        '
        'cmbPNRFelder_GST_anzeigen
        '
        Me.cmbPNRFelder_GST_anzeigen.Location = New System.Drawing.Point(245, 370)
        Me.cmbPNRFelder_GST_anzeigen.Name = "cmbPNRFelder_GST_anzeigen"
        Me.cmbPNRFelder_GST_anzeigen.Size = New System.Drawing.Size(170, 22)
        Me.cmbPNRFelder_GST_anzeigen.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("Genauigkeitsstufe (GST)", 1), New Janus.Windows.EditControls.UIComboBoxItem("Koordinatenstatus (KST)", 2), New Janus.Windows.EditControls.UIComboBoxItem("Herkunft (DES)", 3)})
        '
        'Label61
        '
        Me.Label61.Location = New System.Drawing.Point(10, 403)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(230, 18)
        Me.Label61.Text = "Standard-Linienart:"
        '
        'cmbLinienart_Standard
        '
        Me.cmbLinienart_Standard.Location = New System.Drawing.Point(245, 400)
        Me.cmbLinienart_Standard.Name = "cmbLinienart_Standard"
        Me.cmbLinienart_Standard.Size = New System.Drawing.Size(170, 22)
        '
        'Label62
        '
        Me.Label62.Location = New System.Drawing.Point(10, 433)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(230, 18)
        Me.Label62.Text = "Liniensortierung:"
        '
        'cmbLiniensortierung
        '
        Me.cmbLiniensortierung.Location = New System.Drawing.Point(245, 430)
        Me.cmbLiniensortierung.Name = "cmbLiniensortierung"
        Me.cmbLiniensortierung.Size = New System.Drawing.Size(170, 22)
        Me.cmbLiniensortierung.Items.AddRange(New Janus.Windows.EditControls.UIComboBoxItem() {New Janus.Windows.EditControls.UIComboBoxItem("nach Aufnahme", 0), New Janus.Windows.EditControls.UIComboBoxItem("nach Linienart", 1)})
        '
        'Label60
        '
        Me.Label60.Location = New System.Drawing.Point(10, 463)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(230, 18)
        Me.Label60.Text = "Hilfspunkte Start-PNR:"
        '
        'txtHilfspunkte_StartPNR
        '
        Me.txtHilfspunkte_StartPNR.Location = New System.Drawing.Point(245, 460)
        Me.txtHilfspunkte_StartPNR.Name = "txtHilfspunkte_StartPNR"
        Me.txtHilfspunkte_StartPNR.Size = New System.Drawing.Size(110, 22)
        Me.txtHilfspunkte_StartPNR.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtHilfspunkte_StartPNR.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label59
        '
        Me.Label59.Location = New System.Drawing.Point(440, 13)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(230, 18)
        Me.Label59.Text = "GST für Hilfspunkte:"
        '
        'txtHilfspunkte_GST
        '
        Me.txtHilfspunkte_GST.Location = New System.Drawing.Point(675, 10)
        Me.txtHilfspunkte_GST.Name = "txtHilfspunkte_GST"
        Me.txtHilfspunkte_GST.Size = New System.Drawing.Size(170, 22)
        '
        'chkHilfspunkte_Suchen
        '
        Me.chkHilfspunkte_Suchen.Location = New System.Drawing.Point(440, 40)
        Me.chkHilfspunkte_Suchen.Name = "chkHilfspunkte_Suchen"
        Me.chkHilfspunkte_Suchen.Size = New System.Drawing.Size(400, 22)
        Me.chkHilfspunkte_Suchen.Text = "Hilfspunkte bei Suche berücksichtigen"
        '
        'cmdLinienarten_G8L_importieren
        '
        Me.cmdLinienarten_G8L_importieren.Location = New System.Drawing.Point(440, 70)
        Me.cmdLinienarten_G8L_importieren.Name = "cmdLinienarten_G8L_importieren"
        Me.cmdLinienarten_G8L_importieren.Size = New System.Drawing.Size(300, 26)
        Me.cmdLinienarten_G8L_importieren.Text = "GEO8-Linienarten (G8L) importieren..."
        '
        'Label57
        '
        Me.Label57.Location = New System.Drawing.Point(440, 103)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(230, 18)
        Me.Label57.Text = "GST Farbe 1 Werte:"
        '
        'txtGST_Farbe_1
        '
        Me.txtGST_Farbe_1.Location = New System.Drawing.Point(675, 100)
        Me.txtGST_Farbe_1.Name = "txtGST_Farbe_1"
        Me.txtGST_Farbe_1.Size = New System.Drawing.Size(130, 22)
        '
        'cmdGST_Farbe_1
        '
        Me.cmdGST_Farbe_1.Location = New System.Drawing.Point(815, 100)
        Me.cmdGST_Farbe_1.Name = "cmdGST_Farbe_1"
        Me.cmdGST_Farbe_1.Size = New System.Drawing.Size(24, 22)
        Me.cmdGST_Farbe_1.Text = ""
        '
        'Label58
        '
        Me.Label58.Location = New System.Drawing.Point(440, 133)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(230, 18)
        Me.Label58.Text = "GST Farbe 2 Werte:"
        '
        'txtGST_Farbe_2
        '
        Me.txtGST_Farbe_2.Location = New System.Drawing.Point(675, 130)
        Me.txtGST_Farbe_2.Name = "txtGST_Farbe_2"
        Me.txtGST_Farbe_2.Size = New System.Drawing.Size(130, 22)
        '
        'cmdGST_Farbe_2
        '
        Me.cmdGST_Farbe_2.Location = New System.Drawing.Point(815, 130)
        Me.cmdGST_Farbe_2.Name = "cmdGST_Farbe_2"
        Me.cmdGST_Farbe_2.Size = New System.Drawing.Size(24, 22)
        Me.cmdGST_Farbe_2.Text = ""
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(440, 163)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(230, 18)
        Me.Label24.Text = "GST Farbe 3 Werte:"
        '
        'txtGST_Farbe_3
        '
        Me.txtGST_Farbe_3.Location = New System.Drawing.Point(675, 160)
        Me.txtGST_Farbe_3.Name = "txtGST_Farbe_3"
        Me.txtGST_Farbe_3.Size = New System.Drawing.Size(130, 22)
        '
        'cmdGST_Farbe_3
        '
        Me.cmdGST_Farbe_3.Location = New System.Drawing.Point(815, 160)
        Me.cmdGST_Farbe_3.Name = "cmdGST_Farbe_3"
        Me.cmdGST_Farbe_3.Size = New System.Drawing.Size(24, 22)
        Me.cmdGST_Farbe_3.Text = ""
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(440, 193)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(230, 18)
        Me.Label23.Text = "GST Farbe 4 Werte:"
        '
        'txtGST_Farbe_4
        '
        Me.txtGST_Farbe_4.Location = New System.Drawing.Point(675, 190)
        Me.txtGST_Farbe_4.Name = "txtGST_Farbe_4"
        Me.txtGST_Farbe_4.Size = New System.Drawing.Size(130, 22)
        '
        'cmdGST_Farbe_4
        '
        Me.cmdGST_Farbe_4.Location = New System.Drawing.Point(815, 190)
        Me.cmdGST_Farbe_4.Name = "cmdGST_Farbe_4"
        Me.cmdGST_Farbe_4.Size = New System.Drawing.Size(24, 22)
        Me.cmdGST_Farbe_4.Text = ""
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(440, 223)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(230, 18)
        Me.Label22.Text = "GST Farbe 5 Werte:"
        '
        'txtGST_Farbe_5
        '
        Me.txtGST_Farbe_5.Location = New System.Drawing.Point(675, 220)
        Me.txtGST_Farbe_5.Name = "txtGST_Farbe_5"
        Me.txtGST_Farbe_5.Size = New System.Drawing.Size(130, 22)
        '
        'cmdGST_Farbe_5
        '
        Me.cmdGST_Farbe_5.Location = New System.Drawing.Point(815, 220)
        Me.cmdGST_Farbe_5.Name = "cmdGST_Farbe_5"
        Me.cmdGST_Farbe_5.Size = New System.Drawing.Size(24, 22)
        Me.cmdGST_Farbe_5.Text = ""
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(440, 253)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(230, 18)
        Me.Label21.Text = "DES Farbe 1 Werte:"
        '
        'txtDES_Farbe_1
        '
        Me.txtDES_Farbe_1.Location = New System.Drawing.Point(675, 250)
        Me.txtDES_Farbe_1.Name = "txtDES_Farbe_1"
        Me.txtDES_Farbe_1.Size = New System.Drawing.Size(130, 22)
        '
        'cmdDES_Farbe_1
        '
        Me.cmdDES_Farbe_1.Location = New System.Drawing.Point(815, 250)
        Me.cmdDES_Farbe_1.Name = "cmdDES_Farbe_1"
        Me.cmdDES_Farbe_1.Size = New System.Drawing.Size(24, 22)
        Me.cmdDES_Farbe_1.Text = ""
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(440, 283)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(230, 18)
        Me.Label20.Text = "DES Farbe 2 Werte:"
        '
        'txtDES_Farbe_2
        '
        Me.txtDES_Farbe_2.Location = New System.Drawing.Point(675, 280)
        Me.txtDES_Farbe_2.Name = "txtDES_Farbe_2"
        Me.txtDES_Farbe_2.Size = New System.Drawing.Size(130, 22)
        '
        'cmdDES_Farbe_2
        '
        Me.cmdDES_Farbe_2.Location = New System.Drawing.Point(815, 280)
        Me.cmdDES_Farbe_2.Name = "cmdDES_Farbe_2"
        Me.cmdDES_Farbe_2.Size = New System.Drawing.Size(24, 22)
        Me.cmdDES_Farbe_2.Text = ""
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(440, 313)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(230, 18)
        Me.Label11.Text = "DES Farbe 3 Werte:"
        '
        'txtDES_Farbe_3
        '
        Me.txtDES_Farbe_3.Location = New System.Drawing.Point(675, 310)
        Me.txtDES_Farbe_3.Name = "txtDES_Farbe_3"
        Me.txtDES_Farbe_3.Size = New System.Drawing.Size(130, 22)
        '
        'cmdDES_Farbe_3
        '
        Me.cmdDES_Farbe_3.Location = New System.Drawing.Point(815, 310)
        Me.cmdDES_Farbe_3.Name = "cmdDES_Farbe_3"
        Me.cmdDES_Farbe_3.Size = New System.Drawing.Size(24, 22)
        Me.cmdDES_Farbe_3.Text = ""
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(440, 343)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(230, 18)
        Me.Label12.Text = "DES Farbe 4 Werte:"
        '
        'txtDES_Farbe_4
        '
        Me.txtDES_Farbe_4.Location = New System.Drawing.Point(675, 340)
        Me.txtDES_Farbe_4.Name = "txtDES_Farbe_4"
        Me.txtDES_Farbe_4.Size = New System.Drawing.Size(130, 22)
        '
        'cmdDES_Farbe_4
        '
        Me.cmdDES_Farbe_4.Location = New System.Drawing.Point(815, 340)
        Me.cmdDES_Farbe_4.Name = "cmdDES_Farbe_4"
        Me.cmdDES_Farbe_4.Size = New System.Drawing.Size(24, 22)
        Me.cmdDES_Farbe_4.Text = ""
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(440, 373)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(230, 18)
        Me.Label9.Text = "DES Farbe 5 Werte:"
        '
        'txtDES_Farbe_5
        '
        Me.txtDES_Farbe_5.Location = New System.Drawing.Point(675, 370)
        Me.txtDES_Farbe_5.Name = "txtDES_Farbe_5"
        Me.txtDES_Farbe_5.Size = New System.Drawing.Size(130, 22)
        '
        'cmdDES_Farbe_5
        '
        Me.cmdDES_Farbe_5.Location = New System.Drawing.Point(815, 370)
        Me.cmdDES_Farbe_5.Name = "cmdDES_Farbe_5"
        Me.cmdDES_Farbe_5.Size = New System.Drawing.Size(24, 22)
        Me.cmdDES_Farbe_5.Text = ""
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(10, 13)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(230, 18)
        Me.Label10.Text = "SY 31 (Rechteck):"
        '
        'txtSY31
        '
        Me.txtSY31.Location = New System.Drawing.Point(245, 10)
        Me.txtSY31.Name = "txtSY31"
        Me.txtSY31.Size = New System.Drawing.Size(110, 22)
        Me.txtSY31.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtSY31.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(10, 43)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(230, 18)
        Me.Label8.Text = "SY 32 (Vollkreis):"
        '
        'txtSY32
        '
        Me.txtSY32.Location = New System.Drawing.Point(245, 40)
        Me.txtSY32.Name = "txtSY32"
        Me.txtSY32.Size = New System.Drawing.Size(110, 22)
        Me.txtSY32.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtSY32.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(10, 73)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(230, 18)
        Me.Label7.Text = "SY 81 (Linienpunkt):"
        '
        'txtSY81
        '
        Me.txtSY81.Location = New System.Drawing.Point(245, 70)
        Me.txtSY81.Name = "txtSY81"
        Me.txtSY81.Size = New System.Drawing.Size(110, 22)
        Me.txtSY81.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtSY81.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label96
        '
        Me.Label96.Location = New System.Drawing.Point(10, 103)
        Me.Label96.Name = "Label96"
        Me.Label96.Size = New System.Drawing.Size(230, 18)
        Me.Label96.Text = "SY 82 (Bogenanfang):"
        '
        'txtSY82
        '
        Me.txtSY82.Location = New System.Drawing.Point(245, 100)
        Me.txtSY82.Name = "txtSY82"
        Me.txtSY82.Size = New System.Drawing.Size(110, 22)
        Me.txtSY82.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtSY82.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label80
        '
        Me.Label80.Location = New System.Drawing.Point(440, 13)
        Me.Label80.Name = "Label80"
        Me.Label80.Size = New System.Drawing.Size(230, 18)
        Me.Label80.Text = "SY 83 (Bogenende):"
        '
        'txtSY83
        '
        Me.txtSY83.Location = New System.Drawing.Point(675, 10)
        Me.txtSY83.Name = "txtSY83"
        Me.txtSY83.Size = New System.Drawing.Size(110, 22)
        Me.txtSY83.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtSY83.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label77
        '
        Me.Label77.Location = New System.Drawing.Point(440, 43)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(230, 18)
        Me.Label77.Text = "SY 6 (Baum):"
        '
        'txtSY6
        '
        Me.txtSY6.Location = New System.Drawing.Point(675, 40)
        Me.txtSY6.Name = "txtSY6"
        Me.txtSY6.Size = New System.Drawing.Size(110, 22)
        Me.txtSY6.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.txtSY6.Minimum = New Decimal(New Integer() {9999999, 0, 0, -2147483648})
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(440, 73)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(230, 18)
        Me.Label36.Text = "Linienart SY 31/32:"
        '
        'cmbLinienart_SY_31_32
        '
        Me.cmbLinienart_SY_31_32.Location = New System.Drawing.Point(675, 70)
        Me.cmbLinienart_SY_31_32.Name = "cmbLinienart_SY_31_32"
        Me.cmbLinienart_SY_31_32.Size = New System.Drawing.Size(170, 22)
        '
        'Label83
        '
        Me.Label83.Location = New System.Drawing.Point(440, 103)
        Me.Label83.Name = "Label83"
        Me.Label83.Size = New System.Drawing.Size(230, 18)
        Me.Label83.Text = "Linienart SY 6:"
        '
        'cmbLinienart_SY_6
        '
        Me.cmbLinienart_SY_6.Location = New System.Drawing.Point(675, 100)
        Me.cmbLinienart_SY_6.Name = "cmbLinienart_SY_6"
        Me.cmbLinienart_SY_6.Size = New System.Drawing.Size(170, 22)
        '
        'DataGridView_AUTOgraf
        '
        Me.DataGridView_AUTOgraf.Location = New System.Drawing.Point(10, 130)
        Me.DataGridView_AUTOgraf.Name = "DataGridView_AUTOgraf"
        Me.DataGridView_AUTOgraf.Size = New System.Drawing.Size(870, 390)
        Me.DataGridView_AUTOgraf.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cStartcode.HeaderText = "Startcode"
        Me.cStartcode.Name = "cStartcode"
        Me.cLinienart.HeaderText = "Linienart"
        Me.cLinienart.Name = "cLinienart"
        Me.cVorschau.HeaderText = "Vorschau"
        Me.cVorschau.Name = "cVorschau"
        Me.DataGridView_AUTOgraf.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cStartcode, Me.cLinienart, Me.cVorschau})
        Me.cVorschau.DefaultCellStyle.NullValue = Nothing
        '
        'Label86
        '
        Me.Label86.Location = New System.Drawing.Point(10, 15)
        Me.Label86.Name = "Label86"
        Me.Label86.Size = New System.Drawing.Size(230, 18)
        Me.Label86.Text = "Geoidundulationstabelle:"
        '
        'txtGeoidundulationsdatei
        '
        Me.txtGeoidundulationsdatei.Location = New System.Drawing.Point(245, 12)
        Me.txtGeoidundulationsdatei.Name = "txtGeoidundulationsdatei"
        Me.txtGeoidundulationsdatei.Size = New System.Drawing.Size(450, 22)
        Me.txtGeoidundulationsdatei.AllowDrop = True
        '
        'cmdGeoidtabelle_Suchen
        '
        Me.cmdGeoidtabelle_Suchen.Location = New System.Drawing.Point(705, 10)
        Me.cmdGeoidtabelle_Suchen.Name = "cmdGeoidtabelle_Suchen"
        Me.cmdGeoidtabelle_Suchen.Size = New System.Drawing.Size(120, 26)
        Me.cmdGeoidtabelle_Suchen.Text = "Suchen..."
        '
        'cmdGeoidtabelle_Übertragen
        '
        Me.cmdGeoidtabelle_Übertragen.Location = New System.Drawing.Point(10, 50)
        Me.cmdGeoidtabelle_Übertragen.Name = "cmdGeoidtabelle_Übertragen"
        Me.cmdGeoidtabelle_Übertragen.Size = New System.Drawing.Size(300, 40)
        Me.cmdGeoidtabelle_Übertragen.Text = "Geoidtabelle übertragen"
        '
        'Controls of uiPanel0Container
        '
        Me.uiPanel0Container.Controls.Add(Me.picLogo)
        Me.uiPanel0Container.Controls.Add(Me.picDevice)
        Me.uiPanel0Container.Controls.Add(Me.lbVerbindungsstatus)
        Me.uiPanel0Container.Controls.Add(Me.cmdHandbuch)
        Me.uiPanel0Container.Controls.Add(Me.cmdÄnderungsliste)
        Me.uiPanel0Container.Controls.Add(Me.cmdUpdate_Download)
        Me.uiPanel0Container.Controls.Add(Me.cmdFernwartung)
        Me.uiPanel0Container.Controls.Add(Me.cmdGerätebildschirm)
        Me.uiPanel0Container.Controls.Add(Me.TabControl2)
        '
        'Controls of TabControl2
        '
        Me.TabControl2.TabPages.Add(Me.Tab_Installation)
        Me.TabControl2.TabPages.Add(Me.Tab_Einrichtung)
        Me.TabControl2.TabPages.Add(Me.Tab_Lizenz)
        Me.TabControl2.TabPages.Add(Me.Tab_Datenaustausch)
        '
        'Controls of Tab_Installation
        '
        Me.Tab_Installation.Controls.Add(Me.lvInstallationen)
        Me.Tab_Installation.Controls.Add(Me.cmdInstallieren)
        Me.Tab_Installation.Controls.Add(Me.chkInstallStandardpfad)
        Me.Tab_Installation.Controls.Add(Me.rbWinCE)
        Me.Tab_Installation.Controls.Add(Me.rbWinMobile)
        Me.Tab_Installation.Controls.Add(Me.cmdCompactFrameworkInstallieren)
        Me.Tab_Installation.Controls.Add(Me.cmdCompactFramework_Meldungen_Installieren)
        Me.Tab_Installation.Controls.Add(Me.cmdWindowsMobile_TodayScreen_Verknüpfung)
        '
        'Controls of Tab_Lizenz
        '
        Me.Tab_Lizenz.Controls.Add(Me.cmdSoftlock)
        Me.Tab_Lizenz.Controls.Add(Me.Label2)
        Me.Tab_Lizenz.Controls.Add(Me.txtLizenzdatei)
        Me.Tab_Lizenz.Controls.Add(Me.cmdLizenzDateiSuchen)
        Me.Tab_Lizenz.Controls.Add(Me.cmdLizenzAktualisieren)
        '
        'Controls of Tab_Datenaustausch
        '
        Me.Tab_Datenaustausch.Controls.Add(Me.cmdDatenaustauschExport)
        Me.Tab_Datenaustausch.Controls.Add(Me.cmdDatenaustauschImport)
        '
        'Controls of Tab_Einrichtung
        '
        Me.Tab_Einrichtung.Controls.Add(Me.Label17)
        Me.Tab_Einrichtung.Controls.Add(Me.cmbGEOINTInstallation_Einrichtung)
        Me.Tab_Einrichtung.Controls.Add(Me.cmdHoleDateien)
        Me.Tab_Einrichtung.Controls.Add(Me.TabControl1)
        Me.Tab_Einrichtung.Controls.Add(Me.cmdOK)
        Me.Tab_Einrichtung.Controls.Add(Me.cmdLöschen)
        Me.Tab_Einrichtung.Controls.Add(Me.cmdHoch)
        Me.Tab_Einrichtung.Controls.Add(Me.cmdRunter)
        Me.Tab_Einrichtung.Controls.Add(Me.cmdImport)
        Me.Tab_Einrichtung.Controls.Add(Me.cmdExport)
        '
        'Controls of TabControl1
        '
        Me.TabControl1.TabPages.Add(Me.TabPage_GEOINT_INI_allgemein)
        Me.TabControl1.TabPages.Add(Me.TabPage_GEOINT_INI_Erfassung)
        Me.TabControl1.TabPages.Add(Me.TabPage_SY_XML)
        Me.TabControl1.TabPages.Add(Me.TabPage_GEOINT_INI_Grafik)
        Me.TabControl1.TabPages.Add(Me.TabPage_AUTOgraf)
        Me.TabControl1.TabPages.Add(Me.TabPage_LST_XML)
        Me.TabControl1.TabPages.Add(Me.TabPage_HST_XML)
        Me.TabControl1.TabPages.Add(Me.TabPage_RH_XML)
        Me.TabControl1.TabPages.Add(Me.TabPage_Exzentren_XML)
        Me.TabControl1.TabPages.Add(Me.TabPage_Prismen_XML)
        Me.TabControl1.TabPages.Add(Me.TabPage_ABM_XML)
        Me.TabControl1.TabPages.Add(Me.TabPage_DES_XML)
        Me.TabControl1.TabPages.Add(Me.TabPage_GST_XML)
        Me.TabControl1.TabPages.Add(Me.TabPage_KST_XML)
        Me.TabControl1.TabPages.Add(Me.TabPage_Bemerkungen_XML)
        Me.TabControl1.TabPages.Add(Me.TabPage_Meßstapel_XML)
        Me.TabControl1.TabPages.Add(Me.TabPage_GEOID)
        '
        'Controls of TabPage_SY_XML
        '
        Me.TabPage_SY_XML.Controls.Add(Me.DataGridView_SY)
        '
        'Controls of TabPage_LST_XML
        '
        Me.TabPage_LST_XML.Controls.Add(Me.DataGridView_LST)
        '
        'Controls of TabPage_HST_XML
        '
        Me.TabPage_HST_XML.Controls.Add(Me.DataGridView_HST)
        '
        'Controls of TabPage_RH_XML
        '
        Me.TabPage_RH_XML.Controls.Add(Me.DataGridView_AH_RH)
        '
        'Controls of TabPage_Exzentren_XML
        '
        Me.TabPage_Exzentren_XML.Controls.Add(Me.DataGridView_Exzentren)
        '
        'Controls of TabPage_Prismen_XML
        '
        Me.TabPage_Prismen_XML.Controls.Add(Me.DataGridView_Prismen)
        '
        'Controls of TabPage_ABM_XML
        '
        Me.TabPage_ABM_XML.Controls.Add(Me.DataGridView_ABM)
        '
        'Controls of TabPage_DES_XML
        '
        Me.TabPage_DES_XML.Controls.Add(Me.DataGridView_DES)
        '
        'Controls of TabPage_GST_XML
        '
        Me.TabPage_GST_XML.Controls.Add(Me.DataGridView_GST)
        '
        'Controls of TabPage_KST_XML
        '
        Me.TabPage_KST_XML.Controls.Add(Me.DataGridView_KST)
        '
        'Controls of TabPage_Bemerkungen_XML
        '
        Me.TabPage_Bemerkungen_XML.Controls.Add(Me.DataGridView_Bemerkungen)
        '
        'Controls of TabPage_Meßstapel_XML
        '
        Me.TabPage_Meßstapel_XML.Controls.Add(Me.DataGridView_Meßstapel)
        '
        'Controls of TabPage_GEOINT_INI_allgemein
        '
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.Label15)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.txtPNRSuchradius)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.Label19)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.cmbArtDerRestklaffenverteilung)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.chkDatenbankenKomprimieren)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.Label18)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.cmbBundesland)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.Label25)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.cmbBeziehung_SY_BEM)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.Label26)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.txtErdradius)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.Label3)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.cmbVorwahlBerechnung)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.Label1)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.txtPNR_Inkrement)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.chkAuswertung_Mittelung_Punktcodes)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.chkAuswahllisten_Auswahl_merken)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.chkAuswertung_erster_Standpunkt_örtlich)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.chkPNR_OA_Automatik_je_Objektart)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.chkKontrollpunkt_anbieten)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.chkDatenaustausch_Kontrollpunkt_Prüfung)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.Label5)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.cmbSicherungsintervall)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.Label28)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.cmbSicherungslaufwerk)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.chkProjekteSichern)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.Label29)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.txtSicherungsverzeichnis)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.cmdSicherungsverzeichnis)
        Me.TabPage_GEOINT_INI_allgemein.Controls.Add(Me.chkAuswertung_Standpunkt_ohne_Ziele)
        '
        'Controls of TabPage_GEOINT_INI_Erfassung
        '
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.chkKanal_FehlerVerteilen)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label37)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtKanal_KonstanterAbstand)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label45)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtKanal_Fehlertoleranz)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label34)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtKanal_Prismenabstand)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label35)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtGPS_Höhenoffset)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label32)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtGPS_Elevationsmaske)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label33)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.cmbGPS_Kontrolle_DOP)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label16)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtGPS_Kontrolle_DOP)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label31)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtGPS_Kontrolle_KQ)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label30)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.cmbGPS_Kontrolle_Qualität)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label46)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtGPS_Messung_automatisch_beenden_Epochen)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.chkGPS_Messung_automatisch_beenden)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label47)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtAbsteckung_PNR_Zuschlag)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label43)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.cmbBildschirmTastatur)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.chkGPS_PunkteSortiertExportieren)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.chkInternesGPSnutzen)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label42)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtGPS_Nachmessung_Anzahl)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.chkTastenton)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label13)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtGPS_Einzelmessung_im_Durchmesser)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label40)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.cmbEMessung_Winkel)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label41)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtGPS_Messung_Messungsverzögerung)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label39)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.tbFotos_Projekt)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.lbFotos_Projekt)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label38)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.tbFotos_Messung)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.lbFotos_Messung)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.chkAbsteckung_PNR_ZuschlagAbfragen)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label48)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.cmbGPS_DefaultGST)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label49)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtGPS_Antennenhöhe_Fix)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.chkGPS_Antennenhöhe_Fix)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.chkGPS_Mittelung_ZeitlicherAbstand)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.chkGPS_Mittelung_VRS)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label50)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.txtGPS_Mittelung_ZeitlicherAbstand)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label51)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.cmbKompasskorrektur)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.Label52)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.cmbAbsteckungPunktcode)
        Me.TabPage_GEOINT_INI_Erfassung.Controls.Add(Me.chkGPS_Messung_schlechte_Epochen_verwerfen)
        '
        'Controls of TabPage_GEOINT_INI_Grafik
        '
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label54)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtPunktMaximalgröße)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label53)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtTextMaximalgröße)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label55)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtTextMinimalgröße)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label56)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtLinieMaximalbreite)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.chkGrafik_Farbe_anhand_DES)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label67)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtGrafik_Details)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label68)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtGrafik_Umringsfaktor_Berechnungszoom)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label65)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmbGrafik_Punktauswahl_AltNeu)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label66)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmbGrafik_Schnittstelle)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.chkPunktliste_GST_anzeigen)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label63)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmbPunktliste_GST_anzeigen)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.chkPNRFelder_GST_anzeigen)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label64)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmbPNRFelder_GST_anzeigen)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label61)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmbLinienart_Standard)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label62)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmbLiniensortierung)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label60)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtHilfspunkte_StartPNR)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label59)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtHilfspunkte_GST)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.chkHilfspunkte_Suchen)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmdLinienarten_G8L_importieren)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label57)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtGST_Farbe_1)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmdGST_Farbe_1)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label58)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtGST_Farbe_2)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmdGST_Farbe_2)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label24)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtGST_Farbe_3)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmdGST_Farbe_3)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label23)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtGST_Farbe_4)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmdGST_Farbe_4)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label22)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtGST_Farbe_5)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmdGST_Farbe_5)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label21)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtDES_Farbe_1)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmdDES_Farbe_1)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label20)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtDES_Farbe_2)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmdDES_Farbe_2)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label11)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtDES_Farbe_3)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmdDES_Farbe_3)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label12)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtDES_Farbe_4)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmdDES_Farbe_4)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.Label9)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.txtDES_Farbe_5)
        Me.TabPage_GEOINT_INI_Grafik.Controls.Add(Me.cmdDES_Farbe_5)
        '
        'Controls of TabPage_AUTOgraf
        '
        Me.TabPage_AUTOgraf.Controls.Add(Me.Label10)
        Me.TabPage_AUTOgraf.Controls.Add(Me.txtSY31)
        Me.TabPage_AUTOgraf.Controls.Add(Me.Label8)
        Me.TabPage_AUTOgraf.Controls.Add(Me.txtSY32)
        Me.TabPage_AUTOgraf.Controls.Add(Me.Label7)
        Me.TabPage_AUTOgraf.Controls.Add(Me.txtSY81)
        Me.TabPage_AUTOgraf.Controls.Add(Me.Label96)
        Me.TabPage_AUTOgraf.Controls.Add(Me.txtSY82)
        Me.TabPage_AUTOgraf.Controls.Add(Me.Label80)
        Me.TabPage_AUTOgraf.Controls.Add(Me.txtSY83)
        Me.TabPage_AUTOgraf.Controls.Add(Me.Label77)
        Me.TabPage_AUTOgraf.Controls.Add(Me.txtSY6)
        Me.TabPage_AUTOgraf.Controls.Add(Me.Label36)
        Me.TabPage_AUTOgraf.Controls.Add(Me.cmbLinienart_SY_31_32)
        Me.TabPage_AUTOgraf.Controls.Add(Me.Label83)
        Me.TabPage_AUTOgraf.Controls.Add(Me.cmbLinienart_SY_6)
        Me.TabPage_AUTOgraf.Controls.Add(Me.DataGridView_AUTOgraf)
        '
        'Controls of TabPage_GEOID
        '
        Me.TabPage_GEOID.Controls.Add(Me.Label86)
        Me.TabPage_GEOID.Controls.Add(Me.txtGeoidundulationsdatei)
        Me.TabPage_GEOID.Controls.Add(Me.cmdGeoidtabelle_Suchen)
        Me.TabPage_GEOID.Controls.Add(Me.cmdGeoidtabelle_Übertragen)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 720)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NorbeTia Verwaltung"
        CType(Me.UiPanelManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uiPanel0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OfficeFormAdorner1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDevice, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_SY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_LST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_HST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_AH_RH, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_Exzentren, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_Prismen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_ABM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_DES, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_GST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_KST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_Bemerkungen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_Meßstapel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPNRSuchradius, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtErdradius, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPNR_Inkrement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtKanal_KonstanterAbstand, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtKanal_Fehlertoleranz, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtKanal_Prismenabstand, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGPS_Höhenoffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGPS_Elevationsmaske, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGPS_Kontrolle_DOP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGPS_Kontrolle_KQ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGPS_Messung_automatisch_beenden_Epochen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGPS_Nachmessung_Anzahl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGPS_Einzelmessung_im_Durchmesser, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGPS_Messung_Messungsverzögerung, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbFotos_Projekt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbFotos_Messung, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGPS_Antennenhöhe_Fix, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGPS_Mittelung_ZeitlicherAbstand, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPunktMaximalgröße, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTextMaximalgröße, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTextMinimalgröße, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLinieMaximalbreite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrafik_Details, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrafik_Umringsfaktor_Berechnungszoom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHilfspunkte_StartPNR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSY31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSY32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSY81, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSY82, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSY83, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSY6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_AUTOgraf, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage_GEOID.ResumeLayout(False)
        Me.TabPage_AUTOgraf.ResumeLayout(False)
        Me.TabPage_GEOINT_INI_Grafik.ResumeLayout(False)
        Me.TabPage_GEOINT_INI_Erfassung.ResumeLayout(False)
        Me.TabPage_GEOINT_INI_allgemein.ResumeLayout(False)
        Me.TabPage_Meßstapel_XML.ResumeLayout(False)
        Me.TabPage_Bemerkungen_XML.ResumeLayout(False)
        Me.TabPage_KST_XML.ResumeLayout(False)
        Me.TabPage_GST_XML.ResumeLayout(False)
        Me.TabPage_DES_XML.ResumeLayout(False)
        Me.TabPage_ABM_XML.ResumeLayout(False)
        Me.TabPage_Prismen_XML.ResumeLayout(False)
        Me.TabPage_Exzentren_XML.ResumeLayout(False)
        Me.TabPage_RH_XML.ResumeLayout(False)
        Me.TabPage_HST_XML.ResumeLayout(False)
        Me.TabPage_LST_XML.ResumeLayout(False)
        Me.TabPage_SY_XML.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.Tab_Einrichtung.ResumeLayout(False)
        Me.Tab_Datenaustausch.ResumeLayout(False)
        Me.Tab_Lizenz.ResumeLayout(False)
        Me.Tab_Installation.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.uiPanel0Container.ResumeLayout(False)
        Me.uiPanel0.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
