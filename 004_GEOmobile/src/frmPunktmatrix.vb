' Declares the designer-managed part of a form class derived from MideVo_Controls.Form. The
' controls are image buttons, a scrolling point-matrix control, a scale control, a settings panel
' built from Resco DetailView items, and a ListView with two column headers. Next to the controls,
' the class keeps per-form state: point-selection fields, a stored zoom level and scroll position,
' button caption texts, several Boolean flags, the last chosen point and a list of points. Dispose
' releases the components container before handing cleanup to the base class.
Imports System.IO.IsolatedStorage
Imports GEO_mobile.Basis
Imports GEO_mobile.Einstellungen
Imports GEO_mobile.XML_Schnittstelle
Imports GEO_mobile.Projektdatenbank
Imports GEO_mobile.Schnittstellen_GPS
Imports GEO_mobile.Schnittstellen_Tachy
Imports Resco.Location.Gps
Imports GEO_mobile.Platforminfo
Imports Resco.ScrollBar


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPunktmatrix
    Inherits MideVo_Controls.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods with Handles clauses elsewhere in this partial class receive these
    ''' controls' events. Assigning a new instance to one of these fields moves those event bindings
    ''' to the new instance.
    ''' </summary>
    Friend WithEvents cmdZurück As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdHinzu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents picGrafik As GEO_mobile.ctrlPunktmatrix_mit_Scrolling
    Friend WithEvents cmdZoomPlus As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdZoomMinus As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents CtrlMaßstab1 As GEO_mobile.ctrlMaßstab
    Friend WithEvents PanelEinstellungen As System.Windows.Forms.Panel
    Friend WithEvents cmdEinstellungen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdEinstellungen_Abbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdEinstellungen_OK As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents HeaderEinstellungen As Resco.Controls.DetailView.Item
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents chkPNR_Anzeigen As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents chkPNR_Kürzen As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents txtPNR_Anzahl_Stellen As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents DetailView1 As GEO_mobile.DetailView_MideVo
    Friend WithEvents cmdZoomAusgang As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Item4 As Resco.Controls.DetailView.Item
    Friend WithEvents chkAlternative_LSTs As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents LabelPNR As GEO_mobile.ctrlTransparentText
    Friend WithEvents Item5 As Resco.Controls.DetailView.Item
    ''' <summary>
    ''' The two ColumnHeader fields declared just below belong to this ListView.
    ''' </summary>
    Friend WithEvents lvPNR_Suche As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtPNR_Suche As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents cmdBerechnungszoom As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Item7 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbAltNeu_Vorwahl As GEO_mobile.ItemCombobox_MideVo
    Friend WithEvents cmdLinie_PLUS As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdLinie_MINUS As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents chkAnzeigen_Alt As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents chkAnzeigen_Neu As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents Item8 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdZoomBereich As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdToolbar_unten As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdToolbar_oben As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdPositionAktuell As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents chkLinien_Anzeigen As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents chkBeschriftungen_Anzeigen As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents chkFlächen_Anzeigen As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents Item2 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPageBreak_MideVo1 As GEO_mobile.ItemPageBreak_MideVo
    Friend WithEvents ItemPageBreak_MideVo2 As GEO_mobile.ItemPageBreak_MideVo
    Friend WithEvents Item6 As Resco.Controls.DetailView.Item
    Friend WithEvents chkBerechnungspunkteMarkieren As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents Item9 As Resco.Controls.DetailView.Item
    Friend WithEvents chkKMQGitter As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents cmdPunktnummern As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Item10 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbAltbestand As GEO_mobile.ItemCombobox_MideVo


#Region "Felder den Punktwahlmodus betreffend"

    'Punktwahl kann sowohl von einem Formular als auch über einen Auswahldialog erfolgen
    Private _Punktwahl_Modus As Boolean  'True: Aktiv, False: Inaktiv
    ''' <summary>
    ''' This Integer starts at 0, as do the other numeric point-selection fields in this region,
    ''' until code assigns it.
    ''' </summary>
    Private _Punktwahl_Anzahl As Integer
    'Mit Index wird festgelegt, welche Punkte anzuklicken sind
    Private _Punktwahl_Aktuelle_Position As Integer

    'Sonderfälle


    Private _GPSDevice_Datenspeicher As Resco.Location.GPS.GpsDevice


#End Region

#Region "Zoom bei Schliessen und Öffnen wiederherstellen"

    ''' <summary>
    ''' This Double starts at 0 until a value is stored, and _Letzte_Scrollposition starts at (0,0).
    ''' Reading them before the first store therefore yields these defaults, not a previous view.
    ''' </summary>
    Private _Letzte_Zoomstufe As Double
    Private _Letzte_Scrollposition As Point

#End Region

    ''' <summary>
    ''' The array reference stays Nothing until it is assigned, so indexing it before then throws a
    ''' NullReferenceException.
    ''' </summary>
    Private _Hinzu_Button_Beschriftungen As String()




    ''' <summary>
    ''' The Boolean flags declared here start as False, the default value for Visual Basic fields.
    ''' </summary>
    Private _Compass_durch_Punktmatrix_geöffnet As Boolean


    Private _Activated_unterbinden As Boolean


    Private _Projekt_wurde_gewechselt As Boolean


    ''' <summary>
    ''' Holds a single point reference and is Nothing until a point is assigned, so readers must
    ''' allow for Nothing.
    ''' </summary>
    Private _zuletzt_gewählter_Punkt As Punktmatrix.Punkt


    ''' <summary>
    ''' The list itself is Nothing until it is created with New, so adding points requires creating
    ''' an instance first.
    ''' </summary>
    Private _Punktwahl_Punkte_im_Umkreis As List(Of Punktmatrix.Punkt)


    'Das Formular überschreibt den Löschvorgang und bereinigt die Komponentenliste.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components may be Nothing, so it is checked before use. When disposing is False, on the
        ' finalizer path, managed objects are deliberately left untouched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This call sits outside the If so that base-class cleanup runs whether disposing is True
        ' or False.
        MyBase.Dispose(disposing)
    End Sub

End Class
