' Partial form class for a coordinate transformation. It keeps parallel lists of source points,
' positions and heights (_Punkte_Ursprung, _Lagen_Ursprung, _Höhen_Ursprung), indexed like the
' rows of Grid_Paßpunkte, and a list of new points (_Neupunkte) that Punkte_neu_berechnen
' recomputes. Changing the source position status in cmbLST_alt checks every control point and new
' point for a position with that status. It then lets the user enter coordinates, drop the point,
' or cancel, and a snapshot lets a cancel restore everything.
' Initialisiere_zu_transformierende_Polarpunkte fills the same lists and grid from polar
' measurements, and two public helpers transform or adjust single coordinates.
Imports GEO_Mobile.Formeln
Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Tachymeter
Imports Resco.Controls.AdvancedList
Imports Resco.Controls.DetailView
Imports Resco.Controls.SmartGrid

Partial Public Class frmTransformation
	Inherits MideVo_Controls.Form

#Region "Formularvariable deklarieren"

#End Region

#Region "Konstanten für die Seitennavigation"

#End Region

#Region "Benutzerdefinierte Variablen"
#End Region

#Region "Formularlogik Events"

	Private Sub cmdPNR_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
	Handles cmdPNR_alt.Clicked, cmdPNR_neu.Clicked

		' The point-matrix dialog is disposed before each use, and a new one is created whenever
		' the reference is Nothing afterwards, so each click starts from a freshly initialised
		' dialog.
		Call Form_Dispose_x86(myfrmPunktmatrix)
		If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
		' The flag is held True only while the modal dialog is open and is reset as soon as
		' ShowDialog returns.
		_Verarbeite_Tastendruck = True
		myfrmPunktmatrix.ReInit(Punkte, 1, True, False, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)
		myfrmPunktmatrix.ShowDialog()
		_Verarbeite_Tastendruck = False
		Dim Gewählte_Punkte As List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte

		Dim new_Control As ItemTextBox_MideVo
		' One handler serves both buttons, and the sender decides whether the old or the new
		' point-number box receives the result.
		If sender Is cmdPNR_alt Then new_Control = txtPNR_alt Else new_Control = txtPNR_neu
		' The box is only filled when exactly one point was picked. With none or several picked,
		' focus just returns to the box unchanged.
		If Gewählte_Punkte.Count = 1 Then
			new_Control.Value = Gewählte_Punkte(0).Punkt.Punktnummer
			' Tag carries the picked point's ist_Altpunkt flag next to the number, and the manual
			' OnLostFocus call runs the box's usual leave processing for the new value.
			new_Control.Tag = Gewählte_Punkte(0).ist_Altpunkt
			new_Control.OnLostFocus(new_Control, New ItemEventArgs)
			DetailView1.Focus()
			DetailView1.SelectedItem = new_Control
			Nächstes_Control()
		Else
			DetailView1.Focus()
			DetailView1.SelectedItem = new_Control
		End If
	End Sub

	Private Sub cmbLST_alt_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
	Handles cmbLST_alt.GotFocus
		' Remembers the status text when the box is entered, so LostFocus can tell whether it
		' changed and can put it back on refusal.
		_zuletzt_gewählter_LST = cmbLST_alt.Text
	End Sub

	Private Sub cmbLST_alt_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
	Handles cmbLST_alt.LostFocus
		' Nothing is checked in edit mode, during code-driven changes, or when the text is the
		' same as on entry.
		If _Bearbeiten_Modus Then Exit Sub
		If _LST_Combobox_wird_per_Code_geändert Then Exit Sub
		If _zuletzt_gewählter_LST = cmbLST_alt.Text Then Exit Sub

		Dim Nb_Punkte_ohne_Lage_hat_noch_Lage As New List(Of Punkt)
		Dim Nb_Punkte_ohne_Lage As New List(Of Punkt)
		' First pass, which only counts. Only new points with Einzel_oder_Gruppe_SelectedIndex 0
		' are checked, looked up by their PNR_alt. Those with no position under the chosen status
		' go into Nb_Punkte_ohne_Lage.
		If _Neupunkte.Count > 0 Then
			Dim i As Integer
			Dim pt_NP_Ursprung As Punkt
			Dim pnr As String
			Dim Höhe_ermittelt As Höhe
			Dim Lage_ermittelt As Lage
			For i = 0 To _Neupunkte.Count - 1
				If _Neupunkte(i).Einzel_oder_Gruppe_SelectedIndex = 0 Then
					pnr = _Neupunkte(i).PNR_alt
					pt_NP_Ursprung = Ermittle_Punkt_zu_PNR(pnr, -1)
					If Not pt_NP_Ursprung Is Nothing Then
						Lage_ermittelt = Nothing
						Höhe_ermittelt = Nothing
						Call Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(pt_NP_Ursprung, Lage_ermittelt, _
						                                                        Höhe_ermittelt, cmbLST_alt.Text, _
						                                                        "", False, True, True)
						If Lage_ermittelt Is Nothing Then
							Nb_Punkte_ohne_Lage.Add(pt_NP_Ursprung)
						End If
					End If
				End If
			Next
		End If
		' Each control-point row is looked up by its column-1 point number. Rows whose point has
		' no position under the chosen status go into Nb_Punkte_ohne_Lage_hat_noch_Lage, the list
		' used for control points.
		If Grid_Paßpunkte.Rows.Count > 0 Then
			Dim i As Integer
			Dim pt_PP_Ursprung As Punkt
			Dim pnr As String
			Dim Höhe_ermittelt As Höhe
			Dim Lage_ermittelt As Lage
			For i = 0 To Grid_Paßpunkte.Rows.Count - 1
				pnr = Grid_Paßpunkte.Rows(i).StringData(1)
				pt_PP_Ursprung = Ermittle_Punkt_zu_PNR(pnr, -1)
				If Not pt_PP_Ursprung Is Nothing Then
					Lage_ermittelt = Nothing
					Höhe_ermittelt = Nothing
					Call Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(pt_PP_Ursprung, Lage_ermittelt, _
					                                                        Höhe_ermittelt, cmbLST_alt.Text, _
					                                                        "", False, True, True)
					If Lage_ermittelt Is Nothing Then Nb_Punkte_ohne_Lage_hat_noch_Lage.Add(pt_PP_Ursprung)
				End If
			Next
		End If

		If Nb_Punkte_ohne_Lage_hat_noch_Lage.Count > 0 OrElse Nb_Punkte_ohne_Lage.Count > 0 Then
			'Punkt hat keine Lage mit gewähltem LST vorhanden
			Dim Meldung As String = ""
			' The message joins both counts. For example, one control point and three new points
			' give "Bei einem Paßpunkt und 3 Neupunkten".
			If Nb_Punkte_ohne_Lage_hat_noch_Lage.Count > 0 Then
				If Nb_Punkte_ohne_Lage_hat_noch_Lage.Count = 1 Then
					Meldung = "Bei einem Paßpunkt"
				Else
					Meldung = _
					"Bei " & CStr(Nb_Punkte_ohne_Lage_hat_noch_Lage.Count) & " Paßpunkten"
				End If
			End If
			If Nb_Punkte_ohne_Lage.Count > 0 Then
				If Meldung = "" Then
					Meldung &= "Bei"
				Else
					Meldung &= " und"
				End If
				If Nb_Punkte_ohne_Lage.Count = 1 Then
					Meldung &= " einem Neupunkt"
				Else
					Meldung &= " " & CStr(Nb_Punkte_ohne_Lage.Count) & " Neupunkten"
				End If
			End If

			Dim Antwort As MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen( _
			Meldung & Environment.NewLine & _
			" ist keine Lage mit dem gewählten LST " & _
			cmbLST_alt.Text & " vorhanden!" & Environment.NewLine & Environment.NewLine & _
			"Trotzdem LST wechseln?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, _
			CType(-1, MessageBoxDefaultButton))

			' Declining here restores the previous status before any list or grid entry has been
			' touched, so nothing else needs undoing.
			If Antwort = MsgBoxResult.No Then
				cmbLST_alt.SelectedItem = _zuletzt_gewählter_LST
				Exit Sub
			End If
		End If

		' Kept so that cancelling a prompt below can put the control-point data back.
		Dim alte_Punkte_Ursprung As New List(Of Punkt)(_Punkte_Ursprung)
		' Copies of the lists and of the column-1 grid numbers are taken before the passes below,
		' because those passes overwrite entries in place by index.
		Dim alte_Lagen_Ursprung As New List(Of Lage)(_Lagen_Ursprung)
		Dim alte_Höhen_Ursprung As New List(Of Höhe)(_Höhen_Ursprung)
		Dim alte_PNR_Paßpunkte As New List(Of String)
		For j As Integer = 0 To Grid_Paßpunkte.Rows.Count - 1
			alte_PNR_Paßpunkte.Add(Grid_Paßpunkte.Rows(j).StringData(1))
		Next

		' Second pass over the control points, run only when at least one lacks a position. Each
		' row's three source entries are cleared and then refilled, which assumes list index i
		' matches grid row i.
		If Nb_Punkte_ohne_Lage_hat_noch_Lage.Count > 0 AndAlso _
		Grid_Paßpunkte.Rows.Count > 0 Then

			'Punkte existieren, haben aber keine Lage mit dem gewählten LST
			For i As Integer = 0 To Grid_Paßpunkte.Rows.Count - 1
				_Punkte_Ursprung(i) = Nothing
				_Lagen_Ursprung(i) = Nothing
				_Höhen_Ursprung(i) = Nothing

				Dim pt_PP_Ursprung As Punkt
				Dim pnr As String
				Dim Höhe_ermittelt As Höhe
				Dim Lage_ermittelt As Lage

				pnr = Grid_Paßpunkte.Rows(i).StringData(1)
				pt_PP_Ursprung = Ermittle_Punkt_zu_PNR(pnr, -1)

				If Not pt_PP_Ursprung Is Nothing Then
					Lage_ermittelt = Nothing
					Höhe_ermittelt = Nothing
					Call Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(pt_PP_Ursprung, Lage_ermittelt, _
					                                                        Höhe_ermittelt, cmbLST_alt.Text, _
					                                                        "", False, True, True)

					' The user chooses per point: enter coordinates, cancel the whole status
					' change, or remove the control point.
					If Lage_ermittelt Is Nothing Then
						'Paßpunkt hat keine Lage mit gewähltem LST vorhanden
						Dim Optionen_PP(2) As String
						Optionen_PP(0) = "Koordinaten eingeben"
						Optionen_PP(1) = "Abbrechen"
						Optionen_PP(2) = "Paßpunkt entfernen"

						Dim Antwort_PP As Object = _
						Messagebox_mit_Auswahlliste_anzeigen("Paßpunkt " & pnr & ": LST " & cmbLST_alt.Text & " nicht vorhanden!", 0, Optionen_PP, 1)
						Select Case Antwort_PP
							Case 0 'Paßpunktlage erfassen
								' A blank point carrying only the number and the chosen status is
								' edited in the dialog. On OK, the entered position is appended to
								' the real point, the point is updated globally, and it becomes
								' the row's source.
								Dim pt_unvollständig As New Punkt
								pt_unvollständig.Punktnummer = pnr
								pt_unvollständig.Lagen(0).Lagestatus = cmbLST_alt.Text
								If pt_unvollständig.Höhen.Count > 0 Then
									pt_unvollständig.Höhen(0).Höhenstatus = Globale_Objekte.Parameter.HST
								End If
								myfrmPunktBearbeitung.ReInit(pt_unvollständig, 1, Nothing, False, False)
								If myfrmPunktBearbeitung.ShowDialog() = Windows.Forms.DialogResult.OK Then
									Dim neue_Lage As Lage = myfrmPunktBearbeitung.EinzelLage_aus_Dialog
									pt_PP_Ursprung.Lagen.Add(neue_Lage)
									Lage_ermittelt = neue_Lage
									Call Punkt_Global_aktualisieren(pt_PP_Ursprung, False, False, -1)
									_Punkte_Ursprung(i) = pt_PP_Ursprung
									_Lagen_Ursprung(i) = Lage_ermittelt
									_Höhen_Ursprung(i) = Höhe_ermittelt
								Else
									' Cancelling the coordinate dialog for a control point only
									' sets the row's number to "0". The row stays, so later row
									' indices and list indices remain aligned.
									Grid_Paßpunkte.Rows(i).StringData(1) = "0"
								End If

							Case 1 'Abbrechen
								' Cancel restores the snapshot lists, grid numbers and previous
								' status and leaves, so a partly processed loop leaves no trace.
								Call Paßpunkte_zurücksetzen(alte_Punkte_Ursprung, alte_Lagen_Ursprung, alte_Höhen_Ursprung, alte_PNR_Paßpunkte)
								cmbLST_alt.SelectedItem = _zuletzt_gewählter_LST

								Grid_Paßpunkte.Refresh()
								DetailView1.Focus()
								DetailView1.SelectedItem = cmbLST_alt
								Exit Sub

							Case 2 'Paßpunkt entfernen
								Grid_Paßpunkte.Rows(i).StringData(1) = "0"

						End Select 'Antwort_PP
					Else
						_Punkte_Ursprung(i) = pt_PP_Ursprung
						_Lagen_Ursprung(i) = Lage_ermittelt
						_Höhen_Ursprung(i) = Höhe_ermittelt

					End If
				Else
					' A point number that no longer resolves to a point is handled like a removal.
					Grid_Paßpunkte.Rows(i).StringData(1) = "0"
				End If
			Next

			Grid_Paßpunkte.Refresh()

		End If

		Dim Neupunktindexliste_löschen As New List(Of Integer)

		' Pass over the new points, using the same selection rule as the first pass. Unlike the
		' control-point case, cancelling the coordinate dialog here aborts the whole status
		' change.
		If Nb_Punkte_ohne_Lage.Count > 0 AndAlso _Neupunkte.Count > 0 Then
			Dim i As Integer
			Dim pt_NP_Ursprung As Punkt
			Dim pnr As String
			Dim Höhe_ermittelt As Höhe
			Dim Lage_ermittelt As Lage
			For i = 0 To _Neupunkte.Count - 1
				If _Neupunkte(i).Einzel_oder_Gruppe_SelectedIndex = 0 Then
					pnr = _Neupunkte(i).PNR_alt
					pt_NP_Ursprung = Ermittle_Punkt_zu_PNR(pnr, -1)
					If Not pt_NP_Ursprung Is Nothing Then
						Lage_ermittelt = Nothing
						Höhe_ermittelt = Nothing
						Call Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(pt_NP_Ursprung, Lage_ermittelt, _
						                                                        Höhe_ermittelt, cmbLST_alt.Text, _
						                                                        "", False, True, True)
						If Lage_ermittelt Is Nothing Then
							'Neupunkt hat keine Lage mit gewähltem LST vorhanden
							Dim Optionen_PP(2) As String
							Optionen_PP(0) = "Koordinaten eingeben"
							Optionen_PP(1) = "Abbrechen"
							Optionen_PP(2) = "Berechnung entfernen"

							Dim Antwort_PP As Object = _
							Messagebox_mit_Auswahlliste_anzeigen("Ursprungspunkt " & pnr & ": LST " & _
							cmbLST_alt.Text & " nicht vorhanden!", 0, Optionen_PP, 1)

							Select Case Antwort_PP
								Case 0 'Lage erfassen
									Dim pt_unvollständig As New Punkt
									pt_unvollständig.Punktnummer = pnr
									pt_unvollständig.Lagen(0).Lagestatus = cmbLST_alt.Text
									If pt_unvollständig.Höhen.Count > 0 Then
										pt_unvollständig.Höhen(0).Höhenstatus = Globale_Objekte.Parameter.HST
									End If
									myfrmPunktBearbeitung.ReInit(pt_unvollständig, 1, Nothing, False, False)
									If myfrmPunktBearbeitung.ShowDialog() = Windows.Forms.DialogResult.OK Then
										Dim neue_Lage As Lage = myfrmPunktBearbeitung.EinzelLage_aus_Dialog
										pt_NP_Ursprung.Lagen.Add(neue_Lage)
										Lage_ermittelt = neue_Lage
										Call Punkt_Global_aktualisieren(pt_NP_Ursprung, False, False, -1)
									Else
										Call Paßpunkte_zurücksetzen(alte_Punkte_Ursprung, alte_Lagen_Ursprung, alte_Höhen_Ursprung, alte_PNR_Paßpunkte)
										cmbLST_alt.SelectedItem = _zuletzt_gewählter_LST
										DetailView1.Focus()
										DetailView1.SelectedItem = cmbLST_alt
										Exit Sub
									End If


								Case 1 'Abbrechen
									Call Paßpunkte_zurücksetzen(alte_Punkte_Ursprung, alte_Lagen_Ursprung, alte_Höhen_Ursprung, alte_PNR_Paßpunkte)
									cmbLST_alt.SelectedItem = _zuletzt_gewählter_LST
									DetailView1.Focus()
									DetailView1.SelectedItem = cmbLST_alt
									Exit Sub

								' Removal is only recorded here, so indices stay valid while the
								' loop is still running.
								Case 2 'Berechnung entfernen
									'Index merken
									Neupunktindexliste_löschen.Add(i)

							End Select 'Antwort_PP
						End If
					End If
				End If
			Next
		End If

		' The marked new points are removed and the points recomputed only when control points
		' exist. Otherwise focus simply moves to the page-switch button.
		If _Paßpunkte.AnzPP > 0 Then
			If Neupunktindexliste_löschen.Count > 0 AndAlso _Neupunkte.Count > 0 Then
				Dim i As Integer

				' Removing from the end keeps pending indices valid. With five entries and marks
				' {1, 3}, index 3 goes first, then index 1.
				For i = _Neupunkte.Count - 1 To 0 Step -1
					If Neupunktindexliste_löschen.Contains(i) Then
						_Neupunkte.RemoveAt(i)
					End If
				Next
			End If
			' The list is never left empty. An empty list gets one fresh Neupunkt at position 0,
			' and otherwise the last entry becomes current.
			If _Neupunkte.Count = 0 Then
				_Neupunkte.Add(New Neupunkt)
				Position_aktuell = 0
			Else
				Position_aktuell = _Neupunkte.Count - 1
			End If
			Punkte_neu_berechnen()

			DetailView1.Focus()
			DetailView1.SelectedItem = cmdTransformation

		Else
			DetailView1.Focus()
			DetailView1.SelectedItem = cmdSeiteWechseln

		End If

		' The new status becomes the baseline only after every check and prompt has been accepted.
		_zuletzt_gewählter_LST = cmbLST_alt.Text

	End Sub

	Private Sub cmbRestklaffenVerteilen_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
	Handles cmbRestklaffenVerteilen.Changed

		Punkte_neu_berechnen()

	End Sub

