' Reads and writes program settings stored as keys in the [GEOINT] section of geoint.ini, which
' sits in Globale_Objekte.ParameterPfad, and addresses them through the INIWert enum. Both
' directions use INI_Bezeichnung_ermitteln, which turns an enum member into the file key, its
' default text and whether the value must be numeric. Reads go through a shared per-key cache and
' a Nini IniConfigSource that is opened on first use. A write edits the file through a separate
' IniDocument, saves it, then empties the cache and drops the reader so the next read reloads from
' disk. The line-start-code to line-type list is built once from numbered keys in the same
' section, and writes never refresh it.
Option Explicit On
Option Strict On
Option Infer On

Imports Nini
Imports Nini.Config

''' <summary>
''' Every member is Shared, so the class works as a process-wide settings module; all callers share
''' one path, one value cache, one reader and one line-type list, each filled on first use.
''' </summary>
Public NotInheritable Class GEOINT_INI

    ''' <summary>
    ''' Logical setting names used by callers; the key written to the file can differ from the
    ''' member name (TPS1100_BR is stored as TPS1100_Baud). Each member's key, default and numeric
    ''' flag come from the Select Case in INI_Bezeichnung_ermitteln. A new member needs a matching
    ''' Case there, otherwise reads and writes work with an empty key name and the caller's empty
    ''' default.
    ''' </summary>
    Public Enum INIWert
        TPS1100_BR
        Grafik_Punkt_Maximalgröße
        Grafik_Text_Minimalgröße
        Grafik_Linie_Maximalbreite
        Trafo_RestVertArt
        Land
        PNR_Suchradius
        Beziehung_SY_BEM
        DB_Komprimieren_beim_Start
        Kanal_Prismenabstand
        Kanal_Fehlertoleranz
        Kanal_FehlerVerteilen
        Kanal_Kanalstabkonstante
        GPS_Abweichung_Epochen_max
        GPS_KQ_prüfen
        GPS_DOP_prüfen
        GPS_KQ_max
        GPS_DOP_max
        GPS_Elevationswinkel
        GPS_Höhe_Art
        GPS_Höhenoffset
        GPS_Messung_automatisch_beenden
        GPS_Messung_automatisch_beenden_Epochen
        Taste_SCROLLLOCK
        Taste_F1
        Taste_F2
        Taste_F3
        Taste_F4
        Taste_F5
        Taste_F6
        Taste_F7
        Taste_F8
        Taste_F9
        Taste_F10
        Taste_F11
        Taste_F12
        Erdradius
        Absteckung_PNR_Zuschlag
        PNR_Inkrement
        Vorwahl_Berechnung
        Vorwahl_Auswertung_MittelungPunktcodes
        GPS_LST
        Punktliste_GST_bzw_DES_anzeigen
        GST_Farbe1
        GST_Farbe1_Werte
        GST_Farbe2
        GST_Farbe2_Werte
        GST_Farbe3
        GST_Farbe3_Werte
        GST_Farbe4
        GST_Farbe4_Werte
        GST_Farbe5
        GST_Farbe5_Werte
        DES_Farbe1
        DES_Farbe1_Werte
        DES_Farbe2
        DES_Farbe2_Werte
        DES_Farbe3
        DES_Farbe3_Werte
        DES_Farbe4
        DES_Farbe4_Werte
        DES_Farbe5
        DES_Farbe5_Werte
        Auswahllisten_Auswahl_merken
        Linienarten_ZeichenArt_G8L_Standard
        Linienarten_ZeichenArt_G8L_AUTOGRAF_Flächen
        Linienarten_ZeichenArt_G8L_AUTOGRAF_Bäume
        PNR_Eingabefeld_Infotyp
        Lokaler_LST
        Linien_Hilfspunkte_StartPNR
        Linien_Hilfspunkte_GST
        Linien_Hilfspunkte_suchen
        Bildschirmtastatur_anzeigen
        Beschriftung_SY
        Beschriftung_ABM
        Beschriftung_DES
        Beschriftung_GST
        Codierung_erster_Standpunkt_örtlich
        Punktliste_GST_bzw_DES_anzeigen_Art
        Grafik_Farbe_anhand_DES
        Geoidundulation_SQLite_anbringen
        Grafik_Detailmodus_ab_n_Metern
        PNR_OA_Automatik_verschiedene_Nummernbereiche
        GPS_Punkte_sortiert_exportieren
        Punktcode_Kontrollpunkt_anbieten
        internes_GPS_Modul_nutzen
        Berechnungszoom_Umringsfaktor
        Datenaustausch_Kontrollpunkt_Prüfung
        ALRINOR_GS_Modem
        ALRINOR_GS18_Modem
        GPS_Logdatei_Koordinaten
        GPS_Nachmessen_max_Durchläufe
        GSI_StandardPrisma
        letztes_Prisma
        Tachymeter_SchnittstellenLog
        Tastenton_ausgeben
        TPSDK_Funk_COM_Port
        Grafik_Liniensortierung
        TPSDK_CheckIdMode
        Grafik_Punktauswahl_AltNeu
        ALRINOR_ATR_Modus
        TPSDK_ControllerInternet
        Messung_E_Winkel
        AUTOGRAF_SY_6
        AUTOGRAF_SY_31
        AUTOGRAF_SY_32
        AUTOGRAF_SY_81
        AUTOGRAF_SY_82
        AUTOGRAF_SY_83
        Tachymeter_COM_RTS
        Telemetrie_vom_Standpunkt
        Sicherung_Aktiv
        Sicherung_Verzeichnis
        Sicherung_Intervall
        GPS_Koordinatenkorrektur
        Tastatur_links
        Antennentest
        Antennentest_MinKQ
        Antennentest_Pause
        GPS_RefNetworkType
        GPS_Messungsverzögerung
        COM_alle_Ports_auflisten
        GPS_DummyModus
        Polar_DummyModus
        CSV_Format
        Controller_Disto
        Alrinor_StaticMode
        SOKKIA_DX_Standardprisma
        Fotos_übertragen
        Fotos_Qualität_Messung
        Fotos_Qualität_Projekt
        Absteckung_PNR_Zuschlag_Abfragen
        Hauptmenü_Kacheln
        GPS_Default_GST
        Polar_freier_Standpunkt_ohne_Ziele_immer_örtlich
        SOKKIA_GRIL_Referenzantenne
        SQL_Log
        GPS_Antennenhöhe_Fix_JaNein
        GPS_Antennenhöhe_Fix_Wert
        TRIMBLE_Funk_extern
        TRIMBLE_Funk_extern_Kanal
        TRIMBLE_Funk_extern_NetzwerkID
        ALRINOR_Antennenrichtung_ab_Entfernung
        GPS_Mittelung_VRS_prüfen
        GPS_Mittelung_Zeit_prüfen
        GPS_Mittelung_Zeit_prüfen_Minuten
        internes_GPS_COM_Port
        Kompasskorrektur
        Absteckung_Punktcode
    End Enum

    ''' <summary>
    ''' Stays Nothing until the Linienstartcode_Linienart_Zuordnung getter first runs and is never
    ''' reset afterwards, so file changes made later, including by INI_Wert_schreiben, do not reach
    ''' this list while the process runs.
    ''' </summary>
    Private Shared _Linienstartcode_Linienart_Zuordnung As List(Of cLinienstartcode_Linienart_Zuordnung)

    ''' <summary>
    ''' Cache of resolved values, keyed by the INI key name rather than by enum member. It holds the
    ''' final value after trimming and the numeric fallback, and it also holds the default when the
    ''' file was missing or could not be read. INI_Wert_schreiben empties it completely after every
    ''' successful save.
    ''' </summary>
    Private Shared _INI_Werte As New Dictionary(Of String, String)
    ''' <summary>
    ''' Full path of geoint.ini. The empty-string check at the start of each public member computes
    ''' it once, from ParameterPfad, on first use; after that it is never recomputed.
    ''' </summary>
    Private Shared _INI_Pfad As String = String.Empty

    ''' <summary>
    ''' Reader used only by INI_Wert_lesen and kept open across reads; it is set back to Nothing
    ''' after a write so that the next read parses the saved file instead of an outdated in-memory
    ''' copy.
    ''' </summary>
    Private Shared _INI As Nini.Config.IniConfigSource = Nothing

    ''' <summary>
    ''' Ermittelt einen Wert aus der GEOINT.INI-Datei
    ''' </summary>
    Public Shared Function INI_Wert_lesen(INIWert As GEOINT_INI.INIWert) As String
        ' Holds the file key, which is also the key used for the value cache.
        Dim Bez As String
        Dim Def As String = String.Empty
        ' Set through ByRef by INI_Bezeichnung_ermitteln; stays False for settings whose Case does
        ' not assign it, so their values are treated as free text.
        Dim IsNumeric_Prüfen As Boolean
        Dim INI_Wert As String = String.Empty
        ' Lese-Vorgang nur starten, wenn der gesuchte Wert nicht bereits ermittelt wurde
        Bez = INI_Bezeichnung_ermitteln(INIWert, Def, IsNumeric_Prüfen)
        ' A cache hit returns without touching the file. After the first read of a key, its value
        ' only changes once INI_Wert_schreiben has cleared the cache.
        If _INI_Werte.TryGetValue(Bez, INI_Wert) Then
            Return INI_Wert
        Else
            ' The path is fixed here on first use and then kept, so Globale_Objekte.ParameterPfad
            ' must already be set before any setting is read or written.
            If _INI_Pfad = String.Empty Then _INI_Pfad = System.IO.Path.Combine(Globale_Objekte.ParameterPfad, "geoint.ini")
            ' If the file does not exist, the default is cached below and returned. The file is
            ' not looked for again for this key until a write clears the cache.
            If System.IO.File.Exists(_INI_Pfad) Then
                Try
                    If _INI Is Nothing Then
                        ' Opened once and reused by every later read until a write resets it;
                        ' CaseSensitive is turned off so key lookups ignore letter case.
                        _INI = New Nini.Config.IniConfigSource(_INI_Pfad)
                        _INI.CaseSensitive = False
                    End If
                    ' Get returns Def when the key is absent from [GEOINT], and the result is
                    ' trimmed, so spaces around the value in the file never reach callers. Any
                    ' exception raised here is handled by the Catch below.
                    INI_Wert = _INI.Configs.Item("GEOINT").Get(Bez, Def).Trim
                    ' Worked example: GPS_KQ_Max = abc in the file gives the text abc, which fails
                    ' IsNumeric, so the default 0,030 is returned and cached instead. An empty
                    ' value fails IsNumeric in the same way and also falls back to the default.
                    If IsNumeric_Prüfen AndAlso Not IsNumeric(INI_Wert) Then INI_Wert = Def
                    ' The value is cached only after the numeric fallback, so every later call for
                    ' this key gets exactly the value returned here.
                    _INI_Werte.Add(Bez, INI_Wert)
                    Return INI_Wert
                Catch ex As Exception
                    ' The error is only shown to the user, not rethrown. Execution continues after
                    ' End If, where the default is cached and returned, so a read error reaches
                    ' the caller as the default value.
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Lesen der INI-Datei """ & _INI_Pfad & """!" & System.Environment.NewLine & System.Environment.NewLine & _
                                                                       "Fehlermeldung: " & ex.Message & " (Parameter: " & Bez & ")", _
                                                                       MessageBoxButtons.OK, _
                                                                       MessageBoxDefaultButton.Button1, _
                                                                       MessageBoxIcon.Warning, _
                                                                       CType(-1, MessageBoxDefaultButton))
                End Try
            End If
            ' Reached when the file is missing or the read failed. Caching the default means
            ' neither case is retried until the next write clears the cache.
            _INI_Werte.Add(Bez, Def)
            Return Def
        End If

    End Function

    ''' <summary>
    ''' Schreibt einen Wert in die GEOINT.INI-Datei
    ''' </summary>
    ''' <param name="INIWert">Punktwert, der geschrieben werden soll</param>
    ''' <param name="Inhalt">Inhalt, der geschrieben werden soll</param>
    Public Shared Sub INI_Wert_schreiben(INIWert As GEOINT_INI.INIWert, Inhalt As String)
        Dim Def As String = String.Empty
        Dim IsNumeric_Prüfen As Boolean
        Dim Punktwert As String = String.Empty
        ' Everything, including the key lookup, is inside the Try. Any failure is shown in a
        ' message box and the method returns without rethrowing; the value cache and the reader
        ' are then left as they were.
        Try
            ' Checken, ob numerisch bei numerischem Wert
            Punktwert = INI_Bezeichnung_ermitteln(INIWert, Def, IsNumeric_Prüfen)
            ' Non-numeric input for a numeric setting is replaced by the default, and the
            ' comparison below then turns that into removing the key. For example, writing abc to
            ' PNR_Inkrement deletes the entry, so later reads return 1.
            If IsNumeric_Prüfen AndAlso Not IsNumeric(Inhalt) Then Inhalt = Def
            ' INI-Datei öffnen und schreiben
            If _INI_Pfad = "" Then _INI_Pfad = System.IO.Path.Combine(Globale_Objekte.ParameterPfad, "geoint.ini")
            If Not System.IO.File.Exists(_INI_Pfad) Then
                ' An empty file is created and its stream closed at once so that IniDocument can
                ' open it; the [GEOINT] section is then added below.
                System.IO.File.Create(_INI_Pfad).Close()
            End If
            ' The edit works on a fresh IniDocument loaded from disk rather than on the cached
            ' IniConfigSource, so the file's current content, not the reader's copy, is what gets
            ' modified and saved.
            Dim I_Doc As New Nini.Ini.IniDocument(_INI_Pfad)
            Dim I_Section As Ini.IniSection = Nothing
            ' The section name is compared exactly, including letter case, and the first section
            ' named GEOINT is used.
            For i As Integer = 0 To I_Doc.Sections.Count - 1
                If I_Doc.Sections(i).Name = "GEOINT" Then I_Section = I_Doc.Sections(i) : Exit For
            Next
            ' A missing section is appended, so the first write to a new, empty file produces just
            ' [GEOINT] with this one key.
            If I_Section Is Nothing Then
                I_Section = New Ini.IniSection("GEOINT")
                I_Doc.Sections.Add(I_Section)
            End If
            ' Values equal to the default are not stored; the key is removed instead, so the file
            ' only lists settings that differ from their defaults. The comparison is exact text,
            ' so for Land the value nw is written even though it differs from the default NW only
            ' in letter case.
            If Inhalt <> Def Then
                I_Section.Set(Punktwert, Inhalt)
            Else
                I_Section.Remove(Punktwert)
            End If
            ' Save rewrites the whole file from the in-memory document, including any sections and
            ' keys that were not touched.
            I_Doc.Save(_INI_Pfad)
            ' Clears every cached value, not only the one just written, and drops the reader, so
            ' the next INI_Wert_lesen reopens the saved file. The line-start-code list is not
            ' reset here.
            _INI_Werte.Clear()
            _INI = Nothing
        Catch ex As Exception
            ' The message includes the key name, which is still empty if the failure happened
            ' before or inside the key lookup.
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Schreiben der INI-Datei """ & _INI_Pfad & """!" & System.Environment.NewLine & System.Environment.NewLine & _
                                                               "Fehlermeldung: " & ex.Message & " (Parameter: " & Punktwert & ")", _
                                                               MessageBoxButtons.OK, _
                                                               MessageBoxDefaultButton.Button1, _
                                                               MessageBoxIcon.Warning, _
                                                               CType(-1, MessageBoxDefaultButton))
        End Try
    End Sub

    ''' <summary>
    ''' Returns line start codes paired with line types. They come from the numbered keys
    ''' Linienarten_Startcode1..N and Linienarten_Art1..N in [GEOINT] and are read on the first call
    ''' only. Every later call returns the same list instance, so changes a caller makes to it are
    ''' seen by all other callers.
    ''' </summary>
    Public Shared ReadOnly Property Linienstartcode_Linienart_Zuordnung As List(Of cLinienstartcode_Linienart_Zuordnung)
        Get
            ' The list is assigned before the file is checked. A missing file or section therefore
            ' leaves an empty list that is returned from then on. If IniDocument throws, the
            ' exception reaches the caller, but the empty list is already stored, so the read is
            ' never retried.
            If _Linienstartcode_Linienart_Zuordnung Is Nothing Then
                ' Initialisierung durchführen

                ' -> Startcode / Linienart füllen
                _Linienstartcode_Linienart_Zuordnung = New List(Of cLinienstartcode_Linienart_Zuordnung)

                If _INI_Pfad = "" Then _INI_Pfad = System.IO.Path.Combine(Globale_Objekte.ParameterPfad, "geoint.ini")
                If System.IO.File.Exists(_INI_Pfad) Then
                    ' Uses its own IniDocument and has no Try, and it is independent of the value
                    ' cache and the reader used by INI_Wert_lesen.
                    Dim I_Doc As New Nini.Ini.IniDocument(_INI_Pfad)
                    Dim I_Section As Ini.IniSection = Nothing
                    ' The section is looked up by name; if it is missing, the list stays empty.
                    If I_Doc.Sections.Item("GEOINT") IsNot Nothing Then
                        ' Bereich gefunden
                        I_Section = I_Doc.Sections.Item("GEOINT")

                        ' Anzahl der Startcodes
                        Dim Anz_Startcodes_String As String = I_Section.GetValue("Linienarten_Anzahl_Startcodes")
                        ' Missing, empty or non-numeric counts fall back to 5 slots. A count of 0
                        ' or below makes the loop below run zero times.
                        If Anz_Startcodes_String Is Nothing OrElse Anz_Startcodes_String = String.Empty OrElse Not IsNumeric(Anz_Startcodes_String) Then
                            ' Wert festlegen
                            Anz_Startcodes_String = "5"
                        End If

                        ' Alle Startcodes und Linienarten durchgehen
                        For i As Integer = 1 To CInt(Anz_Startcodes_String)
                            ' Slot numbers are appended without padding, so slot 10 reads the key
                            ' Linienarten_Startcode10.
                            Dim CodeTemp As String = I_Section.GetValue("Linienarten_Startcode" & CStr(i))
                            Dim ArtTemp As String = I_Section.GetValue("Linienarten_Art" & CStr(i))
                            ' Slots without a start code are skipped, so gaps are allowed. Example
                            ' with a count of 3: Startcode1 = L1, Art1 = A, no Startcode2, and
                            ' Startcode3 = Z without Art3 give two entries, (l1, a) and (z, empty
                            ' text).
                            If CodeTemp IsNot Nothing Then
                                If ArtTemp Is Nothing Then ArtTemp = String.Empty
                                ' Startcode gefunden -> Art übernehmen
                                Dim Zuordnung As New cLinienstartcode_Linienart_Zuordnung
                                ' Both values are trimmed and lower-cased using the current
                                ' culture, so any lookup against this list has to compare trimmed,
                                ' lower-case text.
                                Zuordnung.Startcode = CodeTemp.Trim.ToLower
                                Zuordnung.Art = ArtTemp.Trim.ToLower
                                _Linienstartcode_Linienart_Zuordnung.Add(Zuordnung)
                            End If
                        Next
                    End If
                End If

            End If
            ' The stored list itself is returned, not a copy.
            Return _Linienstartcode_Linienart_Zuordnung
        End Get
    End Property

    ''' <summary>
    ''' Ermittelt die INI-Parameterbezeichnung der GEOINT.INI-Datei und den Standard-Wert
    ''' </summary>
    ''' <param name="Def">Def mit dem Standard-Wert, der verwendet wird, wenn kein Eintrag in der GEOINT.INI-Datei gefunden wird</param>
    ''' <param name="IsNumeric_Prüfen">Dieser Wert liefert true zurück, wenn der gelieferte INI-Parameter einen numerischen Wert oder einen logischen Wert (0 oder 1) enthält. Er liefert false zurück, wenn der gelieferte INI-Parameter auch nicht-numerische Werte haben kann</param>
    ''' <returns>String Bezeichnung der INI-Datei-Schlüssels, der im Bereich [GEOINT] der INI-Datei steht</returns>
    Private Shared Function INI_Bezeichnung_ermitteln(INIWert As GEOINT_INI.INIWert, Optional ByRef Def As String = "", Optional ByRef IsNumeric_Prüfen As Boolean = False) As String
        ' Bez stays empty for an enum member without a Case; Def and IsNumeric_Prüfen are then
        ' left exactly as the caller passed them.
        Dim Bez As String = String.Empty
        ' Each Case sets three things: the file key, which may differ from the member name
        ' (DB_Komprimieren_beim_Start is stored as DB_Komprimieren); the default text; and whether
        ' the value must pass IsNumeric. Switches stored as 0 or 1 count as numeric.
        Select Case INIWert
            Case GEOINT_INI.INIWert.Grafik_Punkt_Maximalgröße
                Bez = "Grafik_Punkt_Maximalgröße"
                Def = "9"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Grafik_Text_Minimalgröße
                Bez = "Grafik_Text_Minimalgröße"
                Def = "8"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Grafik_Linie_Maximalbreite
                Bez = "Grafik_Linie_Maximalbreite"
                Def = "4"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.TPS1100_BR
                Bez = "TPS1100_Baud"
                Def = "9600"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Trafo_RestVertArt
                Bez = "TrafoRestVertArt"
                Def = "0"
                IsNumeric_Prüfen = True
            ' Land, GPS_KQ_prüfen, GPS_DOP_prüfen and letztes_Prisma do not assign the numeric
            ' flag and so keep the caller's False; their values are not checked.
            Case GEOINT_INI.INIWert.Land
                Bez = "Land"
                Def = "NW"
            Case GEOINT_INI.INIWert.PNR_Suchradius
                Bez = "PNR_Suchradius"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Beziehung_SY_BEM
                Bez = "Beziehung_SY_BEM"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.DB_Komprimieren_beim_Start
                Bez = "DB_Komprimieren"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Kanal_Fehlertoleranz
                Bez = "Kanal_Fehlertoleranz"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Kanal_FehlerVerteilen
                Bez = "Kanal_FehlerVerteilen"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Kanal_Kanalstabkonstante
                Bez = "Kanal_KonstanterAbstand"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Kanal_Prismenabstand
                Bez = "Kanal_Prismenabstand"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_KQ_prüfen
                Bez = "GPS_KQ_Prüfen"
                Def = "nur Pos."
            Case GEOINT_INI.INIWert.GPS_KQ_max
                Bez = "GPS_KQ_Max"
                ' Decimal defaults such as 0,030 use a comma as the decimal separator, so code
                ' that converts these strings to numbers needs a culture that reads the comma that
                ' way.
                Def = "0,030"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_DOP_prüfen
                Bez = "GPS_DOP_Prüfen"
                Def = "PDOP"
            Case GEOINT_INI.INIWert.GPS_DOP_max
                Bez = "GPS_DOP_Max"
                Def = "6,0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Elevationswinkel
                Bez = "GPS_Elevationswinkel"
                Def = "10"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Höhe_Art
                Bez = "GPS_Höhe_Art"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Taste_SCROLLLOCK
                Bez = "Taste_SCROLLLOCK"
                ' CStr of a Keys member yields its numeric key code. The key defaults are
                ' therefore numeric text and pass the IsNumeric check like any stored key code.
                Def = CStr(Keys.Scroll)
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Taste_F1
                Bez = "Taste_F1"
                Def = CStr(Keys.F1)
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Taste_F2
                Bez = "Taste_F2"
                Def = CStr(Keys.F2)
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Taste_F3
                Bez = "Taste_F3"
                Def = CStr(Keys.F3)
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Taste_F4
                Bez = "Taste_F4"
                Def = CStr(Keys.F4)
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Taste_F5
                Bez = "Taste_F5"
                Def = CStr(Keys.F5)
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Taste_F6
                Bez = "Taste_F6"
                Def = CStr(Keys.F6)
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Taste_F7
                Bez = "Taste_F7"
                Def = CStr(Keys.F7)
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Taste_F8
                Bez = "Taste_F8"
                Def = CStr(Keys.F8)
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Taste_F9
                Bez = "Taste_F9"
                Def = CStr(Keys.F9)
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Taste_F10
                Bez = "Taste_F10"
                Def = CStr(Keys.F10)
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Taste_F11
                Bez = "Taste_F11"
                Def = CStr(Keys.F11)
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Taste_F12
                Bez = "Taste_F12"
                Def = CStr(Keys.F12)
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Höhenoffset
                Bez = "GPS_Höhenoffset"
                Def = "0,000"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Messung_automatisch_beenden
                Bez = "GPS_Messung_beenden"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Messung_automatisch_beenden_Epochen
                Bez = "GPS_Messung_beenden_Epochen"
                Def = "15"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Erdradius
                Bez = "Erdradius"
                Def = "6382"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Absteckung_PNR_Zuschlag
                Bez = "Absteckung_PNR_Zuschlag"
                Def = "0"
                ' This default looks numeric but is not checked, so any text the user writes is
                ' kept as it is.
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Absteckung_PNR_Zuschlag_Abfragen
                Bez = "Absteckung_PNR_Zuschlag_Abfragen"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.PNR_Inkrement
                Bez = "PNR_Inkrement"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Vorwahl_Berechnung
                Bez = "Vorwahl_Berechnung"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Vorwahl_Auswertung_MittelungPunktcodes
                Bez = "Vorwahl_Auswertung_MittelungPunktcodes"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_LST
                ' GPS_LST is stored unchecked, so values that are not plain numbers are kept.
                Bez = "GPS_LST"
                Def = "489"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Punktliste_GST_bzw_DES_anzeigen
                Bez = "Punktliste_GST_anzeigen"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Punktliste_GST_bzw_DES_anzeigen_Art
                Bez = "Punktliste_GST_anzeigen_Art"
                Def = "GST"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.GST_Farbe1
                Bez = "GST_Farbe1"
                ' Colours are stored as R,G,B text built from System.Drawing.Color; for example,
                ' Color.Red gives 255,0,0. Because this text contains commas, it is never checked
                ' as a number.
                Def = CStr(System.Drawing.Color.Green.R) & "," & CStr(System.Drawing.Color.Green.G) & "," & CStr(System.Drawing.Color.Green.B)
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.GST_Farbe2
                Bez = "GST_Farbe2"
                Def = CStr(System.Drawing.Color.Orange.R) & "," & CStr(System.Drawing.Color.Orange.G) & "," & CStr(System.Drawing.Color.Orange.B)
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.GST_Farbe3
                Bez = "GST_Farbe3"
                Def = CStr(System.Drawing.Color.Red.R) & "," & CStr(System.Drawing.Color.Red.G) & "," & CStr(System.Drawing.Color.Red.B)
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.GST_Farbe4
                Bez = "GST_Farbe4"
                Def = CStr(System.Drawing.Color.White.R) & "," & CStr(System.Drawing.Color.White.G) & "," & CStr(System.Drawing.Color.White.B)
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.GST_Farbe5
                Bez = "GST_Farbe5"
                Def = CStr(System.Drawing.Color.White.R) & "," & CStr(System.Drawing.Color.White.G) & "," & CStr(System.Drawing.Color.White.B)
                IsNumeric_Prüfen = False
            ' The *_Werte defaults are text lists such as 0-2100 or 3000-9999. Where the default
            ' is empty (GST_Farbe5_Werte and all DES_Farbe*_Werte), writing an empty value removes
            ' the key instead of storing it.
            Case GEOINT_INI.INIWert.GST_Farbe1_Werte
                Bez = "GST_Farbe1_Werte"
                Def = "0-2100"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.GST_Farbe2_Werte
                Bez = "GST_Farbe2_Werte"
                Def = "2200"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.GST_Farbe3_Werte
                Bez = "GST_Farbe3_Werte"
                Def = "2300"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.GST_Farbe4_Werte
                Bez = "GST_Farbe4_Werte"
                Def = "3000-9999"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.GST_Farbe5_Werte
                Bez = "GST_Farbe5_Werte"
                Def = ""
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.DES_Farbe1
                Bez = "DES_Farbe1"
                Def = CStr(System.Drawing.Color.Green.R) & "," & CStr(System.Drawing.Color.Green.G) & "," & CStr(System.Drawing.Color.Green.B)
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.DES_Farbe2
                Bez = "DES_Farbe2"
                Def = CStr(System.Drawing.Color.Orange.R) & "," & CStr(System.Drawing.Color.Orange.G) & "," & CStr(System.Drawing.Color.Orange.B)
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.DES_Farbe3
                Bez = "DES_Farbe3"
                Def = CStr(System.Drawing.Color.Red.R) & "," & CStr(System.Drawing.Color.Red.G) & "," & CStr(System.Drawing.Color.Red.B)
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.DES_Farbe4
                Bez = "DES_Farbe4"
                Def = CStr(System.Drawing.Color.White.R) & "," & CStr(System.Drawing.Color.White.G) & "," & CStr(System.Drawing.Color.White.B)
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.DES_Farbe5
                Bez = "DES_Farbe5"
                Def = CStr(System.Drawing.Color.White.R) & "," & CStr(System.Drawing.Color.White.G) & "," & CStr(System.Drawing.Color.White.B)
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.DES_Farbe1_Werte
                Bez = "DES_Farbe1_Werte"
                Def = ""
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.DES_Farbe2_Werte
                Bez = "DES_Farbe2_Werte"
                Def = ""
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.DES_Farbe3_Werte
                Bez = "DES_Farbe3_Werte"
                Def = ""
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.DES_Farbe4_Werte
                Bez = "DES_Farbe4_Werte"
                Def = ""
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.DES_Farbe5_Werte
                Bez = "DES_Farbe5_Werte"
                Def = ""
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Auswahllisten_Auswahl_merken
                Bez = "Auswahllisten_Auswahl_merken"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Linienarten_ZeichenArt_G8L_Standard
                Bez = "Linienarten_Art_Standard"
                Def = ""
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Linienarten_ZeichenArt_G8L_AUTOGRAF_Flächen
                Bez = "Linienarten_Art_AUTOGRAF_Flächen"
                Def = ""
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Linienarten_ZeichenArt_G8L_AUTOGRAF_Bäume
                Bez = "Linienarten_Art_AUTOGRAF_Bäume"
                Def = ""
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.PNR_Eingabefeld_Infotyp
                Bez = "Punktfelder_Infotyp"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Lokaler_LST
                Bez = "Lokaler_LST"
                Def = "-00"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Linien_Hilfspunkte_StartPNR
                ' Numeric setting; a non-numeric entry in the file falls back to 700000 when read.
                Bez = "Linien_Hilfspunkte_StartPNR"
                Def = "700000"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Linien_Hilfspunkte_GST
                Bez = "Linien_Hilfspunkte_GST"
                Def = "9998"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Linien_Hilfspunkte_suchen
                Bez = "Linien_Hilfspunkte_Suchen"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Bildschirmtastatur_anzeigen
                Bez = "Bildschirmtastatur_anzeigen"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Beschriftung_SY
                Bez = "Beschriftung_SY"
                Def = "S&Y:"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Beschriftung_ABM
                Bez = "Beschriftung_ABM"
                Def = "AB&M:"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Beschriftung_GST
                Bez = "Beschriftung_GST"
                Def = "GS&T:"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Beschriftung_DES
                Bez = "Beschriftung_DES"
                Def = "&DES:"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Codierung_erster_Standpunkt_örtlich
                Bez = "Codierung_erster_Standpunkt_örtlich"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Grafik_Farbe_anhand_DES
                Bez = "Grafik_Farbe_anhand_DES"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Geoidundulation_SQLite_anbringen
                Bez = "Geoidundulation_SQLite_anbringen"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Grafik_Detailmodus_ab_n_Metern
                Bez = "Grafik_Detailmodus_ab_n_Metern"
                Def = "200"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.PNR_OA_Automatik_verschiedene_Nummernbereiche
                Bez = "PNR_OA_verschiedene_Nummernbereiche"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Punkte_sortiert_exportieren
                Bez = "GPS_PunkteSortiertExportieren"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Punktcode_Kontrollpunkt_anbieten
                Bez = "Kontrollpunkt_anbieten"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.internes_GPS_Modul_nutzen
                Bez = "GPS_internes_Modul_nutzen"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Berechnungszoom_Umringsfaktor
                Bez = "Grafik_Umringfaktor"
                Def = "1,75"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Abweichung_Epochen_max
                Bez = "GPS_Abweichung_Epochen_Max"
                Def = "0,030"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Datenaustausch_Kontrollpunkt_Prüfung
                Bez = "Datenaustausch_Kontrollpunkt_Prüfung"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.ALRINOR_GS_Modem
                Bez = "Alrinor_GS_Modem"
                Def = String.Empty
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.ALRINOR_GS18_Modem
                Bez = "Alrinor_GS18_Modem"
                Def = String.Empty
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.GPS_Logdatei_Koordinaten
                Bez = "GPS_Logdatei_Koordinaten"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Nachmessen_max_Durchläufe
                Bez = "GPS_Nachmessen_max_Durchläufe"
                Def = "3"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GSI_StandardPrisma
                Bez = "GSI_StdPrisma"
                Def = "-1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.letztes_Prisma
                Bez = "letztes_Prisma"
                ' Empty default and no numeric flag: any text is kept, and writing an empty value
                ' removes the key.
                Def = ""
            Case GEOINT_INI.INIWert.Tachymeter_SchnittstellenLog
                Bez = "Tachymeter_Logdatei"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Tastenton_ausgeben
                Bez = "Tastenton_ausgeben"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.TPSDK_Funk_COM_Port
                Bez = "Funk_COM_Port"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Grafik_Liniensortierung
                Bez = "Liniensortierung"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.TPSDK_CheckIdMode
                Bez = "Trimble_CheckIDMode"
                Def = "2"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Grafik_Punktauswahl_AltNeu
                Bez = "Grafik_Punktauswahl_AltNeu"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.ALRINOR_ATR_Modus
                Bez = "ALRINOR_ATR"
                Def = "2"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.TPSDK_ControllerInternet
                Bez = "Trimble_ControllerInternet"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Messung_E_Winkel
                Bez = "Messung_E_Winkel"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.AUTOGRAF_SY_6
                Bez = "AUTOGRAF_SY_6"
                Def = "6"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.AUTOGRAF_SY_31
                Bez = "AUTOGRAF_SY_31"
                Def = "31"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.AUTOGRAF_SY_32
                Bez = "AUTOGRAF_SY_32"
                Def = "32"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.AUTOGRAF_SY_81
                Bez = "AUTOGRAF_SY_81"
                Def = "81"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.AUTOGRAF_SY_82
                Bez = "AUTOGRAF_SY_82"
                Def = "82"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.AUTOGRAF_SY_83
                Bez = "AUTOGRAF_SY_83"
                Def = "83"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Tachymeter_COM_RTS
                Bez = "TACHY_COM_RTS"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Telemetrie_vom_Standpunkt
                Bez = "Telemetrie_vom_Standpunkt"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Sicherung_Aktiv
                Bez = "Sicherung_Aktiv"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Sicherung_Verzeichnis
                Bez = "Sicherung_Verzeichnis"
                Def = String.Empty
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Sicherung_Intervall
                Bez = "Sicherung_Intervall"
                Def = "5"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Koordinatenkorrektur
                Bez = "GPS_Koordinatenkorrektur"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Tastatur_links
                Bez = "Tastatur_links"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Antennentest
                Bez = "Antennentest"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Antennentest_MinKQ
                Bez = "Antennentest_MinKQ"
                Def = "0,05"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Antennentest_Pause
                Bez = "Antennentest_Pause"
                Def = "5"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_RefNetworkType
                Bez = "GPS_RefNetworkType"
                Def = ""
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.GPS_Messungsverzögerung
                Bez = "GPS_Messungsverzögerung"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.COM_alle_Ports_auflisten
                Bez = "COM_alle_Ports_auflisten"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_DummyModus
                Bez = "GPS_Dummymodus"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Polar_DummyModus
                Bez = "Polar_Dummymodus"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.CSV_Format
                Bez = "CSV_Format"
                Def = "PNR,Y,X,Z,SY,LST,HST,GST"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Controller_Disto
                Bez = "Controller_Disto"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Alrinor_StaticMode
                Bez = "Alrinor_StaticMode"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.SOKKIA_DX_Standardprisma
                Bez = "SOKKIA_DX_Standardprisma"
                Def = String.Empty
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Fotos_übertragen
                Bez = "Fotos_übertragen"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Fotos_Qualität_Messung
                Bez = "Foto_Qualität_Messung"
                Def = "80"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Fotos_Qualität_Projekt
                Bez = "Foto_Qualität_Projekt"
                Def = "80"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Hauptmenü_Kacheln
                Bez = "Hauptmenü_Kacheln"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Default_GST
                Bez = "GPS_Default_GST"
                Def = "2100"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Polar_freier_Standpunkt_ohne_Ziele_immer_örtlich
                Bez = "Standpunkt_ohne_Ziele_immer_örtlich"
                Def = "1"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.SOKKIA_GRIL_Referenzantenne
                Bez = "SOKKIA_RefAnt"
                Def = String.Empty
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.SQL_Log
                Bez = "SQL_Log"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Antennenhöhe_Fix_JaNein
                Bez = "GPS_AH_Fix"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Antennenhöhe_Fix_Wert
                Bez = "GPS_AH"
                Def = "2,000"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.TRIMBLE_Funk_extern
                Bez = "Trimble_Funk_extern"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.TRIMBLE_Funk_extern_Kanal
                Bez = "Trimble_Funk_extern_Kanal"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.TRIMBLE_Funk_extern_NetzwerkID
                Bez = "Trimble_Funk_extern_NetzwerkID"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.ALRINOR_Antennenrichtung_ab_Entfernung
                Bez = "ALRINOR_Antennenrichtung_ab_Entfernung"
                Def = "0,5"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Mittelung_VRS_prüfen
                Bez = "GPS_Mittelung_VRS"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Mittelung_Zeit_prüfen
                Bez = "GPS_Mittelung_Zeit"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.GPS_Mittelung_Zeit_prüfen_Minuten
                Bez = "GPS_Mittelung_ZeitMinuten"
                Def = "30"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.internes_GPS_COM_Port
                ' The default looks like a port number, but the value is not checked, so text
                ' entered here reaches callers unchanged.
                Bez = "internes_GPS_COM_Port"
                Def = "5"
                IsNumeric_Prüfen = False
            Case GEOINT_INI.INIWert.Kompasskorrektur
                Bez = "Kompasskorrektur"
                Def = "0"
                IsNumeric_Prüfen = True
            Case GEOINT_INI.INIWert.Absteckung_Punktcode
                Bez = "Absteckung_Punktcode"
                Def = "0"
                IsNumeric_Prüfen = True
        End Select
        ' Both callers use this key for the file and for the value cache, so an empty key from an
        ' unmapped member is also cached under an empty name.
        Return Bez
    End Function

    ''' <summary>
    ''' Simple holder for one start-code/line-type pair, filled by the
    ''' Linienstartcode_Linienart_Zuordnung getter; there, both fields hold trimmed, lower-case
    ''' text.
    ''' </summary>
    Public Class cLinienstartcode_Linienart_Zuordnung
        ''' <summary>
        ''' Entries built by the getter always have text here, because slots without a start code
        ''' are skipped.
        ''' </summary>
        Public Startcode As String = ""
        ''' <summary>
        ''' Empty text when the matching Linienarten_Art key is absent from the file.
        ''' </summary>
        Public Art As String = ""
    End Class

End Class
