' Holds the program's process-wide shared state: constants, start-up and run-time flags, device
' interface objects, references to forms, file-system paths and the parameters of the currently
' open project. Folder paths are built on first use from the executing assembly's directory, the
' folder is created if missing, and the result is cached for the rest of the run.
' Projekt_Parameter exposes the project database's key/value parameters through the shared
' SQL_Datenbankzugriff: most getters read once with a default (often from GEOINT_INI or the
' registry via RegRead_MIDEVO), most setters write only on change, and Reset drops the caches so
' the next project's values are read fresh. Setting LST also pushes the current Lagestatus into
' Formeln.Rechenparameter. Tastaturbelegung_Klasse and INI_Werte_Klasse turn INI text into key
' codes and enum values with fixed fallbacks, and the GPS properties forward to
' NorbeTia.GPS.Globale_Objekte so both classes share one store.
Imports NorbeTia
Imports NorbeTia.Schnittstellen

''' <summary>
''' Every member is Shared, so each value lives for the whole process and is seen by every form that
''' reads it. No member here locks or synchronizes access, so concurrent writers from other threads
''' would race on the same fields.
''' </summary>
Public NotInheritable Class Globale_Objekte

    Public Const Programmname As String = "NorbeTia"
    Public Const FormName As String = "NorbeTia"
    ''' <summary>
    ''' Suffix string for temporary database files; the default TempDateiname below already ends
    ''' with it.
    ''' </summary>
    Public Const TempDateiendung As String = "_tmp.db"

    ''' <summary>
    ''' Read by Datenbank_Temporär_Pfad without caching, so assigning a new name changes that path
    ''' on its very next read.
    ''' </summary>
    Public Shared TempDateiname As String = "temp_tmp.db"
    ''' <summary>
    ''' Starts empty; Projekt_gewechselt_Event_auslösen hands whatever this holds at call time to
    ''' the event handlers.
    ''' </summary>
    Public Shared Projektname As String = ""

    Public Shared MeßstapelIndex As Integer
    Public Shared Beenden_ohne_Nachfrage As Boolean
    Public Shared Beenden_Änderungen_Verwerfen As Boolean
    Public Shared Neustart_nach_Beenden As Boolean
    ''' <summary>
    ''' The only flag in this group that starts as True; the others default to False as
    ''' uninitialized Booleans.
    ''' </summary>
    Public Shared Vollbildmodus_initialisieren As Boolean = True
    Public Shared Forms_laden_abgeschlossen As Boolean


    ''' <summary>
    ''' Shared field initializers run in textual order, so this database object exists before the
    ''' next line passes it to the SQL_Datenbankzugriff constructor; moving this line below that one
    ''' would hand Nothing to the constructor.
    ''' </summary>
    Public Shared SQL_Datenbank As New SQL_Datenbank()
    ''' <summary>
    ''' Every getParameter/setParameter call in Projekt_Parameter goes through this single instance,
    ''' so whichever database it currently points at is the one all parameter caches are filled
    ''' from.
    ''' </summary>
    Public Shared SQL_Datenbankzugriff As New SQL_Datenbankzugriff(SQL_Datenbank)
    ''' <summary>
    ''' A factor of 1 on both axes leaves sizes unchanged.
    ''' </summary>
    Public Shared Skalierungsfaktor_X As Double = 1
    Public Shared Skalierungsfaktor_Y As Double = 1
    Public Shared Font_Scaling As Boolean = True
    Public Shared ctrlAuswahlhilfe_LostFocus_prüfen As Boolean = True

    ''' <summary>
    ''' Nothing until something assigns a license object; readers need to allow for that.
    ''' </summary>
    Public Shared Lizenz As Softlock.Lizenz
    Public Shared Büroname As String = String.Empty
    Public Shared Demomodus As Boolean
    Public Shared Demomodus_im_Debugger_erzwingen As Boolean = False
    Public Shared Demomodus_Punkte_maximal As Integer = 5000
    ''' <summary>
    ''' Integer.MaxValue (2147483647) is the largest Integer, so no Integer count can exceed this
    ''' value, unlike the 5000 used for the point limit above.
    ''' </summary>
    Public Shared Demomodus_Berechnungspunkte_maximal As Integer = Integer.MaxValue
    Public Shared Demomodus_Hinweis_Timer_aktiv As Boolean = True
    ''' <summary>
    ''' 15000 ms is 15 seconds; the frequency below, 300000 ms, is 5 minutes.
    ''' </summary>
    Public Shared Demomodus_Hinweis_Anzeigedauer_ms As Integer = 15000
    Public Shared Demomodus_Hinweis_Timer_Häufigkeit_ms As Integer = 300000

#Region "Icons"
    ''' <summary>
    ''' These images start as Nothing and are not loaded here, so code drawing them must cope with
    ''' Nothing.
    ''' </summary>
    Public Shared Image_Korrekturmodus As Image = Nothing

    ' Optionswerte im Dialog beim Beenden
    Public Shared Image_Speichern_Titelleiste_Disk As Image = Nothing
    Public Shared Image_Speichern_Titelleiste_Ja As Image = Nothing
    Public Shared Image_Speichern_Titelleiste_Nein As Image = Nothing

#End Region


#Region "Farben"
    ''' <summary>
    ''' Three gradient objects are created once at type initialization and shared; changing the
    ''' colors of one instance changes it for every control that uses it.
    ''' </summary>
    Public Shared Button_GradientStandard_Normal As New Resco.Drawing.GradientColor(Color.WhiteSmoke, Color.Silver, Resco.Drawing.FillDirection.Vertical)
    Public Shared Button_GradientStandard_Focused As New Resco.Drawing.GradientColor(Color.LightGoldenrodYellow, Color.DarkOrange, Resco.Drawing.FillDirection.Vertical)
    Public Shared Button_GradientStandard_Pressed As New Resco.Drawing.GradientColor(Color.DarkOrange, Color.DarkRed, Resco.Drawing.FillDirection.Vertical)

    ''' <summary>
    ''' Two fixed colors: black for the ALT coordinates and red for the NEU coordinates.
    ''' </summary>
    Public Shared Farbe_Koordinaten_ALT As Color = Color.Black
    Public Shared Farbe_Koordinaten_NEU As Color = Color.Red

#End Region

    ''' <summary>
    ''' Unlike the TCP/IP, Funk and long-range interfaces below, the serial and Bluetooth interfaces
    ''' are created eagerly at type initialization and declared WithEvents, so event handlers in
    ''' this class can be attached with Handles clauses.
    ''' </summary>
    Public Shared WithEvents Schnittstelle_Seriell As New Schnittstellen.Schnittstelle_Seriell

    Public Shared WithEvents Schnittstelle_Bluetooth As New Schnittstellen.Schnittstelle_Bluetooth
    ''' <summary>
    ''' Created on first read and reused afterwards; the Nothing check is not guarded by a lock, so
    ''' two threads reading it for the first time at once could each create an instance.
    ''' </summary>
    Public Shared ReadOnly Property Schnittstelle_TCP_IP() As Schnittstellen.Schnittstelle_TCP_IP
        Get
            If _Schnittstelle_TCP_IP Is Nothing Then _Schnittstelle_TCP_IP = New Schnittstellen.Schnittstelle_TCP_IP
            Return _Schnittstelle_TCP_IP
        End Get
    End Property
    Private Shared _Schnittstelle_TCP_IP As Schnittstellen.Schnittstelle_TCP_IP = Nothing

    ''' <summary>
    ''' Same lazy pattern as Schnittstelle_TCP_IP: the object is built on first access and the
    ''' cached reference is returned from then on.
    ''' </summary>
    Public Shared ReadOnly Property Schnittstelle_Funk() As Schnittstellen.Schnittstelle_Alrinor_Funk_CS10_CS15
        Get
            If _Schnittstelle_Funk Is Nothing Then _Schnittstelle_Funk = New Schnittstellen.Schnittstelle_Alrinor_Funk_CS10_CS15
            Return _Schnittstelle_Funk
        End Get
    End Property
    Private Shared _Schnittstelle_Funk As Schnittstellen.Schnittstelle_Alrinor_Funk_CS10_CS15 = Nothing

    Public Shared ReadOnly Property Schnittstelle_ALRINOR_LongRange_Bluetooth() As Schnittstellen.Schnittstelle_ALRINOR_LongRange_Bluetooth
        Get
            If _Schnittstelle_ALRINOR_LongRange_Bluetooth Is Nothing Then _Schnittstelle_ALRINOR_LongRange_Bluetooth = New Schnittstellen.Schnittstelle_ALRINOR_LongRange_Bluetooth
            Return _Schnittstelle_ALRINOR_LongRange_Bluetooth
        End Get
    End Property
    Private Shared _Schnittstelle_ALRINOR_LongRange_Bluetooth As Schnittstellen.Schnittstelle_ALRINOR_LongRange_Bluetooth = Nothing

    ''' <summary>
    ''' Nothing until a driver is assigned; Tachymeter_automatisch_Einloggen in Projekt_Parameter
    ''' checks this before touching the driver's shared setting.
    ''' </summary>
    Public Shared Tachymetertreiber As Tachymeter.Tachymeter_Basis = Nothing
    Public Shared GPS_Daten_werden_aus_Datei_eingelesen As Boolean = False
    Public Shared GPS_Messung_ist_geöffnet As Boolean = False
    Public Shared Antennendummy_Datei As String = String.Empty
    Public Shared Disto As DistoBasis = Nothing
    Public Shared GPS_Position_aktuell As frmGPS_Messung.PNR_gemittelte_Koordinaten
    Public Shared neuer_Style As Boolean = False
    Public Shared Springe_zu_Neuauswertung As Boolean = False
    Public Shared Startprojektname As String = ""
    Public Shared Antennentest_läuft As Boolean = False
    ''' <summary>
    ''' Both dummy-mode indexes start at 0.
    ''' </summary>
    Public Shared GPS_Dummymodus_Index As Integer = 0
    Public Shared Polar_Dummymodus_Index As Integer = 0

    ''' <summary>
    ''' Always returns an empty string; nothing is computed.
    ''' </summary>
    Public Shared ReadOnly Property Font_x86() As String
        Get
            Return String.Empty
        End Get
    End Property

    ' GPS_Messung 
    Public Shared Property GPS_Antenne() As Global.NorbeTia.GPS.GPS_Antenne_Basis
        Get
            ' The three GPS properties keep no storage of their own; get and set go straight to
            ' NorbeTia.GPS.Globale_Objekte, so a value written through either class is immediately
            ' visible through the other.
            Return Global.NorbeTia.GPS.Globale_Objekte.GPS_Antenne
        End Get
        Set(value As Global.NorbeTia.GPS.GPS_Antenne_Basis)
            Global.NorbeTia.GPS.Globale_Objekte.GPS_Antenne = value
        End Set
    End Property
    Public Shared Property GPS_Internetprofil() As Global.NorbeTia.GPS.Internetprofil
        Get
            Return Global.NorbeTia.GPS.Globale_Objekte.GPS_Internetprofil
        End Get
        Set(value As Global.NorbeTia.GPS.Internetprofil)
            Global.NorbeTia.GPS.Globale_Objekte.GPS_Internetprofil = value
        End Set
    End Property
    Public Shared Property GPS_RTK_Profil() As Global.NorbeTia.GPS.RTK_Profil
        Get
            Return Global.NorbeTia.GPS.Globale_Objekte.GPS_RTK_Profil
        End Get
        Set(value As Global.NorbeTia.GPS.RTK_Profil)
            Global.NorbeTia.GPS.Globale_Objekte.GPS_RTK_Profil = value
        End Set
    End Property

    ''' <summary>
    ''' Raised by the Geo8_Datenaustauschprüfung_aktiv setter.
    ''' </summary>
    Public Shared Event Geo8_Datenaustauschprüfung_aktiv_Changed()
    Private Shared _Geo8_Datenaustauschprüfung_aktiv As Boolean = False
    Public Shared Property Geo8_Datenaustauschprüfung_aktiv() As Boolean
        Get
            Return _Geo8_Datenaustauschprüfung_aktiv
        End Get
        Set(value As Boolean)
            ' The event is raised on every assignment, even when the new value equals the old one,
            ' so handlers may run repeatedly for a no-op change.
            _Geo8_Datenaustauschprüfung_aktiv = value
            RaiseEvent Geo8_Datenaustauschprüfung_aktiv_Changed()
        End Set
    End Property

    ''' <summary>
    ''' Starts empty and is not derived from DatenPfad or any other path property here.
    ''' </summary>
    Public Shared Datenbank_Projekt_Pfad As String = ""

    '----------------------------------------------------
    ' ### Projekt_laden ###

    Public Shared Event Projekt_gewechselt(ByVal Projektname As String)

    ''' <summary>
    ''' Raises Projekt_gewechselt with the current Projektname; set Projektname before calling,
    ''' since the handlers receive the value current at call time.
    ''' </summary>
    Public Shared Sub Projekt_gewechselt_Event_auslösen()
        RaiseEvent Projekt_gewechselt(Projektname)
    End Sub

    ''' <summary>
    ''' Raised by the NeuAuswertung_Anzahl_Punkte_neu_berechnet setter on every assignment.
    ''' </summary>
    Public Shared Event NeuAuswertung_Anzahl_Punkte_neu_berechnet_geändert()

    ''' <summary>
    ''' Shared in-memory collections that start empty; nothing in this class fills or clears them.
    ''' </summary>
    Public Shared Punkte As New List(Of Punkt)
    Public Shared Linien_aus_DB As New List(Of Linie_aus_Datenbank)
    Public Shared Beschriftungen_aus_DB As New List(Of Beschriftung_aus_Datenbank)
    Public Shared Flächen_aus_DB As New List(Of Fläche_aus_Datenbank)

    ' ### Projekt_bearbeiten ###
    ' Filter
    Public Shared Filter_Punkte As New List(Of Punkt)
    ''' <summary>
    ''' Projekt_Parameter.Reset sets this to Nothing, so after a project change readers cannot rely
    ''' on the initial New Punktfilter instance still being there.
    ''' </summary>
    Public Shared Letzter_Ausgeführter_Filter As New Punktfilter
    ' Parameter
    Public Shared Parameter As New Projekt_Parameter

    ''' <summary>
    ''' Nothing until assigned.
    ''' </summary>
    Public Shared Transformationssatz_für_GPS As Transformationssatz = Nothing

#Region "Auswahlhilfe"
    ''' <summary>
    ''' Only data: a record type plus three shared lists.
    ''' </summary>
    Public Class Auswahlhilfe
        Public Class XML_Objekt
            Public Bezeichnung As String = ""
            Public Kennung As String = ""
            Public Zuständige_Stellen As New List(Of String)
        End Class

        ''' <summary>
        ''' Unlike the two lists below, this one is not created here and stays Nothing until
        ''' assigned.
        ''' </summary>
        Public Shared XML_Liste As List(Of Xml.XmlDocument)
        Public Shared XML_Objekt_Listen As New List(Of List(Of XML_Objekt))
        Public Shared XML_letzte_zuständige_Stelle As New List(Of Integer)
    End Class