#End Region


#Region " Öffentliche Eigenschaften "


	Public Sub Initialisiere_zu_transformierende_Polarpunkte( _
	ByVal Polarpunkte As List(Of Polarpunkt), _
	ByVal Restklaffen_verteilen As Boolean, ByVal Maßstab As Double, ByVal PNR_Liste_Aktiv_aus_Berechnung As List(Of String), ByVal ist_Bearbeitenmodus_Automatik As Boolean, ByVal Standpunktnummer As String, ByVal Standpunkthöhe As Double, ByVal mit_Höhenberechnung As Boolean)

		' Scaling and clearing come before any state is set, so the lists and grid below start
		' empty.
		Call Skalieren(Me, 0, 0)
		Call Leeren()

		_Polarpunkt_Transformation = True
		_Polarpunkt_Transformation_Standpunktnummer = Standpunktnummer
		_ist_Bearbeitenmodus_Automatik = ist_Bearbeitenmodus_Automatik
		_Polarpunkte_Punktcodes.Clear()
		_Polarpunkte_Punktcodes.TrimExcess()
		_Polarpunkte_Höhenanschluss.Clear()
		_Polarpunkte_Höhenanschluss.TrimExcess()

		_Polarpunkte = Polarpunkte
		_Standpunkthöhe = Standpunkthöhe

		_Polar_mit_Höhenberechnung = mit_Höhenberechnung

		' The special transformation status is appended to the status box and selected as the last
		' entry.
		cmbLST_alt.Add(LST_Polarpunkt_Transformation)
		cmbLST_alt.SelectedIndex = cmbLST_alt.Items.Length - 1


		' Index 0 stands for distributing residuals and index 1 for not distributing them.
		cmbRestklaffenVerteilen.SelectedIndex = (If(Restklaffen_verteilen, 0, 1))


		If cmbMaßstab.Items.Length > 1 Then
			' A scale of exactly 1 selects index 0 and any other value selects index 1. The choice
			' is skipped when the box has only one entry.
			cmbMaßstab.SelectedIndex = If(Maßstab = 1, 0, 1)
		End If

		If Polarpunkte.Count > 0 Then

			Dim i As Integer
			For i = 0 To Polarpunkte.Count - 1
				' Only connection points (YXZ, YX, Z) are used. Every other point code is ignored.
				Select Case Polarpunkte(i).Punktcode_SelectedIndex
					Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, _
					     Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, _
					     Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z

					    'Anschlußpunkt
					    If Polarpunkte(i).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z _
						 AndAlso Not Polarpunkte(i).Bemerkung Is Nothing AndAlso Polarpunkte(i).Bemerkung.ToUpper.Contains("HP=") Then
						    ' A height-only connection point whose remark contains "HP="
						    ' (case-insensitive) is kept apart in _Polarpunkte_Höhenanschluss and
						    ' gets no grid row.
						    _Polarpunkte_Höhenanschluss.Add(Polarpunkte(i))
					    Else

						    ' Builds the source point from the measurement. A height-only point
						    ' gets X = Y = 0, and a position-only (YX) point gets height 0.
						    Dim NB As New Punkt
						    NB.Punktnummer = Polarpunkte(i).PNR.Trim
						    NB.Lagen(0).Lagestatus = LST_Polarpunkt_Transformation
						    NB.Lagen(0).ist_Alt_Lage = Polarpunkte(i).Ziel_ALT_Koordinaten
						    If Polarpunkte(i).Punktcode_SelectedIndex <> Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z Then
							    NB.Lagen(0).X = Polarpunkte(i).X_Koordinate
							    NB.Lagen(0).Y = Polarpunkte(i).Y_Koordinate
						    Else
							    NB.Lagen(0).X = 0
							    NB.Lagen(0).Y = 0
						    End If
						    If NB.Höhen.Count = 0 Then
							    NB.Höhen.Add(New Höhe)
						    End If

						    NB.Höhen(0).Höhenstatus = Globale_Objekte.Parameter.HST
						    If Polarpunkte(i).Punktcode_SelectedIndex <> Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX Then
							    NB.Höhen(0).ci = Polarpunkte(i).Z_Koordinate
						    Else
							    NB.Höhen(0).ci = 0
						    End If
						    ' The same Lage and Höhe objects are added as both source and target,
						    ' so they are one shared instance and not two copies.
						    _Punkte_Ursprung.Add(NB)
						    _Lagen_Ursprung.Add(NB.Lagen(0))
						    _Lagen_Ziel.Add(NB.Lagen(0))
						    _Höhen_Ursprung.Add(NB.Höhen(0))
						    _Höhen_Ziel.Add(NB.Höhen(0)) 'höhenmäßig vorerst unverändert

						    ' The target is the existing point with the same number. When it
						    ' exists and its remark contains "HP=", the remark is stored in its
						    ' Tag.
						    Dim NB_Ziel As Punkt = Ermittle_Punkt_zu_PNR(Polarpunkte(i).PNR, -1)
						    If Not NB_Ziel Is Nothing Then
							    'vorhandenen Punkt verschieben
							    If Not Polarpunkte(i).Bemerkung Is Nothing AndAlso Polarpunkte(i).Bemerkung.ToUpper.Contains("HP=") Then
								    NB_Ziel.Tag = Polarpunkte(i).Bemerkung
							    End If
							    _Punkte_Ziel.Add(NB_Ziel)
							    _ist_Altpunkt_Ziel.Add(Polarpunkte(i).Ziel_ALT_Koordinaten)
						    Else
							    'Die Berechnung kann jedoch gemäß bestehender Tabelle nur stattfinden, wenn es einen Ziel-Punkt bereits gibt. Anderenfalls wird die Objektvariable geleert.
							    _Punkte_Ursprung.RemoveAt(_Punkte_Ursprung.Count - 1)
							    ' All five lists lose their last entry together, so index i still
							    ' refers to the same control point in each list.
							    _Lagen_Ursprung.RemoveAt(_Lagen_Ursprung.Count - 1)
							    _Lagen_Ziel.RemoveAt(_Lagen_Ziel.Count - 1)
							    _Höhen_Ursprung.RemoveAt(_Höhen_Ursprung.Count - 1)
							    _Höhen_Ziel.RemoveAt(_Höhen_Ziel.Count - 1)
						    End If

						    If Not NB_Ziel Is Nothing Then
							    ' The row holds the running number, source number, target number
							    ' and True for active. The number and Boolean are converted to
							    ' strings by the array initialiser.
							    Dim NeueZeile As New Resco.Controls.SmartGrid.Row
							    Dim werte() As String = _
							    New String() {Grid_Paßpunkte.Rows.Count + 1, NB.Punktnummer, NB_Ziel.Punktnummer, True}
							    NeueZeile.StringData = werte


							    NeueZeile.Height = Grid_Paßpunkte.EditingTextBox.Height
							    Grid_Paßpunkte.Rows.Add(NeueZeile)
							    ' Point codes are recorded only for rows that were actually added,
							    ' so this list stays aligned with the grid rows.
							    _Polarpunkte_Punktcodes.Add(Polarpunkte(i).Punktcode_SelectedIndex)
						    End If
					    End If
					Case Else
				End Select
			Next 'i

			'AktivItem_aus_Berechennung
			If PNR_Liste_Aktiv_aus_Berechnung.Count > 0 Then
				' Active flags come from the calculation list by row position, where "1" gives
				' "True" and anything else "False". Rows beyond the list default to "True", so
				' with {"1","0"} and three rows the result is True, False, True.
				Dim RowIndex As Integer
				For RowIndex = 0 To Grid_Paßpunkte.Rows.Count - 1
					If RowIndex <= PNR_Liste_Aktiv_aus_Berechnung.Count - 1 Then
						Grid_Paßpunkte.Rows(RowIndex)(3) = If(PNR_Liste_Aktiv_aus_Berechnung(RowIndex) = "1", "True", "False")
					Else
						Grid_Paßpunkte.Rows(RowIndex)(3) = "True"
					End If
				Next
			End If

			Grid_Paßpunkte.FullRowSelect = True
			Grid_Paßpunkte.Columns(1).EditMode = CType(0, Resco.Controls.SmartGrid.EditMode)
			Grid_Paßpunkte.Columns(2).EditMode = CType(0, Resco.Controls.SmartGrid.EditMode)
			Grid_Paßpunkte.Refresh()
		End If

		DetailView1.Pages(1).Show()

		' The second page is shown and calculated. Focus goes to the first result cell if there
		' are results, otherwise to the transformation button.
		Berechnen()

		If Grid_Ergebnisse.Rows.Count > 0 Then
			Grid_Ergebnisse.Focus()
			Grid_Ergebnisse.ActivateCell(0, 0)
		Else
			cmdTransformation.SetFocus()
		End If
		ItemPageBreak3.Visible = False

	End Sub

	Public Sub Transformiere_Einzelpunkt(ByRef X As Double, ByRef Y As Double, ByRef Z As Double)

		' With at least two counted control points, the coordinates are transformed in place.
		' TrafoNeu takes Y before X.
		If Anzahl_Passpunkte(True) >= 2 Then
			_Berechnung.TrafoNeu(Y, X, Z, _Paßpunkte.RestVert, _Paßpunkte, True)
		Else
			' With fewer than two control points, no transformation is applied, and each
			' coordinate is only passed through fns.
			Y = Global.NorbeTia.Basis.Funktionen.fns(Y)
			X = Global.NorbeTia.Basis.Funktionen.fns(X)
			Z = Global.NorbeTia.Basis.Funktionen.fns(Z)
		End If

	End Sub

	Public Sub Restklaffen_anbringen_Einzelpunkt(ByRef X As Double, ByRef Y As Double _
	, Optional ByVal nVorzeichen As Integer = 1)

		' Residuals are applied only when distribution is switched on and at least three counted
		' control points exist. Otherwise X and Y are left unchanged.
		If _
		Restklaffen_verteilen _
		AndAlso _
		Anzahl_Passpunkte(True) >= 3 Then
			Polarpunktberechnung_MideVo.TrafoRestVert(_Paßpunkte, Y, X, nVorzeichen)
		End If

	End Sub

