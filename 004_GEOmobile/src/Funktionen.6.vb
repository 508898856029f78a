Imports System.Reflection
Imports NorbeTia.Formeln.Constants

Partial Public NotInheritable Class Funktionen

    ''' <summary>
    ''' Ermittelt die mittlere Geländehöhe zum angegebenen Höhenstatus einer bestimmten Punkteliste.
    ''' </summary>
    ''' <param name="HST">Höhenstatus 4, 5 oder 6.</param>
    ''' <param name="Anzahl_Höhen_gefunden">Gibt die Anzahl der verwendeten Punkthöhen mit dem angegebenen HST zurück.</param>
    ''' <param name="Punkteliste">Punkteliste, die verwendet werden soll. Wird keine Liste angegeben, so wird die Globale Punkteliste verwendet.</param>
    Public Shared Function Mittlere_Geländehöhe_zu_HST(ByVal HST As String, Optional ByRef Anzahl_Höhen_gefunden As Integer = 0, Optional ByVal Punkteliste As List(Of Punkt) = Nothing) As Double
        Dim Anzahl_gefunden As Integer
        Dim höhensumme As Decimal
        If Punkteliste Is Nothing Then Punkteliste = Globale_Objekte.Punkte

        ' Only the first height of each point whose status equals HST is counted; further
        ' heights with the same status on that point are skipped by Exit For.
        For nPunkt As Integer = 0 To Punkteliste.Count - 1
            For nHöhe As Integer = 0 To Punkteliste.Item(nPunkt).Höhen.Count - 1
                If Punkteliste.Item(nPunkt).Höhen.Item(nHöhe).Höhenstatus = HST Then
                    höhensumme += Punkteliste.Item(nPunkt).Höhen.Item(nHöhe).ci
                    Anzahl_gefunden += 1
                    Exit For
                End If
            Next
        Next

        ' Callers must check Anzahl_Höhen_gefunden, because a result of 0 can mean either no
        ' matching height or a real mean of 0.
        Anzahl_Höhen_gefunden = Anzahl_gefunden

        If Anzahl_gefunden > 0 Then
            ' Example: matching heights 100.0 and 102.5 give a sum of 202.5 over 2 points, so
            ' the mean is 101.25.
            Return höhensumme / Anzahl_gefunden
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Sucht alle Punkte im angegebenen Suchradius um den angegebenen Koordinatenpunkt.
    ''' </summary>
    ''' <param name="Y_Koordinate">Y-Koordinate (Rechtswert) für die der Umkreis nach Punkten abgesucht werden soll.</param>
    ''' <param name="X_Koordinate">X-Koordinate (Hochwert) für die der Umkreis nach Punkten abgesucht werden soll.</param>
    ''' <param name="Suchradius">Optional. Suchradius in Meter. Wird kein Wert angegeben, so wird der Wert aus der GEOINT.ini übernommen.</param>
    ''' <remarks>Altpunkte und Neupunkte werden berücksichtigt. Pro PNR werden beide Punkte (Alt + Neu) zurückgegeben. PNR_Suchmessung_Daten.ist_Altpunkt
    ''' gibt an, ob es sich um einen Alt- oder Neupunkt handelt; PNR_Suchmessung_Daten.Strecke gibt die Strecke zum Punkt an.</remarks>
    Public Shared Function PNR_im_Umkreis_suchen(ByVal Y_Koordinate As Double, ByVal X_Koordinate As Double, Optional Suchradius As Double = 0) As List(Of PNR_Suchmessung_Daten)

        ' A radius of 0 means "use the INI value", so a search with a radius of exactly 0
        ' cannot be requested.
        If Suchradius = 0 Then Suchradius = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.PNR_Suchradius)

        'Abspeichern der alle gefundenen Punkte
        Dim PNR_Suchmessung_Liste As New List(Of PNR_Suchmessung_Daten)

        'Alle PNR nach Rückgabe der Alt- und Neukoordinate durchlaufen
        Dim Altlage As Lage = Nothing
        Dim AltHöhe As Höhe = Nothing
        Dim NeuHöhe As Höhe = Nothing
        Dim NeuLage As Lage = Nothing

        ' Each point can add up to two entries, one for the new and one for the old position,
        ' each with its own distance. Both carry the same PNR and differ in ist_Altpunkt.
        For nPunkt As Integer = 0 To Globale_Objekte.Punkte.Count - 1
            'Variablen Lösen
            NeuLage = Nothing
            NeuHöhe = Nothing
            Altlage = Nothing
            AltHöhe = Nothing

            'Ermittlung der Standard Alt und Neuposition
            Punkt_Standard_Lage_und_Höhe_ermitteln_ALT_und_NEU(Globale_Objekte.Punkte.Item(nPunkt), Altlage, AltHöhe, NeuLage, NeuHöhe, "", "", True, True, True)

            'Suche nach NEU-PNR
            If Not NeuLage Is Nothing Then
                Dim Strecke_Neu As Double
                Dim Richtung_Neu As Double
                Call Richtungswinkel(Strecke_Neu, Richtung_Neu, Y_Koordinate, X_Koordinate, NeuLage.Y, NeuLage.X, True, Double.MaxValue)

                'Wenn in Suchradius dann Übernehmen
                If Strecke_Neu <= Suchradius Then
                    Dim gefundene_Punkt As New PNR_Suchmessung_Daten
                    gefundene_Punkt.PNR = Globale_Objekte.Punkte.Item(nPunkt).Punktnummer
                    gefundene_Punkt.Strecke = Strecke_Neu
                    gefundene_Punkt.X = NeuLage.X
                    gefundene_Punkt.Y = NeuLage.Y
                    ' Without a height, Z keeps the default value of PNR_Suchmessung_Daten.
                    If Not NeuHöhe Is Nothing Then
                        gefundene_Punkt.Z = NeuHöhe.ci
                    End If
                    PNR_Suchmessung_Liste.Add(gefundene_Punkt)
                End If
            End If

            'Suche nach ALT-PNR
            If Not Altlage Is Nothing Then
                Dim Strecke_Alt As Double
                Dim Richtung_Alt As Double
                Call Richtungswinkel(Strecke_Alt, Richtung_Alt, Y_Koordinate, X_Koordinate, Altlage.Y, Altlage.X, True, Double.MaxValue)

                'Wenn in Suchradius dann Übernehmen
                If Strecke_Alt <= Suchradius Then
                    Dim gefundene_Punkt As New PNR_Suchmessung_Daten
                    gefundene_Punkt.PNR = Globale_Objekte.Punkte.Item(nPunkt).Punktnummer
                    gefundene_Punkt.ist_Altpunkt = True
                    gefundene_Punkt.Strecke = Strecke_Alt
                    gefundene_Punkt.X = Altlage.X
                    gefundene_Punkt.Y = Altlage.Y
                    If Not AltHöhe Is Nothing Then
                        gefundene_Punkt.Z = AltHöhe.ci
                    End If
                    PNR_Suchmessung_Liste.Add(gefundene_Punkt)
                End If
            End If
        Next

        'Sortieren nach Strecke
        PNR_Suchmessung_Liste.Sort(AddressOf Sortierung_Strecke)

        Return PNR_Suchmessung_Liste
    End Function

    ''' <summary>
    ''' Sucht alle Punkte im angegebenen Suchradius um den angegebenen Koordinatenpunkt.
    ''' Wird nur ein Punkt gefunden, so wird dieser zurückgegeben.
    ''' Bei mehr als einem gefundenen Punkt oder wenn kein Punkt im Suchradius gefunden wurde, wird ein Auswahldialog geöffnet.
    ''' </summary>
    ''' <param name="Y_Koordinate">Y-Koordinate (Rechtswert) für die der Umkreis nach Punkten abgesucht werden soll.</param>
    ''' <param name="X_Koordinate">X-Koordinate (Hochwert) für die der Umkreis nach Punkten abgesucht werden soll.</param>
    ''' <param name="Suchradius">Optional. Suchradius in Meter. Wird kein Wert angegeben, so wird der Wert aus der GEOINT.ini übernommen.</param>
    ''' <returns>Leerstring, wenn abgebrochen, oder die PNR des gewählten Punktes.</returns>
    ''' <remarks>Altpunkte und Neupunkte werden berücksichtigt und mit "A " bzw. "N " vor der PNR gekennzeichnet.</remarks>
    Public Shared Function PNR_im_Umkreis_suchen_mit_Auswahldialog(ByVal Y_Koordinate As Double, ByVal X_Koordinate As Double, Optional Suchradius As Double = 0) As String

        If Suchradius = 0 Then Suchradius = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.PNR_Suchradius)

        ' DoEvents lets the wait cursor appear before the search blocks the UI thread.
        Cursor_Waitcursor()
        Windows.Forms.Application.DoEvents()

        ' The search runs with an unlimited radius so that every point is listed. Suchradius
        ' is applied only below, to decide which entries can be selected.
        Dim PNRListe_Daten As List(Of PNR_Suchmessung_Daten) = Funktionen.PNR_im_Umkreis_suchen(Y_Koordinate, X_Koordinate, Double.MaxValue)
        Dim Strecke_bearbeitbar As New List(Of Boolean)

        Cursor_Default()

        If PNRListe_Daten.Count > 0 Then
            Dim PNRListe_Auswahlhilfe As New List(Of String)
            Dim StreckenListe_Auswahlhilfe As New List(Of String)
            Dim HochwertListe_Auswahlhilfe As New List(Of String)
            Dim RechtswertListe_Auswahlhilfe As New List(Of String)
            Dim Anzahl_bearbeitbar As Integer = 0

            For nPNR As Integer = 0 To PNRListe_Daten.Count - 1
                With PNRListe_Daten.Item(nPNR)
                    'Zur Vermeidung von Mißverständnissen Alt- bzw. Neupunkt-Kennzeichnung der PNR anpassen
                    If .ist_Altpunkt Then
                        PNRListe_Auswahlhilfe.Add("A " & .PNR)
                    Else
                        PNRListe_Auswahlhilfe.Add("N " & .PNR)
                    End If
                    StreckenListe_Auswahlhilfe.Add(.Strecke.ToString("0.000"))
                    HochwertListe_Auswahlhilfe.Add(.X)
                    RechtswertListe_Auswahlhilfe.Add(.Y)

                    'Prüfen ob sich PNR im Suchradius befindet
                    If .Strecke <= Suchradius Then
                        Strecke_bearbeitbar.Add(True)
                        Anzahl_bearbeitbar += 1
                    Else
                        Strecke_bearbeitbar.Add(False)
                    End If
                End With
            Next

            'Falls nur 1 Punkt aktivierbar ist, diesen zurückgeben
            If Anzahl_bearbeitbar = 1 Then
                For i As Integer = 0 To Strecke_bearbeitbar.Count - 1
                    If Strecke_bearbeitbar(i) Then
                        Return PNRListe_Auswahlhilfe(i)
                    End If
                Next
            End If

            'Ansonsten Auswahlhilfe aufrufen
            Dim Breite As Integer = 20
            If Anzahl_bearbeitbar = 0 Then
                'Es wurde kein Punkt in näherer Umgebung gefunden.
                Dim msgtext As String = "Keine Punkte im Radius von " & Suchradius.ToString("0.00") & "m gefunden!" & Environment.NewLine & Environment.NewLine & "Sollen stattdessen die nächsten Punkte aufgelistet werden?"
                ' Button index 0 is "Ja". Any other result, including "Abbrechen", ends with
                ' an empty string.
                Dim nButtonClicked As Integer = Messagebox_mit_Auswahlliste_anzeigen(msgtext, 0, New String() {"Ja", "Abbrechen"}, 1)

                If nButtonClicked <> 0 Then
                    Return String.Empty
                Else
                    Strecke_bearbeitbar.Clear()
                    'Maximale Anzahl an Punkten aktivieren
                    For nLIP As Integer = 0 To PNRListe_Daten.Count - 1
                        ' The list is sorted by distance, so enabling the first Breite entries
                        ' enables the nearest points.
                        Strecke_bearbeitbar.Add(nLIP < Breite) 'Es werden nur die ersten 20 oder weniger Punkte angezeigt
                    Next
                End If
            End If

            With Globale_Objekte.myfrmAuswahlhilfe
                .init_eigene_Werteliste(PNRListe_Auswahlhilfe,
                "",
                "Punkt wählen",
                StreckenListe_Auswahlhilfe,
                Nothing,
                Nothing,
                "PNR",
                "Strecke",
                "",
                "",
                Nothing,
                Nothing,
                Nothing,
                Strecke_bearbeitbar,
                True,
                "alle Punkte",
                If(Anzahl_bearbeitbar = 0, "nächste 20 Punkte", "Radius (" & CStr(Suchradius) & "m)")
                )
                If .ShowDialog = DialogResult.OK Then
                    'Übernehmen in Steuerelement
                    Return .Gewählte_Bezeichnung()
                End If
            End With
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Ermittelt den Feldnamen zur Speicherung, welcher zuletzt in der Auswahlhilfe gewählt wurde, aus gewählten Auswahltyp.
    ''' </summary>
    ''' <param name="Auswahltyp">Auswahltyp, zu welchem der Feldname ermittelt werden soll.</param>
    ''' <param name="zuständigeStelle">Optional: zuständige Stelle, falls bei Abmarkungsart oder Herkunft benötigt.</param>
    Public Shared Function Auswahlhilfe_Feldname_zu_Auswahltyp(ByVal Auswahltyp As Funktionen_Auswahlhilfe.Typ, Optional zuständigeStelle As String = Nothing) As String
        Dim Feldname As String = String.Empty

        Select Case Auswahltyp
            Case Funktionen_Auswahlhilfe.Typ.Abmarkungsarten
                Feldname = "ABM"
            Case Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe
                Feldname = "GST"
            Case Funktionen_Auswahlhilfe.Typ.Herkunft
                Feldname = "DES"
            Case Funktionen_Auswahlhilfe.Typ.Koordinatenstatus
                Feldname = "KST"
            Case Funktionen_Auswahlhilfe.Typ.Symbolcode
                Feldname = "SY"
        End Select

        ' The Stelle is checked in trimmed form but appended untrimmed. Example: Herkunft with
        ' "12" gives "DES_12", so each Stelle has its own recent-values entry.
        If Not String.IsNullOrEmpty(zuständigeStelle) AndAlso zuständigeStelle.Trim <> String.Empty Then Feldname &= "_" & zuständigeStelle
        Return Feldname
    End Function

    ''' <summary>
    ''' Gibt die bisher zuletzt gewählten Werte für einen bestimmten Auswahltyp zurück.
    ''' </summary>
    ''' <param name="Auswahltyp">Auswahltyp, zu welchem die Auswahl zurückgegeben werden soll.</param>
    ''' <param name="zuständigeStelle">Optional: zuständige Stelle, falls bei Abmarkungsart oder Herkunft benötigt.</param>
    Public Shared Function Auswahlhilfe_zuletzt_gewählte_Werte(ByVal Auswahltyp As Funktionen_Auswahlhilfe.Typ, Optional zuständigeStelle As String = Nothing) As List(Of String)
        ' With remembering switched off in the INI, an empty list is returned and nothing is
        ' read from the registry.
        If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Auswahllisten_Auswahl_merken) <> "1" Then
            Return New List(Of String)
        Else
            Dim Feldname As String = Auswahlhilfe_Feldname_zu_Auswahltyp(Auswahltyp, zuständigeStelle)
            If Feldname = String.Empty Then
                Return New List(Of String)
            Else
                Return Global.NorbeTia.Basis.Funktionen.String_zu_Generic_List(RegRead_MIDEVO("Auswahlhilfe_Recent", Feldname, ""), ",")
            End If
        End If
    End Function

    ''' <summary>
    ''' Merkt die zuletzt gewählten Werte der Auswahlhilfen. Wird durch INI-Wert gesteuert
    ''' </summary>
    ''' <param name="Auswahltyp">Auswahltyp, der zuletzt ausgewählt wurde.</param>
    ''' <param name="Wert">Wert, der gewählt wurde.</param>
    ''' <param name="zuständigeStelle">Optional: zuständige Stelle, falls bei Abmarkungsart oder Herkunft benötigt.</param>
    Public Shared Sub Auswahlhilfe_Merke_gewählten_Wert(ByVal Auswahltyp As Funktionen_Auswahlhilfe.Typ, ByVal Wert As String, Optional zuständigeStelle As String = Nothing)
        If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Auswahllisten_Auswahl_merken) <> "1" Then Exit Sub

        Dim bisherige_gewählte_Werte As List(Of String) = Funktionen.Auswahlhilfe_zuletzt_gewählte_Werte(Auswahltyp, zuständigeStelle)
        Dim Feldname As String = Funktionen.Auswahlhilfe_Feldname_zu_Auswahltyp(Auswahltyp, zuständigeStelle)
        If Feldname = String.Empty Then Exit Sub

        ' Recent values form a most-recent-first list of at most 4 distinct entries. Example:
        ' the stored list B, C, D, E with D chosen becomes D, B, C, E.
        Dim neue_gewählte_Werte As New List(Of String)
        neue_gewählte_Werte.Add(Wert)

        'Restliche Werte hinzufügen, max. bis 4
        For i As Integer = 0 To bisherige_gewählte_Werte.Count - 1
            If Not neue_gewählte_Werte.Contains(bisherige_gewählte_Werte(i)) Then
                neue_gewählte_Werte.Add(bisherige_gewählte_Werte(i))
            End If

            ' Checked after each add, so the loop stops as soon as the chosen value plus three
            ' earlier ones are collected.
            If neue_gewählte_Werte.Count = 4 Then Exit For
        Next

        'Speichern
        RegWrite_MIDEVO("Auswahlhilfe_Recent", Feldname, Global.NorbeTia.Basis.Funktionen.Generic_List_zu_String(neue_gewählte_Werte, ", "))
    End Sub

    ''' <summary>
    ''' Liest die Lizenzdatei ein und überprüft sie.
    ''' </summary>
    Public Shared Function Prüfe_Lizenz() As Boolean
        Dim IstAktuell As Boolean
        Dim Lizenz_Prüfung_positiv As Boolean = False

        'Laden Lizenzdatei und Auswertung der Lizenzinformationen
        Dim files As String() = IO.Directory.GetFiles(Globale_Objekte.ProgrammPfad, "geoint.gslic")

        ' geoint.gslic is preferred. Otherwise the first file GetFiles returns for *.gslic is
        ' used, and any other license files are ignored.
        If files.Length = 0 Then files = IO.Directory.GetFiles(Globale_Objekte.ProgrammPfad, "*.gslic")

        If files.Length = 0 Then
            Messagebox_mit_Standardbuttons_anzeigen("Keine Lizenzdatei gefunden!" & Environment.NewLine & Environment.NewLine &
                                                    "Bitte übertragen Sie ihre Lizenz mit dem NorbeTia - Verwaltungsprogramm auf das Gerät." & Environment.NewLine &
                                                    "Falls Ihnen noch keine Lizenz bzw. Demolizenz vorliegt, wenden Sie sich bitte an IXRITRA.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Asterisk, CType(-1, MessageBoxDefaultButton))
        Else
            Dim LizenzPfad As String = files(0)

            'Lizenz laden
            Try
                Dim Lizenz As Softlock.Lizenz = Softlock.Lizenz.Laden(LizenzPfad)

                If Not Lizenz Is Nothing Then
                    'Geräte-ID abfragen
                    Dim DeviceID As String = Softlock.Geräteinformationen.ByteArrayToString(Softlock.Geräteinformationen.GetDevice_ID(IstAktuell, ""))
                    Dim DeviceID_MD5 As String = Softlock.Geräteinformationen.GetMD5(DeviceID)

                    ' Softlocks are skipped only when the license allows it and GetDevice_ID
                    ' reports IstAktuell as False; otherwise the device must match one of the
                    ' listed softlocks.
                    If Lizenz.Softlocks_nicht_prüfen AndAlso Not IstAktuell Then
                        'Softlocks werden für Entwicklungslizenzen ignoriert und nicht geprüft
                        Lizenz_Prüfung_positiv = True
                    Else
                        'Prüfen, ob die aktuelle GeräteID enthalten ist (auch MD5)
                        For nSoftlock As Integer = 0 To Lizenz.Softlocks.Count - 1
                            ' A softlock matches on the raw device ID or on its MD5 string, so
                            ' licenses holding either form are accepted.
                            If Lizenz.Softlocks.Item(nSoftlock).DeviceID = DeviceID OrElse Lizenz.Softlocks.Item(nSoftlock).DeviceID = DeviceID_MD5 Then
                                'Bluetooth-MAC abfragen, falls Lizenz Bluetooth-MAC benötigt
                                Dim BluetoothMAC As String = Softlock.Geräteinformationen.GetBluetoothMAC()

                                ' The Bluetooth MAC is compared only when both the softlock
                                ' and the device supply one; only a mismatch between two
                                ' non-empty values rejects this softlock and moves on to the
                                ' next.
                                If Lizenz.Softlocks.Item(nSoftlock).BluetoothMAC <> "" Then
                                    'Kann die Bluetooth-MAC nicht ausgelesen werden, wird sie nicht verglichen.
                                    If BluetoothMAC <> "" Then
                                        'Wenn Sollwerte verschieden, Kein Match, weitermachen...
                                        If Lizenz.Softlocks.Item(nSoftlock).BluetoothMAC <> BluetoothMAC Then
                                            'Weiter mit nächstem Softlock.
                                            Continue For
                                        End If
                                    End If
                                End If

                                'Gerätenamen überprüfen, falls Gerätename angegeben ist
                                Dim IstLizenzGerät As Boolean = True
                                Try
                                    ' The device name is checked only for softlocks without a
                                    ' Bluetooth MAC, only when both names are non-empty, and
                                    ' case- and whitespace-insensitively. If reading the name
                                    ' throws, the catch below leaves IstLizenzGerät True.
                                    If Lizenz.Softlocks.Item(nSoftlock).BluetoothMAC = "" Then
                                        Dim Gerätename As String = Softlock.Geräteinformationen.GetDevice_Name()
                                        If Lizenz.Softlocks.Item(nSoftlock).Gerätename <> "" AndAlso Gerätename <> "" Then
                                            If Lizenz.Softlocks.Item(nSoftlock).Gerätename.ToLower.Trim <> Gerätename.ToLower.Trim Then IstLizenzGerät = False
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try

                                If IstLizenzGerät Then
                                    'Das Gerät kann die Lizenz ausführen.
                                    Lizenz_Prüfung_positiv = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    If Not Lizenz_Prüfung_positiv Then
                        Messagebox_mit_Standardbuttons_anzeigen("Es liegt keine Lizenz für das aktuelle Gerät vor!" & Environment.NewLine & Environment.NewLine & "Bitte erstellen Sie über das NorbeTia - Verwaltungsprogramm einen Softlock für dieses Gerät und wenden sich an IXRITRA.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Asterisk, CType(-1, MessageBoxDefaultButton))
                    Else
                        'Grundmodul Status anpassen: Aus "nicht freigeschaltet" wird "im Demozugang".
                        If Lizenz.Modul_GEOINT = Softlock.Lizenz.Modulstatus.Nicht_freigeschaltet Then Lizenz.Modul_GEOINT = Softlock.Lizenz.Modulstatus.im_Demozugang

                        'Prüfung des Grundmoduls auf Demostatus
                        Dim aktuelles_Datum As DateTime = Now

                        If Lizenz.Modul_GEOINT = Softlock.Lizenz.Modulstatus.im_Demozugang Then
                            ' DateDiff in days is positive only once the current day is after
                            ' Modul_GEOINT_Demo_bis, so the demo still runs on its last day
                            ' itself.
                            If DateDiff(DateInterval.Day, Lizenz.Modul_GEOINT_Demo_bis, aktuelles_Datum) > 0 Then
                                Messagebox_mit_Standardbuttons_anzeigen("Demoversion abgelaufen - Programm kann nicht gestartet werden!" & Environment.NewLine & Environment.NewLine & "Bitte kontaktieren Sie bei Bedarf den IXRITRA-Support unter" & Environment.NewLine & "0 12 34 - 5 67 89.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Asterisk, CType(-1, MessageBoxDefaultButton))
                                Lizenz_Prüfung_positiv = False
                                'Ablaufdatum der Demo merken
                                RegWrite_MIDEVO("Datenaustausch", "DA", Lizenz.Modul_GEOINT_Demo_bis.Date)
                            Else
                                Dim letzteÜbertragung As String = RegRead_MIDEVO("Datenaustausch", "DA", "")
                                If letzteÜbertragung <> "" AndAlso IsDate(letzteÜbertragung) Then
                                    Dim DA_an_diesem_Tag As DateTime = Convert.ToDateTime(letzteÜbertragung)
                                    If DA_an_diesem_Tag.Date = Lizenz.Modul_GEOINT_Demo_bis.Date Then
                                        Messagebox_mit_Standardbuttons_anzeigen("Demoversion abgelaufen - Programm kann nicht gestartet werden!" & Environment.NewLine & Environment.NewLine & "Bitte kontaktieren Sie bei Bedarf den IXRITRA-Support unter" & Environment.NewLine & "0 12 34 - 5 67 89.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Asterisk, CType(-1, MessageBoxDefaultButton))
                                        Lizenz_Prüfung_positiv = False
                                    End If
                                End If
                            End If
                        End If

                        'Update- und Wartungslimit prüfen
                        Dim AssemblyVersion As Version = Assembly.GetExecutingAssembly().GetName().Version
                        ' Build date from the assembly version: Major is years after 2000,
                        ' Minor the month, Build the day, so version 19.7.15 gives 15.07.2019.
                        ' A Minor outside 1–12 or an invalid day throws, and the outer Catch
                        ' then reports a license load error and returns False.
                        Dim VersionsDatum As New DateTime(2000 + AssemblyVersion.Major, AssemblyVersion.Minor, AssemblyVersion.Build)
                        AssemblyVersion = Nothing

                        ' Versions dated after the license's UpdateLimit are refused; a
                        ' version dated on the limit day itself is still allowed.
                        If Lizenz.UpdateLimit.Date < VersionsDatum.Date Then
                            Messagebox_mit_Standardbuttons_anzeigen("Wartungsvertrag abgelaufen:" & Environment.NewLine & Environment.NewLine & "Die Version " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString & " kann mit der vorliegenden Lizenz (Updatelimit " & Lizenz.UpdateLimit.ToString("dd.MM.yyyy") & ") nicht gestartet werden." & Environment.NewLine & Environment.NewLine & "Bei Fragen kontaktieren Sie bitte den IXRITRA-Support unter 01234 - 56789.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Asterisk, CType(-1, MessageBoxDefaultButton))
                            Lizenz_Prüfung_positiv = False
                        End If

                        'Demoablauf prüfen....
                        Demoablauf_prüfen(Lizenz.Modul_GPS_Erfassung, Lizenz.Modul_GPS_Erfassung_Demo_bis, aktuelles_Datum)
                        Demoablauf_prüfen(Lizenz.Modul_GPS_Punktaustausch, Lizenz.Modul_GPS_Punktaustausch_Demo_bis, aktuelles_Datum)
                        Demoablauf_prüfen(Lizenz.Modul_Kanalprisma, Lizenz.Modul_Kanalprisma_Demo_bis, aktuelles_Datum)
                        Demoablauf_prüfen(Lizenz.Modul_Telemetrietreiber, Lizenz.Modul_Telemetrietreiber_Demo_bis, aktuelles_Datum)
                        Demoablauf_prüfen(Lizenz.Modul_Geoid, Lizenz.Modul_Geoid_Demo_bis, aktuelles_Datum)

                        'Lizenz sichern
                        Globale_Objekte.Lizenz = Lizenz
                        Globale_Objekte.Büroname = Lizenz.Büroname

                        'Flag zur Steuerung, ob Meldung Demomodus ausgegeben wird
                        Globale_Objekte.Demomodus = Lizenz.Modul_GEOINT = Softlock.Lizenz.Modulstatus.im_Demozugang
                    End If
                Else
                    Messagebox_mit_Standardbuttons_anzeigen("Die Lizenz konnte nicht verifiziert werden!" & Environment.NewLine & Environment.NewLine & "Bitte übertragen Sie die Lizenz erneut vom PC. Sollte der Fehler weiterhin bestehen, wenden Sie sich bitte an IXRITRA.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Asterisk, CType(-1, MessageBoxDefaultButton))
                End If
            Catch ex As Exception
                Fehlerdialog(ex, "Fehler beim Laden der Lizenzdatei '" & LizenzPfad & "'!" & Environment.NewLine & "Bitte übertragen Sie die Lizenz erneut vom PC. Sollte der Fehler weiterhin bestehen, wenden Sie sich bitte an IXRITRA.")
                Lizenz_Prüfung_positiv = False
            End Try
        End If

        Return Lizenz_Prüfung_positiv
    End Function

    ''' <summary>
    ''' Prüft einen Demo-Modulstatus auf Ablauf
    ''' </summary>
    ''' <param name="Modulstatus">Modulstatus, welcher geprüft werden soll.</param>
    ''' <param name="Demo_Ablaufdatum">Ablaufdatum der Demo.</param>
    ''' <param name="Datum_aktuell">Aktuelles Datum, gegen das geprüft werden soll.</param>
    Private Shared Sub Demoablauf_prüfen(ByRef Modulstatus As Softlock.Lizenz.Modulstatus, ByVal Demo_Ablaufdatum As DateTime, ByVal Datum_aktuell As DateTime)
        ' Same day-based rule as for the base module: the module expires from the day after
        ' Demo_Ablaufdatum. Modules not in demo status are left unchanged.
        If Modulstatus = Softlock.Lizenz.Modulstatus.im_Demozugang AndAlso DateDiff(DateInterval.Day, Demo_Ablaufdatum, Datum_aktuell) > 0 Then
            Modulstatus = Softlock.Lizenz.Modulstatus.Nicht_freigeschaltet
        End If
    End Sub

    Public Shared Sub ist_IXRITRA_Lizenz_mit_ByRef_Rückgabe(ByRef istIXRITRALizenz As Boolean)
        istIXRITRALizenz = ist_IXRITRA_Lizenz()
    End Sub

    ''' <summary>
    ''' The match is a case-insensitive substring test on Büroname. With no license loaded, or
    ''' if Büroname throws, the result is False.
    ''' </summary>
    Public Shared Function ist_IXRITRA_Lizenz() As Boolean
        Try
            If Not Globale_Objekte.Lizenz Is Nothing Then
                Return Globale_Objekte.Lizenz.Büroname.ToLower.Contains("ixritra")
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

#Region "Overlays für TTM"

#End Region

End Class
