' Computes the distance and direction angle between a start point and an end point chosen by point
' number, plus the allowed distance deviation, the deviation from a measured distance and a height
' difference, and stores each result as a Berechnung with one Berechnungsschritt. Leaving txtPNR_1
' or txtPNR_2 ends in txtPNR_LostFocus, which resolves the point, its position and its height into
' the shared _Punkt arrays, offers to enter missing data, and then runs Berechnen. The key
' handlers and PNR_Vervollständigen move focus between fields, setting _Verarbeite_Tastendruck
' around programmatic selection changes so the lookup is skipped there. OK saves and carries the
' end point over as the next start point, while Initialisiere_Berechnung loads a stored
' calculation in edit mode, where OK overwrites the stored step and closes. On close, calculations
' created in this session are deleted again if saving was switched off.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Imports GEO_mobile.Globale_Objekte.Tastaturbelegung
Imports GEO_mobile.Globale_Objekte
Imports GEO_mobile.Globale_Funktionen.Funktionen

Imports GEO_mobile.Schnittstelle_Kommunikation.Befehle
Imports GEO_mobile.Schnittstelle_Kommunikation.Streckenmeßgerät_abstrakt


Imports GEO_mobile.Formeln
Imports GEO_mobile.GPS_Grundklasse

''' <summary>
''' Index 0 of the three point arrays always belongs to txtPNR_1 and the Header1 items, and index 1
''' belongs to txtPNR_2 and the Header2 items; every handler relies on this pairing.
''' </summary>
Public Class frmStreckenberechnung
    Inherits MideVo_Controls.Form


    'Eigenschaften für 2 Punkte-Richtungswinkel-und Entfernungsberechnung:
    Private _XY_Maximale_Anzahl_Zeichen As Integer = 7
    ''' <summary>
    ''' Resolved start (0) and end (1) point; Nothing means no valid point is entered, and
    ''' cmdOK_Clicked, Berechnen and Fenster_geschlossen all test for this.
    ''' </summary>
    Private _Punkt(1) As Punkt      'nur der 1. oder 2. Punkt
    ''' <summary>
    ''' Position chosen for each point, either the current or the old one depending on the text box
    ''' Tag; it can be Nothing while the point itself exists.
    ''' </summary>
    Private _Punkt_Lagen(1) As Lage
    ''' <summary>
    ''' Height chosen for each point; Nothing is allowed and counts as 0 in the height difference.
    ''' </summary>
    Private _Punkt_Höhen(1) As Höhe
    ''' <summary>
    ''' While True, txtPNR_LostFocus returns at once, so focus and selection changes made by code do
    ''' not start a new point lookup or dialog.
    ''' </summary>
    Private _Verarbeite_Tastendruck As Boolean
    ''' <summary>
    ''' Set to the PNR text box whose LostFocus handler ran last; Nächstes_Control uses it to send
    ''' focus back to that box if the lookup left it empty or "0", then clears it.
    ''' </summary>
    Private _Zuletzt_Selektiertes_Control As Object                 'wird von Nächstes_Control benötigt
    ''' <summary>
    ''' Holds the end point number of the last saved calculation; it is pre-filled into txtPNR_1 and
    ''' used by Nächstes_Control when that field is left empty.
    ''' </summary>
    Private _Letzte_PNR_E As String = ""                            'wird bei "OK" abgefüllt,
    'nach jeder Berechnung wird der Endpunkt zur PNR des Anfangspunkts
    Private _Bearbeiten_Modus As Boolean                            'bedeutet, eine existente Berechnung wird editiert
    ''' <summary>
    ''' The stored calculation being edited; only meaningful while _Bearbeiten_Modus is True, and
    ''' cleared again in Fenster_geschlossen.
    ''' </summary>
    Private _Berechnung_zum_Bearbeiten As Berechnung
    'Eigenschaften Speichern:
    Private _Speichern_aktiv As Boolean = True
    ''' <summary>
    ''' Stays False until the first assignment of Speichern_aktiv, so that setting the initial value
    ''' never beeps.
    ''' </summary>
    Private _Speichern_Status_initialisiert As Boolean = False
    ''' <summary>
    ''' True while PNR_Vervollständigen runs, so that the LostFocus raised by UpdateControl or the
    ''' lookup does not resolve the point before the number is final.
    ''' </summary>
    Private _PNR_wird_vervollständigt As Boolean = False
    ''' <summary>
    ''' Numeric copies of the last computed point numbers, written by Berechnen with CDec, so the
    ''' point number text has to convert to Decimal there.
    ''' </summary>
    Private _Letzte_PNR_1 As Decimal
    Private _Letzte_PNR_2 As Decimal
    ''' <summary>
    ''' IDs of every Berechnung created in this form session; Fenster_geschlossen deletes them all
    ''' when saving is switched off at closing time.
    ''' </summary>
    Private _Gespeicherte_Berechnungen_IDs As New List(Of Integer)
    ''' <summary>
    ''' Re-entrancy guard for txtPNR_LostFocus: the dialogs and focus changes inside it raise
    ''' LostFocus again, which must not start a second lookup; every exit path resets it.
    ''' </summary>
    Private _txtPNR_LostFocus_läuft As Boolean = False
    ''' <summary>
    ''' Controls whether Berechnen(True) shows its summary message; once the user picks the second
    ''' button it becomes False and Initialisiere_Berechnung hands that back to its caller.
    ''' </summary>
    Private _Infos_ausgeben As Boolean = True

    ''' <summary>
    ''' Switching saving on or off also swaps the title bar icon between the yes and no image and
    ''' refreshes the detail view so the icon is redrawn.
    ''' </summary>
    Private Property Speichern_aktiv() As Boolean
        Get
            Return _Speichern_aktiv
        End Get
        Set(ByVal Value As Boolean)
            _Speichern_aktiv = Value
            ItemPicture_Speichern1.Image = Image_Speichern_Titelleiste_Disk
            If _Speichern_aktiv = True Then
                ItemPicture_Speichern2.Image = Image_Speichern_Titelleiste_Ja
            Else
                ItemPicture_Speichern2.Image = Image_Speichern_Titelleiste_Nein
            End If
            ' The beep only sounds for a change made while the form is visible and after the first
            ' assignment, so the preset applied in Load stays silent.
            If Me.Visible AndAlso _Speichern_Status_initialisiert Then Beep()
            _Speichern_Status_initialisiert = True
            DetailView1.Refresh()
        End Set
    End Property

    '--------------------------------------------------------------
    Private Sub frmStreckenberechnung_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Closing the form by any route passes through Fenster_geschlossen, so pending saving or
        ' deleting happens here.
        Me.Fenster_geschlossen()
    End Sub
    '--------------------------------------------------------------
    Public Sub Fenster_geschlossen()
        ' The connection of Disto is closed first and any error from it is ignored, so that saving
        ' or deleting below still runs.
        Try
            If Not Disto Is Nothing Then
                Disto.SchließeVerbindung()
            End If
        Catch ex As Exception
        End Try
        ' With saving off, the calculations already written in this session are removed again;
        ' with saving on, a still-pending pair of points is saved as well.
        If Not Speichern_aktiv Then
            'noch EXISTENTE (neu generierte) Berechnungen wieder löschen 
            If _Gespeicherte_Berechnungen_IDs.Count > 0 Then
                Dim i As Integer
                For i = 0 To _Gespeicherte_Berechnungen_IDs.Count - 1
                    ' Each ID was added by Berechnung_Speichern right after a successful save, so
                    ' only calculations of this session are deleted.
                    Globale_Objekte.SQL_Datenbankzugriff.deleteBerechnung(_Gespeicherte_Berechnungen_IDs(i))
                Next
            End If
        Else
            ' Both points must be resolved; in edit mode this rewrites the stored step through
            ' Berechnung_Speichern, otherwise it adds one more new calculation.
            If Not _Punkt(0) Is Nothing AndAlso Not _Punkt(1) Is Nothing Then
                Me.Berechnung_Speichern()
            End If
        End If
        ' Resetting the list, the edit mode and the background image prepares the form instance to
        ' be shown again for a new calculation.
        _Gespeicherte_Berechnungen_IDs.Clear()
        _Bearbeiten_Modus = False
        _Berechnung_zum_Bearbeiten = Nothing
        Me.DetailView1.BackgroundImage = Nothing
    End Sub
    '---------------------------------------------------------------------------
    Private Sub frmStreckenberechnung_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'Reaktion auf spezielle Tastendrücke, die von detailview nicht abgefangen werden
        '(KeyPreview muss auf TRUE stehen!)
        If Me.DetailView1.Key_handled Then
            ' The detail view has already processed this key; the flag is consumed here so the
            ' form does not react to the same key a second time.
            Me.DetailView1.Key_handled = False
            Exit Sub
        End If
        'Hardware-TAB-Taste 
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Call Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
            Exit Sub
        End If

        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
            ' F6 opens the telemetry menu without further checks on the selected field.
            e.Handled = True : Zeige_TelemetrieTachymeter_Menü(Me, False, False)
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            ' F10 acts like OK, but only while the OK button is enabled.
            If Me.cmdOK.Enabled Then Call Me.cmdOK_Clicked(Me.cmdOK, New Resco.Controls.DetailView.ItemEventArgs)
            Exit Sub
        Else
            ' Tab on a PNR field completes the number with the selection list forced and then
            ' jumps ahead, instead of the plain focus change below.
            If e.KeyData = System.Windows.Forms.Keys.Tab AndAlso Me.DetailView1.Focused Then
                'prüft, ob Feld mit PNRn neu vervollständigt (weitergesprungen) werden muss
                If Me.DetailView1.SelectedItem Is txtPNR_1 OrElse Me.DetailView1.SelectedItem Is txtPNR_2 Then e.Handled = True : Me.PNR_Vervollständigen(True, False, True) : Exit Sub
            End If
            ' Down or Tab in a PNR field first completes the point number, which also jumps ahead
            ' when a number is present; in other fields Nächstes_Control moves on.
            If Me.DetailView1.Focused AndAlso (e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift)) Then
                e.Handled = True
                If Me.DetailView1.SelectedItem Is txtPNR_1 OrElse Me.DetailView1.SelectedItem Is txtPNR_2 Then
                    Me.PNR_Vervollständigen(False, False, True)
                Else
                    Nächstes_Control()
                End If
                Exit Sub
            ElseIf Me.DetailView1.Focused AndAlso (e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift)) Then
                e.Handled = True
                If Me.DetailView1.SelectedItem Is txtPNR_1 OrElse Me.DetailView1.SelectedItem Is txtPNR_2 Then
                    Me.PNR_Vervollständigen(False, False, False)
                    Vorheriges_Control()
                Else
                    Vorheriges_Control()
                End If
                Exit Sub
            End If

            ' F4 in a PNR field opens the point matrix for that field by raising the matching
            ' button click.
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F4 AndAlso Me.DetailView1.Focused AndAlso (Me.DetailView1.SelectedItem Is txtPNR_1 OrElse Me.DetailView1.SelectedItem Is txtPNR_2) Then
                If Me.DetailView1.SelectedItem Is txtPNR_1 Then
                    Me.cmdPNR_1.OnClicked(Me.cmdPNR_1, New Resco.Controls.DetailView.ItemEventArgs)
                Else
                    Me.cmdPNR_2.OnClicked(Me.cmdPNR_2, New Resco.Controls.DetailView.ItemEventArgs)
                End If
            End If

            ' End jumps to OK on the first page, except when an input field is selected, where the
            ' key is left for the field itself.
            If e.KeyCode = Keys.End Then
                If Funktionen.DetailView_Eingabefeld_selektiert(Me.DetailView1) Then Exit Sub

                Select Case Me.DetailView1.CurrentPageIndex
                    Case 0
                        Me.cmdOK.SetFocus()
                End Select
                e.Handled = True
            End If
            ' F1 shows the help text for this page.
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
                e.Handled = True
                Select Case Me.DetailView1.CurrentPageIndex
                    Case 0
                        Call Funktionen.RTF_anzeigen("Streckenberechnung.rtf", Me, Nothing)
                End Select
            End If
        End If
    End Sub
    '--------------------------------------------------------------
    Private Sub frmStreckenberechnung_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        'Reaktion auf spezielle Tastendrücke, die von detailview nicht abgefangen werden 
        '(Keypreview muss auf TRUE stehen!)
        If Me.DetailView1.Key_handled Then
            ' Same consumption of the Key_handled flag as in KeyDown, so keys already used by the
            ' detail view are ignored here.
            Me.DetailView1.Key_handled = False
            Exit Sub
        End If
        ' ESC closes directly in edit mode or while an on-screen keyboard is configured; otherwise
        ' a first ESC returns to txtPNR_1 and an ESC there closes the form.
        If e.KeyChar = Chr(27) Then 'SHIFT+ESC (27) - Form schließen
            If _Bearbeiten_Modus Then
                Me.Close() : Exit Sub
            Else
                If Not INI_Werte.Bildschirmtastatur_anzeigen = INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine Then
                    'On-Screen-Tastatur geöffnet --> ESC gilt zum Schließen der Tastatur
                    Me.Close() : Exit Sub
                End If
                If Me.DetailView1.Focused Then
                    If Me.DetailView1.SelectedItem Is Me.txtPNR_1 _
                    OrElse Not INI_Werte.Bildschirmtastatur_anzeigen = INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine _
                    AndAlso Me.DetailView1.SelectedItem Is Nothing Then
                        Me.Close() : Exit Sub
                    Else
                        ' The flag keeps the programmatic jump back to txtPNR_1 from running the
                        ' lookup of the field being left.
                        Me._Verarbeite_Tastendruck = True
                        Me.DetailView1.SelectedItem = Me.txtPNR_1
                        Me._Verarbeite_Tastendruck = False
                    End If
                End If
            End If
        End If
        ' Enter on OK saves, Enter in a PNR field completes the number and jumps ahead, and Enter
        ' elsewhere moves to the next item.
        If e.KeyChar = Chr(Keys.Enter) AndAlso Me.DetailView1.Focused Then
            If Me.DetailView1.SelectedItem Is Me.cmdOK Then
                Call Me.cmdOK.OnClicked(Me.cmdOK, New Resco.Controls.DetailView.ItemEventArgs)
                Exit Sub
            ElseIf Me.DetailView1.SelectedItem Is txtPNR_1 OrElse Me.DetailView1.SelectedItem Is txtPNR_2 Then
                'prüft, ob Feld mit PNRn neu vervollständigt (weitergesprungen) wird und springt ggf. weiter 
                e.Handled = True
                Me.PNR_Vervollständigen()
            Else
                e.Handled = True : Nächstes_Control()
            End If
        End If
        ' "n" or "N" completes with Neueingabe_erzwingen, which skips the similar-number search;
        ' outside the PNR fields the character is swallowed and PNR_Vervollständigen does nothing,
        ' since it only acts on PNR fields.
        If Char.ToLower(e.KeyChar) = "n" Then
            e.Handled = True : Me.PNR_Vervollständigen(, True)
        End If

        ' In the second field "+" or "-" fills a number derived from the first field by
        ' PNR_Inkrement with step 1, "-" passing True; any error leaves the field unchanged, and
        ' the text is selected so further typing replaces it.
        If e.KeyChar = "+" OrElse e.KeyChar = "-" Then
            If Me.DetailView1.SelectedItem Is Me.txtPNR_2 Then
                Try
                    Me.txtPNR_2.Text = Funktionen.PNR_Inkrement(Me.txtPNR_1.Text, e.KeyChar = "-", 1D)
                    Me.txtPNR_2.SelectionStart = 0 : Me.txtPNR_2.SelectionLength = 255
                Catch ex As Exception
                End Try
                e.Handled = True
            End If
        End If
        'Tastendruck im PNR-Eingabefeld gesondert verarbeiten
        If Me.DetailView1.SelectedItem Is Me.txtPNR_1 OrElse Me.DetailView1.SelectedItem Is Me.txtPNR_2 Then
            ' The remaining keys in a PNR field go through the shared input routine, which may set
            ' e.Handled itself.
            Funktionen.PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, Me.DetailView1.SelectedItem, e.Handled, True, False, False, 1)
        ElseIf e.KeyChar = "." AndAlso Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
            'manche Punkt-Kommazahlen-Eingabefelder akzeptieren nur die Tastatur mit einem Komma, also wandle Punkt in Komma
            e.Handled = True : Call Funktionen.SendKeys(",")
        End If
    End Sub
    'Es wurde ein Wechsel des selektierten Items durchgeführt, alle Änderungen müssen anschliessend in das selektierte
    'Detailview-Item übertragen worden sein, also das TEXTBOX (das zuletzt selektierte) aktualisiert sein
    Private Sub PNR_Vervollständigen(Optional ByVal Liste_erzwingen As Boolean = False, Optional ByVal Neueingabe_erzwingen As Boolean = False, Optional ByVal automatisch_Weiterspringen As Boolean = True)
        ' The flag stays set during the lookup so that LostFocus events raised meanwhile are
        ' ignored; it is cleared before OnLostFocus is raised below, and again at the end in case
        ' of an error.
        _PNR_wird_vervollständigt = True
        Try
            If Me.DetailView1.Focused Then
                ' Pushes the edited text into the items so mitem.Text holds what was typed.
                Me.Aktualisiere_Detailview_Werte()
                Dim mitem As Resco.Controls.DetailView.Item = Me.DetailView1.SelectedItem
                If mitem Is txtPNR_1 OrElse mitem Is txtPNR_2 Then
                    _Verarbeite_Tastendruck = True
                    ' Empty and "0" mean no point and are not looked up; the search gets mitem.Tag
                    ' so old points can be matched, and an empty result becomes "0" again.
                    If mitem.Text <> "" AndAlso mitem.Text <> "0" Then
                        If Not Neueingabe_erzwingen Then mitem.Value = Funktionen.Ermittle_Ähnliche_PNR(mitem.Value, Nothing, True, Liste_erzwingen, True, "", False, mitem.Tag)
                        If mitem.Text = "" Then mitem.Value = "0"
                    End If

                    ' Both flags are cleared before raising the events so that txtPNR_LostFocus
                    ' really resolves the point and Berechnen runs.
                    _Verarbeite_Tastendruck = False
                    _PNR_wird_vervollständigt = False
                    Dim e As New Resco.Controls.DetailView.ItemEventArgs
                    mitem.OnChanged(mitem, e) : mitem.OnLostFocus(mitem, e)

                    ' With a point number present, txtPNR_1 moves on to txtPNR_2 and txtPNR_2
                    ' moves on to txtStreckeGemessen; with none, or when jumping is off, the same
                    ' field stays selected.
                    If automatisch_Weiterspringen Then
                        If mitem.Text <> "" AndAlso mitem.Text <> "0" Then
                            'Feld mit PNR wurde vervollständigt, also zum nächsten Feld weiterspringen 
                            _Verarbeite_Tastendruck = True
                            If mitem Is txtPNR_1 Then
                                Me.DetailView1.Focus()
                                Me.DetailView1.SelectedItem = txtPNR_2
                                txtPNR_2.SetFocus()
                            ElseIf mitem Is txtPNR_2 Then
                                Me.DetailView1.Focus()
                                Me.DetailView1.SelectedItem = txtStreckeGemessen
                                txtStreckeGemessen.SetFocus()
                            End If
                            _Verarbeite_Tastendruck = False
                        Else
                            Me.DetailView1.SelectedItem = mitem
                        End If
                    Else
                        Me.DetailView1.SelectedItem = mitem
                    End If
                End If
            End If
        Catch ex As Exception
            ' The error is shown and the flag is reset after the Try block, so one failed
            ' completion does not block later lookups.
            Funktionen.Fehlerdialog(ex, "Fehler beim Vervollständigen der PNR!")
        End Try
        _PNR_wird_vervollständigt = False
    End Sub
    '---------------------------------------------------------------------------------------------------
    Private Sub Aktualisiere_Detailview_Werte(Optional ByVal Events_ignorieren As Boolean = True)
        'selektiertes Item bleibt nach UPDATE per Speicherung des zuvor selektierten Items ebenfalls erhalten
        'die Events bleiben erhalten
        If Events_ignorieren Then _Verarbeite_Tastendruck = True
        ' UpdateControl can change the selection, so the selected item is saved first and restored
        ' afterwards; with Events_ignorieren the flag suppresses the LostFocus work this causes.
        Dim selected_Item As Object = Me.DetailView1.SelectedItem
        Me.DetailView1.UpdateControl()
        Me.DetailView1.SelectedItem = selected_Item
        If Events_ignorieren Then _Verarbeite_Tastendruck = False
    End Sub
    '-----------------------------------------------------------------------------------------
    Private Sub Nächstes_Control()
        'springt weiter und verhindert ggf., daß bei PNR-Eingabefeldern
        'mit leerer oder fehlender PNR weitergesprungen wird
        Me.Aktualisiere_Detailview_Werte()
        ' An empty or "0" start field takes the end point of the last saved calculation, for
        ' example "1002" after saving 1001 to 1002; without such a number focus stays.
        If Me.DetailView1.SelectedItem Is Me.txtPNR_1 OrElse _Zuletzt_Selektiertes_Control Is Me.txtPNR_1 Then
            If Me.txtPNR_1.Text.Trim = "0" OrElse Me.txtPNR_1.Text.Trim = "" Then
                If _Letzte_PNR_E = "" Then Exit Sub
                Me.txtPNR_1.Value = _Letzte_PNR_E
            End If
        End If
        ' An empty or "0" end field never lets focus move on.
        If Me.DetailView1.SelectedItem Is Me.txtPNR_2 Then
            If Me.txtPNR_2.Text.Trim = "0" Then : Exit Sub
            ElseIf Me.txtPNR_2.Text.Trim = "" Then : Exit Sub
            End If
        End If

        ' After the move, a PNR box whose lookup was cancelled and reset to "0" or empty takes the
        ' focus back, so the user cannot skip a required point.
        Dim Weitergesprungen As Boolean = Funktionen.Detailview_Focus_NächstesControl(Me.DetailView1, False, True, False)
        If _Zuletzt_Selektiertes_Control Is Me.txtPNR_1 Then
            If Me.txtPNR_1.Text.Trim = "0" OrElse Me.txtPNR_1.Text.Trim = "" Then
                Me.DetailView1.SelectedItem = Me.txtPNR_1 : Exit Sub
            End If
        ElseIf _Zuletzt_Selektiertes_Control Is Me.txtPNR_2 Then
            If Me.txtPNR_2.Text.Trim = "0" OrElse Me.txtPNR_2.Text.Trim = "" Then
                Me.DetailView1.SelectedItem = Me.txtPNR_2 : Exit Sub
            End If
        End If
        _Zuletzt_Selektiertes_Control = Nothing
    End Sub
    '------------------------------------------------------------------------------------------
    Private Sub Vorheriges_Control()
        ' Moving backwards has no empty-field check, so the user can always go back to correct an
        ' earlier entry.
        Dim Weitergesprungen As Boolean = Funktionen.Detailview_Focus_NächstesControl(Me.DetailView1, True, True, False)
        _Zuletzt_Selektiertes_Control = Nothing
    End Sub
    '-----------------------------------------------------------------------------
    Private Sub frmStreckenberechnung_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Without KeyPreview the form's KeyDown and KeyPress handlers would not see keys meant for
        ' the detail view.
        Me.KeyPreview = True 'Taste SHIFT + ESC für Form schließen benötigt dies
        Call Funktionen.Skalieren(Me, 0, 0)
        Call Funktionen.Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
        Call Funktionen.TABLET_numerische_Tastatur_anzeigen()
        ' The preset for saving comes from the parameters; the form is not yet visible here, so
        ' the setter does not beep.
        Me.Speichern_aktiv = Parameter.Vorwahl_BerechnungSpeichern_interpretiert
        ' The saving icons are hidden in edit mode, so there is no way to toggle saving while a
        ' stored calculation is being edited.
        Me.ItemPicture_Speichern1.Visible = Not _Bearbeiten_Modus
        Me.ItemPicture_Speichern2.Visible = Not _Bearbeiten_Modus

        'zunächst Eingabefelder komplett leeren
        _Letzte_PNR_E = ""
        ' In edit mode Initialisiere_Berechnung has already filled the fields before Load, so they
        ' must not be cleared.
        If Not _Bearbeiten_Modus Then Call Leeren()
    End Sub
    '-------------------------------------------------------------------------------------------------
    Private Sub Leeren()
        'alle Eingabefelder löschen
        _Punkt(0) = Nothing : _Punkt(1) = Nothing
        _Punkt_Lagen(0) = Nothing : _Punkt_Lagen(1) = Nothing
        _Punkt_Höhen(0) = Nothing : _Punkt_Höhen(1) = Nothing
        _Letzte_PNR_1 = CDec(0) : _Letzte_PNR_2 = CDec(0)
        txtPNR_1.Value = "" : txtPNR_2.Value = ""
        ' Tag False means the current position and height are used; True makes txtPNR_LostFocus
        ' look up the old ones.
        txtPNR_1.Tag = False : txtPNR_2.Tag = False
        Header1Pkt_X.Label = "" : Header1Pkt_Y.Label = ""
        Header2Pkt_X.Label = "" : Header2Pkt_Y.Label = ""
        Header1Pkt_X.LabelBackColor = Color.Transparent : Header1Pkt_Y.LabelBackColor = Color.Transparent
        Header2Pkt_X.LabelBackColor = Color.Transparent : Header2Pkt_Y.LabelBackColor = Color.Transparent

        ' A measured distance of 0 means nothing was measured, and Berechnen then leaves the
        ' deviation empty.
        Me.txtStreckeGemessen.Value = 0

        lbStrecke.Value = ""
        lbRichtung.Value = ""
        lbdSErl.Value = ""
        HeaderdSIst.Value = ""
        HeaderdSIst.TextForeColor = Drawing.Color.Black
        lbdH21.Value = ""

        ' Focus and selection end on the start point field, ready for the next entry.
        Me.DetailView1.Focus()
        Me.DetailView1.SelectedItem = txtPNR_1
        txtPNR_1.SetFocus()
    End Sub

    Private Sub HeaderPkt_XY_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles Header1Pkt_X.Clicked, Header1Pkt_X.LabelClicked, Header1Pkt_Y.Clicked, Header1Pkt_Y.LabelClicked, Header2Pkt_X.Clicked, Header2Pkt_X.LabelClicked, Header2Pkt_Y.Clicked, Header2Pkt_Y.LabelClicked
        'weitere Informationen zum Punkt anzeigen
        Dim iPunkt As Punkt
        Dim IpunktHöhe As Höhe
        Dim iPunktLage As Lage
        Dim MyTextboxArray As ItemTextBox_MideVo
        If sender Is Me.Header1Pkt_X OrElse sender Is Me.Header1Pkt_Y Then
            iPunkt = Me._Punkt(0)
            iPunktLage = Me._Punkt_Lagen(0)
            IpunktHöhe = Me._Punkt_Höhen(0)
            MyTextboxArray = Me.txtPNR_1
        Else
            iPunkt = Me._Punkt(1)
            iPunktLage = Me._Punkt_Lagen(1)
            IpunktHöhe = Me._Punkt_Höhen(1)
            MyTextboxArray = Me.txtPNR_2
        End If
        Dim Neueingabe As Boolean
        If Not iPunkt Is Nothing AndAlso Not iPunktLage Is Nothing Then
            Funktionen.Punktdetails_anzeigen(iPunkt, iPunktLage, IpunktHöhe, Neueingabe)
            ' When new data were entered in the details dialog, all four coordinate headers are
            ' refreshed from the shared position array.
            If Neueingabe Then
                Funktionen.PNR_Eingabefeld_PunktInfo(Header1Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(0))
                Funktionen.PNR_Eingabefeld_PunktInfo(Header1Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(0))
                Funktionen.PNR_Eingabefeld_PunktInfo(Header2Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(1))
                Funktionen.PNR_Eingabefeld_PunktInfo(Header2Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(1))
            End If
            ' Focus returns to the PNR field of the point that was shown.
            DetailView1.Focus()
            Me.DetailView1.SelectedItem = MyTextboxArray
            MyTextboxArray.SetFocus()
        End If
    End Sub
    '--------------------------------------------------
    'Berechnungsroutine:
    '--------------------------------------------------
    Private Sub Berechnen(Optional ByVal Automatik As Boolean = False)

        Dim ds As Double
        If Not _Punkt(0) Is Nothing AndAlso Not _Punkt(1) Is Nothing Then
            If _Punkt_Lagen(0) Is Nothing Then
            ElseIf _Punkt_Lagen(1) Is Nothing Then
            Else
                'Fall: Strecke
                Dim PB_Ortho As Global.NorbeTia.Formeln.Ortho = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(0).Y, _Punkt_Lagen(0).X, 0)
                Dim PE_Ortho As Global.NorbeTia.Formeln.Ortho = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(1).Y, _Punkt_Lagen(1).X, 0)
                Dim Strecke As Double = 0                   'Vorbereitung für Richtungswinkelberechnung
                Dim Richtungswinkel As Double = 0           'Vorbereitung für Richtungswinkelberechnung
                ' Strecke and Richtungswinkel are filled through the call; the angle is in radians
                ' and is converted by Bogenmaß_zu_Gradmaß before being shown with four decimals.
                Call Funktionen.Richtungswinkel(Strecke, Richtungswinkel, PB_Ortho, PE_Ortho, False)
                Me.lbStrecke.Value = Strecke.ToString("0.000")
                Me.lbRichtung.Value = Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(Richtungswinkel).ToString("0.0000")
                ' The allowed deviation depends on the computed distance and uses the formula for
                ' comparing distances.
                Dim dSErl As Double = Fehlergrenzen.ermittle_Fehlergrenze(Strecke, Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich, Fehlergrenzen.mögliche_Fehlergrenzen.nicht_definiert)
                Me.lbdSErl.Value = dSErl.ToString("0.000")
                Me.HeaderdSIst.TextForeColor = Drawing.Color.Black
                ' Example: computed 125.432 and measured 125.410 give ΔSIst 0.022, shown in red
                ' only if the allowed deviation is smaller than that.
                If Not Me.txtStreckeGemessen.Value = 0 Then
                    Dim dSIst As Double = Math.Abs(Strecke - CDbl(Me.txtStreckeGemessen.Value))
                    Me.HeaderdSIst.Value = dSIst.ToString("0.000")
                    If dSIst > dSErl Then Me.HeaderdSIst.TextForeColor = Drawing.Color.Red
                Else
                    Me.HeaderdSIst.Value = String.Empty
                End If
                ' The height difference is the ci value of the end point's height minus that of
                ' the start point, with a missing height counting as 0.
                ds = 0 : If Not _Punkt_Höhen(1) Is Nothing Then ds = _Punkt_Höhen(1).ci
                If Not _Punkt_Höhen(0) Is Nothing Then ds -= _Punkt_Höhen(0).ci
                Me.lbdH21.Value = ds.ToString("0.000")
                ' CDec turns the point number text into a Decimal, so this step needs numeric
                ' point numbers.
                _Letzte_PNR_1 = CDec(_Punkt(0).Punktnummer)
                _Letzte_PNR_2 = CDec(_Punkt(1).Punktnummer)
            End If
        End If

        ' With Automatik the results are also shown in a message built from the label texts;
        ' measured distance lines appear only when a distance was measured.
        If Automatik AndAlso Me._Infos_ausgeben AndAlso _Punkt(0) IsNot Nothing AndAlso _Punkt(1) IsNot Nothing _
        AndAlso _Punkt_Lagen(0) IsNot Nothing Then
            If _Punkt_Lagen(1) Is Nothing Then Exit Sub
            Dim MsgTxt As String = "Streckenberechnung " & Me.txtPNR_1.Text & " - " & Me.txtPNR_2.Text & Environment.NewLine _
            & Environment.NewLine & "Strecke: " & Me.lbStrecke.Value & Environment.NewLine _
            & If(Not Me.txtStreckeGemessen.Value = 0, "Gemessen: " & Me.txtStreckeGemessen.Text & Environment.NewLine & Environment.NewLine, String.Empty) _
            & "Richtung: " & Me.lbRichtung.Value & Environment.NewLine _
            & Environment.NewLine _
            & "ΔSErl: " & Me.lbdSErl.Value & Environment.NewLine _
            & If(Not Me.txtStreckeGemessen.Value = 0, "ΔSIst: " & Me.HeaderdSIst.Value & Environment.NewLine, String.Empty) _
            & "ΔH2-1: " & Me.lbdH21.Value

            ' Choosing the second button, or any result other than 0, turns the messages off for
            ' the remaining automatic runs.
            Dim i As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen(MsgTxt, 0, New String() {frmMesswerte_Editieren.msgtxt_Button_OK, frmMesswerte_Editieren.msgtxt_Button_OK_ohne_weitere_Abfragen}, -1)
            If i <> 0 Then _Infos_ausgeben = False
        End If

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------
    Private Sub Berechnung_Speichern()
        ' Missing points are stored as empty point numbers, since the values are written even when
        ' a point is Nothing.
        Dim PNR_1 As String = ""
        Dim PNR_2 As String = ""
        If Not _Punkt(0) Is Nothing Then PNR_1 = _Punkt(0).Punktnummer
        If Not _Punkt(1) Is Nothing Then PNR_2 = _Punkt(1).Punktnummer
        If Not _Bearbeiten_Modus Then 'neue Berechnung
            ' A new calculation is only written with a MeßstapelIndex greater than 0; otherwise
            ' nothing is stored and no message is shown.
            If MeßstapelIndex > 0 Then
                Dim myBerechnung As New Berechnung(MeßstapelIndex, Berechnung.Typdefinitionen.Richtungswinkel_und_Entfernung)
                myBerechnung.Speichern()
                ' An ID of -1 or less means the Berechnung was not stored, so no step is written
                ' and the user is warned.
                If myBerechnung.ID > -1 Then
                    ' The ID is recorded first so Fenster_geschlossen can delete this calculation
                    ' if saving is turned off before closing.
                    _Gespeicherte_Berechnungen_IDs.Add(myBerechnung.ID)
                    Dim myBerechnungsschritt As New Berechnungsschritt(myBerechnung.ID, Berechnungsschritt.Typdefinitionen_BS.Richtungswinkel_und_Entfernung)
                    myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, PNR_1)
                    ' The Tag of each PNR box is saved as the old-point flag, so reloading picks
                    ' the same position version.
                    myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, Me.txtPNR_1.Tag)
                    myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2, PNR_2)
                    myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt, Me.txtPNR_2.Tag)
                    myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Strecke, Me.txtStreckeGemessen.Text)
                    myBerechnungsschritt.Speichern(Nothing)
                Else
                    Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Berechnungen konnten nicht gespeichert werden!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, -1)
                End If
            End If
        ElseIf _Bearbeiten_Modus Then
            'alte Berechnung überschreiben, den Berechnungsschritt löschen und neu anlegen:
            Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
            Globale_Objekte.SQL_Datenbankzugriff.deleteBerechnungsschritte(_Berechnung_zum_Bearbeiten.ID)
            Dim myBerechnungsschritt As New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.Richtungswinkel_und_Entfernung)
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, PNR_1)
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, Me.txtPNR_1.Tag)
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2, PNR_2)
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt, Me.txtPNR_2.Tag)
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Strecke, Me.txtStreckeGemessen.Text)
            myBerechnungsschritt.Speichern(Nothing)
            Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
        End If
    End Sub
    '---------------------------------------------------------------------------------------------------
    Private Sub cmdOK_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdOK.Clicked
        ' Both points must be resolved before saving; focus goes to the first missing one.
        If _Punkt(0) Is Nothing OrElse Me._Punkt(1) Is Nothing Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte geben Sie beide Punkte an!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, -1)
            If Me._Punkt(0) Is Nothing Then
                Me.DetailView1.SelectedItem = Me.txtPNR_1
            Else
                Me.DetailView1.SelectedItem = Me.txtPNR_2
            End If
            Exit Sub
        ElseIf Not _Bearbeiten_Modus _
        AndAlso _Punkt(0).Punktnummer = _Punkt(1).Punktnummer AndAlso Me.txtPNR_1.Tag = Me.txtPNR_2.Tag Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte geben Sie unterschiedliche Punktnummern ein!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, -1)
            Me.DetailView1.SelectedItem = Me.txtPNR_1
            Exit Sub
        End If
        If _Bearbeiten_Modus Then
            ' In edit mode OK overwrites the stored step and closes the form.
            Call Berechnung_Speichern()
            Me.Close()
        Else
            ' For a new calculation the end point becomes the next start point, e.g. after 1001 to
            ' 1002 the first field holds "1002" with its text selected so typing replaces it.
            If Not _Bearbeiten_Modus Then Call Berechnung_Speichern()
            _Letzte_PNR_E = Me.txtPNR_2.Text
            Call Leeren()
            Me.txtPNR_1.Value = _Letzte_PNR_E
            Me.txtPNR_1.SelectionStart = 0 : Me.txtPNR_1.SelectionLength = _Letzte_PNR_E.Length
        End If
    End Sub
    '-------------------------------------------------------------------------------------------------------------------------
    Private Sub txtPNR_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
    Handles txtPNR_1.LostFocus, txtPNR_2.LostFocus
        'rufe eine andere Routine auf, die für beide PNR-Textboxen neutral formuliert ist
        If sender Is Me.txtPNR_1 Then
            txtPNR_LostFocus(Me.txtPNR_1, Me.Header1Pkt_X, Me.Header1Pkt_Y, Me.txtPNR_2, Me._Punkt(0), Me._Punkt_Lagen(0), Me._Punkt_Höhen(0))
        Else
            txtPNR_LostFocus(Me.txtPNR_2, Me.Header2Pkt_X, Me.Header2Pkt_Y, Me.cmdOK, Me._Punkt(1), Me._Punkt_Lagen(1), Me._Punkt_Höhen(1))
        End If
        ' The result is recomputed on every PNR LostFocus, even when the worker returned early.
        Call Berechnen()
        ' Stored for Nächstes_Control, which checks whether this box ended empty.
        Me._Zuletzt_Selektiertes_Control = sender
    End Sub

    Private Sub txtPNR_LostFocus(ByVal txtPNR_Control As Resco.Controls.DetailView.Item, _
    ByVal Header_X As Resco.Controls.DetailView.Item, ByVal Header_Y As Resco.Controls.DetailView.Item, _
    ByVal txtPNR_Control_nach_OK As Resco.Controls.DetailView.Item, ByRef Punkt_Objekt As Punkt, ByRef Punkt_Objekt_Lage As Lage, ByRef Punkt_Objekt_Höhe As Höhe)

        ' Each early exit below clears the re-entrancy guard again, otherwise no further lookup
        ' would run.
        If _txtPNR_LostFocus_läuft Then Exit Sub Else _txtPNR_LostFocus_läuft = True
        If _Verarbeite_Tastendruck Then _txtPNR_LostFocus_läuft = False : Exit Sub
        ' Outside edit mode a hidden form skips the lookup, e.g. while Leeren runs during Load;
        ' Initialisiere_Berechnung raises LostFocus before the form is shown, so edit mode must
        ' still resolve points.
        If Not Me._Bearbeiten_Modus AndAlso Not Me.Visible Then _txtPNR_LostFocus_läuft = False : Exit Sub
        If _PNR_wird_vervollständigt Then _txtPNR_LostFocus_läuft = False : Exit Sub
        Header_X.Label = "" : Header_Y.Label = ""
        Header_X.LabelBackColor = Drawing.Color.Transparent : Header_Y.LabelBackColor = Drawing.Color.Transparent
        Try : txtPNR_Control.Value = txtPNR_Control.Text.Trim : Catch ex As Exception : End Try
        If txtPNR_Control.Text = "" Then txtPNR_Control.Value = "0"
        ' The ByRef slots are cleared first, so a cancelled lookup leaves the point, position and
        ' height as Nothing and Berechnen produces nothing.
        Punkt_Objekt = Nothing : Punkt_Objekt_Lage = Nothing : Punkt_Objekt_Höhe = Nothing
        If txtPNR_Control.Text.Trim = "0" Then _txtPNR_LostFocus_läuft = False : Exit Sub

        Dim Enteredpnr As String = txtPNR_Control.Value

        Dim i As Integer = -1

        ' With the point found, the Tag decides whether the current or the old position and height
        ' are taken.
        Punkt_Objekt = Funktionen.Ermittle_Punkt_zu_PNR(Enteredpnr, i)
        If Punkt_Objekt IsNot Nothing Then
            If Not txtPNR_Control.Tag Then
                Call Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
            Else
                Call Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
            End If
        End If
        If Punkt_Objekt Is Nothing Then
            ' For an unknown number the user is asked whether to enter the point now; declining
            ' resets the field to "0" and keeps focus on it.
            If Not Funktionen.Abfrage_Punktdaten_jetzt_eingeben(txtPNR_Control.Value, Funktionen.Abfrage_Punktdaten_Art.Punkt, Nothing) Then
                txtPNR_Control.Value = "0"
                Me.DetailView1.SelectedItem = txtPNR_Control : txtPNR_Control.SetFocus()
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            End If
            ' The new point gets the typed number and the default position and height status from
            ' the parameters; dialog mode 0 enters the full point.
            Dim einzelpunkt As New Punkt
            einzelpunkt.Punktnummer = txtPNR_Control.Text
            einzelpunkt.Lagen(0).Lagestatus = Parameter.LST
            If einzelpunkt.Höhen.Count > 0 Then einzelpunkt.Höhen(0).Höhenstatus = Parameter.HST
            myfrmPunktBearbeitung.ReInit(einzelpunkt, 0, Nothing, False, False)
            If myfrmPunktBearbeitung.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The accepted point is saved and updated globally, then focus moves on with key
                ' handling suppressed so the move does not start another lookup.
                Punkt_Objekt = myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog()
                Punkt_Objekt_Lage = Punkt_Objekt.Lagen(0)
                If Punkt_Objekt.Höhen.Count > 0 Then Punkt_Objekt_Höhe = Punkt_Objekt.Höhen(0) Else Punkt_Objekt_Höhe = Nothing
                Call Punkt_Objekt.Speichern(True, True, Nothing, True, True)
                Call Funktionen.Punkt_Global_aktualisieren(Punkt_Objekt, True, False, -1)
                Me._Verarbeite_Tastendruck = True
                Me.DetailView1.Focus()
                Me.DetailView1.SelectedItem = txtPNR_Control_nach_OK
                Me._Verarbeite_Tastendruck = False
                txtPNR_Control_nach_OK.SetFocus()
            Else
                ' Cancelling the dialog resets the field to "0", so Nächstes_Control will not let
                ' focus leave it.
                txtPNR_Control.Value = "0"
                Me.DetailView1.Focus()
                Me.DetailView1.SelectedItem = txtPNR_Control
                txtPNR_Control.SetFocus()
            End If
        ElseIf Punkt_Objekt_Lage Is Nothing Then
            ' For a known point without a usable position, dialog mode 1 asks for the position
            ' only, which is added to the point's list of positions.
            If Not Funktionen.Abfrage_Punktdaten_jetzt_eingeben(txtPNR_Control.Value, Funktionen.Abfrage_Punktdaten_Art.Lage, Nothing) Then
                txtPNR_Control.Value = "0"
                Me.DetailView1.SelectedItem = txtPNR_Control : txtPNR_Control.SetFocus()
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            End If
            Dim einzelpunkt As New Punkt
            einzelpunkt.Punktnummer = txtPNR_Control.Text
            einzelpunkt.Lagen(0).Lagestatus = Parameter.LST
            If einzelpunkt.Höhen.Count > 0 Then einzelpunkt.Höhen(0).Höhenstatus = Parameter.HST
            myfrmPunktBearbeitung.ReInit(einzelpunkt, 1, Nothing, False, False)
            If myfrmPunktBearbeitung.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim einzellage As Lage = myfrmPunktBearbeitung.EinzelLage_aus_Dialog
                Punkt_Objekt.Lagen.Add(einzellage)
                Punkt_Objekt_Lage = einzellage
            Else
                txtPNR_Control.Value = "0"
                Me.DetailView1.Focus()
                Me.DetailView1.SelectedItem = txtPNR_Control
                txtPNR_Control.SetFocus()
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            End If
        End If

        ' After a successful lookup the field shows the point's own number and the headers show
        ' its coordinates.
        If Not Punkt_Objekt Is Nothing Then
            txtPNR_Control.Value = Punkt_Objekt.Punktnummer
            Call Funktionen.PNR_Eingabefeld_PunktInfo(Header_Y, False, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
            Call Funktionen.PNR_Eingabefeld_PunktInfo(Header_X, True, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
        End If
        _txtPNR_LostFocus_läuft = False
    End Sub

    Private Sub cmdPNR_1_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_1.Clicked
        ' The point matrix form is disposed and built again before each selection.
        Call Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)

        _Verarbeite_Tastendruck = True
        ' The matrix allows two points labelled "A" and "E", starting with the first;
        ' _Verarbeite_Tastendruck keeps focus changes during the dialog from starting lookups.
        myfrmPunktmatrix.ReInit(Punkte, 2, True, True, True, New String() {"A", "E"}, 0, Berechnung.Typdefinitionen.Dateibeginn)
        myfrmPunktmatrix.ShowDialog()
        _Verarbeite_Tastendruck = False

        Dim punktArray As List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
        ' Closing without a selection returns to the first field and changes nothing.
        If punktArray.Count = 0 Then Me.DetailView1.SelectedItem = txtPNR_1 : Exit Sub

        If punktArray.Count >= 1 Then
            txtPNR_1.Value = punktArray(0).Punkt.Punktnummer : txtPNR_1.Tag = punktArray(0).ist_Altpunkt
            ' Raising OnLostFocus resolves each chosen point and shows its coordinates, as if the
            ' number had been typed.
            Me.txtPNR_1.OnLostFocus(Me.txtPNR_1, New Resco.Controls.DetailView.ItemEventArgs)
            Me.DetailView1.SelectedItem = txtPNR_2
        End If

        If punktArray.Count >= 2 Then
            txtPNR_2.Value = punktArray(1).Punkt.Punktnummer : txtPNR_2.Tag = punktArray(1).ist_Altpunkt
            Me.txtPNR_2.OnLostFocus(Me.txtPNR_2, New Resco.Controls.DetailView.ItemEventArgs)
            Me.DetailView1.SelectedItem = txtStreckeGemessen
            ' Berechnen runs again once both points are chosen, after the end point is resolved.
            Call Berechnen()
        End If
    End Sub

    Private Sub cmdPNR_2_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_2.Clicked
        Call Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        Dim Punktnummer_1 As String = Me.txtPNR_1.Value
        Dim Punktnummer_2 As String = Me.txtPNR_2.Value
        ' A start field holding a number, e.g. "1001", gives Startindex 1, so the matrix continues
        ' with the end point; empty, Nothing or "0" gives 0.
        Dim Startindex As Integer = If(Punktnummer_1 Is Nothing OrElse Punktnummer_1 = "0" OrElse Punktnummer_1 = String.Empty, 0, 1)
        Dim Punkt1_vorhanden As Boolean = If(Startindex = 0, False, True)
        myfrmPunktmatrix.ReInit(Punkte, 2, True, True, True, New String() {"A", "E"}, If(Punkt1_vorhanden = True, 1, 0), Berechnung.Typdefinitionen.Dateibeginn)
        If Punkt1_vorhanden = True Then
            ' The existing start point, and the end point if set, are preselected in the matrix
            ' and drawn before it opens.
            myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(Punktnummer_1)
            If Not Punktnummer_2 Is Nothing AndAlso Not Punktnummer_2 = "0" AndAlso Punktnummer_2 <> String.Empty Then
                myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(Punktnummer_2)
            End If
            myfrmPunktmatrix.picGrafik.CtrlPunktmatrix1.Punktwahl_neu_zeichnen(1)
        End If
        myfrmPunktmatrix.ShowDialog()
        Dim punktArray As List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
        ' A selection overwrites both fields, just as with cmdPNR_1.
        If punktArray.Count = 0 Then Me.DetailView1.SelectedItem = txtPNR_1 : Exit Sub
        If punktArray.Count >= 1 Then
            Me.txtPNR_1.Value = punktArray(0).Punkt.Punktnummer : Me.txtPNR_1.Tag = punktArray(0).ist_Altpunkt
            Me.txtPNR_1.OnLostFocus(Me.txtPNR_1, New Resco.Controls.DetailView.ItemEventArgs)
            Me.DetailView1.SelectedItem = Me.txtPNR_2
        End If

        If punktArray.Count >= 2 Then
            Me.txtPNR_2.Value = punktArray(1).Punkt.Punktnummer : Me.txtPNR_2.Tag = punktArray(1).ist_Altpunkt
            Me.txtPNR_2.OnLostFocus(Me.txtPNR_2, New Resco.Controls.DetailView.ItemEventArgs)
            Me.DetailView1.SelectedItem = txtStreckeGemessen
            Call Berechnen()
        End If
    End Sub

    '---------------------------
    Public Sub Initialisiere_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung, ByVal Automatik As Boolean, ByRef Infos_Ausgeben As Boolean)
        If Not Automatik Then Call Funktionen.Cursor_Waitcursor()
        _Bearbeiten_Modus = True
        _Berechnung_zum_Bearbeiten = Berechnung_zum_Bearbeiten
        Me.DetailView1.BackgroundImage = Image_Korrekturmodus
        Call Leeren()
        _Infos_ausgeben = Infos_Ausgeben
        Dim myBerechnungsschritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)
        If myBerechnungsschritte.Count > 0 Then
            Dim i As Integer
            For i = 0 To myBerechnungsschritte.Count - 1
                If myBerechnungsschritte(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Richtungswinkel_und_Entfernung Then
                    Me.txtPNR_1.Value = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                    Me.txtPNR_1.Tag = myBerechnungsschritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)
                    Me.txtPNR_1.OnLostFocus(Me.txtPNR_1, New Resco.Controls.DetailView.ItemEventArgs)
                    Me.txtPNR_2.Value = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)
                    Me.txtPNR_2.Tag = myBerechnungsschritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt)
                    Me.txtPNR_2.OnLostFocus(Me.txtPNR_2, New Resco.Controls.DetailView.ItemEventArgs)
                    Me.txtStreckeGemessen.Value = myBerechnungsschritte(i).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Strecke)
                End If
            Next
        End If
        ' OK is selected so the user only needs to confirm the loaded values.
        Me.DetailView1.SelectedItem = cmdOK
        ' In automatic runs the computation and message run right away, and the possibly cleared
        ' message flag goes back to the caller through the ByRef argument.
        If Automatik Then Berechnen(True) : Infos_Ausgeben = _Infos_ausgeben
        If Not Automatik Then Call Funktionen.Cursor_Default()
    End Sub

    '--------------------------------------------------------------------------------------------------------------
    Private Sub HeaderTitel_LabelClicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles HeaderTitel.LabelClicked
        ' Clicking the title label toggles saving; the setter updates the icons and beeps.
        Speichern_aktiv = Not Speichern_aktiv
    End Sub
    '----------------------------------------------
    Private Sub txtPNR_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_1.GotFocus, txtPNR_2.GotFocus
        'markiert den gesamten Text im PNR-Textfeld
        Dim iEditText As Resco.Controls.DetailView.ItemTextBox = sender
        ' Selecting the whole number lets the next keystroke replace it.
        If Not iEditText.Text Is Nothing AndAlso Not iEditText.Text = "" Then
            iEditText.SelectionStart = 0 : iEditText.SelectionLength = iEditText.Text.Length
        End If
    End Sub
    '--------------------------------------------------------
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' On portrait screens the headers move onto their own lines, get wider centred labels and
        ' may show up to 12 coordinate characters instead of 7.
        If Funktionen.ist_Hochformat_Bildschirm Then
            Me._XY_Maximale_Anzahl_Zeichen = 12
            cmdPNR_1.ItemWidth = 80
            txtPNR_1.ItemWidth = -1
            Item1_XY.NewLine = True
            Item1_XY.ItemWidth = 60
            Item1_XY.Visible = True
            Header1Pkt_Y.LabelAlignment = HorizontalAlignment.Center
            Header1Pkt_Y.LabelWidth = 85
            Header1Pkt_Y.ItemWidth = 90
            Header1Pkt_X.LabelAlignment = HorizontalAlignment.Center
            Header1Pkt_X.LabelWidth = 85
            Header1Pkt_X.ItemWidth = 90
            cmdPNR_2.ItemWidth = 80
            txtPNR_2.ItemWidth = -1
            Item2_XY.NewLine = True
            Item2_XY.ItemWidth = 60
            Item2_XY.Visible = True
            Header2Pkt_Y.LabelAlignment = HorizontalAlignment.Center
            Header2Pkt_Y.LabelWidth = 85
            Header2Pkt_Y.ItemWidth = 90
            Header2Pkt_X.LabelAlignment = HorizontalAlignment.Center
            Header2Pkt_X.LabelWidth = 85
            Header2Pkt_X.ItemWidth = 90
            txtStreckeGemessen.NewLine = True
            txtStreckeGemessen.LabelWidth = 65
            txtStreckeGemessen.ItemWidth += 65
            HeaderdSIst.NewLine = True
            HeaderdSIst.LabelWidth = lbdSErl.LabelWidth
        End If

        'Fügen Sie alle Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.

    End Sub

    ''' <summary>
    ''' Prepares the zoom view of the point matrix with the two entered numbers and one line from
    ''' "A" to "E", as the current field texts stand.
    ''' </summary>
    Public Sub Berechnungszoom_initialisieren()
        Dim PNR_Array As New List(Of String)
        PNR_Array.Add(txtPNR_1.Text)
        PNR_Array.Add(txtPNR_2.Text)
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        myfrmPunktmatrix.Berechnungszoom_initialisiere_Punkte(PNR_Array)
        Dim Linien_Array As New List(Of Punktmatrix.Linie)
        Linien_Array.Add(New Punktmatrix.Linie(txtPNR_1.Text, txtPNR_2.Text, "", "", "A", "E", Berechnungsschritt.mögliche_Punktcodes.Neubestimmung))
        myfrmPunktmatrix.Berechnungszoom_initialisiere_Linien(Linien_Array, Berechnung.Typdefinitionen.Richtungswinkel_und_Entfernung, Nothing)
    End Sub

    ''' <summary>
    ''' Leaving the measured distance recomputes so the deviation and its colour follow the new
    ''' value.
    ''' </summary>
    Private Sub txtStreckeGemessen_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtStreckeGemessen.LostFocus
        Call Berechnen()
    End Sub
End Class
