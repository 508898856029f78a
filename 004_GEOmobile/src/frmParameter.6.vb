' Loads the surveying project's settings into the parameter form's controls and writes them back
' to Globale_Objekte.Parameter inside a database transaction. Laden builds the interface,
' instrument-type, status and profile lists, then selects the stored values; Speichern reads the
' controls back and calls Speichern_GNSS for the GNSS part. The GNSS thresholds travel through
' private fields that Laden fills and Speichern_GNSS writes back. Position and height status lists
' come from cached XML plus the statuses found in the project's points. Two handlers keep focus
' and the selected status consistent after a selection dialog closes or the position status
' changes.
Imports Resco.Controls
Imports Resco.Controls.CommonControls
Imports Resco.Controls.OutlookControls
Imports NorbeTia.GPS
Imports NorbeTia.Tachymeter
Imports System.Collections.Generic

Partial Public Class frmParameter
    Inherits MideVo_Controls.Form

#Region "Private Sub Laden(), Speichern(), Speichern_GNSS()"

    ''' <summary>
    ''' Fills every list before selecting anything, because Combobox_FindeWert and SelectedItem can
    ''' only pick entries that already exist. Stored values are applied after the lists are built.
    ''' </summary>
    Private Sub Laden()

        Dim COM_Portnamen() As String

        Dim strLST, strHST As String

        ' The same COM port names feed both the total station and the GNSS interface lists, so
        ' both show identical port entries first.
        COM_Portnamen = Funktionen.COM_Ports

        'Schnittstellennamen für GNSS-Empfänger
        With cmbTachymeterSchnittstelle
            .Clear()
            ' The interface item is re-enabled on every load, whatever state it was left in
            ' before.
            DirectCast(cmbTachymeterSchnittstelle, DetailView.Item).Enabled = True
        End With
        cmbGNSS_Schnittstelle.Clear()

        ' With no COM ports reported, both lists start directly with the fixed interface entries
        ' below.
        If Not COM_Portnamen Is Nothing Then
            For Comport_Index As Integer = 0 To COM_Portnamen.Length - 1
                cmbTachymeterSchnittstelle.Add(COM_Portnamen(Comport_Index))
                cmbGNSS_Schnittstelle.Add(COM_Portnamen(Comport_Index))
            Next
        End If

        ' Fixed entries follow the ports in this order: radio, TCP/IP, Bluetooth, the optional
        ' long-range Bluetooth entry, and USB. Speichern compares the selected text against these
        ' same constants to set the interface flags.
        cmbTachymeterSchnittstelle.Add(Text_Funk)
        cmbTachymeterSchnittstelle.Add(Text_TCP_IP)
        cmbTachymeterSchnittstelle.Add(Text_Bluetooth)
        ' The long-range entry exists only on devices that report support for it. A stored
        ' long-range setting on other devices finds no match, so index 0 stays selected.
        If Softlock.Geräteinformationen.unterstützt_Alrinor_Radiohandle_LongRangeBT Then
            cmbTachymeterSchnittstelle.Add(Text_ALRINOR_LongRange_Bluetooth)
        End If
        cmbTachymeterSchnittstelle.Add(Text_USB)

        cmbTachymeterSchnittstelle.SelectedIndex = 0

        ' The GNSS receiver offers only the COM ports plus Bluetooth; it has no radio, TCP/IP or
        ' USB entries.
        cmbGNSS_Schnittstelle.Add(Text_Bluetooth)
        cmbGNSS_Schnittstelle.SelectedIndex = 0

        'Tachymetertypen laden
        cmbTachymetertyp.Clear()
        ' Every value of eTachymetertypen is walked, and its display name becomes a list entry.
        Dim Tachymetertypen() As [Enum] = OpenNETCF.Enum2.GetValues(GetType(Tachymeter_Basis.eTachymetertypen))
        For Typ_Index As Integer = 0 To Tachymetertypen.Length - 1
            ' A type is skipped when its display name is empty or already listed, so each name
            ' appears once. The IndexOf check searches the items added so far.
            If Tachymeter_Basis.getTachymetername(CType(Tachymetertypen(Typ_Index), Tachymeter_Basis.eTachymetertypen)) = "" OrElse Array.IndexOf(DirectCast(cmbTachymetertyp.Items, Object()), Tachymeter_Basis.getTachymetername(CType(Tachymetertypen(Typ_Index), Tachymeter_Basis.eTachymetertypen))) >= 0 Then Continue For ' Enum2 also lists aliases
            cmbTachymetertyp.Add(Tachymeter_Basis.getTachymetername(CType(Tachymetertypen(Typ_Index), Tachymeter_Basis.eTachymetertypen)))
        Next

        cmbDistotyp.Clear()
        ' The distance meter list holds a single entry, the name returned for eDistotypen.kein.
        cmbDistotyp.Add(DistoBasis.getDistoname(DistoBasis.eDistotypen.kein))

        ' The form stays disabled while the controls are filled, and is enabled again at the end
        ' of this method.
        Me.Enabled = False

        'Wenn die PNR-Nummernbereiche an verschiedenen Stellen liegen,  werden sie beim Einrichten des Projekts festgelegt und müssen nicht Parameter_Öffnen eingestellt werden

        If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.PNR_OA_Automatik_verschiedene_Nummernbereiche) = "1" Then
            ' The nine object-type number ranges are cached in _nächste_PNR_zu_Objektart.
            ' Speichern writes all nine back with the flag set to True, while reading here passes
            ' False.
            For i As Integer = 0 To 8
                'Lesen der aktuellen Nummernkreise für die 9 wichtigsten Objektarten
                _nächste_PNR_zu_Objektart(i) = Funktionen.PNR_Inkrement(Globale_Objekte.Parameter(i), False, 0D)
            Next
            'cmbPNR_als_nächstes ist gewählt und Event löst aus, das die cmbPNR_als_nächstes verstellt
            cmbPNR_als_nächstes.SelectedIndex = 8
            ' Selecting index 8 first makes the switch to 0 a real change, so the change handler
            ' runs for the first object type even if 0 was already selected.
            cmbPNR_als_nächstes.SelectedIndex = 0
        Else
            'Auf richtigen Nummernkreis stellen
            DirectCast(txtPNR_als_nächstes, DetailView.Item).Text = Funktionen.PNR_Inkrement(Globale_Objekte.Parameter(0), False, 0D)
        End If

        ' A stored increment of "0" is replaced by "1" in the parameters themselves before it is
        ' displayed, so the form never shows an increment of zero.
        If Globale_Objekte.Parameter.PN_Inkrement = "0" Then Globale_Objekte.Parameter.PN_Inkrement = "1"
        txtPNInkrement.Value = Globale_Objekte.Parameter.PN_Inkrement

        cmbSpeichernVorwahl.SelectedIndex = Globale_Objekte.Parameter.Vorwahl_BerechnungSpeichern

        Funktionen.Combobox_FindeWert(cmbBundesland, Globale_Objekte.Parameter.Bundesland)

        chkErsterStandpunktÖrtlich_Codierung_auswerten.Checked = Globale_Objekte.Parameter.Auswertung_Codierung_erster_Standpunkt_örtlich_interpretiert

        ' The GNSS thresholds are held in private fields between loading and saving.
        ' Speichern_GNSS writes these fields back unchanged, so any edit to them must happen in
        ' between.
        _KQ_Prüfen = CInt(Globale_Objekte.Parameter.GPS_KQ_prüfen)
        _KQ_Grenzwert = CDbl(Globale_Objekte.Parameter.GPS_KQ_max)
        _DOP_Prüfen = CInt(Globale_Objekte.Parameter.GPS_DOP_prüfen)
        _DOP_Grenzwert = CDbl(Globale_Objekte.Parameter.GPS_DOP_max)
        _Epochen_Grenzwert = CDbl(Globale_Objekte.Parameter.GPS_Abweichung_Epochen_max)
        _Elevationswinkel = CInt(Globale_Objekte.Parameter.GPS_Elevationswinkel)
        _Höhenoffset = CDbl(Globale_Objekte.Parameter.GPS_Höhenoffset)
        _Messung_automatisch_beenden = Globale_Objekte.Parameter.GPS_Messung_beenden
        _Messung_automatisch_beenden_Epochen = CInt(Globale_Objekte.Parameter.GPS_Messung_beenden_Epochen)

        _Transformationssatz = Globale_Objekte.Parameter.GPS_Transformationssatz

        DirectCast(txtGNSS_Seriennummer, DetailView.Item).Text = Globale_Objekte.Parameter.GPS_Seriennummer_Antenne
        ' Index 0 is selected first so the combo has a defined entry before Combobox_FindeWert
        ' looks for the stored antenna type. The same pattern repeats for the other combos below.
        cmbGNSS_Antenne.SelectedIndex = 0
        Funktionen.Combobox_FindeWert(cmbGNSS_Antenne, Globale_Objekte.Parameter.GPS_Antennentyp)
        cmbGNSS_Schnittstelle.SelectedIndex = 0
        Funktionen.Combobox_FindeWert(cmbGNSS_Schnittstelle, Globale_Objekte.Parameter.GPS_Schnittstelle)

        ' Profiles are kept in _Internetprofile in the same order as the combo entries.
        ' Speichern_GNSS relies on that order when it maps SelectedIndex back to a profile.
        _Internetprofile = Internetprofil.Internetprofile_aus_INI_laden()
        Internetprofile_auflisten()
        ' SelectedIndex is only set when profiles exist, because index 0 is invalid on an empty
        ' list.
        If cmbGNSS_Internetzugang.Items.Length > 0 Then cmbGNSS_Internetzugang.SelectedIndex = 0
        Funktionen.Combobox_FindeWert(cmbGNSS_Internetzugang, Globale_Objekte.Parameter.GPS_Internetzugang)

        _RTK_Profile = RTK_Profil.RTK_Profile_aus_INI_laden
        RTK_Profile_auflisten()
        If cmbGNSS_RTK_Profil.Items.Length > 0 Then cmbGNSS_RTK_Profil.SelectedIndex = 0
        Funktionen.Combobox_FindeWert(cmbGNSS_RTK_Profil, Globale_Objekte.Parameter.GPS_RTK_Profil)

        cmbVorschrift.SelectedItem = Globale_Objekte.Parameter.Abb_Vorschrift
        txtmittlRechtswert.Value = Globale_Objekte.Parameter.mittlerer_Rechtswert
        txtmittlGelHöhe.Value = Globale_Objekte.Parameter.mittlere_Gel_Höhe
        txtErdradius.Value = Globale_Objekte.Parameter.Erdradius
        CType(txtKMQ, DetailView.Item).Value = Globale_Objekte.Parameter.KMQ
        cmbLinExzArt.SelectedItem = Globale_Objekte.Parameter.LinExzArt
        cmbSollwertabsteckung.SelectedIndex = Globale_Objekte.Parameter.Sollwertabsteckung


        CType(txtoptionale_LST, DetailView.Item).Value = Globale_Objekte.Parameter.optionale_LSTs
        cmbTachymetertyp.SelectedIndex = 0
        Funktionen.Combobox_FindeWert(cmbTachymetertyp, Globale_Objekte.Parameter.Tachymetertyp)

        cmbDistotyp.SelectedIndex = 0
        Funktionen.Combobox_FindeWert(cmbDistotyp, Globale_Objekte.Parameter.Distotyp)

        cmbTachymeterSchnittstelle.SelectedIndex = 0

        Dim Schnittstellen_Name As String = Globale_Objekte.Parameter.Tachymeterschnittstelle
        ' A stored interface equal to Text_ALRINOR_CTR16_Bluetooth_ALT is shown as the long-range
        ' Bluetooth entry. Speichern then stores the long-range text in its place.
        If Schnittstellen_Name = Text_ALRINOR_CTR16_Bluetooth_ALT Then Schnittstellen_Name = Text_ALRINOR_LongRange_Bluetooth

        Funktionen.Combobox_FindeWert(cmbTachymeterSchnittstelle, Schnittstellen_Name)

        cmbFunkLinknummer.SelectedItem = Globale_Objekte.Parameter.TachymeterFunk_Linknummer
        cmbFunkKanal.SelectedItem = Globale_Objekte.Parameter.TachymeterFunk_Kanal
        cmbFunkNetzwerkID.SelectedItem = Globale_Objekte.Parameter.TachymeterFunk_NetzwerkID

        cmbLST.Clear()
        cmbHST.Clear()

        ' Statuses already used by the project's points are read before the project lists are
        ' reset, so they can be merged in below.
        Dim VorhandeneLagestati As List(Of String) = _
                Globale_Objekte.SQL_Datenbankzugriff.getPunkte_VorhandeneLagestati
        Dim VorhandeneHöhenstati As List(Of String) = _
                Globale_Objekte.SQL_Datenbankzugriff.getPunkte_VorhandeneHöhenstati

        Globale_Objekte.Parameter.Lagestati_Laden()
        ' The project lists and the status combos are emptied here, so only the entries added
        ' below appear. Entries from the XML files come first, then those from the database.
        _Lagestaten_Projekt.Clear()
        Globale_Objekte.Parameter.Höhenstati_Laden()
        _Höhenstaten_Projekt.Clear()

        cmbUndulationstabelle.Clear()
        cmbUndulationstabelle.Add("keine (ellipsoidische Höhe)")
        ' Each undulation table appears by file name without extension, after the fixed
        ' ellipsoidal-height entry.
        For Each Tabelle As String In Geoid_Höhen_SQLite.vorhandene_Undulationstabellen
            cmbUndulationstabelle.Add(IO.Path.GetFileNameWithoutExtension(Tabelle))
        Next

        'Lagestaten mit Namen laden (schnellerer Vergleich später)
        For index As Integer = 0 To _Lagestaten_aus_XML.Count - 1
            ' _Lagestaten_aus_XML is filled only by Lagestaten_XML_einlesen, which reads the file
            ' only while the list is empty.
            Projekt_LST_hinzu(_Lagestaten_aus_XML(index).LST)
        Next
        'Höhenstaten mit Namen laden (schnellerer Vergleich später)
        For index As Integer = 0 To _Höhenstaten_aus_XML.Count - 1
            Projekt_HST_hinzu(_Höhenstaten_aus_XML(index).HST)
        Next

        For index As Integer = 0 To VorhandeneLagestati.Count - 1
            Projekt_LST_hinzu(VorhandeneLagestati(index))
        Next
        For index As Integer = 0 To VorhandeneHöhenstati.Count - 1
            Projekt_HST_hinzu(VorhandeneHöhenstati(index))
        Next

        'Dummy-Status
        If _Lagestaten_Projekt.Count = 0 Then Projekt_LST_hinzu("489")
        If _Höhenstaten_Projekt.Count = 0 Then Projekt_HST_hinzu("100")

        'cmbLST und cmbHST die aktuellen Stati auswählen
        cmbLST.SelectedIndex = 0

        ' With an empty stored status and database statuses such as "500" and "510", strLST
        ' becomes "500". If neither value matches any entry, the first entry stays selected.
        strLST = Globale_Objekte.Parameter.LST
        'Wenn noch kein LST-Status vorhanden ist (leere Projekte)
        'Dann den ersten vorhandenen LST anzeigen
        If strLST = String.Empty AndAlso VorhandeneLagestati.Count > 0 Then strLST = VorhandeneLagestati(0)
        If cmbLST.Items.Length > 0 Then
            For o As Integer = 0 To cmbLST.Items.Length - 1
                If cmbLST.Items(o).ToString = strLST Then
                    cmbLST.SelectedItem = strLST
                    Exit For
                End If
            Next
        End If

        ' Height statuses follow the same rule: first entry by default, replaced by an exact text
        ' match of the stored or first database status.
        cmbHST.SelectedIndex = 0

        strHST = Globale_Objekte.Parameter.HST
        'Wenn noch kein HST-Status vorhanden ist (leere Projekte)
        'Dann den ersten vorhandenen HST anzeigen
        If strHST = String.Empty AndAlso VorhandeneHöhenstati.Count > 0 Then strHST = VorhandeneHöhenstati(0)
        If cmbHST.Items.Length > 0 Then
            For o As Integer = 0 To cmbHST.Items.Length - 1
                If cmbHST.Items(o).ToString = strHST Then
                    cmbHST.SelectedItem = strHST
                    Exit For
                End If
            Next
        End If

        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Decides first whether the total station driver must be dropped, then writes all settings
    ''' inside one transaction. On any exception it shows an error dialog and rolls back.
    ''' </summary>
    Private Sub Speichern()

        Dim Neustart_Software As Boolean
        Dim x As Integer

        Me.Enabled = False

        Try

            'erst prüfen, bevor Einstellungen in ini-Datei geändert werden, da temporäre Tachymeterobjekte als globale Tachymeterobjekte übernommen werden.

            If Globale_Objekte.Parameter.Tachymetertyp <> cmbTachymetertyp.SelectedItem.ToString Then Neustart_Software = True

            If Not Neustart_Software Then
                If Globale_Objekte.Parameter.Tachymeterschnittstelle <> cmbTachymeterSchnittstelle.SelectedItem.ToString Then Neustart_Software = True
            End If

            If Not Neustart_Software Then
                If Globale_Objekte.Parameter.TachymeterBluetooth <> If(cmbTachymeterSchnittstelle.SelectedItem.ToString = Text_Bluetooth, "1", "0") Then Neustart_Software = True
            End If
            If Not Neustart_Software Then
                If Globale_Objekte.Parameter.TachymeterFunk <> If(cmbTachymeterSchnittstelle.SelectedItem.ToString = Text_Funk, "1", "0") Then Neustart_Software = True
            End If
            If Not Neustart_Software Then
                If Globale_Objekte.Parameter.TachymeterFunk_Linknummer <> cmbFunkLinknummer.SelectedItem.ToString Then Neustart_Software = True
            End If
            If Not Neustart_Software Then
                If Globale_Objekte.Parameter.TachymeterTCP_IP <> If(cmbTachymeterSchnittstelle.SelectedItem.ToString = Text_TCP_IP, "1", "0") Then Neustart_Software = True
            End If
            If Not Neustart_Software Then
                If Globale_Objekte.Parameter.TachymeterUSB <> If(cmbTachymeterSchnittstelle.SelectedItem.ToString = Text_USB, "1", "0") Then Neustart_Software = True
            End If
            If Not Neustart_Software Then
                If Globale_Objekte.Parameter.TachymeterALRINOR_LongRange_Bluetooth <> If(cmbTachymeterSchnittstelle.SelectedItem.ToString = Text_ALRINOR_LongRange_Bluetooth, "1", "0") Then Neustart_Software = True
            End If

            ' The driver is closed and released only when a change was detected, before the new
            ' interface settings are written.
            If Neustart_Software AndAlso Not Tachymetertreiber Is Nothing Then
                Tachymetertreiber.SchnittstellenManager_schließen()
                Tachymetertreiber = Nothing
            End If

            ' Because this transaction is active, Speichern_GNSS below neither begins nor commits
            ' its own, so the GNSS settings fall under the same rollback.
            Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()

            Globale_Objekte.Parameter.Projekt_erstmalig_in_GEO_geöffnet = False

            ' The same INI switch as in Laden chooses between saving nine separate number ranges
            ' and saving only the range at index 0 from the text field.
            If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.PNR_OA_Automatik_verschiedene_Nummernbereiche) = "1" Then
                For x = 0 To 8
                    Globale_Objekte.Parameter(x) = Funktionen.PNR_Inkrement(_nächste_PNR_zu_Objektart(x), True, 0D)
                Next
            Else
                Globale_Objekte.Parameter(0) = Funktionen.PNR_Inkrement(CType(txtPNR_als_nächstes, DetailView.Item).Value.ToString, True, 0D)
            End If

            Globale_Objekte.Parameter.PN_Inkrement = txtPNInkrement.Value.ToString
            Globale_Objekte.Parameter.Vorwahl_BerechnungSpeichern = cmbSpeichernVorwahl.SelectedIndex.ToString
            Globale_Objekte.Parameter.Bundesland = cmbBundesland.SelectedItem.ToString
            Globale_Objekte.Parameter.Auswertung_Codierung_erster_Standpunkt_örtlich = If(chkErsterStandpunktÖrtlich_Codierung_auswerten.Checked, "1", "0")

            Speichern_GNSS()

            Globale_Objekte.Parameter.Abb_Vorschrift = cmbVorschrift.SelectedItem.ToString
            Globale_Objekte.Parameter.mittlerer_Rechtswert = txtmittlRechtswert.Value.ToString
            Globale_Objekte.Parameter.mittlere_Gel_Höhe = txtmittlGelHöhe.Value.ToString
            Globale_Objekte.Parameter.Erdradius = txtErdradius.Value.ToString
            Globale_Objekte.Parameter.KMQ = CType(txtKMQ, DetailView.Item).Value.ToString

            Globale_Objekte.Parameter.Tachymetertyp = cmbTachymetertyp.SelectedItem.ToString
            ' With no interface selected, every interface flag and the radio settings are reset to
            ' fixed values and the driver reference is cleared. The stored interface name and type
            ' are kept.
            If Not cmbTachymeterSchnittstelle.SelectedItem Is Nothing Then
                Globale_Objekte.Parameter.Tachymeterschnittstelle = cmbTachymeterSchnittstelle.SelectedItem.ToString
                Globale_Objekte.Parameter.TachymeterBluetooth = If(cmbTachymeterSchnittstelle.SelectedItem.ToString = Text_Bluetooth, "1", "0")
                Globale_Objekte.Parameter.TachymeterFunk = If(cmbTachymeterSchnittstelle.SelectedItem.ToString = Text_Funk, "1", "0")
                Globale_Objekte.Parameter.TachymeterFunk_Linknummer = cmbFunkLinknummer.SelectedItem.ToString
                Globale_Objekte.Parameter.TachymeterFunk_Kanal = cmbFunkKanal.SelectedItem.ToString
                Globale_Objekte.Parameter.TachymeterFunk_NetzwerkID = cmbFunkNetzwerkID.SelectedItem.ToString
                Globale_Objekte.Parameter.TachymeterUSB = If(cmbTachymeterSchnittstelle.SelectedItem.ToString = Text_USB, "1", "0")
                Globale_Objekte.Parameter.TachymeterTCP_IP = If(cmbTachymeterSchnittstelle.SelectedItem.ToString = Text_TCP_IP, "1", "0")
                Globale_Objekte.Parameter.TachymeterALRINOR_LongRange_Bluetooth = If(cmbTachymeterSchnittstelle.SelectedItem.ToString = Text_ALRINOR_LongRange_Bluetooth, "1", "0")
            Else
                Globale_Objekte.Parameter.TachymeterBluetooth = "0"
                Globale_Objekte.Parameter.TachymeterFunk = "0"
                Globale_Objekte.Parameter.TachymeterFunk_Linknummer = "0"
                Globale_Objekte.Parameter.TachymeterFunk_Kanal = "1"
                Globale_Objekte.Parameter.TachymeterFunk_NetzwerkID = "1"
                Globale_Objekte.Parameter.TachymeterTCP_IP = "0"
                Globale_Objekte.Parameter.TachymeterUSB = "0"

                Tachymetertreiber = Nothing
            End If
            Globale_Objekte.Parameter.LinExzArt = cmbLinExzArt.SelectedItem.ToString
            Globale_Objekte.Parameter.Sollwertabsteckung = cmbSollwertabsteckung.SelectedIndex.ToString
            ' An empty optional status field is stored as an empty string rather than skipped.
            If Not CType(txtoptionale_LST, DetailView.Item).Value Is Nothing Then Globale_Objekte.Parameter.optionale_LSTs = CType(txtoptionale_LST, DetailView.Item).Value.ToString Else Globale_Objekte.Parameter.optionale_LSTs = ""

            Globale_Objekte.Parameter.Distotyp = cmbDistotyp.SelectedItem.ToString
            ' The project status list is updated from the form before it is assigned and saved.
            ' Only after that is the selected status stored.
            Aktualisiere_Projekt_Lagestatus()
            Globale_Objekte.Parameter.Lagestati = _Lagestaten_Projekt
            Globale_Objekte.Parameter.Lagestati_Speichern()
            Globale_Objekte.Parameter.LST = cmbLST.SelectedItem.ToString

            Aktualisiere_Projekt_Höhenstatus()
            Globale_Objekte.Parameter.Höhenstati = _Höhenstaten_Projekt
            Globale_Objekte.Parameter.Höhenstati_Speichern()

            Globale_Objekte.Parameter.HST = cmbHST.SelectedItem.ToString

        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Speichern der Parameter!")
            ' Nothing of a failed save is kept; the commit below then has nothing to commit.
            Globale_Objekte.SQL_Datenbankzugriff.Transaction_Rollback()
        End Try

        ' Under a debugger, a failing commit breaks into the debugger. Otherwise the commit
        ' exception propagates to the caller.
        If Debugger.IsAttached Then
            Try
                Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
            Catch ex As Exception
                Debugger.Break()
            End Try
        Else
            Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
        End If

        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Writes the antenna, interface, internet and RTK profiles and the cached GNSS thresholds into
    ''' the parameters, and also sets the global current profiles. It can run on its own or inside
    ''' Speichern's transaction.
    ''' </summary>
    Private Sub Speichern_GNSS()

        Dim Transaction_aktiv_bei_Laden As Boolean

        ' The flag is True when no transaction is running, and only then does this method begin
        ' one and commit it at the end. Called from Speichern it is False, so nothing is committed
        ' here.
        Transaction_aktiv_bei_Laden = Not Globale_Objekte.SQL_Datenbankzugriff.Transaction_Aktiv

        If Transaction_aktiv_bei_Laden Then
            Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
        End If

        Globale_Objekte.Parameter.GPS_Antennentyp = cmbGNSS_Antenne.SelectedItem.ToString
        Globale_Objekte.Parameter.GPS_Schnittstelle = cmbGNSS_Schnittstelle.SelectedItem.ToString


        Globale_Objekte.Parameter.GPS_Seriennummer_Antenne = DirectCast(txtGNSS_Seriennummer, DetailView.Item).Text

        'Internetprofil speichern
        Internetprofil.Internetprofile_in_INI_speichern(_Internetprofile)
        'Internetprofil in INI speichern:
        If Not cmbGNSS_Internetzugang.SelectedItem Is Nothing AndAlso _
            cmbGNSS_Internetzugang.SelectedIndex >= 0 Then
            ' The selected profile is found by position, so _Internetprofile must list profiles in
            ' the same order as the combo entries. Without a selection, both the name and the
            ' global profile are cleared.
            Globale_Objekte.Parameter.GPS_Internetzugang = cmbGNSS_Internetzugang.SelectedItem.ToString
            'Aktuelles Internetprofil setzen
            Globale_Objekte.GPS_Internetprofil = _Internetprofile(cmbGNSS_Internetzugang.SelectedIndex)
        Else
            Globale_Objekte.Parameter.GPS_Internetzugang = ""
            'Aktuelles Internetprofil setzen
            Globale_Objekte.GPS_Internetprofil = Nothing
        End If

        'RTK-Profile in INI speichern
        RTK_Profil.RTK_Profile_in_INI_speichern(_RTK_Profile)
        If Not cmbGNSS_RTK_Profil.SelectedItem Is Nothing AndAlso cmbGNSS_RTK_Profil.SelectedIndex >= 0 Then
            'Aktuelles RTK-Profil setzen
            Globale_Objekte.Parameter.GPS_RTK_Profil = cmbGNSS_RTK_Profil.SelectedItem.ToString
            ' As with the internet profiles, the RTK profile is taken from _RTK_Profile at the
            ' combo's index, so both lists must stay in the same order.
            Globale_Objekte.GPS_RTK_Profil = _RTK_Profile(cmbGNSS_RTK_Profil.SelectedIndex)
        Else
            'Aktuelles RTK-Profil setzen
            Globale_Objekte.Parameter.GPS_RTK_Profil = ""
            Globale_Objekte.GPS_RTK_Profil = Nothing
        End If

        ' The thresholds come from the private fields filled in Laden, not from controls on this
        ' form.
        Globale_Objekte.Parameter.GPS_KQ_prüfen = _KQ_Prüfen  'Nur bei 1=ein, wird in GNSS-Berechnung KQ geprüft = 0=aus, kein Flag festgelegt
        Globale_Objekte.Parameter.GPS_KQ_max = _KQ_Grenzwert  'Normalfall 0.05 = 5 %
        Globale_Objekte.Parameter.GPS_DOP_prüfen = _DOP_Prüfen
        Globale_Objekte.Parameter.GPS_DOP_max = _DOP_Grenzwert
        Globale_Objekte.Parameter.GPS_Abweichung_Epochen_max = _Epochen_Grenzwert
        Globale_Objekte.Parameter.GPS_Elevationswinkel = _Elevationswinkel
        Globale_Objekte.Parameter.GPS_Höhenoffset = _Höhenoffset
        Globale_Objekte.Parameter.GPS_Messung_beenden = _Messung_automatisch_beenden
        Globale_Objekte.Parameter.GPS_Messung_beenden_Epochen = _Messung_automatisch_beenden_Epochen

        Globale_Objekte.Parameter.GPS_Transformationssatz = _Transformationssatz

        ' The commit only runs when this method opened the transaction itself.
        If Transaction_aktiv_bei_Laden Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()

    End Sub

    ''' <summary>
    ''' The XML file is read only while the cached list is empty. A file that yields no entries is
    ''' therefore read again on the next call.
    ''' </summary>
    Private Sub Höhenstati_XML_einlesen()
        If _Höhenstaten_aus_XML.Count = 0 Then
            _Höhenstaten_aus_XML = Funktionen.Höhenstati_XML_einlesen
        End If
    End Sub

    ''' <summary>
    ''' Works like Höhenstati_XML_einlesen but is public, so the position status cache can be filled
    ''' from outside before Laden merges it.
    ''' </summary>
    Public Sub Lagestaten_XML_einlesen()
        If _Lagestaten_aus_XML.Count = 0 Then
            _Lagestaten_aus_XML = Funktionen.Lagestaten_XML_einlesen
        End If
    End Sub

#End Region

#Region "Auswahlhilfe (Kennungen)"

    ''' <summary>
    ''' With OK from the selection button, the chosen identifiers are joined with ", " into the
    ''' optional status field; for example, "11" and "12" become "11, 12". Otherwise focus returns
    ''' to the item that opened the dialog.
    ''' </summary>
    Private Sub Auswahlhilfe_geschlossen() Handles Auswahlhilfe.Fenster_geschlossen

        Dim EingabeFeld As String

        If Auswahlhilfe.DialogResult = Windows.Forms.DialogResult.OK Then
            'Auswahl
            If _Auswahlhilfe_Item Is cmdAuswahl Then
                'Übernehmen der gewählten Kennungen (Punktkennungen)
                EingabeFeld = _
                        Global.NorbeTia.Basis.Funktionen.Generic_List_zu_String(Auswahlhilfe.Gewählte_Kennungen, ", ")
                CType(txtoptionale_LST, DetailView.Item).Value = EingabeFeld
                ' The detail view is refreshed before the button is selected again, so the new
                ' text is shown and focus lands on the selection button.
                DetailView1.UpdateControl()
                DetailView1.Focus()
                DetailView1.SelectedItem = cmdAuswahl
                DetailView1.SelectedItem.SetFocus()
            End If
        Else
            'User hat nix ausgewählt oder keinen Neustart geöffnet
            If Not _Auswahlhilfe_Item Is Nothing Then
                ' Errors while restoring focus are swallowed, so closing the dialog always reaches
                ' the flag reset below.
                Try

                    If TypeOf _Auswahlhilfe_Item Is DetailView.Item Then
                        DetailView1.Focus()
                        CType(_Auswahlhilfe_Item, DetailView.Item).SetFocus()
                    Else
                        CType(_Auswahlhilfe_Item, Control).Focus()
                    End If

                Catch ex As Exception

                End Try

            End If
        End If

        ' The shown flag is cleared on both paths, whatever the dialog result.
        _Auswahlhilfe_angezeigt = False

    End Sub

