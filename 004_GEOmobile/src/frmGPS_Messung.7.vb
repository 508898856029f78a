' Part of the GPS measurement form that drives a shared selection-help popup, the antenna-height
' labels and enabled states, and point-number completion on the DetailView pages.
' Auswahlhilfe_anzeigen stores the selected DetailView item in _Auswahlhilfe_Item, prepares the
' popup with the matching list type and shows it. When the popup raises Fenster_geschlossen,
' Auswahlhilfe_geschlossen writes the choice back into that same item and returns focus to it.
' PNR_Vervollständigen completes numbers in four point-number fields and raises their Changed and
' LostFocus events by hand, setting _Verarbeite_Tastendruck and _PNR_wird_vervollständigt while it
' works. All these parts share _GPS_Punkte and Position_aktuell to reach the current point.
Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Created on the first Auswahlhilfe_anzeigen call and reused after that; declaring it
    ''' WithEvents lets Auswahlhilfe_geschlossen handle its Fenster_geschlossen event.
    ''' </summary>
    Private WithEvents Auswahlhilfe As ctrlAuswahlhilfe
#Region "    Genau abgesteckte Punkte: Eintragung geprüfter Lagen als Beziehungen"

#End Region

#Region "    Punktcode Eigenschaften, Events, Properties und Funktionen"

