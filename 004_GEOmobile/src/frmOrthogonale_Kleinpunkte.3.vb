' Keyboard handling for a form whose DetailView1 has three pages (0 line, 1 new point, 2 staking
' out), plus the check run when the user leaves the new point number field. KeyDown handles
' navigation keys, function keys and focus rings among the buttons. KeyPress handles Escape,
' Enter, +/-, letter shortcuts and characters typed into point number fields. Both handlers skip
' input while _Auswahlhilfe_angezeigt is set, and both consume the one-shot
' DetailView1.Key_handled flag. Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche is reached
' from Down/Tab in KeyDown and from Enter in KeyPress when txtPNR_N is selected.
Option Strict Off
Option Explicit On
Imports NorbeTia.Basis
Imports Resco.Controls.DetailView

Partial Public Class frmOrthogonale_Kleinpunkte
	Inherits MideVo_Controls.Form

#Region "Funktionen"

	''' <summary>Wird bei der FormTaste gedrückt ausgelöst</summary>
	Public Sub frmOrthogonale_Kleinpunkte_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

		' While the selection help is open, every key is left to it.
		If _Auswahlhilfe_angezeigt Then Exit Sub

		' The flag is reset at the first check, so only a single handler call is skipped and the
		' next key is processed normally again.
		If DetailView1.Key_handled Then
			DetailView1.Key_handled = False
			Exit Sub
		End If

		' Keys that Bereinige_Keycode maps to the tab key, but that are not the real Tab, are
		' re-sent as a real Tab. Shift is passed on with the SendKeys "+" prefix, so the forward
		' and backward Tab branches below receive it as Keys.Tab.
		If e.KeyCode <> Keys.Tab Then
			If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
				'---Wenn die Tab-Taste weitergeleitet werden soll
				e.Handled = True
				Call Funktionen.SendKeys(IIf(e.Shift, "+", "") & "{TAB}")
				Exit Sub
			End If
		End If

		' On the new point page, Home and End run the left/right new point buttons. Inside an
		' input field they are left alone so they keep their caret meaning.
		If DetailView1.CurrentPageIndex = 1 Then
			If e.KeyCode = Keys.Home OrElse e.KeyCode = Keys.End Then
				' Single-line If...Else: either leave the key to the field, or consume it before
				' one of the two buttons runs.
				If DetailView_Eingabefeld_selektiert(DetailView1) Then Exit Sub Else e.Handled = True
				If e.KeyCode = Keys.Home Then Call cmdLinksNeu_Click(cmdLinksNeu, New System.EventArgs()) : Exit Sub
				If e.KeyCode = Keys.End Then Call cmdRechtsNeu_Click(cmdRechtsNeu, New System.EventArgs()) : Exit Sub
			End If
		End If

		' F6, F8, F9 and F10 each consume the key and end the handler, so no navigation code below
		' sees them.
		If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
			'---Menü anzeigen
			e.Handled = True
			Call Zeige_TelemetrieTachymeter_Menü(Me, False, False)
			Exit Sub
		ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F8 Then
			'Seite wechseln
			e.Handled = True
			' F8 and F9 call the same page-switch helper and differ only in the boolean argument.
			Detailview_Reiter_per_F_Taste_wechseln(DetailView1, False)
			Exit Sub
		ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F9 Then
			'Seite wechseln
			e.Handled = True
			Detailview_Reiter_per_F_Taste_wechseln(DetailView1, True)
			Exit Sub
		ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
			'---Neupunktseite anzeigen
			e.Handled = True
			' F10 runs the main action of the current page, but only while that page's button is
			' enabled.
			Select Case DetailView1.CurrentPageIndex
				Case 0 'Linie
					If cmdNeupunktseite.Enabled Then
						cmdNeupunktseite_Clicked(cmdNeupunktseite, New ItemEventArgs)
					End If
				Case 1 'Neupunkt
					If cmdHinzu.Enabled Then cmdHinzu_Click(cmdHinzu, New System.EventArgs())
				Case 2 'Absteckung
					If cmdAbsteckung_Übernehmen.Enabled Then
						cmdAbsteckung_Übernehmen_Click(cmdAbsteckung_Übernehmen, New System.EventArgs())
					End If
			End Select
			Exit Sub
		End If

		' KeyData includes modifiers, so this matches only a plain Tab without Shift. From a
		' distance field, Tab moves to its lateral field, which is enabled first so it can be
		' selected.
		If e.KeyData = Keys.Tab Then
			If DetailView1.Focused Then
				If DetailView1.SelectedItem Is txtMass_A Then
					txtMass_A_seitl.Enabled = True
					DetailView1.SelectedItem = txtMass_A_seitl
					txtMass_A_seitl.SetFocus()
					e.Handled = True
					Exit Sub
				ElseIf DetailView1.SelectedItem Is txtMass_E Then
					txtMass_E_seitl.Enabled = True
					DetailView1.SelectedItem = txtMass_E_seitl
					txtMass_E_seitl.SetFocus()
					e.Handled = True
					Exit Sub
				ElseIf DetailView1.SelectedItem Is txtPNR_A OrElse DetailView1.SelectedItem Is txtPNR_E OrElse DetailView1.SelectedItem Is txtPNR_N Then
					' The fourth argument is True only for the new point field when the point code
					' combobox is set to Neubestimmung.
					If DetailView1.SelectedItem Is txtPNR_N AndAlso Me.Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
						Call PNR_Vervollständigen(True, False, True, True)
					Else
						Call PNR_Vervollständigen(True, False, True, False)
					End If
				End If
			End If
		End If


		' Down, or Tab without Shift, moves forward.
		If e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then
			If DetailView1.Focused Then
				' While a combobox list is dropped down, Down stays with the list.
				If e.KeyCode = Keys.Down AndAlso Detailview_Combobox_selektiert(DetailView1) AndAlso DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
					Exit Sub
				Else
					e.Handled = True
				End If
				' Point number fields complete their content instead of calling Nächstes_Control.
				' The new point field also goes through the radius search check.
				If DetailView1.SelectedItem Is txtPNR_A OrElse DetailView1.SelectedItem Is txtPNR_E Then
					Call PNR_Vervollständigen(False, False, True, False)
				ElseIf DetailView1.SelectedItem Is txtPNR_N Then
					Call Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche()
				Else
					Call Nächstes_Control()
				End If
			ElseIf cmdHinzu.Focused OrElse cmdLinksNeu.Focused OrElse cmdRechtsNeu.Focused OrElse cmdLöschen.Focused Then
				If cmdHinzu.Focused Then
					'- Button hinzu
					cmdLöschen.Focus()
					e.Handled = True
				ElseIf cmdLinksNeu.Focused Then
					'-Button LinksNeu
					cmdRechtsNeu.Focus()
					e.Handled = True
				ElseIf cmdLöschen.Focused Then
					'- Button Löschen
					If cmbNeupunktArt.Visible Then
						cmbNeupunktArt.SetFocus()
					ElseIf txtLinie.Enabled Then
						txtLinie.SetFocus()
					Else
						txtPNR_N.SetFocus()
					End If
					e.Handled = True
				ElseIf cmdRechtsNeu.Focused Then
					'- Button RechtsNeu
					cmdHinzu.Focus()
					e.Handled = True
				End If
			ElseIf cmdAbsteckung_Übernehmen.Focused OrElse cmdAbsteckung_Abbrechen.Focused Then
				' Staking buttons cycle Übernehmen→Abbrechen→txtPNR_Absteckung. e.Handled is not
				' set here, so the key goes on to the later checks.
				If cmdAbsteckung_Übernehmen.Focused Then
					cmdAbsteckung_Abbrechen.Focus()
				ElseIf cmdAbsteckung_Abbrechen.Focused Then
					txtPNR_Absteckung.SetFocus()
				End If
			End If
			If e.Handled Then Exit Sub
		End If

		' Up, or Shift+Tab, moves backward and mirrors the forward block.
		If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
			If DetailView1.Focused Then
				If e.KeyCode = Keys.Up AndAlso Detailview_Combobox_selektiert(DetailView1) AndAlso DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
					Exit Sub
				Else
					e.Handled = True
				End If
				' From the first input of the page (cmbNeupunktArt, or txtLinie when the combobox
				' is hidden), backward focus wraps to the Löschen button.
				If DetailView1.SelectedItem Is cmbNeupunktArt OrElse (DetailView1.SelectedItem Is txtLinie AndAlso Not cmbNeupunktArt.Visible) Then
					cmdLöschen.Focus() : Exit Sub
				ElseIf DetailView1.SelectedItem Is txtPNR_A OrElse DetailView1.SelectedItem Is txtPNR_E OrElse DetailView1.SelectedItem Is txtPNR_N Then
					' A point number field is completed with all flags False before focus moves
					' back.
					Call PNR_Vervollständigen(False, False, False, False)
					Call Vorheriges_Control()
				Else
					Call Vorheriges_Control()
				End If
			ElseIf cmdHinzu.Focused OrElse cmdLinksNeu.Focused OrElse cmdRechtsNeu.Focused OrElse cmdLöschen.Focused Then
				If cmdHinzu.Focused Then
					'- Button hinzu
					cmdRechtsNeu.Focus()
					e.Handled = True
				ElseIf cmdLinksNeu.Focused Then
					'-Button LinksNeu 
					If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Absteckung Then
						txtPNR_N.SetFocus()
					Else
						cmbOA.SetFocus()
					End If
					e.Handled = True
				ElseIf cmdLöschen.Focused Then
					'- Button Löschen
					cmdHinzu.Focus()
					e.Handled = True
				ElseIf cmdRechtsNeu.Focused Then
					'- Button RechtsNeu
					cmdLinksNeu.Focus()
					e.Handled = True
				End If
			ElseIf cmdAbsteckung_Übernehmen.Focused OrElse cmdAbsteckung_Abbrechen.Focused Then
				If cmdAbsteckung_Übernehmen.Focused Then
					txtPNR_Absteckung.SetFocus()
				ElseIf cmdAbsteckung_Abbrechen.Focused Then
					cmdAbsteckung_Übernehmen.Focus()
				End If
			End If
			If e.Handled Then Exit Sub
		End If

		' Left and Right rotate focus around the four new point buttons. Right goes
		' Löschen→LinksNeu→RechtsNeu→Hinzu→Löschen, and Left goes the reverse way. SelectedItem is
		' cleared so no DetailView item looks selected while a button has focus.
		If e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Left Then
			If cmdHinzu.Focused OrElse cmdLinksNeu.Focused OrElse cmdRechtsNeu.Focused OrElse cmdLöschen.Focused Then
				e.Handled = True
				If e.KeyCode = Keys.Left Then
					'- nach links drehen
					If cmdLinksNeu.Focused Then
						cmdLöschen.Focus()
						DetailView1.SelectedItem = Nothing : Exit Sub
					ElseIf cmdRechtsNeu.Focused Then
						cmdLinksNeu.Focus()
						DetailView1.SelectedItem = Nothing : Exit Sub
					ElseIf cmdHinzu.Focused Then
						cmdRechtsNeu.Focus()
						DetailView1.SelectedItem = Nothing : Exit Sub
					ElseIf cmdLöschen.Focused Then
						cmdHinzu.Focus()
						DetailView1.SelectedItem = Nothing : Exit Sub
					End If
				Else
					'- nach rechts drehen
					If cmdLöschen.Focused Then
						cmdLinksNeu.Focus()
						DetailView1.SelectedItem = Nothing : Exit Sub
					ElseIf cmdHinzu.Focused Then
						cmdLöschen.Focus()
						DetailView1.SelectedItem = Nothing : Exit Sub
					ElseIf cmdRechtsNeu.Focused Then
						cmdHinzu.Focus()
						DetailView1.SelectedItem = Nothing : Exit Sub
					ElseIf cmdLinksNeu.Focus() Then
						'-Button LinksNeu
						cmdRechtsNeu.Focus()
						DetailView1.SelectedItem = Nothing : Exit Sub
					End If
				End If
			ElseIf cmdAbsteckung_Übernehmen.Focused OrElse cmdAbsteckung_Abbrechen.Focused Then
				If cmdAbsteckung_Übernehmen.Focused Then
					'- Nach links drehen
					cmdAbsteckung_Abbrechen.Focus()
				Else
					'- Nach rechts drehen
					cmdAbsteckung_Übernehmen.Focus()
				End If
			End If
		End If

		' F4 on a point number field opens that field's picker through its button handler.
		' txtPNR_Absteckung reuses cmdPNR_N_Clicked with its own button as sender. Any other item
		' opens the general selection help. F4 does not set e.Handled.
		If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F4 AndAlso DetailView1.Focused Then
			If DetailView1.SelectedItem Is txtPNR_A OrElse DetailView1.SelectedItem Is txtPNR_E OrElse DetailView1.SelectedItem Is txtPNR_N OrElse DetailView1.SelectedItem Is txtPNR_Absteckung Then
				If DetailView1.SelectedItem Is txtPNR_A Then
					Call cmdPNR_A_Clicked(cmdPNR_A, Nothing)
				ElseIf DetailView1.SelectedItem Is txtPNR_E Then
					Call cmdPNR_E_Clicked(cmdPNR_E, Nothing)
				ElseIf DetailView1.SelectedItem Is txtPNR_N Then
					Call cmdPNR_N_Clicked(cmdPNR_N, Nothing)
				Else
					Call cmdPNR_N_Clicked(cmdPNR_Absteckung, Nothing)
				End If
			Else
				Call Auswahlhilfe_anzeigen()
			End If
		End If

		' End outside an input field jumps to the action button of the current page. On page 0
		' this happens only while cmdNeupunktseite is enabled.
		If e.KeyCode = Keys.End Then
			If DetailView_Eingabefeld_selektiert(DetailView1) Then Exit Sub
			Select Case DetailView1.CurrentPageIndex
				Case 0
					If cmdNeupunktseite.Enabled Then cmdNeupunktseite.SetFocus()
				Case 1
					cmdHinzu.Focus()
				Case 2
					cmdAbsteckung_Übernehmen.Focus()
			End Select
			e.Handled = True
		End If

		' F1 shows the help file that belongs to the current page.
		If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
			e.Handled = True
			If DetailView1.CurrentPageIndex = 0 Then
				Call RTF_anzeigen("Orthogonale_Kleinpunkte_Linie.rtf", Me, Nothing)
			ElseIf DetailView1.CurrentPageIndex = 1 Then
				Call RTF_anzeigen("Orthogonale_Kleinpunkte_Neupunkte.rtf", Me, Nothing)
			ElseIf DetailView1.CurrentPageIndex = 2 Then
				Call RTF_anzeigen("Orthogonale_Kleinpunkte_Absteckung.rtf", Me, Nothing)
			End If
		End If

	End Sub

	''' <summary>Wird bei der FormTaste gedrückt ausgelöst</summary>
	Private Sub frmOrthogonale_Kleinpunkte_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

		If _Auswahlhilfe_angezeigt Then Exit Sub

		If DetailView1.Key_handled Then
			DetailView1.Key_handled = False
			Exit Sub
		End If

		' Escape sets _Verarbeite_Tastendruck only while it is being handled. Outside edit mode
		' and with no on-screen keyboard: on pages 0 and 1, the first Escape moves to txtPNR_A and
		' a second Escape there cancels the dialog; on page 2 Escape cancels the staking out. In
		' every other case it cancels the dialog at once.
		If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Escape) Then
			e.Handled = True
			_Verarbeite_Tastendruck = True
			If Not _Bearbeiten_Modus AndAlso INI_Werte.Bildschirmtastatur_anzeigen = INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine Then
				If DetailView1.CurrentPageIndex <> 2 Then
					If DetailView1.Focused Then
						If DetailView1.SelectedItem Is txtPNR_A OrElse (INI_Werte.Bildschirmtastatur_anzeigen <> INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine AndAlso DetailView1.SelectedItem Is Nothing) Then
							Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
						Else
							txtPNR_A.SetFocus()
						End If
					Else
						txtPNR_A.SetFocus()
					End If
				Else
					Call cmdAbsteckung_Abbrechen_Click(cmdAbsteckung_Abbrechen, New System.EventArgs())
				End If
			Else
				Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
			End If
			_Verarbeite_Tastendruck = False
		End If

		If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
			If DetailView1.Focused Then
				' On a closed combobox, Enter is left to the control. Otherwise it is consumed
				' here.
				If Detailview_Combobox_selektiert(DetailView1) AndAlso Not DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub
				e.Handled = True
				' Enter on an attribute field jumps to Hinzu. cmbNeupunktArt counts as an
				' attribute field only when a new point number other than empty or "0" has been
				' entered.
				If (DetailView1.SelectedItem Is cmbNeupunktArt AndAlso txtPNR_N.Text <> "0" AndAlso txtPNR_N.Text <> "") OrElse DetailView1.SelectedItem Is txtABM OrElse DetailView1.SelectedItem Is txtDES OrElse DetailView1.SelectedItem Is txtGST OrElse DetailView1.SelectedItem Is txtKST OrElse DetailView1.SelectedItem Is txtSY OrElse DetailView1.SelectedItem Is cmbOA Then
					DetailView1.SelectedItem = Nothing
					cmdHinzu.Focus()
				ElseIf DetailView1.SelectedItem Is txtPNR_A OrElse DetailView1.SelectedItem Is txtPNR_E OrElse DetailView1.SelectedItem Is txtPNR_Absteckung Then
					PNR_Vervollständigen(False, False, True, False)
				ElseIf DetailView1.SelectedItem Is txtPNR_N Then
					Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche()
				Else
					Nächstes_Control()
				End If
			End If
		End If

		' +/- in the new point field replaces its text with the incremented or decremented number.
		' The base is the PNR of the previous list entry, or 0 at position 0; '-' sets the second
		' argument. With _Position_aktuell = 3, _Neupunkte(2).PNR is the base. Exceptions are
		' swallowed, and the key is consumed either way.
		If e.KeyChar = "+" OrElse e.KeyChar = "-" Then
			If DetailView1.SelectedItem Is txtPNR_N Then
				Try
					If _Position_aktuell = 0 Then
						txtPNR_N.Text = PNR_Inkrement(0, e.KeyChar = "-", 0D)
					Else
						txtPNR_N.Text = PNR_Inkrement(_Neupunkte(_Position_aktuell - 1).PNR, e.KeyChar = "-", 0D)
					End If
					' Selecting the whole text means the next typed digit replaces the generated
					' number.
					Me.txtPNR_N.SelectionStart = 0
					Me.txtPNR_N.SelectionLength = 255
				Catch ex As Exception
				End Try
				e.Handled = True
			End If
		End If

		' 'n' or 'N' in any point number field calls completion with the second flag True instead
		' of being typed.
		If Char.ToLower(e.KeyChar) = "n"c Then
			If DetailView1.SelectedItem Is txtPNR_A OrElse DetailView1.SelectedItem Is txtPNR_E OrElse DetailView1.SelectedItem Is txtPNR_N OrElse DetailView1.SelectedItem Is txtPNR_Absteckung Then
				e.Handled = True
				Me.PNR_Vervollständigen(False, True, True, False)
			End If
		End If

		' 'Z' on the line page opens the new point page, even when typed into a field.
		If Me.DetailView1.Pages(0).IsCurrent AndAlso Char.ToLower(e.KeyChar) = Char.ToLower("Z"c) Then
			Call cmdNeupunktseite_Clicked(cmdNeupunktseite, New ItemEventArgs)
			e.Handled = True
			Exit Sub
		End If

		' Remaining characters for point number fields go to the shared input routine, which also
		' receives e.Handled.
		If DetailView1.SelectedItem Is txtPNR_A OrElse DetailView1.SelectedItem Is txtPNR_E OrElse DetailView1.SelectedItem Is txtPNR_N OrElse DetailView1.SelectedItem Is txtPNR_Absteckung Then
			PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView1.SelectedItem, e.Handled, True, False, False, 1)
		Else
			' When the culture uses a comma as decimal separator, a typed period is suppressed and
			' a comma is sent in its place.
			If e.KeyChar = "." AndAlso Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
				e.Handled = True
				Call Funktionen.SendKeys(",")
			End If
			' While one of the four buttons has focus, letters jump to attribute fields. Any
			' existing text is selected so typing replaces it.
			If Not DetailView1.Focused AndAlso (cmdHinzu.Focused OrElse cmdLinksNeu.Focused OrElse cmdRechtsNeu.Focused OrElse cmdLöschen.Focused) Then
				Select Case Char.ToLower(e.KeyChar)
					Case Char.ToLower("C"c)
						If cmbNeupunktArt.Visible Then DetailView1.SelectedItem = cmbNeupunktArt
					Case Char.ToLower("Y"c)
						DetailView1.SelectedItem = txtSY
						If txtSY.Text IsNot Nothing AndAlso txtSY.Text.Length > 0 Then
							txtSY.SelectionStart = 0
							txtSY.SelectionLength = txtSY.Text.Length
						End If
					Case Char.ToLower("M"c)
						DetailView1.SelectedItem = txtABM
						If txtABM.Text IsNot Nothing AndAlso txtABM.Text.Length > 0 Then
							txtABM.SelectionStart = 0
							txtABM.SelectionLength = txtABM.Text.Length
						End If
					Case Char.ToLower("T"c)
						DetailView1.SelectedItem = txtGST
						If txtGST.Text IsNot Nothing AndAlso txtGST.Text.Length > 0 Then
							txtGST.SelectionStart = 0
							txtGST.SelectionLength = txtGST.Text.Length
						End If
					Case Char.ToLower("K"c)
						DetailView1.SelectedItem = txtKST
						If txtKST.Text IsNot Nothing AndAlso txtKST.Text.Length > 0 Then
							txtKST.SelectionStart = 0
							txtKST.SelectionLength = txtKST.Text.Length
						End If
					Case Char.ToLower("D"c)
						DetailView1.SelectedItem = txtDES
						If txtDES.Text IsNot Nothing AndAlso txtDES.Text.Length > 0 Then
							txtDES.SelectionStart = 0
							txtDES.SelectionLength = txtDES.Text.Length
						End If
					Case Char.ToLower("A"c)
						DetailView1.SelectedItem = cmbOA
				End Select
			End If

		End If

	End Sub

	''' <summary>Prüft den Inhalt des Neupunktfeldes und vervollständigt ihn, falls er unvollständig ist. 
	''' Bei erfolgter Vervollständigung wird die Umkreissuche ausgeführt. Wird in der Umkreissuche 
	''' kein Punkt ausgewählt, wird die Vervollständigung wieder rückgängig gemacht.</summary>
	Private Sub Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche()

		' DetailView values are refreshed first, so the checks below read the current field
		' contents.
		Call Aktualisiere_Detailview_Werte(True)

		' Outside staking mode, an empty or "0" number starts a radius search around the current
		' new point's Y/X. Before that, the shown new point is written back to the list.
		If Me.Punktcode_in_Combobox <> Berechnungsschritt.mögliche_Punktcodes.Absteckung Then
			If (txtPNR_N.Text.Trim = "") OrElse txtPNR_N.Text.Trim = "0" Then
				Call Angezeigten_Neupunkt_in_Liste_aktualisieren(False, False)
				Dim neue_pnr As String
				neue_pnr = PNR_im_Umkreis_suchen_mit_Auswahldialog(Me._Neupunkte(Position_aktuell).Y, Me._Neupunkte(Position_aktuell).X, 0.0)
				If neue_pnr <> "" Then
					' A leading "N" or "A" is removed and recorded in txtPNR_N.Tag (True for "A",
					' False for "N"). For "A 17", Tag becomes True and the text "17". Without a
					' prefix, Tag keeps its previous value.
					If neue_pnr.StartsWith("N") OrElse neue_pnr.StartsWith("A") Then
						txtPNR_N.Tag = neue_pnr.StartsWith("A") 'Wenn tag eine Wert gesetzt wird, dann ist der Punkt ein Anderer und kein NP
						neue_pnr = neue_pnr.Substring(1).Trim
					End If
					txtPNR_N.Text = neue_pnr
					' The attribute fields are prefilled from the chosen point, and focus moves on
					' to Hinzu. If nothing was chosen, focus stays in the number field.
					PNR_Eigenschaftsfelder_vorbelegen(txtPNR_N.Value, txtPNR_N.Tag, txtSY, txtABM, cmbOA, txtGST, txtKST, txtDES)
					cmdHinzu.Focus()
				Else
					Call txtPNR_N.SetFocus()
				End If
			Else
				' An entered number is only completed, and no search is made.
				Call PNR_Vervollständigen(False, False, True, False)
			End If


		Else
			' In staking mode, a non-empty number other than "0" is copied to the staking field
			' and focus moves there.
			If txtPNR_N.Text <> "0" AndAlso txtPNR_N.Text <> "" Then
				txtPNR_Absteckung.Text = txtPNR_N.Text
				Call txtPNR_Absteckung.SetFocus()
			End If

		End If

	End Sub


#End Region

End Class