#End Region


#Region " Formularlogik Tasten "

	Private Sub cmdHinzu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
	Handles _
	cmdRechtsNeu.KeyDown, cmdLinksNeu.KeyDown, cmdLöschen.KeyDown, cmdHinzu.KeyDown

		If e.Alt Then
			With e
				.Handled = True
				' With Alt held, the key code is turned into a lower-case character that selects
				' the detail-view page, and the key is marked handled.
				Dim Taste As String = ChrW(e.KeyValue).ToString.ToLower
				Call Detailview_Reiter_per_Tastendruck_wechseln(DetailView1, Taste)
			End With
		End If

	End Sub

#End Region




	Private Sub SmartGrid_EndEdit(ByRef Grid As Resco.Controls.SmartGrid.SmartGrid)
		' The active row is saved before EndEdit and set again afterwards, so ending an edit
		' leaves the same row active.
		Dim myActiveRowIndex As Integer = Grid.ActiveRowIndex
		Grid.EndEdit()
		Grid.ActiveRowIndex = myActiveRowIndex
	End Sub

	Private Sub Paßpunkte_zurücksetzen(ByVal Punkte_alt As List(Of Punkt), ByVal Lagen_alt As List(Of Lage), _
	ByVal Höhen_alt As List(Of Höhe), ByVal PNR_alt As List(Of String))
		' Puts the source lists and the grid point numbers back to the given state.
		For j As Integer = 0 To Punkte_alt.Count - 1
			' Entries are written back by index, so the target lists and grid must have at least
			' as many entries as the snapshots.
			_Punkte_Ursprung(j) = Punkte_alt(j)
		Next
		For j As Integer = 0 To Lagen_alt.Count - 1
			_Lagen_Ursprung(j) = Lagen_alt(j)
		Next
		For j As Integer = 0 To Höhen_alt.Count - 1
			_Höhen_Ursprung(j) = Höhen_alt(j)
		Next
		For j As Integer = 0 To PNR_alt.Count - 1
			Grid_Paßpunkte.Rows(j).StringData(1) = PNR_alt(j)
		Next
		Grid_Paßpunkte.Refresh()
	End Sub

