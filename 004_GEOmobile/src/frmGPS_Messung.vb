' Declares the controls and the private state of a GPS measurement form that derives from
' MideVo_Controls.Form and is marked as designer-generated for the Windows Forms designer. The
' controls are DetailView items, image buttons, image lists, a timer and a list box. Each one is
' held in a Friend WithEvents field, so handler methods can bind to it with Handles clauses. The
' private fields keep the form's working state between event calls: edit and mode flags, limit
' values, the last received GPS records, stake-out targets and change markers. None of these
' fields has an initializer, so each starts at its type's default value.
Imports MideVo_Controls
Imports System.IO
Imports Resco.Controls.DetailView 'für Anzeige und Bedienung der Tachymetereigenschaften
Imports MideVo_Settings_Funktions

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

    'Wird vom Windows Form-Designer benötigt.

    Friend WithEvents HeaderNeupunkte As Resco.Controls.DetailView.Item
    ''' <summary>
    ''' Some items use the fully qualified Resco Item class and others use the unqualified *_MideVo
    ''' item classes, but all of them are DetailView items; the unqualified names resolve through
    ''' the Imports at the top.
    ''' </summary>
    Friend WithEvents Item6 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbPunktcode As ItemCombobox_MideVo
    Friend WithEvents txtAntennenhöhe As ItemNumeric_MideVo
    Friend WithEvents Item50 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_N As ItemLink_MideVo
    Friend WithEvents Item43 As Resco.Controls.DetailView.Item
    Friend WithEvents txtBemerkungZielpunkt As ItemTextBox_MideVo
    Friend WithEvents Item7 As Resco.Controls.DetailView.Item
    Friend WithEvents txtSY As ItemTextBox_MideVo
    Friend WithEvents txtABM As ItemNumeric_MideVo
    Friend WithEvents Item46 As Resco.Controls.DetailView.Item
    Friend WithEvents txtGST As ItemNumeric_MideVo
    Friend WithEvents txtDES As ItemNumeric_MideVo
    Friend WithEvents Item47 As Resco.Controls.DetailView.Item
    Friend WithEvents txtKST As ItemNumeric_MideVo
    Friend WithEvents cmbOA As ItemCombobox_MideVo
    Friend WithEvents Item11 As Resco.Controls.DetailView.Item
    ''' <summary>
    ''' Each ItemPageBreak_MideVo field is a separate page-break item, and four are declared in all.
    ''' </summary>
    Friend WithEvents ItemPageBreak2 As ItemPageBreak_MideVo
    Friend WithEvents HeaderAbsteckung As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAbsteckungPosition As Resco.Controls.DetailView.Item
    Friend WithEvents Item19 As Resco.Controls.DetailView.Item
    Friend WithEvents Item18 As Resco.Controls.DetailView.Item
    Friend WithEvents Item29 As Resco.Controls.DetailView.Item
    Friend WithEvents Item31 As Resco.Controls.DetailView.Item
    ''' <summary>
    ''' The stake-out header pictures come in pairs: each ItemPicture_MideVo field sits next to a
    ''' plain Item with the same name minus the Pic suffix, so renaming one member of a pair should
    ''' keep the other in step.
    ''' </summary>
    Friend WithEvents HeaderAbsteckungDQPic As ItemPicture_MideVo
    Friend WithEvents HeaderAbsteckungDQ As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAbsteckungDLPic As ItemPicture_MideVo
    Friend WithEvents HeaderAbsteckungDL As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAbsteckungDZPic As ItemPicture_MideVo
    Friend WithEvents HeaderAbsteckungDZ As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPageBreak4 As ItemPageBreak_MideVo
    Friend WithEvents cmdLöschen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdHinzu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdRechtsNeu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdLinksNeu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents ItemPic_Fix As ItemPicture_MideVo
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents txtKQ_2D_3D As Resco.Controls.DetailView.Item
    Friend WithEvents Item2 As Resco.Controls.DetailView.Item
    Friend WithEvents txtDOP As Resco.Controls.DetailView.Item
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdMessung_StartStop As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents DetailView1 As DetailView_MideVo
    ''' <summary>
    ''' A System.Windows.Forms.Timer raises Tick on the UI thread, so a Tick handler bound through
    ''' WithEvents can update the DetailView items directly without marshalling.
    ''' </summary>
    Friend WithEvents tmr_GPS_Daten As System.Windows.Forms.Timer
    ''' <summary>
    ''' Several image kinds have two lists, such as ImageList_FixStatus and ImageList_FixStatus64.
    ''' These are separate ImageList objects, so an index that is valid in one is valid in the other
    ''' only if both hold their images in the same order.
    ''' </summary>
    Friend WithEvents ImageList_FixStatus As System.Windows.Forms.ImageList
    Friend WithEvents ItemPic_Satelliten_Summe As ItemPicture_MideVo
    Friend WithEvents ImageList_Sat_S As System.Windows.Forms.ImageList
    Friend WithEvents ItemPic_Antennenstatus As ItemPicture_MideVo
    Friend WithEvents ItemPic_Datenstatus As ItemPicture_MideVo
    Friend WithEvents ImageList_Verbindung As System.Windows.Forms.ImageList
    Friend WithEvents cmdMessung_StartStop_Absteckung As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAbsteckung_Übernehmen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAbsteckung_Abbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents ImageList_Pfeile As System.Windows.Forms.ImageList
    Friend WithEvents ItemPic_Satelliten_Summe_Absteckung As ItemPicture_MideVo
    Friend WithEvents ItemPic_Antennenstatus_Absteckung As ItemPicture_MideVo
    Friend WithEvents ItemPic_Datenstatus_Absteckung As ItemPicture_MideVo
    Friend WithEvents ItemPageBreak_MideVo1 As ItemPageBreak_MideVo
    Friend WithEvents HeaderVerbindung As Resco.Controls.DetailView.Item
    Friend WithEvents cmdTransformationssatz_Info As ItemLink_MideVo
    Friend WithEvents ImageList_FixStatus64 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList_Verbindung32 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList_Sat_S64 As System.Windows.Forms.ImageList
    Friend WithEvents ItemAbsteckung_Ergebnis_dS As Resco.Controls.DetailView.Item
    Friend WithEvents ItemAbsteckung_Ergebnis_dZ As Resco.Controls.DetailView.Item
    Friend WithEvents ItemAbsteckung_Ergebnis_dS_Hochformat As Resco.Controls.DetailView.Item
    Friend WithEvents ItemAbsteckung_Ergebnis_dZ_Hochformat As Resco.Controls.DetailView.Item
    Friend WithEvents cmdBogenschnitt As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmbAchse As ItemCombobox_MideVo
    Friend WithEvents Item51 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdAchse_Maße As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAchse_Löschen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAchse_Hinzu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents ItemPageBreak_Antennentest As ItemPageBreak_MideVo
    Friend WithEvents HeaderAntennentest As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAntennentest2 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPic_Satelliten_Summe_Antennentest As ItemPicture_MideVo
    Friend WithEvents ItemPic_Antennenstatus_Antennentest As ItemPicture_MideVo
    Friend WithEvents ItemPic_Datenstatus_Antennentest As ItemPicture_MideVo
    Friend WithEvents ItemPic_Fix_Antennentest As ItemPicture_MideVo
    Friend WithEvents txtKQ_2D_3D_Antennentest As Resco.Controls.DetailView.Item
    Friend WithEvents txtDOP_Antennentest As Resco.Controls.DetailView.Item
    Friend WithEvents Item52 As Resco.Controls.DetailView.Item
    Friend WithEvents Item53 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdAntennentest As ItemLink_MideVo
    Friend WithEvents itmEpochen_Antennentest As Resco.Controls.DetailView.Item
    Friend WithEvents txtEpochen_Antennentest As ItemNumeric_MideVo
    Friend WithEvents itmDurchläufe_Antennentest As Resco.Controls.DetailView.Item
    Friend WithEvents ListBox_Antennentest As System.Windows.Forms.ListBox
    Friend WithEvents cmdPunktverschub As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents ImageList_Punktverschub As System.Windows.Forms.ImageList
    Friend WithEvents Item54 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemAGLinienartOben As Resco.Controls.DetailView.Item
    Friend WithEvents ItemAGLinienartUnten As Resco.Controls.DetailView.Item
    Friend WithEvents cmdAGDialog As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents itmAGLinienart As ItemTextBox_MideVo
    ''' <summary>
    ''' AGLinienartenButton is nested inside frmGPS_Messung, so it shares the form's scope and can
    ''' use the form's Private members when it is given a form instance.
    ''' </summary>
    Friend WithEvents cmdAGLinienarten As frmGPS_Messung.AGLinienartenButton
    Friend WithEvents cmdAGLinienfunktion As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAGBogenfunktion As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmbTopografieModus As ItemCombobox_MideVo
    Friend WithEvents itmAntennentyp As Resco.Controls.DetailView.Item
    Friend WithEvents cmdFoto As MideVo_Controls.ImageButton_MideVo

    ''' <summary>
    ''' Boolean fields start as False, so every mode and change flag here stays off until some code
    ''' sets it.
    ''' </summary>
    Private _Verarbeite_Tastendruck As Boolean
    ''' <summary>
    ''' _Position_aktuell starts at 0, which is also a valid zero-based index, so its value alone
    ''' cannot tell an unset position from the first one.
    ''' </summary>
    Private _Position_aktuell As Integer
    Private _Bearbeiten_Modus As Boolean
    Private _Berechnung_zum_Bearbeiten As Berechnung
    Private _Berechnung_Ausgangswerte As Berechnungsschritt
    Private _Bearbeiten_Automatikmodus As Boolean
    Private _Bearbeiten_Automatik_mit_Info As Boolean
    Private _Daten_aus_Datei_Testmodus As Boolean
    Private _Daten_Log_Modus As Boolean
    ''' <summary>
    ''' Both enum fields start at the value whose underlying number is 0, whether or not the enum
    ''' names a member with that value.
    ''' </summary>
    Private _GPS_KQ_prüfen_DB As Globale_Objekte.Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert
    Private _GPS_DOP_prüfen_DB As Globale_Objekte.Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert
    ''' <summary>
    ''' These limits start at 0.0, so a check made before they are loaded compares against zero; for
    ''' example, a measured 0.5 tested with greater-than against an unloaded limit counts as
    ''' exceeding it.
    ''' </summary>
    Private _GPS_KQ_Grenzwert As Double
    Private _GPS_DOP_Grenzwert As Double
    Private _GPS_Epochen_Grenzwert As Double
    Private _Absteckpunkt As Punkt
    Private _Absteckpunkt_Lage As Lage
    Private _Absteckpunkt_Höhe As Höhe
    Private _Absteckwerte_Bezugsrichtung As Double
    Private _Absteckung_Reiter_Verlassen_Prüfung_läuft As Boolean
    Private _Achsabsteckung_Reiter_Verlassen_Prüfung_läuft As Boolean
    ''' <summary>
    ''' Each of these five fields holds the latest record of one kind. They are updated
    ''' independently, so a newer GGA record can sit next to an older GST record.
    ''' </summary>
    Private _Messung_letzter_GGQ_Satz As Global.NorbeTia.GPS.GPS_Datensatz
    Private _Messung_letzter_LLQ_Satz As Global.NorbeTia.GPS.GPS_Datensatz
    Private _Messung_letzter_GGA_Satz As Global.NorbeTia.GPS.GPS_Datensatz
    Private _Messung_letzter_GSA_Satz As Global.NorbeTia.GPS.GPS_Datensatz
    Private _Messung_letzter_GST_Satz As Global.NorbeTia.GPS.GPS_Datensatz
    Private _Messung_SV As Integer
    Private _Messung_max_KQ As Double
    Private _Messung_max_DOP As Double
    Private _Messung_max_Abweichung_Epochen As Double
    Private _Messung_max_Abweichung_Mittel As Double
    ''' <summary>
    ''' As a Const, the value 60000 is fixed at compile time and copied into every place it is used,
    ''' so changing it requires a rebuild.
    ''' </summary>
    Private Const _Speicher_aufräumen_Intervall As Integer = 60000
    ''' <summary>
    ''' With no initializer this String is Nothing until it is assigned, and string methods called
    ''' on it before then throw a NullReferenceException.
    ''' </summary>
    Private _GPS_Dummymodus As String
    ''' <summary>
    ''' The list has no New, so it stays Nothing until a List(Of String) is assigned, and adding to
    ''' it before that throws.
    ''' </summary>
    Private _GPS_Dummymodus_Daten As List(Of String)
    ''' <summary>
    ''' A DateTime field starts at DateTime.MinValue, so any time span measured from it before the
    ''' first transfer is very large rather than zero.
    ''' </summary>
    Private _GPS_Daten_Übertragung_zuletzt As DateTime
    Private _Nachmessung_max_Anzahl_Durchläufe As Integer
    Private _letzter_Antennen_Status As Boolean
    Private _letzter_Daten_Status As Boolean
    Private _GPS_Status_Ausgangswerte_angezeigt As Boolean
    Private _SkyPlot_Aktualisierungsdurchlauf As Integer
    ''' <summary>
    ''' The six flags form three SY/BEM pairs: one pair without a prefix, one for Absteckung and one
    ''' for Achsabsteckung. Each flag is set and cleared independently.
    ''' </summary>
    Private _SY_Changed As Boolean
    Private _BEM_Changed As Boolean
    Private _Absteckung_SY_Changed As Boolean
    Private _Absteckung_BEM_Changed As Boolean
    Private _Achsabsteckung_SY_Changed As Boolean
    Private _Achsabsteckung_BEM_Changed As Boolean
    Private _GNSS_allgemeine_Einstellungen_werden_angezeigt As Boolean
    ''' <summary>
    ''' This control reference is Nothing until it is created, and the Boolean before it is a
    ''' separate flag, so the two can disagree unless code sets them together.
    ''' </summary>
    Private _ctrlGNSS_allgemeine_Einstellungen As ctrlGNSS_allgemeine_Einstellungen
    ''' <summary>
    ''' The axis list is Nothing until a list is assigned, so it must be assigned before any code
    ''' enumerates it.
    ''' </summary>
    Private _Achsabsteckung_Achsen As List(Of Achse)
    ''' <summary>
    ''' This cached flag starts False and reflects only what was last written to it.
    ''' </summary>
    Private _Fotos_vorhanden_Cache As Boolean
End Class
