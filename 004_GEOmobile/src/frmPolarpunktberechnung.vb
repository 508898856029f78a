' Declares the designer-created controls and the private state of a Windows Forms form that
' derives from MideVo_Controls.Form; no methods are defined in this part of the partial class. The
' Friend WithEvents fields let any Handles clause in the class bind to these controls' events, and
' they stay Nothing until they are assigned. The private fields below hold the form's working
' state. They start at their language defaults (Nothing, False, 0 or 0.0), and only
' _XY_Maximale_Anzahl_Zeichen has an explicit initial value.
Imports System.Threading
Imports MideVo_Basis.Enums
Imports MideVo_Exception
Imports MideVo_Controls
Imports GEO_mobile.Formeln
Imports GEO_mobile.GPS
Imports NorbeTia.Tachymeter.Parameter
Imports Resco.Controls.DetailView
Imports GEO_mobile.Schnittstellen

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

    'Wird vom Windows Form-Designer benötigt.

    Friend WithEvents HeaderAbsteckungDZPic As GEO_mobile.ItemPicture_MideVo
    ''' <summary>
    ''' Because these controls are Friend, code anywhere in the same assembly can reach them, not
    ''' just this form. Because they are WithEvents, assigning a new instance to one of these fields
    ''' detaches its handlers from the old control and attaches them to the new one.
    ''' </summary>
    Friend WithEvents ImageList_Pfeile As System.Windows.Forms.ImageList
    Friend WithEvents Item23 As Resco.Controls.DetailView.Item
    Friend WithEvents chkFortgesetzteMessung As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents Item24 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderSG_Strecke As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderSG_Richtung As Resco.Controls.DetailView.Item
    ''' <summary>
    ''' Panel, DetailView and Item fields are separate members. Any parent-child nesting between
    ''' them comes from whatever code adds items to views and views to panels, not from the order of
    ''' these declarations.
    ''' </summary>
    Friend WithEvents pnlAchsabsteckung_Messwerte As System.Windows.Forms.Panel
    Friend WithEvents DetailView2 As GEO_mobile.DetailView_MideVo
    Friend WithEvents Header_pnl_SG As Resco.Controls.DetailView.Item
    Friend WithEvents Header_pnl_SG_PNR As Resco.Controls.DetailView.Item
    Friend WithEvents Item26 As Resco.Controls.DetailView.Item
    Friend WithEvents Header_pnl_SG_Y As Resco.Controls.DetailView.Item
    Friend WithEvents Header_pnl_SG_X As Resco.Controls.DetailView.Item
    Friend WithEvents Header_pnl_SG_dY_Pic As GEO_mobile.ItemPicture_MideVo
    Friend WithEvents Item27 As Resco.Controls.DetailView.Item
    Friend WithEvents Header_pnl_SG_dY As Resco.Controls.DetailView.Item
    Friend WithEvents Header_pnl_SG_dX_Pic As GEO_mobile.ItemPicture_MideVo
    Friend WithEvents Header_pnl_SG_dX As Resco.Controls.DetailView.Item
    Friend WithEvents Item25 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemÜbernehmenFrage As Resco.Controls.DetailView.Item
    Friend WithEvents cmdAchsabsteckung_Meßwerte_Abbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAchsabsteckung_Meßwerte_OK As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Header_pnl_SG_Y_Pic As GEO_mobile.ItemPicture_MideVo
    Friend WithEvents txtSY As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents cmdAbsteckung_I As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAbsteckung_R As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Item29 As Resco.Controls.DetailView.Item
    Friend WithEvents Item30 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdAbsteckung_Anfahren As GEO_mobile.ItemLink_MideVo
    Friend WithEvents HeaderMessungAbsteckmodus As Resco.Controls.DetailView.Item
    Friend WithEvents Item31 As Resco.Controls.DetailView.Item
    Friend WithEvents Item34 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdNeuAuswerten As GEO_mobile.ItemLink_MideVo
    Friend WithEvents cmdAchsabsteckung_Meßwerte_neu_Messen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents txtPNR_1 As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtPNR_N As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtSG_Punkt_A As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtSG_Punkt_E As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents cmdNeupunktePosition As GEO_mobile.ItemLink_MideVo
    Friend WithEvents cmdPNR_Absteckung As GEO_mobile.ItemLink_MideVo
    Friend WithEvents txtPNR_Absteckung As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents cmdAbsteckung_Übernehmen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAbsteckung_Abbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Header_pnl_SG_MessungLäuft As Resco.Controls.DetailView.Item
    Friend WithEvents txtAbsteckung_RH As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents Item15 As Resco.Controls.DetailView.Item
    Friend WithEvents Item28 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdFoto As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents pnlGeradeWinkelMessung As System.Windows.Forms.Panel
    Friend WithEvents cmdMessung_GW As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents DetailView3 As GEO_mobile.DetailView_MideVo
    Friend WithEvents HeaderGW As Resco.Controls.DetailView.Item
    Friend WithEvents cmdGW_Abbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdGW_OK As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Item59 As Resco.Controls.DetailView.Item
    Friend WithEvents Item58 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdGW_Messung_I As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdGW_Messung_W As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdGW_Messung_O As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Item60 As Resco.Controls.DetailView.Item
    Friend WithEvents Header_HP1_Messwerte As Resco.Controls.DetailView.Item
    Friend WithEvents Item61 As Resco.Controls.DetailView.Item
    Friend WithEvents Header_HP2_Messwerte As Resco.Controls.DetailView.Item
    Friend WithEvents Item62 As Resco.Controls.DetailView.Item
    Friend WithEvents Header_P_Messwerte As Resco.Controls.DetailView.Item
    Friend WithEvents Item63 As Resco.Controls.DetailView.Item
    Friend WithEvents Header_GW_Messen As Resco.Controls.DetailView.Item
    Friend WithEvents Item64 As Resco.Controls.DetailView.Item
    Friend WithEvents Header_P_gerechnet As Resco.Controls.DetailView.Item
    Friend WithEvents Item65 As Resco.Controls.DetailView.Item
    Friend WithEvents Header_P_Abstand As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPicture_MideVo1 As GEO_mobile.ItemPicture_MideVo
    ''' <summary>
    ''' The three TouchRadioButton fields are fully qualified with Resco.Controls.CommonControls,
    ''' because the Imports above bring in only the Resco DetailView namespace.
    ''' </summary>
    Friend WithEvents TouchRadioButton_P As Resco.Controls.CommonControls.TouchRadioButton
    Friend WithEvents TouchRadioButton_HP2 As Resco.Controls.CommonControls.TouchRadioButton
    Friend WithEvents TouchRadioButton_HP1 As Resco.Controls.CommonControls.TouchRadioButton
    Friend WithEvents Header_GW_Länge As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPageBreak_GWS_P_Messen As GEO_mobile.ItemPageBreak_MideVo
    Friend WithEvents ItemPageBreak_GWS_P_Abstand As GEO_mobile.ItemPageBreak_MideVo
    Friend WithEvents HeaderGW2 As Resco.Controls.DetailView.Item
    Friend WithEvents Item66 As Resco.Controls.DetailView.Item
    Friend WithEvents Header_HP1_Messwerte2 As Resco.Controls.DetailView.Item
    Friend WithEvents Item67 As Resco.Controls.DetailView.Item
    Friend WithEvents Header_HP2_Messwerte2 As Resco.Controls.DetailView.Item
    Friend WithEvents Item69 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbAbstand_P_HP1HP2 As GEO_mobile.ItemCombobox_MideVo
    Friend WithEvents txtAbstand_P_HP1HP2 As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents Item70 As Resco.Controls.DetailView.Item
    Friend WithEvents Header_GW_Messen2 As Resco.Controls.DetailView.Item
    Friend WithEvents Item71 As Resco.Controls.DetailView.Item
    Friend WithEvents Header_P_gerechnet2 As Resco.Controls.DetailView.Item
    Friend WithEvents Item72 As Resco.Controls.DetailView.Item
    Friend WithEvents Header_P_Abstand2 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPicture_MideVo2 As GEO_mobile.ItemPicture_MideVo