#End Region

    ''' <summary>
    ''' Each set stores the value and then raises
    ''' NeuAuswertung_Anzahl_Punkte_neu_berechnet_geändert, even when the value did not change.
    ''' </summary>
    Public Shared Property NeuAuswertung_Anzahl_Punkte_neu_berechnet() As Integer
        Get
            Return _NeuAuswertung_Anzahl_Punkte_neu_berechnet
        End Get
        Set(value As Integer)
            _NeuAuswertung_Anzahl_Punkte_neu_berechnet = value
            RaiseEvent NeuAuswertung_Anzahl_Punkte_neu_berechnet_geändert()
        End Set
    End Property
    '----------------------------------------------------

#Region "Port-Verbindungen"
    ''' <summary>
    ''' Backing field for NeuAuswertung_Anzahl_Punkte_neu_berechnet; writing it directly skips the
    ''' change event.
    ''' </summary>
    Private Shared _NeuAuswertung_Anzahl_Punkte_neu_berechnet As Integer

#End Region

#Region "Formulare"
    ''' <summary>
    ''' Shared references to form instances; declared without initializers, so each is Nothing until
    ''' assigned.
    ''' </summary>
    Public Shared myfrmMain As frmMain
    Public Shared myfrmPunktBearbeitung As frmPunktbearbeitung
    Public Shared myfrmPunktÜbersicht As frmPunktübersicht
    Public Shared myfrmParameter As frmParameter
    Public Shared myfrmParameter_Bluetooth As frmParameter_Bluetooth

    ' ### Projekt_bearbeiten ###
    Public Shared myfrmPunktmatrix As frmPunktmatrix
    Public Shared myfrmFilter As frmFilter
    Public Shared myfrmOrthogonaleKleinpunkte As frmOrthogonale_Kleinpunkte

    Public Shared myfrmAuswahlhilfe As frmAuswahlhilfe
    Public Shared myfrmAlrinorParameter As System.Windows.Forms.Form
    Public Shared myfrmGeradenParallelenSchnitt As frmGeraden_Parallelen_Schnitt
    Public Shared myfrmKreisParallelenschnitt As frmKreis_Geraden_Schnitt
    Public Shared myfrmBogenschnitt As frmBogenschnitt
    Public Shared myfrmBogenberechnung As frmBogenberechnung
    Public Shared myfrmStreckenberechnung As frmStreckenberechnung
    Public Shared myfrmFlächenberechnung As frmFlächenberechnung
    Public Shared myfrmPolarPunktBerechnung As frmPolarpunktberechnung
    Public Shared myfrmPolarPunktBerechnung_Orientierung As frmPolarpunktberechnung_Orientierung
    Public Shared myfrmMesswerteEditieren As frmMesswerte_Editieren
    Public Shared myfrmDatenaustausch As frmDatenaustausch
    Public Shared myfrmTransformation As frmTransformation

    Public Shared myfrmDreiecksberechnung As frmDreiecksberechnung

    Public Shared myfrmGPSMessung As frmGPS_Messung
    Public Shared myfrmGPSMessung_Referenzhöhen As frmGPS_Messung_Referenzhöhen
    Public Shared myfrmGPSMessung_Mittelung As frmGPS_Messung_Mittelung
    Public Shared myfrmMittelung As frmMittelung
#End Region
    Public Shared myfrmMeßstapel As frmMeßstapel
    Public Shared myfrmTaschenrechner As frmTaschenrechner

