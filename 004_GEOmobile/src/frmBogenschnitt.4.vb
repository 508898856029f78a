' Computes a circle-circle intersection (Kreisbogenschnitt): two known points serve as circle
' centres and two typed radii give the new point's Y and X. Leaving either point number field
' resolves the number into a point, a position and a height, asking the user to create the point
' or position if it is missing. The results are stored in the index 0 and 1 slots of the shared
' _Punkt, _Punkt_Lagen and _Punkt_Höhen arrays, and Berechnen reads only those slots. Page 2
' fields mirror the _Neupunkte entry at Position_aktuell. Leeren rebuilds that list and the
' calculation object. _Bearbeiten_Modus must be set before Load, because Load only clears the form
' when the form is not in edit mode.
Partial Public Class frmBogenschnitt : Inherits MideVo_Controls.Form

#Region "Deklarationen"

#Region "Text-Eingabelängen"
#End Region

    '*** Punktobjekt für 2 Punkte

    '*** Punktlagen für 2 Punkte

    '*** Punkthöhen für 2 Punkte

    '*** Neupunktobjekt 

    '*** Berechnungsobjekt

    '*** Lokales Abbruchflag zur Tastbearbeitung

    '*** Zuletzt in Focus-Control aufgetretenes Control

    '*** Bearbeiten-Modus (wird bei Bearbeitung aus Punktmenüliste heraus gesetzt)

    '*** Im Bearbieten-Modus der Satz der editierten Berechnung

    '*** Im Bearbieten-Modus der Satz der Ausgangswerte der editierten Berechnung

    '*** zeigt an, ob aktuell die Punktnummer ergänzt wird

    '*** Auswahlhilfe

    '*** merkt sich, dass der RaisedEvent-Aufruf aus der Prozedur txtPNR_LostFocus() über Sub txtPNR_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs)

    '*** merkt sich, dass gerade die Neupunkt-Werte eingeblendet werden (d.h. die Neupunktwerte geändert werden)

    '*** merkt sich, dass eine Berechnung gestartet / abgearbeitet wurde

#End Region

