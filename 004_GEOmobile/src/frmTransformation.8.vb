' Part of the transformation form that handles the list of new points the user enters one at a
' time: each entry is shown in the detail view, read back from it, recalculated and saved.
' `_Neupunkte` and `Position_aktuell` form the shared state. Navigation, add and delete handlers
' always save the shown entry first with `Angezeigten_Neupunkt_in_Liste_aktualisieren`, then move
' the position, then call `Aktuellen_Neupunkt_anzeigen`. Saving compares the new entry with the
' old one and, when they differ, averages or checks coordinates per point number and writes points
' to the point store. A picker dialog fills attribute fields and puts focus back on the item it
' was opened for.
Imports NorbeTia.Formeln
Imports NorbeTia

Partial Public Class frmTransformation
    Inherits MideVo_Controls.Form


#Region "Import/Export"
    Private Sub Neupunktseite_Anzahl_gefundene_Punkte_aktualisieren()
        ' Both count labels are hidden first, so if any check fails or an error is thrown they
        ' stay hidden. They are shown only in landscape layout, outside polar-point
        ' transformation, in group mode (index 1), and when both range ends are filled in.
        Try
            Me.itmAnzahlPunkte1.Visible = False
            Me.itmAnzahlPunkte2.Visible = False
            If Not ist_Hochformat_Bildschirm() Then
                If Not _Polarpunkt_Transformation Then
                    If Me.cmbEinzel_oder_Gruppe.SelectedIndex = 1 Then
                        If Not String.IsNullOrEmpty(Me.txtPNR_alt.Value) AndAlso Not String.IsNullOrEmpty(Me.txtPNR_neu.Value) Then
                            ' The range is expanded and counted again only when either end differs
                            ' from the cached pair; otherwise the cached count is reused.
                            If Me.txtPNR_alt.Value <> _Neupunktseite_Anzahl_gefundene_Punkte_aktualisieren_CACHE_PNR_ALT _
                                    OrElse Me.txtPNR_neu.Value <> _Neupunktseite_Anzahl_gefundene_Punkte_aktualisieren_CACHE_PNR_NEU Then
                                _Neupunktseite_Anzahl_gefundene_Punkte_aktualisieren_CACHE_Anzahl = Funktionen.Nummernliste_anhand_Bereich(Me.txtPNR_alt.Value, Me.txtPNR_neu.Value, True, Nothing, False).Count
                            End If
                            ' A count of 1 gives "1 Punkt"; any other count uses the plural, e.g.
                            ' "0 Punkte" or "5 Punkte".
                            Me.itmAnzahlPunkte1.Text = _Neupunktseite_Anzahl_gefundene_Punkte_aktualisieren_CACHE_Anzahl & If(_Neupunktseite_Anzahl_gefundene_Punkte_aktualisieren_CACHE_Anzahl = 1, " Punkt", " Punkte")
                            Me.itmAnzahlPunkte1.Visible = True
                            Me.itmAnzahlPunkte2.Visible = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and never rethrown, so a bad range only leaves the labels hidden.
            Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler bei der Ermittlung der Punkte im Transformations-PNR-Bereich.", False)
        End Try
    End Sub
    Private Sub Aktuellen_Neupunkt_anzeigen()

        ' Does nothing when the position is past the end of the list or the entry is Nothing, so
        ' calling this on an empty list is harmless.
        If _Neupunkte.Count - 1 >= Position_aktuell Then

            If _Neupunkte.Item(Position_aktuell) IsNot Nothing Then


                Me.cmbEinzel_oder_Gruppe.SelectedIndex = _Neupunkte.Item(Position_aktuell).Einzel_oder_Gruppe_SelectedIndex
                Punktcode_in_Combobox = _Neupunkte.Item(Position_aktuell).Punktcode
                Me.txtPNR_alt.Value = _Neupunkte.Item(Position_aktuell).PNR_alt
                Me.txtPNR_neu.Value = _Neupunkte.Item(Position_aktuell).PNR_neu

                ' Empty attribute strings are shown as Nothing so the field appears blank rather
                ' than holding an empty value.
                Me.txtNeupunkt_SY.Value = If(_Neupunkte.Item(Position_aktuell).SY = "", Nothing, _Neupunkte.Item(Position_aktuell).SY)
                Me.txtNeupunkt_ABM.Value = If(_Neupunkte.Item(Position_aktuell).ABM = "", Nothing, _Neupunkte.Item(Position_aktuell).ABM)
                Me.txtNeupunkt_GST.Value = If(_Neupunkte.Item(Position_aktuell).GST = "", Nothing, _Neupunkte.Item(Position_aktuell).GST)
                Me.txtNeupunkt_DES.Value = If(_Neupunkte.Item(Position_aktuell).DES = "", Nothing, _Neupunkte.Item(Position_aktuell).DES)
                Me.txtNeupunkt_KST.Value = If(_Neupunkte.Item(Position_aktuell).KST = "", Nothing, _Neupunkte.Item(Position_aktuell).KST)
                Me.cmbNeupunkt_OA.SelectedIndex = _Neupunkte.Item(Position_aktuell).OA_SelectedIndex
                ' The Tag holds the flag saying whether the old number refers to an existing
                ' point; `Angezeigten_Neupunkt_in_Liste_aktualisieren` reads it back from here.
                Me.txtPNR_alt.Tag = _Neupunkte.Item(Position_aktuell).PNR_alt_ist_ALTPunkt
                Neupunktseite_Anzahl_gefundene_Punkte_aktualisieren()
                ' Records the shown new number as the last value used by autocompletion, so a
                ' later completion starts from the displayed entry.
                _PNR_N_zuletzt_in_Vervollständigung = Me.txtPNR_neu.Value
            End If
        End If


    End Sub


    ''' <summary>
    ''' Reads the detail view into a new entry, computes its coordinates and replaces the entry at
    ''' `Position_aktuell`. When `Punktspeicher_updaten` is set, it then processes each point
    ''' number. With `alle_Punkte_Prüfen` set (the default), that runs only if something changed and
    ''' is wrapped in a database transaction. With it cleared, every number is processed
    ''' unconditionally and no transaction is opened here.
    ''' </summary>
    Private Sub Angezeigten_Neupunkt_in_Liste_aktualisieren(Optional alle_Punkte_Prüfen As Boolean = True, Optional Punktspeicher_updaten As Boolean = True)
        If _Polarpunkt_Transformation Then Return
        ' The flag is True only when this call switches to the wait cursor, so the cursor is reset
        ' at the end only if this call set it, and a caller's wait cursor is left alone.
        Dim Cursor_globales_WaitCursor_gesetzt As Boolean = Not System.Windows.Forms.Cursor.Current Is System.Windows.Forms.Cursors.WaitCursor
        If Cursor_globales_WaitCursor_gesetzt Then Cursor_Waitcursor()

        Dim Neupunkt_Neu As New frmTransformation.Neupunkt 'werte neupunkt aus allen Eingabefeldern in ein Neupunktobjekt zusammen
        Neupunkt_Neu.Einzel_oder_Gruppe_SelectedIndex = Me.cmbEinzel_oder_Gruppe.SelectedIndex
        Neupunkt_Neu.Punktcode = Punktcode_in_Combobox

        Neupunkt_Neu.PNR_alt = Me.txtPNR_alt.Value
        ' Missing point numbers are stored as "0", which the save loop below treats like an empty
        ' number and skips.
        If Neupunkt_Neu.PNR_alt Is Nothing Then Neupunkt_Neu.PNR_alt = "0"

        Neupunkt_Neu.PNR_neu = Me.txtPNR_neu.Value
        If Neupunkt_Neu.PNR_neu Is Nothing Then Neupunkt_Neu.PNR_neu = "0"

        Neupunkt_Neu.SY = Me.txtNeupunkt_SY.Value
        Neupunkt_Neu.ABM = txtNeupunkt_ABM.Value
        Neupunkt_Neu.OA = cmbNeupunkt_OA.Value
        Neupunkt_Neu.OA_SelectedIndex = Me.cmbNeupunkt_OA.SelectedIndex


        Neupunkt_Neu.GST = txtNeupunkt_GST.Value
        Neupunkt_Neu.DES = txtNeupunkt_DES.Value
        Neupunkt_Neu.KST = txtNeupunkt_KST.Value

        Neupunkt_Neu.PNR_alt_ist_ALTPunkt = Me.txtPNR_alt.Tag

        ' The calculation step ID is carried over from the entry being replaced, so
        ' `Position_aktuell` must index an existing entry.
        Neupunkt_Neu.Berechnungsschritt_ID = _Neupunkte(Position_aktuell).Berechnungsschritt_ID

        Berechnung_Neupunkt_Koordinaten(Neupunkt_Neu)

        ' The previous entry is kept only to detect changes after the list slot is overwritten.
        Dim Neupunkt_alt As Neupunkt = _Neupunkte(Position_aktuell)
        _Neupunkte(Position_aktuell) = Neupunkt_Neu

        If Punktspeicher_updaten Then

            Dim Aktuelle_Punktdaten_geändert As Boolean = wurde_aktueller_Punkt_geändert(Neupunkt_alt, Neupunkt_Neu, False)
            Diagnostics.Debug.WriteLine("Angezeigten_Neupunkt_in_Liste_aktualisieren geändert=" & Aktuelle_Punktdaten_geändert)


            ' Without `alle_Punkte_Prüfen` the loop runs even when nothing changed, so callers can
            ' force a save.
            If Aktuelle_Punktdaten_geändert OrElse Not alle_Punkte_Prüfen Then
                If alle_Punkte_Prüfen Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
                Dim erster As Boolean
                For Each CurrentPNR As String In Neupunkt_Neu.PNR_Liste

                    If CurrentPNR <> "" AndAlso CurrentPNR <> "0" Then

                        ' For a newly determined point, `Mittelung_prüfen` may average it with
                        ' stored coordinates. Averaging is allowed only outside edit mode and only
                        ' when the data changed. If it reports a change, the adjusted `Koord` is
                        ' written back into the entry.
                        If Neupunkt_Neu.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
                            Dim Koord As Neupunkt.Koordinaten = Neupunkt_Neu(CurrentPNR)
                            Dim Änderung_vorgenommen As Boolean = Funktionen.Mittelung_prüfen(CurrentPNR, Neupunkt_Neu.Berechnungsschritt_ID, Koord.Y, Koord.X, Koord.Z, _Bearbeiten_Modus = False AndAlso Aktuelle_Punktdaten_geändert, Nothing, Nothing)
                            If Änderung_vorgenommen Then Neupunkt_Neu(CurrentPNR) = Koord
                            ' When no averaging happened outside edit mode and the point has
                            ' coordinates, differences against the already stored position and
                            ' height are recorded. An all-zero coordinate is treated as not
                            ' computed and skipped.
                            If Not Änderung_vorgenommen AndAlso Neupunkt_Neu.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung AndAlso Not _Bearbeiten_Modus Then
                                If Koord.X <> 0 OrElse Koord.Y <> 0 OrElse Koord.Z <> 0 Then
                                    Dim Pkt_ALT As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(CurrentPNR, -1)
                                    Dim Lage As Lage = Nothing, Höhe As Höhe = Nothing
                                    If Pkt_ALT IsNot Nothing Then
                                        ' Looks up the stored standard position and height of the
                                        ' existing point, using the entry's position and height
                                        ' status.
                                        Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Pkt_ALT, Lage, Höhe, Neupunkt_Neu.LST, Neupunkt_Neu.HST, False, True, True)
                                        If Lage IsNot Nothing OrElse Höhe IsNot Nothing Then
                                            ' The difference is the stored position minus the new
                                            ' coordinate. For example, with Koord.X = 100.05 and
                                            ' Lage.X = 100.00, the sign flip below gives dx =
                                            ' -0.05. Without a Lage dx and dy are 0; without a Höhe dz
                                            ' becomes the negated new height.
                                            Dim dx = Koord.X
                                            If Lage IsNot Nothing Then dx -= Lage.X
                                            Dim dy = Koord.Y
                                            If Lage IsNot Nothing Then dy -= Lage.Y
                                            If Lage Is Nothing Then dx = 0 : dy = 0
                                            Dim dz = Koord.Z
                                            If Höhe IsNot Nothing Then dz -= Höhe.ci
                                            dx *= -1
                                            dy *= -1
                                            dz *= -1
                                            Funktionen.Differenzen(CurrentPNR, dy, dx, dz, True)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Control points are only compared with the stored point, never saved to
                        ' the point store. The comparison runs only outside edit mode and only
                        ' when the data changed.
                        If Neupunkt_Neu.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt Then
                            Dim Kontroll_Koord As frmTransformation.Neupunkt.Koordinaten = Neupunkt_Neu(CurrentPNR)
                            If _Bearbeiten_Modus = False Then
                                If Aktuelle_Punktdaten_geändert Then
                                    Dim Meldung_dazu_gewünscht As Boolean = False
                                    Funktionen.Kontrollpunkt_Differenzen_prüfen(CurrentPNR, Neupunkt_Neu.LST, Neupunkt_Neu.HST, Kontroll_Koord.Y, Kontroll_Koord.X, Kontroll_Koord.Z, Meldung_dazu_gewünscht)
                                End If
                            End If
                        End If

                        ' For a group, only the first number of the range saves the calculation
                        ' step; `erster` turns True after it, so later numbers pass False. A
                        ' single point always saves the calculation with the point.
                        If Neupunkt_Neu.PNR_Liste.Count > 1 Then
                            Punkt_im_Punktspeicher_speichern(Neupunkt_Neu, CurrentPNR, Not erster)
                            erster = True
                        Else

                            Punkt_im_Punktspeicher_speichern(Neupunkt_Neu, CurrentPNR)
                        End If
                    End If

                Next
                ' The commit matches the Begin above; both happen only when `alle_Punkte_Prüfen`
                ' is set.
                If alle_Punkte_Prüfen Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()


            End If
        End If
        If Cursor_globales_WaitCursor_gesetzt Then Cursor_Default()

    End Sub
#End Region

    Private Sub cmbEinzel_oder_Gruppe_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbEinzel_oder_Gruppe.Changed

        ' Index 0 means a single point (old and new number); any other index means a group given
        ' as a from–to range.
        If cmbEinzel_oder_Gruppe.SelectedIndex = 0 Then
            Me.cmdPNR_alt.Text = "PNR alt"
            Me.cmdPNR_neu.Text = "PNR neu"
        Else
            Me.cmdPNR_alt.Text = "von PNR"
            Me.cmdPNR_neu.Text = "bis PNR"
        End If
    End Sub

    ''' <summary>
    ''' While `_Verarbeite_Tastendruck` is True, changes raised by `UpdateControl` are meant to be
    ''' ignored by the key handling. The selected item is captured before the refresh and put back
    ''' afterwards so the user's position in the view is kept.
    ''' </summary>
    Private Sub Aktualisiere_Detailview_Werte(Optional ByVal Events_ignorieren As Boolean = True)
        If Events_ignorieren Then _Verarbeite_Tastendruck = True
        Dim SELECTEDITEM As Object
        SELECTEDITEM = Me.DetailView1.SelectedItem
        Me.DetailView1.UpdateControl()
        Me.DetailView1.SelectedItem = SELECTEDITEM
        If Events_ignorieren Then _Verarbeite_Tastendruck = False

    End Sub

    Private Sub cmdLinksNeu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLinksNeu.Click
        ' The shown entry is saved before the position moves. Otherwise edits would be lost,
        ' because `Aktuellen_Neupunkt_anzeigen` overwrites every field.
        If Position_aktuell > 0 Then
            Angezeigten_Neupunkt_in_Liste_aktualisieren()
            Position_aktuell -= 1
            Aktuellen_Neupunkt_anzeigen()
        End If
    End Sub

    Private Sub cmdRechtsNeu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRechtsNeu.Click
        ' Same save-then-move order as moving left; at the last entry nothing happens.
        If Position_aktuell < _Neupunkte.Count - 1 Then
            Angezeigten_Neupunkt_in_Liste_aktualisieren()
            Position_aktuell += 1
            Aktuellen_Neupunkt_anzeigen()
        End If
    End Sub

    Private Sub cmdHinzu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHinzu.Click
        ' ### Demo ###
        If Demomodus AndAlso _Neupunkte.Count >= Demomodus_Berechnungspunkte_maximal Then
            Beep()
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & Demomodus_Berechnungspunkte_maximal & " Punkten je Berechnung in der Demoversion wurde erreicht!")
            Return
        End If
        ' ### Demo ###

        Aktualisiere_Detailview_Werte()
        ' Both numbers must be set and not "0" before a new entry may be added, because "0" is
        ' what an empty number is saved as.
        If Me.txtPNR_neu.Value Is Nothing OrElse Me.txtPNR_neu.Value.ToString.Trim = "0" OrElse Me.txtPNR_neu.Value.ToString.Trim = "" OrElse Me.txtPNR_alt.Value Is Nothing OrElse Me.txtPNR_alt.Value.ToString.Trim = "0" OrElse Me.txtPNR_alt.Value.ToString.Trim = "" Then
            Beep()

            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte erst die Punktnummern für die aktuell angezeigte Transformation eingeben.")
            ' Focus goes to the new number if it is missing, otherwise to the old number.
            If Me.txtPNR_neu.Value Is Nothing OrElse Me.txtPNR_neu.Value.ToString.Trim = "0" OrElse Me.txtPNR_neu.Value.ToString.Trim = "" Then
                txtPNR_neu.SetFocus()
            Else
                txtPNR_alt.SetFocus()
            End If
            Return
        End If

        ' The displayed entry is saved before anything is appended, so its data is kept even when
        ' the user cancels below.
        Angezeigten_Neupunkt_in_Liste_aktualisieren()

        If _Bearbeiten_Modus Then

            Dim result As MsgBoxResult

            result = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Neuen Punkt anhängen?", MessageBoxButtons.OKCancel, Windows.Forms.MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button2)
            ' OK falls through to append. Cancel only jumps to the last entry and returns without
            ' adding.
            If result = MsgBoxResult.Ok Then

            Else
                Position_aktuell = _Neupunkte.Count - 1
                Aktuellen_Neupunkt_anzeigen()
                cmdHinzu.Focus()
                Return
            End If
        End If
        ' A fresh empty entry is appended and shown, which clears the fields for the next input.
        Dim NPx As New frmTransformation.Neupunkt

        _Neupunkte.Add(NPx)
        Position_aktuell = _Neupunkte.Count - 1
        Aktuellen_Neupunkt_anzeigen()

        Me.cmbEinzel_oder_Gruppe.SetFocus()
    End Sub

    Private Sub cmdLöschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLöschen.Click

        Dim result As MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen((If(cmbEinzel_oder_Gruppe.SelectedIndex = 0, "Punkt ", "Punktgruppe ")) & " wirklich löschen?" _
                                                            & Environment.NewLine & Environment.NewLine & "=> Meßstapel sollte ggf. unter 'Stapel bearbeiten / auswerten' neu ausgewertet werden!", MessageBoxButtons.YesNo, Windows.Forms.MessageBoxDefaultButton.Button1, MessageBoxIcon.None, Windows.Forms.MessageBoxDefaultButton.Button2)

        If result = MsgBoxResult.Yes Then

            ' A calculation step ID of 0 or less means the entry was never written to the
            ' database, so only stored steps are deleted there.
            If _Neupunkte.Item(Position_aktuell).Berechnungsschritt_ID > 0 Then
                Globale_Objekte.SQL_Datenbankzugriff.deleteBerechnungsschritt(_Neupunkte.Item(Position_aktuell).Berechnungsschritt_ID)
            End If
            _Neupunkte.RemoveAt(Position_aktuell)
            ' The position steps back one and is clamped at 0. Deleting index 2 of three entries
            ' shows index 1; deleting index 0 gives -1, clamped to 0, which is the former second
            ' entry.
            Position_aktuell -= 1
            If Position_aktuell < 0 Then Position_aktuell = 0
            ' The list is never left empty; a blank entry is added so the display and save code
            ' always have an entry at position 0.
            If _Neupunkte.Count = 0 Then
                _Neupunkte.Add(New frmTransformation.Neupunkt)
                Position_aktuell = 0

                cmbEinzel_oder_Gruppe.SetFocus()
            End If
            Aktuellen_Neupunkt_anzeigen()
        End If
    End Sub


