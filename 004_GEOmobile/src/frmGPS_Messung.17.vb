' Holds the state of the GPS measurement form and builds its controls. The fields keep per-page
' data for new-point survey, stake-out and axis stake-out: point lists, photo file names, per-mode
' flags and last-seen values. The constructor first creates the designer controls. Then, only on a
' portrait screen, it re-lays out every page by shrinking fonts, resizing and moving items, and
' swapping landscape-only fields for their portrait copies. Afterwards, in both orientations, it
' fills the OA list, takes field labels from the INI settings, draws the title bar images and
' shows the antenna test page only when the INI flag asks for it.
Imports NorbeTia.Formeln
Imports Nini.Ini
Imports NorbeTia.GPS
Imports NorbeTia.Basis
Imports NorbeTia.Tachymeter

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

    '###############
    'GPS-Messung 
    '###############

    Private _GPS_Punkte As New Generic.List(Of GPS_Punkt) 'In dieser Datenstruktur sind die Punkte der aktuellen Punktwolke hinterlegt.

    ''' <summary>
    ''' Each of these arrays is declared with upper bound 2, so each holds three elements at indices
    ''' 0 to 2; all three share the same bounds, so an index valid in one is valid in the others.
    ''' </summary>
    Private _Achsabsteckung_Punkt(2) As Punkt
    Private _Achsabsteckung_Punkt_Lagen(2) As Lage
    Private _Achsabsteckung_Punkt_Höhen(2) As Höhe

    Private _Neuauswertung_wurde_abgebrochen As Boolean = False    'Schlüsselvariable dient zur Unterscheidung, ob eine Neuauswertung abgebrochen wurde

    Public _Messung_läuft As Boolean = False             'Ist auf TRUE, wenn aktuell mit dem GPS gemessen wird

    Public _Foto_Dateinamen As New Generic.List(Of String) 'Liste mit den Fotodateinamen der Vermessung
    Public _Foto_Dateinamen_Absteckung As New Generic.List(Of String) 'Liste mit den Fotodateinamen der Absteckung
    Private _Foto_Dateinamen_Achsabsteckung As New Generic.List(Of String) 'Liste mit den Fotodateinamen der Achsabsteckung

    ''' <summary>
    ''' Three separate flags, one per page, so setting the slant measurement state on one page
    ''' leaves the other two unchanged.
    ''' </summary>
    Private _Schrägmessung_durchgeführt As Boolean = False 'zeigt an, daß eine Höhe über Antennenhöhe/Schrägmessung erhoben werden kann
    Private _Schrägmessung_Absteckung_durchgeführt As Boolean = False 'zeigt an, daß eine Höhe über Antennenhöhe/Schrägmessung erhoben werden kann
    Private _Schrägmessung_Achsabsteckung_durchgeführt As Boolean = False 'zeigt an, daß eine Höhe über Antennenhöhe/Schrägmessung erhoben werden kann

    Private _Auswahlhilfe_angezeigt As Boolean = False
    Private _Auswahlhilfe_Item As Resco.Controls.DetailView.Item = Nothing
    Private _PNR_N_zuletzt_in_Vervollständigung As String = ""
    Private _PNR_wird_vervollständigt As Boolean = False
    Private _PNR_Suchmessung_durchgeführt As Boolean = False
    Private _Nicht_Speichern As Boolean = False
    Public Anzahl_Punkte_berechnet As Integer = 0
    ''' <summary>
    ''' Starts at 7 and is raised to 12 by the constructor on a portrait screen, so the limit
    ''' depends on the orientation at the time the form is built.
    ''' </summary>
    Private _XY_Maximale_Anzahl_Zeichen As Integer = 7

    Private _Absteckwerte_Bestimmungsart As Absteckwerte_mögliche_Bestimmungsarten = Absteckwerte_mögliche_Bestimmungsarten.Nord

    ''' <summary>
    ''' Received records are kept in one list per record type (GGQ, LLQ, GGA, GSA and GST) rather
    ''' than in one mixed list.
    ''' </summary>
    Private _Messung_GGQ As New Generic.List(Of GPS_Datensatz)
    Private _Messung_LLQ As New Generic.List(Of GPS_Datensatz)
    Private _Messung_GGA As New Generic.List(Of GPS_Datensatz)
    Private _Messung_GSA As New Generic.List(Of GPS_Datensatz)
    Private _Messung_GST As New Generic.List(Of GPS_Datensatz)
    Private _Messung_letzte_BasisStation As String = ""

    ''' <summary>
    ''' A new Stopwatch is not running and reads zero until Start is called.
    ''' </summary>
    Private _Speicher_aufräumen As New System.Diagnostics.Stopwatch

    'Hinterlegt, ob VRS für Prüfzwecke eingesetzt wird. 
    Public _VRS_für_Prüfung As Integer = 0

    Public _Messung_im_Absteckungmodus As Boolean = False 'Schlüsselvariable um zu erkennen, ob als nächstes der Punkt zur 
    ' Liste hinzugefügt, oder zum Absteckungs-MessPunkt gemacht wird

    Public _Messung_im_Achsabsteckungmodus As Boolean = False 'Schlüsselvariable um zu erkennen, ob als nächstes der Punkt zur 
    ' Liste hinzugefügt, oder zum Achsabsteckungs-MessPunkt gemacht wird

    Public _GPS_Daten_Übertragung_aktiv As Boolean = False
    Private _GPS_Daten As New Generic.List(Of GPS_Datensatz) 'Hier werden die (letzten) Messwerte aller benötigten Instrumente erfasst.
    Private _zuletzt_gemessene_PNR As String = ""

    Private _Nachmessung_läuft As Boolean = False 'Schlüsselvariable um zu erkennen, ob erste Messung, oder Nachmessung durchgeführt werden soll
    Private _Nachmessung_Buttontext As String = String.Empty 'Wenn eine Nachmessung durchgeführt wird, dann wird der Wert des Öffnungsbutton zwischengespeichert.

    ''' <summary>
    ''' Double.MaxValue is a start value no real angle reaches, so the first real X or Y angle
    ''' always differs from it.
    ''' </summary>
    Private _letzter_LibellenWinkel_X As Double = Double.MaxValue
    Private _letzter_LibellenWinkel_Y As Double = Double.MaxValue

    ''' <summary>
    ''' -1 lies below any possible satellite count, so the first reported count always differs from
    ''' it; the fix status starts at the same -1.
    ''' </summary>
    Private _letzte_Anzahl_Satelliten_Gesamt As Integer = -1
    Private _letzter_Fix_Status As Integer = -1

    Private _zuletzt_gemessene_PNR_Absteckung As String = ""
    Private _letzte_Höhendifferenz As Double = 0

    ''' <summary>
    ''' Keyed by point number string with the default comparer, so keys are case-sensitive; Add with
    ''' a point number that is already present throws ArgumentException, while the indexer replaces
    ''' the entry.
    ''' </summary>
    Private _PNR_gemittelte_Koordinaten As New Dictionary(Of String, PNR_gemittelte_Koordinaten)

    Private _zuletzt_gemessene_PNR_Achsabsteckung As String = ""

    Private _cmdMessung_StartStop_KlickDauer As New System.Diagnostics.Stopwatch 'Zählt die Zeit des Klicks auf Messung_StartStop

    Private _Achsabsteckung_Achse_wird_gewechselt As Boolean = False
    Private _Achsabsteckung_Achse_Maß_A As Double = 0
    Private _Achsabsteckung_Achse_Maß_E As Double = 0

    Private _Antennentest_abbrechen As Boolean = False

    Private _Punktverschub_dX As Double = 0
    Private _Punktverschub_dY As Double = 0
    Private _Punktverschub_Strecke As Double = 0
    Private _Punktverschub_Richtung As Double = 0

    Private _Linienerfassungen As New List(Of Linienerfassung)

    ''' <summary>
    ''' Both Z display modes start as DeltaZ.
    ''' </summary>
    Public AbsteckungZModus As eAbsteckungZ = eAbsteckungZ.DeltaZ
    Public AchsabsteckungZModus As eAchsabsteckungZ = eAchsabsteckungZ.DeltaZ

    ''' <summary>
    ''' InitializeComponent must run first: every statement after it reads or changes
    ''' designer-created controls, which are Nothing before that call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' All layout changes in this block apply only to portrait screens; in landscape the
        ' designer layout stays as it is. Many changes are relative (+=, -=), so they shift items
        ' from their designer positions and depend on them.
        If Funktionen.ist_Hochformat_Bildschirm() = True Then

            _XY_Maximale_Anzahl_Zeichen = 12

            'Seitenbeschriftungen kleiner darstellen
            For intSeite = 0 To DetailView1.Pages.Count - 1
                ' Trims the tab title of every page, pages 0 to Count - 1, and sets it to 7 point
                ' Tahoma.
                CType(DetailView1.Pages(intSeite).PagingItem, Resco.Controls.DetailView.Item).Text = CType(DetailView1.Pages(intSeite).PagingItem, Resco.Controls.DetailView.Item).Text.Trim
                CType(DetailView1.Pages(intSeite).PagingItem, Resco.Controls.DetailView.Item).TextFont = New Font("Tahoma", 7, FontStyle.Regular)
            Next

            'Seitenüberschriften kürzen
            CType(DetailView1.Pages(0).PagingItem, Resco.Controls.DetailView.Item).Text = "&Verbind."
            ' The page indices are fixed: only pages 0 and 2 get short titles and the rest keep
            ' their trimmed designer text, so reordering pages in the designer would rename the
            ' wrong tabs.
            CType(DetailView1.Pages(2).PagingItem, Resco.Controls.DetailView.Item).Text = "&Absteck."

            'Verbindungs-Seite
            HeaderVerbindung2.NewLine = True
            HeaderVerbindung2.LabelAlignment = HorizontalAlignment.Center
            HeaderVerbindung2.ItemWidth = -1

            HeaderVerbindung.ItemWidth = -1 'Kein Platz mehr.
            ' The battery status gets a fixed 100 x 34 size at x 138, while its Top moves 35
            ' pixels down from its designer value.
            Antenne_Batteriestatus.Size = New Size(100, 34)
            Antenne_Batteriestatus.Left = 138
            Antenne_Batteriestatus.Top += 35

            ' These spacer heights grow relative to their designer values, so a designer change to
            ' them also changes the portrait result.
            Item4.Height += 20
            Item13.Height += 16
            Item10.Height += 16

            ' The three status icons sit right to left at x 222 to 238, 203 to 219 and 168 to 200,
            ' leaving 3-pixel gaps; the other pages below repeat these same rectangles, so the
            ' icons keep one place on every page.
            ItemPic_Datenstatus_Verbindung.XY_Position_auf_Detailview = New Rectangle(222, 0, 16, 16)
            ItemPic_Antennenstatus_Verbindung.XY_Position_auf_Detailview = New Rectangle(203, 0, 16, 16)
            ItemPic_Satelliten_Summe_Verbindung.XY_Position_auf_Detailview = New Rectangle(168, 0, 32, 16)

            cmdGPS_Antenne_verbinden.TextFont = New Font("Tahoma", 7, FontStyle.Regular)
            cmdGPS_Antenne_verbinden.ItemWidth = 127

            cmdGPS_Korrekturdaten_verbinden.TextFont = New Font("Tahoma", 7, FontStyle.Regular)
            cmdGPS_Korrekturdaten_verbinden.ItemWidth = 127

            HeaderGPS_Antenne_Status.LabelFont = New Font("Tahoma", 7, FontStyle.Regular)
            HeaderGPS_Antenne_Status.TextFont = New Font("Tahoma", 7, FontStyle.Regular)
            HeaderGPS_Antenne_Status.LabelWidth = 40

            HeaderGPS_Korrekturdaten_Status.LabelFont = New Font("Tahoma", 7, FontStyle.Regular)
            HeaderGPS_Korrekturdaten_Status.TextFont = New Font("Tahoma", 7, FontStyle.Regular)
            HeaderGPS_Korrekturdaten_Status.LabelWidth = 40

            'Neupunkt-Seite
            cmdSeiteWechseln.TextFont = New Font("Tahoma", 8, FontStyle.Regular)

            cmbTopografieModus.LabelWidth = 105
            cmbTopografieModus.ItemWidth = -1

            ' 195 for the combo box plus 45 for its info button gives 240, the same width given
            ' below to the point number and antenna height fields.
            cmbTransformationssatz.ItemWidth = 195
            cmbTransformationssatz.Label = "Transform. Satz:"
            cmbTransformationssatz.LabelWidth = 105
            cmdTransformationssatz_Info.ItemWidth = 45
            cmdNeupunktposition.NewLine = True
            cmdNeupunktposition.ItemWidth = -1

            cmbPunktcode.ItemWidth = -1
            cmbPunktcode_Dummy.ItemWidth = -1
            txtPNR_N.ItemWidth = 240
            txtAntennenhöhe.ItemWidth = 240
            ItemPic_Datenstatus.XY_Position_auf_Detailview = New Rectangle(222, 0, 16, 16)
            ItemPic_Antennenstatus.XY_Position_auf_Detailview = New Rectangle(203, 0, 16, 16)
            ItemPic_Satelliten_Summe.XY_Position_auf_Detailview = New Rectangle(168, 0, 32, 16)
            Item1.Height += 2
            Item43.Height += 2

            ' The six short fields SY, ABM, GST, DES, KST and OA each get 120, half of the
            ' 240-pixel width, each with a 30-pixel label.
            txtSY.ItemWidth = 120
            txtSY.LabelWidth = 30

            txtABM.ItemWidth = 120
            txtABM.LabelWidth = 30

            txtGST.ItemWidth = 120
            txtGST.LabelWidth = 30

            txtDES.ItemWidth = 120
            txtDES.LabelWidth = 30

            txtKST.ItemWidth = 120
            txtKST.LabelWidth = 30

            cmbOA.ItemWidth = 120
            cmbOA.LabelWidth = 30

            txtBemerkungZielpunkt.ItemWidth = -1

            'Größe und Position der Buttons zum Punkte-Vor-/Rückwärts-Verschieben
            cmdLinksNeu.Size = New Size(36, 29)
            ' The four buttons are 36 wide and step 60 pixels apart at x 12, 72, 132 and 192, so
            ' the last ends at 228, all on the row at y 255.
            cmdLinksNeu.Location = New Point(12, 255)
            cmdRechtsNeu.Size = New Size(36, 29)
            cmdRechtsNeu.Location = New Point(72, 255)

            cmdHinzu.Size = New Size(36, 29)
            cmdHinzu.Location = New Point(132, 255)
            cmdLöschen.Size = New Size(36, 29)
            cmdLöschen.Location = New Point(192, 255)

            'Neupunktseite: Panel Bogen/Linie
            cmdMessung_StartStop.Top += 18

            ItemPic_Fix.XY_Position_auf_Detailview = New Rectangle(6, 208, 36, 36)
            'Kein Platz mehr für diese Felder
            lbTrenner1.Visible = False
            lbTrenner2.Visible = False
            txtKQ_2D_3D.Visible = False
            txtDOP.Visible = False

            Item11.Height += 23

            ' The portrait counterparts take the place of the hidden quality and DOP fields, and
            ' the hidden landscape items remain in the DetailView.
            txtKQ_2D_3D_Hochformat.Visible = True
            txtDOP_Hochformat.Visible = True

            txtKQ_2D_3D_Hochformat.LabelWidth = 80
            txtDOP_Hochformat.LabelWidth = 80
            'Button Bogen-/Streckenmessung
            cmdBogenschnitt.Size = New Size(36, 36)
            ' These two buttons reuse the x positions 132 and 192 of the add and delete buttons
            ' one row higher: y 204 to 240, ending 15 pixels above the row at 255.
            cmdBogenschnitt.Location = New Point(132, 204)
            cmdXYZ.Size = New Size(36, 36)
            cmdXYZ.Location = New Point(192, 204)

            cmdAGLinienfunktion.Font = New Font("Tahoma", 8, FontStyle.Bold)
            cmdAGBogenfunktion.Font = New Font("Tahoma", 8, FontStyle.Bold)
            cmdAGLinienarten.Font = New Font("Tahoma", 8, FontStyle.Regular)
            ' These panel buttons are shifted relative to their designer positions: each moves 6
            ' pixels down, and the arc, line-type and dialog buttons also move 8, 16 and 40 pixels
            ' left.
            cmdAGLinienfunktion.Width = 28
            cmdAGLinienfunktion.Top += 6
            cmdAGBogenfunktion.Width = 28
            cmdAGBogenfunktion.Top += 6
            cmdAGBogenfunktion.Left -= 8
            cmdAGLinienarten.Top += 6
            cmdAGLinienarten.Width -= 24
            cmdAGLinienarten.Left -= 16
            cmdAGDialog.Top += 6
            cmdAGDialog.Left -= 40

            'Neupunktseite: Panel Bogen/Linie - Ende

            'Absteckungspage
            HeaderAbsteckungPosition.NewLine = True
            HeaderAbsteckungPosition.ItemWidth = -1
            HeaderAbsteckungPosition.LabelAlignment = HorizontalAlignment.Center

            ItemPic_Datenstatus_Absteckung.XY_Position_auf_Detailview = New Rectangle(222, 0, 16, 16)
            ItemPic_Antennenstatus_Absteckung.XY_Position_auf_Detailview = New Rectangle(203, 0, 16, 16)
            ItemPic_Satelliten_Summe_Absteckung.XY_Position_auf_Detailview = New Rectangle(168, 0, 32, 16)

            ' Two 110-wide buttons at x 5 and 125 leave a 10-pixel gap and end at x 235, which the
            ' start/stop button below also uses as its right edge.
            cmdAbsteckung_Übernehmen.Size = New Size(110, 29)
            cmdAbsteckung_Übernehmen.Location = New Point(5, 255)
            cmdAbsteckung_Abbrechen.Size = New Size(110, 29)
            cmdAbsteckung_Abbrechen.Location = New Point(125, 255)

            'Absteckungspage-Linke Spalte (im Querformat)
            txtPNR_Absteckung.ItemWidth = -1

            'Absteckungspage-Rechte Spalte (im Querformat)

            ItemAbst_XY.NewLine = True
            ItemAbst_XY.ItemWidth = 60
            ItemAbst_XY.Visible = True

            HeaderAbstPkt_Y.LabelAlignment = HorizontalAlignment.Center
            HeaderAbstPkt_Y.LabelWidth = 85
            HeaderAbstPkt_Y.ItemWidth = 90

            HeaderAbstPkt_X.LabelAlignment = HorizontalAlignment.Center
            HeaderAbstPkt_X.LabelWidth = 85
            HeaderAbstPkt_X.ItemWidth = 90

            Item18.Height = 4

            Item14.Height += 30

            cmdAbsteckmodus.Top += 14
            cmdMessung_StartStop_Absteckung.Top += 14
            ' Setting Width to 235 minus Left fixes the right edge at x 235 whatever Left is; with
            ' Left 100 the width becomes 135.
            cmdMessung_StartStop_Absteckung.Width = 235 - cmdMessung_StartStop_Absteckung.Left
            cmdAbsteckmodus.Height += 12
            cmdPunktverschub.Height = 16
            ' Aligns the bottom of cmdPunktverschub with the bottom of cmdAbsteckmodus, so it must
            ' run after that button's Top and Height changes above; with Top 200 and Height 40,
            ' the 16-high button gets Top 224. Its Left and Width copy the cancel button set
            ' earlier, which must therefore also come first.
            cmdPunktverschub.Top = cmdAbsteckmodus.Top + cmdAbsteckmodus.Height - cmdPunktverschub.Height
            cmdPunktverschub.Left = cmdAbsteckung_Abbrechen.Left
            cmdPunktverschub.Width = cmdAbsteckung_Abbrechen.Width
            cmdPunktverschub.Font = New Font("Tahoma", 8, FontStyle.Regular)
            cmdPunktverschub.TextAlignment = 3

            'Absteckung und Achsabsteckung
            Item30.ItemWidth = 0

            HeaderAbsteckungDQ.LabelFont = New Font("Tahoma", 8, FontStyle.Bold)
            HeaderAbsteckungDL.LabelFont = New Font("Tahoma", 8, FontStyle.Bold)
            HeaderAbsteckungDZ.LabelFont = New Font("Tahoma", 8, FontStyle.Bold)
            HeaderAbsteckungDQ.TextFont = New Font("Tahoma", 8, FontStyle.Regular)
            HeaderAbsteckungDL.TextFont = New Font("Tahoma", 8, FontStyle.Regular)
            HeaderAbsteckungDZ.TextFont = New Font("Tahoma", 8, FontStyle.Regular)
            ' Appends a colon to the designer label; each new form starts from the designer text,
            ' so each label gets exactly one colon.
            HeaderAbsteckungDQ.Label &= ":"
            HeaderAbsteckungDQ.LabelWidth = 22
            HeaderAbsteckungDQ.LabelAlignment = HorizontalAlignment.Right
            HeaderAbsteckungDL.Label &= ":"
            HeaderAbsteckungDL.LabelWidth = 22
            HeaderAbsteckungDL.LabelAlignment = HorizontalAlignment.Right
            HeaderAbsteckungDZ.Label &= ":"
            HeaderAbsteckungDZ.LabelWidth = 22
            HeaderAbsteckungDZ.LabelAlignment = HorizontalAlignment.Right

            HeaderAbsteckungDQ.ItemWidth = 100
            HeaderAbsteckungDQPic.ItemWidth = 45
            HeaderAbsteckungDLPic.ItemWidth = 0
            HeaderAbsteckungDL.ItemWidth = -1
            HeaderAbsteckungDZPic.NewLine = True
            HeaderAbsteckungDZPic.ItemWidth = 45
            HeaderAbsteckungDZ.ItemWidth = -1
            ' The DQ and DL pictures share y 137 at x 36 and 135, and the DZ picture sits one
            ' 16-pixel row lower at y 153.
            HeaderAbsteckungDQPic.XY_Position_auf_Detailview = New Rectangle(36, 137, 16, 16)
            HeaderAbsteckungDLPic.XY_Position_auf_Detailview = New Rectangle(135, 137, 16, 16)
            HeaderAbsteckungDZPic.XY_Position_auf_Detailview = New Rectangle(36, 153, 16, 16)

            txtKQ_2D_3D_Absteckung.Visible = False
            txtDOP_Absteckung.Visible = False
            Item42.Height = 18

            txtKQ_2D_3D_Absteckung_Hochformat.Visible = True
            txtDOP_Absteckung_Hochformat.Visible = True

            txtKQ_2D_3D_Absteckung_Hochformat.LabelWidth = 80
            txtDOP_Absteckung_Hochformat.LabelWidth = 80

            ItemPic_Fix_Absteckung.XY_Position_auf_Detailview = New Rectangle(6, 214, 36, 36)

            'Achsabsteckungsseite
            HeaderAchsabsteckungPosition.NewLine = True
            HeaderAchsabsteckungPosition.ItemWidth = -1
            HeaderAchsabsteckungPosition.LabelAlignment = HorizontalAlignment.Center

            cmbAchse.ItemWidth = -1
            ' Three 70-wide axis buttons at x 5, 85 and 165 leave 10-pixel gaps and end at x 235.
            cmdAchse_Hinzu.Size = New Size(70, 19)
            cmdAchse_Hinzu.Location = New Point(5, 55)
            cmdAchse_Löschen.Size = New Size(70, 19)
            cmdAchse_Löschen.Location = New Point(85, 55)
            cmdAchse_Maße.Size = New Size(70, 19)
            cmdAchse_Maße.Location = New Point(165, 55)

            Item51.Height += 22

            ItemPic_Datenstatus_Achsabsteckung.XY_Position_auf_Detailview = New Rectangle(222, 0, 16, 16)
            ItemPic_Antennenstatus_Achsabsteckung.XY_Position_auf_Detailview = New Rectangle(203, 0, 16, 16)
            ItemPic_Satelliten_Summe_Achsabsteckung.XY_Position_auf_Detailview = New Rectangle(168, 0, 32, 16)

            cmdSG_Übernehmen.Size = New Size(45, 29)
            cmdSG_Übernehmen.Location = New Point(130, 260)
            cmdSG_Abbrechen.Size = New Size(45, 29)
            cmdSG_Abbrechen.Location = New Point(190, 260)

            txtSG_Punkt_A.ItemWidth = -1
            txtSG_Punkt_E.ItemWidth = -1
            txtSG_Punkt_N.ItemWidth = -1
            ItemAbst_XY.NewLine = True
            ItemAbst_XY.ItemWidth = 60
            ItemAbst_XY.Visible = True

            HeaderAbstPkt_Y.LabelAlignment = HorizontalAlignment.Center
            HeaderAbstPkt_Y.LabelWidth = 85
            HeaderAbstPkt_Y.ItemWidth = 90

            HeaderAbstPkt_X.LabelAlignment = HorizontalAlignment.Center
            HeaderAbstPkt_X.LabelWidth = 85
            HeaderAbstPkt_X.ItemWidth = 90

            ' The two landscape length headers are both hidden and set to width 0, and a single
            ' portrait header is shown in their place.
            HeaderSG_Länge1.Visible = False
            HeaderSG_Länge2.Visible = False
            HeaderSG_Länge1.ItemWidth = 0
            HeaderSG_Länge2.ItemWidth = 0

            HeaderSG_Länge_Hochformat.Visible = True

            cmdMessung_StartStop_SG.Top += 56
            ' Same rule as for the stake-out start/stop button: the right edge stays at x 235.
            cmdMessung_StartStop_SG.Width = 235 - cmdMessung_StartStop_SG.Left

            Item25.Height = 4
            Item5.Height = 2
            Item21.Height = 3
            Item38.Height = 30
            Item39.Height = 2

            HeaderAchsabsteckungDQ.LabelFont = New Font("Tahoma", 8, FontStyle.Bold)
            HeaderAchsabsteckungDL.LabelFont = New Font("Tahoma", 8, FontStyle.Bold)
            HeaderAchsabsteckungDZ.LabelFont = New Font("Tahoma", 8, FontStyle.Bold)
            HeaderAchsabsteckungDQ.TextFont = New Font("Tahoma", 8, FontStyle.Regular)
            HeaderAchsabsteckungDL.TextFont = New Font("Tahoma", 8, FontStyle.Regular)
            HeaderAchsabsteckungDZ.TextFont = New Font("Tahoma", 8, FontStyle.Regular)

            HeaderAchsabsteckungDQ.LabelWidth = 30
            HeaderAchsabsteckungDQ.LabelAlignment = HorizontalAlignment.Right
            HeaderAchsabsteckungDL.LabelWidth = 30
            HeaderAchsabsteckungDL.LabelAlignment = HorizontalAlignment.Right
            HeaderAchsabsteckungDZ.LabelWidth = 30
            HeaderAchsabsteckungDZ.LabelAlignment = HorizontalAlignment.Right

            HeaderAchsabsteckungDQ.ItemWidth = 120
            HeaderAchsabsteckungDQPic.ItemWidth = 12
            HeaderAchsabsteckungDLPic.ItemWidth = 0
            HeaderAchsabsteckungDL.ItemWidth = -1
            HeaderAchsabsteckungDZPic.NewLine = True
            HeaderAchsabsteckungDZPic.ItemWidth = 12
            HeaderAchsabsteckungDZ.ItemWidth = -1
            ' Unlike the stake-out page, the pictures here start at x 2 in a 12-wide column, with
            ' DZ again 16 pixels lower at y 198.
            HeaderAchsabsteckungDQPic.XY_Position_auf_Detailview = New Rectangle(2, 182, 16, 16)
            HeaderAchsabsteckungDLPic.XY_Position_auf_Detailview = New Rectangle(135, 182, 16, 16)
            HeaderAchsabsteckungDZPic.XY_Position_auf_Detailview = New Rectangle(2, 198, 16, 16)

            txtKQ_2D_3D_Achsabsteckung.Visible = False
            txtDOP_Achsabsteckung.Visible = False
            Item33.Height += 7

            txtKQ_2D_3D_Achsabsteckung_Hochformat.Visible = True
            txtDOP_Achsabsteckung_Hochformat.Visible = True

            txtKQ_2D_3D_Achsabsteckung_Hochformat.LabelWidth = 80
            txtDOP_Achsabsteckung_Hochformat.LabelWidth = 80

            ItemPic_Fix_Achsabsteckung.XY_Position_auf_Detailview = New Rectangle(6, 254, 36, 36)

            'SkyPlotSeite
            HeaderSkyPlot2.NewLine = True
            HeaderSkyPlot2.LabelAlignment = HorizontalAlignment.Center
            HeaderSkyPlot2.ItemWidth = -1
            ' Same three status icon rectangles as on the other pages.
            ItemPic_Datenstatus_SkyPlot.XY_Position_auf_Detailview = New Rectangle(222, 0, 16, 16)
            ItemPic_Antennenstatus_SkyPlot.XY_Position_auf_Detailview = New Rectangle(203, 0, 16, 16)
            ItemPic_Satelliten_Summe_SkyPlot.XY_Position_auf_Detailview = New Rectangle(168, 0, 32, 16)

            'Antennentest
            HeaderAntennentest2.NewLine = True
            HeaderAntennentest2.ItemWidth = -1
            HeaderAntennentest2.LabelAlignment = HorizontalAlignment.Center
            ItemPic_Datenstatus_Antennentest.XY_Position_auf_Detailview = New Rectangle(222, 0, 16, 16)
            ItemPic_Antennenstatus_Antennentest.XY_Position_auf_Detailview = New Rectangle(203, 0, 16, 16)
            ItemPic_Satelliten_Summe_Antennentest.XY_Position_auf_Detailview = New Rectangle(168, 0, 32, 16)

            ItemPic_Fix_Antennentest.XY_Position_auf_Detailview = New Rectangle(180, 36, 32, 32)

            ' The list box moves 20 pixels down, becomes 80 narrower and 55 taller, all relative
            ' to its designer values.
            ListBox_Antennentest.Top += 20
            ListBox_Antennentest.Width -= 80
            ListBox_Antennentest.Height += 55

            Item53.Height += 65
            itmDurchläufe_Antennentest.LabelWidth = 145

        End If

        ' Everything from here on runs in both orientations.
        Funktionen.Combobox_Liste_OA_Füllen(cmbOA)

        ' Four field labels come from the INI settings; the SY label must be set before the next
        ' lines copy it to the stake-out and axis stake-out SY fields.
        txtSY.Label = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Beschriftung_SY)
        txtABM.Label = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Beschriftung_ABM)
        txtDES.Label = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Beschriftung_DES)
        txtGST.Label = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Beschriftung_GST)

        txtAbsteckung_SY.Label = txtSY.Label
        txtAchsabsteckung_SY.Label = txtSY.Label

        ' Title bar images are drawn twice: once into the small pair of image lists and once into
        ' the 64/32 pair.
        Titelleiste_Images_zeichnen(ImageList_Sat_S, ImageList_Verbindung)
        Titelleiste_Images_zeichnen(ImageList_Sat_S64, ImageList_Verbindung32)

        'Antennentest nur dann verfügbar lassen, wenn er in der INI so geflaggt ist
        If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Antennentest) = "1" Then
            ItemPageBreak_Antennentest.Visible = True
        Else
            ItemPageBreak_Antennentest.Visible = False
        End If

    End Sub

End Class