#Region "Projekt_laden"
    ''' <summary>
    ''' Directory of the executing assembly, computed once and cached; every other path property
    ''' below is built from it directly or indirectly.
    ''' </summary>
    Public Shared ReadOnly Property ProgrammPfad() As String
        Get
            If _ProgrammPfad_CACHE IsNot Nothing Then Return _ProgrammPfad_CACHE
            Dim Pfad As String = System.IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
            _ProgrammPfad_CACHE = Pfad
            Return Pfad
        End Get
    End Property
    Private Shared _ProgrammPfad_CACHE As String

    ''' <summary>
    ''' Path.Combine with "Export\" gives a path ending in a backslash, for example ProgrammPfad
    ''' plus "Export\". The folder is created on the first read only; because the path is cached, a
    ''' folder deleted later is not recreated by this property.
    ''' </summary>
    Public Shared ReadOnly Property ExportPfad() As String
        Get
            If _ExportPfad_CACHE IsNot Nothing Then Return _ExportPfad_CACHE
            Dim Pfad As String = System.IO.Path.Combine(ProgrammPfad, "Export\")
            If System.IO.Directory.Exists(Pfad) = False Then System.IO.Directory.CreateDirectory(Pfad)
            _ExportPfad_CACHE = Pfad
            Return Pfad
        End Get
    End Property
    Private Shared _ExportPfad_CACHE As String

    ''' <summary>
    ''' Same build, create and cache pattern as ExportPfad, for the Import subfolder of
    ''' ProgrammPfad.
    ''' </summary>
    Public Shared ReadOnly Property ImportPfad() As String
        Get
            If _ImportPfad_CACHE IsNot Nothing Then Return _ImportPfad_CACHE
            Dim Pfad As String = System.IO.Path.Combine(ProgrammPfad, "Import\")
            If System.IO.Directory.Exists(Pfad) = False Then System.IO.Directory.CreateDirectory(Pfad)
            _ImportPfad_CACHE = Pfad
            Return Pfad
        End Get
    End Property
    Private Shared _ImportPfad_CACHE As String

    ''' <summary>
    ''' Built on ParameterPfad, so the first read also creates and caches the Parameter folder
    ''' before creating Hilfetexte inside it.
    ''' </summary>
    Public Shared ReadOnly Property HilfetextePfad() As String
        Get
            If _HilfetextePfad_CACHE IsNot Nothing Then Return _HilfetextePfad_CACHE
            Dim Pfad As String = System.IO.Path.Combine(ParameterPfad, "Hilfetexte\")
            If System.IO.Directory.Exists(Pfad) = False Then System.IO.Directory.CreateDirectory(Pfad)
            _HilfetextePfad_CACHE = Pfad
            Return Pfad
        End Get
    End Property
    Private Shared _HilfetextePfad_CACHE As String

    ''' <summary>
    ''' Uses ParameterPfad itself with no subfolder, and keeps no cache of its own since
    ''' ParameterPfad is already cached.
    ''' </summary>
    Public Shared ReadOnly Property Undulationstabellenpfad() As String
        Get
            Return ParameterPfad
        End Get
    End Property

    ''' <summary>
    ''' Transformation subfolder of ParameterPfad, created on first read and cached like the others.
    ''' </summary>
    Public Shared ReadOnly Property TransformationsSätzePfad() As String
        Get
            If _TransformationsSätzePfad_CACHE IsNot Nothing Then Return _TransformationsSätzePfad_CACHE
            Dim Pfad As String = System.IO.Path.Combine(ParameterPfad, "Transformation\")
            If System.IO.Directory.Exists(Pfad) = False Then System.IO.Directory.CreateDirectory(Pfad)
            _TransformationsSätzePfad_CACHE = Pfad
            Return Pfad
        End Get
    End Property
    Private Shared _TransformationsSätzePfad_CACHE As String

    ''' <summary>
    ''' Daten subfolder of ProgrammPfad; FotoPfad and Datenbank_Temporär_Pfad both depend on it.
    ''' </summary>
    Public Shared ReadOnly Property DatenPfad() As String
        Get
            If _DatenPfad_CACHE IsNot Nothing Then Return _DatenPfad_CACHE
            Dim Pfad As String = System.IO.Path.Combine(ProgrammPfad, "Daten\")
            If System.IO.Directory.Exists(Pfad) = False Then System.IO.Directory.CreateDirectory(Pfad)
            _DatenPfad_CACHE = Pfad
            Return Pfad
        End Get
    End Property
    Private Shared _DatenPfad_CACHE As String

    ''' <summary>
    ''' Parameter subfolder of ProgrammPfad; the base for HilfetextePfad, TransformationsSätzePfad
    ''' and Undulationstabellenpfad.
    ''' </summary>
    Public Shared ReadOnly Property ParameterPfad() As String
        Get
            If _ParameterPfad_CACHE IsNot Nothing Then Return _ParameterPfad_CACHE
            Dim Pfad As String = System.IO.Path.Combine(ProgrammPfad, "Parameter\")
            If System.IO.Directory.Exists(Pfad) = False Then System.IO.Directory.CreateDirectory(Pfad)
            _ParameterPfad_CACHE = Pfad
            Return Pfad
        End Get
    End Property
    Private Shared _ParameterPfad_CACHE As String

    ''' <summary>
    ''' Fotos nested inside Daten, so the first read may create both folders in turn.
    ''' </summary>
    Public Shared ReadOnly Property FotoPfad() As String
        Get
            If _FotoPfad_CACHE IsNot Nothing Then Return _FotoPfad_CACHE
            Dim Pfad As String = System.IO.Path.Combine(DatenPfad, "Fotos\")
            If System.IO.Directory.Exists(Pfad) = False Then System.IO.Directory.CreateDirectory(Pfad)
            _FotoPfad_CACHE = Pfad
            Return Pfad
        End Get
    End Property
    Private Shared _FotoPfad_CACHE As String

    ''' <summary>
    ''' Not cached: combined on each read from the cached DatenPfad and the current TempDateiname;
    ''' with the default name this is the Daten folder plus "temp_tmp.db".
    ''' </summary>
    Public Shared ReadOnly Property Datenbank_Temporär_Pfad() As String
        Get
            Return System.IO.Path.Combine(DatenPfad, TempDateiname)
        End Get
    End Property

    ''' <summary>
    ''' Stored in the registry rather than the project database, with "|-|" as separator, and read
    ''' on every access without caching. Linienerfassung_Linienarten_in_DB falls back to this list
    ''' when the project has none.
    ''' </summary>
    Public Shared Property Linienerfassung_Standard_Linienarten() As List(Of String)
        Get
            Return Basis.Funktionen.String_zu_Generic_List(Funktionen.RegRead_MIDEVO("Linienerfassung_Einstellungen_Default", "Linienarten", ""), "|-|")
        End Get
        Set(value As List(Of String))
            Funktionen.RegWrite_MIDEVO("Linienerfassung_Einstellungen_Default", "Linienarten", Basis.Funktionen.Generic_List_zu_String(value, "|-|"))
        End Set
    End Property

    ''' <summary>
    ''' Per-project settings stored as key/value pairs in the project database. The usual pattern: a
    ''' private _CACHE field is Nothing until first read, the getter fills it from getParameter with
    ''' a default, and the setter compares against the getter before writing, so unchanged values
    ''' cause no database write.
    ''' </summary>
    Public Class Projekt_Parameter
        ''' <summary>
        ''' In-memory lists; they are not cleared by Reset and are refilled only by the _Laden
        ''' methods or when a lookup finds them empty.
        ''' </summary>
        Public Lagestati As New List(Of Lagestatus)
        Public Höhenstati As New List(Of Höhenstatus)

        ''' <summary>
        ''' Sets every cached parameter string back to Nothing so the next read goes to the database
        ''' again, which is what makes values from a newly opened project show up. Lagestati and
        ''' Höhenstati are left as they are, and it also clears the shared
        ''' Letzter_Ausgeführter_Filter.
        ''' </summary>
        Sub Reset()
            Globale_Objekte.Letzter_Ausgeführter_Filter = Nothing

            _Projekt_erstmalig_in_GEO_geöffnet = Nothing

            _Abb_Vorschrift_CACHE = Nothing
            _Erdradius_CACHE = Nothing
            _GPS_Abweichung_Epochen_max = Nothing
            _GPS_Antennentyp = Nothing
            _GPS_DOP_max = Nothing
            _GPS_DOP_prüfen_CACHE = Nothing
            _GPS_Elevationswinkel = Nothing
            _GPS_Internetzugang = Nothing
            _GPS_KQ_max = Nothing
            _GPS_KQ_prüfen_CACHE = Nothing
            _GPS_Höhenoffset = Nothing
            _GPS_RTK_Profil = Nothing
            _GPS_Schnittstelle = Nothing

            _GPS_Seriennummer_Antenne = Nothing
            _GPS_Messung_beenden = Nothing
            _GPS_Messung_beenden_Epochen = Nothing
            _GPS_Transformationssatz = Nothing
            _höchste_Neupunkt_PNR_bisher = Nothing
            _HST_CACHE = Nothing
            _KMQ_CACHE = Nothing
            _LinExzArt_CACHE = Nothing
            _LST_CACHE = Nothing
            _mittlere_Gel_Höhe_CACHE = Nothing
            _mittlerer_Rechtswert_CACHE = Nothing
            _optionale_LSTs_als_Liste = Nothing
            _optionale_LSTs_CACHE = Nothing
            _PN_Inkrement_CACHE = Nothing
            _Sollwertabsteckung_CACHE = Nothing
            _TachymeterBluetooth_CACHE = Nothing
            _TachymeterFunk_CACHE = Nothing
            _TachymeterFunk_Linknummer_CACHE = Nothing
            _TachymeterFunk_Kanal_CACHE = Nothing
            _TachymeterFunk_NetzwerkID_CACHE = Nothing
            _Tachymeterschnittstelle_CACHE = Nothing
            _TachymeterTCP_IP_CACHE = Nothing
            _Tachymetertyp_CACHE = Nothing
            _Distotyp_CACHE = Nothing
            _TachymeterUSB_CACHE = Nothing
            _TachymeterALRINOR_LongRange_Bluetooth_CACHE = Nothing
            _Vorwahl_BerechnungSpeichern_CACHE = Nothing
            _Vorwahl_Auswertung_Codierung_erster_Standpunkt_örtlich_CACHE = Nothing
            _Vorwahl_Auswertung_MittelungPunktcodes_CACHE = Nothing
            _Punktcode_Kontrollpunkt_anbieten = Nothing
            _Bundesland_CACHE = Nothing

            _Linienerfassung_Linienarten_in_DB_CACHE = Nothing

            _höchste_Neupunkt_PNR_bisher = Nothing
            ' 0 To 8 covers all nine slots of _höchste_Neupunkt_PNR_bisher_je_Objektart, which is
            ' declared with upper bound 8.
            For tmp As Integer = 0 To 8
                _höchste_Neupunkt_PNR_bisher_je_Objektart(tmp) = Nothing
            Next

        End Sub

        ''' <summary>
        ''' Replaces the list reference with whatever getLagestati returns, so callers holding the
        ''' old list keep the old content.
        ''' </summary>
        Public Sub Lagestati_Laden()
            Me.Lagestati = Globale_Objekte.SQL_Datenbankzugriff.getLagestati()
        End Sub

        ''' <summary>
        ''' The delete call with -1 runs first, then the whole in-memory list is written with the
        ''' flag True; both go through the shared database access object and so hit the project
        ''' currently open.
        ''' </summary>
        Public Sub Lagestati_Speichern()
            Globale_Objekte.SQL_Datenbankzugriff.deleteLagestati(-1)
            Globale_Objekte.SQL_Datenbankzugriff.setLagestati(Lagestati, True)
        End Sub

        ''' <summary>
        ''' Same replace-the-reference behaviour as Lagestati_Laden, for height statuses.
        ''' </summary>
        Public Sub Höhenstati_Laden()
            Me.Höhenstati = Globale_Objekte.SQL_Datenbankzugriff.getHöhenstati()
        End Sub

        ''' <summary>
        ''' Same delete-then-write order as Lagestati_Speichern, applied to Höhenstati.
        ''' </summary>
        Public Sub Höhenstati_Speichern()
            Globale_Objekte.SQL_Datenbankzugriff.deleteHöhenstati(-1)
            Globale_Objekte.SQL_Datenbankzugriff.setHöhenstati(Höhenstati, True)
        End Sub

        ''' <summary>
        ''' Stored as "1"/"0" text; a project with no stored value counts as True because the
        ''' default passed to getParameter is "1".
        ''' </summary>
        Public Property Projekt_erstmalig_in_GEO_geöffnet() As Boolean
            Get
                If _Projekt_erstmalig_in_GEO_geöffnet Is Nothing Then _Projekt_erstmalig_in_GEO_geöffnet = SQL_Datenbankzugriff.getParameter("neues_Projekt", "1")
                Return _Projekt_erstmalig_in_GEO_geöffnet = "1"
            End Get
            Set(value As Boolean)
                Dim neuer_Wert As String = If(value = True, "1", "0")
                ' Compares with the raw cache instead of the getter, so before the first read the
                ' cache is Nothing, which VB compares as an empty string, and the value is always
                ' written.
                If _Projekt_erstmalig_in_GEO_geöffnet <> neuer_Wert Then
                    SQL_Datenbankzugriff.setParameter("neues_Projekt", neuer_Wert)
                    _Projekt_erstmalig_in_GEO_geöffnet = neuer_Wert
                End If
            End Set
        End Property
        Private _Projekt_erstmalig_in_GEO_geöffnet As String = Nothing

        ''' <summary>
        ''' Default "Gauß-Krüger" is used only when the project database has no "Vorschrift" entry.
        ''' In the setter the comparison calls this getter, so the first set of a session may load
        ''' the stored value before deciding whether a write is needed.
        ''' </summary>
        Public Property Abb_Vorschrift() As String
            Get
                If _Abb_Vorschrift_CACHE Is Nothing Then _Abb_Vorschrift_CACHE = SQL_Datenbankzugriff.getParameter("Vorschrift", "Gauß-Krüger")
                Return _Abb_Vorschrift_CACHE
            End Get
            Set(value As String)
                If Abb_Vorschrift <> value Then
                    SQL_Datenbankzugriff.setParameter("Vorschrift", value)
                    _Abb_Vorschrift_CACHE = value
                End If
            End Set
        End Property
        Private _Abb_Vorschrift_CACHE As String = Nothing

        ''' <summary>
        ''' Text value with default "0" under key "mittlRechtswert"; callers convert it to a number
        ''' themselves.
        ''' </summary>
        Public Property mittlerer_Rechtswert() As String
            Get
                If _mittlerer_Rechtswert_CACHE Is Nothing Then _mittlerer_Rechtswert_CACHE = SQL_Datenbankzugriff.getParameter("mittlRechtswert", "0")
                Return _mittlerer_Rechtswert_CACHE
            End Get
            Set(value As String)
                If mittlerer_Rechtswert <> value Then
                    SQL_Datenbankzugriff.setParameter("mittlRechtswert", value)
                    _mittlerer_Rechtswert_CACHE = value
                End If
            End Set
        End Property
        Private _mittlerer_Rechtswert_CACHE As String = Nothing

        ''' <summary>
        ''' Text value with default "0" under key "mittlGelHöhe".
        ''' </summary>
        Public Property mittlere_Gel_Höhe() As String
            Get
                If _mittlere_Gel_Höhe_CACHE Is Nothing Then _mittlere_Gel_Höhe_CACHE = SQL_Datenbankzugriff.getParameter("mittlGelHöhe", "0")
                Return _mittlere_Gel_Höhe_CACHE
            End Get
            Set(value As String)
                If mittlere_Gel_Höhe <> value Then
                    SQL_Datenbankzugriff.setParameter("mittlGelHöhe", value)
                    _mittlere_Gel_Höhe_CACHE = value
                End If
            End Set
        End Property
        Private _mittlere_Gel_Höhe_CACHE As String = Nothing

        ''' <summary>
        ''' Default comes from the INI file, so the INI is read only on a cache miss and only used
        ''' when the database has no "Erdradius" entry.
        ''' </summary>
        Public Property Erdradius() As String
            Get
                If _Erdradius_CACHE Is Nothing Then _Erdradius_CACHE = SQL_Datenbankzugriff.getParameter("Erdradius", GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Erdradius))
                Return _Erdradius_CACHE
            End Get
            Set(value As String)
                If Erdradius <> value Then
                    SQL_Datenbankzugriff.setParameter("Erdradius", value)
                    _Erdradius_CACHE = value
                End If
            End Set
        End Property
        Private _Erdradius_CACHE As String = Nothing

        ''' <summary>
        ''' Empty string default. Lagestatus_aktuell matches against this value, so an empty LST
        ''' finds only a Lagestatus whose LST is also empty.
        ''' </summary>
        Public Property LST() As String
            Get
                If _LST_CACHE Is Nothing Then _LST_CACHE = SQL_Datenbankzugriff.getParameter("LST", "")
                Return _LST_CACHE
            End Get
            Set(value As String)
                If LST <> value Then
                    SQL_Datenbankzugriff.setParameter("LST", value)
                    _LST_CACHE = value
                End If
                ' Runs on every assignment, even when the value is unchanged. It reads members of
                ' Lagestatus_aktuell without a null check, so the new LST is expected to name an
                ' entry in Lagestati.
                Lagestatus_aktuell_Faktoren_berechnen()
            End Set
        End Property
        Private _LST_CACHE As String = Nothing

        ''' <summary>
        ''' Copies the current Lagestatus into the shared Formeln.Rechenparameter: the mapping type,
        ''' earth radius, mean easting and mean terrain height, then recomputes the factors. Any
        ''' calculation using Rechenparameter afterwards works with these values.
        ''' </summary>
        Private Sub Lagestatus_aktuell_Faktoren_berechnen()
            With Lagestatus_aktuell
                ' Maps the Lagestatus projection onto the Formeln enum; any value other than GK,
                ' lokal or UTM falls back to lokal, the same as an explicit lokal.
                Select Case .Abbildungsvorschrift
                    Case Lagestatus.Abbildungsvorschriften.GK
                        Formeln.Rechenparameter.Abbildung = Formeln.Rechenparameter.Abbildungen.GaußKrüger
                    Case Lagestatus.Abbildungsvorschriften.lokal
                        Formeln.Rechenparameter.Abbildung = Formeln.Rechenparameter.Abbildungen.lokal
                    Case Lagestatus.Abbildungsvorschriften.UTM
                        Formeln.Rechenparameter.Abbildung = Formeln.Rechenparameter.Abbildungen.UTM
                    Case Else
                        Formeln.Rechenparameter.Abbildung = Formeln.Rechenparameter.Abbildungen.lokal
                End Select

                Formeln.Rechenparameter.Erdradius = .Erdradius
                Formeln.Rechenparameter.MRW = .mittlerer_Rechtswert
                Formeln.Rechenparameter.MGH = .mittlere_Gelände_Höhe

                ' Both switches are forced to True each time, whatever they held before.
                Formeln.Rechenparameter.KooStreckenMRW = True
                Formeln.Rechenparameter.KooStreckenMGH = True

                ' Must stay after the assignments above, because the factors are computed from the
                ' Erdradius, MRW and MGH just set.
                Formeln.Rechenparameter.MFaktorenBerechnen(True)
            End With
        End Sub

        ''' <summary>
        ''' Linear search for the first Lagestatus whose LST equals the LST parameter. Returns
        ''' Nothing if the list is Nothing or no entry matches; an empty list is loaded from the
        ''' database once before searching.
        ''' </summary>
        Public ReadOnly Property Lagestatus_aktuell() As Lagestatus
            Get
                If Lagestati Is Nothing Then
                    Return Nothing
                Else
                    ' Only an empty list triggers a load; a non-empty list that lacks the current
                    ' LST is not reloaded.
                    If Lagestati.Count = 0 Then Lagestati_Laden()

                    For tmp As Integer = 0 To Lagestati.Count - 1
                        If Lagestati(tmp).LST = LST Then Return Lagestati(tmp)
                    Next
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Comma-separated text under key "optionale_LSTs", empty by default.
        ''' </summary>
        Public Property optionale_LSTs() As String
            Get
                If _optionale_LSTs_CACHE Is Nothing Then _optionale_LSTs_CACHE = SQL_Datenbankzugriff.getParameter("optionale_LSTs", "")
                Return _optionale_LSTs_CACHE
            End Get
            Set(value As String)
                If optionale_LSTs <> value Then
                    SQL_Datenbankzugriff.setParameter("optionale_LSTs", value)
                    _optionale_LSTs_CACHE = value
                    ' Drops the parsed list so optionale_LSTs_als_Liste splits the new text on its
                    ' next read.
                    _optionale_LSTs_als_Liste = Nothing
                End If
            End Set
        End Property
        Private _optionale_LSTs_CACHE As String = Nothing
        ''' <summary>
        ''' Parsed form of optionale_LSTs, split on ","; cached until the text changes or Reset
        ''' runs.
        ''' </summary>
        Public ReadOnly Property optionale_LSTs_als_Liste() As List(Of String)
            Get
                ' Reads through the shared Globale_Objekte.Parameter instance, not Me, so on any
                ' other Projekt_Parameter instance this list reflects the shared instance's text.
                If _optionale_LSTs_als_Liste Is Nothing Then _optionale_LSTs_als_Liste = Basis.Funktionen.String_zu_Generic_List(Globale_Objekte.Parameter.optionale_LSTs, ",")
                Return _optionale_LSTs_als_Liste
            End Get
        End Property
        Private _optionale_LSTs_als_Liste As List(Of String) = Nothing

        ''' <summary>
        ''' Height status key, empty by default; Höhenstatus_aktuell matches on it.
        ''' </summary>
        Public Property HST() As String
            Get
                If _HST_CACHE Is Nothing Then _HST_CACHE = SQL_Datenbankzugriff.getParameter("HST", "")
                Return _HST_CACHE
            End Get
            Set(value As String)
                If HST <> value Then
                    SQL_Datenbankzugriff.setParameter("HST", value)
                    _HST_CACHE = value
                End If
            End Set
        End Property
        Private _HST_CACHE As String = Nothing

        ''' <summary>
        ''' Same lookup as Lagestatus_aktuell for heights: Nothing for a Nothing list or no match,
        ''' with a one-time load when the list is empty.
        ''' </summary>
        Public ReadOnly Property Höhenstatus_aktuell() As Höhenstatus
            Get
                If Höhenstati Is Nothing Then Return Nothing
                If Höhenstati.Count = 0 Then Höhenstati_Laden()

                For tmp As Integer = 0 To Höhenstati.Count - 1
                    If Höhenstati(tmp).HST = HST Then Return Höhenstati(tmp)
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Default "-1" when the project has no "KMQ" entry.
        ''' </summary>
        Public Property KMQ() As String
            Get
                If _KMQ_CACHE Is Nothing Then _KMQ_CACHE = SQL_Datenbankzugriff.getParameter("KMQ", "-1")
                Return _KMQ_CACHE
            End Get
            Set(value As String)
                If KMQ <> value Then
                    SQL_Datenbankzugriff.setParameter("KMQ", value)
                    _KMQ_CACHE = value
                End If
            End Set
        End Property
        Private _KMQ_CACHE As String = Nothing

        ''' <summary>
        ''' Default text "kein Disto" when nothing is stored.
        ''' </summary>
        Public Property Distotyp() As String
            Get
                If _Distotyp_CACHE Is Nothing Then _Distotyp_CACHE = SQL_Datenbankzugriff.getParameter("Distotyp", "kein Disto")
                Return _Distotyp_CACHE
            End Get
            Set(value As String)
                If Distotyp <> value Then
                    SQL_Datenbankzugriff.setParameter("Distotyp", value)
                    _Distotyp_CACHE = value
                End If
            End Set
        End Property
        Private _Distotyp_CACHE As String = Nothing

#Region "Tachymeterparameter"
        ''' <summary>
        ''' Default text "manuelle Eingabe" when nothing is stored.
        ''' </summary>
        Public Property Tachymetertyp() As String
            Get
                If _Tachymetertyp_CACHE Is Nothing Then _Tachymetertyp_CACHE = SQL_Datenbankzugriff.getParameter("Tachymetertyp", "manuelle Eingabe")
                Return _Tachymetertyp_CACHE
            End Get
            Set(value As String)
                If Tachymetertyp <> value Then
                    SQL_Datenbankzugriff.setParameter("Tachymetertyp", value)
                    _Tachymetertyp_CACHE = value
                End If
            End Set
        End Property
        Private _Tachymetertyp_CACHE As String = Nothing

        ''' <summary>
        ''' Default port name "COM1"; GPS_Schnittstelle uses the same default under its own key.
        ''' </summary>
        Public Property Tachymeterschnittstelle() As String
            Get
                If _Tachymeterschnittstelle_CACHE Is Nothing Then _Tachymeterschnittstelle_CACHE = SQL_Datenbankzugriff.getParameter("Tachymeterschnittstelle", "COM1")
                Return _Tachymeterschnittstelle_CACHE
            End Get
            Set(value As String)
                If Tachymeterschnittstelle <> value Then
                    SQL_Datenbankzugriff.setParameter("Tachymeterschnittstelle", value)
                    _Tachymeterschnittstelle_CACHE = value
                End If
            End Set
        End Property
        Private _Tachymeterschnittstelle_CACHE As String = Nothing

        ''' <summary>
        ''' The connection-type parameters here and below default to "0" and are stored as text.
        ''' </summary>
        Public Property TachymeterBluetooth() As String
            Get
                If _TachymeterBluetooth_CACHE Is Nothing Then _TachymeterBluetooth_CACHE = SQL_Datenbankzugriff.getParameter("TachymeterBluetooth", "0")
                Return _TachymeterBluetooth_CACHE
            End Get
            Set(value As String)
                If TachymeterBluetooth <> value Then
                    SQL_Datenbankzugriff.setParameter("TachymeterBluetooth", value)
                    _TachymeterBluetooth_CACHE = value
                End If
            End Set
        End Property
        Private _TachymeterBluetooth_CACHE As String = Nothing

        Public Property TachymeterUSB() As String
            Get
                If _TachymeterUSB_CACHE Is Nothing Then _TachymeterUSB_CACHE = SQL_Datenbankzugriff.getParameter("TachymeterUSB", "0")
                Return _TachymeterUSB_CACHE
            End Get
            Set(value As String)
                If TachymeterUSB <> value Then
                    SQL_Datenbankzugriff.setParameter("TachymeterUSB", value)
                    _TachymeterUSB_CACHE = value
                End If
            End Set
        End Property
        Private _TachymeterUSB_CACHE As String = Nothing

        Public Property TachymeterTCP_IP() As String
            Get
                If _TachymeterTCP_IP_CACHE Is Nothing Then _TachymeterTCP_IP_CACHE = SQL_Datenbankzugriff.getParameter("TachymeterTCP_IP", "0")
                Return _TachymeterTCP_IP_CACHE
            End Get
            Set(value As String)
                If TachymeterTCP_IP <> value Then
                    SQL_Datenbankzugriff.setParameter("TachymeterTCP_IP", value)
                    _TachymeterTCP_IP_CACHE = value
                End If
            End Set
        End Property
        Private _TachymeterTCP_IP_CACHE As String = Nothing

        Public Property TachymeterFunk() As String
            Get
                If _TachymeterFunk_CACHE Is Nothing Then _TachymeterFunk_CACHE = SQL_Datenbankzugriff.getParameter("TachymeterFunk", "0")
                Return _TachymeterFunk_CACHE
            End Get
            Set(value As String)
                If TachymeterFunk <> value Then
                    SQL_Datenbankzugriff.setParameter("TachymeterFunk", value)
                    _TachymeterFunk_CACHE = value
                End If
            End Set
        End Property
        Private _TachymeterFunk_CACHE As String = Nothing

        ''' <summary>
        ''' Stored under the database key "TachymeterCTR16", not under the property name; renaming
        ''' the property must keep this key or existing projects lose their value.
        ''' </summary>
        Public Property TachymeterALRINOR_LongRange_Bluetooth() As String
            Get
                If _TachymeterALRINOR_LongRange_Bluetooth_CACHE Is Nothing Then _TachymeterALRINOR_LongRange_Bluetooth_CACHE = SQL_Datenbankzugriff.getParameter("TachymeterCTR16", "0")
                Return _TachymeterALRINOR_LongRange_Bluetooth_CACHE
            End Get
            Set(value As String)
                If TachymeterALRINOR_LongRange_Bluetooth <> value Then
                    SQL_Datenbankzugriff.setParameter("TachymeterCTR16", value)
                    _TachymeterALRINOR_LongRange_Bluetooth_CACHE = value
                End If
            End Set
        End Property
        Private _TachymeterALRINOR_LongRange_Bluetooth_CACHE As String = Nothing

        ''' <summary>
        ''' The three Funk settings default to "0", "1" and "1" respectively.
        ''' </summary>
        Public Property TachymeterFunk_Linknummer() As String
            Get
                If _TachymeterFunk_Linknummer_CACHE Is Nothing Then _TachymeterFunk_Linknummer_CACHE = SQL_Datenbankzugriff.getParameter("TachymeterFunk_Linknummer", "0")
                Return _TachymeterFunk_Linknummer_CACHE
            End Get
            Set(value As String)
                If TachymeterFunk_Linknummer <> value Then
                    SQL_Datenbankzugriff.setParameter("TachymeterFunk_Linknummer", value)
                    _TachymeterFunk_Linknummer_CACHE = value
                End If
            End Set
        End Property
        Private _TachymeterFunk_Linknummer_CACHE As String = Nothing

        Public Property TachymeterFunk_Kanal() As String
            Get
                If _TachymeterFunk_Kanal_CACHE Is Nothing Then _TachymeterFunk_Kanal_CACHE = SQL_Datenbankzugriff.getParameter("TachymeterFunk_Kanal", "1")
                Return _TachymeterFunk_Kanal_CACHE
            End Get
            Set(value As String)
                If TachymeterFunk_Kanal <> value Then
                    SQL_Datenbankzugriff.setParameter("TachymeterFunk_Kanal", value)
                    _TachymeterFunk_Kanal_CACHE = value
                End If
            End Set
        End Property
        Private _TachymeterFunk_Kanal_CACHE As String = Nothing

        Public Property TachymeterFunk_NetzwerkID() As String
            Get
                If _TachymeterFunk_NetzwerkID_CACHE Is Nothing Then _TachymeterFunk_NetzwerkID_CACHE = SQL_Datenbankzugriff.getParameter("TachymeterFunk_NetzwerkID", "1")
                Return _TachymeterFunk_NetzwerkID_CACHE
            End Get
            Set(value As String)
                If TachymeterFunk_NetzwerkID <> value Then
                    SQL_Datenbankzugriff.setParameter("TachymeterFunk_NetzwerkID", value)
                    _TachymeterFunk_NetzwerkID_CACHE = value
                End If
            End Set
        End Property
        Private _TachymeterFunk_NetzwerkID_CACHE As String = Nothing

        ''' <summary>
        ''' Not cached and mixes two stores: the registry value is preferred, the project database
        ''' key "TachymeterCTR16_Device" is read only when the registry entry is empty, and the
        ''' setter writes only to the registry.
        ''' </summary>
        Public Property TachymeterALRINOR_LongRange_Bluetooth_Device() As String
            Get
                Dim LastUsedConn As String = Funktionen.RegRead_MIDEVO("Verbindungen", "CTR16_DeviceName", "")
                If LastUsedConn = String.Empty Then LastUsedConn = SQL_Datenbankzugriff.getParameter("TachymeterCTR16_Device", "")
                Return LastUsedConn
            End Get
            Set(value As String)
                Funktionen.RegWrite_MIDEVO("Verbindungen", "CTR16_DeviceName", value)
            End Set
        End Property

#End Region
#Region "Trafoparameter"
        ''' <summary>
        ''' Default "LExz. schräg", which makes LinExzArt_ist_schräg True for projects without a
        ''' stored value.
        ''' </summary>
        Public Property LinExzArt() As String
            Get
                If _LinExzArt_CACHE Is Nothing Then _LinExzArt_CACHE = SQL_Datenbankzugriff.getParameter("LinExzArt", "LExz. schräg")
                Return _LinExzArt_CACHE
            End Get
            Set(value As String)
                If LinExzArt <> value Then
                    SQL_Datenbankzugriff.setParameter("LinExzArt", value)
                    _LinExzArt_CACHE = value
                End If
            End Set
        End Property
        Private _LinExzArt_CACHE As String = Nothing
        ''' <summary>
        ''' Substring test, so any stored text containing "schräg" counts, for example the default
        ''' "LExz. schräg".
        ''' </summary>
        Public ReadOnly Property LinExzArt_ist_schräg() As Boolean
            Get
                Return LinExzArt.Contains("schräg")
            End Get
        End Property

        ''' <summary>
        ''' Stored as "0" or another text; see Sollwertabsteckung_Interpretiert for how it is read.
        ''' </summary>
        Public Property Sollwertabsteckung() As String
            Get
                If _Sollwertabsteckung_CACHE Is Nothing Then _Sollwertabsteckung_CACHE = SQL_Datenbankzugriff.getParameter("Sollwertabsteckung", "0")
                Return _Sollwertabsteckung_CACHE
            End Get
            Set(value As String)
                If Sollwertabsteckung <> value Then
                    SQL_Datenbankzugriff.setParameter("Sollwertabsteckung", value)
                    _Sollwertabsteckung_CACHE = value
                End If
            End Set
        End Property
        Private _Sollwertabsteckung_CACHE As String = Nothing
        ''' <summary>
        ''' Integer values 0 and 1 line up with the stored text "0" and anything else.
        ''' </summary>
        Public Enum Sollwertabsteckung_mögliche_Werte As Integer
            Hz_anfahren = 0
            Hz_V_anfahren = 1
        End Enum
        ''' <summary>
        ''' Only the exact text "0" gives Hz_anfahren; "1", an empty string or any other text gives
        ''' Hz_V_anfahren.
        ''' </summary>
        Public ReadOnly Property Sollwertabsteckung_Interpretiert() As Sollwertabsteckung_mögliche_Werte
            Get
                If Sollwertabsteckung = "0" Then
                    Return Sollwertabsteckung_mögliche_Werte.Hz_anfahren
                Else
                    Return Sollwertabsteckung_mögliche_Werte.Hz_V_anfahren
                End If
            End Get
        End Property

#End Region
#Region "PNR-Inkrement"
        ''' <summary>
        ''' Default read from the INI PNR increment entry when the database has no "PNInkrement"
        ''' value.
        ''' </summary>
        Public Property PN_Inkrement() As String
            Get
                If _PN_Inkrement_CACHE Is Nothing Then _PN_Inkrement_CACHE = SQL_Datenbankzugriff.getParameter("PNInkrement", GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.PNR_Inkrement))
                Return _PN_Inkrement_CACHE
            End Get
            Set(value As String)
                If PN_Inkrement <> value Then
                    SQL_Datenbankzugriff.setParameter("PNInkrement", value)
                    _PN_Inkrement_CACHE = value
                End If
            End Set
        End Property
        Private _PN_Inkrement_CACHE As String = Nothing
#End Region
#Region "Voreinstellungen"
        ''' <summary>
        ''' Default from the INI entry for Vorwahl_Berechnung when the project has no stored value.
        ''' </summary>
        Public Property Vorwahl_BerechnungSpeichern() As String
            Get
                If _Vorwahl_BerechnungSpeichern_CACHE Is Nothing Then _Vorwahl_BerechnungSpeichern_CACHE = SQL_Datenbankzugriff.getParameter("Vorwahl_BerechnungSpeichern", GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Vorwahl_Berechnung))
                Return _Vorwahl_BerechnungSpeichern_CACHE
            End Get
            Set(value As String)
                If Vorwahl_BerechnungSpeichern <> value Then
                    SQL_Datenbankzugriff.setParameter("Vorwahl_BerechnungSpeichern", value)
                    _Vorwahl_BerechnungSpeichern_CACHE = value
                End If
            End Set
        End Property
        Private _Vorwahl_BerechnungSpeichern_CACHE As String = Nothing
        ''' <summary>
        ''' True exactly when the stored text is "0"; "1", empty or any other text gives False.
        ''' </summary>
        Public ReadOnly Property Vorwahl_BerechnungSpeichern_interpretiert() As Boolean
            Get
                Return Vorwahl_BerechnungSpeichern = "0"
            End Get
        End Property

        ''' <summary>
        ''' Database key is spelled "Codierung_erster_Standpunkt_oertlich" with "oe"; keep that
        ''' spelling when changing this code so stored values are still found.
        ''' </summary>
        Public Property Auswertung_Codierung_erster_Standpunkt_örtlich() As String
            Get
                If _Vorwahl_Auswertung_Codierung_erster_Standpunkt_örtlich_CACHE Is Nothing Then _Vorwahl_Auswertung_Codierung_erster_Standpunkt_örtlich_CACHE = SQL_Datenbankzugriff.getParameter("Codierung_erster_Standpunkt_oertlich", GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Codierung_erster_Standpunkt_örtlich))
                Return _Vorwahl_Auswertung_Codierung_erster_Standpunkt_örtlich_CACHE
            End Get
            Set(value As String)
                If Auswertung_Codierung_erster_Standpunkt_örtlich <> value Then
                    SQL_Datenbankzugriff.setParameter("Codierung_erster_Standpunkt_oertlich", value)
                    _Vorwahl_Auswertung_Codierung_erster_Standpunkt_örtlich_CACHE = value
                End If
            End Set
        End Property
        Private _Vorwahl_Auswertung_Codierung_erster_Standpunkt_örtlich_CACHE As String = Nothing
        ''' <summary>
        ''' True only for the exact text "1".
        ''' </summary>
        Public ReadOnly Property Auswertung_Codierung_erster_Standpunkt_örtlich_interpretiert() As Boolean
            Get
                Return Auswertung_Codierung_erster_Standpunkt_örtlich = "1"
            End Get
        End Property

        ''' <summary>
        ''' Default from the matching INI entry when the project has no stored value.
        ''' </summary>
        Public Property Vorwahl_Auswertung_MittelungPunktcodes() As String
            Get
                If _Vorwahl_Auswertung_MittelungPunktcodes_CACHE Is Nothing Then _Vorwahl_Auswertung_MittelungPunktcodes_CACHE = SQL_Datenbankzugriff.getParameter("Vorwahl_Auswertung_MittelungPunktcodes", GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Vorwahl_Auswertung_MittelungPunktcodes))
                Return _Vorwahl_Auswertung_MittelungPunktcodes_CACHE
            End Get
            Set(value As String)
                If Vorwahl_Auswertung_MittelungPunktcodes <> value Then
                    SQL_Datenbankzugriff.setParameter("Vorwahl_Auswertung_MittelungPunktcodes", value)
                    _Vorwahl_Auswertung_MittelungPunktcodes_CACHE = value
                End If
            End Set
        End Property
        Private _Vorwahl_Auswertung_MittelungPunktcodes_CACHE As String = Nothing
        ''' <summary>
        ''' True only for the exact text "1".
        ''' </summary>
        Public ReadOnly Property Vorwahl_Auswertung_MittelungPunktcodes_interpretiert() As Boolean
            Get
                Return Vorwahl_Auswertung_MittelungPunktcodes = "1"
            End Get
        End Property