#End Region

#Region "Lagestatus"

    ''' <summary>
    ''' The handler acts only once the dropdown is closed, so browsing the open list does not
    ''' trigger LST_gewechselt.
    ''' </summary>
    Private Sub cmbLST_Changed(ByVal sender As Object, ByVal e As DetailView.ItemEventArgs) Handles cmbLST.Changed
        If Not cmbLST.DroppedDown Then
            _anzeige_wird_aufgebaut = True
            LST_gewechselt()
            ' The selected item is remembered across UpdateControl and set again afterwards, so
            ' the view keeps its position. _anzeige_wird_aufgebaut is True for the whole rebuild.
            Dim Ausgewähltes_Item As Object = DetailView1.SelectedItem
            DetailView1.UpdateControl()
            DetailView1.SelectedItem = CType(Ausgewähltes_Item, DetailView.Item)
            _anzeige_wird_aufgebaut = False
        End If
    End Sub

    ''' <summary>
    ''' Leaving the field also applies the position status, so it takes effect even when the Changed
    ''' handler was skipped while the dropdown was open.
    ''' </summary>
    Private Sub cmbLST_LostFocus(ByVal sender As Object, ByVal e As DetailView.ItemEventArgs) Handles cmbLST.LostFocus
        _anzeige_wird_aufgebaut = True
        LST_gewechselt()
        _anzeige_wird_aufgebaut = False
    End Sub

#End Region

End Class