#Region "Punktspeicher"
    ''' <summary>
    ''' vergleicht ein Neupunktobjekt mit einem vorher gespeicherten.
    ''' </summary>
    ''' <param name="NP_alt">der Neupunkt, der mit der Datenbank synchronisiert ist.</param>
    ''' <param name="NP_neu">der aktuelle, potentiell mit der Datenbank zu synchronisierende Neupunkt</param>
    Private Shared Function wurde_aktueller_Punkt_geändert(ByVal NP_alt As Neupunkt, ByVal NP_neu As Neupunkt, ByVal nur_Koordinatenrelevante_Daten_prüfen As Boolean) As Boolean
        ' Attributes are compared in a fixed order and the first difference returns True;
        ' coordinates are checked only when all of them match. Because both numbers are compared
        ' first, a changed range is caught before the coordinate loop, which walks the numbers of
        ' the new entry.
        Dim k1, k2 As Neupunkt.Koordinaten
        If NP_alt.ABM <> NP_neu.ABM Then
            Return True
        ElseIf NP_alt.DES <> NP_neu.DES Then
            Return True
        ElseIf NP_alt.GST <> NP_neu.GST Then
            Return True
        ElseIf NP_alt.HST <> NP_neu.HST Then
            Return True
        ElseIf NP_alt.KST <> NP_neu.KST Then
            Return True
        ElseIf NP_alt.LST <> NP_neu.LST Then
            Return True
        ElseIf NP_alt.OA_SelectedIndex <> NP_neu.OA_SelectedIndex Then
            Return True
        ElseIf NP_alt.SY <> NP_neu.SY Then
            Return True
        ElseIf NP_alt.Punktcode <> NP_neu.Punktcode Then
            Return True
        ElseIf NP_alt.Einzel_oder_Gruppe_SelectedIndex <> NP_neu.Einzel_oder_Gruppe_SelectedIndex Then
            Return True
        ElseIf NP_alt.PNR_alt <> NP_neu.PNR_alt Then
            Return True
        ElseIf NP_alt.PNR_neu <> NP_neu.PNR_neu Then
            Return True
        Else
            For Each np_pnr As String In NP_neu.PNR_Liste()
                k1 = NP_alt(np_pnr)
                k2 = NP_neu(np_pnr)
                If k1.X <> k2.X Then Return True
                If k1.Y <> k2.Y Then Return True
                If k1.Z <> k2.Z Then Return True
            Next
            Return False
        End If
    End Function

    ''' <summary>
    ''' wandelt einen Transformations-Punkt nach geoInt-Punkt um und speichert ihn.
    ''' </summary>
    ''' <param name="NP">der umzuwandelnde Transformations-Punkt</param>
    ''' <param name="PNR">die umzuwandelnde Punktnummer</param>
    ''' <param name="Berechnung_speichern">bool, ob die Berechnung zum aktuellen Punkt zuvor gespeichert werden soll</param>
    Private Sub Punkt_im_Punktspeicher_speichern(ByVal NP As Neupunkt, ByVal PNR As String, Optional ByVal Berechnung_speichern As Boolean = True)
        ' The calculation step is saved first, so the point written below can refer to its
        ' `Berechnungsschritt_ID`.
        If Berechnung_speichern Then
            Berechnung_zu_aktuellem_Punkt_Speichern()
        End If
        ' In edit mode nothing reaches the point store. Outside it, only new determinations are
        ' converted and written; other point codes are ignored.
        If Not _Bearbeiten_Modus Then

            Dim Punkt As Punkt

            Select Case NP.Punktcode
                Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    Punkt = Neupunkt_zu_GeoIntPunkt(NP, PNR)
                    ' `Neupunkt_zu_GeoIntPunkt` returns Nothing for an all-zero coordinate, so
                    ' uncomputed points are not written.
                    If Punkt IsNot Nothing Then
                        Funktionen.Punkt_Global_aktualisieren(Punkt, False, False, -1)
                    End If

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds a store point for one number of the entry, with the position from X and Y and a
    ''' height from Z. It returns Nothing when X, Y and Z are all 0. Otherwise it merges in
    ''' positions and heights already stored for that number and fills in a missing accuracy level.
    ''' </summary>
    Private Function Neupunkt_zu_GeoIntPunkt(ByVal NP As Neupunkt, ByVal PNR As String) As Punkt
        Dim Punkt As New Punkt
        Punkt.Punktnummer = PNR
        Punkt.Symbolcode = NP.SY
        Punkt.ALKIS_Abmarkung = NP.ABM
        Punkt.Lagen(0).Lagestatus = NP.LST
        Punkt.Lagen(0).ALKIS_Genauigkeitsstufe = NP.GST
        Punkt.Lagen(0).ALKIS_Description = NP.DES
        Punkt.Lagen(0).ALKIS_Koordinatenstatus = NP.KST
        Punkt.Lagen(0).X = NP(PNR).X
        Punkt.Lagen(0).Y = NP(PNR).Y
        Punkt.Lagen(0).entstanden_bei_BerechnungsschrittID = NP.Berechnungsschritt_ID
        ' A height is added only for Z > 0 when none exists. For example, Z = 0 gives a point
        ' without a height, while Z = 312.4 creates one.
        If Punkt.Höhen.Count = 0 AndAlso NP(PNR).Z > 0 Then Punkt.Höhen.Add(New Höhe)
        If Punkt.Höhen.Count > 0 Then
            Punkt.Höhen(0).ci = NP(PNR).Z
            Punkt.Höhen(0).Höhenstatus = NP.HST
            Punkt.Höhen(0).entstanden_bei_BerechnungsschrittID = NP.Berechnungsschritt_ID
        End If

        Punkt.ALKIS_Objektart = Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(NP.OA_SelectedIndex)

        ' The all-zero check comes after the fields are filled, but nothing is stored or merged
        ' before it, so returning Nothing here has no side effects.
        If NP(PNR).X = 0 AndAlso NP(PNR).Y = 0 AndAlso NP(PNR).Z = 0 Then Return Nothing

        Dim Lage As Lage

        ' vorhandene Lagen und Höhen beibehalten
        Neupunkt_zu_MIDEVO_Punkt_Lagen_und_Höhen_Beibehalten(Ermittle_Punkt_zu_PNR(PNR, -1), Punkt, NP.LST, NP.HST)

        ' An accuracy level that is empty or "0" counts as unset. A default is then derived from
        ' all non-null positions of the source and target systems.
        If Punkt.Lagen(0).ALKIS_Genauigkeitsstufe = "" _
            OrElse Punkt.Lagen(0).ALKIS_Genauigkeitsstufe = "0" Then
            ' Default-Wert aus allen Lagen ermitteln und setzen
            Dim Lagen_Liste As New System.Collections.Generic.List(Of Lage)
            For Each Lage In _Lagen_Ursprung
                If Lage IsNot Nothing Then Lagen_Liste.Add(Lage)
            Next
            For Each Lage In _Lagen_Ziel
                If Lage IsNot Nothing Then Lagen_Liste.Add(Lage)
            Next
            Punkt.Lagen(0).ALKIS_Genauigkeitsstufe = Funktionen.Ermittle_Default_GST(Lagen_Liste)
        End If
        Return Punkt
    End Function
