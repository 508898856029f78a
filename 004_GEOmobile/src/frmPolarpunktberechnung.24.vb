' Handles part of the polar point form's interaction: stakeout recalculation after edits, reading
' simulated measurements from a text file, mapping between the point-code combo box and point
' codes, switching the topography layout into line capture, cycling line type, line function and
' arc function buttons, opening the line management dialog, the photo dialog, and a few button
' shortcuts. Line capture state lives in _Linienerfassungen. The Linienarten, Linienfunktion and
' Bogenfunktion buttons edit only its first entry, through aktualisiere_Linienerfassung_im_RAM,
' and Linienerfassungen_darstellen writes it back to the buttons. The dialog path can replace the
' whole list and also saves edited parallel lines of other points to the database.
Imports MideVo_Controls
Imports Resco.Controls.DetailView

Imports NorbeTia.Tachymeter
Imports System.IO

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region "Diverse Detailview-Events"

#Region "Sonstiges"

    ''' <summary>
    ''' Entering one of the three stakeout extra-data fields clears the change flag, so that the
    ''' recalculation on leaving only reacts to edits made during this visit to the field.
    ''' </summary>
    Private Sub Absteckung_Meßwert_Zusatzdaten_GotFocus(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
    Handles txtAbsteckung_RH.GotFocus, txtAbsteckung_LEH.GotFocus, txtAbsteckung_SE.GotFocus
        _Absteckung_Meßwert_Zusatzdaten_Changed = False
    End Sub

    Private Sub Absteckung_Meßwert_Zusatzdaten_LostFocus(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
    Handles txtAbsteckung_RH.LostFocus, txtAbsteckung_LEH.LostFocus, txtAbsteckung_SE.LostFocus
        ' Recalculation runs only when the flag was raised while the field had focus. Tabbing
        ' through the fields without editing them does not recalculate.
        If _Absteckung_Meßwert_Zusatzdaten_Changed Then
            Absteckwerte_rechnen(True)
        End If
        ' The flag is cleared again after the recalculation so that the next field starts clean.
        _Absteckung_Meßwert_Zusatzdaten_Changed = False
    End Sub

#End Region

    ''' <summary>
    ''' Supplies S, R and Z from a semicolon-separated file instead of the instrument, only when the
    ''' INI dummy mode is "1", manual entry is active and the file exists. The first call loads
    ''' every line into _SRZ_DummyWerte and then calls itself to hand out the first entry. Later
    ''' calls hand out the next entry in turn. Returns False when dummy mode is off, the file is
    ''' missing, no usable line was read, or an exception occurred; the ByRef values are then left
    ''' untouched.
    ''' </summary>
    Private Function Lese_SRZ_aus_Datei(ByRef S As Double, ByRef R As Double, ByRef Z As Double) As Boolean
        Try
            If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Polar_DummyModus) = "1" Then
                If Me._SRZ_Manuelle_Eingabe AndAlso File.Exists(Me._SRZ_DummyWerte_Dateiname) Then
                    ' The file is read only while the cache is Nothing. After that the cached list
                    ' is reused, even if it turned out empty, so an empty file makes every later
                    ' call return False without reading the file again.
                    If Me._SRZ_DummyWerte Is Nothing Then
                        Me._SRZ_DummyWerte = New List(Of Polarpunkt.clsMessdaten)
                        ' DummyWerte einlesen
                        Using fs As New FileStream(Me._SRZ_DummyWerte_Dateiname, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                            Using sr As New StreamReader(fs, System.Text.Encoding.Default, True)
                                Do While sr.EndOfStream = False
                                    Dim sr_Zeile As String = sr.ReadLine
                                    ' Periods become commas before splitting because CDbl parses
                                    ' with the current culture. "12.5;100.0;98.3" thus becomes the
                                    ' fields 12,5 / 100,0 / 98,3.
                                    Dim ZeilenDaten() As String = sr_Zeile.Replace(".", ",").Split(";"c)
                                    ' Lines with fewer than three fields, such as blank lines, are
                                    ' skipped. The fourth and fifth fields are optional, and a
                                    ' blank one counts as 0.
                                    If ZeilenDaten.Length >= 3 Then
                                        Dim nP As New Polarpunkt.clsMessdaten
                                        nP.S = CDbl(ZeilenDaten(0))
                                        nP.R = CDbl(ZeilenDaten(1))
                                        nP.Z = CDbl(ZeilenDaten(2))
                                        If ZeilenDaten.Length >= 4 Then
                                            nP.Exz_Seit = If(ZeilenDaten(3).Trim = String.Empty, 0, CDbl(ZeilenDaten(3)))
                                        End If
                                        If ZeilenDaten.Length >= 5 Then
                                            nP.Exz_Lin = If(ZeilenDaten(4).Trim = String.Empty, 0, CDbl(ZeilenDaten(4)))
                                        End If
                                        Me._SRZ_DummyWerte.Add(nP)
                                    End If
                                Loop
                            End Using
                        End Using
                        ' SRZ-Daten im Recursiven Aufruf anwenden
                        Return Lese_SRZ_aus_Datei(S, R, Z)

                    Else
                        ' The index wraps around. With three cached entries, the calls return
                        ' entries 0, 1, 2, and the fourth call finds index 3 > 2, resets it to 0
                        ' and starts over.
                        If Me._SRZ_DummyWerte.Count > 0 Then
                            If Polar_Dummymodus_Index > Me._SRZ_DummyWerte.Count - 1 Then
                                Polar_Dummymodus_Index = 0
                            End If
                            With Me._SRZ_DummyWerte(Polar_Dummymodus_Index)
                                S = .S
                                R = .R
                                Z = .Z
                                ' Only nonzero eccentricities overwrite txtSE and txtLEH. A 0 in
                                ' the file keeps whatever value the user has entered there.
                                If .Exz_Seit <> 0.0 Then
                                    Me.txtSE.Value = .Exz_Seit
                                End If
                                If .Exz_Lin <> 0.0 Then
                                    Me.txtLEH.Value = .Exz_Lin
                                End If
                            End With
                            Polar_Dummymodus_Index += 1
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any read or parse error is shown to the user, and the function then falls through to
            ' return False.
            Fehlerdialog(ex, "Fehler beim Einlesen der Meßwerte!")
        End Try
        Return False
    End Function

    Private Sub txtAchsabsteckung_Exzentrum_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
    Handles txtAchsabsteckung_LEH.Changed, txtAchsabsteckung_SE.Changed
        ' Changing the eccentricity fields reprocesses and redisplays the axis stakeout results
        ' only while the result panel is visible and tracking mode is off, so continuous tracking
        ' measurements are not disturbed.
        If pnlAchsabsteckung_Messwerte.Visible AndAlso Not Tachymetertreiber.Trackingmodus_aktiv Then
            Achsabsteckungmodus_Messergebnisse_verarbeiten()
            Panel_Achsabsteckung_Messwerte_anzeigen(True)
        End If
    End Sub

    Private Sub Seite1_dirty_und_neu_berechnen(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
    Handles txtInstrumentenhöhe.Changed, txtStandpunkthöhe.Changed, chkFreieStationierung.Changed, txtPNR_1.Changed
    End Sub

    Private Sub Seite1_dirty(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
    Handles txtBeobachter.Changed, txtBemerkungStandpunkt.Changed, txtSG_Sollwert_Y.Changed, txtSG_Sollwert_X.Changed, chkFortgesetzteMessung.Changed, txtSG_Punkt_A.Changed, txtSG_Punkt_E.Changed
    End Sub

#End Region

#Region "Punktcodelisten und Combobox-Punktcodes"

    ''' <summary>
    ''' Converts between the combo box index and the point code. The combo box has three layouts,
    ''' chosen by whether a control point is offered and whether
    ''' Punktcodes_Kontrolle_Abmarkung_und_GNSS_auflisten returns True. Index 0, and any index not
    ''' listed, means Neubestimmung. Getter and setter must use the same index table, so a new entry
    ''' must be added to both in the same place.
    ''' </summary>
    Private Property Punktcode_in_Combobox() As Berechnungsschritt.mögliche_Punktcodes
        Get
            If Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten Then  ' Filterung: Kontrollpunkt anbieten
                ' Full layout, with control point and boundary marker check: for example, index 3
                ' is Anschluss_YXZ.
                If Punktcodes_Kontrolle_Abmarkung_und_GNSS_auflisten() Then
                    ' Anomalien3.0 m Kontrolle Abmarkung GNSS fortf VP Anschluss YXZ YX Z
                    Select Case Me.cmbPunktcode.SelectedIndex
                        Case 1 ' Kontrollpunkt
                            Return Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                        Case 2 ' Kontrolle Abmarkung
                            Return Berechnungsschritt.mögliche_Punktcodes.Abmarkungskontrolle
                        Case 3 ' Anschluss YXZ
                            Return Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                        Case 4 ' Anschluss YX
                            Return Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                        Case 5 ' Anschluss_Z
                            Return Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                        Case 6 ' ignorieren
                            Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                        Case 7
                            Return Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                        Case Else
                            Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    End Select
                Else
                    ' Anomalien3.0 m fortf Kontrollpunkt VP Anschluss YXZ YX Z
                    Select Case Me.cmbPunktcode.SelectedIndex
                        Case 1 ' Kontrollpunkt
                            Return Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                        Case 2 ' Anschluss YXZ
                            Return Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                        Case 3 ' Anschluss YX
                            Return Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                        Case 4 ' Anschluss_Z
                            Return Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                        Case 5 ' ignorieren
                            Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                        Case 6
                            Return Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                        Case Else
                            Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    End Select
                End If
            Else
                ' Anomalien3.0 m VP Anschluss YXZ YX Z
                Select Case Me.cmbPunktcode.SelectedIndex
                    Case 1 ' Anschluss YXZ
                        Return Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                    Case 2 ' Anschluss YX
                        Return Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                    Case 3 ' Anschluss_Z
                        Return Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                    Case 4 ' ignorieren
                        Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Case 5
                        Return Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                    Case Else
                        Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                End Select
            End If
        End Get
        Set(ByVal value As Berechnungsschritt.mögliche_Punktcodes)
            ' Überprüfen, ob alle Punktcodes möglich sind.
            If Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten Then  ' Filterung: Kontrollpunkt anbieten
                ' The setter mirrors the getter. A code that the current layout does not contain
                ' falls to index 0. For example, Kontrollpunkt selects index 0 when no control
                ' point is offered, and Abmarkungskontrolle does the same in the two smaller
                ' layouts.
                If Punktcodes_Kontrolle_Abmarkung_und_GNSS_auflisten() Then
                    ' Anomalien3.0 m Kontrolle Abmarkung GNSS fortf VP Anschluss YXZ YX Z
                    Select Case value
                        Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                            Me.cmbPunktcode.SelectedIndex = 1
                        Case Berechnungsschritt.mögliche_Punktcodes.Abmarkungskontrolle
                            Me.cmbPunktcode.SelectedIndex = 2
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                            Me.cmbPunktcode.SelectedIndex = 3
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                            Me.cmbPunktcode.SelectedIndex = 4
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                            Me.cmbPunktcode.SelectedIndex = 5
                        Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                            Me.cmbPunktcode.SelectedIndex = 6
                        Case Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                            Me.cmbPunktcode.SelectedIndex = 7
                        Case Else
                            Me.cmbPunktcode.SelectedIndex = 0
                    End Select
                Else
                    ' Anomalien3.0 m fortf Kontrollpunkt VP Anschluss YXZ YX Z
                    ' statt Antennenmast soll jetzt Kontrollpunkt angezeigt werden.
                    Select Case value
                        Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                            Me.cmbPunktcode.SelectedIndex = 1
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                            Me.cmbPunktcode.SelectedIndex = 2
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                            Me.cmbPunktcode.SelectedIndex = 3
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                            Me.cmbPunktcode.SelectedIndex = 4
                        Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                            Me.cmbPunktcode.SelectedIndex = 5
                        Case Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                            Me.cmbPunktcode.SelectedIndex = 6
                        Case Else
                            Me.cmbPunktcode.SelectedIndex = 0
                    End Select
                End If
            Else
                ' Anomalien3.0 m VP Anschluss YXZ YX Z
                ' Im Gegensatz zum rechnen {ohne neue Punkte, Kontrollpunkt, Adminpunkt, Passpunkt, Anomalie {von uns so festgelegt}} soll keine Kontrollpunkt auszuwählen sein.
                Select Case value
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                        Me.cmbPunktcode.SelectedIndex = 1
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                        Me.cmbPunktcode.SelectedIndex = 2
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                        Me.cmbPunktcode.SelectedIndex = 3
                    Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                        Me.cmbPunktcode.SelectedIndex = 4
                    Case Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                        Me.cmbPunktcode.SelectedIndex = 5
                    Case Else
                        Me.cmbPunktcode.SelectedIndex = 0
                End Select
            End If
        End Set
    End Property

#End Region

#Region "Automatische Brechnung der Achstabsteckungswerte O,I und T"
    Private Sub cmdAchsabsteckung_IOT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cmdAchsabsteckung_T.Click, cmdAchsabsteckung_I.Click, cmdAchsabsteckung_O.Click
        If sender Is cmdAchsabsteckung_O Then
            Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Achsabsteckung_O
        Else
            Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Achsabsteckung_I_T
        End If
        cmdAchsabsteckung_Meßwerte_neu_Messen_Click(sender, New System.EventArgs)
    End Sub
#End Region

#Region "Linienerfassung: Button-Funktionen"

    ''' <summary>
    ''' Index 1 of the topography mode switches to line capture. The attribute fields are then
    ''' hidden, their widths set to 0 and their NewLine flags cleared so that they leave no empty
    ''' rows, txtSY is narrowed, and the line capture rows are shown. Any other index restores the
    ''' normal layout and hides the line capture rows.
    ''' </summary>
    Private Sub cmbTopografieModus_Changed(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) _
        Handles cmbTopografieModus.Changed
        If cmbTopografieModus.SelectedIndex = 1 Then
            ' die LinienErfassung nutzen.
            ' also weitere Werte ausblenden 
            txtABM.Visible = False
            txtGST.Visible = False
            txtGST.NewLine = False
            txtDES.Visible = False
            cmbOA.Visible = False
            txtKST.Visible = False
            txtKST.NewLine = False
            Item46.Visible = False
            Item46.NewLine = False

            ' Widths are design values scaled to the screen. With Skalierungsfaktor_X = 1.5, txtSY
            ' becomes CInt(90 * 1.5) = 135 here and CInt(120 * 1.5) = 180 in the normal layout.
            txtSY.ItemWidth = CInt(90 * Skalierungsfaktor_X)
            txtABM.ItemWidth = 0
            txtGST.ItemWidth = 0
            txtDES.ItemWidth = 0
            Item46.ItemWidth = 0
            ' das Linienerfassungs-Panel anzeigen
            ItemAGLinienartOben.Visible = True
            ItemAGLinienartUnten.Visible = True
            ItmAGLinienart.Visible = True

        Else
            txtABM.Visible = True
            txtGST.Visible = True
            txtGST.NewLine = True
            txtDES.Visible = True
            cmbOA.Visible = True
            txtKST.Visible = True
            txtKST.NewLine = True
            Item46.Visible = True
            Item46.NewLine = True

            txtSY.ItemWidth = CInt(120 * Skalierungsfaktor_X)
            txtABM.ItemWidth = CInt(100 * Skalierungsfaktor_X)
            txtGST.ItemWidth = CInt(120 * Skalierungsfaktor_X)
            txtDES.ItemWidth = CInt(100 * Skalierungsfaktor_X)
            Item46.ItemWidth = -1
            ' das Linienerfassungs-Panel ausblenden
            ItemAGLinienartOben.Visible = False
            ItemAGLinienartUnten.Visible = False
            ItmAGLinienart.Visible = False


        End If
    End Sub

    ''' <summary>
    ''' The line type row itself is not meant to be edited, so its focus is passed on to the line
    ''' function button, or to the dialog button when the line function button is disabled.
    ''' </summary>
    Private Sub itmAGLinienart_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
    Handles ItmAGLinienart.GotFocus
        If cmdAGLinienfunktion.Enabled Then
            cmdAGLinienfunktion.Focus()
        Else
            cmdAGDialog.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Cycles the line type button through the line types stored in the database. An empty text
    ''' becomes the first type, and the last type wraps back to the first. With ["1-A", "2-B",
    ''' "3-C"], "2-B" becomes "3-C" and "3-C" becomes "1-A". When the database has no line types,
    ''' the line management dialog opens instead.
    ''' </summary>
    Private Sub cmdAGLinienarten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cmdAGLinienarten.Click
        Try
            If Globale_Objekte.Parameter.Linienerfassung_Linienarten_in_DB.Count = 0 Then
                Linienverwaltung_aufrufen()
            Else
                Dim Text As String = Me.cmdAGLinienarten.Text
                If Text = String.Empty Then
                    Me.cmdAGLinienarten.Text = Globale_Objekte.Parameter.Linienerfassung_Linienarten_in_DB.Item(0)
                Else
                    ' The comparison uses the text captured before the loop, so after one match
                    ' changes the button text the loop cannot match again and advance a second
                    ' time. A text that is not in the list, such as the joined list "3, 12" shown
                    ' for several entries, stays unchanged.
                    For i As Integer = 0 To Globale_Objekte.Parameter.Linienerfassung_Linienarten_in_DB.Count - 1
                        If Globale_Objekte.Parameter.Linienerfassung_Linienarten_in_DB.Item(i) = Text Then
                            If i = Globale_Objekte.Parameter.Linienerfassung_Linienarten_in_DB.Count - 1 Then
                                Me.cmdAGLinienarten.Text = Globale_Objekte.Parameter.Linienerfassung_Linienarten_in_DB.Item(0)
                            Else
                                Me.cmdAGLinienarten.Text = Globale_Objekte.Parameter.Linienerfassung_Linienarten_in_DB.Item(i + 1)
                            End If
                        End If
                    Next
                End If
                aktualisiere_Linienerfassung_im_RAM()
            End If
        Catch ex As Exception
            ' Errors are only written to the log file, and no dialog is shown.
            Fehler_Log_Datei_schreiben(ex, "Fehler beim Wechseln der Linienart!", False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the three button texts into the first line capture entry, creating one if the list is
    ''' empty. Other entries are left as they are. The enum value is taken as the text's position in
    ''' the matching string list, so the enum order and the list order must agree.
    ''' </summary>
    Private Sub aktualisiere_Linienerfassung_im_RAM()
        If Me._Linienerfassungen.Count = 0 Then
            Dim neueLinienerfassung As New Linienerfassung
            Me._Linienerfassungen.Add(neueLinienerfassung)
        End If
        Me._Linienerfassungen.Item(0).Linienart = Me.cmdAGLinienarten.Text
        Me._Linienerfassungen.Item(0).Linienfunktion = CType(Linienerfassung.Linienfunktionen_StringListe().IndexOf(Me.cmdAGLinienfunktion.Text), Linienerfassung.eLinienfunktion)
        Me._Linienerfassungen.Item(0).Bogenfunktion = CType(Linienerfassung.Bogenfunktionen_StringListe().IndexOf(Me.cmdAGBogenfunktion.Text), Linienerfassung.eBogenfunktion)
        ' Redisplaying also recomputes which of the three buttons are enabled.
        Me.Linienerfassungen_darstellen()
    End Sub

    ''' <summary>
    ''' Shows the line capture state on the three buttons. With one entry, its line type, function
    ''' and arc function are shown. With several entries, only their line type numbers are shown,
    ''' and function and arc function read "ohne".
    ''' </summary>
    Private Sub Linienerfassungen_darstellen()
        ' The line function button is enabled only for zero or one entry, because the buttons can
        ' edit only the first entry.
        Me.cmdAGLinienfunktion.Enabled = (Me._Linienerfassungen.Count <= 1)
        If _Linienerfassungen.Count > 0 Then
            If _Linienerfassungen.Count = 1 Then
                With _Linienerfassungen.Item(0)
                    Me.cmdAGLinienarten.Text = .Linienart
                    Me.cmdAGLinienfunktion.Text = Linienerfassung.Linienfunktion_to_String(.Linienfunktion)
                    Me.cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktion_to_String(.Bogenfunktion)
                End With
            Else
                Dim Linienarten As New List(Of Integer)
                For Each einzelneLinienerfassung As Linienerfassung In _Linienerfassungen
                    ' The number is the part of the line type before the first "-". "12-Zaun" and
                    ' "3-Mauer" give the sorted, joined text "3, 12".
                    Linienarten.Add(CInt(einzelneLinienerfassung.Linienart.Split("-"c)(0)))
                Next
                Linienarten.Sort()
                Dim w As String = String.Empty
                For Each Linienart As Integer In Linienarten
                    If w <> String.Empty Then
                        w &= ", "
                    End If
                    w &= CStr(Linienart)
                Next
                Me.cmdAGLinienarten.Text = w
                Me.cmdAGLinienfunktion.Text = Linienerfassung.Linienfunktion_to_String(Linienerfassung.eLinienfunktion.ohne)
                Me.cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktion_to_String(Linienerfassung.eBogenfunktion.ohne)
            End If
        Else

            Me.cmdAGLinienarten.Text = String.Empty
            Me.cmdAGLinienfunktion.Text = Linienerfassung.Linienfunktion_to_String(Linienerfassung.eLinienfunktion.ohne)
            Me.cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktion_to_String(Linienerfassung.eBogenfunktion.ohne)

        End If

        ' Arc function and line type are editable only while the line function is editable and
        ' differs from "ohne". With an empty list, the function button stays enabled but shows
        ' "ohne", so the other two buttons are disabled.
        Me.cmdAGBogenfunktion.Enabled = (Me.cmdAGLinienfunktion.Enabled AndAlso (Me.cmdAGLinienfunktion.Text <> Linienerfassung.Linienfunktion_to_String(Linienerfassung.eLinienfunktion.ohne)))
        Me.cmdAGLinienarten.Enabled = Me.cmdAGBogenfunktion.Enabled
    End Sub

    ''' <summary>
    ''' Cycles the line function through its string list. Unknown text, or the last entry, goes back
    ''' to the first entry.
    ''' </summary>
    Private Sub cmdAGLinienfunktion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cmdAGLinienfunktion.Click
        Dim Index As Integer = Linienerfassung.Linienfunktionen_StringListe().IndexOf(cmdAGLinienfunktion.Text)
        If Index < 0 OrElse Index = Linienerfassung.Linienfunktionen_StringListe().Count - 1 Then
            Me.cmdAGLinienfunktion.Text = Linienerfassung.Linienfunktionen_StringListe().Item(0)
        Else
            Me.cmdAGLinienfunktion.Text = Linienerfassung.Linienfunktionen_StringListe().Item(Index + 1)
        End If
        ' The button enabling is recomputed here, before any RAM update, so the line type button
        ' becomes usable as soon as a function other than "ohne" is chosen.
        Me.cmdAGBogenfunktion.Enabled = (Me.cmdAGLinienfunktion.Enabled AndAlso (Me.cmdAGLinienfunktion.Text <> Linienerfassung.Linienfunktion_to_String(Linienerfassung.eLinienfunktion.ohne)))
        Me.cmdAGLinienarten.Enabled = Me.cmdAGBogenfunktion.Enabled
        ' If no line type is set yet, the line type handler is run once. It takes the first
        ' database type, or opens the dialog when there is none. When it sets a type it already
        ' updates the RAM, so the update below then runs a second time with the same values.
        If Me.cmdAGLinienarten.Text = String.Empty Then Me.cmdAGLinienarten_Click(Nothing, Nothing)
        aktualisiere_Linienerfassung_im_RAM()
    End Sub

    ''' <summary>
    ''' Cycles the arc function like the line function, wrapping from the last entry to the first,
    ''' then stores it in the first line capture entry.
    ''' </summary>
    Private Sub cmdAGBogenfunktion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cmdAGBogenfunktion.Click
        Dim Index As Integer = Linienerfassung.Bogenfunktionen_StringListe().IndexOf(cmdAGBogenfunktion.Text)
        If Index < 0 OrElse Index = Linienerfassung.Bogenfunktionen_StringListe().Count - 1 Then
            Me.cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktionen_StringListe().Item(0)
        Else
            Me.cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktionen_StringListe().Item(Index + 1)
        End If
        aktualisiere_Linienerfassung_im_RAM()
    End Sub

    ''' <summary>
    ''' Opens the line management dialog for the current point, passing the current line captures
    ''' and all polar points. Returns OK only when the dialog was confirmed; otherwise, and after an
    ''' exception, it returns Cancel.
    ''' </summary>
    Private Function Linienverwaltung_aufrufen() As System.Windows.Forms.DialogResult
        Dim Ergebnis As DialogResult = DialogResult.Cancel
        Try
            Using Dialog As New frmLinienerfassung

                Dialog.Linienerfassungen_initialisieren(Me._Linienerfassungen, Me._Polarpunkte.Item(Position_aktuell).BerechnungsschrittID, Nothing, Me._Polarpunkte)
                If Dialog.ShowDialog = DialogResult.OK Then
                    ' Only a confirmed dialog replaces the form's line capture list. Cancel keeps
                    ' the previous list.
                    Me._Linienerfassungen = Dialog.Linienerfassungen_aus_Dialog()
                    Ergebnis = DialogResult.OK
                End If

                ' Parallel lines edited in the dialog are applied even when the dialog was
                ' cancelled. For each polar point whose ID the dialog reports, the line captures
                ' of the dialog's matching point are copied over and saved to that point's
                ' calculation step in the database as XML.
                If Dialog.bearbeitete_Parallelen_AnfangspunktIDs.Count > 0 Then
                    For i As Integer = 0 To _Polarpunkte.Count - 1
                        If Dialog.bearbeitete_Parallelen_AnfangspunktIDs.Contains(Me._Polarpunkte.Item(i).BerechnungsschrittID) Then
                            Dim bpp As Polarpunkt = Nothing
                            For Each p As Polarpunkt In Dialog.Berechnungspunkte_Polar
                                If p.BerechnungsschrittID = _Polarpunkte.Item(i).BerechnungsschrittID Then
                                    bpp = p : Exit For
                                End If
                            Next
                            If bpp IsNot Nothing Then
                                Me._Polarpunkte.Item(i).Linienerfassungen = bpp.Linienerfassungen
                                With Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritt_einzeln(Me._Polarpunkte.Item(i).BerechnungsschrittID)
                                    .setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linienerfassungen, Linienerfassung.ToXMLString(Me._Polarpunkte.Item(i).Linienerfassungen))
                                    .Speichern(Nothing) ' Linienerfassung aktualisieren
                                End With
                            End If
                        End If
                    Next
                End If

                ' Redisplay runs after both branches so that the buttons reflect the list
                ' currently held, whether it was replaced or not.
                Me.Linienerfassungen_darstellen()

            End Using
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler in der Linienverwaltung!")
        End Try
        Return Ergebnis
    End Function

    Private Sub cmdAGDialog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cmdAGDialog.Click
        ' Focus moves to the add button only after a confirmed dialog.
        Select Case Me.Linienverwaltung_aufrufen()
            Case DialogResult.OK
                Me.cmdHinzu.Focus()
        End Select
    End Sub


#End Region

#Region "Kamera"

    ''' <summary>
    ''' Opens the photo dialog for the point on the current page. On page 1 the point number must be
    ''' entered. On page 2 a stakeout measurement must also have been done. Each page keeps its own
    ''' list of photo file names, which is passed into the dialog and replaced by what it returns.
    ''' On other pages nothing happens.
    ''' </summary>
    Private Sub Kamera_Button_Klick(Optional ByVal Kamera_App_direkt_starten As Boolean = False)
        Try
            ' During a running measurement the click is only answered with a beep. Exit Sub leaves
            ' before Kamera_Button_anpassen at the end.
            If Messung_läuft Then
                Beep() ' Anstatt der Fehlermeldung
                Exit Sub
            End If
            If DetailView1.CurrentPageIndex = 1 Then
                If txtPNR_N.Text Is Nothing OrElse txtPNR_N.Text.Trim = String.Empty Then
                    Call Messagebox_mit_Standardbuttons_anzeigen("Bitte zunächst eine PNR eintragen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Else
                    ' The camera flag comes from the caller: a normal click passes False, a right
                    ' click passes True to start the camera app directly.
                    Me._Foto_Dateinamen = Fotodialog_anzeigen(Me._Foto_Dateinamen, Me.txtPNR_N.Text, False, Kamera_App_direkt_starten)
                End If
            ElseIf DetailView1.CurrentPageIndex = 2 Then
                If txtPNR_Absteckung.Text Is Nothing OrElse txtPNR_Absteckung.Text.Trim = String.Empty Then
                    Call Messagebox_mit_Standardbuttons_anzeigen("Bitte zunächst eine PNR eintragen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                ElseIf _zuletzt_gemessene_PNR_Absteckung = "" Then
                    Call Messagebox_mit_Standardbuttons_anzeigen("Bitte zunächst die Messung durchführen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Else
                    Me._Foto_Dateinamen_Absteckung = Fotodialog_anzeigen(Me._Foto_Dateinamen_Absteckung, Me.txtPNR_Absteckung.Text, False, Kamera_App_direkt_starten)
                End If
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Anzeige des Foto-Dialogs!")
        End Try
        Kamera_Button_anpassen()
    End Sub


    Private Sub cmdFoto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFoto.Click
        Kamera_Button_Klick(False)
    End Sub

    Private Sub cmdFoto_Rechtsklick(ByVal sender As MideVo_Controls.ImageButton_MideVo) Handles cmdFoto.Rechtsklick
        Kamera_Button_Klick(True)
    End Sub

    Private Sub Kamera_Button_anpassen()
    End Sub

#End Region

#Region "Gerade-Winkel-Messung"
    ''' <summary>
    ''' Shows the straight-line and angle measurement panel.
    ''' </summary>
    Private Sub cmdMessung_GW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMessung_GW.Click
        Panel_GeradeWinkelMessung_anzeigen(True)
    End Sub
#End Region

End Class
