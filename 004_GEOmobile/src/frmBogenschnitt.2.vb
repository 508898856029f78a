' Drives a two-page entry form: the first page collects two starting points, and the second page
' collects radii and a list of new points, with buttons to add, insert or delete points. The
' internal properties keep the new-point button caption and the save-status icons in step with
' their backing fields. The page-change handler blocks entry to page 1 until both starting points
' are set and differ. When a page-1 visit ends with unsaved input, the page-change and closing
' handlers store the input values and recompute the points. The closing handler also decides
' whether to delete the calculation entry. The key handler maps function keys, Tab, arrows, Home
' and End to navigation, point selection, help and the page actions.
#Region "frmBogenschnitt"

Option Explicit On 

Imports GEO_mobile.Globale_Objekte
Imports GEO_mobile.Funktionen
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports Microsoft.WindowsCE.Forms
Imports GEO_mobile.Berechnungsschritt
Imports GEO_mobile.Berechnung

Partial Public Class frmBogenschnitt
    Inherits MideVo_Controls.Form

#Region "Variablen"

#End Region

#Region "Interne Properties"

    ''' <summary>
    ''' Zero-based index of the new point being shown. The setter passes the one-based index to the
    ''' caption, so Value 0 with three new points yields Neupunktposition_Buttontext(1, 3).
    ''' </summary>
    Private Property Position_aktuell() As Integer
        Get
            Return _Position_aktuell
        End Get
        Set(ByVal Value As Integer)
            _Position_aktuell = Value
            cmdNeupunktposition.Text = Neupunktposition_Buttontext(Value + 1, _Neupunkte.Count)
        End Set
    End Property

    ''' <summary>
    ''' The save switch shown in the title bar. The setter always resets the disk icons on both
    ''' picture pairs, then shows the yes or no icon to match the new value.
    ''' </summary>
    Private Property Speichern_aktiv() As Boolean
        Get
            Return _Speichern_aktiv
        End Get
        Set(ByVal Value As Boolean)
            _Speichern_aktiv = Value
            Me.ItemPicture_Speichern1.Image = Image_Speichern_Titelleiste_Disk
            Me.ItemPicture_Speichern11.Image = Image_Speichern_Titelleiste_Disk
            If _Speichern_aktiv Then
                Me.ItemPicture_Speichern2.Image = Image_Speichern_Titelleiste_Ja
                Me.ItemPicture_Speichern12.Image = Image_Speichern_Titelleiste_Ja
            Else
                Me.ItemPicture_Speichern2.Image = Image_Speichern_Titelleiste_Nein
                Me.ItemPicture_Speichern12.Image = Image_Speichern_Titelleiste_Nein
            End If
            ' The flag is set only after this check, so the first assignment never beeps. Later
            ' changes beep only while the form is visible.
            If Me.Visible = True AndAlso _Speichern_Status_initialisiert Then
                Beep()
            End If
            _Speichern_Status_initialisiert = True
            Me.DetailView1.Refresh()
        End Set
    End Property

#End Region