#End Region

#Region "Auswahlhilfe"
    Private Sub Auswahlhilfe_anzeigen()
        ' The flag is set to False, then True once the selected item is captured; it ends up False
        ' only when the item has no picker.
        _Auswahlhilfe_angezeigt = False
        _Auswahlhilfe_Item = Me.DetailView1.SelectedItem
        _Auswahlhilfe_angezeigt = True
        If _Auswahlhilfe_Item Is txtNeupunkt_ABM Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Abmarkungsarten, txtNeupunkt_ABM, Me, -1, txtNeupunkt_ABM.Value, "Abmarkungsart")
        ElseIf _Auswahlhilfe_Item Is cmbNeupunkt_OA Then
            ' The object type picker gets the type converted from the combo index, and its answer
            ' is converted back to an index when the picker closes.
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.UnterstuetzeAlkisPunktObjekte, cmbNeupunkt_OA, Me, -1, Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(cmbNeupunkt_OA.SelectedIndex), "Objektart")
        ElseIf _Auswahlhilfe_Item Is txtNeupunkt_SY Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, txtNeupunkt_SY, Me, -1, Me.txtNeupunkt_SY.Value, "Symbolcode")
        ElseIf _Auswahlhilfe_Item Is txtNeupunkt_GST Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe, txtNeupunkt_GST, Me, -1, txtNeupunkt_GST.Value, "Genauigkeit")
        ElseIf _Auswahlhilfe_Item Is txtNeupunkt_KST Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Koordinatenstatus, txtNeupunkt_KST, Me, -1, txtNeupunkt_KST.Value, "Koord.-Status")
        ElseIf _Auswahlhilfe_Item Is txtNeupunkt_DES Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Herkunft, txtNeupunkt_DES, Me, -1, txtNeupunkt_DES.Value, "Herkunft")
        Else
            ' Items without a picker leave the flag False, so the dialog is not shown.
            _Auswahlhilfe_angezeigt = False
        End If
        If _Auswahlhilfe_angezeigt Then
            Auswahlhilfe.Show()
            Auswahlhilfe.BringToFront()
        End If
    End Sub

    Private Sub Auswahlhilfe_geschlossen() Handles Auswahlhilfe.Fenster_geschlossen
        ' Values are written back only on OK. For every field except object type the chosen
        ' identifier is used; object type maps the chosen description to a combo index.
        If Auswahlhilfe.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If _Auswahlhilfe_Item Is txtNeupunkt_ABM Then
                txtNeupunkt_ABM.Value = Auswahlhilfe.Gewählte_Kennung()
            ElseIf _Auswahlhilfe_Item Is cmbNeupunkt_OA Then
                cmbNeupunkt_OA.SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(Auswahlhilfe.Gewählte_Bezeichnung())
            ElseIf _Auswahlhilfe_Item Is txtNeupunkt_SY Then
                Me.txtNeupunkt_SY.Value = Auswahlhilfe.Gewählte_Kennung()
            ElseIf _Auswahlhilfe_Item Is txtNeupunkt_GST Then
                txtNeupunkt_GST.Value = Auswahlhilfe.Gewählte_Kennung()
            ElseIf _Auswahlhilfe_Item Is txtNeupunkt_KST Then
                txtNeupunkt_KST.Value = Auswahlhilfe.Gewählte_Kennung()
            ElseIf _Auswahlhilfe_Item Is txtNeupunkt_DES Then
                txtNeupunkt_DES.Value = Auswahlhilfe.Gewählte_Kennung()
            End If
        End If
        ' Whatever the result, the item the picker was opened for is selected and focused again,
        ' and the flag is cleared so a new picker can be opened.
        Me.DetailView1.SelectedItem = _Auswahlhilfe_Item
        If Me.DetailView1.SelectedItem IsNot Nothing Then
            Me.DetailView1.SelectedItem.SetFocus()
        End If
        Me.DetailView1.Focus()
        _Auswahlhilfe_angezeigt = False
    End Sub
#End Region

End Class