#Region " Pagebreakdetails "

	Private Sub Seite1_dirty(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
	Handles cmbLST_alt.Changed
	End Sub

	Private Sub HeaderTitel_LabelClicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
	Handles HeaderTitel.LabelClicked, HeaderTitel2.LabelClicked, HeaderTitel3.LabelClicked, HeaderTitelB.LabelClicked _
	, HeaderTitel2B.LabelClicked

		' A click on any of the five header labels toggles Speichern_aktiv.
		Speichern_aktiv = Not Speichern_aktiv
	End Sub

	Private Sub txtPNR_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
	Handles txtPNR_alt.GotFocus, txtPNR_neu.GotFocus
		Dim txt As ItemTextBox = CType(sender, ItemTextBox)
		' Selecting the whole text lets typing replace the number. An empty or Nothing text is
		' left alone.
		If Not txt.Text Is Nothing AndAlso Not txt.Text = "" Then
			txt.SelectionStart = 0
			txt.SelectionLength = txt.Text.Length
		End If
		' Only the old-point box resets the change flag when it is entered.
		If sender Is txtPNR_alt Then _txt_PNR_alt_geändert = False
	End Sub

	Private Sub cmdTitel3B_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
	Handles cmdTitel3B.Clicked

		' The displayed values are stored before the navigation dialog opens, so the list it shows
		' is current.
		Call Aktualisiere_Detailview_Werte(True)
		Dim result As Integer = _
		Messwerte_Punktnavigation_Dialog(Position_aktuell + 1, _Neupunkte.Count, Punkte_in_aktueller_Berechnung, True)
		' The dialog works with 1-based positions. When another position is returned, the shown
		' point is saved and result - 1 becomes the 0-based current position.
		If result <> Position_aktuell + 1 Then
			Call Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
			Position_aktuell = result - 1
			Call Aktuellen_Neupunkt_anzeigen()
		End If
		cmdHinzu.Focus()
		' DoEvents processes pending messages so the focus change takes effect before the handler
		' returns.
		Application.DoEvents()

	End Sub

	Private Function Punkte_in_aktueller_Berechnung() As List(Of ctrlPunktnavigation.PNR_Suche_Daten)
		' Builds one entry per point number of each new point, using the new point's 1-based
		' position as Index. A new point with three numbers gives three entries sharing one Index.
		Punkte_in_aktueller_Berechnung = New List(Of ctrlPunktnavigation.PNR_Suche_Daten)
		Dim i As Integer
		For i = 0 To _Neupunkte.Count - 1
			Dim NP_PNR_Liste As List(Of String) = _Neupunkte(i).PNR_Liste
			Dim PNR_Suche_Daten As ctrlPunktnavigation.PNR_Suche_Daten
			For Each PNR As String In NP_PNR_Liste
				PNR_Suche_Daten = New ctrlPunktnavigation.PNR_Suche_Daten
				PNR_Suche_Daten.PNR = PNR
				PNR_Suche_Daten.Index = i + 1
				Dim Punktcode As Berechnungsschritt.mögliche_Punktcodes
				' For the current position, the code is read from the combo box, because edits
				' there may not yet be stored in _Neupunkte.
				If i = Position_aktuell Then
					'da derzeit angezeigter Punkt im Detailview stehn könnte, muß hier dessen Punktcode aus der ComboBox ausgelesen werden
					Punktcode = Punktcode_in_Combobox
				Else
					Punktcode = _Neupunkte(i).Punktcode
				End If
				' Only three codes get a label. For any other code the entry's Punktcode is left
				' as created.
				Select Case Punktcode
					Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
						PNR_Suche_Daten.Punktcode = "Neubestimmung"
					Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
						PNR_Suche_Daten.Punktcode = "Ignorieren"
					Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
						PNR_Suche_Daten.Punktcode = "Kontrolle"
				End Select
				Punkte_in_aktueller_Berechnung.Add(PNR_Suche_Daten)
			Next PNR
		Next i
	End Function

	Private Sub Grid_Paßpunkte_TextBoxEdit(ByVal sender As Object, ByVal e As Resco.Controls.SmartGrid.TextBoxEditEventArgs) _
	Handles Grid_Paßpunkte.TextBoxEdit
		Grid_Paßpunkte.EditingTextBox.SelectionStart = 0
		Grid_Paßpunkte.EditingTextBox.SelectionLength = Grid_Paßpunkte.EditingTextBox.TextLength
	End Sub

	Private Property Punktcode_in_Combobox() As Berechnungsschritt.mögliche_Punktcodes
		Get
			' The mapping depends on whether control points are offered. With the option, 0, 1 and
			' 2 mean new determination, control point and ignore. Without it, 1 means ignore. Any
			' other index counts as new determination.
			If Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten Then
				Select Case cmbNeupunkt_Art.SelectedIndex
					Case 1
						Return Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
					Case 2
						Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
					Case Else
						Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
				End Select
			Else
				Select Case cmbNeupunkt_Art.SelectedIndex
					Case 1
						Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
					Case Else
						Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
				End Select
			End If
		End Get
		Set(ByVal value As Berechnungsschritt.mögliche_Punktcodes)
			' The reverse of the getter. Without the control-point option, a Kontrollpunkt value
			' has no entry of its own and selects index 0.
			If Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten Then
				Select Case value
					Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
						cmbNeupunkt_Art.SelectedIndex = 2
					Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
						cmbNeupunkt_Art.SelectedIndex = 1
					Case Else
						cmbNeupunkt_Art.SelectedIndex = 0
				End Select
			Else
				Select Case value
					Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
						cmbNeupunkt_Art.SelectedIndex = 1
					Case Else
						cmbNeupunkt_Art.SelectedIndex = 0
				End Select
			End If

		End Set
	End Property

	Private Sub Grid_Ergebnisse_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
		Handles Grid_Ergebnisse.MouseDown
		' Records the press time from Environment.TickCount, in milliseconds, in
		' _Grid_Ergebnisse_MouseDown_Start.
		_Grid_Ergebnisse_MouseDown_Start = Environment.TickCount
	End Sub

#End Region

End Class
