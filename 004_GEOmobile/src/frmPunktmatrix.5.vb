' Connects the settings page, the toolbar and the selection dialogs of this form to the
' point-matrix control picGrafik.CtrlPunktmatrix1. Settings are stored as text parameters through
' SQL_Datenbankzugriff.setParameter and then pushed into the control by
' Einstellungen_auf_Grafik_anwenden, which ends with a re-layout of the points. The line-add,
' line-delete and position buttons time each press with a stopwatch, so a short press acts as a
' click and a long press is left to the Rechtsklick event. The dialogs here share one sequence:
' set _Activated_unterbinden, remember the scroll offsets, suspend redrawing, show the dialog,
' then restore the offsets, resume redrawing, invalidate and clear the flag.
Imports Resco
Imports System.Data.SQLite
Imports System.Threading
Imports GEO_mobile.Globale_Objekte


Partial Public Class frmPunktmatrix
    Inherits MideVo_Controls.Form


    ''' <summary>
    ''' One point chosen during point selection; neu_gewählt starts True, and
    ''' Punktwahl_Gewählten_Punkt_hinzufügen sets it False for points added by their number.
    ''' </summary>
    Public Class Gewählter_Punkt
        Public Punkt As New Punkt
        Public neu_gewählt As Boolean = True
        Public ist_Altpunkt As Boolean
    End Class

    ''' <summary>
    ''' One row of the point-number search list: the number goes in the first column and LST in the
    ''' second; both default to empty strings.
    ''' </summary>
    Private Class PNR_Suche_Daten
        Public PNR As String = ""
        Public LST As String = ""
    End Class

