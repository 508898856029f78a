' Writes the settings shown on the main form's option controls into an INI file at a given path,
' using Nini's IniConfigSource. The existing file is loaded first, then each setting is passed
' through Speichere_INI_Wert together with a fallback value. Lese_INI_Wert is used once, to read
' back the previous line-type count. The line-type rows from DataGridView_AUTOgraf are written
' last: the old numbered entries are blanked and the file is saved once, then the rows and the
' final count are stored before a second save. Any exception ends the method and is reported
' through Fehlermeldung rather than passed to the caller.
Imports System.IO
Imports System.Linq
Imports System.Runtime.Serialization.Formatters.Binary
Imports NorbeTia_Verwaltung.clsUpdate
Imports Janus.Windows.GridEX.EditControls
Imports Nini
Imports Nini.Config
Imports OpenNETCF.IO
Imports System.Data.SqlTypes
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports Microsoft.Win32

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pfad is the full path of the INI file; it need not exist yet, since loading is skipped when
    ''' it is missing and Save writes it anew.
    ''' </summary>
    Private Sub Speichere_GEOINT_ini(ByVal Pfad As String)
        Try
            Dim ini As New IniConfigSource

            ' Loading keeps the file's current contents in the source, so the saves below write
            ' them back together with the values set here.
            If File.Exists(Pfad) Then
                ini.Load(Pfad)
            End If
            ' Case sensitivity is switched off after loading, so the key lookups done by the
            ' writes below do not depend on capitalisation.
            ini.CaseSensitive = False

            ' A missing or empty file yields no sections; adding the GEOINT section makes sure one
            ' config exists before any value is written.
            If ini.Configs.Count <= 0 Then ini.Configs.Add("GEOINT")

            ' Numeric controls pass their Value directly; the last argument is the fallback handed
            ' to Speichere_INI_Wert, here 9 for the maximum point size.
            Speichere_INI_Wert(ini, "Grafik_Punkt_Maximalgröße", txtPunktMaximalgröße.Value, 9)
            Speichere_INI_Wert(ini, "Grafik_Text_Minimalgröße", txtTextMinimalgröße.Value, 8)
            Speichere_INI_Wert(ini, "Grafik_Linie_Maximalbreite", txtLinieMaximalbreite.Value, 4)
            ' Checkboxes are stored as the strings "1" or "0"; IIf returns Object and evaluates
            ' both branches, which has no side effects here because both are constants.
            Speichere_INI_Wert(ini, "Grafik_Farbe_anhand_DES", IIf(chkGrafik_Farbe_anhand_DES.Checked, "1", "0"), "0")
            Speichere_INI_Wert(ini, "Grafik_Detailmodus_ab_n_Metern", txtGrafik_Details.Value, 200)
            Speichere_INI_Wert(ini, "Grafik_Umringfaktor", txtGrafik_Umringsfaktor_Berechnungszoom.Value, 1.75)
            ' Combo settings stored by SelectedIndex depend on the order of the list entries, so
            ' reordering the items changes what existing files mean.
            Speichere_INI_Wert(ini, "Grafik_Punktauswahl_AltNeu", cmbGrafik_Punktauswahl_AltNeu.SelectedIndex, 0)
            Speichere_INI_Wert(ini, "Grafik_API", cmbGrafik_Schnittstelle.SelectedIndex, 1)

            Speichere_INI_Wert(ini, "TrafoRestVertArt", cmbArtDerRestklaffenverteilung.SelectedIndex, 0)
            ' Here SelectedValue is stored instead of the index, so the saved value does not
            ' depend on the list order; the fallback is "NW".
            Speichere_INI_Wert(ini, "Land", cmbBundesland.SelectedValue, "NW")

            'Speichern der Einstellungen in die INI-Datei
            Speichere_INI_Wert(ini, "PNR_Suchradius", txtPNRSuchradius.Value, 1)
            Speichere_INI_Wert(ini, "Erdradius", txtErdradius.Value, 6382)
            Speichere_INI_Wert(ini, "Beziehung_SY_BEM", cmbBeziehung_SY_BEM.SelectedIndex, 0)
            Speichere_INI_Wert(ini, "DB_Komprimieren", IIf(chkDatenbankenKomprimieren.Checked, "1", "0"), 0)
            Speichere_INI_Wert(ini, "PNR_Inkrement", txtPNR_Inkrement.Value, 1)
            Speichere_INI_Wert(ini, "Vorwahl_Berechnung", cmbVorwahlBerechnung.SelectedIndex, 0)
            Speichere_INI_Wert(ini, "Auswahllisten_Auswahl_merken", IIf(chkAuswahllisten_Auswahl_merken.Checked, "1", "0"), "1")
            Speichere_INI_Wert(ini, "PNR_OA_verschiedene_Nummernbereiche", IIf(chkPNR_OA_Automatik_je_Objektart.Checked, "1", "0"), "0")
            Speichere_INI_Wert(ini, "Kontrollpunkt_anbieten", IIf(chkKontrollpunkt_anbieten.Checked, "1", "0"), "0")
            Speichere_INI_Wert(ini, "Datenaustausch_Kontrollpunkt_Prüfung", IIf(chkDatenaustausch_Kontrollpunkt_Prüfung.Checked, "1", "0"), "1")
            Speichere_INI_Wert(ini, "GPS_internes_Modul_nutzen", IIf(chkInternesGPSnutzen.Checked, "1", "0"), "1")

            'Sichern
            Speichere_INI_Wert(ini, "Sicherung_Aktiv", IIf(chkProjekteSichern.Checked, "1", "0"), "0")
            ' The field is updated alongside the INI entry, so it matches what was just written.
            _Sicherung_in_INI_eingestellt = chkProjekteSichern.Checked
            ' The tablet build takes the backup folder from a free text box, while other builds
            ' take the SelectedValue of the drive combo; both write the same key.
            If Tablet_Version Then
                Speichere_INI_Wert(ini, "Sicherung_Verzeichnis", txtSicherungsverzeichnis.Text, String.Empty)
            Else
                Speichere_INI_Wert(ini, "Sicherung_Verzeichnis", cmbSicherungslaufwerk.SelectedValue, String.Empty)
            End If
            Dim wert As String
            ' Index 1 is stored as "10" and index 2 as "20"; index 0, a deselected combo (-1) and
            ' any other index all fall back to "5".
            Select Case cmbSicherungsintervall.SelectedIndex
                Case 1
                    wert = "10"
                Case 2
                    wert = "20"
                Case Else
                    wert = "5"
            End Select
            Speichere_INI_Wert(ini, "Sicherung_Intervall", wert, "5")

            'Punktliste GST anzeigen
            Speichere_INI_Wert(ini, "Punktliste_GST_anzeigen", IIf(chkPunktliste_GST_anzeigen.Checked, "1", "0"), "1")
            Speichere_INI_Wert(ini, "Punktliste_GST_anzeigen_Art", cmbPunktliste_GST_anzeigen.SelectedValue, "GST")
            ' When the checkbox is set, the stored value is the combo index plus one, so 0 is left
            ' to mean "off"; for example, index 2 is stored as 3 and an unchecked box as "0".
            Speichere_INI_Wert(ini, "Punktfelder_Infotyp", IIf(chkPNRFelder_GST_anzeigen.Checked, (cmbPNRFelder_GST_anzeigen.SelectedIndex + 1), "0"), "0")

            'Kanalteilung
            Speichere_INI_Wert(ini, "Kanal_Prismenabstand", txtKanal_Prismenabstand.Value, 1)
            Speichere_INI_Wert(ini, "Kanal_Fehlertoleranz", txtKanal_Fehlertoleranz.Value, 0)
            Speichere_INI_Wert(ini, "Kanal_KonstanterAbstand", txtKanal_KonstanterAbstand.Value, 0)
            Speichere_INI_Wert(ini, "Kanal_FehlerVerteilen", IIf(chkKanal_FehlerVerteilen.Checked, "1", "0"), 1)

            'Absteckung
            Speichere_INI_Wert(ini, "Absteckung_PNR_Zuschlag", txtAbsteckung_PNR_Zuschlag.Text, "0")
            Speichere_INI_Wert(ini, "Absteckung_PNR_Zuschlag_Abfragen", IIf(chkAbsteckung_PNR_ZuschlagAbfragen.Checked, "1", "0"), 0)
            Speichere_INI_Wert(ini, "Absteckung_Punktcode", cmbAbsteckungPunktcode.SelectedValue, "0")

            'GPS-Parameter
            Speichere_INI_Wert(ini, "GPS_KQ_Prüfen", cmbGPS_Kontrolle_Qualität.SelectedValue, "nur Pos.")
            Speichere_INI_Wert(ini, "GPS_DOP_Prüfen", cmbGPS_Kontrolle_DOP.SelectedValue, "PDOP")
            ' Format uses the current culture, so the decimal separator written depends on the
            ' system settings; the fallbacks are written with a comma, as 0.03 becomes "0,030"
            ' under a German culture.
            Speichere_INI_Wert(ini, "GPS_KQ_Max", Format(txtGPS_Kontrolle_KQ.Value, "0.000"), "0,030")
            Speichere_INI_Wert(ini, "GPS_DOP_Max", Format(txtGPS_Kontrolle_DOP.Value, "0.0"), "6,0")
            Speichere_INI_Wert(ini, "GPS_schlechte_Epochen_verwerfen", IIf(chkGPS_Messung_schlechte_Epochen_verwerfen.Checked, "1", "0"), 0)
            Speichere_INI_Wert(ini, "GPS_Elevationswinkel", txtGPS_Elevationsmaske.Value, "10")
            Speichere_INI_Wert(ini, "GPS_Höhenoffset", Format(txtGPS_Höhenoffset.Value, "0.000"), "0,000")
            Speichere_INI_Wert(ini, "GPS_Messung_beenden", IIf(chkGPS_Messung_automatisch_beenden.Checked, "1", "0"), 1)
            Speichere_INI_Wert(ini, "GPS_Messung_beenden_Epochen", txtGPS_Messung_automatisch_beenden_Epochen.Value, "15")
            Speichere_INI_Wert(ini, "GPS_PunkteSortiertExportieren", IIf(chkGPS_PunkteSortiertExportieren.Checked, "1", "0"), 0)
            Speichere_INI_Wert(ini, "GPS_Messungsverzögerung", Format(txtGPS_Messung_Messungsverzögerung.Value, "0.0"), "0,0")
            Speichere_INI_Wert(ini, "GPS_Nachmessen_max_Durchläufe", txtGPS_Nachmessung_Anzahl.Value, "3")
            Speichere_INI_Wert(ini, "GPS_Abweichung_Epochen_Max", Format(txtGPS_Einzelmessung_im_Durchmesser.Value, "0.000"), "0,030")
            Speichere_INI_Wert(ini, "GPS_Default_GST", cmbGPS_DefaultGST.SelectedValue, "2100")
            Speichere_INI_Wert(ini, "GPS_AH", Format(txtGPS_Antennenhöhe_Fix.Value, "0.000"), "2,000")
            Speichere_INI_Wert(ini, "GPS_AH_Fix", IIf(chkGPS_Antennenhöhe_Fix.Checked, "1", "0"), 0)
            Speichere_INI_Wert(ini, "GPS_Mittelung_VRS", IIf(chkGPS_Mittelung_VRS.Checked, "1", "0"), 0)
            Speichere_INI_Wert(ini, "GPS_Mittelung_Zeit", IIf(chkGPS_Mittelung_ZeitlicherAbstand.Checked, "1", "0"), 0)
            Speichere_INI_Wert(ini, "GPS_Mittelung_ZeitMinuten", txtGPS_Mittelung_ZeitlicherAbstand.Value, "30")

            'Fotoqualität
            Speichere_INI_Wert(ini, "Foto_Qualität_Messung", tbFotos_Messung.Value, "80")
            Speichere_INI_Wert(ini, "Foto_Qualität_Projekt", tbFotos_Projekt.Value, "80")

            'Auswertung
            Speichere_INI_Wert(ini, "Vorwahl_Auswertung_MittelungPunktcodes", IIf(chkAuswertung_Mittelung_Punktcodes.Checked, "1", "0"), 1)
            Speichere_INI_Wert(ini, "Codierung_erster_Standpunkt_örtlich", IIf(chkAuswertung_erster_Standpunkt_örtlich.Checked, "1", "0"), 0)
            Speichere_INI_Wert(ini, "Standpunkt_ohne_Ziele_immer_örtlich", IIf(chkAuswertung_Standpunkt_ohne_Ziele.Checked, "1", "0"), 1)
            Speichere_INI_Wert(ini, "Messung_E_Winkel", cmbEMessung_Winkel.SelectedIndex, "0")

            'Kompasskorrektur
            Speichere_INI_Wert(ini, "Kompasskorrektur", cmbKompasskorrektur.SelectedValue, "0")

            'Linienziehen
            Speichere_INI_Wert(ini, "Linien_Hilfspunkte_StartPNR", txtHilfspunkte_StartPNR.Value, "700000")
            Speichere_INI_Wert(ini, "Linien_Hilfspunkte_GST", txtHilfspunkte_GST.Text, "9998")
            Speichere_INI_Wert(ini, "Linien_Hilfspunkte_Suchen", IIf(chkHilfspunkte_Suchen.Checked, "1", "0"), 1)

            'Tastaturfeedback
            Speichere_INI_Wert(ini, "Bildschirmtastatur_anzeigen", cmbBildschirmTastatur.SelectedIndex, "0")
            Speichere_INI_Wert(ini, "Tastenton_ausgeben", IIf(chkTastenton.Checked, "1", "0"), 1)

            'Einstellungen-Farben
            Speichere_INI_Wert(ini, "GST_Farbe1_Werte", txtGST_Farbe_1.Text, String.Empty)
            Speichere_INI_Wert(ini, "GST_Farbe2_Werte", txtGST_Farbe_2.Text, String.Empty)
            Speichere_INI_Wert(ini, "GST_Farbe3_Werte", txtGST_Farbe_3.Text, String.Empty)
            Speichere_INI_Wert(ini, "GST_Farbe4_Werte", txtGST_Farbe_4.Text, String.Empty)
            Speichere_INI_Wert(ini, "GST_Farbe5_Werte", txtGST_Farbe_5.Text, String.Empty)
            ' Colours are stored as decimal "R,G,B" components without alpha; for example, a
            ' button with BackColor Color.Red gives "255,0,0". The fallbacks are built the same
            ' way from named colours.
            Speichere_INI_Wert(ini, "GST_Farbe1", cmdGST_Farbe_1.BackColor.R & "," & cmdGST_Farbe_1.BackColor.G & "," & cmdGST_Farbe_1.BackColor.B, Color.Green.R & "," & Color.Green.G & "," & Color.Green.B)
            Speichere_INI_Wert(ini, "GST_Farbe2", cmdGST_Farbe_2.BackColor.R & "," & cmdGST_Farbe_2.BackColor.G & "," & cmdGST_Farbe_2.BackColor.B, Color.Orange.R & "," & Color.Orange.G & "," & Color.Orange.B)
            Speichere_INI_Wert(ini, "GST_Farbe3", cmdGST_Farbe_3.BackColor.R & "," & cmdGST_Farbe_3.BackColor.G & "," & cmdGST_Farbe_3.BackColor.B, Color.Red.R & "," & Color.Red.G & "," & Color.Red.B)
            Speichere_INI_Wert(ini, "GST_Farbe4", cmdGST_Farbe_4.BackColor.R & "," & cmdGST_Farbe_4.BackColor.G & "," & cmdGST_Farbe_4.BackColor.B, Color.White.R & "," & Color.White.G & "," & Color.White.B)
            Speichere_INI_Wert(ini, "GST_Farbe5", cmdGST_Farbe_5.BackColor.R & "," & cmdGST_Farbe_5.BackColor.G & "," & cmdGST_Farbe_5.BackColor.B, Color.White.R & "," & Color.White.G & "," & Color.White.B)
            Speichere_INI_Wert(ini, "DES_Farbe1_Werte", txtDES_Farbe_1.Text, String.Empty)
            Speichere_INI_Wert(ini, "DES_Farbe2_Werte", txtDES_Farbe_2.Text, String.Empty)
            Speichere_INI_Wert(ini, "DES_Farbe3_Werte", txtDES_Farbe_3.Text, String.Empty)
            Speichere_INI_Wert(ini, "DES_Farbe4_Werte", txtDES_Farbe_4.Text, String.Empty)
            Speichere_INI_Wert(ini, "DES_Farbe5_Werte", txtDES_Farbe_5.Text, String.Empty)
            Speichere_INI_Wert(ini, "DES_Farbe1", cmdDES_Farbe_1.BackColor.R & "," & cmdDES_Farbe_1.BackColor.G & "," & cmdDES_Farbe_1.BackColor.B, Color.Green.R & "," & Color.Green.G & "," & Color.Green.B)
            Speichere_INI_Wert(ini, "DES_Farbe2", cmdDES_Farbe_2.BackColor.R & "," & cmdDES_Farbe_2.BackColor.G & "," & cmdDES_Farbe_2.BackColor.B, Color.Orange.R & "," & Color.Orange.G & "," & Color.Orange.B)
            Speichere_INI_Wert(ini, "DES_Farbe3", cmdDES_Farbe_3.BackColor.R & "," & cmdDES_Farbe_3.BackColor.G & "," & cmdDES_Farbe_3.BackColor.B, Color.Red.R & "," & Color.Red.G & "," & Color.Red.B)
            Speichere_INI_Wert(ini, "DES_Farbe4", cmdDES_Farbe_4.BackColor.R & "," & cmdDES_Farbe_4.BackColor.G & "," & cmdDES_Farbe_4.BackColor.B, Color.White.R & "," & Color.White.G & "," & Color.White.B)
            Speichere_INI_Wert(ini, "DES_Farbe5", cmdDES_Farbe_5.BackColor.R & "," & cmdDES_Farbe_5.BackColor.G & "," & cmdDES_Farbe_5.BackColor.B, Color.White.R & "," & Color.White.G & "," & Color.White.B)

            'Einstellungen-Liniensymbole
            Speichere_INI_Wert(ini, "AUTOGRAF_SY_31", txtSY31.Text, "31")
            Speichere_INI_Wert(ini, "AUTOGRAF_SY_32", txtSY32.Text, "32")
            Speichere_INI_Wert(ini, "AUTOGRAF_SY_81", txtSY81.Text, "81")
            Speichere_INI_Wert(ini, "AUTOGRAF_SY_82", txtSY82.Text, "82")
            Speichere_INI_Wert(ini, "AUTOGRAF_SY_83", txtSY83.Text, "83")
            Speichere_INI_Wert(ini, "AUTOGRAF_SY_6", txtSY6.Text, "6")

            ' SelectedItem is tested first because SelectedValue.ToString would throw when nothing
            ' is selected; in that case an empty string is written instead.
            If cmbLinienart_Standard.SelectedItem IsNot Nothing Then
                Speichere_INI_Wert(ini, "Linienarten_Art_Standard", cmbLinienart_Standard.SelectedValue.ToString, String.Empty)
            Else
                Speichere_INI_Wert(ini, "Linienarten_Art_Standard", String.Empty, String.Empty)
            End If
            If cmbLinienart_SY_31_32.SelectedItem IsNot Nothing Then
                Speichere_INI_Wert(ini, "Linienarten_Art_AUTOGRAF_Flächen", cmbLinienart_SY_31_32.SelectedValue.ToString, String.Empty)
            Else
                Speichere_INI_Wert(ini, "Linienarten_Art_AUTOGRAF_Flächen", String.Empty, String.Empty)
            End If
            If cmbLinienart_SY_6.SelectedItem IsNot Nothing Then
                Speichere_INI_Wert(ini, "Linienarten_Art_AUTOGRAF_Bäume", cmbLinienart_SY_6.SelectedValue.ToString, String.Empty)
            Else
                Speichere_INI_Wert(ini, "Linienarten_Art_AUTOGRAF_Bäume", String.Empty, String.Empty)
            End If
            Speichere_INI_Wert(ini, "Liniensortierung", cmbLiniensortierung.SelectedIndex, "0")
            'Linienarten
            For i As Integer = 1 To CInt(Lese_INI_Wert(ini, "Linienarten_Anzahl_Startcodes", "5", True))
                Speichere_INI_Wert(ini, "Linienarten_Startcode" & i, String.Empty, String.Empty)
                Speichere_INI_Wert(ini, "Linienarten_Art" & i, String.Empty, String.Empty)
            Next

            ' The first save writes all settings with the numbered line-type keys emptied; if the
            ' grid loop below throws, the file keeps this state.
            ini.Save(Pfad)

            ' counter is the next number to assign, so the numbering stays contiguous even when
            ' grid rows are skipped.
            Dim counter As Integer = 1
            For i As Integer = 0 To DataGridView_AUTOgraf.Rows.Count - 1

                Dim row As DataGridViewRow = DataGridView_AUTOgraf.Rows.Item(i)
                ' Rows whose first cell is Nothing or only whitespace are skipped and do not use
                ' up a number; for example, rows "A", blank, "B" are written as Startcode1=A and
                ' Startcode2=B.
                If Not row.Cells(0).Value Is Nothing AndAlso row.Cells(0).Value.ToString.Trim <> String.Empty Then
                    Speichere_INI_Wert(ini, "Linienarten_Startcode" & counter, row.Cells(0).Value.ToString.Trim, String.Empty)
                    If Not row.Cells(1).Value Is Nothing Then
                        ' The second cell's Value is passed as it is, without trimming or
                        ' ToString, unlike the start code above.
                        Speichere_INI_Wert(ini, "Linienarten_Art" & counter, row.Cells(1).Value, String.Empty)
                    Else
                        Speichere_INI_Wert(ini, "Linienarten_Art" & counter, String.Empty, String.Empty)
                    End If
                    counter += 1
                End If
                row = Nothing
            Next
            ' counter - 1 is the number of rows actually written (2 in the example above) and
            ' becomes the count read back and blanked on the next save.
            Speichere_INI_Wert(ini, "Linienarten_Anzahl_Startcodes", counter - 1, "5")

            ' The second save stores the grid entries and the new count on top of the state
            ' written by the first save.
            ini.Save(Pfad)

        Catch ex As Exception

            ' The exception is reported with a fixed message and not rethrown, so the caller
            ' carries on without knowing whether the file was written completely.
            Fehlermeldung(ex, "Fehler beim Speichern der GEOINT.INI!")

        End Try
    End Sub

End Class
