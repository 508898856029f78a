Imports InTheHand.Net
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.IO
Imports NorbeTia.Formeln
Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen
Imports Resco.Controls.OutlookControls
Imports NorbeTia.GPS
Imports NorbeTia.Tachymeter
Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

    Dim _Daten_aus_Datei_StreamReader As Global.System.IO.StreamReader
    Dim _Daten_Log_Modus_FileStream As Global.System.IO.FileStream
    Dim _Daten_Log_Modus_StreamWriter As Global.System.IO.StreamWriter

    Private _ImgLibelle As System.Drawing.Bitmap

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        If disposing Then

            'Alle Streams schließen und disposen
            If Not _Daten_aus_Datei_StreamReader Is Nothing Then
                _Daten_aus_Datei_StreamReader.Dispose()
            End If
            If Not _Daten_Log_Modus_StreamWriter Is Nothing Then
                _Daten_Log_Modus_StreamWriter.Dispose()
            End If
            If Not _Daten_Log_Modus_FileStream Is Nothing Then
                _Daten_Log_Modus_FileStream.Dispose()
            End If
            If Not _ImgLibelle Is Nothing Then
                _ImgLibelle.Dispose()
            End If

        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer


    ''' <summary>
    ''' Creates the controls declared for this form; the items go into the detail view in the
    ''' order they are declared, the other controls onto the form.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.HeaderVerbindung2 = New Resco.Controls.DetailView.Item
        Me.Item8 = New Resco.Controls.DetailView.Item
        Me.ItemPic_Satelliten_Summe_Verbindung = New ItemPicture_MideVo
        Me.ItemPic_Antennenstatus_Verbindung = New ItemPicture_MideVo
        Me.ItemPic_Datenstatus_Verbindung = New ItemPicture_MideVo
        Me.Item4 = New Resco.Controls.DetailView.Item
        Me.cmdGPS_Antenne_verbinden = New ItemLink_MideVo
        Me.cmdGPS_Korrekturdaten_verbinden = New ItemLink_MideVo
        Me.itmAntennenverbindung = New Resco.Controls.DetailView.Item
        Me.HeaderGPS_Antenne_Status = New Resco.Controls.DetailView.Item
        Me.Item13 = New Resco.Controls.DetailView.Item
        Me.HeaderGPS_Korrekturdaten_Status = New Resco.Controls.DetailView.Item
        Me.Item10 = New Resco.Controls.DetailView.Item
        Me.cmdSeiteWechseln = New ItemLink_MideVo
        Me.txtPNR_N = New ItemTextBox_MideVo
        Me.ItemPic_Fix_Absteckung = New ItemPicture_MideVo
        Me.txtKQ_2D_3D_Absteckung = New Resco.Controls.DetailView.Item
        Me.txtDOP_Absteckung = New Resco.Controls.DetailView.Item
        Me.cmdXYZ = New MideVo_Controls.ImageButton_MideVo
        Me.ImageList_XYZ = New System.Windows.Forms.ImageList
        Me.Item17 = New Resco.Controls.DetailView.Item
        Me.lbTrenner1 = New System.Windows.Forms.Label
        Me.lbTrenner2 = New System.Windows.Forms.Label
        Me.ItemPageBreak_MideVo2 = New ItemPageBreak_MideVo
        Me.CtrlGpsSkyPlot1 = New ctrlGpsSkyPlot
        Me.HeaderSkyPlot = New Resco.Controls.DetailView.Item
        Me.HeaderSkyPlot2 = New Resco.Controls.DetailView.Item
        Me.ItemPic_Satelliten_Summe_SkyPlot = New ItemPicture_MideVo
        Me.ItemPic_Antennenstatus_SkyPlot = New ItemPicture_MideVo
        Me.ItemPic_Datenstatus_SkyPlot = New ItemPicture_MideVo
        Me.txtSH = New ItemNumeric_MideVo
        Me.txtPNR_Absteckung = New ItemTextBox_MideVo
        Me.cmdPNR_Absteckung = New ItemLink_MideVo
        Me.HeaderAbsteckung2 = New Resco.Controls.DetailView.Item
        Me.itmUndulationstabelle = New Resco.Controls.DetailView.Item
        Me.Antenne_Batteriestatus = New MideVo_Controls.BatteryLife_Dual_MideVo
        Me.cmdNeupunktposition = New ItemLink_MideVo
        Me.ItemPageBreak_Achsabsteckung = New ItemPageBreak_MideVo
        Me.HeaderAchsabsteckung = New Resco.Controls.DetailView.Item
        Me.HeaderAchsabsteckungPosition = New Resco.Controls.DetailView.Item
        Me.Item9 = New Resco.Controls.DetailView.Item
        Me.Item5 = New Resco.Controls.DetailView.Item
        Me.cmdSG_Punkt_A = New ItemLink_MideVo
        Me.txtSG_Punkt_A = New ItemTextBox_MideVo
        Me.HeaderSG_Länge1 = New Resco.Controls.DetailView.Item
        Me.HeaderSG_Länge2 = New Resco.Controls.DetailView.Item
        Me.Item21 = New Resco.Controls.DetailView.Item
        Me.cmdSG_Punkt_E = New ItemLink_MideVo
        Me.txtSG_Punkt_E = New ItemTextBox_MideVo
        Me.Item25 = New Resco.Controls.DetailView.Item
        Me.ItemTextBox_MideVo1 = New ItemTextBox_MideVo
        Me.Item20 = New Resco.Controls.DetailView.Item
        Me.Item23 = New Resco.Controls.DetailView.Item
        Me.Item27 = New Resco.Controls.DetailView.Item
        Me.ItemNumeric_MideVo2 = New ItemNumeric_MideVo
        Me.Item35 = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_PNR = New Resco.Controls.DetailView.Item
        Me.Item26 = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_Y_Pic = New ItemPicture_MideVo
        Me.Header_pnl_SG_Y = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_X = New Resco.Controls.DetailView.Item
        Me.Item15 = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_dY_Pic = New ItemPicture_MideVo
        Me.Header_pnl_SG_dY = New Resco.Controls.DetailView.Item
        Me.Header_pnl_SG_dX_Pic = New ItemPicture_MideVo
        Me.Header_pnl_SG_dX = New Resco.Controls.DetailView.Item
        Me.Item24 = New Resco.Controls.DetailView.Item
        Me.ItemÜbernehmenFrage = New Resco.Controls.DetailView.Item
        Me.ItemPic_Satelliten_Summe_Achsabsteckung = New ItemPicture_MideVo
        Me.ItemPic_Antennenstatus_Achsabsteckung = New ItemPicture_MideVo
        Me.ItemPic_Datenstatus_Achsabsteckung = New ItemPicture_MideVo
        Me.Item28 = New Resco.Controls.DetailView.Item
        Me.HeaderAchsabsteckungDQPic = New ItemPicture_MideVo
        Me.HeaderAchsabsteckungDQ = New Resco.Controls.DetailView.Item
        Me.HeaderAchsabsteckungDLPic = New GEO_mobile.ItemPicture_MideVo
        Me.HeaderAchsabsteckungDL = New Resco.Controls.DetailView.Item
        Me.HeaderAchsabsteckungDZ = New Resco.Controls.DetailView.Item
        Me.ItemPicture_MideVo1 = New GEO_mobile.ItemPicture_MideVo
        Me.Item34 = New Resco.Controls.DetailView.Item
        Me.ItemPicture_MideVo2 = New GEO_mobile.ItemPicture_MideVo
        Me.HeaderAchsabsteckungDZPic = New GEO_mobile.ItemPicture_MideVo
        Me.Item36 = New Resco.Controls.DetailView.Item
        Me.Item37 = New Resco.Controls.DetailView.Item
        Me.Item38 = New Resco.Controls.DetailView.Item
        Me.Item39 = New Resco.Controls.DetailView.Item
        Me.Item40 = New Resco.Controls.DetailView.Item
        Me.HeaderAPkt_Y = New Resco.Controls.DetailView.Item
        Me.cmdSG_Abbrechen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdSG_Übernehmen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdMessung_StartStop_SG = New MideVo_Controls.ImageButton_MideVo
        Me.cmdSG_Punkt_N = New GEO_mobile.ItemLink_MideVo
        Me.Item32 = New Resco.Controls.DetailView.Item
        Me.txtSG_Punkt_N = New GEO_mobile.ItemTextBox_MideVo
        Me.ItemLink_MideVo1 = New GEO_mobile.ItemLink_MideVo
        Me.txtKQ_2D_3D_Achsabsteckung = New Resco.Controls.DetailView.Item
        Me.txtDOP_Achsabsteckung = New Resco.Controls.DetailView.Item
        Me.ItemPic_Fix_Achsabsteckung = New GEO_mobile.ItemPicture_MideVo
        Me.Item41 = New Resco.Controls.DetailView.Item
        Me.cmbPunktcode_Dummy = New GEO_mobile.ItemCombobox_MideVo
        Me.txtAbsteckung_Antennenhöhe = New GEO_mobile.ItemNumeric_MideVo
        Me.txtAbsteckung_RH = New GEO_mobile.ItemNumeric_MideVo
        Me.Item14 = New Resco.Controls.DetailView.Item
        Me.Item22 = New Resco.Controls.DetailView.Item
        Me.Item42 = New Resco.Controls.DetailView.Item
        Me.Item44 = New Resco.Controls.DetailView.Item
        Me.txtAbsteckung_SY = New GEO_mobile.ItemTextBox_MideVo
        Me.txtAbsteckung_Bemerkung = New GEO_mobile.ItemTextBox_MideVo
        Me.HeaderAbstPkt_Y = New Resco.Controls.DetailView.Item
        Me.HeaderAbstPkt_X = New Resco.Controls.DetailView.Item
        Me.Item48 = New Resco.Controls.DetailView.Item
        Me.txtAchsabsteckung_Antennenhöhe = New GEO_mobile.ItemNumeric_MideVo
        Me.Item45 = New Resco.Controls.DetailView.Item
        Me.txtAchsabsteckung_SY = New GEO_mobile.ItemTextBox_MideVo
        Me.txtAchsabsteckung_Bemerkung = New GEO_mobile.ItemTextBox_MideVo
        Me.Item12 = New Resco.Controls.DetailView.Item
        Me.ImageList_Absteckmodi = New System.Windows.Forms.ImageList
        Me.Item16 = New Resco.Controls.DetailView.Item
        Me.cmdAbsteckmodus = New MideVo_Controls.ImageButton_MideVo
        Me.Item30 = New Resco.Controls.DetailView.Item
        Me.ImageList_Pfeil_Nord = New System.Windows.Forms.ImageList
        Me.txtKQ_2D_3D_Hochformat = New Resco.Controls.DetailView.Item
        Me.txtDOP_Hochformat = New Resco.Controls.DetailView.Item
        Me.ItemAbst_XY = New Resco.Controls.DetailView.Item
        Me.txtKQ_2D_3D_Absteckung_Hochformat = New Resco.Controls.DetailView.Item
        Me.txtDOP_Absteckung_Hochformat = New Resco.Controls.DetailView.Item
        Me.HeaderSG_Länge_Hochformat = New Resco.Controls.DetailView.Item
        Me.Item33 = New Resco.Controls.DetailView.Item
        Me.txtKQ_2D_3D_Achsabsteckung_Hochformat = New Resco.Controls.DetailView.Item
        Me.txtDOP_Achsabsteckung_Hochformat = New Resco.Controls.DetailView.Item
        Me.Item49 = New Resco.Controls.DetailView.Item
        Me.cmbTransformationssatz = New GEO_mobile.ItemCombobox_MideVo
        Me.HeaderNeupunkte = New Resco.Controls.DetailView.Item
        Me.Item6 = New Resco.Controls.DetailView.Item
        Me.cmbPunktcode = New ItemCombobox_MideVo
        Me.txtAntennenhöhe = New ItemNumeric_MideVo
        Me.Item50 = New Resco.Controls.DetailView.Item
        Me.cmdPNR_N = New ItemLink_MideVo
        Me.Item43 = New Resco.Controls.DetailView.Item
        Me.txtBemerkungZielpunkt = New ItemTextBox_MideVo
        Me.Item7 = New Resco.Controls.DetailView.Item
        Me.txtSY = New ItemTextBox_MideVo
        Me.txtABM = New ItemNumeric_MideVo
        Me.Item46 = New Resco.Controls.DetailView.Item
        Me.txtGST = New ItemNumeric_MideVo
        Me.txtDES = New ItemNumeric_MideVo
        Me.Item47 = New Resco.Controls.DetailView.Item
        Me.txtKST = New ItemNumeric_MideVo
        Me.cmbOA = New ItemCombobox_MideVo
        Me.Item11 = New Resco.Controls.DetailView.Item
        Me.ItemPageBreak2 = New ItemPageBreak_MideVo
        Me.HeaderAbsteckung = New Resco.Controls.DetailView.Item
        Me.HeaderAbsteckungPosition = New Resco.Controls.DetailView.Item
        Me.Item19 = New Resco.Controls.DetailView.Item
        Me.Item18 = New Resco.Controls.DetailView.Item
        Me.Item29 = New Resco.Controls.DetailView.Item
        Me.Item31 = New Resco.Controls.DetailView.Item
        Me.HeaderAbsteckungDQPic = New ItemPicture_MideVo
        Me.HeaderAbsteckungDQ = New Resco.Controls.DetailView.Item
        Me.HeaderAbsteckungDLPic = New ItemPicture_MideVo
        Me.HeaderAbsteckungDL = New Resco.Controls.DetailView.Item
        Me.HeaderAbsteckungDZPic = New ItemPicture_MideVo
        Me.HeaderAbsteckungDZ = New Resco.Controls.DetailView.Item
        Me.ItemPageBreak4 = New ItemPageBreak_MideVo
        Me.cmdLöschen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdHinzu = New MideVo_Controls.ImageButton_MideVo
        Me.cmdRechtsNeu = New MideVo_Controls.ImageButton_MideVo
        Me.cmdLinksNeu = New MideVo_Controls.ImageButton_MideVo
        Me.ItemPic_Fix = New ItemPicture_MideVo
        Me.Item1 = New Resco.Controls.DetailView.Item
        Me.txtKQ_2D_3D = New Resco.Controls.DetailView.Item
        Me.Item2 = New Resco.Controls.DetailView.Item
        Me.txtDOP = New Resco.Controls.DetailView.Item
        Me.Item3 = New Resco.Controls.DetailView.Item
        Me.cmdMessung_StartStop = New MideVo_Controls.ImageButton_MideVo
        Me.DetailView1 = New DetailView_MideVo
        Me.tmr_GPS_Daten = New System.Windows.Forms.Timer
        Me.ImageList_FixStatus = New System.Windows.Forms.ImageList
        Me.ItemPic_Satelliten_Summe = New ItemPicture_MideVo
        Me.ImageList_Sat_S = New System.Windows.Forms.ImageList
        Me.ItemPic_Antennenstatus = New ItemPicture_MideVo
        Me.ItemPic_Datenstatus = New ItemPicture_MideVo
        Me.ImageList_Verbindung = New System.Windows.Forms.ImageList
        Me.cmdMessung_StartStop_Absteckung = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAbsteckung_Übernehmen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAbsteckung_Abbrechen = New MideVo_Controls.ImageButton_MideVo
        Me.ImageList_Pfeile = New System.Windows.Forms.ImageList
        Me.ItemPic_Satelliten_Summe_Absteckung = New ItemPicture_MideVo
        Me.ItemPic_Antennenstatus_Absteckung = New ItemPicture_MideVo
        Me.ItemPic_Datenstatus_Absteckung = New ItemPicture_MideVo
        Me.ItemPageBreak_MideVo1 = New ItemPageBreak_MideVo
        Me.HeaderVerbindung = New Resco.Controls.DetailView.Item
        Me.cmdTransformationssatz_Info = New ItemLink_MideVo
        Me.ImageList_FixStatus64 = New System.Windows.Forms.ImageList
        Me.ImageList_Verbindung32 = New System.Windows.Forms.ImageList
        Me.ImageList_Sat_S64 = New System.Windows.Forms.ImageList
        Me.ItemAbsteckung_Ergebnis_dS = New Resco.Controls.DetailView.Item
        Me.ItemAbsteckung_Ergebnis_dZ = New Resco.Controls.DetailView.Item
        Me.ItemAbsteckung_Ergebnis_dS_Hochformat = New Resco.Controls.DetailView.Item
        Me.ItemAbsteckung_Ergebnis_dZ_Hochformat = New Resco.Controls.DetailView.Item
        Me.cmdBogenschnitt = New MideVo_Controls.ImageButton_MideVo
        Me.cmbAchse = New ItemCombobox_MideVo
        Me.Item51 = New Resco.Controls.DetailView.Item
        Me.cmdAchse_Maße = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAchse_Löschen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAchse_Hinzu = New MideVo_Controls.ImageButton_MideVo
        Me.ItemPageBreak_Antennentest = New ItemPageBreak_MideVo
        Me.HeaderAntennentest = New Resco.Controls.DetailView.Item
        Me.HeaderAntennentest2 = New Resco.Controls.DetailView.Item
        Me.ItemPic_Satelliten_Summe_Antennentest = New ItemPicture_MideVo
        Me.ItemPic_Antennenstatus_Antennentest = New ItemPicture_MideVo
        Me.ItemPic_Datenstatus_Antennentest = New ItemPicture_MideVo
        Me.ItemPic_Fix_Antennentest = New ItemPicture_MideVo
        Me.txtKQ_2D_3D_Antennentest = New Resco.Controls.DetailView.Item
        Me.txtDOP_Antennentest = New Resco.Controls.DetailView.Item
        Me.Item52 = New Resco.Controls.DetailView.Item
        Me.Item53 = New Resco.Controls.DetailView.Item
        Me.cmdAntennentest = New ItemLink_MideVo
        Me.itmEpochen_Antennentest = New Resco.Controls.DetailView.Item
        Me.txtEpochen_Antennentest = New ItemNumeric_MideVo
        Me.itmDurchläufe_Antennentest = New Resco.Controls.DetailView.Item
        Me.ListBox_Antennentest = New System.Windows.Forms.ListBox
        Me.cmdPunktverschub = New MideVo_Controls.ImageButton_MideVo
        Me.ImageList_Punktverschub = New System.Windows.Forms.ImageList
        Me.Item54 = New Resco.Controls.DetailView.Item
        Me.ItemAGLinienartOben = New Resco.Controls.DetailView.Item
        Me.ItemAGLinienartUnten = New Resco.Controls.DetailView.Item
        Me.cmdAGDialog = New MideVo_Controls.ImageButton_MideVo
        Me.itmAGLinienart = New ItemTextBox_MideVo
        Me.cmdAGLinienarten = New frmGPS_Messung.AGLinienartenButton
        Me.cmdAGLinienfunktion = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAGBogenfunktion = New MideVo_Controls.ImageButton_MideVo
        Me.cmbTopografieModus = New ItemCombobox_MideVo
        Me.itmAntennentyp = New Resco.Controls.DetailView.Item
        Me.cmdFoto = New MideVo_Controls.ImageButton_MideVo
        ' The code draws the title-line status pictures (satellite count, antenna link, correction link) into lists of
        ' 32x16 and 16x16, or 64x32 and 32x32 on a larger screen (frmGPS_Messung.18.vb).
        Me.ImageList_Sat_S.ImageSize = New System.Drawing.Size(32, 16) : Me.ImageList_Sat_S64.ImageSize = New System.Drawing.Size(64, 32) : Me.ImageList_Verbindung32.ImageSize = New System.Drawing.Size(32, 32)
        ' The images of the lists are not in the sources: blank placeholders, as many as the code
        ' indexes (fix states, link states, arrows, stakeout modes, north arrow steps, 0 to 32 satellites).
        For Each Liste As KeyValuePair(Of System.Windows.Forms.ImageList, Integer) In New Dictionary(Of System.Windows.Forms.ImageList, Integer) From {
                {Me.ImageList_FixStatus, 4}, {Me.ImageList_FixStatus64, 4}, {Me.ImageList_Verbindung, 4}, {Me.ImageList_Verbindung32, 4},
                {Me.ImageList_Pfeile, 4}, {Me.ImageList_Absteckmodi, 5}, {Me.ImageList_Pfeil_Nord, 25}, {Me.ImageList_Sat_S, 33}, {Me.ImageList_Sat_S64, 33}, {Me.ImageList_Punktverschub, 8}}
            For i As Integer = 1 To Liste.Value
                Liste.Key.Images.Add(New Bitmap(16, 16))
            Next
        Next
        ' The items a job uses, page by page in the order the code numbers the pages (0 connection,
        ' 1 new points, 2 stakeout, 3 axis stakeout, 4 sky plot, 5 antenna test), with their captions
        ' (what the code sets at run time is left out); the portrait fields stay hidden in landscape.
        Me.ItemPageBreak_MideVo1.Text = "Verbind."
        Me.ItemPageBreak2.Text = "Neupunkte"
        Me.ItemPageBreak4.Text = "Absteck."
        Me.ItemPageBreak_Achsabsteckung.Text = "Achsabst."
        Me.ItemPageBreak_MideVo2.Text = "SkyPlot"
        Me.ItemPageBreak_Antennentest.Text = "Ant.-Test"
        Me.HeaderVerbindung2.Label = "Verbindungstest"
        Me.cmdGPS_Antenne_verbinden.Text = "Antenne verbinden"
        Me.HeaderGPS_Antenne_Status.Label = "Antenne:"
        Me.cmdGPS_Korrekturdaten_verbinden.Text = "Korrekturdaten verbinden"
        Me.HeaderGPS_Korrekturdaten_Status.Label = "Korrekturdaten:"
        Me.HeaderVerbindung2.Style = Resco.Controls.DetailView.RescoItemStyle.Header
        Me.HeaderGPS_Antenne_Status.LabelWidth = 100 : Me.HeaderGPS_Korrekturdaten_Status.LabelWidth = 100
        Me.cmbTransformationssatz.Label = "Transf.-Satz:"
        Me.cmdTransformationssatz_Info.Text = "Info"
        Me.cmdSeiteWechseln.Text = "Neupunkte"
        Me.txtKQ_2D_3D_Hochformat.Visible = False
        Me.txtDOP_Hochformat.Visible = False
        Me.cmbPunktcode.Label = "Punktcode:"
        ' The choices: point codes as Punktcode_in_Combobox maps them without the optional ones (Load adds
        ' those), the others as in the polar screen.
        Me.cmbPunktcode.StringData = New String() {"Neubestimmung", "Ignorieren"}
        Me.cmbOA.StringData = New String() {"", "LageFP", "GrenzPkt", "SicherPkt", "SonstVP", "BesGebP", "BesBWP", "BesTopP"}
        Me.cmbTopografieModus.StringData = New String() {"Einzelpunkte", "Topografie"}
        Me.cmbPunktcode_Dummy.Label = "Punktcode:"
        Me.cmdPNR_N.Text = "N.Pkt"
        Me.txtPNR_N.Label = "N.Pkt:"
        Me.txtAntennenhöhe.Label = "Ant.-Höhe:"
        Me.txtSH.Label = "Sollhöhe:"
        Me.txtBemerkungZielpunkt.Label = "Bemerkung:"
        Me.txtKST.Label = "KST:"
        Me.cmbOA.Label = "OA:"
        Me.cmbTopografieModus.Label = "Modus:"
        Me.itmAGLinienart.Label = "Linienart:"
        Me.cmdPNR_Absteckung.Text = "Abst.Pkt"
        Me.txtPNR_Absteckung.Label = "Abst.Pkt:"
        Me.txtKQ_2D_3D_Absteckung_Hochformat.Visible = False
        Me.txtDOP_Absteckung_Hochformat.Visible = False
        Me.HeaderAbsteckungDQ.Label = "ΔQ:"
        Me.HeaderAbsteckungDL.Label = "ΔL:"
        Me.HeaderAbsteckungDZ.Label = "ΔZ"
        Me.ItemAbsteckung_Ergebnis_dS.Label = "ΔS:"
        Me.ItemAbsteckung_Ergebnis_dZ.Label = "ΔZ:"
        Me.ItemAbsteckung_Ergebnis_dS_Hochformat.Visible = False
        Me.ItemAbsteckung_Ergebnis_dZ_Hochformat.Visible = False
        Me.txtAbsteckung_Antennenhöhe.Label = "Ant.-Höhe:"
        Me.txtAbsteckung_RH.Label = "RH:"
        Me.txtAbsteckung_Bemerkung.Label = "Bemerkung:"
        Me.cmbAchse.Label = "Achse:"
        Me.cmdSG_Punkt_A.Text = "A.Pkt"
        Me.txtSG_Punkt_A.Label = "A.Pkt:"
        Me.cmdSG_Punkt_E.Text = "E.Pkt"
        Me.txtSG_Punkt_E.Label = "E.Pkt:"
        Me.HeaderSG_Länge1.Label = "Länge:"
        Me.HeaderSG_Länge_Hochformat.Visible = False
        Me.cmdSG_Punkt_N.Text = "N.Pkt"
        Me.txtSG_Punkt_N.Label = "N.Pkt:"
        Me.txtKQ_2D_3D_Achsabsteckung_Hochformat.Visible = False
        Me.txtDOP_Achsabsteckung_Hochformat.Visible = False
        Me.HeaderAchsabsteckungDQ.Label = "ΔQ:"
        Me.HeaderAchsabsteckungDL.Label = "ΔL:"
        Me.HeaderAchsabsteckungDZ.Label = "ΔZA"
        Me.txtAchsabsteckung_Antennenhöhe.Label = "Ant.-Höhe:"
        Me.txtAchsabsteckung_Bemerkung.Label = "Bemerkung:"
        Me.HeaderSkyPlot.Label = "Satelliten"
        Me.txtKQ_2D_3D_Antennentest.Label = "KQ:"
        Me.txtDOP_Antennentest.Label = "DOP:"
        Me.cmdAntennentest.Text = "Antennentest starten"
        Me.txtEpochen_Antennentest.Label = "Epochen:"
        Me.itmDurchläufe_Antennentest.Label = "Durchläufe:"
        ' The heights show their places as the sibling calculation forms do, to the millimetre (ABM,
        ' GST, DES, KST are codes, the epochs a count: they stay whole).
        For Each Zahl As ItemNumeric_MideVo In New ItemNumeric_MideVo() {Me.txtAntennenhöhe, Me.txtSH, Me.txtAbsteckung_Antennenhöhe, Me.txtAbsteckung_RH, Me.txtAchsabsteckung_Antennenhöhe}
            Zahl.DecimalPlaces = 3 : Zahl.DisplayFormat = "{0:0.###}"
        Next
        ' The correction status takes two lines (state or network, then signal); the stake-out point's Y and
        ' X lie side by side (as the code sets X beside Y), its point count gets room for its text.
        Me.HeaderGPS_Korrekturdaten_Status.Height = 32
        Me.HeaderAbstPkt_Y.ItemWidth = 150 : Me.HeaderAbstPkt_X.NewLine = False
        Me.HeaderAbsteckungPosition.LabelWidth = 120
        ' Each page of the view ends in a blank row as high as the button rows, so its last field scrolls clear of them.
        Me.Item8.Height = 64 : Me.Item50.Height = 64 : Me.Item19.Height = 64 : Me.Item40.Height = 64
        ' Those pictures lie free in each page's first line, side by side as the portrait layout places them (.17.vb), here left in the label column.
        For Each Seite As ItemPicture_MideVo() In New ItemPicture_MideVo()() {
                New ItemPicture_MideVo() {Me.ItemPic_Satelliten_Summe_Verbindung, Me.ItemPic_Antennenstatus_Verbindung, Me.ItemPic_Datenstatus_Verbindung},
                New ItemPicture_MideVo() {Me.ItemPic_Satelliten_Summe, Me.ItemPic_Antennenstatus, Me.ItemPic_Datenstatus},
                New ItemPicture_MideVo() {Me.ItemPic_Satelliten_Summe_Absteckung, Me.ItemPic_Antennenstatus_Absteckung, Me.ItemPic_Datenstatus_Absteckung},
                New ItemPicture_MideVo() {Me.ItemPic_Satelliten_Summe_Achsabsteckung, Me.ItemPic_Antennenstatus_Achsabsteckung, Me.ItemPic_Datenstatus_Achsabsteckung},
                New ItemPicture_MideVo() {Me.ItemPic_Satelliten_Summe_SkyPlot, Me.ItemPic_Antennenstatus_SkyPlot, Me.ItemPic_Datenstatus_SkyPlot},
                New ItemPicture_MideVo() {Me.ItemPic_Satelliten_Summe_Antennentest, Me.ItemPic_Antennenstatus_Antennentest, Me.ItemPic_Datenstatus_Antennentest}}
            Seite(0).XY_Position_auf_Detailview = New System.Drawing.Rectangle(2, 0, 32, 16)
            Seite(1).XY_Position_auf_Detailview = New System.Drawing.Rectangle(37, 0, 16, 16)
            Seite(2).XY_Position_auf_Detailview = New System.Drawing.Rectangle(56, 0, 16, 16)
            For Each Bild As ItemPicture_MideVo In Seite : Bild.freie_Positionierung = True : Bild.Height = 0 : Next
        Next
        Me.DetailView1.Items.Add(Me.HeaderVerbindung)
        Me.DetailView1.Items.Add(Me.HeaderVerbindung2)
        Me.DetailView1.Items.Add(Me.ItemPic_Satelliten_Summe_Verbindung)
        Me.DetailView1.Items.Add(Me.ItemPic_Antennenstatus_Verbindung)
        Me.DetailView1.Items.Add(Me.ItemPic_Datenstatus_Verbindung)
        Me.DetailView1.Items.Add(Me.itmAntennenverbindung)
        Me.DetailView1.Items.Add(Me.Item4)
        Me.DetailView1.Items.Add(Me.cmdGPS_Antenne_verbinden)
        Me.DetailView1.Items.Add(Me.HeaderGPS_Antenne_Status)
        Me.DetailView1.Items.Add(Me.Item13)
        Me.DetailView1.Items.Add(Me.cmdGPS_Korrekturdaten_verbinden)
        Me.DetailView1.Items.Add(Me.HeaderGPS_Korrekturdaten_Status)
        Me.DetailView1.Items.Add(Me.itmUndulationstabelle)
        Me.DetailView1.Items.Add(Me.Item10)
        Me.DetailView1.Items.Add(Me.cmbTransformationssatz)
        Me.DetailView1.Items.Add(Me.cmdTransformationssatz_Info)
        Me.DetailView1.Items.Add(Me.Item49)
        Me.DetailView1.Items.Add(Me.cmdSeiteWechseln)
        Me.DetailView1.Items.Add(Me.Item8)
        Me.DetailView1.Items.Add(Me.ItemPageBreak_MideVo1)
        Me.DetailView1.Items.Add(Me.ItemPic_Fix)
        Me.DetailView1.Items.Add(Me.ItemPic_Satelliten_Summe)
        Me.DetailView1.Items.Add(Me.ItemPic_Antennenstatus)
        Me.DetailView1.Items.Add(Me.ItemPic_Datenstatus)
        Me.DetailView1.Items.Add(Me.Item1)
        Me.DetailView1.Items.Add(Me.txtKQ_2D_3D)
        Me.DetailView1.Items.Add(Me.txtDOP)
        Me.DetailView1.Items.Add(Me.txtKQ_2D_3D_Hochformat)
        Me.DetailView1.Items.Add(Me.txtDOP_Hochformat)
        Me.DetailView1.Items.Add(Me.Item11)
        Me.DetailView1.Items.Add(Me.cmbPunktcode)
        Me.DetailView1.Items.Add(Me.cmbPunktcode_Dummy)
        Me.DetailView1.Items.Add(Me.cmdPNR_N)
        Me.DetailView1.Items.Add(Me.txtPNR_N)
        Me.DetailView1.Items.Add(Me.cmdNeupunktposition)
        Me.DetailView1.Items.Add(Me.txtAntennenhöhe)
        Me.DetailView1.Items.Add(Me.txtSH)
        Me.DetailView1.Items.Add(Me.Item43)
        Me.DetailView1.Items.Add(Me.txtBemerkungZielpunkt)
        Me.DetailView1.Items.Add(Me.txtSY)
        Me.DetailView1.Items.Add(Me.txtABM)
        Me.DetailView1.Items.Add(Me.Item46)
        Me.DetailView1.Items.Add(Me.txtGST)
        Me.DetailView1.Items.Add(Me.txtDES)
        Me.DetailView1.Items.Add(Me.Item47)
        Me.DetailView1.Items.Add(Me.txtKST)
        Me.DetailView1.Items.Add(Me.cmbOA)
        Me.DetailView1.Items.Add(Me.cmbTopografieModus)
        Me.DetailView1.Items.Add(Me.ItemAGLinienartOben)
        Me.DetailView1.Items.Add(Me.itmAGLinienart)
        Me.DetailView1.Items.Add(Me.ItemAGLinienartUnten)
        Me.DetailView1.Items.Add(Me.Item50)
        Me.DetailView1.Items.Add(Me.ItemPageBreak2)
        Me.DetailView1.Items.Add(Me.cmdPNR_Absteckung)
        Me.DetailView1.Items.Add(Me.txtPNR_Absteckung)
        Me.DetailView1.Items.Add(Me.HeaderAbstPkt_Y)
        Me.DetailView1.Items.Add(Me.HeaderAbstPkt_X)
        Me.DetailView1.Items.Add(Me.ItemAbst_XY)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungPosition)
        Me.DetailView1.Items.Add(Me.ItemPic_Fix_Absteckung)
        Me.DetailView1.Items.Add(Me.ItemPic_Satelliten_Summe_Absteckung)
        Me.DetailView1.Items.Add(Me.ItemPic_Antennenstatus_Absteckung)
        Me.DetailView1.Items.Add(Me.ItemPic_Datenstatus_Absteckung)
        Me.DetailView1.Items.Add(Me.txtKQ_2D_3D_Absteckung)
        Me.DetailView1.Items.Add(Me.txtDOP_Absteckung)
        Me.DetailView1.Items.Add(Me.txtKQ_2D_3D_Absteckung_Hochformat)
        Me.DetailView1.Items.Add(Me.txtDOP_Absteckung_Hochformat)
        Me.DetailView1.Items.Add(Me.Item14)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungDQPic)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungDQ)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungDLPic)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungDL)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungDZPic)
        Me.DetailView1.Items.Add(Me.HeaderAbsteckungDZ)
        Me.DetailView1.Items.Add(Me.Item18)
        Me.DetailView1.Items.Add(Me.ItemAbsteckung_Ergebnis_dS)
        Me.DetailView1.Items.Add(Me.ItemAbsteckung_Ergebnis_dZ)
        Me.DetailView1.Items.Add(Me.ItemAbsteckung_Ergebnis_dS_Hochformat)
        Me.DetailView1.Items.Add(Me.ItemAbsteckung_Ergebnis_dZ_Hochformat)
        Me.DetailView1.Items.Add(Me.Item42)
        Me.DetailView1.Items.Add(Me.txtAbsteckung_Antennenhöhe)
        Me.DetailView1.Items.Add(Me.txtAbsteckung_RH)
        Me.DetailView1.Items.Add(Me.txtAbsteckung_SY)
        Me.DetailView1.Items.Add(Me.txtAbsteckung_Bemerkung)
        Me.DetailView1.Items.Add(Me.Item19)
        Me.DetailView1.Items.Add(Me.ItemPageBreak4)
        Me.DetailView1.Items.Add(Me.cmbAchse)
        Me.DetailView1.Items.Add(Me.Item51)
        Me.DetailView1.Items.Add(Me.HeaderAchsabsteckungPosition)
        Me.DetailView1.Items.Add(Me.cmdSG_Punkt_A)
        Me.DetailView1.Items.Add(Me.txtSG_Punkt_A)
        Me.DetailView1.Items.Add(Me.Item5)
        Me.DetailView1.Items.Add(Me.cmdSG_Punkt_E)
        Me.DetailView1.Items.Add(Me.txtSG_Punkt_E)
        Me.DetailView1.Items.Add(Me.Item21)
        Me.DetailView1.Items.Add(Me.HeaderSG_Länge1)
        Me.DetailView1.Items.Add(Me.HeaderSG_Länge2)
        Me.DetailView1.Items.Add(Me.HeaderSG_Länge_Hochformat)
        Me.DetailView1.Items.Add(Me.Item25)
        Me.DetailView1.Items.Add(Me.cmdSG_Punkt_N)
        Me.DetailView1.Items.Add(Me.txtSG_Punkt_N)
        Me.DetailView1.Items.Add(Me.ItemPic_Fix_Achsabsteckung)
        Me.DetailView1.Items.Add(Me.ItemPic_Satelliten_Summe_Achsabsteckung)
        Me.DetailView1.Items.Add(Me.ItemPic_Antennenstatus_Achsabsteckung)
        Me.DetailView1.Items.Add(Me.ItemPic_Datenstatus_Achsabsteckung)
        Me.DetailView1.Items.Add(Me.txtKQ_2D_3D_Achsabsteckung)
        Me.DetailView1.Items.Add(Me.txtDOP_Achsabsteckung)
        Me.DetailView1.Items.Add(Me.txtKQ_2D_3D_Achsabsteckung_Hochformat)
        Me.DetailView1.Items.Add(Me.txtDOP_Achsabsteckung_Hochformat)
        Me.DetailView1.Items.Add(Me.Item33)
        Me.DetailView1.Items.Add(Me.HeaderAchsabsteckungDQPic)
        Me.DetailView1.Items.Add(Me.HeaderAchsabsteckungDQ)
        Me.DetailView1.Items.Add(Me.HeaderAchsabsteckungDLPic)
        Me.DetailView1.Items.Add(Me.HeaderAchsabsteckungDL)
        Me.DetailView1.Items.Add(Me.HeaderAchsabsteckungDZPic)
        Me.DetailView1.Items.Add(Me.HeaderAchsabsteckungDZ)
        Me.DetailView1.Items.Add(Me.Item38)
        Me.DetailView1.Items.Add(Me.Item39)
        Me.DetailView1.Items.Add(Me.txtAchsabsteckung_Antennenhöhe)
        Me.DetailView1.Items.Add(Me.txtAchsabsteckung_SY)
        Me.DetailView1.Items.Add(Me.txtAchsabsteckung_Bemerkung)
        Me.DetailView1.Items.Add(Me.Item30)
        Me.DetailView1.Items.Add(Me.Item40)
        Me.DetailView1.Items.Add(Me.ItemPageBreak_Achsabsteckung)
        Me.DetailView1.Items.Add(Me.HeaderSkyPlot)
        Me.DetailView1.Items.Add(Me.HeaderSkyPlot2)
        Me.DetailView1.Items.Add(Me.ItemPic_Satelliten_Summe_SkyPlot)
        Me.DetailView1.Items.Add(Me.ItemPic_Antennenstatus_SkyPlot)
        Me.DetailView1.Items.Add(Me.ItemPic_Datenstatus_SkyPlot)
        Me.DetailView1.Items.Add(Me.ItemPageBreak_MideVo2)
        Me.DetailView1.Items.Add(Me.cmdAntennentest)
        Me.DetailView1.Items.Add(Me.txtEpochen_Antennentest)
        Me.DetailView1.Items.Add(Me.itmDurchläufe_Antennentest)
        Me.DetailView1.Items.Add(Me.txtKQ_2D_3D_Antennentest)
        Me.DetailView1.Items.Add(Me.txtDOP_Antennentest)
        Me.DetailView1.Items.Add(Me.HeaderAntennentest2)
        Me.DetailView1.Items.Add(Me.ItemPic_Satelliten_Summe_Antennentest)
        Me.DetailView1.Items.Add(Me.ItemPic_Antennenstatus_Antennentest)
        Me.DetailView1.Items.Add(Me.ItemPic_Datenstatus_Antennentest)
        Me.DetailView1.Items.Add(Me.ItemPic_Fix_Antennentest)
        Me.DetailView1.Items.Add(Me.Item53)
        Me.DetailView1.Items.Add(Me.ItemPageBreak_Antennentest)
        ' Layout on the 320x240 landscape design that Skalieren scales to the screen: the detail view
        ' fills the form with its pages at the bottom (the sky plot ends above them), each page's
        ' buttons lie in a row above the pages (x 2 + 32 a place), the line-capture buttons above them.
        Me.DetailView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailView1.Bounds = New System.Drawing.Rectangle(0, 0, 320, 240)
        Me.DetailView1.PagesLocation = Resco.Controls.DetailView.RescoPagesLocation.Bottom
        Me.cmdLinksNeu.Bounds = New System.Drawing.Rectangle(2, 188, 29, 29) : Me.cmdLinksNeu.Text = "<"
        Me.cmdRechtsNeu.Bounds = New System.Drawing.Rectangle(34, 188, 29, 29) : Me.cmdRechtsNeu.Text = ">"
        Me.cmdLöschen.Bounds = New System.Drawing.Rectangle(66, 188, 29, 29) : Me.cmdLöschen.Text = "Lösch."
        Me.cmdHinzu.Bounds = New System.Drawing.Rectangle(98, 188, 29, 29) : Me.cmdHinzu.Text = "Hinzu"
        Me.lbTrenner1.Bounds = New System.Drawing.Rectangle(128, 188, 1, 29) : Me.lbTrenner1.BackColor = System.Drawing.Color.Black
        Me.cmdMessung_StartStop.Bounds = New System.Drawing.Rectangle(130, 188, 61, 29)
        Me.lbTrenner2.Bounds = New System.Drawing.Rectangle(192, 188, 1, 29) : Me.lbTrenner2.BackColor = System.Drawing.Color.Black
        Me.cmdBogenschnitt.Bounds = New System.Drawing.Rectangle(194, 188, 29, 29) : Me.cmdBogenschnitt.Text = "Bogen"
        Me.cmdXYZ.Bounds = New System.Drawing.Rectangle(226, 188, 29, 29) : Me.cmdXYZ.Text = "XYZ"
        Me.cmdFoto.Bounds = New System.Drawing.Rectangle(277, 154, 29, 29) : Me.cmdFoto.Text = "Foto" ' above the row, beside the scroll bar
        Me.cmdAGLinienarten.Bounds = New System.Drawing.Rectangle(2, 156, 93, 29)
        Me.cmdAGLinienfunktion.Bounds = New System.Drawing.Rectangle(98, 156, 61, 29)
        Me.cmdAGBogenfunktion.Bounds = New System.Drawing.Rectangle(162, 156, 61, 29)
        Me.cmdAGDialog.Bounds = New System.Drawing.Rectangle(226, 156, 29, 29) : Me.cmdAGDialog.Text = "AG"
        Me.cmdAbsteckung_Übernehmen.Bounds = New System.Drawing.Rectangle(2, 188, 61, 29) : Me.cmdAbsteckung_Übernehmen.Text = "Übernehmen"
        Me.cmdAbsteckung_Abbrechen.Bounds = New System.Drawing.Rectangle(66, 188, 61, 29) : Me.cmdAbsteckung_Abbrechen.Text = "Abbrechen"
        Me.cmdMessung_StartStop_Absteckung.Bounds = New System.Drawing.Rectangle(130, 188, 61, 29)
        Me.cmdAbsteckmodus.Bounds = New System.Drawing.Rectangle(194, 188, 29, 29) : Me.cmdAbsteckmodus.Text = "Modus"
        Me.cmdPunktverschub.Bounds = New System.Drawing.Rectangle(226, 188, 61, 29)
        Me.cmdSG_Übernehmen.Bounds = New System.Drawing.Rectangle(2, 188, 61, 29) : Me.cmdSG_Übernehmen.Text = "Übernehmen"
        Me.cmdSG_Abbrechen.Bounds = New System.Drawing.Rectangle(66, 188, 61, 29) : Me.cmdSG_Abbrechen.Text = "Abbrechen"
        Me.cmdMessung_StartStop_SG.Bounds = New System.Drawing.Rectangle(130, 188, 61, 29) : Me.cmdMessung_StartStop_SG.Text = "Messung starten"
        Me.cmdAchse_Hinzu.Bounds = New System.Drawing.Rectangle(194, 188, 29, 29) : Me.cmdAchse_Hinzu.Text = "Hinzu"
        Me.cmdAchse_Löschen.Bounds = New System.Drawing.Rectangle(226, 188, 29, 29) : Me.cmdAchse_Löschen.Text = "Lösch."
        Me.cmdAchse_Maße.Bounds = New System.Drawing.Rectangle(258, 188, 29, 29) : Me.cmdAchse_Maße.Text = "Maße"
        Me.Antenne_Batteriestatus.Bounds = New System.Drawing.Rectangle(186, 184, 100, 34)
        Me.ListBox_Antennentest.Bounds = New System.Drawing.Rectangle(0, 82, 320, 136)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(320, 240)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.ControlBox = False
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Controls.Add(Me.cmdXYZ)
        Me.Controls.Add(Me.lbTrenner1)
        Me.Controls.Add(Me.lbTrenner2)
        Me.Controls.Add(Me.CtrlGpsSkyPlot1)
        Me.Controls.Add(Me.Antenne_Batteriestatus)
        Me.Controls.Add(Me.cmdSG_Abbrechen)
        Me.Controls.Add(Me.cmdSG_Übernehmen)
        Me.Controls.Add(Me.cmdMessung_StartStop_SG)
        Me.Controls.Add(Me.cmdAbsteckmodus)
        Me.Controls.Add(Me.cmdLöschen)
        Me.Controls.Add(Me.cmdHinzu)
        Me.Controls.Add(Me.cmdRechtsNeu)
        Me.Controls.Add(Me.cmdLinksNeu)
        Me.Controls.Add(Me.cmdMessung_StartStop)
        Me.Controls.Add(Me.cmdMessung_StartStop_Absteckung)
        Me.Controls.Add(Me.cmdAbsteckung_Übernehmen)
        Me.Controls.Add(Me.cmdAbsteckung_Abbrechen)
        Me.Controls.Add(Me.cmdBogenschnitt)
        Me.Controls.Add(Me.cmdAchse_Maße)
        Me.Controls.Add(Me.cmdAchse_Löschen)
        Me.Controls.Add(Me.cmdAchse_Hinzu)
        Me.Controls.Add(Me.ListBox_Antennentest)
        Me.Controls.Add(Me.cmdPunktverschub)
        Me.Controls.Add(Me.cmdAGDialog)
        Me.Controls.Add(Me.cmdAGLinienarten)
        Me.Controls.Add(Me.cmdAGLinienfunktion)
        Me.Controls.Add(Me.cmdAGBogenfunktion)
        Me.Controls.Add(Me.cmdFoto)
        Me.Controls.Add(Me.DetailView1)
        ' Fonts as the sibling screens give them (Skalieren scales them); a page's buttons, separators,
        ' sky plot and test list show with their page (PageChanged), so the form opens on page 0 without them.
        For Each Item As Resco.Controls.DetailView.Item In Me.DetailView1.Items
            Item.LabelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
            Item.TextFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
            If Item.GetType() Is GetType(Resco.Controls.DetailView.Item) Then Item.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
            If TypeOf Item Is ItemPicture_MideVo Then DirectCast(Item, ItemPicture_MideVo).Stretch_Image = False
        Next
        For Each Knopf As Control In Me.Controls
            If TypeOf Knopf Is MideVo_Controls.ImageButton_MideVo Then
                Knopf.Font = New System.Drawing.Font("Tahoma", 6.0!, System.Drawing.FontStyle.Regular)
                DirectCast(Knopf, MideVo_Controls.ImageButton_MideVo).WordWrap = True
            End If
            If Knopf IsNot Me.DetailView1 AndAlso Knopf IsNot Me.Antenne_Batteriestatus Then Knopf.Visible = Knopf Is Me.cmdFoto
        Next
    End Sub
End Class
