' Keeps the form data for the new points of a Bogenschnitt calculation and turns that data into
' saved calculation steps and global point records. Each point is buffered as a Neupunkt in
' _Neupunkte, and Position_aktuell picks the one being shown and saved. Saving creates the
' calculation and its starting values on demand, writes a Bogenschnitt step and pushes
' Neubestimmung points to the point store when not in edit mode. Recalculation, navigation and the
' zoom set-up all move through _Neupunkte by index, and the combobox translation keeps point codes
' and list positions consistent.
Imports Resco.Controls.DetailView

Partial Public Class frmBogenschnitt
    Inherits MideVo_Controls.Form

#Region "Neupunkt"
    ''' <summary>
    ''' Holds one new point between displays. PNR starts at "0", which
    ''' Berechnungszoom_initialisieren treats like an empty number, and Punktcode starts as
    ''' Neubestimmung, so an untouched point counts as a point to be computed.
    ''' </summary>
    Private Class Neupunkt

        Public Punktcode As Berechnungsschritt.mögliche_Punktcodes = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
        'Klasse zur Zwischenspeicherung der Daten eines Neupunktes im Formular
        Public Radius1 As Double
        Public Radius2 As Double

        'für den Punktspeicher
        Public PNR As String = "0"
        ''' <summary>
        ''' The change check compares only OA_SelectedIndex, so a different OA text with the same
        ''' index does not count as a change.
        ''' </summary>
        Public OA As String = ""
        Public OA_SelectedIndex As Int32
        ''' <summary>
        ''' These start as Nothing; VB string comparison treats Nothing like "", so Nothing against
        ''' "" is not reported as a change.
        ''' </summary>
        Public SY As String = Nothing
        Public ABM As String = Nothing
        Public GST As String = Nothing
        Public DES As String = Nothing
        Public KST As String = Nothing
        Public X As Double
        Public Y As Double
        Public Z As Double

        ''' <summary>
        ''' Starts at -1 and is replaced by the step's ID after the first save, so later saves of
        ''' the same point go to the same step ID.
        ''' </summary>
        Public Berechnungsschritt_ID As Integer = -1
    End Class
#End Region

#Region "Berechnung Anlage und Speicherung"

    ''' <summary>
    ''' Builds a Bogenschnitt step from the list entry at Position_aktuell, not from the controls,
    ''' so the displayed values must already be written back to _Neupunkte to be included.
    ''' </summary>
    Private Sub Berechnung_zu_aktuellem_Punkt_Speichern()
        If _Berechnung_zum_Bearbeiten Is Nothing Then
            Berechnung_Anlegen()
            ' Calculation creation can fail; in that case nothing is saved and the point keeps its
            ' old step ID.
            If _Berechnung_zum_Bearbeiten Is Nothing Then Exit Sub
        End If
        If _Berechnung_Ausgangswerte Is Nothing Then
            Berechnung_Ausgangswerte_Speichern()
        End If

        Dim NP As Neupunkt = _Neupunkte(Position_aktuell)
        Dim Polarschritt As Berechnungsschritt = New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt)
        ' Reuses the stored step ID so that saving the same point again targets the same step.
        Polarschritt.ID = NP.Berechnungsschritt_ID
        ' CStr formats with the current culture, as do the radius and coordinate values below.
        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Datum, CStr(Now()))
        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, CStr(NP.Punktcode))
        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, NP.PNR)
        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Radius1, CStr(NP.Radius1))
        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Radius2, CStr(NP.Radius2))

        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart, NP.ABM)
        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description, NP.DES)
        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit, NP.GST)
        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus, NP.KST)
        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart, NP.OA)
        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode, NP.SY)

        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.X_Koordinate, CStr(NP.X))
        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Y_Koordinate, CStr(NP.Y))
        Polarschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Z_Koordinate, CStr(NP.Z))
        Polarschritt.Speichern()
        ' Writes the ID back into the list element, because NP's own Berechnungsschritt_ID is not
        ' updated here.
        _Neupunkte(Position_aktuell).Berechnungsschritt_ID = Polarschritt.ID
        'Obacht! Auch neu speichern! Sonst hat das BS noch den Punktcode "nix" gespeichert --> derzeit einziger Wert, der sich durch eine erneute BSM noch ändert...
        Polarschritt.Speichern()
    End Sub

    ''' <summary>
    ''' The calculation step is saved for every point code, but only Neubestimmung points reach the
    ''' global point store. The step is taken from _Neupunkte(Position_aktuell), while NP is only
    ''' used for the point record.
    ''' </summary>
    Private Sub Punkt_im_Punktspeicher_speichern(ByVal NP As Neupunkt)
        Dim Punkt As Punkt
        Berechnung_zu_aktuellem_Punkt_Speichern()

        ' wenn die Berechnung nicht geladen wird 
        If Not (_Bearbeiten_Modus) Then
            ' Kontrollpunkt and Ignorieren points end here with only their calculation step saved.
            Select Case NP.Punktcode
                Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    Punkt = Neupunkt_zu_MideVoPunkt(NP)
                    Funktionen.Punkt_Global_aktualisieren(Punkt)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Es werden im Grunde alle Daten geprüft, die angezeigt werden. Daher wann immer der Punkt geändert wurde wird TRUE zurück gegeben.
    ''' Über einen eigenen Parameter kann man sich über eine prüfung auf die Koordinatenrelevanten Daten einschränken
    ''' </summary>
    ''' <param name="NP_alt"></param>
    ''' <param name="NP_neu"></param>
    ''' <param name="nur_Koordinatenrelevante_Daten_prüfen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function wurde_aktueller_Punkt_geändert(ByVal NP_alt As Neupunkt, ByVal NP_neu As Neupunkt, ByVal nur_Koordinatenrelevante_Daten_prüfen As Boolean) As Boolean
        ' With the flag False, the display fields are checked first, and any difference returns
        ' True at once.
        If nur_Koordinatenrelevante_Daten_prüfen = False Then
            If NP_alt.ABM <> NP_neu.ABM Then Return True
            If NP_alt.DES <> NP_neu.DES Then Return True
            If NP_alt.GST <> NP_neu.GST Then Return True
            If NP_alt.KST <> NP_neu.KST Then Return True
            If NP_alt.OA_SelectedIndex <> NP_neu.OA_SelectedIndex Then Return True
            If NP_alt.SY <> NP_neu.SY Then Return True
            If NP_alt.X <> NP_neu.X Then Return True
            If NP_alt.Y <> NP_neu.Y Then Return True
            If NP_alt.Z <> NP_neu.Z Then Return True
        End If
        ' These four are always compared. For example, if only X differs and the flag is True, the
        ' result is False. Doubles are compared exactly, so any tiny difference counts.
        If NP_alt.PNR <> NP_neu.PNR Then Return True
        If NP_alt.Punktcode <> NP_neu.Punktcode Then Return True
        If NP_alt.Radius1 <> NP_neu.Radius1 Then Return True
        If NP_alt.Radius2 <> NP_neu.Radius2 Then Return True
        Return False
    End Function

#End Region


    ''' <summary>
    ''' für Smartgrid-Einsprung
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Seite1_dirty() Handles txtPNR_1.Changed, txtPNR_2.Changed
        ' Raised when either base point number changes, so page 1 is known to need re-reading.
        _Seite1_dirty = True
    End Sub


#Region "Für die Anzeige der Abmarkung"

    ''' <summary>
    ''' Recomputes every Neubestimmung point by showing it, calculating it and writing it back.
    ''' Redraw is suspended so the intermediate displays are not painted.
    ''' </summary>
    Private Sub Punkte_neu_berechnen()

        DetailView1.SuspendRedraw()

        If _Neupunkte.Count > 0 Then
            Funktionen.Cursor_Waitcursor()

            ' Saves the point on screen before the loop moves Position_aktuell, so its edits are
            ' not overwritten.
            Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
            For n As Int32 = 0 To _Neupunkte.Count - 1
                Select Case _Neupunkte(n).Punktcode
                    Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                        ' Position_aktuell is not restored. With codes [Neubestimmung, Ignorieren,
                        ' Neubestimmung], the form ends on index 2. With no Neubestimmung point,
                        ' it stays where it was.
                        Position_aktuell = n
                        Aktuellen_Neupunkt_anzeigen()
                        Berechnen()
                        Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
                End Select
            Next
            Funktionen.Cursor_Default()
        End If

        DetailView1.ResumeRedraw()

    End Sub
#End Region

#Region "Neupunktart"

    Private Sub cmbNeupunktArt_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbNeupunktArt.Changed
        ' The YX label is hidden only for Ignorieren; Neubestimmung and Kontrollpunkt show it.
        If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Ignorieren Then
            Me.lbYX.Visible = False
        Else
            Me.lbYX.Visible = True
        End If
    End Sub


#End Region

    ''' <summary>
    ''' Passes the point matrix the point numbers, the radii and the line between the two base
    ''' points for the zoom view. Base points come first, and new points with a real number follow
    ''' in list order.
    ''' </summary>
    Public Sub Berechnungszoom_initialisieren()
        Dim Linien As List(Of Punktmatrix.Linie)
        Dim PNRs As New List(Of String)
        Dim PNRs_und_Punktcodes As New List(Of PNR_und_Punktcode)

        ' Both base point texts are added even when empty.
        PNRs.Add(Me.txtPNR_1.Text)
        PNRs.Add(Me.txtPNR_2.Text)

        If _Neupunkte.Count > 0 Then
            For n As Int32 = 0 To _Neupunkte.Count - 1
                If Not (_Neupunkte(n).PNR Is Nothing) Then
                    ' Skips Nothing, "" and the default "0", so new points without a number appear
                    ' neither in PNRs nor with a point code.
                    If _Neupunkte(n).PNR <> "" AndAlso _Neupunkte(n).PNR <> "0" Then
                        PNRs.Add(_Neupunkte(n).PNR)
                        PNRs_und_Punktcodes.Add(New PNR_und_Punktcode(_Neupunkte(n).PNR, _Neupunkte(n).Punktcode))
                    End If
                End If
            Next
        End If


        If Globale_Objekte.myfrmPunktmatrix Is Nothing Then
            ' The shared point matrix form is created on first use and reused afterwards.
            Globale_Objekte.myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        End If
        Globale_Objekte.myfrmPunktmatrix.Berechnungszoom_initialisiere_Punkte(PNRs)

        Dim Radien As List(Of Object)
        Radien = New List(Of Object)
        ' The radii go in as the controls' raw Value objects, in the order radius 1, radius 2.
        Radien.Add(Me.txtRadius1.Value)
        Radien.Add(Me.txtRadius2.Value)

        Linien = New List(Of Punktmatrix.Linie)
        ' A single line joins the two base points, and its text fields are left empty.
        Linien.Add(New Punktmatrix.Linie(Me.txtPNR_1.Text, Me.txtPNR_2.Text, "", "", "", "", Berechnungsschritt.mögliche_Punktcodes.Neubestimmung))

        Globale_Objekte.myfrmPunktmatrix.Berechnungszoom_initialisiere_Linien(Linien, Berechnung.Typdefinitionen.Bogenschnitt, Radien)

        Globale_Objekte.myfrmPunktmatrix.Berechungszoom_initialisiere_Punktcodes(PNRs_und_Punktcodes)
    End Sub

    Private Sub HeaderNeupunkte_LabelClicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles HeaderTitel.LabelClicked, HeaderTitel2.LabelClicked, HeaderNeupunkte.LabelClicked
        ' Clicking any of the three headers flips Speichern_aktiv, so a second click restores the
        ' previous state.
        Speichern_aktiv = Not (Speichern_aktiv)
    End Sub

    Private Sub txtPNR_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_1.GotFocus, txtPNR_2.GotFocus, txtPNR_N.GotFocus
        Dim Textbox As ItemTextBox = CType(sender, ItemTextBox)
        ' Selects the whole text so typing replaces an existing number; empty or Nothing text is
        ' left alone.
        If Not Textbox.Text Is Nothing AndAlso Textbox.Text <> "" Then
            Textbox.SelectionStart = 0
            Textbox.SelectionLength = Textbox.Text.Length
        End If
    End Sub
    Private Sub cmdNeupunktposition_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdNeupunktposition.Clicked
        Dim Position_alt As Integer
        ' The dialog works with 1-based positions: it gets Position_aktuell + 1 and returns the
        ' chosen position in the same form.
        Aktualisiere_Detailview_Werte(True)
        Position_alt = Funktionen.Messwerte_Punktnavigation_Dialog(Position_aktuell + 1, _Neupunkte.Count, Punkte_in_aktueller_Berechnung(), True)
        ' Choosing the point already shown does nothing, so its controls keep their current
        ' values.
        If Not (Position_alt = Position_aktuell + 1) Then
            ' nur wenn ein anderer Punkt gewählt wird, müssen alle Werte geändert werden!
            Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
            ' Converts back to the 0-based list index before the new point is shown.
            Position_aktuell = Position_alt - 1
            Aktuellen_Neupunkt_anzeigen()
        End If
        cmdHinzu.Focus()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Builds the navigation list. For the point on screen, it uses the live text box and combobox
    ''' rather than the possibly older list entry. Index is 1-based to match the dialog.
    ''' </summary>
    Private Function Punkte_in_aktueller_Berechnung() As List(Of ctrlPunktnavigation.PNR_Suche_Daten)
        Dim Liste As New List(Of ctrlPunktnavigation.PNR_Suche_Daten)
        Dim NP As ctrlPunktnavigation.PNR_Suche_Daten
        For i As Integer = 0 To _Neupunkte.Count - 1
            NP = New ctrlPunktnavigation.PNR_Suche_Daten
            NP.PNR = If(i = Position_aktuell, txtPNR_N.Text, _Neupunkte(i).PNR)
            NP.Index = i + 1
            ' Any code other than the three listed leaves NP.Punktcode unset.
            Select Case If(i = Position_aktuell, Punktcode_in_Combobox, _Neupunkte(i).Punktcode)
                Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    NP.Punktcode = "Neubestimmung"
                Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    NP.Punktcode = "Ignorieren"
                Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                    NP.Punktcode = "Kontrolle"
            End Select
            Liste.Add(NP)
        Next
        Return Liste
    End Function


    ''' <summary>
    ''' Übersetzt die Auswahl der Neupunktart-Combobox in den Punktcode und umgekehrt.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property Punktcode_in_Combobox() As Berechnungsschritt.mögliche_Punktcodes
        Get
            ' With control points offered, the indices are 0 = Neubestimmung, 1 = Kontrollpunkt
            ' and 2 = Ignorieren. Without them, 1 = Ignorieren. So index 1 means different codes
            ' depending on the parameter, and any other index gives Neubestimmung.
            If Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten = True Then
                Select Case cmbNeupunktArt.SelectedIndex
                    Case 1
                        Return Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                    Case 2
                        Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Case Else
                        Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                End Select
            Else
                Select Case cmbNeupunktArt.SelectedIndex
                    Case 1
                        Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Case Else
                        Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                End Select
            End If
        End Get
        Set(ByVal value As Berechnungsschritt.mögliche_Punktcodes)
            ' Mirrors the getter. When control points are not offered, Kontrollpunkt falls to
            ' index 0, and reading it back gives Neubestimmung.
            If Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten = True Then
                Select Case value
                    Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                        cmbNeupunktArt.SelectedIndex = 2
                    Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                        cmbNeupunktArt.SelectedIndex = 1
                    Case Else
                        cmbNeupunktArt.SelectedIndex = 0
                End Select
            Else
                Select Case value
                    Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                        cmbNeupunktArt.SelectedIndex = 1
                    Case Else
                        cmbNeupunktArt.SelectedIndex = 0
                End Select
            End If
        End Set
    End Property


#Region "Steuervariablen und -methoden"
    ''' <summary>Zeigt an, welchen Punkt wir gerade anzeigen</summary>
    'Wird auf diese Weise steuern, ob die berechneten Werte gespeichert werden sollen.

#End Region


#Region "Geerbt"

    Private Sub Seite1_dirty(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs)

    End Sub
#End Region

End Class