#End Region

#Region "GPS-Messung"
        ''' <summary>
        ''' True when the current height status names a non-empty undulation table; False when there
        ''' is no current height status.
        ''' </summary>
        Public ReadOnly Property Geoidundulation_SQLite_anbringen() As Boolean
            Get
                Return Not Geoidundulationstabelle = String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Empty string when Höhenstatus_aktuell is Nothing, otherwise that status's
        ''' Undulationstabelle as stored.
        ''' </summary>
        Public ReadOnly Property Geoidundulationstabelle() As String
            Get
                Dim aktueller_Höhenstatus As Höhenstatus = Höhenstatus_aktuell
                If aktueller_Höhenstatus IsNot Nothing Then
                    Return aktueller_Höhenstatus.Undulationstabelle
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        ''' <summary>
        ''' Registry only, with no project database involvement and no cache, so every read goes to
        ''' the registry.
        ''' </summary>
        Public Property Bluetooth_DeviceAddress_Tachymeter() As Long
            Set(value As Long)
                Funktionen.RegWrite_MIDEVO("Verbindungen", "Bluetooth_DeviceAddress", value)
            End Set
            Get
                ' A non-numeric registry value yields 0 instead of throwing; a numeric one is
                ' converted with CLng.
                Dim Registrywert As String = Funktionen.RegRead_MIDEVO("Verbindungen", "Bluetooth_DeviceAddress", 0)
                If IsNumeric(Registrywert) Then
                    Return CLng(Registrywert)
                Else
                    Return 0
                End If
            End Get
        End Property
        ''' <summary>
        ''' Registry text read on every access, empty string when absent.
        ''' </summary>
        Public Property Bluetooth_DeviceName_Tachymeter() As String
            Set(value As String)
                Funktionen.RegWrite_MIDEVO("Verbindungen", "Bluetooth_DeviceName", value)
            End Set
            Get
                Return Funktionen.RegRead_MIDEVO("Verbindungen", "Bluetooth_DeviceName", String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Same registry pattern as the tachymeter address, under its own key.
        ''' </summary>
        Public Property Bluetooth_DeviceAddress_GPS() As Long
            Set(value As Long)
                Funktionen.RegWrite_MIDEVO("Verbindungen", "Bluetooth_DeviceAddress_GPS", value)
            End Set
            Get
                Dim Registrywert As String = Funktionen.RegRead_MIDEVO("Verbindungen", "Bluetooth_DeviceAddress_GPS", 0)
                If IsNumeric(Registrywert) Then
                    Return CLng(Registrywert)
                Else
                    Return 0
                End If
            End Get
        End Property
        Public Property Bluetooth_DeviceName_GPS() As String
            Set(value As String)
                Funktionen.RegWrite_MIDEVO("Verbindungen", "Bluetooth_DeviceName_GPS", value)
            End Set
            Get
                Return Funktionen.RegRead_MIDEVO("Verbindungen", "Bluetooth_DeviceName_GPS", String.Empty)
            End Get
        End Property
        ''' <summary>
        ''' ULong is not CLS-compliant, hence the attribute; conversion uses CULng after the same
        ''' IsNumeric check, with 0 as fallback.
        ''' </summary>
        <CLSCompliant(False)> Public Property Bluetooth_DeviceAddress_Disto() As ULong
            Set(value As ULong)
                Funktionen.RegWrite_MIDEVO("Verbindungen", "Bluetooth_DeviceAddress_Disto", value)
            End Set
            Get
                Dim Registrywert As String = Funktionen.RegRead_MIDEVO("Verbindungen", "Bluetooth_DeviceAddress_Disto", 0)
                If IsNumeric(Registrywert) Then
                    Return CULng(Registrywert)
                Else
                    Return 0
                End If
            End Get
        End Property
        Public Property Bluetooth_DeviceName_Disto() As String
            Set(value As String)
                Funktionen.RegWrite_MIDEVO("Verbindungen", "Bluetooth_DeviceName_Disto", value)
            End Set
            Get
                Return Funktionen.RegRead_MIDEVO("Verbindungen", "Bluetooth_DeviceName_Disto", String.Empty)
            End Get
        End Property
        ''' <summary>
        ''' The default is derived from the INI setting: nur_Pos becomes "0" and Pos_und_Höhe
        ''' becomes "1". It is used only when the database has no "GPS_KQ_prüfen" entry.
        ''' </summary>
        Public Property GPS_KQ_prüfen() As String
            Get
                If _GPS_KQ_prüfen_CACHE Is Nothing Then
                    Dim Standardwert As String = String.Empty
                    ' INI_Werte_Klasse.GPS_KQ_prüfen only ever returns one of the two enum values,
                    ' so Standardwert always ends up "0" or "1".
                    Select Case INI_Werte_Klasse.GPS_KQ_prüfen
                        Case INI_Werte_Klasse.enum_GPS_KQ_prüfen.nur_Pos
                            Standardwert = "0"
                        Case INI_Werte_Klasse.enum_GPS_KQ_prüfen.Pos_und_Höhe
                            Standardwert = "1"
                    End Select
                    _GPS_KQ_prüfen_CACHE = SQL_Datenbankzugriff.getParameter("GPS_KQ_prüfen", Standardwert)
                End If
                Return _GPS_KQ_prüfen_CACHE
            End Get
            Set(value As String)
                If GPS_KQ_prüfen <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_KQ_prüfen", value)
                    _GPS_KQ_prüfen_CACHE = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Mirrors INI_Werte_Klasse.enum_GPS_KQ_prüfen but is a separate type; the two are not
        ''' interchangeable without conversion.
        ''' </summary>
        Public Enum enum_GPS_KQ_prüfen_interpretiert As Integer
            nur_Pos
            Pos_und_Höhe
        End Enum
        ''' <summary>
        ''' Only "1" means Pos_und_Höhe; any other text, including an empty string, falls back to
        ''' nur_Pos.
        ''' </summary>
        Public ReadOnly Property GPS_KQ_prüfen_interpretiert() As enum_GPS_KQ_prüfen_interpretiert
            Get
                Select Case GPS_KQ_prüfen
                    Case "1" : Return enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
                    Case Else : Return enum_GPS_KQ_prüfen_interpretiert.nur_Pos
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Default follows the INI: HDOP becomes "0", PDOP becomes "1".
        ''' </summary>
        Public Property GPS_DOP_prüfen() As String
            Get
                If _GPS_DOP_prüfen_CACHE Is Nothing Then
                    Dim Standardwert As String = String.Empty
                    Select Case INI_Werte_Klasse.GPS_DOP_prüfen
                        Case INI_Werte_Klasse.enum_GPS_DOP_prüfen.HDOP
                            Standardwert = "0"
                        Case INI_Werte_Klasse.enum_GPS_DOP_prüfen.PDOP
                            Standardwert = "1"
                    End Select
                    _GPS_DOP_prüfen_CACHE = SQL_Datenbankzugriff.getParameter("GPS_DOP_prüfen", Standardwert)
                End If
                Return _GPS_DOP_prüfen_CACHE
            End Get
            Set(value As String)
                If GPS_DOP_prüfen <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_DOP_prüfen", value)
                    _GPS_DOP_prüfen_CACHE = value
                End If
            End Set
        End Property
        Public Enum enum_GPS_DOP_prüfen_interpretiert As Integer
            HDOP
            PDOP
        End Enum
        ''' <summary>
        ''' The fallback here is the opposite of GPS_KQ_prüfen_interpretiert: only "0" means HDOP,
        ''' so an empty or unknown stored value is read as PDOP.
        ''' </summary>
        Public ReadOnly Property GPS_DOP_prüfen_interpretiert() As enum_GPS_DOP_prüfen_interpretiert
            Get
                Select Case GPS_DOP_prüfen
                    Case "0" : Return enum_GPS_DOP_prüfen_interpretiert.HDOP
                    Case Else : Return enum_GPS_DOP_prüfen_interpretiert.PDOP
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Default from the INI entry GPS_KQ_max when the project has none.
        ''' </summary>
        Public Property GPS_KQ_max() As String
            Get
                If _GPS_KQ_max Is Nothing Then _GPS_KQ_max = SQL_Datenbankzugriff.getParameter("GPS_KQ_max", GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_KQ_max))
                Return _GPS_KQ_max
            End Get
            Set(value As String)
                If GPS_KQ_max <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_KQ_max", value)
                    _GPS_KQ_max = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Backing fields for the getters above; Reset clears all three.
        ''' </summary>
        Private _GPS_KQ_max As String = Nothing
        Private _GPS_KQ_prüfen_CACHE As String = Nothing
        Private _GPS_DOP_prüfen_CACHE As String = Nothing

        ''' <summary>
        ''' Default from the INI entry GPS_DOP_max.
        ''' </summary>
        Public Property GPS_DOP_max() As String
            Get
                If _GPS_DOP_max Is Nothing Then _GPS_DOP_max = SQL_Datenbankzugriff.getParameter("GPS_DOP_max", GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_DOP_max))
                Return _GPS_DOP_max
            End Get
            Set(value As String)
                If GPS_DOP_max <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_DOP_max", value)
                    _GPS_DOP_max = value
                End If
            End Set
        End Property
        Private _GPS_DOP_max As String = Nothing
        ''' <summary>
        ''' Default from the INI entry GPS_Abweichung_Epochen_max.
        ''' </summary>
        Public Property GPS_Abweichung_Epochen_max() As String
            Get
                If _GPS_Abweichung_Epochen_max Is Nothing Then _GPS_Abweichung_Epochen_max = SQL_Datenbankzugriff.getParameter("GPS_Abweichung_Epochen_max", GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Abweichung_Epochen_max))
                Return _GPS_Abweichung_Epochen_max
            End Get
            Set(value As String)
                If GPS_Abweichung_Epochen_max <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_Abweichung_Epochen_max", value)
                    _GPS_Abweichung_Epochen_max = value
                End If
            End Set
        End Property
        Private _GPS_Abweichung_Epochen_max As String = Nothing
        ''' <summary>
        ''' The database key is "GPS_Elevationwinkel", spelled differently from the property; keep
        ''' that key when changing this code so stored values stay readable.
        ''' </summary>
        Public Property GPS_Elevationswinkel() As String
            Get
                If _GPS_Elevationswinkel Is Nothing Then _GPS_Elevationswinkel = SQL_Datenbankzugriff.getParameter("GPS_Elevationwinkel", GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Elevationswinkel))
                Return _GPS_Elevationswinkel
            End Get
            Set(value As String)
                If GPS_Elevationswinkel <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_Elevationwinkel", value)
                    _GPS_Elevationswinkel = value
                End If
            End Set
        End Property
        Private _GPS_Elevationswinkel As String = Nothing
        ''' <summary>
        ''' Default from the INI entry GPS_Höhenoffset.
        ''' </summary>
        Public Property GPS_Höhenoffset() As String
            Get
                If _GPS_Höhenoffset Is Nothing Then _GPS_Höhenoffset = SQL_Datenbankzugriff.getParameter("GPS_Höhenoffset", GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Höhenoffset))
                Return _GPS_Höhenoffset
            End Get
            Set(value As String)
                If GPS_Höhenoffset <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_Höhenoffset", value)
                    _GPS_Höhenoffset = value
                End If
            End Set
        End Property
        Private _GPS_Höhenoffset As String = Nothing
        ''' <summary>
        ''' Boolean property over a String cache: the getter relies on VB's implicit
        ''' String-to-Boolean conversion, so the stored text must be "True"/"False" or numeric ("0"
        ''' is False, any other number True); other text throws InvalidCastException. The setter
        ''' stores the Boolean's text form.
        ''' </summary>
        Public Property GPS_Messung_beenden() As Boolean
            Get
                If _GPS_Messung_beenden Is Nothing Then _GPS_Messung_beenden = SQL_Datenbankzugriff.getParameter("GPS_Messung_beenden", GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Messung_automatisch_beenden))
                Return _GPS_Messung_beenden
            End Get
            Set(value As Boolean)
                If GPS_Messung_beenden <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_Messung_beenden", value)
                    _GPS_Messung_beenden = value
                End If
            End Set
        End Property
        Private _GPS_Messung_beenden As String = Nothing

        ''' <summary>
        ''' Default from the INI entry for the automatic-end epoch count.
        ''' </summary>
        Public Property GPS_Messung_beenden_Epochen() As String
            Get
                If _GPS_Messung_beenden_Epochen Is Nothing Then _GPS_Messung_beenden_Epochen = SQL_Datenbankzugriff.getParameter("GPS_Messung_beenden_Epochen", GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Messung_automatisch_beenden_Epochen))
                Return _GPS_Messung_beenden_Epochen
            End Get
            Set(value As String)
                If GPS_Messung_beenden_Epochen <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_Messung_beenden_Epochen", value)
                    _GPS_Messung_beenden_Epochen = value
                End If
            End Set
        End Property
        Private _GPS_Messung_beenden_Epochen As String = Nothing
        ''' <summary>
        ''' Empty string default, so a project without a stored value has no transformation set
        ''' name.
        ''' </summary>
        Public Property GPS_Transformationssatz() As String
            Get
                If _GPS_Transformationssatz Is Nothing Then _GPS_Transformationssatz = SQL_Datenbankzugriff.getParameter("GPS_Transformationssatz", String.Empty)
                Return _GPS_Transformationssatz
            End Get
            Set(value As String)
                If GPS_Transformationssatz <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_Transformationssatz", value)
                    _GPS_Transformationssatz = value
                End If
            End Set
        End Property
        Private _GPS_Transformationssatz As String = Nothing

        ''' <summary>
        ''' Stored under the database key "GPS_Antenne", default "0".
        ''' </summary>
        Public Property GPS_Antennentyp() As String
            Get
                If _GPS_Antennentyp Is Nothing Then _GPS_Antennentyp = SQL_Datenbankzugriff.getParameter("GPS_Antenne", "0")
                Return _GPS_Antennentyp
            End Get
            Set(value As String)
                If GPS_Antennentyp <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_Antenne", value)
                    _GPS_Antennentyp = value
                End If
            End Set
        End Property
        Private _GPS_Antennentyp As String = Nothing
        ''' <summary>
        ''' Default "COM1" when nothing is stored.
        ''' </summary>
        Public Property GPS_Schnittstelle() As String
            Get
                If _GPS_Schnittstelle Is Nothing Then _GPS_Schnittstelle = SQL_Datenbankzugriff.getParameter("GPS_Schnittstelle", "COM1")
                Return _GPS_Schnittstelle
            End Get
            Set(value As String)
                If GPS_Schnittstelle <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_Schnittstelle", value)
                    _GPS_Schnittstelle = value
                End If
            End Set
        End Property
        Private _GPS_Schnittstelle As String = Nothing
        ''' <summary>
        ''' The Internetzugang, RTK_Profil and Seriennummer_Antenne parameters all default to an
        ''' empty string.
        ''' </summary>
        Public Property GPS_Internetzugang() As String
            Get
                If _GPS_Internetzugang Is Nothing Then _GPS_Internetzugang = SQL_Datenbankzugriff.getParameter("GPS_Internetzugang", "")
                Return _GPS_Internetzugang
            End Get
            Set(value As String)
                If GPS_Internetzugang <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_Internetzugang", value)
                    _GPS_Internetzugang = value
                End If
            End Set
        End Property
        Private _GPS_Internetzugang As String = Nothing
        Public Property GPS_RTK_Profil() As String
            Get
                If _GPS_RTK_Profil Is Nothing Then _GPS_RTK_Profil = SQL_Datenbankzugriff.getParameter("GPS_RTK_Profil", "")
                Return _GPS_RTK_Profil
            End Get
            Set(value As String)
                If GPS_RTK_Profil <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_RTK_Profil", value)
                    _GPS_RTK_Profil = value
                End If
            End Set
        End Property
        Private _GPS_RTK_Profil As String = Nothing

        Public Property GPS_Seriennummer_Antenne() As String
            Get
                If _GPS_Seriennummer_Antenne Is Nothing Then _GPS_Seriennummer_Antenne = SQL_Datenbankzugriff.getParameter("GPS_Seriennummer_Antenne", "")
                Return _GPS_Seriennummer_Antenne
            End Get
            Set(value As String)
                If GPS_Seriennummer_Antenne <> value Then
                    SQL_Datenbankzugriff.setParameter("GPS_Seriennummer_Antenne", value)
                    _GPS_Seriennummer_Antenne = value
                End If
            End Set
        End Property
        Private _GPS_Seriennummer_Antenne As String = Nothing
#End Region

        ''' <summary>
        ''' Resolution order: project database, then INI. An INI value of "1" is copied into the
        ''' database so the project keeps it; other INI values are only cached. The result is True
        ''' only when the cached text is "1".
        ''' </summary>
        Public Property Punktcode_Kontrollpunkt_anbieten() As Boolean
            Get
                If _Punktcode_Kontrollpunkt_anbieten Is Nothing Then
                    Dim Parameterwert As String = SQL_Datenbankzugriff.getParameter("Punktcode_Kontrollpunkt", String.Empty)
                    If Parameterwert = String.Empty Then
                        Parameterwert = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Punktcode_Kontrollpunkt_anbieten)
                        ' Only "1" is persisted here; a "0" or empty INI value leaves the database
                        ' key missing, so after Reset the INI is consulted again.
                        If Parameterwert = "1" Then SQL_Datenbankzugriff.setParameter("Punktcode_Kontrollpunkt", "1")
                    End If
                    _Punktcode_Kontrollpunkt_anbieten = Parameterwert
                End If
                Return _Punktcode_Kontrollpunkt_anbieten = "1"
            End Get
            Set(value As Boolean)
                If Punktcode_Kontrollpunkt_anbieten <> value Then
                    SQL_Datenbankzugriff.setParameter("Punktcode_Kontrollpunkt", If(value = True, "1", "0"))
                    _Punktcode_Kontrollpunkt_anbieten = If(value = True, "1", "0")
                End If
            End Set
        End Property
        Private _Punktcode_Kontrollpunkt_anbieten As String = Nothing
        ''' <summary>
        ''' Default from the INI entry Land when the project has no "Bundesland" entry.
        ''' </summary>
        Public Property Bundesland() As String
            Get
                If _Bundesland_CACHE Is Nothing Then _Bundesland_CACHE = SQL_Datenbankzugriff.getParameter("Bundesland", GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Land))
                Return _Bundesland_CACHE
            End Get
            Set(value As String)
                If Bundesland <> value Then
                    SQL_Datenbankzugriff.setParameter("Bundesland", value)
                    _Bundesland_CACHE = value
                End If
            End Set
        End Property
        Private _Bundesland_CACHE As String = Nothing
        ''' <summary>
        ''' Registry only and not cached, defaulting to "1", so it reads True until "0" is written.
        ''' </summary>
        Public Property Tachymeter_automatisch_Einloggen() As Boolean
            Get
                Return Funktionen.RegRead_MIDEVO("Tachymeter", "automatisch_Einloggen", "1") = "1"
            End Get
            Set(value As Boolean)
                Funktionen.RegWrite_MIDEVO("Tachymeter", "automatisch_Einloggen", If(value = True, "1", "0"))
                ' The value is pushed to the shared Tachymeter_Basis setting only when a driver
                ' object exists; otherwise only the registry changes.
                If Globale_Objekte.Tachymetertreiber IsNot Nothing Then Tachymeter.Tachymeter_Basis.automatisch_Einloggen = value
            End Set
        End Property

        ''' <summary>
        ''' Default indexed property for the highest new point number so far. The INI switch, read
        ''' on every access, chooses between nine per-object-type slots and one common value. On a
        ''' miss the lookup goes database, then registry, then "0"; a registry hit is written to the
        ''' database through the setter.
        ''' </summary>
        Default Public Property Höchste_Neupunkt_PNR_bisher(ByVal OA_Index As Integer) As String
            Get
                ' In per-type mode OA_Index must lie between 0 and 8, since it indexes the
                ' nine-slot array directly; outside that range the array access throws.
                If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.PNR_OA_Automatik_verschiedene_Nummernbereiche) = "1" Then
                    If _höchste_Neupunkt_PNR_bisher_je_Objektart(OA_Index) Is Nothing Then
                        Dim PNR_Text As String = SQL_Datenbankzugriff.getParameter("NEU_PNR_" & OA_Index, String.Empty)
                        If PNR_Text = String.Empty Then
                            PNR_Text = Funktionen.RegRead_MIDEVO("Grundeinstellungen_Default", "nächste_PNR_" & OA_Index, String.Empty)

                            If PNR_Text <> String.Empty Then
                                ' Example: OA_Index 3 with no "NEU_PNR_3" in the database and
                                ' registry "nächste_PNR_3" = "120" calls the setter, which stores
                                ' "120" under "NEU_PNR_3", fills slot 3 and returns "120".
                                Höchste_Neupunkt_PNR_bisher(OA_Index) = PNR_Text
                            Else
                                _höchste_Neupunkt_PNR_bisher_je_Objektart(OA_Index) = "0"
                            End If
                        Else
                            _höchste_Neupunkt_PNR_bisher_je_Objektart(OA_Index) = PNR_Text
                        End If
                    End If
                    Return _höchste_Neupunkt_PNR_bisher_je_Objektart(OA_Index)
                Else
                    ' In common mode OA_Index is ignored; the registry fallback always reads
                    ' "nächste_PNR_0", and the value lives under the single key "NEU_PNR".
                    If _höchste_Neupunkt_PNR_bisher Is Nothing Then
                        _höchste_Neupunkt_PNR_bisher = SQL_Datenbankzugriff.getParameter("NEU_PNR", String.Empty)
                        If _höchste_Neupunkt_PNR_bisher = String.Empty Then
                            Dim PNR_Text As String = Funktionen.RegRead_MIDEVO("Grundeinstellungen_Default", "nächste_PNR_0", String.Empty)
                            If PNR_Text <> String.Empty Then
                                ' The cache holds an empty string from the database read above, so
                                ' the setter sees a difference and writes the registry value to
                                ' "NEU_PNR".
                                Höchste_Neupunkt_PNR_bisher(0) = PNR_Text
                            Else
                                _höchste_Neupunkt_PNR_bisher = "0"
                            End If
                        End If
                    End If
                    Return _höchste_Neupunkt_PNR_bisher
                End If

            End Get
            Set(value As String)
                ' The setter reads the INI switch again, so the slot it writes matches the one the
                ' getter reads only while the INI setting stays the same.
                If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.PNR_OA_Automatik_verschiedene_Nummernbereiche) = "1" Then
                    If _höchste_Neupunkt_PNR_bisher_je_Objektart(OA_Index) <> value Then
                        SQL_Datenbankzugriff.setParameter("NEU_PNR_" & OA_Index, value)
                        _höchste_Neupunkt_PNR_bisher_je_Objektart(OA_Index) = value
                    End If
                Else
                    If _höchste_Neupunkt_PNR_bisher <> value Then
                        SQL_Datenbankzugriff.setParameter("NEU_PNR", value)
                        _höchste_Neupunkt_PNR_bisher = value
                    End If
                End If

            End Set
        End Property
        Private _höchste_Neupunkt_PNR_bisher As String = Nothing
        ''' <summary>
        ''' Upper bound 8 gives nine slots, indexes 0 to 8, matching the loop in Reset.
        ''' </summary>
        Private _höchste_Neupunkt_PNR_bisher_je_Objektart(8) As String


        ' Linienerfassung
        Public Property Linienerfassung_Linienarten_in_DB() As List(Of String)
            Get
                ' Splits the stored text on "|-|" and drops entries that are empty or whitespace
                ' only. Example: "Zaun|-||-|Mauer" gives Zaun and Mauer. If nothing remains, the
                ' registry defaults from Linienerfassung_Standard_Linienarten are used, and that
                ' fallback is cached but not written back.
                If _Linienerfassung_Linienarten_in_DB_CACHE Is Nothing Then
                    Dim VorhandeneErfassungslinienarten() As String = Split(SQL_Datenbankzugriff.getParameter("Linienerfassung_Linienarten"), "|-|")
                    _Linienerfassung_Linienarten_in_DB_CACHE = New List(Of String)

                    For Each Linienart As String In VorhandeneErfassungslinienarten
                        If Linienart.Trim = String.Empty Then Continue For
                        _Linienerfassung_Linienarten_in_DB_CACHE.Add(Linienart)
                    Next

                    If _Linienerfassung_Linienarten_in_DB_CACHE.Count = 0 Then
                        _Linienerfassung_Linienarten_in_DB_CACHE.AddRange(Linienerfassung_Standard_Linienarten)
                    End If

                End If
                Return _Linienerfassung_Linienarten_in_DB_CACHE
            End Get
            Set(value As List(Of String))

                Dim Linienarten_Text As String = String.Empty
                ' Always writes, without comparing with the old value. Exactly empty entries are
                ' skipped when joining, but whitespace-only ones are written and are dropped only
                ' when the text is parsed again after Reset.
                For Each Linienart As String In value
                    If Linienart = String.Empty Then Continue For
                    If Linienarten_Text <> String.Empty Then Linienarten_Text += "|-|"
                    Linienarten_Text += Linienart
                Next

                SQL_Datenbankzugriff.setParameter("Linienerfassung_Linienarten", Linienarten_Text)
                ' Caches the caller's list object itself, so later changes to that list show up
                ' here without being saved.
                _Linienerfassung_Linienarten_in_DB_CACHE = value

            End Set
        End Property
        Private _Linienerfassung_Linienarten_in_DB_CACHE As List(Of String) = Nothing

    End Class
#End Region

#Region "Tastaturbelegung"
    ''' <summary>
    ''' Created at type initialization, and its constructor reads the INI file then, so key codes
    ''' reflect the INI content at that moment unless Initialisiere_Tastenbelegung_anhand_INI is
    ''' called again.
    ''' </summary>
    Public Shared Tastaturbelegung As New Tastaturbelegung_Klasse()
    Public Class Tastaturbelegung_Klasse
        Public Taste_TAB As Windows.Forms.Keys
        Public Taste_SCROLLLOCK As Windows.Forms.Keys
        Public Taste_F1 As Windows.Forms.Keys
        Public Taste_F2 As Windows.Forms.Keys
        Public Taste_F3 As Windows.Forms.Keys
        Public Taste_F4 As Windows.Forms.Keys
        Public Taste_F5 As Windows.Forms.Keys
        Public Taste_F6 As Windows.Forms.Keys
        Public Taste_F7 As Windows.Forms.Keys
        Public Taste_F8 As Windows.Forms.Keys
        Public Taste_F9 As Windows.Forms.Keys
        Public Taste_F10 As Windows.Forms.Keys
        Public Taste_F11 As Windows.Forms.Keys
        Public Taste_F12 As Windows.Forms.Keys

        Public Sub New()
            Initialisiere_Tastenbelegung_anhand_INI()
        End Sub

        ''' <summary>
        ''' Maps raw codes 234 to 244 onto Keys.F2 to Keys.F12, for example 240 becomes Keys.F8.
        ''' Code 233 becomes F1 except on the two listed device types, where it is returned
        ''' unchanged; every other code passes through as is.
        ''' </summary>
        Public Function Bereinige_Keycode(ByVal Code As Integer) As Windows.Forms.Keys
            Select Case Code
                ' On the PDA and Android types the raw 233 is kept, so on those devices it is not
                ' treated as F1 here.
                Case 233 ' F1 PPC
                    Select Case Platforminfo.Platforminfo.Gerätetyp
                        Case Platforminfo.Platforminfo.mögliche_Gerätetypen.PDA_XScale_PXA270_ARM_Mobile6, Platforminfo.Platforminfo.mögliche_Gerätetypen.Android_mind_1_5
                            Return Code
                        Case Else : Return Windows.Forms.Keys.F1
                    End Select
                Case 234 : Return Windows.Forms.Keys.F2
                Case 235 : Return Windows.Forms.Keys.F3
                Case 236 : Return Windows.Forms.Keys.F4
                Case 237 : Return Windows.Forms.Keys.F5
                Case 238 : Return Windows.Forms.Keys.F6
                Case 239 : Return Windows.Forms.Keys.F7
                Case 240 : Return Windows.Forms.Keys.F8
                Case 241 : Return Windows.Forms.Keys.F9
                Case 242 : Return Windows.Forms.Keys.F10
                Case 243 : Return Windows.Forms.Keys.F11
                Case 244 : Return Windows.Forms.Keys.F12
                Case Else : Return Code
            End Select
        End Function

        ''' <summary>
        ''' Each key is read separately in its own Try block, so one bad INI entry only drops that
        ''' key to its fixed default and the others still load. An empty or non-numeric entry makes
        ''' Convert.ToInt32 throw and leads to the fallback.
        ''' </summary>
        Public Sub Initialisiere_Tastenbelegung_anhand_INI()
            Try
                ' Taste_TAB is not read from the INI; it is always set to a constant key code.
                Taste_TAB = 122 ' Windows.Forms.Keys.F11
            Catch ex As Exception
                Taste_TAB = Windows.Forms.Keys.Tab
            End Try
            Try
                ' The INI text is converted to an Integer and stored as a Keys value, so any
                ' number is accepted, even one that matches no named key.
                Taste_SCROLLLOCK = Convert.ToInt32(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Taste_SCROLLLOCK))
            Catch ex As Exception
                Taste_SCROLLLOCK = 145 ' Windows.Forms.Keys.Scroll
            End Try
            Try
                Taste_F1 = Convert.ToInt32(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Taste_F1))
            Catch ex As Exception
                Taste_F1 = 112 ' Windows.Forms.Keys.F1
            End Try
            Try
                Taste_F2 = Convert.ToInt32(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Taste_F2))
            Catch ex As Exception
                Taste_F2 = 113 ' Windows.Forms.Keys.F2
            End Try
            Try
                Taste_F3 = Convert.ToInt32(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Taste_F3))
            Catch ex As Exception
                Taste_F3 = 114 ' Windows.Forms.Keys.F3
            End Try
            Try
                Taste_F4 = Convert.ToInt32(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Taste_F4))
            Catch ex As Exception
                Taste_F4 = 115 ' Windows.Forms.Keys.F4
            End Try
            Try
                Taste_F5 = Convert.ToInt32(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Taste_F5))
            Catch ex As Exception
                Taste_F5 = 116 ' Windows.Forms.Keys.F5
            End Try
            Try
                Taste_F6 = Convert.ToInt32(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Taste_F6))
            Catch ex As Exception
                Taste_F6 = 117 ' Windows.Forms.Keys.F6
            End Try
            Try
                Taste_F7 = Convert.ToInt32(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Taste_F7))
            Catch ex As Exception
                Taste_F7 = 118 ' Windows.Forms.Keys.F7
            End Try
            Try
                Taste_F8 = Convert.ToInt32(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Taste_F8))
            Catch ex As Exception
                Taste_F8 = 119 ' Windows.Forms.Keys.F8
            End Try
            Try
                Taste_F9 = Convert.ToInt32(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Taste_F9))
            Catch ex As Exception
                Taste_F9 = 120 ' Windows.Forms.Keys.F9
            End Try
            Try
                Taste_F10 = Convert.ToInt32(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Taste_F10))
            Catch ex As Exception
                Taste_F10 = 121 ' Windows.Forms.Keys.F10
            End Try
            Try
                Taste_F11 = Convert.ToInt32(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Taste_F11))
            Catch ex As Exception
                Taste_F11 = 122 ' Windows.Forms.Keys.F11
            End Try
            Try
                Taste_F12 = Convert.ToInt32(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Taste_F12))
            Catch ex As Exception
                Taste_F12 = 123 ' Windows.Forms.Keys.F12
            End Try
        End Sub
    End Class
