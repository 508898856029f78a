' Manages the list of polar points on a survey form: the add button checks the point on screen,
' writes it back into the list and then creates the next point, and the delete button removes the
' current point. The list `_Polarpunkte` and the index `Position_aktuell` are shared by every
' method here, and each path leaves `Position_aktuell` pointing at a valid entry before the view
' is redrawn with `Aktuellen_Polarpunkt_anzeigen`. `Neupunkt_hinzu` seeds a new point from its
' predecessor: the number is incremented and the code, reflector height, SY, cleaned remark and an
' open line are carried over. The flags `_Verarbeite_Tastendruck` and `_PNR_wird_vervollständigt`
' stop the lost-focus handlers from running again while a completed number is written back into a
' field.
Imports MideVo_Controls
Imports Resco.Controls.DetailView
Imports Nini.Ini

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form


    ''' <summary>
    ''' Runs its checks in a fixed order, and any failing check returns before the list changes.
    ''' Only after every check passes is the shown point written back and the next point created.
    ''' </summary>
    Private Sub cmdHinzu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHinzu.Click

        Try

            ' A running measurement blocks adding unless it is a tracking measurement. In tracking
            ' mode, a later check still requires a nonzero distance.
            If Messung_Trackingmessung_aktiv() = False AndAlso Messung_läuft = True Then
                Beep()
                Exit Sub
            End If

            ' The count includes the point currently being edited, so with a limit of 10 and 10
            ' entries in the list, adding is refused.
            If Globale_Objekte.Demomodus = True AndAlso _Polarpunkte.Count >= Globale_Objekte.Demomodus_Berechnungspunkte_maximal Then
                Beep()
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & Globale_Objekte.Demomodus_Berechnungspunkte_maximal & " Punkten je Berechnung in der Demoversion wurde erreicht!")
                Exit Sub
            End If


            ' Called before any field is read, so the checks below see the values it refreshes.
            Aktualisiere_Detailview_Werte(True)

            ' "0" counts as having no number, which matches the "0" that Neupunkt_hinzu gives a
            ' point that has no predecessor.
            If txtPNR_N.Value Is Nothing OrElse txtPNR_N.Value.ToString.Trim = "0" OrElse txtPNR_N.Value.ToString.Trim = "" Then
                Beep()
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte erst eine Punktnummer für diesen Punkt eingeben.")
                txtPNR_N.SetFocus()
                Exit Sub
            End If

            If Linienerfassung_prüfen() = False Then Exit Sub

            ' A point with S=0, R=0 and Z of 0 or 100 counts as unmeasured. It is only rejected
            ' when it is the last point in the list, so earlier points that are being edited may
            ' keep such values.
            If txtS.Value = 0 AndAlso txtR.Value = 0 Then
                If txtZ.Value = 0 OrElse txtZ.Value = 100 Then
                    If Position_aktuell = _Polarpunkte.Count - 1 Then
                        Beep()
                        Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Der aktuelle Punkt hat noch keine Messwerte!")
                        txtPNR_N.SetFocus()
                        Exit Sub
                    End If
                End If
            End If

            If Messung_Trackingmessung_aktiv() AndAlso txtS.Value = 0 Then
                Beep()
                Exit Sub
            End If

            Select Case Me.Punktcode_in_Combobox

                ' Reference targets must exist and have the position and/or height their code
                ' needs. With the Z-only code, an HP value in the target remark replaces the
                ' stored height and skips the lookup entirely.
                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z

                    'Anschlussziel: prüfen ob Lage bzw. Höhe gefunden wird!

                    If Me.Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z Then
                        ' Double.MinValue is the result that is compared against to mean that no
                        ' HP value was found in the remark.
                        If Funktionen.HP_aus_Bemerkung(txtBemerkungZielpunkt.Text) <> Double.MinValue Then
                            'keine Einschränkung notwendig, da HP vorhanden ist
                            Exit Select
                        End If
                    End If

                    Dim pnr As String = txtPNR_N.Value
                    Dim index As Integer = -1
                    Dim pkt As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(pnr, index)

                    If pkt Is Nothing Then
                        'kein Punkt verfügbar!!
                        Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Punkt " & txtPNR_N.Value & " nicht vorhanden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                        Exit Sub
                    Else
                        'Punkt wurde gefunden!!
                        Dim lage As Lage = Nothing
                        Dim höhe As Höhe = Nothing

                        ' The Boolean in the field's Tag chooses the old-point or new-point
                        ' lookup, and the same flag chooses the "Altpunkt"/"Neupunkt" label in the
                        ' message.
                        If CBool(txtPNR_N.Tag) Then
                            Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(pkt, lage, höhe, "", "", True, True, True)
                        Else
                            Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(pkt, lage, höhe, "", "", True, True, True)
                        End If

                        Dim meldungstext As String = ""
                        Dim check_lage As Boolean
                        Dim check_höhe As Boolean
                        Dim fehlt_lage_oder_höhe As Boolean

                        ' Both check flags start as False, so YX never tests the height and Z
                        ' never tests the position.
                        Select Case Me.Punktcode_in_Combobox
                            Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                                check_lage = True
                                check_höhe = True
                                meldungstext &= "Anschlussziel Y/X/Z" & Environment.NewLine & Environment.NewLine
                            Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                                check_lage = True
                                meldungstext &= "Anschlussziel Y/X" & Environment.NewLine & Environment.NewLine
                            Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                                check_höhe = True
                                meldungstext &= "Anschlussziel Z" & Environment.NewLine & Environment.NewLine
                        End Select

                        meldungstext &= If(CBool(txtPNR_N.Tag), "Altpunkt ", "Neupunkt ") & txtPNR_N.Text & ": " & Environment.NewLine & Environment.NewLine

                        If check_lage = True AndAlso lage Is Nothing Then
                            meldungstext &= "Keine Lage im aktuellen LST gefunden!" & Environment.NewLine
                            fehlt_lage_oder_höhe = True
                        End If

                        ' Only YXZ can reach this point without a height, because the Z code with
                        ' an HP value in the remark has already left the Select.
                        If check_höhe = True AndAlso höhe Is Nothing Then
                            'prüfen, ob Höhe in Bemerkung vorhanden ist!
                            Dim hp As Double = Funktionen.HP_aus_Bemerkung(txtBemerkungZielpunkt.Text)
                            If hp = Double.MinValue Then
                                'keine Höhe gefunden!
                                meldungstext &= "Keine Höhe im aktuellen HST gefunden!" & Environment.NewLine
                                fehlt_lage_oder_höhe = True
                            End If
                        End If

                        If fehlt_lage_oder_höhe = True Then

                            ' A result of 1 aborts the add. Any other result goes on as if the
                            ' missing values were ignored.
                            Dim ret As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen(meldungstext, 1, {"Ignorieren", "Abbrechen"}, -1)
                            If ret = 1 Then Exit Sub

                        End If

                    End If

            End Select

            ' With free stationing, a single point at index 0, no continued measurement and the
            ' code Neubestimmung, no target points exist. The user therefore confirms local
            ' coordinates, and No leaves everything unchanged.
            If chkFreieStationierung.Checked = True AndAlso _Polarpunkte.Count = 1 AndAlso Position_aktuell = 0 AndAlso chkFortgesetzteMessung.Checked = False AndAlso Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then

                Dim Meldungstext As String = "Keine Zielpunkte vorhanden, örtliche Koordinaten berechnen?"
                ' The switch notice only appears when the current LST differs from the local one
                ' read from the INI and the current status is not already local.
                If Globale_Objekte.Parameter.LST <> _lokaler_LST_laut_INI AndAlso Not Globale_Objekte.Parameter.Lagestatus_aktuell.Abbildungsvorschrift = Lagestatus.Abbildungsvorschriften.lokal Then
                    Meldungstext &= Environment.NewLine & Environment.NewLine & ">> LST wird auf '" & _lokaler_LST_laut_INI & "' (lokal) umgestellt"
                End If

                Dim msg As MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen(Meldungstext, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question)
                If msg = MsgBoxResult.No Then
                    cmdHinzu.Focus()
                    Exit Sub
                Else
                    'örtliche Koordinaten berechnen wird freigegeben

                    If Globale_Objekte.Parameter.LST <> _lokaler_LST_laut_INI AndAlso Not Globale_Objekte.Parameter.Lagestatus_aktuell.Abbildungsvorschrift = Lagestatus.Abbildungsvorschriften.lokal Then
                        ' The LST and the default LST used for new points are only switched when
                        ' adding the LST to the project returns True. Otherwise the add goes on
                        ' with the old system.
                        If Funktionen.LST_zum_Projekt_hinzu(_lokaler_LST_laut_INI, True, 0, 0) = True Then
                            Globale_Objekte.Parameter.LST = _lokaler_LST_laut_INI
                            _Default_LST = _lokaler_LST_laut_INI
                        End If
                    End If

                End If

            End If


            ' The sound only plays when a new measurement ends up at the end of the list, not when
            ' an earlier point is edited.
            If _Bearbeiten_Modus = False AndAlso Position_aktuell = _Polarpunkte.Count - 1 Then

                'bei Neupunkten gibt es einen Signalton, falls erforderlich
                Funktionen.Sound_abspielen(Funktionen.Midevo_Sound.Messung_gespeichert)

            End If

            ' Writing back first means Neupunkt_hinzu reads the values just checked when it copies
            ' from the last point.
            Angezeigten_Polarpunkt_in_Liste_aktualisieren(True, True)
            Neupunkt_hinzu()


        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Hinzufügen eines Polarpunktes!")
        End Try

    End Sub
    ''' <summary>
    ''' An Einfüge_Position of -1 appends. An index of 0 or more replaces that entry, or inserts
    ''' there when the insert flag is set. The source point is the entry before the target index, or
    ''' the last entry when appending, and there is none at index 0.
    ''' </summary>
    Private Sub Neupunkt_hinzu(Optional ByVal Einfüge_Position As Integer = -1, _
                                Optional ByVal Fortgesetzte_Messung As Boolean = False, _
                                Optional ByVal bei_Einfügeposition_Insert_durchführen_statt_ersetzen As Boolean = False, _
                                Optional ByVal Fokus_Setzen As Boolean = True, _
                                Optional ByVal Punktcode_auf_Neubestimmung_setzen As Boolean = False)

        Try

            Dim Quellpunkt As Polarpunkt = Nothing

            ' An out-of-range replace index falls back to appending. An insert may use an index
            ' equal to Count, which also appends. Example: with Count 5, replacing at 7 becomes
            ' -1.
            If Einfüge_Position > _Polarpunkte.Count - 1 AndAlso bei_Einfügeposition_Insert_durchführen_statt_ersetzen = False Then
                Einfüge_Position = -1
            End If

            If Einfüge_Position < 0 Then
                If _Polarpunkte.Count > 0 Then Quellpunkt = _Polarpunkte(_Polarpunkte.Count - 1)
            ElseIf Einfüge_Position = 0 Then
                'nichts unernehmen
            Else
                ' For a target index n the source is entry n-1, so inserting at 3 copies from
                ' entry 2.
                Quellpunkt = _Polarpunkte(Einfüge_Position - 1)
            End If

            If Einfüge_Position = -1 Then
                'Einfügen wird am Ende angehängt
                If _Bearbeiten_Modus = True Then
                    'Der letzte Punkt wurde geändert
                    Dim msg As MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Neuen Punkt anhängen?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

                    ' In edit mode, appending needs confirmation. Cancel jumps back to the last
                    ' point instead of creating one.
                    If Not msg = MsgBoxResult.Ok Then
                        Position_aktuell = _Polarpunkte.Count - 1
                        Aktuellen_Polarpunkt_anzeigen(False)
                        cmdHinzu.Focus()
                        Exit Sub
                    End If
                End If

                ' If the last entry is still unmeasured (S=R=0, Z 0 or 100), no second empty point
                ' is appended. The view jumps to that entry instead. This is only checked when
                ' another point is shown or when the measurement is continued.
                If _Polarpunkte.Count > 0 AndAlso (Position_aktuell <> _Polarpunkte.Count - 1 OrElse Fortgesetzte_Messung = True) Then
                    If _Polarpunkte(_Polarpunkte.Count - 1).Messdaten.S = 0 _
                       AndAlso _Polarpunkte(_Polarpunkte.Count - 1).Messdaten.R = 0 _
                       AndAlso (_Polarpunkte(_Polarpunkte.Count - 1).Messdaten.Z = 100 OrElse _Polarpunkte(_Polarpunkte.Count - 1).Messdaten.Z = 0) Then

                        Position_aktuell = _Polarpunkte.Count - 1
                        Aktuellen_Polarpunkt_anzeigen(False)
                        DetailView1.SelectedItem = txtPNR_N
                        Exit Sub
                    End If
                End If
            End If


            ' The new point starts with number "0", which the add handler and txtPNR_N_Changed
            ' treat as having no number.
            Dim klon As New Polarpunkt(_Default_LST, _Default_HST, 0)
            klon.PNR = "0"

            If Not Quellpunkt Is Nothing Then
                Dim letzte_PNR As String = _Polarpunkte(_Polarpunkte.Count - 1).PNR
                ' The number is built from the last entry in the list, not from the source point,
                ' by adding PN_Inkrement as a decimal. The "." to "," swap assumes a culture with
                ' a comma decimal separator. Example: "12.5" plus "0.5" gives "13.0". A
                ' non-numeric number throws, and the catch shows an error dialog.
                klon.PNR = (Convert.ToDecimal(letzte_PNR.Replace(".", ",")) + Convert.ToDecimal(Globale_Objekte.Parameter.PN_Inkrement.Replace(".", ","))).ToString.Replace(",", ".")
            End If

            If Not Quellpunkt Is Nothing Then
                ' Copies the code, reflector height, SY and remark from the source. An Ignorieren
                ' code, or axis stake-out mode, resets the code to Neubestimmung. The E= and HP=
                ' tokens and the AUTOGRAF codes are stripped so that per-point information is not
                ' inherited.
                klon.Punktcode_SelectedIndex = Quellpunkt.Punktcode_SelectedIndex
                'Spezialfall Ignorieren bzw. Achsabsteckung: nicht weitergeben
                If klon.Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Ignorieren OrElse Achsabsteckung_Modus = True Then klon.Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                klon.Reflektorhöhe = Quellpunkt.Reflektorhöhe
                klon.SY = Quellpunkt.SY
                klon.Bemerkung = Funktionen.Bemerkung_AUTOGRAF_Codes_entfernen(Bemerkung_HP_Info_entfernen(Bemerkung_E_Info_entfernen(Quellpunkt.Bemerkung)))

                ' Index 1 is the autograph mode, which carries an open line forward. A single
                ' line-point capture on the source is copied directly. With several captures, the
                ' code searches backwards for the nearest point that has exactly one capture.
                If cmbTopografieModus.SelectedIndex = 1 Then
                    'Autografmodus!
                    If Quellpunkt.Linienerfassungen.Count = 1 AndAlso Quellpunkt.Linienerfassungen(0).Linienfunktion = Linienerfassung.eLinienfunktion.Linienpunkt Then
                        Dim neu As New Linienerfassung
                        neu.Linienfunktion = Quellpunkt.Linienerfassungen(0).Linienfunktion
                        neu.Linienart = Quellpunkt.Linienerfassungen(0).Linienart
                        klon.Linienerfassungen.Add(neu)
                    ElseIf Quellpunkt.Linienerfassungen.Count > 1 Then
                        Dim Position As Integer = Position_aktuell
                        If Einfüge_Position >= 0 Then Position = Einfüge_Position
                        ' The search only runs when the position is above 1, and it stops at the
                        ' first point with exactly one capture, copying it only if that capture is
                        ' a line point. Example: at position 4, if point 3 has two captures and
                        ' point 2 has one line point, point 2's line is copied.
                        If Position > 1 Then
                            For i = Position To 0 Step -1
                                If _Polarpunkte(i).Linienerfassungen.Count = 1 Then
                                    If _Polarpunkte(i).Linienerfassungen(0).Linienfunktion = Linienerfassung.eLinienfunktion.Linienpunkt Then
                                        Dim neu As New Linienerfassung
                                        neu.Linienfunktion = _Polarpunkte(i).Linienerfassungen(0).Linienfunktion
                                        neu.Linienart = _Polarpunkte(i).Linienerfassungen(0).Linienart
                                        klon.Linienerfassungen.Add(neu)
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

            End If

            ' This flag overrides whatever code was carried over from the source.
            If Punktcode_auf_Neubestimmung_setzen = True Then klon.Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung

            ' Manual SRZ entry starts Z at 100, which the unmeasured checks treat the same as 0.
            If _SRZ_Manuelle_Eingabe Then klon.Messdaten.Z = 100

            ' The line eccentricity is only inherited when the setting equals exactly this text.
            If Not Quellpunkt Is Nothing _
                AndAlso Globale_Objekte.Parameter.LinExzArt = "LExz. schräg (x)" Then

                klon.Messdaten.Exz_Lin = Quellpunkt.Messdaten.Exz_Lin

            End If

            ' Each of the three paths sets Position_aktuell to the index of the new point, so the
            ' view below shows that point.
            If Einfüge_Position < 0 Then
                'am Ende anhängen
                _Polarpunkte.Add(klon)
                Position_aktuell = _Polarpunkte.Count - 1
            Else
                If bei_Einfügeposition_Insert_durchführen_statt_ersetzen = False Then
                    _Polarpunkte(Einfüge_Position) = klon
                Else
                    _Polarpunkte.Insert(Einfüge_Position, klon)
                End If
                Position_aktuell = Einfüge_Position
            End If

        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Hinzufügen eines Polarpunktes!")
        End Try

        ' Runs even after an exception, so the view shows whatever state the list was left in.
        Aktuellen_Polarpunkt_anzeigen(False)

        If Fokus_Setzen = True Then DetailView1.SelectedItem = txtPNR_N

    End Sub

    Private Shared Function Bemerkung_E_Info_entfernen(ByVal Bemerkung As String) As String
        Return Bemerkung_Info_entfernen(Bemerkung, "E=")
    End Function
    Private Shared Function Bemerkung_HP_Info_entfernen(ByVal Bemerkung As String) As String
        Return Bemerkung_Info_entfernen(Bemerkung, "HP=")
    End Function
    ''' <summary>
    ''' Removes every token that starts with the prefix, up to but not including the next space. A
    ''' token at the end cuts off the rest of the text. The match uses the upper-cased text anywhere
    ''' in a word, so the prefix must be given in upper case. Example: "Mauer E=0.12 alt" with "E="
    ''' becomes "Mauer  alt", which is then trimmed at the ends only.
    ''' </summary>
    Private Shared Function Bemerkung_Info_entfernen(ByVal Bemerkung As String, ByVal zu_entfernende_Info As String) As String

        Try

            ' Empty or blank input returns String.Empty rather than the original whitespace.
            If Bemerkung Is Nothing OrElse Bemerkung.Trim = "" Then Return String.Empty

            Dim pos1 As Integer
            Dim pos2 As Integer
            Dim parent_Bemerkung As String = Bemerkung

            pos1 = parent_Bemerkung.ToUpper.IndexOf(zu_entfernende_Info)
            While pos1 > -1
                ' The search starts after the match, and each pass removes at least the prefix, so
                ' the loop ends.
                pos2 = parent_Bemerkung.IndexOf(" ", pos1 + 1)
                If pos2 > -1 Then
                    parent_Bemerkung = parent_Bemerkung.Remove(pos1, pos2 - pos1)
                Else
                    parent_Bemerkung = parent_Bemerkung.Substring(0, pos1)
                End If
                pos1 = parent_Bemerkung.ToUpper.IndexOf(zu_entfernende_Info)
            End While

            Return parent_Bemerkung.Trim

        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Anpassen der Bemerkungszeile ('" & Bemerkung & "')")
            ' On any error the remark is returned unchanged, after the error dialog.
            Return Bemerkung
        End Try

    End Function
    ''' <summary>
    ''' Only in autograph mode does it reject a line end combined with an arc start, comparing the
    ''' shown texts with their string forms. Every other combination or mode returns True.
    ''' </summary>
    Private Function Linienerfassung_prüfen() As Boolean

        If cmbTopografieModus.SelectedIndex = 1 Then
            Dim Linienfunktion As String = cmdAGLinienfunktion.Text
            If Linienfunktion = Linienerfassung.Linienfunktion_to_String(Linienerfassung.eLinienfunktion.Linienende) AndAlso cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktion_to_String(Linienerfassung.eBogenfunktion.Bogenanfang) Then
                Beep()
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte Linienfunktion prüfen:" & System.Environment.NewLine & _
                                                                   System.Environment.NewLine & "Eine Kombination aus Linienende '" & cmdAGLinienfunktion.Text & _
                                                                   "' und Bogenanfang '" & cmdAGBogenfunktion.Text & "' ist nicht möglich.")
                Me.cmdAGLinienfunktion.Focus()
                Return False
            End If
        End If

        Return True
    End Function


    Private Sub cmdLöschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLöschen.Click
        Try
            ' Unlike adding, deleting is also blocked during a tracking measurement.
            If Messung_läuft = True Then
                Beep()
                Exit Sub
            End If
            ' A BerechnungsschrittID above 0 means the point was already computed, so the delete
            ' needs the user's confirmation.
            If _Polarpunkte(Position_aktuell).BerechnungsschrittID > 0 Then
                'der Punkt wurde bereits berechnet!
                If Funktionen.Berechnung_Punkt_löschen_Abfrage(_Polarpunkte(Position_aktuell).PNR, _Polarpunkte(Position_aktuell).BerechnungsschrittID) = False Then
                    Exit Sub
                End If
            End If

            _Polarpunkte.RemoveAt(Position_aktuell)
            ' Moves to the previous point and clamps to 0. Example: deleting index 0 of 3 gives
            ' -1, then 0, which shows the former second point.
            Position_aktuell -= 1
            If Position_aktuell < 0 Then Position_aktuell = 0

            ' An empty list gets a fresh blank point, so Position_aktuell always indexes a valid
            ' entry.
            If _Polarpunkte.Count = 0 Then
                _Polarpunkte.Add(New Polarpunkt(_Default_LST, _Default_HST, 0))
                Position_aktuell = 0
                txtPNR_N.SetFocus()
            End If

            Aktuellen_Polarpunkt_anzeigen(False)
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Löschen eines Polarpunktes!")
        End Try
    End Sub

    Private Sub txtPNR_N_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_N.Changed
        ' The target detail fields are only enabled while a real number is entered; empty or "0"
        ' disables them.
        If txtPNR_N.Value Is Nothing OrElse txtPNR_N.Value = "0" OrElse txtPNR_N.Value = "" Then
            Zielpunkt_Details_enablen(False)
        Else
            Zielpunkt_Details_enablen(True)
        End If
    End Sub

    ''' <summary>
    ''' Completes a partially typed stake-out number. This only happens when the value differs from
    ''' the last one remembered, so leaving an unchanged field does not search again.
    ''' </summary>
    Private Sub txtPNR_Absteckung_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_Absteckung.LostFocus

        If _Verarbeite_Tastendruck = True Then Exit Sub

        _Zuletzt_Selektiertes_Control = txtPNR_Absteckung

        If Not _Verarbeite_Tastendruck AndAlso Not _PNR_wird_vervollständigt _
            AndAlso txtPNR_Absteckung.Value IsNot Nothing _
            AndAlso txtPNR_Absteckung.Value.ToString.Trim <> String.Empty _
            AndAlso txtPNR_Absteckung.Value.ToString.Trim <> "0" _
            AndAlso _letzte_PNR_Absteckung <> txtPNR_Absteckung.Value.ToString.Trim Then

            ' Both flags stay set while the completed value is assigned, so the handlers that
            ' check them return early instead of completing again.
            _Verarbeite_Tastendruck = True
            _PNR_wird_vervollständigt = True
            txtPNR_Absteckung.Value = Funktionen.Ermittle_Ähnliche_PNR(txtPNR_Absteckung.Value, Nothing, True, False, True, "", False, txtPNR_Absteckung.Tag)
            _Verarbeite_Tastendruck = False
            _PNR_wird_vervollständigt = False

        End If

        ' The value is remembered whether or not it was completed, and the stake-out mode is
        ' re-initialised in every case that gets past the guard.
        If txtPNR_Absteckung.Value IsNot Nothing Then
            _letzte_PNR_Absteckung = txtPNR_Absteckung.Value.ToString.Trim
        Else
            _letzte_PNR_Absteckung = String.Empty
        End If

        Initialisiere_Absteckungsmodus(False)

    End Sub
    ''' <summary>
    ''' Only values set in code, while the field is not selected, are remembered here. This stops
    ''' the lost-focus handler from completing a number that was set programmatically again.
    ''' </summary>
    Private Sub txtPNR_Absteckung_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_Absteckung.Changed
        ' Typed input is left for the lost-focus handler to complete.
        If DetailView1.SelectedItem Is txtPNR_Absteckung Then Exit Sub
        If txtPNR_Absteckung.Value IsNot Nothing AndAlso txtPNR_Absteckung.Value.ToString.Trim <> String.Empty AndAlso txtPNR_Absteckung.Value.ToString.Trim <> "0" Then
            _letzte_PNR_Absteckung = txtPNR_Absteckung.Value.ToString.Trim
        Else
            _letzte_PNR_Absteckung = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Checks and corrects the typed number and checks whether it exists. For reference-target
    ''' codes it also checks for a combined GPS measurement.
    ''' </summary>
    Private Sub txtPNR_N_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_N.LostFocus

        If _Verarbeite_Tastendruck = True Then Exit Sub

        _Zuletzt_Selektiertes_Control = txtPNR_N

        Funktionen.Punktnummerneingabe_prüfen_und_korrigieren(txtPNR_N)
        Neupunktnummer_vorhanden_prüfen()

        Select Case Me.Punktcode_in_Combobox

            Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z

                Prüfe_kombinierte_GPS_Messung()

        End Select
    End Sub

    ''' <summary>
    ''' The measurement buttons stay disabled in edit mode even when everything else is enabled. The
    ''' 1/0 result is converted to Boolean.
    ''' </summary>
    Private Sub Hauptform_Buttons_enablen(ByVal enabled As Boolean)
        DetailView1.Enabled = enabled
        cmdHinzu.Enabled = enabled
        cmdLinksNeu.Enabled = enabled
        cmdLöschen.Enabled = enabled
        cmdRechtsNeu.Enabled = enabled
        cmdFoto.Enabled = enabled
        cmdPNR_N.Enabled = enabled
        cmdMessung_E.Enabled = If(enabled = True AndAlso _Bearbeiten_Modus = False, 1, 0)
        cmdMessung_I.Enabled = If(enabled = True AndAlso _Bearbeiten_Modus = False, 1, 0)
        cmdMessung_R.Enabled = If(enabled = True AndAlso _Bearbeiten_Modus = False, 1, 0)
        cmdMessung_W.Enabled = If(enabled = True AndAlso _Bearbeiten_Modus = False, 1, 0)
    End Sub

    ''' <summary>
    ''' In portrait layout, the regular LEH and SE fields are always disabled, and their portrait
    ''' counterparts follow the requested state.
    ''' </summary>
    Private Sub Zielpunkt_Details_enablen(ByVal enabled As Boolean)
        txtBemerkungZielpunkt.Enabled = enabled
        cmbOA.Enabled = enabled
        txtABM.Enabled = enabled
        txtDES.Enabled = enabled
        txtGST.Enabled = enabled
        txtKST.Enabled = enabled
        txtLEH.Enabled = enabled
        txtSE.Enabled = enabled
        txtSY.Enabled = enabled
        If Funktionen.ist_Hochformat_Bildschirm() = True Then
            txtLEH.Enabled = False
            txtSE.Enabled = False
            txtLEH_Hochformat.Enabled = enabled
            txtSE_Hochformat.Enabled = enabled
        End If
    End Sub

End Class