#Region "Controls"
#End Region

    ''' <summary>
    ''' Runs when the selection helper closes. On OK, the chosen identifier goes into whichever
    ''' field opened the helper. After any result, that field is selected and focused again.
    ''' </summary>
    Private Sub Auswahlhilfe_geschlossen() Handles Auswahlhilfe.Fenster_geschlossen
        If Auswahlhilfe.DialogResult = Windows.Forms.DialogResult.OK Then
            '*** Übernahmen
            If _Auswahlhilfe_Item Is txtABM Then
                txtABM.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is cmbOA Then
                ' The object-type combobox receives the chosen description, not the identifier,
                ' converted to a list index.
                cmbOA.SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(Auswahlhilfe.Gewählte_Bezeichnung)
            ElseIf _Auswahlhilfe_Item Is txtSY Then
                txtSY.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtGST Then
                txtGST.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtKST Then
                txtKST.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtDES Then
                txtDES.Value = Auswahlhilfe.Gewählte_Kennung
            End If
        End If
        '*** 16.04.09: Problem, dass der Focus nach Schließen der Auswahlhilfe nicht mehr auf einem der Prompt-Items liegt
        DetailView1.SelectedItem = _Auswahlhilfe_Item
        ' SelectedItem is Nothing when no helper item was recorded, so SetFocus is guarded.
        If DetailView1.SelectedItem IsNot Nothing Then
            DetailView1.SelectedItem.SetFocus()
        End If
        Me.DetailView1.Focus()

        ' Cleared after every close, whether or not the user confirmed.
        _Auswahlhilfe_angezeigt = False
    End Sub

    ''' <summary>
    ''' Prepares scaling, hardware keys and the point-code choices for an arc-intersection step. It
    ''' then sets the title. It clears the form only outside edit mode, so values loaded for editing
    ''' survive.
    ''' </summary>
    Private Sub frmGeraden_Parallelen_Schnitt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Lets the form see key presses before the focused control does.
        Me.KeyPreview = True
        Funktionen.Skalieren(Me, 0, 0)
        Funktionen.Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

        '*** Mögliche neue Punktcodes initialisieren
        Funktionen.Combobox_optionale_Punktcodes_ergänzen(cmbNeupunktArt, Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt, 1)

        '*** Vorwahl Speichern Punkte
        Speichern_aktiv = Globale_Objekte.Parameter.Vorwahl_BerechnungSpeichern_interpretiert

        '*** Speichern-Icons zeigem ob Bearbeitungs-Modus oder nicht
        ItemPicture_Speichern1.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern2.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern11.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern12.Visible = Not _Bearbeiten_Modus

        '*** Form- bzw. Berechnungstitel setzen
        If Not _Bearbeiten_Modus Then
            ' Pads the title with as many spaces as the X scale factor rounds to. For example, a
            ' factor of 1.6 rounds to 2 spaces before the fixed text. In edit mode no padding is
            ' added.
            HeaderTitel.Label = Global.NorbeTia.Basis.Funktionen.String_anhand_Zeichen_und_Anzahl(" ", CInt(Global.NorbeTia.Basis.Funktionen.RoundAwayFromZero(Globale_Objekte.Skalierungsfaktor_X, 0))) & "       Schnitt, Kreis-Kreis"
        Else
            HeaderTitel.Label = "Schnitt, Kreis-Kreis"
        End If
        If Funktionen.ist_Hochformat_Bildschirm() Then
            ' Portrait screens drop the padding again.
            HeaderTitel.Label = HeaderTitel.Label.Trim
        End If
        ' The new-point page header always repeats the main title.
        HeaderNeupunkte.Label = HeaderTitel.Label

        '*** Wenn der Bildschirm mit einer Dialogbreite zu klein ist (z.B. ASUS P526), dann die numerische Tastatur einblenden
        Funktionen.TABLET_numerische_Tastatur_anzeigen()

        '*** Leeren routine
        If Not _Bearbeiten_Modus Then
            ' Page 0 is shown first, so the user starts with the two point numbers.
            DetailView1.CurrentPageIndex = 0
            Leeren()
        End If

    End Sub

    ''' <summary>
    ''' Reset (default True) clears both pages, creates a fresh calculation and rebuilds the
    ''' new-point list. Nur_Seite_n limits clearing only when Reset is False. For example,
    ''' Leeren(False, 2) clears page 2 only and keeps both points. With Reset True, the page number
    ''' is ignored.
    ''' </summary>
    Private Sub Leeren(Optional Reset As Boolean = True, Optional Nur_Seite_n As Integer = 0)

        ' Held True while the fields are blanked. Aktuellen_Neupunkt_anzeigen below raises and
        ' lowers it again itself.
        Me._Neupunkt_Anzeige_wird_aufgebaut = True

        If Nur_Seite_n = 0 OrElse Nur_Seite_n = 1 OrElse Reset Then
            _Zuletzt_Selektiertes_Control = Nothing
            '*** Seite 1
            Header1Pkt_X.Label = ""
            Header1Pkt_Y.Label = ""
            Header2Pkt_X.Label = ""
            Header2Pkt_Y.Label = ""
            Header1Pkt_X.LabelBackColor = Color.Transparent
            Header1Pkt_Y.LabelBackColor = Color.Transparent
            Header2Pkt_X.LabelBackColor = Color.Transparent
            Header2Pkt_Y.LabelBackColor = Color.Transparent
            lbS_1_2.Text = ""
            lbDX.Text = ""
            lbDY.Text = ""

            '*** Punktobjekte
            txtPNR_1.Value = ""
            txtPNR_2.Value = ""
            ' Tag acts as a Boolean switch for txtPNR_LostFocus: True selects the "_ALT" lookup,
            ' and False selects the current one.
            txtPNR_1.Tag = False
            txtPNR_2.Tag = False
            ' Emptying both point slots makes Berechnen blank the distance labels and skip the
            ' calculation.
            _Punkt(0) = Nothing
            _Punkt(1) = Nothing
            _Punkt_Höhen(0) = Nothing
            _Punkt_Höhen(1) = Nothing
            _Punkt_Lagen(0) = Nothing
            _Punkt_Lagen(1) = Nothing
        End If

        If Nur_Seite_n = 0 OrElse Nur_Seite_n = 2 OrElse Reset Then
            '*** Seite 2
            _Zuletzt_Selektiertes_Control = Nothing
            ' Page 2 fields are set to Nothing rather than "", so they show as empty values.
            txtPNR_N.Value = Nothing
            txtRadius1.Value = Nothing
            txtRadius2.Value = Nothing
            txtSY.Value = Nothing
            txtABM.Value = Nothing
            txtDES.Value = Nothing
            txtGST.Value = Nothing
            txtKST.Value = Nothing
            ' Index 0 is the default object type.
            cmbOA.SelectedIndex = 0
            lbYX.Text = ""
            txtPNR_N.LabelForeColor = Color.Black
        End If

        If Reset Then
            _Zuletzt_Selektiertes_Control = Nothing
            ' A new calculation object, so no radii or centres from an earlier intersection
            ' remain.
            _Berechnung = New Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt

            DetailView1.CurrentPageIndex = 0
            '*** aktuellen anzuzeigenden Punkt um einen weiterstellen
            _Neupunkte.Clear()
            _Neupunkte.Add(New Neupunkt)
            Position_aktuell = 0

            ' Focus returns to the first point number so entry can start over.
            Me.DetailView1.SelectedItem = Me.txtPNR_1
            Me.txtPNR_1.SetFocus()
        End If
        ' Runs in every case. Without Reset, the page 2 fields just cleared are refilled from the
        ' entry at Position_aktuell.
        Aktuellen_Neupunkt_anzeigen()

        Me._Neupunkt_Anzeige_wird_aufgebaut = False

    End Sub

    ''' <summary>
    ''' Turns the typed point number into a point, position and height. These are written back
    ''' through ByRef into the caller's array slots, and the Y and X headers are filled. After a new
    ''' point is created in the dialog, focus moves to txtPNR_Control_nach_OK.
    ''' _txtPNR_LostFocus_läuft blocks re-entry, because the routine moves focus itself.
    ''' </summary>
    Private Sub txtPNR_LostFocus(ByVal txtPNR_Control As Resco.Controls.DetailView.Item, ByVal Header_X As Resco.Controls.DetailView.Item, ByVal Header_Y As Resco.Controls.DetailView.Item, _
                                 ByVal txtPNR_Control_nach_OK As Resco.Controls.DetailView.Item, _
                                 ByRef Punkt_Objekt As Punkt, ByRef Punkt_Objekt_Lage As Lage, ByRef Punkt_Objekt_Höhe As Höhe)

        '*** programmierbedingte Abbruchbedingungen
        If Me._txtPNR_LostFocus_läuft Then Return
        '*** Neu 17.02.11: Variable belegen
        Me._txtPNR_LostFocus_läuft = True
        ' In edit mode the key, visibility and new-calculation checks are skipped, and the lookup
        ' always runs.
        If Not _Bearbeiten_Modus Then
            '*** 08.02.09: Problem, dass bei Druck auf ESC diese Routine trotzdem noch einmal aufgerufen wird, vermeiden
            If _Verarbeite_Tastendruck Then
                Me._txtPNR_LostFocus_läuft = False
                Return
            End If
            If Not Me.Visible Then
                Me._txtPNR_LostFocus_läuft = False
                Return
            End If

            ' If the user appended a new intersection, that function has already re-run the lookup
            ' for both points, so this call stops.
            If Neue_Berechnung_beginnen_Abfrage() Then
                Me._txtPNR_LostFocus_läuft = False
                Return
            End If
        End If

        ' No lookup while the point number is still being completed.
        If _PNR_wird_vervollständigt Then
            Me._txtPNR_LostFocus_läuft = False
            Return
        End If


        '*** Info des vorigen anzeigen, falls vorhanden
        Header_X.Label = ""
        Header_Y.Label = ""
        Header_X.LabelBackColor = Color.Transparent
        Header_Y.LabelBackColor = Color.Transparent

        ' Errors from writing back the trimmed text are ignored.
        Try
            txtPNR_Control.Value = txtPNR_Control.Text.Trim
        Catch ex As Exception
        End Try
        ' An empty field becomes "0", the accepted placeholder below.
        If txtPNR_Control.Text = "" Then
            txtPNR_Control.Value = "0"
        End If

        Dim DT As Punkt
        '*** evt. vorhandenes Punktobjekt global löschen
        Punkt_Objekt = Nothing
        Punkt_Objekt_Lage = Nothing
        Punkt_Objekt_Höhe = Nothing

        '*** Punktnummer "0" erlauben. Damit können Zwischenstände abgespeichert werden, wenn ein Punkt sich nicht im Vermessungsgebiet bekennt
        If txtPNR_Control.Text.Trim = "0" Then
            Me._txtPNR_LostFocus_läuft = False
            Return
        End If

        DT = Funktionen.Ermittle_Punkt_zu_PNR(txtPNR_Control.Value, -1)
        If DT IsNot Nothing Then
            '*** Punkt auswerten
            Punkt_Objekt = DT
            ' Tag is read as a Boolean. True chooses the "_ALT" variant of the position and height
            ' lookup.
            If Not txtPNR_Control.Tag Then
                '*** normaler Aufruf
                Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
            Else
                '*** 19.08.09: Ausnahme "_ALT" nur in Sets aktiv (weil: in Offene Messungen ist das Verhalten ja genau gegensätzlich)
                Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
            End If

        End If

        '*** Wenn der Punkt_Objekt_Lage = Nothing bzw. keine Lage ermittelt werden kann, dann neu anlegen
        If Punkt_Objekt Is Nothing Then

            ' Unknown point. If the user declines to enter it, the field resets to "0" and keeps
            ' focus.
            If Not Funktionen.Abfrage_Punktdaten_jetzt_eingeben(txtPNR_Control.Value, Funktionen.Abfrage_Punktdaten_Art.Punkt, Nothing) Then
                txtPNR_Control.Value = "0"
                Me.DetailView1.SelectedItem = txtPNR_Control
                txtPNR_Control.SetFocus()
                Me._txtPNR_LostFocus_läuft = False
                Return
            End If

            ' The new point starts with the default position status and, if it has a height, the
            ' default height status from the parameters.
            Dim neuer_Punkt As New Punkt
            neuer_Punkt.Punktnummer = txtPNR_Control.Text
            neuer_Punkt.Lagen(0).Lagestatus = Globale_Objekte.Parameter.LST
            If neuer_Punkt.Höhen.Count > 0 Then
                neuer_Punkt.Höhen(0).Höhenstatus = Globale_Objekte.Parameter.HST
            End If
            Globale_Objekte.myfrmPunktBearbeitung.ReInit(neuer_Punkt, 0, Nothing, False, False)
            If Globale_Objekte.myfrmPunktBearbeitung.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The first position and height of the confirmed point become the outputs. A point
                ' without heights gets no height, and Berechnen then uses 0.
                Punkt_Objekt = Globale_Objekte.myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog
                Punkt_Objekt_Lage = Punkt_Objekt.Lagen(0)
                If Punkt_Objekt.Höhen.Count > 0 Then
                    Punkt_Objekt_Höhe = Punkt_Objekt.Höhen(0)
                Else
                    Punkt_Objekt_Höhe = Nothing
                End If
                Funktionen.Punkt_Global_aktualisieren(Punkt_Objekt, False, False, -1)
                ' The flag is True while the selection moves. Any LostFocus fired by that move
                ' returns early and does not run Berechnen.
                Me._Verarbeite_Tastendruck = True
                Me.DetailView1.SelectedItem = txtPNR_Control_nach_OK
                Me._Verarbeite_Tastendruck = False
                txtPNR_Control_nach_OK.SetFocus()
            Else
                ' Cancelling the dialog leaves the point Nothing and puts "0" back into the field.
                txtPNR_Control.Value = "0"
                Me.DetailView1.SelectedItem = txtPNR_Control
                txtPNR_Control.SetFocus()
            End If

        ElseIf Punkt_Objekt_Lage Is Nothing Then
            '*** neue Punkt-Lage eingeben und aktuellen Punkt updaten!
            If Not Funktionen.Abfrage_Punktdaten_jetzt_eingeben(txtPNR_Control.Value, Funktionen.Abfrage_Punktdaten_Art.Lage, Nothing) Then
                txtPNR_Control.Value = "0"
                Me.DetailView1.SelectedItem = txtPNR_Control
                txtPNR_Control.SetFocus()
                Me._txtPNR_LostFocus_läuft = False
                Return
            End If

            Dim neuer_Punkt As New Punkt
            neuer_Punkt.Punktnummer = txtPNR_Control.Text
            neuer_Punkt.Lagen(0).Lagestatus = Globale_Objekte.Parameter.LST
            If neuer_Punkt.Höhen.Count > 0 Then
                neuer_Punkt.Höhen(0).Höhenstatus = Globale_Objekte.Parameter.HST
            End If
            Globale_Objekte.myfrmPunktBearbeitung.ReInit(neuer_Punkt, 1, Nothing, False, False)
            If Globale_Objekte.myfrmPunktBearbeitung.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim neue_Lage As Lage = Globale_Objekte.myfrmPunktBearbeitung.EinzelLage_aus_Dialog
                ' The new position is appended to the existing point's position list and is used
                ' from then on.
                Punkt_Objekt.Lagen.Add(neue_Lage)
                Punkt_Objekt_Lage = neue_Lage
                Funktionen.Punkt_Global_aktualisieren(Punkt_Objekt, False, False, -1)
            Else
                txtPNR_Control.Value = "0"
                Me.DetailView1.SelectedItem = txtPNR_Control
                txtPNR_Control.SetFocus()
                Me._txtPNR_LostFocus_läuft = False
                Return
            End If
        End If

        '*** Info rückzeigen
        If Punkt_Objekt IsNot Nothing Then
            ' Points with an ID that is not positive are passed to Punkt_Global_aktualisieren once
            ' more, with its first flag set.
            If Punkt_Objekt.ID <= 0 Then
                Funktionen.Punkt_Global_aktualisieren(Punkt_Objekt, True, False, -1)
            End If
            ' The field shows the stored point number instead of the typed text.
            txtPNR_Control.Value = Punkt_Objekt.Punktnummer
            Funktionen.PNR_Eingabefeld_PunktInfo(Header_Y, False, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
            Funktionen.PNR_Eingabefeld_PunktInfo(Header_X, True, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
        End If

        '*** programmierbedingte Abbruchbedingungen zurücksetzen
        Me._txtPNR_LostFocus_läuft = False
    End Sub

    ''' <summary>
    ''' Returns True only when a new intersection has been started and both points have been looked
    ''' up again. It returns False in edit mode, while the list has at most one entry, when both
    ''' stored numbers still match the fields, or when the user chooses to change the current
    ''' intersection. Example: with two entries, changing field 1 from 100 to 101 triggers the
    ''' question.
    ''' </summary>
    Private Function Neue_Berechnung_beginnen_Abfrage() As Boolean
        '*** Deklarationen

        '*** Codesequenz
        If Me._Bearbeiten_Modus Then Return False

        If Me._Neupunkte.Count <= 1 Then Return False

        '*** Wenn beide Strahlenstartpunktnummern identisch geblieben sind, dann nicht antworten und immer weiter nachführen
        Dim Pkt1_geändert As Boolean = True
        Dim Pkt2_geändert As Boolean = True
        ' An empty slot counts as changed.
        If Me._Punkt(0) IsNot Nothing Then
            If Me._Punkt(0).Punktnummer = Me.txtPNR_1.Text Then
                Pkt1_geändert = False
            End If
        End If
        If Me._Punkt(1) IsNot Nothing Then
            If Me._Punkt(1).Punktnummer = Me.txtPNR_2.Text Then
                Pkt2_geändert = False
            End If
        End If
        If Not Pkt1_geändert AndAlso Not Pkt2_geändert Then
            Return False
        End If

        Dim DT As String
        DT = "Möchten Sie einen neuen Schnitt definieren?"
        Dim antwort As Integer
        antwort = Funktionen.Messagebox_mit_Auswahlliste_anzeigen(DT, 1, New String() {"Ja, neue Berechnung anhängen", "Nein, aktuellen Schnitt ändern"}, 1)
        ' Answer 0 is the first option, which appends a new calculation.
        If antwort = 0 Then
            '*** Eventuelle letzte Eingaben lokal zwischenspeichern
            Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)

            '*** Neue Berechnung vorbereiten
            '*** "Bearbeiten"-Variablen clearen, da das mit _Bearbeiten_Modus gar nicht möglich ist
            Me._Berechnung_zum_Bearbeiten = Nothing
            Me._Berechnung_Ausgangswerte = Nothing

            Dim Pkt1 As String
            Dim Pkt1_fix As Boolean
            Dim Pkt2 As String
            Dim Pkt2_fix As Boolean
            ' Both numbers and their Tag switches are saved, because Leeren(Reset:=True) wipes
            ' them.
            Pkt1 = Me.txtPNR_1.Text
            Pkt1_fix = Me.txtPNR_1.Tag
            Pkt2 = Me.txtPNR_2.Text
            Pkt2_fix = Me.txtPNR_2.Tag
            '*** Zwischenspeichern
            Me.Leeren(Reset:=True)

            '*** Im Sinne von KeepWhatYouEntered die Vorgabepunkte wieder zurückspeichern
            Me.txtPNR_1.Text = Pkt1
            Me.txtPNR_1.Tag = Pkt1_fix
            Me.txtPNR_2.Text = Pkt2
            Me.txtPNR_2.Tag = Pkt2_fix

            '*** Punktabruf durch Punkt-lostfocus-Simulation
            Aktualisiere_Detailview_Werte(True)
            ' The calling txtPNR_LostFocus has set this flag. Without clearing it, both simulated
            ' calls below would return at once.
            Me._txtPNR_LostFocus_läuft = False
            ' Goes through the event handler, so each call also runs Berechnen and records the
            ' last control.
            txtPNR_LostFocus(Me.txtPNR_1, New Resco.Controls.DetailView.ItemEventArgs())
            txtPNR_LostFocus(Me.txtPNR_2, New Resco.Controls.DetailView.ItemEventArgs())

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Any sender other than txtPNR_1 is treated as the second point. After the first point, focus
    ''' moves on to txtPNR_2, and after the second it moves to the page-switch button.
    ''' </summary>
    Private Sub txtPNR_LostFocus(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_1.LostFocus, txtPNR_2.LostFocus
        If sender Is txtPNR_1 Then
            Me.txtPNR_LostFocus(Me.txtPNR_1, Me.Header1Pkt_X, Me.Header1Pkt_Y, Me.txtPNR_2, _Punkt(0), _Punkt_Lagen(0), _Punkt_Höhen(0))
        Else
            Me.txtPNR_LostFocus(Me.txtPNR_2, Me.Header2Pkt_X, Me.Header2Pkt_Y, Me.cmdSeiteWechseln, _Punkt(1), _Punkt_Lagen(1), _Punkt_Höhen(1))
        End If
        ' Skipped while a key press is being processed, including the focus move after a new point
        ' is created.
        If Not _Verarbeite_Tastendruck Then
            Berechnen()
        End If
        ' Recorded after the lookup, even when that lookup was aborted.
        _Zuletzt_Selektiertes_Control = sender
    End Sub

    ''' <summary>
    ''' A click on either header of a point opens that point's details. This only happens when both
    ''' the point and its position exist. Changed details refresh all four headers from both
    ''' position slots, and focus then returns to the matching number field.
    ''' </summary>
    Private Sub HeaderPkt_XY_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles Header1Pkt_Y.Clicked, Header1Pkt_Y.LabelClicked, Header1Pkt_X.Clicked, Header1Pkt_X.LabelClicked, Header2Pkt_Y.Clicked, Header2Pkt_Y.LabelClicked, Header2Pkt_X.Clicked, Header2Pkt_X.LabelClicked
        Dim DT As Punkt
        Dim PNR_Control As ItemTextBox_MideVo
        Dim Punkt_Objekt_Lage As Lage
        Dim Punkt_Objekt_Höhe As Höhe

        If sender Is Header1Pkt_X OrElse sender Is Header1Pkt_Y Then
            DT = _Punkt(0)
            Punkt_Objekt_Lage = _Punkt_Lagen(0)
            Punkt_Objekt_Höhe = _Punkt_Höhen(0)
            PNR_Control = Me.txtPNR_1
        Else
            DT = _Punkt(1)
            Punkt_Objekt_Lage = _Punkt_Lagen(1)
            Punkt_Objekt_Höhe = _Punkt_Höhen(1)
            PNR_Control = Me.txtPNR_2
        End If
        ' A Boolean set to Nothing starts as False.
        Dim Werte_geändert As Boolean = Nothing
        If DT IsNot Nothing AndAlso Punkt_Objekt_Lage IsNot Nothing Then
            Funktionen.Punktdetails_anzeigen(DT, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, Werte_geändert)
            If Werte_geändert Then
                Funktionen.PNR_Eingabefeld_PunktInfo(Me.Header1Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(0))
                Funktionen.PNR_Eingabefeld_PunktInfo(Me.Header1Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(0))
                Funktionen.PNR_Eingabefeld_PunktInfo(Me.Header2Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(1))
                Funktionen.PNR_Eingabefeld_PunktInfo(Me.Header2Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(1))
            End If
            Me.DetailView1.Focus()
            Me.DetailView1.SelectedItem = PNR_Control
            PNR_Control.SetFocus()
        End If
    End Sub

    ''' <summary>
    ''' Copies the entry at Position_aktuell into the page 2 fields. It returns if the position is
    ''' past the end of the list (count 1, position 1 gives 0 &lt; 1) or if the entry is Nothing.
    ''' </summary>
    Private Sub Aktuellen_Neupunkt_anzeigen()
        If _Neupunkte.Count - 1 < Position_aktuell Then Return
        If _Neupunkte(Position_aktuell) Is Nothing Then Return

        Me._Neupunkt_Anzeige_wird_aufgebaut = True

        Me.Punktcode_in_Combobox = _Neupunkte(Position_aktuell).Punktcode

        '*** 20.04.09: Problem, wenn Punktart bereits gespeichert ist und in Bearbeitung plötzlich andere Punktcodes zur Auswahl standen.
        '*** Deshalb, Punktart nur dann anbieten, wenn
        '*** - im Bearbeitungsmodus oder
        '*** - wenn nicht der letzte Neupunkt angezeigt wird oder
        '*** - wenn der Schritt bereits gespeichert ist oder
        '*** - wenn eingestellt ist, dass die Combobox grundsätzlich immer aufklappbar sein sollte
        cmbNeupunktArt.Enabled = Me._Bearbeiten_Modus OrElse Me.Position_aktuell < Me._Neupunkte.Count - 1 _
                                    OrElse Me._Neupunkte(Me.Position_aktuell).Berechnungsschritt_ID > 0 _
                                    OrElse Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten

        cmbNeupunktArt.Visible = cmbNeupunktArt.Enabled
        cmbNeupunktArt_Dummy.Visible = Not cmbNeupunktArt.Visible

        '*** Angezeigte Items mit den Daten aus dem Neupunktobjekt belegen
        txtRadius1.Value = _Neupunkte(Position_aktuell).Radius1
        txtRadius2.Value = _Neupunkte(Position_aktuell).Radius2
        ' Empty strings become Nothing, so blank fields stay empty values.
        txtSY.Value = If(_Neupunkte(Position_aktuell).SY = "", Nothing, _Neupunkte(Position_aktuell).SY)
        txtABM.Value = If(_Neupunkte(Position_aktuell).ABM = "", Nothing, _Neupunkte(Position_aktuell).ABM)
        txtGST.Value = If(_Neupunkte(Position_aktuell).GST = "", Nothing, _Neupunkte(Position_aktuell).GST)
        txtDES.Value = If(_Neupunkte(Position_aktuell).DES = "", Nothing, _Neupunkte(Position_aktuell).DES)
        txtKST.Value = If(_Neupunkte(Position_aktuell).KST = "", Nothing, _Neupunkte(Position_aktuell).KST)
        cmbOA.SelectedIndex = _Neupunkte(Position_aktuell).OA_SelectedIndex

        ' A missing number is shown as "".
        If _Neupunkte(Position_aktuell).PNR Is Nothing Then
            txtPNR_N.Value = ""
        Else
            txtPNR_N.Value = _Neupunkte(Position_aktuell).PNR
        End If

        ' Colours the new-point label red if that number already exists.
        Neupunktnummer_vorhanden_prüfen()

        '*** Bei einer Neubestimmung Berechnung durchführen
        Select Case Me._Neupunkte(Me.Position_aktuell).Punktcode
            Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                Berechnen()
        End Select
        ' Remembers the displayed number, including an empty one, for the completion logic.
        Me._PNR_N_zuletzt_in_Vervollständigung = txtPNR_N.Value

        Me._Neupunkt_Anzeige_wird_aufgebaut = False
    End Sub

    ''' <summary>
    ''' _Berechnung_Läuft blocks re-entry. A missing point blanks the three distance labels, while a
    ''' missing position returns without touching them. A new calculation object is built on every
    ''' run.
    ''' </summary>
    Private Sub Berechnen()
        If Me._Berechnung_Läuft Then Return

        If _Punkt(0) Is Nothing OrElse _Punkt(1) Is Nothing Then
            Me.lbS_1_2.Text = ""
            Me.lbDX.Text = ""
            Me.lbDY.Text = ""
            Return
        End If
        If _Punkt_Lagen(0) Is Nothing OrElse _Punkt_Lagen(1) Is Nothing Then Return

        Me._Berechnung_Läuft = True

        _Berechnung = New Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt

        '*** Werte zuweisen und rechnen
        If _Punkt_Höhen(0) Is Nothing Then
            ' Each centre takes Y and X from its position and the height ci, or 0 when no height
            ' is known.
            _Berechnung.MP1 = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(0).Y, _Punkt_Lagen(0).X, 0)
        Else
            _Berechnung.MP1 = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(0).Y, _Punkt_Lagen(0).X, _Punkt_Höhen(0).ci)
        End If

        If _Punkt_Höhen(1) Is Nothing Then
            _Berechnung.MP2 = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(1).Y, _Punkt_Lagen(1).X, 0)
        Else
            _Berechnung.MP2 = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(1).Y, _Punkt_Lagen(1).X, _Punkt_Höhen(1).ci)
        End If

        '*** Neu 19.02.09: Verbindende des Kreismittelpunkte ermitteln über Ri und s12 und daraus Dx und Dy bestimmen
        Dim s_12 As Double
        Dim dy As Double
        Dim dx As Double
        s_12 = 0
        Dim Ri As Double
        Ri = 0
        '*** 26.02.11: Punktdurchmesser berücksichtigen
        Funktionen.Richtungswinkel(s_12, Ri, _Berechnung.MP1, _Berechnung.MP2, False)
        dy = System.Math.Sin(Ri) * s_12 / Global.NorbeTia.Formeln.Rechenparameter.QStr
        dx = System.Math.Cos(Ri) * s_12 / Global.NorbeTia.Formeln.Rechenparameter.QStr

        '*** Rechenwerte übernehmen
        _Berechnung.R1 = txtRadius1.Value
        _Berechnung.R2 = txtRadius2.Value

        '*** Berechnen 
        _Berechnung.Init()
        _Berechnung.Rechnen()
        ' Distances are shown with three decimal places.
        Me.lbS_1_2.Value = s_12.ToString("0.000")
        Me.lbDX.Value = dx.ToString("0.000")
        Me.lbDY.Value = dy.ToString("0.000")

        ' When no result is available, the label shows 0.000 for both Y and X.
        If _Berechnung.Werte IsNot Nothing Then
            lbYX.Value = _Berechnung.Werte.Y.ToString("0.000") + "   " + _Berechnung.Werte.X.ToString("0.000")
        Else
            lbYX.Value = 0.ToString("0.000") + "   " + 0.ToString("0.000")
        End If
        Me._Berechnung_Läuft = False

    End Sub

    ''' <summary>
    ''' Colours the label red if the new-point number already exists. "" and "0" are never looked
    ''' up, so they stay black.
    ''' </summary>
    Private Sub Neupunktnummer_vorhanden_prüfen()
        Dim Vorhanden As Boolean

        Vorhanden = False
        If txtPNR_N.Text <> "" AndAlso txtPNR_N.Text <> "0" Then
            Vorhanden = (Funktionen.Ermittle_Punkt_zu_PNR(txtPNR_N.Text, -1) IsNot Nothing)
        End If
        If Vorhanden Then
            txtPNR_N.LabelForeColor = Color.Red
        Else
            txtPNR_N.LabelForeColor = Color.Black
        End If
    End Sub

End Class