#Region "Variablen_FP"

    ''' <summary>
    ''' This is the only field with an initializer. It is set to 7 when each instance is
    ''' constructed, before the rest of the constructor body runs.
    ''' </summary>
    Private _XY_Maximale_Anzahl_Zeichen As Integer = 7
    Private _SRZ_DummyWerte_Dateiname As String
    ''' <summary>
    ''' The list is declared without New, so it is Nothing until it is assigned. Calling a member on
    ''' it before then throws a NullReferenceException. The same holds for every other List field
    ''' here.
    ''' </summary>
    Private _SRZ_DummyWerte As List(Of Polarpunkt.clsMessdaten)

    ''' <summary>
    ''' The point, its Lage and its Höhe are held as three separate references. Nothing in the
    ''' declarations keeps them consistent with one another, so code that replaces one has to keep
    ''' the others in step.
    ''' </summary>
    Private _Standpunkt As Punkt
    Private _Standpunkt_Lage As Lage
    Private _Standpunkt_Höhe As Höhe
    Private _Verarbeite_Tastendruck As Boolean
    Private _Zuletzt_Selektiertes_Control As Object
    Private _Position_aktuell As Integer
    Private _Polarpunkte As List(Of Polarpunkt)

    Private _Default_LST As String
    Private _Default_HST As String
    Private _SRZ_Manuelle_Eingabe As Boolean
    ''' <summary>
    ''' As an Integer it starts at 0. Any code that reads it must treat 0 as the initial value
    ''' unless something has assigned it first.
    ''' </summary>
    Private _Fortgesetzte_Messung_BerechnungID As Integer
    Private _Fortgesetzte_Messung_vorherige_Punkte As List(Of Polarpunkt)
    Private _lokaler_LST_laut_INI As String
    Private _Tachymeter_unterstützt_Anfahren As Boolean
    Private _Tachymeter_ist_Telemetrietachymeter As Boolean

    ''' <summary>
    ''' These three arrays are declared without bounds, so each is Nothing until an array is
    ''' assigned or created with ReDim. Their lengths are independent, and none is tied to another
    ''' by the declaration.
    ''' </summary>
    Private _Achsabsteckung_Punkt() As Punkt
    Private _Achsabsteckung_Punkt_Lagen() As Lage
    Private _Achsabsteckung_Punkt_Höhen() As Höhe
    Private _Achsabsteckung_SRZ_manueller_Aufruf As Boolean
    Private _Achsabsteckung_Modus As Boolean

    Private _Neuauswertung_wurde_abgebrochen As Boolean

    Private _Bearbeiten_Modus As Boolean
    Private _Berechnung_zum_Bearbeiten As Berechnung
    Private _Berechnung_Ausgangswerte As Berechnungsschritt
    Private _Bearbeiten_Automatikmodus As Boolean
    Private _Bearbeiten_Automatik_mit_Info As Boolean
    Private _Bearbeiten_Automatikmodus_ohne_Trafoanzeige As Boolean

    ''' <summary>
    ''' The Thread type comes from the System.Threading import. The field is Nothing until a thread
    ''' object is assigned to it.
    ''' </summary>
    Private _Thread_Messwerte_ermitteln As Thread
    Private _Messung_aktueller_NP_durchgeführt As Boolean
    Private _Messung_läuft As Boolean

    Private _Messmodus As Messmodus
    Private _Messbutton_Images As System.Collections.Generic.List(Of System.Drawing.Bitmap)
    Private _Messbutton_Images_VGA As System.Collections.Generic.List(Of System.Drawing.Bitmap)
    Private _KeyDown_ALT_gedrückt As Boolean
    Private _Prüfe_kombinierte_GPS_Messung_Testmodus_ohne_Antenne As Boolean
    Private _Reflektorhöhe_wiederherstellen_gefragt As Boolean
    ''' <summary>
    ''' A System.Windows.Forms.Timer raises Tick on the thread that owns the form's message loop. It
    ''' fires only while Enabled is True. Being Private WithEvents, it can be bound with a Handles
    ''' clause inside this class.
    ''' </summary>
    Private WithEvents tmrTrackingmessung As System.Windows.Forms.Timer
    Private _PNR_Suchmessung_durchgeführt As Boolean
    Private _PNR_N_zuletzt_in_Vervollständigung As String
    Private _PNR_wird_vervollständigt As Boolean

    ''' <summary>
    ''' This is a private WithEvents field without the underscore prefix used by most other private
    ''' fields. Replacing its instance rebinds its handlers to the new object.
    ''' </summary>
    Private WithEvents Auswahlhilfe As ctrlAuswahlhilfe
    Private _Auswahlhilfe_angezeigt As Boolean
    Private _Auswahlhilfe_Item As Object

    Private _Messmodus_E_Cache As Messmodus
    ''' <summary>
    ''' This is a System.Diagnostics.Stopwatch reference. It is Nothing until one is created, and it
    ''' measures elapsed time only while it is running.
    ''' </summary>
    Private _cmd_Messung_MouseDown As Stopwatch
    Private _Trackingmodus_abbrechen As Boolean
    Private _cmd_Messung_MouseUp_ignorieren As Boolean

    Private _Messung_ATR_aktiviert As Boolean
    ''' <summary>
    ''' The Messung-prefixed fields from here down are ordinary instance fields. The language adds
    ''' no locking or ordering between writes and reads made on different threads.
    ''' </summary>
    Private _Messung_Prisma As Prisma_aus_XML
    Private _Messung_Richtung As Double
    Private _Messung_Strecke As Double
    Private _Messung_Zenit As Double
    Private _Messung_Thread_abgeschlossen As Boolean
    ''' <summary>
    ''' This field holds an Exception object as a value and starts as Nothing. Storing an exception
    ''' here does not throw it.
    ''' </summary>
    Private _Messung_Fehler As Exception
    Private _Messung_erfolgreich As Boolean
    Private _Messung_im_Absteckungmodus As Boolean
    Private _Messung_Kanalpunkt_oberes_Prisma As Boolean
    Private _Messung_Kanalpunkt_Korrektur_Einzelprisma As Boolean
    Private _Messung_Verbindungsstatus As Boolean
    Private _Messung_ctrlPrismaSuchen As ctrlBitteWarten
    Private _Achsabsteckung_letzte_Aufnahme As Polarpunkt
    Private _Panel_Achsabsteckung_Größe_initialisiert As Boolean
    Private _Absteckung_Reiter_Verlassen_Prüfung_läuft As Boolean

    Private _Foto_Dateinamen As System.Collections.Generic.List(Of String)
    Private _Foto_Dateinamen_Absteckung As System.Collections.Generic.List(Of String)

    Private _Neupunkt_Anzeige_wird_aufgebaut As Boolean
    Private _letzte_PNR_Absteckung As String
    Private _Nicht_Speichern As Boolean

    ''' <summary>
    ''' This is the only public field in the declarations shown. Any code holding a reference to the
    ''' form can read or overwrite it directly, and it starts at 0.
    ''' </summary>
    Public Anzahl_Punkte_berechnet As Integer

    Private _letzte_mittlere_Orientierung As Double
    Private _letzte_Paßpunkte_freie_Stationierung As List(Of Polarpunkt)
    Private _Trafo_durchgeführt As Boolean
    Private _Trafo_Restklaffen_verteilen As Boolean
    Private _Trafo_Maßstab As Double
    ''' <summary>
    ''' The three PNR lists are distinct references that start as Nothing. The declarations impose
    ''' no link between their lengths or contents.
    ''' </summary>
    Private _Trafo_PNR_Liste_Ursprung As List(Of String)
    Private _Trafo_PNR_Liste_Ziel As List(Of String)
    Private _Trafo_PNR_Liste_Aktiv As List(Of String)
    Private _mittlere_Orientierung_verworfen As Boolean
    Private _Fehler_mittlere_Orientierung_angezeigt As Boolean
    Private _Seite1_dirty As Boolean
    Private _Seite1_dirty_und_neu_berechnen As Boolean
    Private _Neuberechnung_läuft As Boolean
    Private _Neuauswertung_keine_Meldung_ausgeben As Boolean

    Private _Achsabsteckung_Achsen As List(Of Achse)
    Private _Achsabsteckung_Achse_wird_gewechselt As Boolean
    Private _Achsabsteckung_Achse_Maß_A As Double
    Private _Achsabsteckung_Achse_Maß_E As Double
    Private _Absteckpunkt As Punkt
    Private _Absteckpunkt_Lage As Lage
    Private _Absteckpunkt_Höhe As Höhe
    Private _örtliche_Koordinaten_rechnen_gefragt As Boolean
    Private _Absteckung_manuelleEingabe_letzterWert_S As Double
    Private _Absteckung_manuelleEingabe_letzterWert_R As Double
    Private _Absteckung_manuelleEingabe_letzterWert_Z As Double
    Private _Absteckung_Strecke As Double
    Private _Absteckung_Absteckrichtung As Double
    Private _Absteckung_Zenitwinkel As Double
    Private _zuletzt_gemessene_PNR_Absteckung As String
    ''' <summary>
    ''' The field's type is nested in Berechnungsschritt, so it is written with that qualifier.
    ''' </summary>
    Private _cmbPunktcode_Auswahl_bei_Fokus As Berechnungsschritt.mögliche_Punktcodes

    Private _chkFortgesetzteMessung_Checked_Changed_läuft As Boolean

    ''' <summary>
    ''' _SRZ_Control and _SRZ_Overlayform are Private WithEvents. Assigning a new instance to either
    ''' one rebinds any Handles-bound events to it, and assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents _SRZ_Control As ctrlSRZ
    Private WithEvents _SRZ_Overlayform As MideVo_Controls.NorbeTia_OverlayForm
    Private _Standpunkt_Neuauswertung_läuft As Boolean
    Private _SY_Changed As Boolean
    Private _BEM_Changed As Boolean
    Private _Absteckung_SY_Changed As Boolean
    Private _Absteckung_BEM_Changed As Boolean
    Private _Absteckung_Meßwert_Zusatzdaten_Changed As Boolean
    Private _Linienerfassungen As List(Of Linienerfassung)
    Private _Fotos_vorhanden_Cache As Boolean
    Private _Panel_GeradeWinkelMessung_Größe_initialisiert As Boolean
    ''' <summary>
    ''' An array of the nested Polarpunkt.clsMessdaten type. It is Nothing until created, and its
    ''' elements are themselves Nothing until they are assigned.
    ''' </summary>
    Private _GW_Messdaten() As Polarpunkt.clsMessdaten
    Private _GW_Ergebnis As Polarpunkt.clsMessdaten
    ''' <summary>
    ''' This is an enum-typed field without the underscore prefix. It starts at the enum's zero
    ''' value until it is assigned.
    ''' </summary>
    Private AbsteckungZModus As eAbsteckungZ

#End Region
End Class
