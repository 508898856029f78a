' Adds a popup panel to the polar point form in which two auxiliary points HP1 and HP2 and a
' direction to P are measured and turned into one set of S, R and Z values. The three measurements
' live in _GW_Messdaten slots 0, 1 and 2, and the checked radio button picks the active slot. Each
' measurement button sets Messmodus and calls GW_Messung, which locks the panel before
' Messung_auslösen runs. GW_Werte_aktualisieren recalculates, unlocks the controls and advances
' the selection: DetailView3 page 0 intersects the line HP1–HP2 with the direction to P, and page
' 1 feeds HP1, HP2 and a typed distance into a Kleinpunktberechnung. The OK button copies the
' result into txtS, txtR and txtZ; the file also toggles the stake-out height display, shows
' measurement details and holds a nested data class and an enum.
Imports System.Math
Imports OpenNETCF.Windows.Forms
Imports Resco.Controls.CommonControls
Imports Resco.Controls.DetailView
Imports NorbeTia
Imports NorbeTia.Basis
Imports NorbeTia.Tachymeter


Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region ">>> Übergeordnete Funktionen"

    ''' <summary>
    ''' Zeigt bzw. versteckt das Panel Geraden- oder Winkelmessung
    ''' </summary>
    Private Sub Panel_GeradeWinkelMessung_anzeigen(ByVal Anzeigen As Boolean)

        ' Showing and hiding share the locking and colour steps below. Only showing sizes the
        ' panel, clears the P direction and picks a start point. Only hiding stops a running
        ' measurement and returns the cursor.
        If Anzeigen = True Then

            'Panel beim ersten Aufruf der Funktion initialisieren
            If _Panel_GeradeWinkelMessung_Größe_initialisiert = False Then

                ' Sizing and centring happen once per form instance, guarded by the flag. For
                ' example, with both scaling factors at 1.5 the panel becomes 360 by 345, and it
                ' is placed at half the form size minus half the panel size.
                pnlGeradeWinkelMessung.Size = New Size(240 * Skalierungsfaktor_X, 230 * Skalierungsfaktor_Y)
                pnlGeradeWinkelMessung.Location = New Point(Me.Width / 2 - pnlGeradeWinkelMessung.Width / 2, _
                                                            Me.Height / 2 - pnlGeradeWinkelMessung.Height / 2)

                _Panel_GeradeWinkelMessung_Größe_initialisiert = True

            End If

        End If

        'Sichtbarkeit bestimmen
        pnlGeradeWinkelMessung.Visible = Anzeigen
        If Anzeigen = True Then pnlGeradeWinkelMessung.BringToFront()

        'Buttons des Hauptformulars sperren
        Hauptform_Buttons_enablen(Not Anzeigen)

        'Detailviews sperren
        DetailView1.Enabled = Not Anzeigen

        'Buttons auf diesem Form sperren
        cmdGW_OK.Enabled = False

        'Farbe des Hintergrunds auf "neutral" einstellen
        TouchRadioButton_HP1.BackColor = System.Drawing.Color.White
        TouchRadioButton_HP2.BackColor = System.Drawing.Color.White
        TouchRadioButton_P.BackColor = System.Drawing.Color.White

        If Anzeigen = True Then
            ' The direction to P is discarded each time the panel opens, while slots 0 and 1 are
            ' kept, so earlier HP1 and HP2 measurements are still available when the panel is
            ' reopened.
            _GW_Messdaten(2) = Nothing
            txtAbstand_P_HP1HP2.Value = 0

            'Werte aktualisieren
            GW_Werte_aktualisieren()

            'Durch welchen Punkt auch immer die Funktion aufgerufen wird, es wenn eine Messung vorliegt,
            'dann soll der jeweils andere Standpunkt als aktuell ausgewählt angezeigt werden. Wenn beide
            'Messungen vorliegen, dann soll zwangsweise P genommen werden.
            If _GW_Messdaten(0) Is Nothing OrElse _GW_Messdaten(1) Is Nothing Then
                'Mindestens einer der Standpunkte wurde noch nicht gemessen, daher diesen Punkt auswählen
                TouchRadioButton_HP1.Checked = (_GW_Messdaten(0) Is Nothing)
                ' This branch is reached only when at least one slot is empty. HP2 is chosen
                ' exactly when HP1 already has data, otherwise HP1 is chosen. This choice
                ' overrides the selection GW_Werte_aktualisieren made just before.
                TouchRadioButton_HP2.Checked = (_GW_Messdaten(0) IsNot Nothing)
                TouchRadioButton_P.Checked = False
                'Focus setzen
                If _GW_Messdaten(0) Is Nothing Then
                    TouchRadioButton_HP1.Focus()
                Else
                    TouchRadioButton_HP2.Focus()
                End If
            Else
                'Beide Standpunkte wurden gemessen, daher P auswählen
                TouchRadioButton_HP1.Checked = False
                TouchRadioButton_HP2.Checked = False
                TouchRadioButton_P.Checked = True
                'Focus setzen
                TouchRadioButton_P.Focus()
            End If

        Else
            'Messung abbrechen
            If Messung_läuft = True Then Messung_läuft = False

            'Cursor wieder auf die Punktnummer setzen
            DetailView1.SelectedItem = txtPNR_N
            ' Returns the cursor to the point number field in DetailView1, which was disabled
            ' while the panel was shown.
            txtPNR_N.SetFocus()

        End If

    End Sub


    ''' <summary>
    ''' Das Ergebnis wird übernommen
    ''' </summary>
    Private Sub cmdGW_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGW_OK.Click

        '-- Messdaten sind mit dem Panel verlinkt

        txtS.Value = _GW_Ergebnis.S
        ' S, R and Z all come from _GW_Ergebnis, which GW_Werte_aktualisieren sets only after a
        ' complete calculation. It also enables this button only when _GW_Ergebnis is set.
        txtR.Value = _GW_Ergebnis.R
        txtZ.Value = _GW_Ergebnis.Z

        ' Runs after the three values are written, so it sees the copied S, R and Z.
        SRZ_Visible(SRZ_Werte_vorhanden)

        'Panel wieder schließen
        Panel_GeradeWinkelMessung_anzeigen(False)
        'Focus setzen
        cmdHinzu.Focus()

    End Sub


    ''' <summary>
    ''' Abbruch des Dialogs
    ''' </summary>
    Private Sub cmdGW_Abbrechen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGW_Abbrechen.Click
        'Panel wieder schließen
        Panel_GeradeWinkelMessung_anzeigen(False)
    End Sub


    ''' <summary>
    ''' Auslösen der Messung
    ''' </summary>
    Private Sub cmdGW_Messung_I_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGW_Messung_I.Click
        ' Each measurement button records its Messmodus before calling GW_Messung, so the mode is
        ' already set when Messung_auslösen is triggered.
        Messmodus = Parameter.Messmodus.I
        GW_Messung()
    End Sub
    Private Sub cmdGW_Messung_O_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGW_Messung_O.Click
        Messmodus = Parameter.Messmodus.O
        GW_Messung()
    End Sub
    Private Sub cmdGW_Messung_W_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGW_Messung_W.Click
        Messmodus = Parameter.Messmodus.W
        GW_Messung()
    End Sub


    Private Sub TouchRadioButton_HP1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TouchRadioButton_HP1.CheckedChanged
        If TouchRadioButton_HP1.Checked Then
            TouchRadioButton_HP2.Checked = False
            TouchRadioButton_P.Checked = False
            cmdGW_Messung_I.Enabled = True
            cmdGW_Messung_O.Enabled = True
            cmdGW_Messung_W.Enabled = False
        End If
    End Sub


    Private Sub TouchRadioButton_HP2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TouchRadioButton_HP2.CheckedChanged
        If TouchRadioButton_HP2.Checked Then
            TouchRadioButton_HP1.Checked = False
            TouchRadioButton_P.Checked = False
            cmdGW_Messung_I.Enabled = True
            cmdGW_Messung_O.Enabled = True
            cmdGW_Messung_W.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' For P only W is offered, and only on DetailView3 page 0. On page 1 no measurement for P can
    ''' be started, and the page 1 calculation uses only HP1 and HP2.
    ''' </summary>
    Private Sub TouchRadioButton_P_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TouchRadioButton_P.CheckedChanged
        If TouchRadioButton_P.Checked Then
            TouchRadioButton_HP1.Checked = False
            TouchRadioButton_HP2.Checked = False
            cmdGW_Messung_I.Enabled = False
            cmdGW_Messung_O.Enabled = False
            cmdGW_Messung_W.Enabled = (DetailView3.CurrentPageIndex = 0)
        End If
    End Sub


    ''' <summary>
    ''' The CheckedChanged handlers are re-run with Nothing arguments to reapply the button rules
    ''' for the new page. They never read sender or e, so this is harmless.
    ''' </summary>
    Private Sub DetailView3_PageChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DetailView3.PageChanged

        'Mess-Buttons anpassen
        If TouchRadioButton_HP1.Checked Then
            TouchRadioButton_HP1_CheckedChanged(Nothing, Nothing)
        ElseIf TouchRadioButton_HP2.Checked Then
            TouchRadioButton_HP2_CheckedChanged(Nothing, Nothing)
        ElseIf TouchRadioButton_P.Checked Then
            TouchRadioButton_P_CheckedChanged(Nothing, Nothing)
        End If

        'Popup-Fenster anpassen
        If DetailView3.CurrentPageIndex = 0 Then
            ' The third radio button is labelled P on the intersection page and A on the distance
            ' page.
            TouchRadioButton_P.Text = "P:"
        Else
            TouchRadioButton_P.Text = "A:"
        End If

        'Sonstige Anpassungen vornehmen
        GW_Werte_aktualisieren()

    End Sub

    ''' <summary>
    ''' Changing the start point choice or the distance recalculates the page 1 result immediately.
    ''' </summary>
    Private Sub cmbAbstand_P_HP1HP2_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbAbstand_P_HP1HP2.Changed
        GW_Werte_aktualisieren()
    End Sub

    Private Sub txtAbstand_P_HP1HP2_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbstand_P_HP1HP2.Changed
        GW_Werte_aktualisieren()
    End Sub

    ''' <summary>
    ''' Gives the header item where the active point's values or the running-measurement notice
    ''' appear. HP1 and HP2 have one header per page, P has only the page 0 header, and Nothing is
    ''' returned when no radio button is checked.
    ''' </summary>
    Private ReadOnly Property GW_aktuelles_SRZ_Item() As Resco.Controls.DetailView.Item
        Get
            If TouchRadioButton_HP1.Checked Then
                If DetailView3.CurrentPageIndex = 0 Then
                    Return Header_HP1_Messwerte
                Else
                    Return Header_HP1_Messwerte2
                End If
            ElseIf TouchRadioButton_HP2.Checked Then
                If DetailView3.CurrentPageIndex = 0 Then
                    Return Header_HP2_Messwerte
                Else
                    Return Header_HP2_Messwerte2
                End If
            ElseIf TouchRadioButton_P.Checked Then
                Return Header_P_Messwerte
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Maps the checked radio button to its slot in _GW_Messdaten: HP1 to 0, HP2 to 1 and P to 2.
    ''' With none checked, the getter returns Nothing and the setter does nothing.
    ''' </summary>
    Private Property GW_aktuelle_Messdaten() As Polarpunkt.clsMessdaten
        Get
            If TouchRadioButton_HP1.Checked Then
                Return _GW_Messdaten(0)
            ElseIf TouchRadioButton_HP2.Checked Then
                Return _GW_Messdaten(1)
            ElseIf TouchRadioButton_P.Checked Then
                Return _GW_Messdaten(2)
            End If
            Return Nothing
        End Get
        Set(ByVal value As Polarpunkt.clsMessdaten)
            If TouchRadioButton_HP1.Checked Then
                _GW_Messdaten(0) = value
            ElseIf TouchRadioButton_HP2.Checked Then
                _GW_Messdaten(1) = value
            ElseIf TouchRadioButton_P.Checked Then
                _GW_Messdaten(2) = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' -> Nach dem Auslösen der Messung sollen manche Buttons gesperrt werden
    ''' </summary>
    Private Sub GW_Messung()

        ' Overwrites only the active header text. GW_Werte_aktualisieren later rebuilds every
        ' header text from the stored measurements.
        GW_aktuelles_SRZ_Item.Text = "Messung läuft..."

        'Buttons deaktivieren
        cmdGW_OK.Enabled = False
        ' Radio buttons, paging and measurement buttons stay disabled until the end of
        ' GW_Werte_aktualisieren, so the active slot and page cannot change while a measurement
        ' runs. DoEvents below lets the disabled state and the notice repaint before
        ' Messung_auslösen is called.
        TouchRadioButton_HP1.Enabled = False
        TouchRadioButton_HP2.Enabled = False
        TouchRadioButton_P.Enabled = False
        'Paging-Buttons deaktivieren
        DetailView3.Pages(0).PagingItem.Enabled = False
        DetailView3.Pages(1).PagingItem.Enabled = False
        'Mess-Buttons deaktivieren
        cmdGW_Messung_I.Enabled = False
        cmdGW_Messung_O.Enabled = False
        cmdGW_Messung_W.Enabled = False
        'Focus bei Seite 1 auf den Cancel-Button setzen
        cmdGW_Abbrechen.Focus()
        'Jetzt erst einmal die Screen-Refreshes durchführen...
        System.Windows.Forms.Application.DoEvents()

        '-- Messung auslösen
        Messung_auslösen()

    End Sub


    ''' <summary>
    ''' -> Anhand der Messwerte alle erforderlichen Werte aktualisieren
    ''' </summary>
    Private Sub GW_Werte_aktualisieren()

        'Variable sichern und mit 1 überschreiben, so dass keine anderen Überschreitungen der zülässigen Grenzen aufgrund von Meldungen bei der Berechnung
        'von Punkten zu verwirren können
        Dim QStr_alt As Double = Formeln.Rechenparameter.QStr

        Try

            ' The Finally block restores the saved value on every path, including after an
            ' exception caught here, so the global setting is unchanged once the method returns.
            Formeln.Rechenparameter.QStr = 1

            'Werte initialisieren
            _GW_Ergebnis = Nothing
            ' Every header is reset first, so an empty slot or a page without a result shows the
            ' prompt or a dash instead of stale numbers. _GW_Ergebnis is cleared for the same
            ' reason, which keeps OK disabled unless a new result is computed.
            Header_HP1_Messwerte.Text = "bitte HP1 messen!"
            Header_HP2_Messwerte.Text = "bitte HP2 messen!"
            Header_P_Messwerte.Text = "bitte Richtung zu P messen!"
            Header_P_gerechnet.Text = "-"
            Header_P_Abstand.Text = "-"
            Header_GW_Länge.Text = "-"
            Header_HP1_Messwerte2.Text = "bitte HP1 messen!"
            Header_HP2_Messwerte2.Text = "bitte HP2 messen!"
            Header_P_gerechnet2.Text = "-"
            Header_P_Abstand2.Text = "-"

            'Messwerte einsetzen
            If _GW_Messdaten(0) IsNot Nothing Then
                With _GW_Messdaten(0)
                    ' S is shown with three decimals, R and Z with four. The page 1 headers copy
                    ' the same text. For P only R and Z are shown, because its S is not a measured
                    ' distance.
                    Header_HP1_Messwerte.Text = "S: " & .S.ToString("0.000") & " / R: " & .R.ToString("0.0000") & " / Z: " & .Z.ToString("0.0000")
                    Header_HP1_Messwerte2.Text = Header_HP1_Messwerte.Text
                End With
            End If
            If _GW_Messdaten(1) IsNot Nothing Then
                With _GW_Messdaten(1)
                    Header_HP2_Messwerte.Text = "S: " & .S.ToString("0.000") & " / R: " & .R.ToString("0.0000") & " / Z: " & .Z.ToString("0.0000")
                    Header_HP2_Messwerte2.Text = Header_HP2_Messwerte.Text
                End With
            End If
            If _GW_Messdaten(2) IsNot Nothing Then
                With _GW_Messdaten(2)
                    Header_P_Messwerte.Text = "R: " & .R.ToString("0.0000") & " / Z: " & .Z.ToString("0.0000")
                End With
            End If

            '-- Berechnung durchführen (verwende für die Standpunkte irgendwelche Phantasiekoordinaten und setze für P den S auf 100)

            Dim X_P As Double = 1000
            ' All three points are computed from the same arbitrary station, so the results depend
            ' only on the measured values, and the final S and R are taken relative to this
            ' station again.
            Dim Y_P As Double = 5000
            Dim Z_P As Double = 100

            '1. Seite
            Dim P_1 As Polarpunkt = Nothing
            If _GW_Messdaten(0) IsNot Nothing Then
                ' Each measured slot gets its own Polarpunkt built from _Default_LST and
                ' _Default_HST. A missing slot leaves its point Nothing, which the page checks
                ' below use to skip the calculation.
                P_1 = New Polarpunkt(_Default_LST, _Default_HST, 0)
                P_1.Messdaten = _GW_Messdaten(0)
                Berechne_örtliche_Koordinaten(P_1, Y_P, X_P, Z_P, True, 0, False)
            End If
            Dim P_2 As Polarpunkt = Nothing
            If _GW_Messdaten(1) IsNot Nothing Then
                P_2 = New Polarpunkt(_Default_LST, _Default_HST, 0)
                P_2.Messdaten = _GW_Messdaten(1)
                Berechne_örtliche_Koordinaten(P_2, Y_P, X_P, Z_P, True, 0, False)
            End If
            Dim P_3 As Polarpunkt = Nothing
            If _GW_Messdaten(2) IsNot Nothing Then
                P_3 = New Polarpunkt(_Default_LST, _Default_HST, 0)
                P_3.Messdaten = _GW_Messdaten(2)
                ' S is set to 100 only while the coordinates are computed, giving a point on the
                ' ray from the station towards P. It is set back to 0 afterwards.
                P_3.Messdaten.S = 100
                Berechne_örtliche_Koordinaten(P_3, Y_P, X_P, Z_P, True, 0, False)
                P_3.Messdaten.S = 0
            End If

            '-- Geradenschnitt
            If DetailView3.CurrentPageIndex = 0 AndAlso P_1 IsNot Nothing AndAlso P_2 IsNot Nothing AndAlso P_3 IsNot Nothing Then

                Dim G As New Formeln.Formeln.Geradenschnitt
                G.PA1 = New Formeln.Ortho(P_1.Y_Koordinate, P_1.X_Koordinate, P_1.Z_Koordinate)
                G.PE1 = New Formeln.Ortho(P_2.Y_Koordinate, P_2.X_Koordinate, P_2.Z_Koordinate)
                G.PA2 = New Formeln.Ortho(P_3.Y_Koordinate, P_3.X_Koordinate, P_3.Z_Koordinate)
                G.PE2 = New Formeln.Ortho(X_P, Y_P, Z_P)
                G.m_HöhenOption = Formeln.Formeln.Geradenschnitt.HöhenOptionen.ZwischenPunkten
                G.Init()

                G.Rechnen()

                Dim P_Geschnitten As New Formeln.Ortho(G.Werte.Y, G.Werte.X, G.Werte.Z)

                Dim RW_1, RW_2 As Double
                Dim RW_Dummy As Double = 0
                ' The first output of Richtungswinkel is used here as a distance, just as Str is
                ' in the station call further down. RW_Dummy receives the unused angle and is
                ' reset between the two calls.
                Funktionen.Richtungswinkel(RW_1, RW_Dummy, G.PA1, P_Geschnitten, True)
                RW_Dummy = 0
                Funktionen.Richtungswinkel(RW_2, RW_Dummy, G.PE1, P_Geschnitten, True)

                'Bestimmen, ob der Abstand vom ersten oder vom zweiten Standpunkt genommen wurde
                If RW_1 < RW_2 Then
                    'Abstand vom ersten Standpunkt
                    If G.Status = Formeln.Formeln.Geradenschnitt.StatusCodes.SchnitthalbgeradeRückwärts Then RW_1 = -RW_1
                    ' The intersection is reported from whichever auxiliary point is nearer. For
                    ' example, 3.2 m from HP1 and 7.5 m from HP2 gives "HP1 - P:" with 3.200. When
                    ' Status is SchnitthalbgeradeRückwärts, the distance is shown negative.
                    Header_P_Abstand.Label = "HP1 - P:"
                    Header_P_Abstand.Text = RW_1.ToString("0.000")
                Else
                    'Abstand vom zweiten Standpunkt
                    If G.Status = Formeln.Formeln.Geradenschnitt.StatusCodes.SchnitthalbgeradeRückwärts Then RW_2 = -RW_2
                    Header_P_Abstand.Label = "HP2 - P:"
                    Header_P_Abstand.Text = RW_2.ToString("0.000")
                End If

                ' G.StrG1 fills the length header with three decimals.
                Header_GW_Länge.Text = G.StrG1.ToString("0.000")

                _GW_Ergebnis = New Polarpunkt.clsMessdaten

                'verkehrte Radrichtung hier berechnen, da ansonsten die Berechnung falsch verlaufen kann
                Dim RW, Str As Double
                ' Str and RW are the horizontal distance and the direction from the station to the
                ' intersection. RW is in radians, as the later Bogenmaß_zu_Gradmaß conversion
                ' shows.
                Funktionen.Richtungswinkel(Str, RW, G.PE2, P_Geschnitten, False)

                'mit S und Z den Radiant "Palette" berechnen
                Dim Z_p_Winkel_Radiant As Double
                ' The result keeps the zenith angle measured towards P. That angle is converted to
                ' radians and passed to ZweiteLage together with RW before the distance is
                ' derived.
                Z_p_Winkel_Radiant = Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(P_3.Messdaten.Z)
                Funktionen.ZweiteLage(RW, Z_p_Winkel_Radiant)

                'Jetzt die Strecke mit Hilfe der Palette bestimmen
                Str /= Sin(Z_p_Winkel_Radiant)

                ' Dividing by the sine of the zenith angle turns the horizontal distance into a
                ' slope distance; for example, 40.000 m with a sine of 0.8 gives 50.000 m. S is
                ' then rounded to 3 decimals and R and Z to 4, matching the display formats.
                _GW_Ergebnis.S = Global.NorbeTia.Basis.Funktionen.Runden(Str, 3)
                _GW_Ergebnis.R = Global.NorbeTia.Basis.Funktionen.Runden(Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(RW), 4)
                _GW_Ergebnis.Z = Global.NorbeTia.Basis.Funktionen.Runden(P_3.Messdaten.Z, 4)
                Header_P_gerechnet.Text = "S: " & _GW_Ergebnis.S.ToString("0.000") & " / R: " & _GW_Ergebnis.R.ToString("0.0000") & " / Z: " & _GW_Ergebnis.Z.ToString("0.0000")

            End If

            '-- Kleinpunktberechnung
            If DetailView3.CurrentPageIndex = 1 AndAlso P_1 IsNot Nothing AndAlso P_2 IsNot Nothing Then

                ' Page 1 needs only HP1 and HP2, and the combo box decides which of them becomes
                ' PA and which PE. PAX receives the typed distance.
                Dim G As New Formeln.Formeln.Kleinpunktberechnung
                If cmbAbstand_P_HP1HP2.SelectedIndex = 0 Then
                    G.PA = New Formeln.Ortho(P_1.Y_Koordinate, P_1.X_Koordinate, P_1.Z_Koordinate)
                    G.PE = New Formeln.Ortho(P_2.Y_Koordinate, P_2.X_Koordinate, P_2.Z_Koordinate)
                Else
                    G.PA = New Formeln.Ortho(P_2.Y_Koordinate, P_2.X_Koordinate, P_2.Z_Koordinate)
                    G.PE = New Formeln.Ortho(P_1.Y_Koordinate, P_1.X_Koordinate, P_1.Z_Koordinate)
                End If
                ' A value that CDbl cannot convert raises an exception, which the Catch below
                ' reports through Fehlerdialog.
                G.PAX = CDbl(txtAbstand_P_HP1HP2.Value)
                G.Init()

                G.Rechnen()

                Dim P_Geschnitten As New Formeln.Ortho(G.m_Werte.Y, G.m_Werte.X, G.m_Werte.Z)

                Dim Z_P_Winkel As Double
                If cmbAbstand_P_HP1HP2.SelectedIndex = 0 Then
                    ' The zenith angle for the result comes from the auxiliary point chosen as PA,
                    ' because no direction to P is measured on this page.
                    Z_P_Winkel = _GW_Messdaten(0).Z
                Else
                    Z_P_Winkel = _GW_Messdaten(1).Z
                End If

                Header_P_Abstand2.Text = G.StreckeGer.Strecke.ToString("0.000")

                _GW_Ergebnis = New Polarpunkt.clsMessdaten

                'verkehrte Radrichtung hier berechnen, da ansonsten die Berechnung falsch verlaufen kann
                Dim RW, Str As Double
                ' From here the steps mirror page 0: direction and horizontal distance from the
                ' station to the computed point, then ZweiteLage, then the slope distance via the
                ' sine of the zenith angle, then rounding.
                Funktionen.Richtungswinkel(Str, RW, New Formeln.Ortho(X_P, Y_P, Z_P), P_Geschnitten, False)
                'mit S und Z den Radiant "Palette" berechnen
                Dim Z_p_Winkel_Radiant As Double
                Z_p_Winkel_Radiant = Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(Z_P_Winkel)
                Funktionen.ZweiteLage(RW, Z_p_Winkel_Radiant)
                'Jetzt die Strecke mit Hilfe der Palette bestimmen
                Str /= Sin(Z_p_Winkel_Radiant)

                _GW_Ergebnis.S = Global.NorbeTia.Basis.Funktionen.Runden(Str, 3)
                _GW_Ergebnis.R = Global.NorbeTia.Basis.Funktionen.Runden(Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(RW), 4)
                _GW_Ergebnis.Z = (Global.NorbeTia.Basis.Funktionen.Runden(Z_P_Winkel, 4))
                Header_P_gerechnet2.Text = "S: " & _GW_Ergebnis.S.ToString("0.000") & " / R: " & _GW_Ergebnis.R.ToString("0.0000") & " / Z: " & _GW_Ergebnis.Z.ToString("0.0000")

            End If


        Catch ex As Exception
            ' Any exception from the calculation or the header updates is shown in an error
            ' dialog. The button and focus handling below still runs afterwards.
            Fehlerdialog(ex, "Fehler bei der Berechnung bzw. Aktualisierung des Dialogs!")
        Finally
            Formeln.Rechenparameter.QStr = QStr_alt
        End Try

        'Buttons wieder aktivieren
        TouchRadioButton_HP1.Enabled = True
        TouchRadioButton_HP2.Enabled = True
        TouchRadioButton_P.Enabled = True
        cmdGW_Messung_I.Enabled = Not TouchRadioButton_P.Checked
        cmdGW_Messung_O.Enabled = Not TouchRadioButton_P.Checked
        cmdGW_Messung_W.Enabled = (TouchRadioButton_P.Checked AndAlso DetailView3.CurrentPageIndex = 0)
        cmdGW_OK.Enabled = (_GW_Ergebnis IsNot Nothing)

        'Paging-Buttons wieder enablen
        DetailView3.Pages(0).PagingItem.Enabled = True
        DetailView3.Pages(1).PagingItem.Enabled = True


        'Focus setzen 
        If GW_aktuelle_Messdaten IsNot Nothing Then
            ' Moves the selection on once the active slot holds data: HP1 leads to HP2, and HP2
            ' leads to P. A P measurement leads to OK when a result exists, otherwise back to HP1.
            ' Checking a radio button fires its CheckedChanged handler, which resets the
            ' measurement buttons. Without data for the active slot, the selection stays as it is.
            If GW_aktuelle_Messdaten Is _GW_Messdaten(0) Then
                TouchRadioButton_HP2.Checked = True
                TouchRadioButton_HP2.Focus()
            ElseIf GW_aktuelle_Messdaten Is _GW_Messdaten(1) Then
                TouchRadioButton_P.Checked = True
                TouchRadioButton_P.Focus()
            ElseIf GW_aktuelle_Messdaten Is _GW_Messdaten(2) OrElse DetailView3.CurrentPageIndex = 1 Then
                If _GW_Ergebnis IsNot Nothing Then
                    cmdGW_OK.Focus()
                Else
                    TouchRadioButton_HP1.Checked = True
                    TouchRadioButton_HP1.Focus()
                End If
            Else
                TouchRadioButton_HP1.Checked = True
                TouchRadioButton_HP1.Focus()
            End If
        End If


    End Sub

    Private Sub HeaderAbsteckungDZ_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles HeaderAbsteckungDZ.Clicked, HeaderAbsteckungDZ.LabelClicked

        ' Each click toggles the height display between ΔZ and absolute Z, then recalculates the
        ' stake-out values in the new mode.
        If AbsteckungZModus = eAbsteckungZ.DeltaZ Then
            HeaderAbsteckungDZ.Label = "Z"
            AbsteckungZModus = eAbsteckungZ.Z
        Else
            HeaderAbsteckungDZ.Label = "ΔZ"
            AbsteckungZModus = eAbsteckungZ.DeltaZ
        End If

        Absteckwerte_rechnen(False)

    End Sub


    Private Sub txtSRZ_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtS.Clicked, txtR.Clicked, _
                                                                                                      txtZ.Clicked

        ' Builds a summary of the current S, R and Z values and of the parameters of the
        ' measurement behind them, then shows it in a message box. Any failure ends in
        ' Fehlerdialog.
        Try

            '-- Texte vorbereiten
            Dim Text As String = String.Empty

            'Messdaten
            Text &= "S: " & Format(txtS.Value, "0.000") & Environment.NewLine
            Text &= "R: " & Format(txtR.Value, "0.0000") & Environment.NewLine
            Text &= "Z: " & Format(txtZ.Value, "0.0000") & Environment.NewLine & Environment.NewLine

            'Messparameter sortieren
            Dim Messung_Datum As Date, _
                Prisma As String, _
                Prismenkonstante As Double, _
                PPM As Double

            'Messparameter in Abhängigkeit von der letzten Messung zwischenspeichern
            If Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_Datum <> Nothing Then
                ' The global last-measurement date decides where both the date and the prism name
                ' come from. When it differs from the default Date value, both come from the
                ' global tachymeter state; otherwise both come from the current entry in
                ' _Polarpunkte.
                Messung_Datum = Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_Datum
                Prisma = Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_Prismenname
            Else
                Messung_Datum = _Polarpunkte(Position_aktuell).Messung_Datum
                Prisma = _Polarpunkte(Position_aktuell).Messung_Prismenname
            End If
            ' Prism constant and PPM are chosen independently of the date. Double.MinValue in the
            ' global state means no value, and then the current point's value is used instead.
            If Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_Prismenkonstante = Double.MinValue Then
                Prismenkonstante = _Polarpunkte(Position_aktuell).Messung_Prismenkonstante
            Else
                Prismenkonstante = Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_Prismenkonstante
            End If
            If Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_PPM = Double.MinValue Then
                PPM = _Polarpunkte(Position_aktuell).Messung_PPM
            Else
                ' Only the global PPM is rounded to one decimal; the point's stored value is taken
                ' as it is.
                PPM = Global.NorbeTia.Basis.Funktionen.Runden(Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_PPM, 1)
            End If

            'Parameter vorbereiten
            Dim Text_Parameter As String = String.Empty

            ' Each parameter line is added only when it carries information: a non-empty prism
            ' name, or a constant or PPM that is neither Double.MinValue nor 0. The block and its
            ' blank line are left out when nothing qualifies.
            If Not String.IsNullOrEmpty(Prisma) Then Text_Parameter &= "Prisma: " & Prisma & Environment.NewLine
            If Prismenkonstante <> Double.MinValue AndAlso Prismenkonstante <> 0 Then Text_Parameter &= "Additionskonstante: " & Format(Prismenkonstante, "0.0000") & Environment.NewLine
            If PPM <> Double.MinValue AndAlso PPM <> 0 Then Text_Parameter &= "PPM: " & Format(PPM, "0.0") & Environment.NewLine

            If Not String.IsNullOrEmpty(Text_Parameter) Then Text &= Text_Parameter & Environment.NewLine

            'Datum
            If Messung_Datum <> Nothing Then Text &= "Messdatum: " & Format(Messung_Datum, "dd.MM.yyyy HH:mm:ss") & Environment.NewLine

            '-- Keine weiteren Parameter vorhanden
            Messagebox_mit_Standardbuttons_anzeigen(Text, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Anzeige der Informationen zur Messung!")
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Speichert die relevanten Daten für die Zielpunktberechungen
    ''' </summary>
    Public Class Zielpunkt_Berechnung

        ''' <summary>
        ''' Public fields holding the values of one target point calculation. The allowed limits
        ''' below depend on Strecke_aus_Koordinaten alone.
        ''' </summary>
        Public Richtungswinkel_aus_Koordinaten, _
               Strecke_aus_Koordinaten, _
               Orientierung, _
               Höhe, _
               dQx_Querabweichung, _
               dSx_Streckenabweichung, _
               dZx_Höhenabweichung As Double

        Public Polarpunkt_Objekt As Polarpunkt

        ''' <summary>
        ''' Strecke_aus_Koordinaten starts at 0, which is the value the limit properties use until a
        ''' distance is assigned.
        ''' </summary>
        Public Sub New()
            Strecke_aus_Koordinaten = 0
        End Sub

        ''' <summary>
        ''' zulässige Querabweichung aus Fehlergrenze berechnen
        ''' </summary>
        Public ReadOnly Property dQx_erlaubt() As Double
            Get
                ' Both limits come from Fehlergrenzen.ermittle_Fehlergrenze, using the coordinate
                ' distance, a formula identifier and nicht_definiert. They are recomputed on every
                ' read, so they follow later changes to the distance.
                Return Fehlergrenzen.ermittle_Fehlergrenze(Strecke_aus_Koordinaten, Fehlergrenzen.mögliche_Formelkennungen.Querabweichung_Abriß, Fehlergrenzen.mögliche_Fehlergrenzen.nicht_definiert)
            End Get
        End Property

        Public ReadOnly Property dSx_erlaubt() As Double
            Get
                Return Fehlergrenzen.ermittle_Fehlergrenze(Strecke_aus_Koordinaten, Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich_Abriß, Fehlergrenzen.mögliche_Fehlergrenzen.nicht_definiert)
            End Get
        End Property

        Public ReadOnly Property PNR() As String
            Get
                ' Without an attached Polarpunkt, the point number reads "0" instead of failing.
                If Polarpunkt_Objekt IsNot Nothing Then
                    Return Polarpunkt_Objekt.PNR
                Else
                    Return "0"
                End If
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Selects how HeaderAbsteckungDZ shows stake-out heights. DeltaZ has the value 0, which is
    ''' also the default of an uninitialised variable of this enum.
    ''' </summary>
    Private Enum eAbsteckungZ As Integer
        DeltaZ = 0
        Z = 1
    End Enum

End Class