#End Region


    ''' <summary>
    ''' Shared instance needed for the instance properties Bildschirmtastatur_anzeigen and
    ''' Liniensortierung; the Shared properties of the class are reached without it.
    ''' </summary>
    Public Shared INI_Werte As New INI_Werte_Klasse()

    Public Class INI_Werte_Klasse

        ''' <summary>
        ''' Only the four listed baud rates are accepted after trimming; anything else, including an
        ''' empty entry, yields 9600. The accepted text is converted to the Integer return value
        ''' implicitly.
        ''' </summary>
        Public Shared ReadOnly Property TPS1100_BR() As Integer
            Get
                Dim INI_Wert As String = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.TPS1100_BR).Trim
                Select Case INI_Wert
                    Case "2400", "4800", "9600", "19200"
                        Return INI_Wert
                    Case Else
                        Return 9600
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Accepts only "0", "1" or "2" after trimming; any other entry yields 0.
        ''' </summary>
        Public Shared ReadOnly Property TrafoRestVertArt() As Integer
            Get
                Dim INI_Wert As String = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Trafo_RestVertArt).Trim
                Select Case INI_Wert
                    Case "0", "1", "2"
                        Return INI_Wert
                    Case Else
                        Return 0
                End Select
            End Get
        End Property

        Public Enum enum_GPS_KQ_prüfen As Integer
            nur_Pos
            Pos_und_Höhe
        End Enum
        ''' <summary>
        ''' Not cached: reads the INI on each access. Only the exact text "nur Pos." gives nur_Pos;
        ''' everything else, including an empty entry, gives Pos_und_Höhe. The setter writes the
        ''' matching text back, so a value that is written reads back unchanged.
        ''' </summary>
        Public Shared Property GPS_KQ_prüfen() As enum_GPS_KQ_prüfen
            Get
                Select Case GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_KQ_prüfen).Trim
                    Case "nur Pos." : Return enum_GPS_KQ_prüfen.nur_Pos
                    Case Else : Return enum_GPS_KQ_prüfen.Pos_und_Höhe
                End Select
            End Get
            Set(ByVal value As enum_GPS_KQ_prüfen)
                Dim INI_Wert As String
                Select Case value
                    Case enum_GPS_KQ_prüfen.nur_Pos : INI_Wert = "nur Pos."
                    Case Else : INI_Wert = "Pos. + Höhe"
                End Select
                GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.GPS_KQ_prüfen, INI_Wert)
            End Set
        End Property

        Public Enum enum_GPS_DOP_prüfen As Integer
            HDOP
            PDOP
        End Enum
        ''' <summary>
        ''' Only "PDOP" gives PDOP; any other entry, including an empty one, gives HDOP. The setter
        ''' writes "PDOP" or "HDOP", so written values read back unchanged.
        ''' </summary>
        Public Shared Property GPS_DOP_prüfen() As enum_GPS_DOP_prüfen
            Get
                Select Case GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_DOP_prüfen).Trim
                    Case "PDOP" : Return enum_GPS_DOP_prüfen.PDOP
                    Case Else : Return enum_GPS_DOP_prüfen.HDOP
                End Select
            End Get
            Set(ByVal value As enum_GPS_DOP_prüfen)
                Dim INI_Wert As String
                Select Case value
                    Case enum_GPS_DOP_prüfen.PDOP : INI_Wert = "PDOP"
                    Case Else : INI_Wert = "HDOP"
                End Select
                GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.GPS_DOP_prüfen, INI_Wert)
            End Set
        End Property

        Public Enum enum_Bildschirmtastatur_anzeigen As Integer
            keine
            nur_Textfelder
            alle_Felder
        End Enum

        ''' <summary>
        ''' The INI is read once per instance and kept, so a later INI change is not seen through
        ''' this instance. "1" and "2" select the two display modes; anything else means keine.
        ''' </summary>
        Public ReadOnly Property Bildschirmtastatur_anzeigen() As enum_Bildschirmtastatur_anzeigen
            Get
                If _Bildschirmtastatur_anzeigen Is Nothing Then
                    _Bildschirmtastatur_anzeigen = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Bildschirmtastatur_anzeigen)
                End If
                Select Case _Bildschirmtastatur_anzeigen
                    Case "1" : Return enum_Bildschirmtastatur_anzeigen.nur_Textfelder
                    Case "2" : Return enum_Bildschirmtastatur_anzeigen.alle_Felder
                    Case Else : Return enum_Bildschirmtastatur_anzeigen.keine
                End Select
            End Get
        End Property
        Public Enum enum_Liniensortierung As Integer
            keine
            aufsteigend_anhand_Ebene
            absteigend_anhand_Ebene
        End Enum

        ''' <summary>
        ''' Same read-once caching as Bildschirmtastatur_anzeigen: "1" sorts ascending by layer, "2"
        ''' descending, anything else means no sorting.
        ''' </summary>
        Public ReadOnly Property Liniensortierung() As enum_Liniensortierung
            Get
                If _Liniensortierung Is Nothing Then
                    _Liniensortierung = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Grafik_Liniensortierung)
                End If
                Select Case _Liniensortierung
                    Case "1" : Return enum_Liniensortierung.aufsteigend_anhand_Ebene
                    Case "2" : Return enum_Liniensortierung.absteigend_anhand_Ebene
                    Case Else : Return enum_Liniensortierung.keine
                End Select
            End Get
        End Property
        Private _Bildschirmtastatur_anzeigen As String = Nothing
        Private _Liniensortierung As String = Nothing

    End Class


#Region "Detaillierte Punktübersicht"
    Private Shared _Detailview_Hintergrundfarbe As Color
    ''' <summary>
    ''' A Color field starts as Color.Empty, so the first read fills it; a color from FromArgb is
    ''' never IsEmpty, so later reads return the stored value directly.
    ''' </summary>
    Public Shared ReadOnly Property Detailview_Hintergrundfarbe() As Color
        Get
            If _Detailview_Hintergrundfarbe.IsEmpty Then
                _Detailview_Hintergrundfarbe = Color.FromArgb(234, 234, 234)
            End If
            Return _Detailview_Hintergrundfarbe
        End Get
    End Property

    Private Shared _ImageButton_Hintergrundfarbe As Color
    ''' <summary>
    ''' Same lazy fill as Detailview_Hintergrundfarbe, with a darker grey of RGB 190,190,190.
    ''' </summary>
    Public Shared ReadOnly Property ImageButton_Hintergrundfarbe() As Color
        Get
            If _ImageButton_Hintergrundfarbe.IsEmpty Then
                _ImageButton_Hintergrundfarbe = Color.FromArgb(190, 190, 190)
            End If
            Return _ImageButton_Hintergrundfarbe
        End Get
    End Property
#End Region

End Class