#Region "Element Link zu PNR Button"

    ''' <summary>
    ''' Shared LostFocus handler for the four numeric property fields; a value of 0 is cleared to
    ''' Nothing, so a zero entry leaves the field empty.
    ''' </summary>
    Private Sub txtABM_LostFocus(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles txtABM.LostFocus, txtGST.LostFocus, txtDES.LostFocus, txtKST.LostFocus
        Dim comp = CType(sender, ItemNumeric_MideVo)
        If comp.Value = 0 Then comp.Value = Nothing
    End Sub
#End Region

#Region "YXZ_Koordinaten"

    ''' <summary>
    ''' Any nonzero GPS_Höhenoffset marks the antenna-height label with "+"; if reading the
    ''' parameter throws, the plain label is used, and the debugger stops there only when one is
    ''' attached.
    ''' </summary>
    Private Sub AH_Text_Höhenoffset_anpassen()
        'Auch bei GNSS gilt jetzt der A&H-Offset ---> Antennenhöhenzuschlag
        Try
            If Parameter.GPS_Höhenoffset <> 0 Then
                txtAntennenhöhe.Label = "A&H+:"
            Else
                txtAntennenhöhe.Label = "A&H:"
            End If
        Catch ex As Exception
            If Diagnostics.Debugger.IsAttached Then Diagnostics.Debugger.Break()
            txtAntennenhöhe.Label = "A&H:"
        End Try
        ' The two stake-out antenna-height fields copy the main label, so all three pages show the
        ' same marker.
        txtAbsteckung_Antennenhöhe.Label = txtAntennenhöhe.Label
        txtAchsabsteckung_Antennenhöhe.Label = txtAntennenhöhe.Label
    End Sub

    Private Sub XYZ_Koordinatenbutton_aktualisieren()
        ' The XYZ button appears only on page index 1 and only when the current point has GPS
        ' coordinates.
        cmdXYZ.Visible = DetailView1.CurrentPageIndex = 1 AndAlso _GPS_Punkte(Position_aktuell).GPS_Koordinaten_vorhanden()
        ' The arc-intersection button also needs the current point to be the last one or to have
        ' measurements; with 5 points at position 4 it is shown whenever cmdXYZ is.
        cmdBogenschnitt.Visible = cmdXYZ.Visible AndAlso (Position_aktuell = _GPS_Punkte.Count - 1 OrElse _GPS_Punkte(Position_aktuell).Messdaten.Count > 0)
        'Bei fixen GPS-Antennenhöhen in der Hardware
        txtAntennenhöhe.Enabled = Not _Schrägmessung_durchgeführt AndAlso Double.IsNaN(Funktionen.GNSS_fixe_Antennenhöhe)
        ' Each antenna-height field can be edited only while no tilt measurement has been done on
        ' its page and GNSS_fixe_Antennenhöhe is NaN; any numeric fixed height locks all three
        ' fields.
        txtAbsteckung_Antennenhöhe.Enabled = Not _Schrägmessung_Absteckung_durchgeführt AndAlso Double.IsNaN(Funktionen.GNSS_fixe_Antennenhöhe)
        txtAchsabsteckung_Antennenhöhe.Enabled = Not _Schrägmessung_Achsabsteckung_durchgeführt AndAlso Double.IsNaN(Funktionen.GNSS_fixe_Antennenhöhe)

    End Sub

#End Region

#Region "Abmarkungsart: 0 = NIL (Keine Standardvorgabe)"

    ''' <summary>
    ''' Marks the link button red when Ermittle_Punkt_zu_PNR returns a point for the number and
    ''' black when it returns Nothing.
    ''' </summary>
    Private Shared Sub Neupunktnummer_vorhanden_prüfen(ByVal PNR As String, ByRef Button As ItemLink_MideVo)
        If Funktionen.Ermittle_Punkt_zu_PNR(PNR, -1) IsNot Nothing Then
            'Diese Punktnummer gibt es schon
            Button.TextForeColor = Color.Red
        Else
            Button.TextForeColor = Color.Black
        End If
    End Sub

#End Region

#Region "#Auswahlhilfe Events"

    ''' <summary>
    ''' The flag is set before the branch chain and reset only in the final Else, so the popup is
    ''' shown only for items that have a list.
    ''' </summary>
    Private Sub Auswahlhilfe_anzeigen()
        'Auswahlhilfe anzeigen (SG-Punktcode)

        _Auswahlhilfe_angezeigt = False
        If Auswahlhilfe Is Nothing Then Auswahlhilfe = New ctrlAuswahlhilfe
        _Auswahlhilfe_Item = DetailView1.SelectedItem

        'Angezeigten Wert an Auswahlhilfe übergeben

        _Auswahlhilfe_angezeigt = True


        ' Symbol-code lists get 2 when cmbTopografieModus has index 1 and 1 for any other index;
        ' all three symbol fields share this value.
        Dim SY_Index As Integer = If(cmbTopografieModus.SelectedIndex = 1, 2, 1)
        If _Auswahlhilfe_Item Is txtABM Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Abmarkungsarten, txtABM, Me, -1,
                             CStr(txtABM.Value), "Abmarkungsart")
        ElseIf _Auswahlhilfe_Item Is cmbOA Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.UnterstuetzeAlkisPunktObjekte, cmbOA, Me, -1,
                             Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(cmbOA.SelectedIndex), "Objektart")
        ElseIf _Auswahlhilfe_Item Is txtSY Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, txtSY, Me, SY_Index,
                             CStr(txtSY.Value), "Symbolcode")
        ElseIf _Auswahlhilfe_Item Is txtAbsteckung_SY Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, txtAbsteckung_SY, Me, SY_Index,
                             CStr(txtAbsteckung_SY.Value), "Symbolcode")
        ElseIf _Auswahlhilfe_Item Is txtAchsabsteckung_SY Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, txtAchsabsteckung_SY, Me, SY_Index,
                             CStr(txtAchsabsteckung_SY.Value), "Symbolcode")
        ElseIf _Auswahlhilfe_Item Is txtGST Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe, txtGST, Me, -1,
                             CStr(txtGST.Value), "Genauigkeit")
        ElseIf _Auswahlhilfe_Item Is txtKST Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Koordinatenstatus, txtKST, Me, -1,
                             CStr(txtKST.Value), "Koord.-Status")
        ElseIf _Auswahlhilfe_Item Is txtDES Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Herkunft, txtDES, Me, -1,
                             CStr(txtDES.Value), "Herkunft")
        ElseIf _Auswahlhilfe_Item Is txtBemerkungZielpunkt OrElse _Auswahlhilfe_Item Is txtAbsteckung_Bemerkung OrElse _Auswahlhilfe_Item Is txtAchsabsteckung_Bemerkung Then
            ' Remarks use a value list built by Bemerkungen_für_Auswahlhilfe_ermitteln instead of
            ' a predefined list type, and the same list serves all three pages.
            Auswahlhilfe.init_eigene_Werteliste(Me, Funktionen.Bemerkungen_für_Auswahlhilfe_ermitteln(), CStr(_Auswahlhilfe_Item.Value),
                                                "Bemerkung", False, Nothing, Nothing, Nothing, "", "", "", "")
        ElseIf _Auswahlhilfe_Item Is txtAntennenhöhe OrElse _Auswahlhilfe_Item Is txtAbsteckung_Antennenhöhe OrElse _Auswahlhilfe_Item Is txtAchsabsteckung_Antennenhöhe Then
            If _Auswahlhilfe_Item Is txtAntennenhöhe Then
                ' The three antenna-height fields open the same height list, each preset with its
                ' own current value.
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Reflektorhöhen_bzw_Antennenhöhen, txtAntennenhöhe, Me, "1",
                                                CStr(txtAntennenhöhe.Value), "Antennenhöhe")
            ElseIf _Auswahlhilfe_Item Is txtAbsteckung_Antennenhöhe Then
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Reflektorhöhen_bzw_Antennenhöhen, txtAbsteckung_Antennenhöhe, Me, "1",
                                                CStr(txtAbsteckung_Antennenhöhe.Value), "Antennenhöhe")
            Else
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Reflektorhöhen_bzw_Antennenhöhen, txtAchsabsteckung_Antennenhöhe, Me, "1",
                                                CStr(txtAchsabsteckung_Antennenhöhe.Value), "Antennenhöhe")
            End If
        Else
            _Auswahlhilfe_angezeigt = False
        End If

        If _Auswahlhilfe_angezeigt Then
            Auswahlhilfe.Show()
            Auswahlhilfe.BringToFront()
        End If

    End Sub

    ''' <summary>
    ''' Values are written back only when the popup closed with OK; restoring selection and focus at
    ''' the end runs on every close.
    ''' </summary>
    Private Sub Auswahlhilfe_geschlossen() Handles Auswahlhilfe.Fenster_geschlossen
        If Auswahlhilfe.DialogResult = DialogResult.OK Then

            If _Auswahlhilfe_Item Is txtABM Then

                txtABM.Value = Auswahlhilfe.Gewählte_Kennung()

            ElseIf _Auswahlhilfe_Item Is cmbOA Then

                ' The combobox is set from the chosen description after converting it to a
                ' combobox index, which mirrors the conversion in the other direction used when
                ' the popup opened.
                cmbOA.SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(Auswahlhilfe.Gewählte_Bezeichnung())

            ElseIf _Auswahlhilfe_Item Is txtSY Then

                txtSY.Value = Auswahlhilfe.Gewählte_Kennung()
                ' Only the main page passes a point code derived from the popup display to
                ' Beziehung_SY_Bemerkung; the stake-out pages pass Nothing.
                Dim Punktcode_aus_Index As String = Auswahlhilfe.Gewählte_Bezeichnung_aus_Anzeige(True)
                Funktionen.Beziehung_SY_Bemerkung(txtSY, txtBemerkungZielpunkt, True, False, Nothing, _GPS_Punkte, Position_aktuell, Punktcode_aus_Index)

            ElseIf _Auswahlhilfe_Item Is txtAbsteckung_SY Then

                txtAbsteckung_SY.Value = Auswahlhilfe.Gewählte_Kennung()
                Funktionen.Beziehung_SY_Bemerkung(txtAbsteckung_SY, txtAbsteckung_Bemerkung, True, False, Nothing, _GPS_Punkte, Position_aktuell, Nothing)

            ElseIf _Auswahlhilfe_Item Is txtAchsabsteckung_SY Then

                txtAchsabsteckung_SY.Value = Auswahlhilfe.Gewählte_Kennung()
                Funktionen.Beziehung_SY_Bemerkung(txtAchsabsteckung_SY, txtAchsabsteckung_Bemerkung, True, False, Nothing, _GPS_Punkte, Position_aktuell, Nothing)

            ElseIf _Auswahlhilfe_Item Is txtGST Then

                txtGST.Value = Auswahlhilfe.Gewählte_Kennung()

            ElseIf _Auswahlhilfe_Item Is txtKST Then

                txtKST.Value = Auswahlhilfe.Gewählte_Kennung()

            ElseIf _Auswahlhilfe_Item Is txtDES Then

                txtDES.Value = Auswahlhilfe.Gewählte_Kennung()

            ElseIf _Auswahlhilfe_Item Is txtAntennenhöhe OrElse _Auswahlhilfe_Item Is txtAbsteckung_Antennenhöhe OrElse _Auswahlhilfe_Item Is txtAchsabsteckung_Antennenhöhe Then
                'Antennenhöhen oder Reflektorhöhen
                '-----------------------------------------------------------------------------------------------------
                Dim token As String
                Dim Index As Integer
                Index = Auswahlhilfe.Gewählter_Index()
                ' The height comes from the global list entry at the chosen index, trimmed,
                ' instead of from Gewählte_Kennung.
                token = Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(9)(Index).Kennung.Trim()

                ' An empty entry sets the field to 0; any other entry must pass IsNumeric, or only
                ' a message is shown and the field keeps its value.
                If IsNumeric(token) OrElse token = String.Empty Then
                    If token = String.Empty Then
                        CType(_Auswahlhilfe_Item, Resco.Controls.DetailView.Item).Value = 0
                    Else
                        CType(_Auswahlhilfe_Item, Resco.Controls.DetailView.Item).Value = Convert.ToDouble(token.Replace(".", ","))
                    End If
                Else
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Im Feld 'Antennenhöhe' sind nur numerische Werte zulässig!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                End If
                '-----------------------------------------------------------------------------------------------------

            ElseIf _Auswahlhilfe_Item Is txtBemerkungZielpunkt OrElse _Auswahlhilfe_Item Is txtAbsteckung_Bemerkung OrElse _Auswahlhilfe_Item Is txtAchsabsteckung_Bemerkung Then
                'Bemerkungen
                '-----------------------------------------------------------------------------------------------------
                Dim Token As String
                Token = Auswahlhilfe.Gewählte_Kennung()

                ' The remark template check gets the symbol code of the page whose remark was
                ' chosen: stake-out, axis stake-out, or the main txtSY.
                Funktionen.Bemerkung_AUTOGRAF_Vorlage_prüfen_und_ggf_ausführen(Token, If(_Auswahlhilfe_Item Is txtAbsteckung_Bemerkung, txtAbsteckung_SY.Value, If(_Auswahlhilfe_Item Is txtAchsabsteckung_Bemerkung, txtAchsabsteckung_SY.Value, txtSY.Value)))
                Funktionen.Eigenschaftsfeld_Variablen_abfragen(Token)

                ' The remark is stored only after the template and variable helpers have run, and
                ' the matching symbol/remark pair is then synchronised in the other direction
                ' (False, True).
                CType(_Auswahlhilfe_Item, Resco.Controls.DetailView.Item).Value = Token
                If _Auswahlhilfe_Item Is txtBemerkungZielpunkt Then
                    Funktionen.Beziehung_SY_Bemerkung(txtSY, txtBemerkungZielpunkt, False, True, Nothing, _GPS_Punkte, Position_aktuell, Nothing)
                ElseIf _Auswahlhilfe_Item Is txtAchsabsteckung_Bemerkung Then
                    Funktionen.Beziehung_SY_Bemerkung(txtAchsabsteckung_SY, txtAchsabsteckung_Bemerkung, False, True, Nothing, _GPS_Punkte, Position_aktuell, Nothing)
                Else
                    Funktionen.Beziehung_SY_Bemerkung(txtAbsteckung_SY, txtAbsteckung_Bemerkung, False, True, Nothing, _GPS_Punkte, Position_aktuell, Nothing)
                End If
                '-----------------------------------------------------------------------------------------------------

            End If
        End If
        ' Reselects the item that opened the popup, even after Cancel, then gives focus to that
        ' item and to the DetailView.
        DetailView1.SelectedItem = _Auswahlhilfe_Item
        If DetailView1.SelectedItem IsNot Nothing Then DetailView1.SelectedItem.SetFocus()
        DetailView1.Focus()
        _Auswahlhilfe_angezeigt = False
    End Sub
#End Region

#Region "Punktnummer Vervollständigung"

    ''' <summary>
    ''' Acts only while DetailView1 has focus and one of the four point-number fields is selected;
    ''' every other case leaves through Exit Try, which still reaches the flag reset at the end.
    ''' </summary>
    Private Sub PNR_Vervollständigen(Optional ByVal Liste_erzwingen As Boolean = False, Optional Neueingabe_erzwingen As Boolean = False, Optional automatisch_Weiterspringen As Boolean = True, Optional übereinstimmende_PNR_auch_ohne_passenden_LST_listen As Boolean = False)
        Dim Eingabe_Element As Resco.Controls.DetailView.Item                  'zu verarbeitendes Element
        Dim myEventArgs As Resco.Controls.DetailView.ItemEventArgs              'Event-Daten zum Aufruf des Changed / LostFocus-Ereignisses
        _PNR_wird_vervollständigt = True
        Try
            If DetailView1.Focused Then
                Aktualisiere_Detailview_Werte()
                Eingabe_Element = DetailView1.SelectedItem
                If Eingabe_Element IsNot txtPNR_N AndAlso Eingabe_Element IsNot txtPNR_Absteckung AndAlso Eingabe_Element IsNot txtSG_Punkt_A AndAlso Eingabe_Element IsNot txtSG_Punkt_E Then Exit Try 'Sobald man nicht auf PNR_N ist
                If Eingabe_Element Is txtPNR_N Then
                    ' txtPNR_N is first offered an increment based on the previous point's number,
                    ' or 0 for the first point; when the helper reports a number, the lookup is
                    ' skipped and the flow goes straight to filling the property fields.
                    If Position_aktuell > 0 Then 'Inkrementierung
                        If Funktionen.PNR_Eingabefeld_Inkrement_und_OA_Automatik(txtPNR_N, cmbOA, _GPS_Punkte(Position_aktuell - 1).PNR) Then GoTo PNR_ist_erfasst
                    Else
                        If Funktionen.PNR_Eingabefeld_Inkrement_und_OA_Automatik(txtPNR_N, cmbOA, 0) Then GoTo PNR_ist_erfasst 'Wenn hier ein PN gefunden wurde. Sonst weiterarbeiten
                    End If
                End If
                If Eingabe_Element Is txtPNR_N Then
                    Select Case Punktcode_in_Combobox
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                        Case Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                        Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                        Case Berechnungsschritt.mögliche_Punktcodes.Abmarkungskontrolle
                        Case Berechnungsschritt.mögliche_Punktcodes.GNSS_Kontrolle
                        Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                            ' Ignorieren skips the similar-number lookup and jumps to the label
                            ' below.
                            GoTo PNR_ist_erfasst

                        ' Neubestimmung skips the lookup unless the caller asks to list matching
                        ' numbers even without a fitting LST.
                        Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                            If Not übereinstimmende_PNR_auch_ohne_passenden_LST_listen Then
                                GoTo PNR_ist_erfasst 'Punktnummernauswahl überspringen
                            End If

                    End Select
                End If

                ' Held true for the whole lookup, then cleared below before the events are raised.
                _Verarbeite_Tastendruck = True

                ' An empty field or "0" gets no lookup, but its events are still raised.
                If Eingabe_Element.Text <> "" AndAlso Eingabe_Element.Text <> "0" Then
                    If Neueingabe_erzwingen = False Then
                        If Eingabe_Element Is txtPNR_N Then
                            ' txtPNR_N passes False and no Tag; the other three fields pass True
                            ' and their own Tag to the lookup.
                            Eingabe_Element.Value = Funktionen.Ermittle_Ähnliche_PNR(CStr(Eingabe_Element.Value), Nothing, True, Liste_erzwingen, False, "", übereinstimmende_PNR_auch_ohne_passenden_LST_listen, False)
                        Else
                            Eingabe_Element.Value = Funktionen.Ermittle_Ähnliche_PNR(CStr(Eingabe_Element.Value), Nothing, True, Liste_erzwingen, True, "", übereinstimmende_PNR_auch_ohne_passenden_LST_listen, Eingabe_Element.Tag)
                        End If
                    End If
                    ' An empty lookup result is stored as "0", which later counts as an empty
                    ' entry in the jump logic.
                    If Eingabe_Element.Text = "" Then Eingabe_Element.Value = "0"
                    'Changed-Ereignis des Items auslösen, um z.B. die OA Automatik zu aktivieren
                End If
                ' Both flags are cleared before Changed and LostFocus are raised by hand below.
                _Verarbeite_Tastendruck = False
                _PNR_wird_vervollständigt = False

                myEventArgs = New Resco.Controls.DetailView.ItemEventArgs
                Eingabe_Element.OnChanged(Eingabe_Element, myEventArgs)
                'und LostFocus des Items, um die Folgemaßnahmen für die Eigenschaftsfelder zu erledigen
                Eingabe_Element.OnLostFocus(Eingabe_Element, myEventArgs)


' Reached after a normal lookup or by the jumps above, so property filling and focus movement run
' on both paths.
PNR_ist_erfasst:

                'Wenn Eingabe_Element PNR_N ist die Eigenschaftsfelder auffüllen, wenn sich die Neupunktnummer verändert hat oder es das erste Mal aufgerufen wird
                If Eingabe_Element Is txtPNR_N AndAlso (_PNR_N_zuletzt_in_Vervollständigung Is Nothing OrElse Not _PNR_N_zuletzt_in_Vervollständigung = Eingabe_Element.Value) Then
                    ' Property fields are filled again only when the number differs from the last
                    ' one handled; completing "105" twice in a row fills them once.
                    _PNR_N_zuletzt_in_Vervollständigung = CStr(Eingabe_Element.Value)
                    Funktionen.PNR_Eigenschaftsfelder_vorbelegen(CStr(Eingabe_Element.Value), Eingabe_Element.Tag, txtSY, txtABM, cmbOA, txtGST, txtKST, txtDES)
                    Funktionen.Beziehung_SY_Bemerkung(txtSY, txtBemerkungZielpunkt, True, False, Nothing, _GPS_Punkte, Position_aktuell, Nothing)
                End If

                ' With a non-empty value, focus moves on: PNR_N goes to the next control except on
                ' page 2, the stake-out field goes to its start button only when point and
                ' position are known, SG start goes to SG end, and SG end goes to its start
                ' button.
                If automatisch_Weiterspringen Then

                    If Eingabe_Element.Text <> "" AndAlso Eingabe_Element.Text <> "0" Then
                        _Verarbeite_Tastendruck = True
                        If Eingabe_Element Is txtPNR_N Then
                            If DetailView1.CurrentPageIndex <> 2 Then 'Beim Zielpunktcode Abmarkungskontrolle wurde beim Anschluss-Punkt die OA schon festgelegt
                                If txtPNR_N.Text <> "" AndAlso txtPNR_N.Text <> "0" Then
                                    DetailView1.SelectedItem = txtPNR_N
                                    Nächstes_Control()

                                Else
                                    DetailView1.SelectedItem = txtPNR_N

                                End If

                            End If

                        ElseIf Eingabe_Element Is txtPNR_Absteckung Then
                            If _Absteckpunkt Is Nothing OrElse _Absteckpunkt_Lage Is Nothing Then
                                'Wenn Absteckpunkt oder Lage nicht bekannt sind, dann müssen diese Angaben vervollständigt werden.
                                'Das kann allerdings auch zurückgestellt werden, deshalb bleibt man dann im Absteckeingabefeld
                                DetailView1.SelectedItem = Eingabe_Element

                            Else
                                'Absteckpunkt und Lage sind bekannt, daher kann der Messvorgang begonnen werden
                                cmdMessung_StartStop_Absteckung.Focus()

                            End If

                        ElseIf Eingabe_Element Is txtSG_Punkt_A Then
                            DetailView1.SelectedItem = txtSG_Punkt_E

                        ElseIf Eingabe_Element Is txtSG_Punkt_E Then
                            cmdMessung_StartStop_SG.Focus()

                        End If
                        _Verarbeite_Tastendruck = False
                    Else
                        ' An empty or "0" value keeps the cursor in the same field.
                        DetailView1.SelectedItem = Eingabe_Element
                    End If 'If Eingabe_Element.Text <> "" AndAlso Eingabe_Element.Text <> "0" Then 
                Else
                    DetailView1.SelectedItem = Eingabe_Element
                End If 'If automatisch_Weiterspringen Then
            End If
        Catch ex As Exception
            ' Errors are only reported in a dialog; the method then returns normally.
            Funktionen.Fehlerdialog(ex, "Fehler beim Vervollständigen der PNR!")
        End Try
        ' Runs on every path, including Exit Try and a caught exception, so the completion flag
        ' never stays set.
        _PNR_wird_vervollständigt = False
    End Sub


    ''' <summary>
    ''' UpdateControl refreshes the bound values, so the selected item is saved first and restored
    ''' afterwards; by default the keystroke flag is held true around the refresh.
    ''' </summary>
    Private Sub Aktualisiere_Detailview_Werte(Optional Events_ignorieren As Boolean = True)
        'Model Cursor aktualisieren (auto. via Databinding), CompoVal-Controls werden aber normalerweise nicht automatisch aktualisiert
        'Deshalb die CompoVal-Controls manuell aktualisieren
        Dim mySelectedItem As Object
        If Events_ignorieren Then _Verarbeite_Tastendruck = True
        mySelectedItem = DetailView1.SelectedItem
        DetailView1.UpdateControl()
        DetailView1.SelectedItem = CType(mySelectedItem, Resco.Controls.DetailView.Item)
        If Events_ignorieren Then _Verarbeite_Tastendruck = False
    End Sub

#End Region


#End Region


End Class
