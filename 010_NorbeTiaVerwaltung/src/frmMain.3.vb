' Reads an INI settings file through the Nini library and copies each stored value into the
' controls of the main form's settings pages. The one method builds an IniConfigSource, fetches
' every key through Lese_INI_Wert and converts the text with CDec, CInt or a comparison against
' "1" before assigning it. Along the way it fills the AUTOgraf line-type grid, resets its edit
' flag, records whether backups were enabled and finally hands the same source to
' Lese_GEOINT_INI_Farben. All steps share one Try block, so the first value that fails to convert
' or assign stops every later step and leaves those controls as they were.
Imports OpenNETCF.IO
Imports System.IO
Imports OpenNETCF.Desktop.Communication
Imports System.Math
Imports System.IO.Compression
Imports Nini
Imports Janus.Windows.GridEX

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Grid of AUTOgraf line-type rows. Each row holds a start code, a line type and the preview
    ''' from LinienartenVorschau, and it is rebuilt from the INI each time the settings are read.
    ''' </summary>
    Public WithEvents DataGridView_AUTOgraf As System.Windows.Forms.DataGridView

#Region "Einstellungen"

#Region "GEOINT"


    ''' <summary>
    ''' Pfad is the full path of the INI file. Keys that are missing still go through Lese_INI_Wert
    ''' with the default text given in each call.
    ''' </summary>
    Private Sub Lese_GEOINT_ini(ByVal Pfad As String)

        Try

            ' A fresh source on each call, so nothing from an earlier read carries over into this
            ' one.
            Dim GEOINT_INI As New Nini.Config.IniConfigSource

            ' If the file is absent, Load is skipped and the source stays empty. Every following
            ' lookup then runs against a source with no entries.
            If File.Exists(Pfad) Then
                GEOINT_INI.Load(Pfad)
            End If

            ' Set after loading so that key lookups on this source ignore case.
            GEOINT_INI.CaseSensitive = False

            'Unter Einstellungen - Grafik Seite laden
            'maßgeblich für Grafik_Laden() von Grafik und Berechnen
            txtPunktMaximalgröße.Value = CDec(Lese_INI_Wert(GEOINT_INI, "Grafik_Punkt_Maximalgröße", "9", True))
            ' CDec follows the current culture. Defaults such as "1,75" or "0,030" are therefore
            ' read with the comma as the decimal separator. A NumericUpDown throws when given a
            ' value outside its Minimum and Maximum, which ends the whole method in the catch.
            txtTextMinimalgröße.Value = CDec(Lese_INI_Wert(GEOINT_INI, "Grafik_Text_Minimalgröße", "8", True))
            txtLinieMaximalbreite.Value = CDec(Lese_INI_Wert(GEOINT_INI, "Grafik_Linie_Maximalbreite", "4", True))

            ' Flags are stored as "0" or "1". Only the exact text "1" checks the box, so a value
            ' like "true" counts as unchecked.
            chkGrafik_Farbe_anhand_DES.Checked = Lese_INI_Wert(GEOINT_INI, "Grafik_Farbe_anhand_DES", "0", True) = "1"
            txtGrafik_Details.Value = CDec(Lese_INI_Wert(GEOINT_INI, "Grafik_Detailmodus_ab_n_Metern", "200", True))
            txtGrafik_Umringsfaktor_Berechnungszoom.Value = CDec(Lese_INI_Wert(GEOINT_INI, "Grafik_Umringfaktor", "1,75", True))
            ' The stored number is used directly as the list position. A value beyond the list's
            ' item count throws and jumps to the catch.
            cmbGrafik_Punktauswahl_AltNeu.SelectedIndex = CInt(Lese_INI_Wert(GEOINT_INI, "Grafik_Punktauswahl_AltNeu", "0", True))
            cmbGrafik_Schnittstelle.SelectedIndex = CInt(Lese_INI_Wert(GEOINT_INI, "Grafik_API", "1", True))
            cmbArtDerRestklaffenverteilung.SelectedIndex = CInt(Lese_INI_Wert(GEOINT_INI, "TrafoRestVertArt", "0", True))

            ' Text-based lists are matched by value through Combobox_suche_Wert rather than by
            ' index.
            Combobox_suche_Wert(cmbBundesland, Lese_INI_Wert(GEOINT_INI, "Land", "NW", False))
            txtPNRSuchradius.Value = CDec(Lese_INI_Wert(GEOINT_INI, "PNR_Suchradius", "1", True))
            txtErdradius.Value = CDec(Lese_INI_Wert(GEOINT_INI, "Erdradius", "6382", True))


            cmbBeziehung_SY_BEM.SelectedIndex = CInt(Lese_INI_Wert(GEOINT_INI, "Beziehung_SY_BEM", "0", True))
            chkDatenbankenKomprimieren.Checked = Lese_INI_Wert(GEOINT_INI, "DB_Komprimieren", "0", True) = "1"
            txtPNR_Inkrement.Value = CDec(Lese_INI_Wert(GEOINT_INI, "PNR_Inkrement", "1", True))
            cmbVorwahlBerechnung.SelectedIndex = CInt(Lese_INI_Wert(GEOINT_INI, "Vorwahl_Berechnung", "0", True))
            chkAuswahllisten_Auswahl_merken.Checked = Lese_INI_Wert(GEOINT_INI, "Auswahllisten_Auswahl_merken", "1", True) = "1"
            chkPNR_OA_Automatik_je_Objektart.Checked = Lese_INI_Wert(GEOINT_INI, "PNR_OA_verschiedene_Nummernbereiche", "0", True) = "1"
            chkKontrollpunkt_anbieten.Checked = Lese_INI_Wert(GEOINT_INI, "Kontrollpunkt_anbieten", "0", True) = "1"
            chkDatenaustausch_Kontrollpunkt_Prüfung.Checked = Lese_INI_Wert(GEOINT_INI, "Datenaustausch_Kontrollpunkt_Prüfung", "1", True) = "1"
            chkInternesGPSnutzen.Checked = Lese_INI_Wert(GEOINT_INI, "GPS_internes_Modul_nutzen", "1", True) = "1"

            chkPunktliste_GST_anzeigen.Checked = Lese_INI_Wert(GEOINT_INI, "Punktliste_GST_anzeigen", "1", True) = "1"
            Combobox_suche_Wert(cmbPunktliste_GST_anzeigen, Lese_INI_Wert(GEOINT_INI, "Punktliste_GST_anzeigen_Art", "GST", False))
            ' The same key Punktfelder_Infotyp drives both this checkbox and the combobox below.
            ' Any value other than "0" checks it.
            chkPNRFelder_GST_anzeigen.Checked = Lese_INI_Wert(GEOINT_INI, "Punktfelder_Infotyp", "0", True) <> "0"

            ' Index 0 is set first, so that 0, negative or non-numeric values leave the first
            ' entry selected.
            cmbPNRFelder_GST_anzeigen.SelectedIndex = 0
            Dim inFeldInfoTyp As Integer
            ' The stored number is one higher than the list index. For example, a stored 3 selects
            ' index 2, and a stored 1 selects index 0.
            If Integer.TryParse(Lese_INI_Wert(GEOINT_INI, "Punktfelder_Infotyp", "0", True), inFeldInfoTyp) Then
                If inFeldInfoTyp > 0 Then
                    ' The inner Try catches only an index past the end of the list and falls back
                    ' to index 0. This keeps a bad value here from aborting the rest of the
                    ' loading.
                    Try
                        cmbPNRFelder_GST_anzeigen.SelectedIndex = inFeldInfoTyp - 1
                    Catch ex As Exception
                        cmbPNRFelder_GST_anzeigen.SelectedIndex = 0
                    End Try
                End If
            End If

            chkProjekteSichern.Checked = Lese_INI_Wert(GEOINT_INI, "Sicherung_Aktiv", "0", True) <> "0"
            ' Records whether backups were switched on in the file itself, separately from later
            ' changes to the checkbox.
            _Sicherung_in_INI_eingestellt = chkProjekteSichern.Checked

            ' The tablet build takes the backup location as free text. Other builds pick it from a
            ' drive list, preset to its first entry before the stored value is searched.
            If Tablet_Version Then
                txtSicherungsverzeichnis.Text = Lese_INI_Wert(GEOINT_INI, "Sicherung_Verzeichnis", String.Empty, False)
            Else
                cmbSicherungslaufwerk.SelectedIndex = 0
                Combobox_suche_Wert(cmbSicherungslaufwerk, Lese_INI_Wert(GEOINT_INI, "Sicherung_Verzeichnis", String.Empty, False))
            End If


            ' Maps the stored interval text to a list position: "10" gives 1 and "20" gives 2. Any
            ' other text, including the default "5", gives 0.
            Select Case Lese_INI_Wert(GEOINT_INI, "Sicherung_Intervall", "5", True)
                Case "10"
                    cmbSicherungsintervall.SelectedIndex = 1
                Case "20"
                    cmbSicherungsintervall.SelectedIndex = 2
                Case Else
                    cmbSicherungsintervall.SelectedIndex = 0
            End Select

            txtKanal_Prismenabstand.Value = CDec(Lese_INI_Wert(GEOINT_INI, "Kanal_Prismenabstand", "1", True))
            txtKanal_Fehlertoleranz.Value = CDec(Lese_INI_Wert(GEOINT_INI, "Kanal_Fehlertoleranz", "0", True))
            txtKanal_KonstanterAbstand.Value = CDec(Lese_INI_Wert(GEOINT_INI, "Kanal_KonstanterAbstand", "0", True))
            ' IIf returns an Object that is converted back to Boolean here. It is equivalent to
            ' the plain comparison used elsewhere.
            chkKanal_FehlerVerteilen.Checked = IIf(Lese_INI_Wert(GEOINT_INI, "Kanal_FehlerVerteilen", "1", True) = "1", True, False)

            txtAbsteckung_PNR_Zuschlag.Text = Lese_INI_Wert(GEOINT_INI, "Absteckung_PNR_Zuschlag", "0", False)
            chkAbsteckung_PNR_ZuschlagAbfragen.Checked = IIf(Lese_INI_Wert(GEOINT_INI, "Absteckung_PNR_Zuschlag_Abfragen", "0", True) = "1", True, False)
            ' Clearing the selection first means the list starts with nothing selected before the
            ' stored point code is searched.
            cmbAbsteckungPunktcode.SelectedIndex = -1
            Combobox_suche_Wert(cmbAbsteckungPunktcode, Lese_INI_Wert(GEOINT_INI, "Absteckung_Punktcode", "0", True))

            Combobox_suche_Wert(cmbGPS_Kontrolle_Qualität, Lese_INI_Wert(GEOINT_INI, "GPS_KQ_Prüfen", "nur Pos.", False))
            Combobox_suche_Wert(cmbGPS_Kontrolle_DOP, Lese_INI_Wert(GEOINT_INI, "GPS_DOP_Prüfen", "PDOP", False))
            txtGPS_Kontrolle_KQ.Value = CDec(Lese_INI_Wert(GEOINT_INI, "GPS_KQ_Max", "0,030", True))
            txtGPS_Kontrolle_DOP.Value = CDec(Lese_INI_Wert(GEOINT_INI, "GPS_DOP_Max", "6,0", True))
            txtGPS_Elevationsmaske.Value = CDec(Lese_INI_Wert(GEOINT_INI, "GPS_Elevationswinkel", "10", True))
            txtGPS_Höhenoffset.Value = CDec(Lese_INI_Wert(GEOINT_INI, "GPS_Höhenoffset", "0,000", True))

            chkGPS_Messung_automatisch_beenden.Checked = Lese_INI_Wert(GEOINT_INI, "GPS_Messung_beenden", "1", True) = "1"
            txtGPS_Messung_automatisch_beenden_Epochen.Value = CDec(Lese_INI_Wert(GEOINT_INI, "GPS_Messung_beenden_Epochen", "15", True))
            chkGPS_PunkteSortiertExportieren.Checked = Lese_INI_Wert(GEOINT_INI, "GPS_PunkteSortiertExportieren", "0", True) = "1"

            txtGPS_Messung_Messungsverzögerung.Value = CDec(Lese_INI_Wert(GEOINT_INI, "GPS_Messungsverzögerung", "0,0", True))
            chkGPS_Messung_schlechte_Epochen_verwerfen.Checked = Lese_INI_Wert(GEOINT_INI, "GPS_schlechte_Epochen_verwerfen", "0", True) = "1"
            txtGPS_Nachmessung_Anzahl.Value = CDec(Lese_INI_Wert(GEOINT_INI, "GPS_Nachmessen_max_Durchläufe", "3", True))
            txtGPS_Einzelmessung_im_Durchmesser.Value = CDec(Lese_INI_Wert(GEOINT_INI, "GPS_Abweichung_Epochen_Max", "0,030", True))
            ' The default point code is matched as text against the list entries.
            Combobox_suche_Wert(cmbGPS_DefaultGST, Lese_INI_Wert(GEOINT_INI, "GPS_Default_GST", "2100", False))
            txtGPS_Antennenhöhe_Fix.Value = CDec(Lese_INI_Wert(GEOINT_INI, "GPS_AH", "2,000", True))
            chkGPS_Antennenhöhe_Fix.Checked = IIf(Lese_INI_Wert(GEOINT_INI, "GPS_AH_Fix", "0", True) = "1", True, False)

            chkGPS_Mittelung_VRS.Checked = Lese_INI_Wert(GEOINT_INI, "GPS_Mittelung_VRS", "0", True) = "1"
            chkGPS_Mittelung_ZeitlicherAbstand.Checked = Lese_INI_Wert(GEOINT_INI, "GPS_Mittelung_Zeit", "0", True) = "1"
            txtGPS_Mittelung_ZeitlicherAbstand.Value = CDec(Lese_INI_Wert(GEOINT_INI, "GPS_Mittelung_ZeitMinuten", "30", True))


            ' The photo quality values go into a TrackBar as integers. Values outside its range
            ' throw into the catch.
            tbFotos_Messung.Value = CInt(Lese_INI_Wert(GEOINT_INI, "Foto_Qualität_Messung", "80", True))
            tbFotos_Projekt.Value = CInt(Lese_INI_Wert(GEOINT_INI, "Foto_Qualität_Projekt", "80", True))

            chkAuswertung_Mittelung_Punktcodes.Checked = (Lese_INI_Wert(GEOINT_INI, "Vorwahl_Auswertung_MittelungPunktcodes", "1", True) = "1")
            chkAuswertung_erster_Standpunkt_örtlich.Checked = Lese_INI_Wert(GEOINT_INI, "Codierung_erster_Standpunkt_örtlich", "0", True) = "1"
            chkAuswertung_Standpunkt_ohne_Ziele.Checked = Lese_INI_Wert(GEOINT_INI, "Standpunkt_ohne_Ziele_immer_örtlich", "1", True) = "1"

            cmbEMessung_Winkel.SelectedIndex = CInt(Lese_INI_Wert(GEOINT_INI, "Messung_E_Winkel", "0", True))

            ' The compass correction is stored in degrees and mapped to a list position: 90 gives
            ' 1, 180 gives 2 and 270 gives 3. Any other value, including 0, gives 0.
            Select Case Lese_INI_Wert(GEOINT_INI, "Kompasskorrektur", "0", True)
                Case "90"
                    cmbKompasskorrektur.SelectedIndex = 1
                Case "180"
                    cmbKompasskorrektur.SelectedIndex = 2
                Case "270"
                    cmbKompasskorrektur.SelectedIndex = 3
                Case Else
                    cmbKompasskorrektur.SelectedIndex = 0
            End Select

            cmbBildschirmTastatur.SelectedIndex = CInt(Lese_INI_Wert(GEOINT_INI, "Bildschirmtastatur_anzeigen", "0", True))
            chkTastenton.Checked = (Lese_INI_Wert(GEOINT_INI, "Tastenton_ausgeben", "1", True) = "1")

            ' The start number for auxiliary line points defaults to 700000 and is applied as a
            ' decimal.
            txtHilfspunkte_StartPNR.Value = CDec(Lese_INI_Wert(GEOINT_INI, "Linien_Hilfspunkte_StartPNR", "700000", True))
            txtHilfspunkte_GST.Text = Lese_INI_Wert(GEOINT_INI, "Linien_Hilfspunkte_GST", "9998", False)
            chkHilfspunkte_Suchen.Checked = Lese_INI_Wert(GEOINT_INI, "Linien_Hilfspunkte_Suchen", "1", True) = "1"


            ' Five colour-value strings per group are copied as raw text without checking.
            txtGST_Farbe_1.Text = Lese_INI_Wert(GEOINT_INI, "GST_Farbe1_Werte", String.Empty, False)
            txtGST_Farbe_2.Text = Lese_INI_Wert(GEOINT_INI, "GST_Farbe2_Werte", String.Empty, False)
            txtGST_Farbe_3.Text = Lese_INI_Wert(GEOINT_INI, "GST_Farbe3_Werte", String.Empty, False)
            txtGST_Farbe_4.Text = Lese_INI_Wert(GEOINT_INI, "GST_Farbe4_Werte", String.Empty, False)
            txtGST_Farbe_5.Text = Lese_INI_Wert(GEOINT_INI, "GST_Farbe5_Werte", String.Empty, False)

            txtDES_Farbe_1.Text = Lese_INI_Wert(GEOINT_INI, "DES_Farbe1_Werte", String.Empty, False)
            txtDES_Farbe_2.Text = Lese_INI_Wert(GEOINT_INI, "DES_Farbe2_Werte", String.Empty, False)
            txtDES_Farbe_3.Text = Lese_INI_Wert(GEOINT_INI, "DES_Farbe3_Werte", String.Empty, False)
            txtDES_Farbe_4.Text = Lese_INI_Wert(GEOINT_INI, "DES_Farbe4_Werte", String.Empty, False)
            txtDES_Farbe_5.Text = Lese_INI_Wert(GEOINT_INI, "DES_Farbe5_Werte", String.Empty, False)

            'GEOINT-Einstellungen - AUTOGRAF SCH

            txtSY31.Text = Lese_INI_Wert(GEOINT_INI, "AUTOGRAF_SY_31", "31", True)
            txtSY32.Text = Lese_INI_Wert(GEOINT_INI, "AUTOGRAF_SY_32", "32", True)
            txtSY81.Text = Lese_INI_Wert(GEOINT_INI, "AUTOGRAF_SY_81", "81", True)
            txtSY82.Text = Lese_INI_Wert(GEOINT_INI, "AUTOGRAF_SY_82", "82", True)
            txtSY83.Text = Lese_INI_Wert(GEOINT_INI, "AUTOGRAF_SY_83", "83", True)
            txtSY6.Text = Lese_INI_Wert(GEOINT_INI, "AUTOGRAF_SY_6", "6", True)

            ' The count decides how many numbered keys are read. With the default of 5, the loop
            ' reads Linienarten_Startcode1 to Linienarten_Startcode5 and the matching
            ' Linienarten_Art keys.
            Dim Startcodeanzahl As Integer = CInt(Lese_INI_Wert(GEOINT_INI, "Linienarten_Anzahl_Startcodes", "5", True))
            ' Clearing first keeps a repeated read from adding duplicate rows.
            DataGridView_AUTOgraf.Rows.Clear()
            For cnt As Integer = 1 To Startcodeanzahl
                Dim Startcode As String = Lese_INI_Wert(GEOINT_INI, "Linienarten_Startcode" & cnt, String.Empty, False)
                ' Slots with a blank start code are skipped, so the grid can end up with fewer
                ' rows than the stored count.
                If Startcode.Trim <> String.Empty Then
                    Dim Linienart As String = Lese_INI_Wert(GEOINT_INI, "Linienarten_Art" & cnt, String.Empty, False)
                    ' A line type that is not among the items of cLinienart is blanked. This keeps
                    ' the grid cell from holding a value its list does not offer.
                    If Not cLinienart.Items.Contains(Linienart) Then Linienart = String.Empty
                    DataGridView_AUTOgraf.Rows.Add(Startcode, Linienart, LinienartenVorschau(Linienart))
                End If
            Next cnt

            ' Reset after the rows are added, so the freshly loaded grid counts as unedited.
            _AUTOgraf_Linienarten_wurden_bearbeitet = False

            ' The count check is needed because setting SelectedIndex to 0 on an empty list
            ' throws. It also guarantees a selection before the stored value is searched.
            If cmbLinienart_Standard.Items.Count > 0 Then
                cmbLinienart_Standard.SelectedIndex = 0
                Combobox_suche_Wert(cmbLinienart_Standard, Lese_INI_Wert(GEOINT_INI, "Linienarten_Art_Standard", String.Empty, False))
            End If

            If cmbLinienart_SY_31_32.Items.Count > 0 Then
                cmbLinienart_SY_31_32.SelectedIndex = 0
                Combobox_suche_Wert(cmbLinienart_SY_31_32, Lese_INI_Wert(GEOINT_INI, "Linienarten_Art_AUTOGRAF_Flächen", String.Empty, False))
            End If

            If cmbLinienart_SY_6.Items.Count > 0 Then
                cmbLinienart_SY_6.SelectedIndex = 0
                Combobox_suche_Wert(cmbLinienart_SY_6, Lese_INI_Wert(GEOINT_INI, "Linienarten_Art_AUTOGRAF_Bäume", String.Empty, False))
            End If

            ' The sort mode is stored as a list index, read the same way as the other index
            ' settings.
            cmbLiniensortierung.SelectedIndex = CInt(Lese_INI_Wert(GEOINT_INI, "Liniensortierung", "0", True))

            ' The colour settings are read last from the same source. They are skipped if any
            ' earlier step has thrown.
            Lese_GEOINT_INI_Farben(GEOINT_INI)

        Catch ex As Exception
            ' Any failure in the outer block ends loading at that point and reports the exception
            ' with this message.
            Fehlermeldung(ex, "Fehler beim Lesen der GEOINT.INI!")
        End Try

    End Sub

#End Region


#End Region

End Class