#Region "Event-Deklarationen"

    ''' <summary>
    ''' Page 0 counts as edit mode: the add, insert and delete buttons are shown only on the other
    ''' pages. Automatic focus of the first item after a tab change is enabled only on page 0.
    ''' </summary>
    Private Sub DetailView1_PageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailView1.PageChanged
        Dim Bearbeiten_Modus_ausgeschaltet As Boolean
        Bearbeiten_Modus_ausgeschaltet = Not Me.DetailView1.Pages(0).IsCurrent
        Me.cmdHinzu.Visible = Bearbeiten_Modus_ausgeschaltet
        Me.cmdLinksNeu.Visible = Bearbeiten_Modus_ausgeschaltet
        Me.cmdLöschen.Visible = Bearbeiten_Modus_ausgeschaltet
        Me.cmdRechtsNeu.Visible = Bearbeiten_Modus_ausgeschaltet
        If Bearbeiten_Modus_ausgeschaltet Then Me.txtRadius1.SetFocus()
        Me.DetailView1.automatisch_erstes_Item_nach_Reiterwechsel_fokussieren = Not Bearbeiten_Modus_ausgeschaltet
        ' Entering page 1 requires both starting points. If one is missing, the missing field is
        ' selected. If both have the same number, the view is sent back to page 0.
        If Me.DetailView1.Pages(1).IsCurrent Then
            If _Punkt(0) Is Nothing OrElse _Punkt(1) Is Nothing Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte legen Sie erst die beiden Ausgangspunkte fest.", MessageBoxButtons.OK, CType(64, MessageBoxDefaultButton), MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                If _Punkt(0) Is Nothing Then
                    Me.DetailView1.SelectedItem = Me.txtPNR_1
                Else
                    Me.DetailView1.SelectedItem = Me.txtPNR_2
                End If
            ElseIf _Punkt(0).Punktnummer = _Punkt(1).Punktnummer Then
                Me.DetailView1.Pages(0).Show()
                Messagebox_mit_Standardbuttons_anzeigen("Punktnummer mehrfach angegeben - bitte überprüfen!", MessageBoxButtons.OK, CType(64, MessageBoxDefaultButton), MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Me.DetailView1.SelectedItem = Me.txtPNR_1
            Else
                ' Stored input and recomputed new points are refreshed only when page-1 input has
                ' changed since the last visit, so repeated tab switches do not recompute.
                If _Seite1_dirty Then
                    Berechnung_Ausgangswerte_Speichern()
                    Punkte_neu_berechnen()
                    _Seite1_dirty = False
                End If
                _Zuletzt_Selektiertes_Control = Nothing
                Me.DetailView1.SelectedItem = Me.txtRadius1
            End If
        Else
            ' Showing any page other than page 1 clears the dirty flag without saving anything.
            _Seite1_dirty = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the point matrix to pick up to two points, labelled M1 and M2, starting from an empty
    ''' selection. The matrix form is recreated if the dispose helper leaves the reference at
    ''' Nothing. Zero picks refocuses the first field, one pick fills it and moves on, and two picks
    ''' fill both fields and run Berechnen.
    ''' </summary>
    Private Sub cmdPNR_1_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_1.Clicked
        Dim gewählte_punkte As List(Of frmPunktmatrix.Gewählter_Punkt)

        ' Stays True only while the modal dialog is open.
        _Verarbeite_Tastendruck = True
        Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then
            myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        End If
        myfrmPunktmatrix.ReInit(Punkte, 2, True, False, True, New String() {"M1", "M2"}, 0, Berechnung.Typdefinitionen.Dateibeginn)
        myfrmPunktmatrix.ShowDialog()
        _Verarbeite_Tastendruck = False
        gewählte_punkte = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
        If gewählte_punkte.Count = 0 Then
            Me.DetailView1.Focus()
            Me.DetailView1.SelectedItem = Me.txtPNR_1
        Else
            If gewählte_punkte.Count >= 1 Then
                Me.txtPNR_1.Value = gewählte_punkte.Item(0).Punkt.Punktnummer
                ' The Tag keeps the ist_Altpunkt flag of the chosen point next to its number.
                Me.txtPNR_1.Tag = gewählte_punkte.Item(0).ist_Altpunkt
                ' Calling the lost-focus handler directly runs the field's usual exit processing
                ' for the number set in code.
                Me.txtPNR_1.OnLostFocus(Me.txtPNR_1, New Resco.Controls.DetailView.ItemEventArgs)
                Me.DetailView1.Focus()
                Me.DetailView1.SelectedItem = Me.txtPNR_2
            End If
            If gewählte_punkte.Count >= 2 Then
                Me.txtPNR_2.Value = gewählte_punkte.Item(1).Punkt.Punktnummer
                Me.txtPNR_2.Tag = gewählte_punkte.Item(1).ist_Altpunkt
                Me.txtPNR_2.OnLostFocus(Me.txtPNR_2, New Resco.Controls.DetailView.ItemEventArgs)
                Me.DetailView1.Focus()
                Me.DetailView1.SelectedItem = Me.cmdSeiteWechseln
                Berechnen()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Like the first-point picker, but it preloads the current selection. It passes start index 1
    ''' only when field 1 holds a number other than Nothing, empty or "0", and field 2 is added only
    ''' under the same test. Only the second pick is copied back, so a dialog closed with fewer than
    ''' two points leaves field 2 unchanged.
    ''' </summary>
    Private Sub cmdPNR_2_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_2.Clicked

        Dim pnr1, pnr2 As String
        Dim vorgabe_vorhanden As Boolean
        Dim gewählte_punkte As List(Of frmPunktmatrix.Gewählter_Punkt)

        Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then
            myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        End If

        _Verarbeite_Tastendruck = True
        pnr1 = Me.txtPNR_1.Value
        pnr2 = Me.txtPNR_2.Value
        vorgabe_vorhanden = Not ((pnr1 Is Nothing) OrElse pnr1 = "0" OrElse pnr1 = String.Empty)
        myfrmPunktmatrix.ReInit(Punkte, 2, True, True, True, New String() {"M1", "M2"}, If(vorgabe_vorhanden, 1, 0), Berechnung.Typdefinitionen.Dateibeginn)
        If vorgabe_vorhanden Then
            myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(pnr1)
            If Not ((pnr2 Is Nothing) OrElse pnr2 = "0" OrElse pnr2 = String.Empty) Then
                myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(pnr2)
            End If
            myfrmPunktmatrix.picGrafik.CtrlPunktmatrix1.Punktwahl_neu_zeichnen(1)
        End If
        myfrmPunktmatrix.ShowDialog()
        _Verarbeite_Tastendruck = False
        gewählte_punkte = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
        If gewählte_punkte.Count > 1 Then
            Me.txtPNR_2.Value = gewählte_punkte.Item(1).Punkt.Punktnummer
            Me.txtPNR_2.Tag = gewählte_punkte.Item(1).ist_Altpunkt
            Me.txtPNR_2.OnLostFocus(Me.txtPNR_2, New Resco.Controls.DetailView.ItemEventArgs)
        End If
        Me.DetailView1.Focus()
        Me.DetailView1.SelectedItem = Me.cmdSeiteWechseln
    End Sub

    ''' <summary>
    ''' Both the button and F4 on the new-point field reach the same graphic selection.
    ''' </summary>
    Private Sub cmdPNR_N_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_N.Clicked
        Neupunkt_aus_Grafik_wählen()
    End Sub

    ''' <summary>
    ''' Before closing, changed page-1 input is saved, but points are recomputed only outside edit
    ''' mode. The shown new point is then written back to the list.
    ''' </summary>
    Private Sub frmBogenschnitt_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing

        Dim eintrag_löschen As Boolean

        If _Seite1_dirty Then
            Berechnung_Ausgangswerte_Speichern()
            If Not Me._Bearbeiten_Modus Then Punkte_neu_berechnen()
        End If

        Me.Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)

        ' Outside edit mode, the calculation entry is deleted when saving is off, when there are
        ' no new points, or when the single new point has step ID -1. Two or more new points
        ' always keep the entry.
        If Not _Bearbeiten_Modus AndAlso Not _Berechnung_zum_Bearbeiten Is Nothing Then
            eintrag_löschen = False
            If Me.Speichern_aktiv Then
                If _Neupunkte.Count = 1 Then
                    If Me._Neupunkte.Item(Me.Position_aktuell).Berechnungsschritt_ID = -1 Then eintrag_löschen = True
                ElseIf _Neupunkte.Count = 0 Then
                    eintrag_löschen = True
                End If
            Else
                eintrag_löschen = True
            End If
            If eintrag_löschen Then _Berechnung_zum_Bearbeiten.Löschen()
        End If
        ' Clearing these fields lets the next opening of the form start without a leftover
        ' calculation or edit mode.
        Me._Berechnung_zum_Bearbeiten = Nothing
        Me._Berechnung_Ausgangswerte = Nothing
        Me._Bearbeiten_Modus = False
        Me.DetailView1.BackgroundImage = Nothing
    End Sub

    ''' <summary>
    ''' The checks run in order, and each branch that handles a key exits. Only the point-field
    ''' completion on Tab, F4 and End fall through to later checks.
    ''' </summary>
    Private Sub frmBogenschnitt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If _Auswahlhilfe_angezeigt Then Exit Sub

        ' The view has already processed this key. Resetting the flag makes the skip apply to this
        ' one event only.
        If Me.DetailView1.Key_handled Then
            Me.DetailView1.Key_handled = False
            Exit Sub
        End If

        ' A device key that maps to TAB is replaced by a real Tab keystroke, with Shift kept. The
        ' keystroke then passes through this handler as Keys.Tab.
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
            Exit Sub
        End If

        ' Abfragen, ob die Buttons zum Anfügen von neuen Punkten betätigt wurden
        If Me.DetailView1.CurrentPageIndex = 1 Then
            ' On page 1, Home and End insert a new point on the left or right, unless an input
            ' field is selected and needs those keys for editing.
            If e.KeyCode = Keys.Home OrElse e.KeyCode = Keys.End Then
                If DetailView_Eingabefeld_selektiert(DetailView1) Then Exit Sub
                e.Handled = True
                If e.KeyCode = Keys.Home Then
                    cmdLinksNeu_Click(Me.cmdLinksNeu, New EventArgs)
                Else
                    cmdRechtsNeu_Click(Me.cmdRechtsNeu, New EventArgs)
                End If
                Exit Sub
            End If
        End If

        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
            e.Handled = True
            Zeige_TelemetrieTachymeter_Menü(Me, False, False)
            Exit Sub
        End If

        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F8 Then
            e.Handled = True
            Detailview_Reiter_per_F_Taste_wechseln(Me.DetailView1, False)
            Exit Sub
        End If

        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F9 Then
            e.Handled = True
            Detailview_Reiter_per_F_Taste_wechseln(Me.DetailView1, True)
            Exit Sub
        End If

        ' F10 triggers the main action of the current page, and only while its button is enabled.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            Select Case Me.DetailView1.CurrentPageIndex
                Case 0
                    If Me.cmdSeiteWechseln.Enabled Then Me.cmdSeiteWechseln_Clicked(Me.cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
                Case 1
                    If Me.cmdHinzu.Enabled Then Me.cmdHinzu_Click(Me.cmdHinzu, New EventArgs)
            End Select
            Exit Sub
        End If

        ' On Tab, point numbers are completed first. The new-point field passes a fourth argument
        ' of True only when the chosen code is Neubestimmung. Processing then continues into the
        ' Tab branch below.
        If e.KeyData = Keys.Tab AndAlso Me.DetailView1.Focused Then
            If Me.DetailView1.SelectedItem Is Me.txtPNR_1 OrElse Me.DetailView1.SelectedItem Is Me.txtPNR_2 OrElse Me.DetailView1.SelectedItem Is Me.txtPNR_N Then
                If Me.DetailView1.SelectedItem Is Me.txtPNR_N AndAlso Me.Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
                    PNR_Vervollständigen(True, False, True, True)
                Else
                    PNR_Vervollständigen(True, False, True, False)
                End If
            End If
        End If

        ' Inside the view, Down is left to an open combobox for moving within its list. Otherwise,
        ' Down and Tab complete point numbers, run the new-point check or move to the next item.
        ' Outside the view, focus cycles through the four buttons, and from the delete button it
        ' goes to the first enabled input.
        If (e.KeyCode = Keys.Down) OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then
            If Me.DetailView1.Focused Then
                If e.KeyCode = Keys.Down AndAlso Detailview_Combobox_selektiert(DetailView1) AndAlso DirectCast(Me.DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    Exit Sub
                Else
                    e.Handled = True
                    If Me.DetailView1.SelectedItem Is Me.txtPNR_1 OrElse Me.DetailView1.SelectedItem Is Me.txtPNR_2 Then
                        PNR_Vervollständigen(False, False, True, False)
                    ElseIf Me.DetailView1.SelectedItem Is Me.txtPNR_N Then
                        Me.Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche()
                    Else
                        Me.Nächstes_Control()
                    End If
                End If
            Else
                ' Festlegung für Access-Tastatur
                If Me.cmdHinzu.Focused Then
                    Me.cmdLöschen.Focus() : e.Handled = True
                ElseIf Me.cmdLinksNeu.Focused Then
                    Me.cmdRechtsNeu.Focus() : e.Handled = True
                ElseIf Me.cmdLöschen.Focused Then
                    If Me.cmbNeupunktArt.Visible Then
                        Me.cmbNeupunktArt.SetFocus()
                    ElseIf Me.txtRadius1.Enabled Then
                        Me.txtRadius1.SetFocus()
                    Else
                        Me.txtPNR_N.SetFocus()
                    End If
                    e.Handled = True
                ElseIf Me.cmdRechtsNeu.Focused Then
                    Me.cmdHinzu.Focus() : e.Handled = True
                End If
            End If
            If e.Handled Then Exit Sub
        End If

        ' This is the reverse of the block above. Point fields are completed before focus moves
        ' back, and the insert-left button leads back to the cmbOA combobox.
        If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
            If Me.DetailView1.Focused Then
                If e.KeyCode = Keys.Up AndAlso Detailview_Combobox_selektiert(DetailView1) AndAlso DirectCast(Me.DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    Exit Sub
                Else
                    e.Handled = True
                    If Me.DetailView1.SelectedItem Is Me.txtPNR_1 OrElse Me.DetailView1.SelectedItem Is Me.txtPNR_2 OrElse Me.DetailView1.SelectedItem Is Me.txtPNR_N Then
                        PNR_Vervollständigen(False, False, False, False)
                        Vorheriges_Control()
                    Else
                        Vorheriges_Control()
                    End If
                End If
            Else
                ' Festlegung für Access-Tastatur
                If Me.cmdHinzu.Focused Then
                    Me.cmdRechtsNeu.Focus() : e.Handled = True
                ElseIf Me.cmdLinksNeu.Focused Then
                    Me.cmbOA.SetFocus() : e.Handled = True
                ElseIf Me.cmdLöschen.Focused Then
                    Me.cmdHinzu.Focus() : e.Handled = True
                ElseIf Me.cmdRechtsNeu.Focused Then
                    Me.cmdLinksNeu.Focus() : e.Handled = True
                End If
            End If
            If e.Handled Then Exit Sub
        End If

        ' Left and Right cycle focus around the four buttons. Clearing SelectedItem keeps no view
        ' item marked while a button has focus.
        If e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Left Then
            ' Festlegung für Access-Tastatur
            If Me.cmdHinzu.Focused OrElse (Me.cmdLinksNeu.Focused OrElse Me.cmdRechtsNeu.Focused OrElse Me.cmdLöschen.Focused) Then
                e.Handled = True
                If e.KeyCode = Keys.Left Then
                    ' nach links bewegen
                    If Me.cmdLinksNeu.Focused Then Me.cmdLöschen.Focus() : Me.DetailView1.SelectedItem = Nothing : Exit Sub
                    If Me.cmdRechtsNeu.Focused Then Me.cmdLinksNeu.Focus() : Me.DetailView1.SelectedItem = Nothing : Exit Sub
                    If Me.cmdHinzu.Focused Then Me.cmdRechtsNeu.Focus() : Me.DetailView1.SelectedItem = Nothing : Exit Sub
                    If Me.cmdLöschen.Focused Then Me.cmdHinzu.Focus() : Me.DetailView1.SelectedItem = Nothing : Exit Sub
                Else
                    ' Nach rechts bewegen
                    If Me.cmdLöschen.Focused Then Me.cmdLinksNeu.Focus() : Me.DetailView1.SelectedItem = Nothing : Exit Sub
                    If Me.cmdHinzu.Focused Then Me.cmdLöschen.Focus() : Me.DetailView1.SelectedItem = Nothing : Exit Sub
                    If Me.cmdRechtsNeu.Focused Then Me.cmdHinzu.Focus() : Me.DetailView1.SelectedItem = Nothing : Exit Sub
                    If Me.cmdLinksNeu.Focus() Then Me.cmdRechtsNeu.Focus() : Me.DetailView1.SelectedItem = Nothing : Exit Sub
                End If
            End If
        End If

        ' F4 opens the selection that fits the focused item. The two starting-point fields open
        ' their picker buttons, the new-point field opens the graphic selection, and any other
        ' item opens the Auswahlhilfe.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F4 Then
            If Me.DetailView1.Focused Then
                If Me.DetailView1.SelectedItem Is Me.txtPNR_1 OrElse Me.DetailView1.SelectedItem Is Me.txtPNR_2 OrElse Me.DetailView1.SelectedItem Is Me.txtPNR_N Then
                    If Me.DetailView1.SelectedItem Is Me.txtPNR_1 Then
                        Me.cmdPNR_1.OnClicked(Me.cmdPNR_1, New Resco.Controls.DetailView.ItemEventArgs)
                    ElseIf Me.DetailView1.SelectedItem Is Me.txtPNR_2 Then
                        Me.cmdPNR_2.OnClicked(Me.cmdPNR_2, New Resco.Controls.DetailView.ItemEventArgs)
                    Else
                        Neupunkt_aus_Grafik_wählen()
                    End If
                Else
                    Auswahlhilfe_anzeigen()
                End If
            End If
        End If

        ' End reaches this point on page 0 only when no input field is selected, and it then jumps
        ' to the page-switch button.
        If e.KeyCode = Keys.End Then
            If DetailView_Eingabefeld_selektiert(DetailView1) Then Exit Sub
            Select Case Me.DetailView1.CurrentPageIndex
                Case 0
                    Me.cmdSeiteWechseln.SetFocus()
                Case 1
                    Me.cmdHinzu.Focus()
            End Select
            e.Handled = True
        End If

        ' F1 shows the help text that matches the current page.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
            e.Handled = True
            Select Case Me.DetailView1.CurrentPageIndex
                Case 0
                    RTF_anzeigen("Bogenschnitt_Altpunkte.rtf", Me, Nothing)
                Case 1
                    RTF_anzeigen("Bogenschnitt_Neupunkte.rtf", Me, Nothing)
            End Select
            Exit Sub
        End If
    End Sub

#End Region


End Class
#End Region
