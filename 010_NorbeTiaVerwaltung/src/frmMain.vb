Imports System.Security.Cryptography
Imports System.IO.Compression
Imports System.Threading
Imports System.Xml.XPath
Imports Microsoft.Win32
Imports NorbeTia_Verwaltung.Funktionen
Imports NorbeTia_Verwaltung.HWS

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Erforderlich für den Windows Form-Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Fields declared WithEvents are wired to every method with a matching Handles clause.
    ''' Assigning a new control to the field moves those handlers to it, and setting it to Nothing
    ''' detaches them.
    ''' </summary>
    Friend WithEvents lbVerbindungsstatus As System.Windows.Forms.Label
    ''' <summary>
    ''' Friend makes this field, and each control field declared the same way below, reachable from
    ''' any code in the same assembly. Other forms or modules can therefore read or change these
    ''' controls directly, not only this form's own code.
    ''' </summary>
    Friend WithEvents TabControl1 As Janus.Windows.UI.Tab.UITab
    ''' <summary>
    ''' The controls on a tab page that is not selected still exist, so code can read values typed
    ''' on a hidden page without first switching to that page.
    ''' </summary>
    Friend WithEvents TabPage_LST_XML As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents TabPage_HST_XML As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents TabPage_SY_XML As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents TabPage_GEOINT_INI_allgemein As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents cmdOK As Janus.Windows.EditControls.UIButton
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler may touch controls
    ''' directly. Any slow work in it freezes the form until it returns.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cmdHoleDateien As Janus.Windows.EditControls.UIButton
    ''' <summary>
    ''' With AllowUserToAddRows on, Rows includes an empty new row at the end. A loop that reads
    ''' every row must skip the row whose IsNewRow is True, or it reads a row of empty cells as if
    ''' it were data.
    ''' </summary>
    Friend WithEvents DataGridView_SY As DataGridView
    ''' <summary>
    ''' CurrentCell and CurrentRow are Nothing when the grid has no current cell, for example when
    ''' it has no rows. Code that reads them must test for Nothing first, or it throws a
    ''' NullReferenceException.
    ''' </summary>
    Friend WithEvents DataGridView_HST As DataGridView
    ''' <summary>
    ''' UseMnemonic is on by default, so an ampersand in Text is not shown and instead underlines
    ''' the letter after it. A text that must show an ampersand needs it doubled or UseMnemonic
    ''' switched off.
    ''' </summary>
    Friend WithEvents Label2 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents txtPNRSuchradius As NumericUpDownPELVOMEX
    Friend WithEvents cmbArtDerRestklaffenverteilung As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label19 As Label
    Friend WithEvents Label18 As Label
    ''' <summary>
    ''' A single ToolTip component serves any number of controls. Each control gets its own text
    ''' through SetToolTip, and passing Nothing or an empty string removes the tip for that control
    ''' only.
    ''' </summary>
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents chkDatenbankenKomprimieren As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents cmbBundesland As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label25 As Label
    Friend WithEvents TabPage_ABM_XML As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents TabPage_DES_XML As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents TabPage_GST_XML As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents TabPage_KST_XML As Janus.Windows.UI.Tab.UITabPage
    ''' <summary>
    ''' An edit in a cell reaches a bound data source only when the cell leaves edit mode or EndEdit
    ''' runs. Saving while a cell is still being edited can therefore miss the value last typed into
    ''' it.
    ''' </summary>
    Friend WithEvents DataGridView_ABM As DataGridView
    ''' <summary>
    ''' Clicking a header to sort reorders the displayed rows, so a row's index no longer matches
    ''' its position in the underlying list. Code that needs the source object should go through the
    ''' row's DataBoundItem rather than through its index.
    ''' </summary>
    Friend WithEvents DataGridView_DES As DataGridView
    ''' <summary>
    ''' Setting e.Cancel in a CellValidating handler keeps the focus in the cell. The user cannot
    ''' leave that cell until the value passes the check, and this includes moving to another
    ''' control on the form.
    ''' </summary>
    Friend WithEvents DataGridView_GST As DataGridView
    ''' <summary>
    ''' Rows.Clear throws InvalidOperationException while the grid is bound to a DataSource. Rows of
    ''' a bound grid must be removed through the source itself, or the binding must be cleared
    ''' first.
    ''' </summary>
    Friend WithEvents DataGridView_KST As DataGridView
    Friend WithEvents cmdInstallieren As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label26 As Label
    Friend WithEvents TabControl2 As Janus.Windows.UI.Tab.UITab
    Friend WithEvents Tab_Installation As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents Tab_Einrichtung As Janus.Windows.UI.Tab.UITabPage
    ''' <summary>
    ''' Assigning a new Image to a PictureBox does not dispose the image it held before. An image
    ''' loaded with Image.FromFile also keeps its file locked, and both the memory and the lock
    ''' remain until that image is disposed.
    ''' </summary>
    Friend WithEvents picDevice As PictureBox
    ''' <summary>
    ''' SizeMode decides how an image whose size differs from the box is drawn. With Normal, the
    ''' image is drawn at its own size from the top-left corner, and any part larger than the box is
    ''' clipped.
    ''' </summary>
    Friend WithEvents picLogo As PictureBox
    ''' <summary>
    ''' An ImageList stores every added image scaled to its ImageSize, so an image larger than that
    ''' size loses detail. Entries are then reached by their index or their key, and a missing key
    ''' gives no image rather than an error.
    ''' </summary>
    Friend WithEvents ImageList1 As ImageList
    ''' <summary>
    ''' This timer ticks on the same UI thread as Timer1, so a long handler on either one delays the
    ''' other's ticks. Ticks missed while the thread is busy are not queued up one by one.
    ''' </summary>
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents chkInstallStandardpfad As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label1 As Label
    ''' <summary>
    ''' Columns are shown only when View is Details. The first column displays each item's Text,
    ''' which is also SubItems(0), so the second column shows SubItems(1), the third shows
    ''' SubItems(2), and so on.
    ''' </summary>
    Friend WithEvents lvInstallationen As ListView
    ''' <summary>
    ''' A Width of -1 sizes the column to fit its longest item text, and -2 sizes it to fit the
    ''' header text. The size is worked out when the width is set, not again when items change.
    ''' </summary>
    Friend WithEvents ColumnHeader1 As ColumnHeader
    ''' <summary>
    ''' DisplayIndex decides where a column appears on screen. The column's Index in Columns still
    ''' decides which SubItem it shows, so reordering the columns on screen does not change which
    ''' data each one displays.
    ''' </summary>
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents cmbGEOINTInstallation_Einrichtung As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents lbInstallationsverzeichnis As Label
    Friend WithEvents Tab_Lizenz As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents Label5 As Label
    Friend WithEvents cmdSoftlock As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label28 As Label
    Friend WithEvents Label29 As Label
    Friend WithEvents cmdLizenzAktualisieren As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdLizenzDateiSuchen As Janus.Windows.EditControls.UIButton
    Friend WithEvents txtLizenzdatei As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents cmdCompactFrameworkInstallieren As Janus.Windows.EditControls.UIButton
    Friend WithEvents lbTrennerInstallation As Label
    Friend WithEvents lbBetriebssystem As Label
    Friend WithEvents cmdCompactFramework_Meldungen_Installieren As Janus.Windows.EditControls.UIButton
    Friend WithEvents rbWinCE As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents rbWinMobile As Janus.Windows.EditControls.UIRadioButton
    ''' <summary>
    ''' Visual Basic identifiers may contain letters such as ö, ä, Ü and ß. Handles clauses and
    ''' every other reference must spell them with the same characters, and saving the file in a
    ''' non-Unicode encoding can corrupt these names.
    ''' </summary>
    Friend WithEvents cmdLöschen As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdHoch As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdRunter As Janus.Windows.EditControls.UIButton
    Friend WithEvents lbWinCE_Beispiel As Label
    Friend WithEvents lbWinMobile_Beispiel As Label
    Friend WithEvents cmbBeziehung_SY_BEM As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label37 As Label
    Friend WithEvents cmdExport As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdImport As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label45 As Label
    Friend WithEvents TabPage_GEOINT_INI_Erfassung As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents chkKanal_FehlerVerteilen As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents Label34 As Label
    Friend WithEvents Label35 As Label
    Friend WithEvents txtKanal_KonstanterAbstand As NumericUpDownPELVOMEX
    Friend WithEvents Label32 As Label
    Friend WithEvents Label33 As Label
    Friend WithEvents txtKanal_Fehlertoleranz As NumericUpDownPELVOMEX
    Friend WithEvents Label16 As Label
    Friend WithEvents Label31 As Label
    Friend WithEvents txtKanal_Prismenabstand As NumericUpDownPELVOMEX
    Friend WithEvents Label30 As Label
    Friend WithEvents Label46 As Label
    Friend WithEvents Label47 As Label
    Friend WithEvents txtGPS_Höhenoffset As NumericUpDownPELVOMEX
    Friend WithEvents Label43 As Label
    Friend WithEvents txtGPS_Elevationsmaske As NumericUpDownPELVOMEX
    Friend WithEvents cmbGPS_Kontrolle_DOP As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label42 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents txtGPS_Kontrolle_DOP As NumericUpDownPELVOMEX
    Friend WithEvents Label40 As Label
    Friend WithEvents Label41 As Label
    Friend WithEvents txtGPS_Kontrolle_KQ As NumericUpDownPELVOMEX
    Friend WithEvents cmbGPS_Kontrolle_Qualität As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label39 As Label
    Friend WithEvents Label38 As Label
    Friend WithEvents Label48 As Label
    Friend WithEvents txtGPS_Messung_automatisch_beenden_Epochen As NumericUpDownPELVOMEX
    Friend WithEvents chkGPS_Messung_automatisch_beenden As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents Label49 As Label
    Friend WithEvents Label50 As Label
    Friend WithEvents txtErdradius As NumericUpDownPELVOMEX
    Friend WithEvents txtAbsteckung_PNR_Zuschlag As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label51 As Label
    Friend WithEvents Label52 As Label
    Friend WithEvents cmbVorwahlBerechnung As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label54 As Label
    Friend WithEvents Label53 As Label
    Friend WithEvents txtPNR_Inkrement As NumericUpDownPELVOMEX
    Friend WithEvents Label55 As Label
    Friend WithEvents chkAuswertung_Mittelung_Punktcodes As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents Label56 As Label
    Friend WithEvents txtGST_Farbe_5 As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label67 As Label
    Friend WithEvents cmdGST_Farbe_5 As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label68 As Label
    Friend WithEvents txtGST_Farbe_4 As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label65 As Label
    Friend WithEvents cmdGST_Farbe_4 As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label66 As Label
    Friend WithEvents txtGST_Farbe_3 As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label63 As Label
    Friend WithEvents cmdGST_Farbe_3 As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label64 As Label
    Friend WithEvents txtGST_Farbe_2 As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label61 As Label
    Friend WithEvents cmdGST_Farbe_2 As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label62 As Label
    Friend WithEvents txtGST_Farbe_1 As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label60 As Label
    Friend WithEvents cmdGST_Farbe_1 As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label59 As Label
    Friend WithEvents Label57 As Label
    Friend WithEvents Label58 As Label
    ''' <summary>
    ''' The dialog keeps its Color between calls, so it opens on the last chosen colour unless Color
    ''' is set before ShowDialog.
    ''' </summary>
    Friend WithEvents ColorDialog1 As ColorDialog
    Friend WithEvents chkPunktliste_GST_anzeigen As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents chkAuswahllisten_Auswahl_merken As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents cmdHandbuch As Janus.Windows.EditControls.UIButton
    Friend WithEvents TabPage_GEOINT_INI_Grafik As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents Label24 As Label
    Friend WithEvents txtTextMaximalgröße As NumericUpDownPELVOMEX
    Friend WithEvents Label23 As Label
    Friend WithEvents Label22 As Label
    Friend WithEvents Label21 As Label
    Friend WithEvents Label20 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents txtLinieMaximalbreite As NumericUpDownPELVOMEX
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents txtTextMinimalgröße As NumericUpDownPELVOMEX
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents txtPunktMaximalgröße As NumericUpDownPELVOMEX
    Friend WithEvents chkPNRFelder_GST_anzeigen As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents cmdLinienarten_G8L_importieren As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label96 As Label
    Friend WithEvents cmdUpdate_Download As Janus.Windows.EditControls.UIButton
    ''' <summary>
    ''' Rows.Add throws InvalidOperationException while DataSource is set. Rows can be added
    ''' directly to the grid only when it is unbound; otherwise new rows must be added to the bound
    ''' source.
    ''' </summary>
    Friend WithEvents DataGridView_LST As DataGridView
    Friend WithEvents cmdÄnderungsliste As Janus.Windows.EditControls.UIButton
    Friend WithEvents ColumnHeader3 As ColumnHeader
    Friend WithEvents UiPanelManager1 As Janus.Windows.UI.Dock.UIPanelManager
    Friend WithEvents uiPanel0 As Janus.Windows.UI.Dock.UIPanel
    Friend WithEvents uiPanel0Container As Janus.Windows.UI.Dock.UIPanelInnerContainer
    Friend WithEvents OfficeFormAdorner1 As Janus.Windows.Ribbon.OfficeFormAdorner
    Friend WithEvents Label80 As Label
    Friend WithEvents txtHilfspunkte_StartPNR As NumericUpDownPELVOMEX
    Friend WithEvents Label77 As Label
    Friend WithEvents Label36 As Label
    Friend WithEvents cmbBildschirmTastatur As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label83 As Label
    Friend WithEvents TabPage_GEOID As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents Label86 As Label
    Friend WithEvents Label87 As Label
    Friend WithEvents cmdGeoidtabelle_Suchen As Janus.Windows.EditControls.UIButton
    Friend WithEvents txtGeoidundulationsdatei As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label88 As Label
    Friend WithEvents cmdGeoidtabelle_Übertragen As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdFernwartung As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdGerätebildschirm As Janus.Windows.EditControls.UIButton
    Friend WithEvents chkAuswertung_erster_Standpunkt_örtlich As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents TabPage_RH_XML As Janus.Windows.UI.Tab.UITabPage
    ''' <summary>
    ''' Changing a cell value from code raises CellValueChanged just as a user edit does. A handler
    ''' for that event that writes back into the same grid can therefore trigger itself again unless
    ''' it guards against re-entry.
    ''' </summary>
    Friend WithEvents DataGridView_AH_RH As DataGridView
    Friend WithEvents cmbPNRFelder_GST_anzeigen As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents cmbPunktliste_GST_anzeigen As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents txtDES_Farbe_5 As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label89 As Label
    Friend WithEvents cmdDES_Farbe_5 As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label90 As Label
    Friend WithEvents txtDES_Farbe_4 As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label91 As Label
    Friend WithEvents cmdDES_Farbe_4 As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label92 As Label
    Friend WithEvents txtDES_Farbe_3 As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label93 As Label
    Friend WithEvents cmdDES_Farbe_3 As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label94 As Label
    Friend WithEvents txtDES_Farbe_2 As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label95 As Label
    Friend WithEvents cmdDES_Farbe_2 As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label100 As Label
    Friend WithEvents txtDES_Farbe_1 As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label101 As Label
    Friend WithEvents cmdDES_Farbe_1 As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label102 As Label
    Friend WithEvents Label103 As Label
    Friend WithEvents Label104 As Label
    Friend WithEvents Label105 As Label
    Friend WithEvents chkHilfspunkte_Suchen As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents Label107 As Label
    Friend WithEvents Label106 As Label
    Friend WithEvents txtGrafik_Details As NumericUpDownPELVOMEX
    Friend WithEvents chkPNR_OA_Automatik_je_Objektart As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents TabPage_Prismen_XML As Janus.Windows.UI.Tab.UITabPage
    ''' <summary>
    ''' A column with Visible set to False still keeps its cell values. Data can thus travel with a
    ''' row, and be read from it, without ever being shown to the user.
    ''' </summary>
    Friend WithEvents DataGridView_Prismen As DataGridView
    Friend WithEvents chkGPS_PunkteSortiertExportieren As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents chkKontrollpunkt_anbieten As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents chkInternesGPSnutzen As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents chkGrafik_Farbe_anhand_DES As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents Label109 As Label
    Friend WithEvents txtGrafik_Umringsfaktor_Berechnungszoom As NumericUpDownPELVOMEX
    Friend WithEvents lbNeustartHinweis As Label
    Friend WithEvents chkDatenaustausch_Kontrollpunkt_Prüfung As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents cmbLinienart_Standard As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label110 As Label
    Friend WithEvents Label108 As Label
    Friend WithEvents txtHilfspunkte_GST As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents Label111 As Label
    Friend WithEvents txtGPS_Nachmessung_Anzahl As NumericUpDownPELVOMEX
    Friend WithEvents chkTastenton As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents cmbLiniensortierung As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label112 As Label
    Friend WithEvents Label114 As Label
    Friend WithEvents Label113 As Label
    Friend WithEvents Label116 As Label
    Friend WithEvents Label117 As Label
    Friend WithEvents txtGPS_Einzelmessung_im_Durchmesser As NumericUpDownPELVOMEX
    Friend WithEvents Label115 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents cmbGrafik_Punktauswahl_AltNeu As Janus.Windows.EditControls.UIComboBox
    ''' <summary>
    ''' Setting Enabled to False on a panel disables all of its child controls. While the panel is
    ''' disabled, each child's Enabled property reads False even if that child was set to True on
    ''' its own.
    ''' </summary>
    Friend WithEvents pnlEingabe_Sonderfälle As Panel
    Friend WithEvents cmbEMessung_Winkel As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label118 As Label
    Friend WithEvents cmdWindowsMobile_TodayScreen_Verknüpfung As Janus.Windows.EditControls.UIButton
    Friend WithEvents TabPage_AUTOgraf As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents Label124 As Label
    Friend WithEvents txtSY32 As NumericUpDownPELVOMEX
    Friend WithEvents Label123 As Label
    Friend WithEvents txtSY31 As NumericUpDownPELVOMEX
    Friend WithEvents Label122 As Label
    Friend WithEvents txtSY83 As NumericUpDownPELVOMEX
    Friend WithEvents Label121 As Label
    Friend WithEvents txtSY82 As NumericUpDownPELVOMEX
    Friend WithEvents Label120 As Label
    Friend WithEvents txtSY81 As NumericUpDownPELVOMEX
    Friend WithEvents Label119 As Label
    Friend WithEvents Label70 As Label
    Friend WithEvents Label69 As Label
    Friend WithEvents Label125 As Label
    Friend WithEvents cmbLinienart_SY_31_32 As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label126 As Label
    Friend WithEvents Label127 As Label
    Friend WithEvents Label128 As Label
    Friend WithEvents Label129 As Label
    Friend WithEvents TabPage_Bemerkungen_XML As Janus.Windows.UI.Tab.UITabPage
    ''' <summary>
    ''' Text containing line breaks appears on several lines only when the column's
    ''' DefaultCellStyle.WrapMode is True and the row is allowed to grow. Otherwise only the first
    ''' line shows and the rest is cut off.
    ''' </summary>
    Friend WithEvents DataGridView_Bemerkungen As DataGridView
    Friend WithEvents RibbonStatusBar1 As Janus.Windows.Ribbon.RibbonStatusBar
    Friend WithEvents lblVersion As Janus.Windows.Ribbon.LabelCommand
    Friend WithEvents LabelCommand2 As Janus.Windows.Ribbon.LabelCommand
    Friend WithEvents cmbSicherungsintervall As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label131 As Label
    Friend WithEvents cmbSicherungslaufwerk As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents lbSicherungslaufwerk As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents chkProjekteSichern As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents cmdSicherungsverzeichnis As Janus.Windows.EditControls.UIButton
    Friend WithEvents txtSicherungsverzeichnis As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents lbSicherungsverzeichnis As Label
    ''' <summary>
    ''' The dialog keeps SelectedPath between calls, so it opens on the last chosen folder unless
    ''' SelectedPath is set first.
    ''' </summary>
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    ''' <summary>
    ''' A cell in this column holds an Object. An empty cell can hold Nothing or DBNull.Value
    ''' depending on how it was filled, so converting the value needs a check for both cases first.
    ''' MaxInputLength limits only what the user types, not values set from code.
    ''' </summary>
    Friend WithEvents cStartcode As DataGridViewTextBoxColumn
    ''' <summary>
    ''' A combo box column raises DataError when a cell value is not among its items. Every stored
    ''' line type must therefore be in the column's item list before the row is shown.
    ''' </summary>
    Friend WithEvents cLinienart As DataGridViewComboBoxColumn
    ''' <summary>
    ''' Without a NullValue on the cell style, an image cell with no value shows the grid's default
    ''' placeholder icon.
    ''' </summary>
    Friend WithEvents cVorschau As DataGridViewImageColumn
    Friend WithEvents Label44 As Label
    Friend WithEvents Label71 As Label
    Friend WithEvents txtGPS_Messung_Messungsverzögerung As NumericUpDownPELVOMEX
    Friend WithEvents TabPage_Meßstapel_XML As Janus.Windows.UI.Tab.UITabPage
    ''' <summary>
    ''' When no DataError handler is attached, the grid shows its own error dialog each time a cell
    ''' value cannot be formatted, parsed or committed. Several bad cells can therefore open several
    ''' dialogs in a row.
    ''' </summary>
    Friend WithEvents DataGridView_Meßstapel As DataGridView
    Friend WithEvents Label72 As Label
    Friend WithEvents txtSY6 As NumericUpDownPELVOMEX
    Friend WithEvents Label73 As Label
    Friend WithEvents cmbLinienart_SY_6 As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Tab_Datenaustausch As Janus.Windows.UI.Tab.UITabPage
    Friend WithEvents cmdDatenaustauschImport As Janus.Windows.EditControls.UIButton
    Friend WithEvents cmdDatenaustauschExport As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label74 As Label
    Friend WithEvents lbFotos_Projekt As Label
    Friend WithEvents lbFotos_Messung As Label
    Friend WithEvents Label78 As Label
    Friend WithEvents tbFotos_Projekt As Janus.Windows.EditControls.UITrackBar
    Friend WithEvents Label76 As Label
    Friend WithEvents tbFotos_Messung As Janus.Windows.EditControls.UITrackBar
    Friend WithEvents Label75 As Label
    Friend WithEvents chkAbsteckung_PNR_ZuschlagAbfragen As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents cmbGPS_DefaultGST As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label79 As Label
    Friend WithEvents lbInstallationsverzeichnisTABLET2 As Label
    Friend WithEvents lbInstallationsverzeichnisTABLET As Label
    Friend WithEvents chkAuswertung_Standpunkt_ohne_Ziele As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents TabPage_Exzentren_XML As Janus.Windows.UI.Tab.UITabPage
    ''' <summary>
    ''' Changing CurrentCell, or removing rows, from inside handlers such as CellEnter or
    ''' SelectionChanged can throw InvalidOperationException because the call is reentrant. Such
    ''' changes are usually deferred until the handler has returned, for example with BeginInvoke.
    ''' </summary>
    Friend WithEvents DataGridView_Exzentren As DataGridView
    Friend WithEvents Label81 As Label
    Friend WithEvents Label82 As Label
    Friend WithEvents txtGPS_Antennenhöhe_Fix As NumericUpDownPELVOMEX
    Friend WithEvents chkGPS_Antennenhöhe_Fix As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents Label27 As Label
    Friend WithEvents Label84 As Label
    Friend WithEvents chkGPS_Mittelung_ZeitlicherAbstand As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents chkGPS_Mittelung_VRS As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents Label14 As Label
    Friend WithEvents txtGPS_Mittelung_ZeitlicherAbstand As NumericUpDownPELVOMEX
    ''' <summary>
    ''' Setting Visible to False on this panel hides all of its children. While the panel is hidden,
    ''' each child's Visible property reads False even if the child itself is set to be visible.
    ''' </summary>
    Friend WithEvents pnlTABLET As Panel
    Friend WithEvents cmdFirewallKonfigurierenTABLET As Janus.Windows.EditControls.UIButton
    Friend WithEvents Label97 As Label
    Friend WithEvents Label85 As Label
    Friend WithEvents cmbKompasskorrektur As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label98 As Label
    Friend WithEvents lbGrafik_Schnittstelle As Label
    Friend WithEvents cmbGrafik_Schnittstelle As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents cmdTrimbleSDKInstallierenTABLET As Janus.Windows.EditControls.UIButton
    ''' <summary>
    ''' Each cell of the table holds at most one control. A control added without a position goes to
    ''' the next free cell, and GrowStyle decides whether new rows or columns are added when no cell
    ''' is free.
    ''' </summary>
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents cmbAbsteckungPunktcode As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Label99 As Label
    Friend WithEvents chkGPS_Messung_schlechte_Epochen_verwerfen As Janus.Windows.EditControls.UICheckBox

#Region " Deklarationen "

    'IO

    ''' <summary>
    ''' The DataError rule for combo columns applies here too: a stored value missing from the item
    ''' list raises it for that cell.
    ''' </summary>
    Friend WithEvents HST_colUndulationstabelleCombo As DataGridViewComboBoxColumn
    ''' <summary>
    ''' Once DataSource is set on a combo box column, its Items collection can no longer be changed
    ''' and any attempt throws. The allowed values then come only from the data source.
    ''' </summary>
    Friend WithEvents Exzentren_colTypCombo As DataGridViewComboBoxColumn
    ''' <summary>
    ''' When DisplayMember and ValueMember are set, a cell stores the ValueMember value while it
    ''' shows the DisplayMember text. Code that reads Value therefore gets the stored value, not the
    ''' text the user sees.
    ''' </summary>
    Friend WithEvents AH_RH_Art_colTypCombo As DataGridViewComboBoxColumn
    ''' <summary>
    ''' A check box cell commits its value only when it leaves edit mode. A click is not in the
    ''' bound value until CommitEdit runs or the current cell moves.
    ''' </summary>
    Friend WithEvents AH_RH_Standard_colTypCheckbox As DataGridViewCheckBoxColumn

    'GEOINT-Programme
    'Compact Framework 3.5

    'Suchen

    'Remote (Gerät)

    'Local
    'Generell

    'Standardwert im INI
    Private Const _Wert_nicht_vorhanden As String = "nicht_vorhanden_Defaultwert"

    'Datei-kopieren
    ''' <summary>
    ''' The copy data and the captured exception are plain fields with no locking. If another thread
    ''' writes them, the reader must wait for that thread to finish, for example with Join, before
    ''' reading.
    ''' </summary>
    Private _Thread_Device_Datei_kopieren_Obj As Thread_Device_Datei_kopieren_Daten
    ''' <summary>
    ''' The exception stays in this field after the copy ends and until code assigns Nothing. A
    ''' later copy that does not clear it first can see the old one.
    ''' </summary>
    Private Thread_Device_Datei_kopieren_ex As Exception

    'Update
    Private _UpdateButton_gewählter_Index As Integer

    ''' <summary>
    ''' These fields are not WithEvents, so Handles cannot refer to them and handlers must be
    ''' attached with AddHandler. The grid may hand out the same editing control again, so attaching
    ''' on every edit stacks duplicate handlers unless they are removed first.
    ''' </summary>
    Private DataGridView_EditBox As TextBox
    ''' <summary>
    ''' This reference keeps the grid it points to alive for as long as the form exists. Handlers
    ''' added with AddHandler stay attached to the old grid after the field is pointed elsewhere,
    ''' until RemoveHandler runs for them.
    ''' </summary>
    Private DataGridView_Keypress As DataGridView
    ''' <summary>
    ''' A Boolean field starts as False until code assigns it a value, so any read before the first
    ''' assignment sees False.
    ''' </summary>
    Private _Form_Enabled As Boolean

#End Region

End Class