#Region "Allgemein"

    ''' <summary>
    ''' UpdateControl is called first so the Checked and Value properties read below reflect the
    ''' detail view's current items. Flags are stored as "1"/"0", and the digit count and combo
    ''' indices are stored as their CStr text.
    ''' </summary>
    Private Sub Einstellungen_speichern()
        DetailView1.UpdateControl()

        Globale_Objekte.SQL_Datenbankzugriff.setParameter("pnr_anzeigen", If(chkPNR_Anzeigen.Checked, "1", "0"))
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Linien_anzeigen", If(chkLinien_Anzeigen.Checked, "1", "0"))
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Beschriftungen_anzeigen", If(chkBeschriftungen_Anzeigen.Checked, "1", "0"))
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Flächen_anzeigen", If(chkFlächen_Anzeigen.Checked, "1", "0"))
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Gitter_anzeigen", If(chkKMQGitter.Checked, "1", "0"))
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("pnr_kürzen", If(chkPNR_Kürzen.Checked, "1", "0"))
        ' The digit count is stored even when shortening is off; Einstellungen_auf_Grafik_anwenden
        ' then ignores it.
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("pnr_stellen", CStr(txtPNR_Anzahl_Stellen.Value))
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("alternative_lsts", If(chkAlternative_LSTs.Checked, "1", "0"))
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Grafik_alt_oder_neu_Vorwahl", CStr(cmbAltNeu_Vorwahl.SelectedIndex))

        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Grafik_anzeigen_alt", If(chkAnzeigen_Alt.Checked, "1", "0"))
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Grafik_anzeigen_neu", If(chkAnzeigen_Neu.Checked, "1", "0"))
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Grafik_Berechnungspunkte_markieren", If(chkBerechnungspunkteMarkieren.Checked, "1", "0"))
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Altbestand_Anzeige", CStr(cmbAltbestand.SelectedIndex))
    End Sub

    ''' <summary>
    ''' Copies the current settings controls into the graphic control, then forces a full reread and
    ''' re-layout; redrawing only happens when neu_zeichnen is True.
    ''' </summary>
    Private Sub Einstellungen_auf_Grafik_anwenden(neu_zeichnen As Boolean)
        picGrafik.CtrlPunktmatrix1.Punktnummern_anzeigen() = chkPNR_Anzeigen.Checked
        picGrafik.CtrlPunktmatrix1.Linien_anzeigen() = chkLinien_Anzeigen.Checked
        picGrafik.CtrlPunktmatrix1.Beschriftungen_anzeigen() = chkBeschriftungen_Anzeigen.Checked
        picGrafik.CtrlPunktmatrix1.Flächen_anzeigen() = chkFlächen_Anzeigen.Checked
        ' The grid is shown only if its checkbox is both checked and enabled, so a checked but
        ' disabled box turns the grid off.
        picGrafik.CtrlPunktmatrix1.Gitter_anzeigen() = chkKMQGitter.Checked AndAlso chkKMQGitter.Enabled
        picGrafik.CtrlPunktmatrix1.Berechnungspunkte_markieren() = chkBerechnungspunkteMarkieren.Checked
        ' The combo index is cast straight to eAltbestandAnzeige, so the combo items must be in
        ' the same order as the enum values.
        picGrafik.CtrlPunktmatrix1.AltbestandAnzeige() = CType(cmbAltbestand.SelectedIndex, ctrlPunktmatrix.eAltbestandAnzeige)

        ' A digit count of 0 means the numbers are not shortened. For example, checked with a
        ' value of 3 passes 3, while unchecked passes 0 whatever the field holds.
        If chkPNR_Kürzen.Checked = False Then
            picGrafik.CtrlPunktmatrix1.Punktnummern_Anzahl_Stellen() = 0
        Else
            picGrafik.CtrlPunktmatrix1.Punktnummern_Anzahl_Stellen() = CInt(txtPNR_Anzahl_Stellen.Value)
        End If

        picGrafik.CtrlPunktmatrix1.auch_alternative_LSTs_verwenden() = chkAlternative_LSTs.Checked

        picGrafik.CtrlPunktmatrix1.Altpunkte_anzeigen() = chkAnzeigen_Alt.Checked
        picGrafik.CtrlPunktmatrix1.Neupunkte_anzeigen() = chkAnzeigen_Neu.Checked

        ' When the search page (index 1) is open and a search hit is selected, the control jumps
        ' to that number before the re-layout below.
        If lvPNR_Suche.Enabled AndAlso DetailView1.CurrentPageIndex() = 1 AndAlso lvPNR_Suche.SelectedIndices.Count > 0 Then
            Dim PNR As String = lvPNR_Suche.Items(lvPNR_Suche.SelectedIndices.Item(0)).Text
            picGrafik.CtrlPunktmatrix1.Springe_zu_PNR(PNR, True, True)
        End If

        ' These flags make the control rebuild its points from the point store and redo everything
        ' on the next paint. cmdBerechnungszoom passes False because its own zoom call follows.
        picGrafik.CtrlPunktmatrix1.Punkte_aus_Punktspeicher_ermitteln = True
        picGrafik.CtrlPunktmatrix1.Update_alles() = True
        picGrafik.CtrlPunktmatrix1.Punkte_neu_anordnen()
        Punktnummernanzeige_Button_aktualisieren()
        If neu_zeichnen = True Then picGrafik.CtrlPunktmatrix1.Invalidate()
    End Sub

#End Region

#Region "Einstellungen"


    ''' <summary>
    ''' The digit count can only be edited while shortening is switched on.
    ''' </summary>
    Private Sub chkPNR_Kürzen_Changed(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles chkPNR_Kürzen.Changed
        txtPNR_Anzahl_Stellen.Enabled = chkPNR_Kürzen.Checked
    End Sub


    ''' <summary>
    ''' Rebuilds the search list on every change of the search text and keeps the previous selection
    ''' if that number is still among the hits; otherwise the first hit is selected. The list stays
    ''' disabled when there are no hits, which also disables OK through lvPNR_Suche_EnabledChanged.
    ''' </summary>
    Private Sub txtPNR_Suche_Changed(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_Suche.Changed
        Dim gewählte_PNR As String = ""
        Dim gewählter_Index As Integer = -1
        If lvPNR_Suche.SelectedIndices.Count > 0 Then
            gewählte_PNR = lvPNR_Suche.Items(lvPNR_Suche.SelectedIndices.Item(0)).Text
        End If

        lvPNR_Suche.BeginUpdate()
        lvPNR_Suche.Items.Clear()
        lvPNR_Suche.Enabled = False

        ' Empty or whitespace-only text leaves the list empty and disabled. Non-blank text is
        ' passed on untrimmed, so any surrounding spaces take part in the match.
        If txtPNR_Suche.Text.Trim <> "" Then
            Dim passende_Punkte As List(Of PNR_Suche_Daten) = PNR_Suche_passende_Punkte(txtPNR_Suche.Text)

            For index As Integer = 0 To passende_Punkte.Count - 1
                Dim lv As New ListViewItem(passende_Punkte(index).PNR)
                lv.SubItems.Add(passende_Punkte(index).LST)
                lvPNR_Suche.Items.Add(lv)

                If lv.Text = gewählte_PNR Then gewählter_Index = index
            Next

        End If
        lvPNR_Suche.EndUpdate()

        If lvPNR_Suche.Items.Count > 0 Then
            lvPNR_Suche.Enabled = True

            If gewählte_PNR <> "" AndAlso gewählter_Index >= 0 Then
                lvPNR_Suche.EnsureVisible(gewählter_Index)
                lvPNR_Suche.Items(gewählter_Index).Selected = True
            Else
                lvPNR_Suche.EnsureVisible(0)
                lvPNR_Suche.Items(0).Selected = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Collects every point in the control whose number matches the search text, keeping the
    ''' control's order. For the query "12", "4512" matches by its ending, "4512.3" matches because
    ''' the part before the first dot ("4512") ends with it, and the query "." matches any number
    ''' that contains a dot.
    ''' </summary>
    Private Function PNR_Suche_passende_Punkte(PNR As String) As List(Of PNR_Suche_Daten)
        Dim ret As New List(Of PNR_Suche_Daten)

        For index As Integer = 0 To picGrafik.CtrlPunktmatrix1.Punkte.Count - 1
            With picGrafik.CtrlPunktmatrix1.Punkte(index)
                If .Punktnummer.EndsWith(PNR) OrElse (.Punktnummer.Contains(".") AndAlso .Punktnummer.Substring(0, .Punktnummer.IndexOf(".")).EndsWith(PNR)) OrElse (PNR = "." AndAlso .Punktnummer.Contains(".")) Then
                    Dim PNR_Suche_Daten As New PNR_Suche_Daten
                    PNR_Suche_Daten.PNR = .Punktnummer
                    PNR_Suche_Daten.LST = .LST
                    ret.Add(PNR_Suche_Daten)
                End If
            End With

        Next

        Return ret
    End Function
#End Region

#Region "Zweiter Flächenmodus"

    ''' <summary>
    ''' Looks up the point by its number and, if it exists, appends it as an already known selection
    ''' and records its ID in the control's selected-IDs list. If no point is found, it returns
    ''' False and changes nothing.
    ''' </summary>
    Public Function Punktwahl_Gewählten_Punkt_hinzufügen(PNR As String) As Boolean
        Dim Gefundener_Punkt As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(PNR, -1)
        If Not Gefundener_Punkt Is Nothing Then
            Dim Gewählter_Punkt As New Gewählter_Punkt
            Gewählter_Punkt.Punkt = Gefundener_Punkt
            Gewählter_Punkt.neu_gewählt = False
            _Punktwahl_Gewählte_Punkte.Add(Gewählter_Punkt)
            picGrafik.CtrlPunktmatrix1.Punktwahl_bisher_selektiert_IDs.Add(Gefundener_Punkt.ID)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Only stores the current index for the point selection; it does not redraw anything.
    ''' </summary>
    Public Sub Flächenberechnung_Punkt_Index_anwählen(Index As Integer)
        _Punktwahl_Aktuelle_Position = Index
    End Sub
#End Region

#Region "Zur Berechnung zoomen"

    ''' <summary>
    ''' The calculation zoom needs both old and new points, so missing visibility is switched on,
    ''' saved and applied without redrawing before the zoom runs. Unchecking the button only hides
    ''' the zoom lines.
    ''' </summary>
    Private Sub cmdBerechnungszoom_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBerechnungszoom.CheckStateChanged
        If cmdBerechnungszoom.Checked Then
            If chkAnzeigen_Alt.Checked = False OrElse chkAnzeigen_Neu.Checked = False Then
                chkAnzeigen_Alt.Checked = True
                chkAnzeigen_Neu.Checked = True
                Einstellungen_speichern()
                Einstellungen_auf_Grafik_anwenden(False)
            End If

            picGrafik.CtrlPunktmatrix1.Berechnungszoom_durchführen()
        Else
            picGrafik.CtrlPunktmatrix1.Berechnungszoom_Linien_ausblenden()
        End If
    End Sub

#End Region

#Region "Toolbar - Punktnummern"

    ''' <summary>
    ''' Toggles the number display in the control, then saves it and syncs the settings checkbox, so
    ''' the settings page and the stored value agree with the toolbar.
    ''' </summary>
    Private Sub cmdPunktnummern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPunktnummern.Click
        picGrafik.CtrlPunktmatrix1.Punktnummern_anzeigen() = Not picGrafik.CtrlPunktmatrix1.Punktnummern_anzeigen()
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("pnr_anzeigen", If(picGrafik.CtrlPunktmatrix1.Punktnummern_anzeigen = True, "1", "0"))
        chkPNR_Anzeigen.Checked = picGrafik.CtrlPunktmatrix1.Punktnummern_anzeigen()

        Punktnummernanzeige_Button_aktualisieren()
        picGrafik.CtrlPunktmatrix1.Update_alles() = True
        picGrafik.CtrlPunktmatrix1.Invalidate()
    End Sub

    ''' <summary>
    ''' A bold font on the button shows that point numbers are visible; a new Font is built each
    ''' time, keeping the current name and size.
    ''' </summary>
    Private Sub Punktnummernanzeige_Button_aktualisieren()
        If picGrafik.CtrlPunktmatrix1.Punktnummern_anzeigen Then
            cmdPunktnummern.Font = New System.Drawing.Font(cmdPunktnummern.Font.Name, cmdPunktnummern.Font.Size, System.Drawing.FontStyle.Bold)
        Else
            cmdPunktnummern.Font = New System.Drawing.Font(cmdPunktnummern.Font.Name, cmdPunktnummern.Font.Size, System.Drawing.FontStyle.Regular)
        End If
    End Sub

#End Region

#Region "Schnittstelle zum ctrlPunktmatrix"
    ''' <summary>
    ''' Passes the numbers on to the control. The zoom button is only shown and enabled when at
    ''' least one number is given; with Nothing or an empty array its state is left as it was.
    ''' </summary>
    Public Sub Berechnungszoom_initialisiere_Punkte(ParamArray PNR() As String)
        picGrafik.CtrlPunktmatrix1.Berechnungszoom_initialisiere_Punkte(PNR)

        If Not PNR Is Nothing AndAlso PNR.Length > 0 Then
            cmdBerechnungszoom.Visible = True
            cmdBerechnungszoom.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Copies the list into an array for the ParamArray overload. An empty list leaves the array
    ''' Nothing, so that overload leaves the zoom button unchanged.
    ''' </summary>
    Public Sub Berechnungszoom_initialisiere_Punkte(PNR As List(Of String))
        Dim pnr_array() As String = Nothing

        If PNR.Count > 0 Then
            ReDim pnr_array(PNR.Count - 1)
            For i As Integer = 0 To PNR.Count - 1
                pnr_array(i) = PNR(i)
            Next
        End If

        Berechnungszoom_initialisiere_Punkte(pnr_array)
    End Sub

    Public Sub Berechnungszoom_initialisiere_Linien(ByVal Linien As List(Of Punktmatrix.Linie), Berechnungsart As Berechnung.Typdefinitionen, Optional ByVal Berechnungsdaten As List(Of Object) = Nothing)
        picGrafik.CtrlPunktmatrix1.Berechnungszoom_initialisiere_Linien(Linien, Berechnungsart, Berechnungsdaten)
    End Sub

    Public Sub Berechungszoom_initialisiere_Punktcodes(ByVal PNR_und_Punktcode As List(Of PNR_und_Punktcode))
        picGrafik.CtrlPunktmatrix1.Berechungszoom_initialisiere_Punktcodes(PNR_und_Punktcode)
    End Sub
#End Region

#Region "Toolbar - Button oben/unten"

    ''' <summary>
    ''' The toolbar has two pages: the top button shows page 0 and the bottom button shows page 1.
    ''' </summary>
    Private Sub cmdToolbar_unten_oben_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdToolbar_unten.Click, cmdToolbar_oben.Click
        Toolbar_Buttons_anzeigen(If(sender Is cmdToolbar_oben, 0, 1))
    End Sub


    ''' <summary>
    ''' Page 0 holds the zoom and back buttons, plus Hinzu only when _Punktwahl_Anzahl &gt; 0. Page
    ''' 1 holds settings and numbers, the line buttons only when _Punktwahl_Anzahl &lt; 2, the zoom
    ''' button only once it has been enabled, and the position button only with a connected antenna,
    ''' GPS data read from a file, or a _GPSDevice_Datenspeicher.
    ''' </summary>
    Private Sub Toolbar_Buttons_anzeigen(Toolbar_aktuelle_Seite As Integer)
        cmdToolbar_unten.Visible = (Toolbar_aktuelle_Seite = 0)
        cmdToolbar_oben.Visible = (Toolbar_aktuelle_Seite = 1)
        cmdZoomAusgang.Visible = (Toolbar_aktuelle_Seite = 0)
        cmdZoomBereich.Visible = (Toolbar_aktuelle_Seite = 0)
        cmdZoomPlus.Visible = (Toolbar_aktuelle_Seite = 0)
        cmdZoomMinus.Visible = (Toolbar_aktuelle_Seite = 0)
        cmdHinzu.Visible = (Toolbar_aktuelle_Seite = 0) AndAlso _Punktwahl_Anzahl > 0
        cmdZurück.Visible = (Toolbar_aktuelle_Seite = 0)
        cmdEinstellungen.Visible = (Toolbar_aktuelle_Seite = 1)
        cmdPunktnummern.Visible = (Toolbar_aktuelle_Seite = 1)
        cmdLinie_PLUS.Visible = (Toolbar_aktuelle_Seite = 1) AndAlso _Punktwahl_Anzahl < 2
        cmdLinie_MINUS.Visible = (Toolbar_aktuelle_Seite = 1) AndAlso _Punktwahl_Anzahl < 2
        cmdBerechnungszoom.Visible = (Toolbar_aktuelle_Seite = 1) AndAlso cmdBerechnungszoom.Enabled
        ' AndAlso binds tighter than OrElse, so the antenna must be both present and connected,
        ' while either of the other two conditions is enough on its own.
        cmdPositionAktuell.Visible = (Toolbar_aktuelle_Seite = 1) AndAlso (Not GPS_Antenne Is Nothing AndAlso GPS_Antenne.Antenne_verbunden OrElse GPS_Daten_werden_aus_Datei_eingelesen OrElse Not _GPSDevice_Datenspeicher Is Nothing)
    End Sub

#End Region

#Region "Toolbar - Linienart"

    ''' <summary>
    ''' Lets the user choose the line type used when adding lines. If none are defined, a message is
    ''' shown and the type is cleared. If the dialog throws, the error is reported and the previous
    ''' type is kept.
    ''' </summary>
    Public Sub Linienart_aktuell_festlegen()

        _Activated_unterbinden = True
        Dim startLocation As New Point(CInt(picGrafik.Panel1.Scrolling_X), CInt(picGrafik.Panel1.Scrolling_Y))
        picGrafik.CtrlPunktmatrix1.Neuzeichnen_unterbinden(True)

        If Linienarten_G8L.Count = 0 Then
            Messagebox_mit_Standardbuttons_anzeigen("Keine Linienarten definiert!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            _Linienart_aktuell = ""
        Else
            Using f2 As New MideVo_Controls.NorbeTia_OverlayForm
                Try
                    _Linienart_aktuell = Linienart_auswählen("Linienart wählen", _Linienart_aktuell, f2)
                Catch ex As Exception
                    Fehlerdialog(ex, "Fehler im Linienartendialog aufgetreten!")
                End Try
            End Using
        End If

        ' Without a line type, add mode is switched off. That call does not reopen this dialog, so
        ' an empty choice cannot loop back through cmdLinie_PLUS_Checked.
        If _Linienart_aktuell = "" AndAlso cmdLinie_PLUS.Checked Then cmdLinie_PLUS_Checked(False)
        picGrafik.CtrlPunktmatrix1.Linienart_aktuell_bei_Hinzu = _Linienart_aktuell

        ' Pending messages from the closed dialog are processed before the saved scroll offsets
        ' are written back.
        Application.DoEvents()
        picGrafik.Panel1.Scrolling_X = startLocation.X
        picGrafik.Panel1.Scrolling_Y = startLocation.Y
        picGrafik.CtrlPunktmatrix1.Neuzeichnen_unterbinden(False)
        picGrafik.CtrlPunktmatrix1.Update_alles() = True
        picGrafik.CtrlPunktmatrix1.Invalidate()
        _Activated_unterbinden = False
    End Sub

#End Region

#Region "Toolbar - Punkt - oder LInienzug hinzufügen"
    ''' <summary>
    ''' Starts timing the press; MouseUp uses the elapsed time to tell a click apart from a long
    ''' press.
    ''' </summary>
    Private Sub cmdLinie_PLUS_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdLinie_PLUS.MouseDown
        s_Linie_PLUS_MouseDown.Reset() : s_Linie_PLUS_MouseDown.Start()
    End Sub

    ''' <summary>
    ''' A release before Rechtsklick_Klickdauer counts as a normal click and applies the button's
    ''' current Checked state; longer presses are handled by the Rechtsklick event.
    ''' </summary>
    Private Sub cmdLinie_PLUS_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdLinie_PLUS.MouseUp
        s_Linie_PLUS_MouseDown.Stop()
        If s_Linie_PLUS_MouseDown.ElapsedMilliseconds < MideVo_Controls.ImageButton_MideVo.Rechtsklick_Klickdauer Then
            cmdLinie_PLUS_Checked(cmdLinie_PLUS.Checked)
        End If
    End Sub

    ''' <summary>
    ''' With no line type set, cmdLinie_PLUS_Checked(True) already opens the selection, so the
    ''' dialog is shown only once in either case.
    ''' </summary>
    Private Sub cmdLinie_PLUS_Rechtsklick(sender As MideVo_Controls.ImageButton_MideVo) Handles cmdLinie_PLUS.Rechtsklick
        'Durch Rechtsklick wird die Linienart neu ausgewählt, jedoch das Hinzufügen zur Grafik aktiviert
        Dim bestehende_Linienart As Boolean = (_Linienart_aktuell <> String.Empty)
        cmdLinie_PLUS_Checked(True)
        If bestehende_Linienart = True Then Linienart_aktuell_festlegen()
    End Sub


    ''' <summary>
    ''' Add and delete modes exclude each other: checking one calls the other with False, and that
    ''' path does not call back into this method. Both branches return the control to point search
    ''' before the add mode flag is set.
    ''' </summary>
    Private Sub cmdLinie_PLUS_Checked(Checked As Boolean)
        cmdLinie_PLUS.Checked = Checked
        If cmdLinie_PLUS.Checked Then
            cmdLinie_MINUS_Checked(False)

            picGrafik.CtrlPunktmatrix1.Punktsuche()
            If _Linienart_aktuell = "" Then Linienart_aktuell_festlegen()
        Else
            picGrafik.CtrlPunktmatrix1.Punktsuche()
        End If

        picGrafik.CtrlPunktmatrix1.Linienmodus_hinzu() = cmdLinie_PLUS.Checked
    End Sub
#End Region

#Region "Toolbar - verbinden gelöschter Punkte"

    Private Sub cmdLinie_MINUS_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdLinie_MINUS.MouseDown
        s_Linie_MINUS_MouseDown.Reset() : s_Linie_MINUS_MouseDown.Start()
    End Sub

    Private Sub cmdLinie_MINUS_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdLinie_MINUS.MouseUp
        s_Linie_MINUS_MouseDown.Stop()
        If s_Linie_MINUS_MouseDown.ElapsedMilliseconds < MideVo_Controls.ImageButton_MideVo.Rechtsklick_Klickdauer Then
            cmdLinie_MINUS_Checked(cmdLinie_MINUS.Checked)
        End If
    End Sub

    ''' <summary>
    ''' A long press toggles delete mode and also undoes the last deleted line in the control.
    ''' </summary>
    Private Sub cmdLinie_MINUS_Rechtsklick(sender As MideVo_Controls.ImageButton_MideVo) Handles cmdLinie_MINUS.Rechtsklick
        cmdLinie_MINUS_Checked(Not cmdLinie_MINUS.Checked)
        picGrafik.CtrlPunktmatrix1.Rückgängig_letzte_gelöschte_Linie()
    End Sub

    ''' <summary>
    ''' Delete mode switches the control to line search; leaving it returns the control to point
    ''' search.
    ''' </summary>
    Private Sub cmdLinie_MINUS_Checked(Checked As Boolean)
        cmdLinie_MINUS.Checked = Checked
        If cmdLinie_MINUS.Checked Then
            cmdLinie_PLUS_Checked(False)
            picGrafik.CtrlPunktmatrix1.Liniensuche()
        Else
            picGrafik.CtrlPunktmatrix1.Punktsuche()
        End If

        picGrafik.CtrlPunktmatrix1.Linienmodus_löschen() = cmdLinie_MINUS.Checked
    End Sub

#End Region

#Region "Toolbar - Aktuelle Position anzeigen"
    Private Sub cmdPositionAktuell_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdPositionAktuell.MouseDown
        s_PositionAktuell_MouseDown.Reset() : s_PositionAktuell_MouseDown.Start()
    End Sub

    ''' <summary>
    ''' Only a short press updates the position display from the button's Checked state.
    ''' </summary>
    Private Sub cmdPositionAktuell_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdPositionAktuell.MouseUp
        s_PositionAktuell_MouseDown.Stop()
        If s_PositionAktuell_MouseDown.ElapsedMilliseconds < MideVo_Controls.ImageButton_MideVo.Rechtsklick_Klickdauer Then
            picGrafik.CtrlPunktmatrix1.aktuelle_Position_anzeigen() = cmdPositionAktuell.Checked
        End If
    End Sub

    ''' <summary>
    ''' A long press toggles the position display and then asks whether the view should follow the
    ''' GPS position. Yes sets following on and any other answer sets it off.
    ''' </summary>
    Private Sub cmdPositionAktuell_Rechtsklick(sender As MideVo_Controls.ImageButton_MideVo) Handles cmdPositionAktuell.Rechtsklick
        cmdPositionAktuell.Checked = Not cmdPositionAktuell.Checked
        picGrafik.CtrlPunktmatrix1.aktuelle_Position_anzeigen() = cmdPositionAktuell.Checked
        Dim msgbxRes As MsgBoxResult
        Dim startLocation As New Point(CInt(picGrafik.Panel1.Scrolling_X), CInt(picGrafik.Panel1.Scrolling_Y))

        _Activated_unterbinden = True
        picGrafik.CtrlPunktmatrix1.Neuzeichnen_unterbinden(True)
        msgbxRes = Messagebox_mit_Standardbuttons_anzeigen("GPS - Position folgen?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        If msgbxRes = MsgBoxResult.Yes Then
            picGrafik.CtrlPunktmatrix1.aktuelle_Position_verfolgen() = True
        Else
            picGrafik.CtrlPunktmatrix1.aktuelle_Position_verfolgen() = False
        End If

        picGrafik.Panel1.Scrolling_X = startLocation.X
        picGrafik.Panel1.Scrolling_Y = startLocation.Y
        picGrafik.CtrlPunktmatrix1.Neuzeichnen_unterbinden(False)
        picGrafik.CtrlPunktmatrix1.Invalidate()
        _Activated_unterbinden = False
    End Sub
#End Region

#Region "Punktauswahldialog"
    ''' <summary>
    ''' Opens only when more than one point lies in the search radius. Each entry is the point
    ''' number followed by getPunktInfo, and the last chosen point is preselected.
    ''' </summary>
    Private Sub LabelPNR_Click(sender As Object, e As EventArgs) Handles LabelPNR.Click
        If _Punktwahl_Punkte_im_Umkreis Is Nothing OrElse _Punktwahl_Punkte_im_Umkreis.Count <= 1 Then Exit Sub

        _Activated_unterbinden = True

        Dim startLocation As New Point(CInt(picGrafik.Panel1.Scrolling_X), CInt(picGrafik.Panel1.Scrolling_Y))
        picGrafik.CtrlPunktmatrix1.Neuzeichnen_unterbinden(True)

        Using f2 As New MideVo_Controls.NorbeTia_OverlayForm
            f2.KeyPreview = True

            Using Auswahlhilfe As New ctrlAuswahlhilfe
                Auswahlhilfe.Location = zentrierte_Location_für_Control(Auswahlhilfe, Nothing)

                Dim Werteliste As New List(Of String)
                For i As Integer = 0 To _Punktwahl_Punkte_im_Umkreis.Count - 1
                    Werteliste.Add(_Punktwahl_Punkte_im_Umkreis(i).Punktnummer & getPunktInfo(_Punktwahl_Punkte_im_Umkreis(i)))
                Next
                Auswahlhilfe.init_eigene_Werteliste(f2, Werteliste, _zuletzt_gewählter_Punkt.Punktnummer, "Punkt wählen", False, Nothing, Nothing, Nothing, "", "", "", "")
                Auswahlhilfe.Show()
                f2.FormBorderStyle = FormBorderStyle.None
                f2.Controls.Add(Auswahlhilfe)
                f2.Show()

                Cursor_Default()
                Application.DoEvents()

                Dim PNR_neu As String
                Try
                    ' The dialog is waited for by polling every 20 ms with DoEvents until its
                    ' DialogResult leaves None.
                    Do
                        Thread.Sleep(20)
                        Application.DoEvents()
                    Loop While Auswahlhilfe.DialogResult = DialogResult.None

                    If Auswahlhilfe.DialogResult = DialogResult.OK Then

                        PNR_neu = Auswahlhilfe.Gewählte_Bezeichnung()
                        ' The number is cut at the first space, so "4512 info" becomes "4512". A
                        ' space at position 0 is not cut, because IndexOf must be greater than 0.
                        If PNR_neu.IndexOf(" ") > 0 Then PNR_neu = PNR_neu.Substring(0, PNR_neu.IndexOf(" "))

                        ' Only a different point leads to a jump and a new selection with radius
                        ' search.
                        If PNR_neu <> _zuletzt_gewählter_Punkt.Punktnummer Then
                            Dim Springe_zu_Punkt As Point = picGrafik.CtrlPunktmatrix1.Springe_zu_PNR(PNR_neu, True, False)
                            picGrafik.CtrlPunktmatrix1.Punkt_wählen_mit_Umkreissuche(PNR_neu)
                        End If

                    End If
                Catch ex As Exception
                    Fehlerdialog(ex, "Fehler im Punktauswahldialog aufgetreten!")
                End Try

            End Using
        End Using

        picGrafik.Panel1.Scrolling_X = startLocation.X
        picGrafik.Panel1.Scrolling_Y = startLocation.Y
        picGrafik.CtrlPunktmatrix1.Neuzeichnen_unterbinden(False)
        picGrafik.CtrlPunktmatrix1.Update_alles() = True
        picGrafik.CtrlPunktmatrix1.Invalidate()
        _Activated_unterbinden = False
    End Sub

    ''' <summary>
    ''' The search list is shown only on page 1. OK is enabled on page 0, or on page 1 when the list
    ''' has hits.
    ''' </summary>
    Private Sub DetailView1_PageChanged(sender As Object, e As EventArgs) Handles DetailView1.PageChanged
        lvPNR_Suche.Visible = (DetailView1.CurrentPageIndex = 1)
        cmdEinstellungen_OK.Enabled = (DetailView1.CurrentPageIndex = 0 OrElse lvPNR_Suche.Enabled)
    End Sub

    ''' <summary>
    ''' Applies the same OK rule again whenever the search list is enabled or disabled.
    ''' </summary>
    Private Sub lvPNR_Suche_EnabledChanged(sender As Object, e As EventArgs) Handles lvPNR_Suche.EnabledChanged
        cmdEinstellungen_OK.Enabled = (DetailView1.CurrentPageIndex = 0 OrElse lvPNR_Suche.Enabled)
    End Sub

#End Region

#Region "Allgemein"
    ''' <summary>
    ''' Paints a gradient behind the toolbar strip. In landscape the strip is to the right of the
    ''' graphic: for example, a 640-wide form and a 560-wide graphic give x = 560 and width = 80. In
    ''' portrait the strip is below the graphic.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
        If Not ist_Hochformat_Bildschirm() Then
            Resco.Drawing.GraphicsEx.DrawGradient(e.Graphics, New Resco.Drawing.GradientColor(Color.Gainsboro, Color.DarkGray, Resco.Drawing.FillDirection.Horizontal), New Rectangle(Me.Width - (Me.Width - picGrafik.Width), 0, Me.Width - picGrafik.Width, Me.Height))
        Else
            Resco.Drawing.GraphicsEx.DrawGradient(e.Graphics, New Resco.Drawing.GradientColor(Color.Gainsboro, Color.DarkGray, Resco.Drawing.FillDirection.Vertical), New Rectangle(0, Me.Height - (Me.Height - picGrafik.Height), Me.Width, Me.Height - picGrafik.Height))
        End If
    End Sub
#End Region

End Class
