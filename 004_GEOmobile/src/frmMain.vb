Imports System.IO
Imports MideVo_Controls
Imports MideVo.basis
Imports MideVo.Schnittstellen
Imports MideVo.GPS
Imports MideVo.GPS.Functions
Imports MideVo.gitter
Imports MideVo.Formeln
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Math
Imports System.Drawing.Color
Imports Resco.Controls.DetailView
Imports Resco.Controls
Imports Resco.Controls.CommonControls
Imports Resco.Controls.AdvancedTree

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits MideVo_Controls.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose call. During finalization
        ' disposing is False, and other managed objects must not be touched then. components stays
        ' Nothing when no container-owned component was created, so the check avoids a null
        ' reference.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in every case, so the form's own handle and child controls are
        ' released even when components is Nothing.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents fields connect their Handles-clause handlers only once the field is assigned, so
    ''' no handler fires for a control before that assignment.
    ''' </summary>
    Friend WithEvents CtrlMenü1 As GEO_mobile.ctrlMenü
    Friend WithEvents BatteryLife1 As MideVo_Controls.BatteryLife_Prozent_MideVo
    Friend WithEvents cmdAuftragsnr_Abbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents lbArbeitsdatei As System.Windows.Forms.Label
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler can update labels and the
    ''' battery display without Invoke. A long-running handler blocks the form until it returns.
    ''' </summary>
    Friend WithEvents tmrAkku_und_Speicher As System.Windows.Forms.Timer
    Friend WithEvents ImageList_Korrekturmodus As Resco.Controls.ImageListEx
    Friend WithEvents DetailView2 As GEO_mobile.DetailView_MideVo
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPunktanzahl As Resco.Controls.DetailView.Item
    Friend WithEvents ItemProjektname As Resco.Controls.DetailView.Item
    Friend WithEvents cmbAuftragsnr_Dateiname As System.Windows.Forms.ComboBox
    Friend WithEvents pnlProjektverwaltung As System.Windows.Forms.Panel
    Friend WithEvents ItemLST As Resco.Controls.DetailView.Item
    Friend WithEvents ItemHST As Resco.Controls.DetailView.Item
    Friend WithEvents ImageList_Speichern_Titelleiste As System.Windows.Forms.ImageList
    Friend WithEvents tmrDemo As System.Windows.Forms.Timer
    Friend WithEvents tmrGeo8_Austausch As System.Windows.Forms.Timer
    Friend WithEvents DetailView1 As GEO_mobile.DetailView_MideVo
    ''' <summary>
    ''' Like the other form timers, this one ticks on the UI thread, so ticks never overlap with
    ''' each other or with button handlers.
    ''' </summary>
    Friend WithEvents tmrSekündlich As System.Windows.Forms.Timer
    Friend WithEvents GridProjekte As Resco.Controls.SmartGrid.SmartGrid
    Friend WithEvents Column4 As Resco.Controls.SmartGrid.Column
    Friend WithEvents Column5 As Resco.Controls.SmartGrid.Column
    Friend WithEvents Style2 As Resco.Controls.SmartGrid.Style
    Friend WithEvents HeaderTitel1 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderTitel2 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdProjekt_öffnen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdProjekt_neu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdProjekt_Info As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdProjekt_löschen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdSpeichern As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents itmArbeitsdatei As Resco.Controls.DetailView.Item
    Friend WithEvents cmdProjekt_umbenennen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdSchließen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Column1 As Resco.Controls.SmartGrid.Column
    Friend WithEvents ItemHST_Hochformat As Resco.Controls.DetailView.Item
    Friend WithEvents ImageList_Speichern_Titelleiste32 As System.Windows.Forms.ImageList
    Friend WithEvents ImageListGPS64 As System.Windows.Forms.ImageList
    Friend WithEvents cmdGPS_Position As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents VScrollBar1 As Resco.Controls.ScrollBar.VScrollBar
    Friend WithEvents ScrollBarButton1 As Resco.Controls.ScrollBar.ScrollBarButton
    Friend WithEvents ScrollBarThumb1 As Resco.Controls.ScrollBar.ScrollBarThumb


#Region "_________________________________________________________     Membervariablen    ________________________________________________________________"
#Region "Anwendungsweite Membervariablen"
    Private _GPSDevice_Datenspeicher As Resco.Location.GPS.GpsDevice
    Private _Dateiname As String

    Private _currentDomain As AppDomain

#End Region
    'Fenstervariable
    Private _mySplash As frmSplashscreen

    Private _Programminfo_OverlayForm_abgebrochen As Boolean
    Private _ProgrammInfo As ctrlProgrammInfo
    'Variablen, die ermitteln, ob bereits eine Akkuwarnung oder eine Speicherwarnung ausgespielt wurde.
    Private _Meldung_wenig_Akku_gezeigt As Boolean
    ''' <summary>
    ''' As a Byte this holds only 0 to 255. Converting a negative value or one above 255 into it
    ''' throws an OverflowException.
    ''' </summary>
    Private _Meldung_wenig_Akku_Prozent As Byte
    Private _Meldung_wenig_freier_Speicher_MB_nächste_Warnung As Int32
    'Regelmäßig wird abgefragt, ob der Akkustand gefallen ist. Die Variablen sind dafür nötig:


    'Die Sekunden werden gezählt:
    Private _Batteriestatus_Refresh_Zähler As Integer

    'Verglichen wird der Stand zum letzten Zählerdurchgang
    Private _Batteriestatus_Refresh_letzter_AkkuStand As Byte
    'Speichern, ob gerade geladen wird. Wird als Fallunterscheidung für die Abfrage hinzugezogen.

    Private _Batteriestatus_Refresh_Laden_aktiv As Boolean

    'Variablen für die Listenprojektverwaltung
    Private _Vorhandene_Dateien As System.IO.FileInfo()


    'Zwang?
    Private _Auftragsnummern_Wahl_Zwingen As Boolean

    'Die Auftragsnummer im textbox speichern, sonst wird es evt. als geaendert gewertet, obwohl es das nicht ist.
    Private _Vorwahl_Dateiname As String

    Private _Arbeitsdateimodus As Boolean
    'Dient ebenfalls zur Erkennung, ob aktuell Projektdateien geöffnet wurden.
    Private _Arbeitsdateiname As String

    'Anzeigemodus, ob gerade eine Messung aktiv ist.
    Private _Projekt_ausgewählt_läuft As Boolean

    Private _Projektverwaltung_angezeigt_Datei As String

    'Image-Index des GPS-Animation-Icons speichern:
    Private _GPS_Animation_ImageIndex As Integer

    Private _Export_Request_Datei_wird_verarbeitet As Boolean

    'Membervariablen für die Berechnungsdateiliste Multi-Löschmodus:
    Private _GridBerechnungsdateien_Multi_Löschmodus_aktiv As Boolean

    'Status der Sortierung. Dient zur Sortierung der Punkttabelle.
    Private _Sortierung_nach_Spaltennr As Integer
    'Aufsteigend: 
    Private _Sortierung_aufsteigend As Boolean

#End Region



End Class
