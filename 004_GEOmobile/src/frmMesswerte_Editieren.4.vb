' Lets the user edit, switch on or off, and recompute the calculations listed in advancedList1,
' and counts the new points a re-evaluation will produce. The list handlers find the selected
' calculation through Selektierte_Berechnung and pass it to Berechnung_Bearbeiten. That method
' sends each calculation type to its own dialog form, to the point-matrix graphic view, or, in
' automatic mode, straight to the matching calculation routine. The form-level flags
' Checkbox_per_Code_gesetzt, _chkAusgabe_automatisch_gesetzt and Springe_zu_Neuauswertung tie the
' handlers together. The counting helpers read calculation steps from the database through
' Globale_Objekte.SQL_Datenbankzugriff.
Imports Resco.Controls
Imports Resco.Controls.AdvancedList
Imports Resco.Controls.DetailView
Imports NorbeTia.Formeln.Formeln

Partial Public Class frmMesswerte_Editieren
    Inherits MideVo_Controls.Form


#Region "Handles-Ereignisse"

    ''' <summary>
    ''' Opens the selected calculation for manual editing in its dialog, neither automatic nor
    ''' graphic.
    ''' </summary>
    Private Sub cmdBearbeiten_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBearbeiten.Click
        ' A selected row with index -1 is treated like no selection, so Selektierte_Berechnung is
        ' never asked for a row that does not exist.
        If advancedList1.SelectedRow IsNot Nothing AndAlso advancedList1.SelectedRow.Index >= 0 Then
            Dim Berechnung_zum_Bearbeiten As Berechnung = Nothing

            ' Any exception while looking up the calculation is swallowed and leaves the variable
            ' Nothing, so the click then does nothing instead of failing.
            Try
                Berechnung_zum_Bearbeiten = Selektierte_Berechnung()
            Catch ex As Exception

            End Try

            If Berechnung_zum_Bearbeiten IsNot Nothing Then Berechnung_Bearbeiten(Berechnung_zum_Bearbeiten, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the row's look and stored flag in step with chkAktiv. The database is written only
    ''' when the user changed the box, not when RowSelect synchronised it.
    ''' </summary>
    Private Sub chkAktiv_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAktiv.CheckedChanged
        Dim Neuer_Aktiv_Status As Boolean
        Dim Berechnung_zu_aktualisieren As Berechnung

        If advancedList1.SelectedRow IsNot Nothing Then 'Sonst wird auch das Changed-Event der Checkbox ausgelöst, wenn im Listensetup alle Spalten gelöscht werden.
            Neuer_Aktiv_Status = chkAktiv.Checked

            If Not Checkbox_per_Code_gesetzt Then 'DataRow wird beim Selektieren gesetzt.
                Berechnung_zu_aktualisieren = Selektierte_Berechnung()
                ' The new active state is stored on the calculation and saved at once, so the list
                ' and the database agree without a separate save step.
                Berechnung_zu_aktualisieren.Aktiv = Neuer_Aktiv_Status
                Berechnung_zu_aktualisieren.Speichern()
            End If

            ' The row Tag holds the active state as a Boolean; RowSelect reads it back to set the
            ' checkbox when the row is selected again.
            advancedList1.SelectedRow.Tag = Neuer_Aktiv_Status

            ' Active rows use templates 0 (normal) and 1 (selected), inactive rows use 2 and 3.
            ' For example, unchecking gives TemplateIndex 2 and SelectedTemplateIndex 3.
            advancedList1.SelectedRow.TemplateIndex = If(Neuer_Aktiv_Status, 0, 2)
            advancedList1.SelectedRow.SelectedTemplateIndex = If(Neuer_Aktiv_Status, 1, 3)
            ' Focus goes back to the list so keyboard navigation continues there after clicking
            ' the checkbox.
            advancedList1.Focus()

        End If
    End Sub

    Private Sub advancedList1_RowSelect(ByVal sender As Object, ByVal e As Resco.Controls.AdvancedList.RowEventArgs) Handles advancedList1.RowSelect
        ' Raising the flag around the assignment makes chkAktiv_CheckStateChanged skip the
        ' database save, because this change only mirrors the stored Tag. The flag must be lowered
        ' again so that later user clicks are saved.
        Checkbox_per_Code_gesetzt = True
        chkAktiv.Checked = CBool(advancedList1.SelectedRow.Tag)
        Checkbox_per_Code_gesetzt = False
    End Sub

    ''' <summary>
    ''' A user change of chkAusgabe writes the output setting for the calculations of every
    ''' measurement stack in cmbMessstapel, not only the one shown.
    ''' </summary>
    Private Sub chkAusgabe_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles chkAusgabe.Changed
        Dim Meßstapelindex As Integer

        ' When _chkAusgabe_automatisch_gesetzt is True, the change came from code and nothing is
        ' written to the database.
        If _chkAusgabe_automatisch_gesetzt = False Then
            For Meßstapelindex = 0 To cmbMessstapel.Items.Count - 1
                ' Each combo entry is a file name; its stack index is derived from that text and
                ' passed as a string together with the checkbox state.
                Globale_Objekte.SQL_Datenbankzugriff.setBerechnungen_InfoAusgeben(CStr(Meßstapelindex_aus_Dateiname_ermitteln(cmbMessstapel.Items.Item(Meßstapelindex).ToString())), chkAusgabe.Checked)
            Next
        End If

    End Sub

#End Region

#Region "Berechnungsfunktionen"

    ''' <summary>
    ''' Runs or edits one calculation. With Automatik False, the type's dialog is shown modally, or
    ''' prepared for the point matrix when Grafikansicht is True, and the list is rebuilt
    ''' afterwards. With Automatik True, no dialog is shown unless output is requested, and the
    ''' result is computed directly. Afterwards it may jump to the re-evaluation command.
    ''' </summary>
    Private Sub Berechnung_Bearbeiten(ByVal Berechnung_zum_Bearbeiten As Berechnung, ByVal Automatik As Boolean, Optional ByVal Grafikansicht As Boolean = False)
        Dim Infos_Ausgeben As Boolean


        ' The output flag comes from chkAusgabe, not from the stored calculation, so the current
        ' checkbox state decides whether a protocol is produced.
        Berechnung_zum_Bearbeiten.Info_Ausgeben = chkAusgabe.Checked

        ' Cleared first so that only a request raised during this call triggers the jump to
        ' re-evaluation at the end.
        Springe_zu_Neuauswertung = False

        ' In graphic mode the point-matrix form is disposed and created again if the helper left
        ' it Nothing, so each graphic edit starts from a new matrix.
        If Grafikansicht Then
            Form_Dispose_x86(myfrmPunktmatrix)
            If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        End If

        With Berechnung_zum_Bearbeiten
            ' Each case either prepares a dialog or computes directly. An unknown type falls to
            ' Case Else, which leaves the method before the table refresh.
            Select Case .Typ
                Case Berechnung.Typdefinitionen.Bogenschnitt
                    ' For the intersection, arc and orthogonal types, the dialog is used only in
                    ' manual mode; automatic mode calls the plain calculation routine and shows
                    ' nothing.
                    If Not Automatik Then
                        Form_Dispose_x86(myfrmBogenschnitt)
                        If myfrmBogenschnitt Is Nothing Then myfrmBogenschnitt = New frmBogenschnitt
                        myfrmBogenschnitt.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, "")
                        If Not Grafikansicht Then
                            myfrmBogenschnitt.ShowDialog()
                        Else
                            ' In graphic mode the calculation dialog is not shown. The matrix is
                            ' re-initialised with the current Punkte for this type, and the dialog
                            ' only sets up its zoom; the matrix itself is shown after the Select.
                            myfrmPunktmatrix.ReInit(Punkte, 0, False, False, False, Nothing, 0, Berechnung.Typdefinitionen.Bogenschnitt)
                            myfrmBogenschnitt.Berechnungszoom_initialisieren()
                        End If

                    Else
                        ' Automatic intersection by arcs: the result is computed from the stored
                        ' calculation without any form.
                        Bogenschnitt_Berechnung(Berechnung_zum_Bearbeiten)
                    End If

                Case Berechnung.Typdefinitionen.Flächenberechnung
                    If Automatik AndAlso chkAusgabe.Checked = False Then Return 'Flächenberechnung ohne Berechnungsprotokoll wird automatisch nicht ausgeführt.
                    ' Unlike the intersection types, the area calculation always goes through its
                    ' dialog object, with Automatik passed to its initialisation; only ShowDialog
                    ' or the graphic view is limited to manual mode.
                    Form_Dispose_x86(myfrmFlächenberechnung)
                    If myfrmFlächenberechnung Is Nothing Then myfrmFlächenberechnung = New frmFlächenberechnung
                    With myfrmFlächenberechnung
                        Infos_Ausgeben = Berechnung_zum_Bearbeiten.Info_Ausgeben

                        .Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, Automatik, _Default_LST, _Default_HST, Infos_Ausgeben)

                        ' Infos_Ausgeben is written back to chkAusgabe after initialisation; it
                        ' can only differ if Initialisiere_Berechnung takes it by reference and
                        ' changes it.
                        chkAusgabe.Checked = Infos_Ausgeben

                        If Automatik = False Then
                            If Not Grafikansicht Then
                                myfrmFlächenberechnung.ShowDialog()
                            Else
                                myfrmPunktmatrix.ReInit(Punkte, 0, False, False, False, Nothing, 0, Berechnung.Typdefinitionen.Flächenberechnung)
                                .Berechnungszoom_initialisieren(True)
                            End If
                        End If
                    End With

                Case Berechnung.Typdefinitionen.Geraden_Parallelenschnitt
                    If Not Automatik Then
                        Form_Dispose_x86(myfrmGeradenParallelenSchnitt)
                        If myfrmGeradenParallelenSchnitt Is Nothing Then myfrmGeradenParallelenSchnitt = New frmGeraden_Parallelen_Schnitt
                        myfrmGeradenParallelenSchnitt.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, "")
                        If Not Grafikansicht Then
                            myfrmGeradenParallelenSchnitt.ShowDialog()
                        Else
                            myfrmPunktmatrix.ReInit(Punkte, 0, False, False, False, Nothing, 0, Berechnung.Typdefinitionen.Geraden_Parallelenschnitt)
                            myfrmGeradenParallelenSchnitt.Berechnungszoom_initialisieren()
                        End If
                    Else
                        Geraden_Parallelenschnitt_Berechnung(Berechnung_zum_Bearbeiten)
                    End If

                Case Berechnung.Typdefinitionen.Kreis_Geradenschnitt
                    If Not Automatik Then
                        Form_Dispose_x86(myfrmKreisParallelenschnitt)
                        If myfrmKreisParallelenschnitt Is Nothing Then myfrmKreisParallelenschnitt = New frmKreis_Geraden_Schnitt
                        myfrmKreisParallelenschnitt.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, "")
                        If Not Grafikansicht Then
                            myfrmKreisParallelenschnitt.ShowDialog()
                        Else
                            myfrmPunktmatrix.ReInit(Punkte, 0, False, False, False, Nothing, 0, Berechnung.Typdefinitionen.Kreis_Geradenschnitt)
                            myfrmKreisParallelenschnitt.Berechnungszoom_initialisieren()
                        End If
                    Else
                        Kreis_Geradenschnitt_Berechnung(Berechnung_zum_Bearbeiten)
                    End If

                Case Berechnung.Typdefinitionen.Kreisbogenberechnung
                    If Not Automatik Then
                        Form_Dispose_x86(myfrmBogenberechnung)
                        If myfrmBogenberechnung Is Nothing Then myfrmBogenberechnung = New frmBogenberechnung
                        myfrmBogenberechnung.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, _Default_LST, _Default_HST, _Default_optionale_LSTs)
                        If Not Grafikansicht Then
                            myfrmBogenberechnung.ShowDialog()
                        Else
                            myfrmPunktmatrix.ReInit(Punkte, 0, False, False, False, Nothing, 0, Berechnung.Typdefinitionen.Kreisbogenberechnung)
                            myfrmBogenberechnung.Berechnungszoom_initialisieren()
                        End If
                    Else
                        Bogen_Berechnung(Berechnung_zum_Bearbeiten)
                    End If

                Case Berechnung.Typdefinitionen.orthogonale_Kleinpunktberechnung
                    If Not Automatik Then
                        Form_Dispose_x86(myfrmOrthogonaleKleinpunkte)
                        If myfrmOrthogonaleKleinpunkte Is Nothing Then myfrmOrthogonaleKleinpunkte = New frmOrthogonale_Kleinpunkte
                        myfrmOrthogonaleKleinpunkte.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, "")
                        If Not Grafikansicht Then
                            myfrmOrthogonaleKleinpunkte.ShowDialog()
                        Else
                            myfrmPunktmatrix.ReInit(Punkte, 0, False, False, False, Nothing, 0, Berechnung.Typdefinitionen.orthogonale_Kleinpunktberechnung)
                            myfrmOrthogonaleKleinpunkte.Berechnungszoom_initialisieren()
                        End If
                    Else
                        Orth_KP_Berechnung(Berechnung_zum_Bearbeiten)
                    End If

                Case Berechnung.Typdefinitionen.Richtungswinkel_und_Entfernung
                    ' Like the area calculation, the bearing-and-distance calculation is skipped
                    ' entirely in automatic mode when no output protocol is wanted, and the method
                    ' returns before the table refresh.
                    If Automatik AndAlso chkAusgabe.Checked = False Then Return
                    Form_Dispose_x86(myfrmStreckenberechnung)
                    If myfrmStreckenberechnung Is Nothing Then myfrmStreckenberechnung = New frmStreckenberechnung
                    With myfrmStreckenberechnung
                        Infos_Ausgeben = Berechnung_zum_Bearbeiten.Info_Ausgeben
                        .Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, Automatik, Infos_Ausgeben)
                        chkAusgabe.Checked = Infos_Ausgeben
                        If Automatik = False Then
                            If Not Grafikansicht Then
                                myfrmStreckenberechnung.ShowDialog()
                            Else
                                myfrmPunktmatrix.ReInit(Punkte, 0, False, False, False, Nothing, 0, Berechnung.Typdefinitionen.Richtungswinkel_und_Entfernung)
                                .Berechnungszoom_initialisieren()
                            End If
                        End If
                    End With

                Case Berechnung.Typdefinitionen.Ziele_erfassen
                    If Not Automatik Then
                        ' In manual mode a wait cursor is shown, and DoEvents lets it paint before
                        ' the possibly long initialisation. Cursor_Default restores it before the
                        ' dialog opens.
                        Funktionen.Cursor_Waitcursor()
                        Application.DoEvents()
                    End If
                    Form_Dispose_x86(myfrmPolarPunktBerechnung)
                    If myfrmPolarPunktBerechnung Is Nothing Then myfrmPolarPunktBerechnung = New frmPolarpunktberechnung
                    With myfrmPolarPunktBerechnung
                        Infos_Ausgeben = Berechnung_zum_Bearbeiten.Info_Ausgeben
                        .Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, Automatik, _Default_LST, _Default_HST, _Default_optionale_LSTs, Infos_Ausgeben)
                        chkAusgabe.Checked = Infos_Ausgeben
                        ' The number of points the dialog computed during initialisation is added
                        ' to the form-wide counter in both modes, so automatic runs over many
                        ' calculations add up their totals.
                        _Anzahl_Punkte_berechnet += .Anzahl_Punkte_berechnet
                        If Automatik = False Then
                            Cursor_Default()
                            If Not Grafikansicht Then
                                myfrmPolarPunktBerechnung.ShowDialog()
                            Else
                                myfrmPunktmatrix.ReInit(Punkte, 0, False, False, False, Nothing, 0, Berechnung.Typdefinitionen.Ziele_erfassen)
                                .Berechnungszoom_initialisieren(False)
                            End If

                        End If
                        ' The dialog's polar points are reset after every run, whether shown or
                        ' automatic, so the next calculation does not see them.
                        .Polarpunkte_zurücksetzen()
                    End With

                Case Berechnung.Typdefinitionen.Transformation
                    ' The transformation has no graphic view. In manual mode its dialog is shown
                    ' with False; in automatic mode the dialog is shown with True only when output
                    ' is requested.
                    If Not Grafikansicht Then
                        If Not Automatik Then
                            Form_Dispose_x86(myfrmTransformation)
                            If myfrmTransformation Is Nothing Then myfrmTransformation = New frmTransformation
                            myfrmTransformation.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, False)
                            myfrmTransformation.ShowDialog()
                        Else
                            If Berechnung_zum_Bearbeiten.Info_Ausgeben Then
                                Form_Dispose_x86(myfrmTransformation)
                                If myfrmTransformation Is Nothing Then myfrmTransformation = New frmTransformation
                                myfrmTransformation.Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, True)
                                myfrmTransformation.ShowDialog()
                            End If

                            Helmerttransformation(Berechnung_zum_Bearbeiten) 'Die Resultate müssen auch bei informell ausgegebenen Punkten gespeichert werden.
                        End If
                    Else
                        Beep() 'Die Helmerttransformation kann nicht graphisch bearbeitet werden.
                    End If

                Case Berechnung.Typdefinitionen.GPS_erfassen
                    If Not Automatik Then
                        Funktionen.Cursor_Waitcursor()
                        Application.DoEvents()
                    End If
                    Form_Dispose_x86(myfrmGPSMessung)
                    If myfrmGPSMessung Is Nothing Then myfrmGPSMessung = New frmGPS_Messung
                    With myfrmGPSMessung
                        Infos_Ausgeben = Berechnung_zum_Bearbeiten.Info_Ausgeben
                        .Initialisiere_Berechnung(Berechnung_zum_Bearbeiten, Automatik, Infos_Ausgeben)
                        chkAusgabe.Checked = Infos_Ausgeben
                        _Anzahl_Punkte_berechnet += .Anzahl_Punkte_berechnet
                        If Automatik = False Then
                            Cursor_Default()
                            If Not Grafikansicht Then
                                myfrmGPSMessung.ShowDialog()
                            Else
                                myfrmPunktmatrix.ReInit(Punkte, 0, False, False, False, Nothing, 0, Berechnung.Typdefinitionen.GPS_erfassen)
                                .Berechnungszoom_initialisieren()
                            End If
                        End If
                        .GPS_Punkte_zurücksetzen()
                    End With

                Case Else
                    ' Unknown calculation type: the user is told the type number, and the method
                    ' exits without refreshing the list or jumping to re-evaluation.
                    Messagebox_mit_Standardbuttons_anzeigen("Der Berechnungsdialog konnte nicht initialisiert werden!" & Environment.NewLine & Environment.NewLine & _
                    "Unbekannter Berechnungstyp: " & CStr(Berechnung_zum_Bearbeiten.Typ), MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    Exit Sub
            End Select
        End With

        ' The matrix prepared in the type cases is shown modally here with calculation zoom
        ' switched on, after the type-specific setup has run.
        If Grafikansicht Then
            myfrmPunktmatrix.cmdBerechnungszoom.Checked = True
            myfrmPunktmatrix.ShowDialog()
        End If

        ' Only manual edits rebuild the table. The row index is taken before Tabelle_aufbauen; if
        ' nothing is selected, the last remembered row is used.
        If Not Automatik Then
            Dim RowIndex As Integer
            If advancedList1.SelectedRow IsNot Nothing Then
                RowIndex = advancedList1.SelectedRow.Index
            Else
                RowIndex = _zuletzt_selektierte_DataRow
            End If
            Tabelle_aufbauen(RowIndex)

            ' The row is selected again only if it still exists. For example, with index 5 and
            ' only 4 rows after rebuilding, nothing is selected.
            If advancedList1.DataRows.Count > 0 AndAlso advancedList1.DataRows.Count > RowIndex Then advancedList1.SelectedRow = advancedList1.DataRows(RowIndex)
        End If

        ' A dialog may have raised Springe_zu_Neuauswertung. The re-evaluation item is focused,
        ' the flag is cleared, and then its click handler is called directly, so the jump happens
        ' once per call.
        If Springe_zu_Neuauswertung Then
            DetailView1.SelectedItem = cmdNeuAuswerten_DV
            DetailView1.Focus()
            cmdNeuAuswerten_DV.SetFocus()
            Springe_zu_Neuauswertung = False
            cmdNeuAuswerten_DV_Clicked(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Maps the selected list row to its calculation: row index 0 gives _Berechnungen item 1, row 3
    ''' gives item 4. Returns Nothing when the list is empty. When rows exist, SelectedRow must be
    ''' set, because its Index is read without a check; callers check it first.
    ''' </summary>
    Private Function Selektierte_Berechnung() As Berechnung
        'Die zurückgegebene Zeile ist immer um 1 grösser als der DataRow_Index.
        If advancedList1.DataRows.Count > 0 Then Return _Berechnungen.Item(advancedList1.SelectedRow.Index + 1)
        Return Nothing
    End Function

#End Region

#Region "Hilfsfunktionen"

    ''' <summary>
    ''' Returns the total number of new points for a re-evaluation of all stacks, summed in the
    ''' function's own return variable from 0. It also fills Neu_zu_berechnende_Punkte with the
    ''' point numbers involved. If any calculation is inactive, the user is asked once whether to
    ''' keep or delete their new points.
    ''' </summary>
    Private Function Anzahl_zu_berechnende_Neupunkte_bei_Neuauswertung(ByVal Meßstapel() As List(Of Berechnung), ByRef Neu_zu_berechnende_Punkte As List(Of String)) As Integer
        'Berechnungen können aktiviert und deaktiviert werden. Wenn Berechnungen deaktiviert sind, gibt es zwei Möglichkeiten:
        '1) Punktnummern werden behalten
        '2) Punktnummern werden gelöscht

        'Diese Funktion bestimmt die Anzahl Neupunkte, die berechnet werden sollen.
        Dim Berechnung_deaktivieren As Boolean
        Dim Frage_gestellt As Boolean
        ' The ByRef list is always replaced by a new one, so whatever the caller passed in is
        ' discarded.
        Neu_zu_berechnende_Punkte = New List(Of String)

        ' The first pass only looks for an inactive calculation to ask the question. Null entries
        ' in the stack array are skipped in both passes.
        For Messung_in_Meßstapel = 0 To Meßstapel.Length - 1
            If Not Meßstapel(Messung_in_Meßstapel) Is Nothing AndAlso Not Frage_gestellt Then
                For Each Berechnung_in_Messung In Meßstapel(Messung_in_Meßstapel)
                    If Not Berechnung_in_Messung.Aktiv Then
                        'Die Punktnummern beibehalten oder löschen?
                        Berechnung_deaktivieren = (Messagebox_mit_Auswahlliste_anzeigen("Deaktivierte Berechnungen vorhanden:" & Environment.NewLine & Environment.NewLine & "Neupunkte aus diesen Berechnungen beibehalten oder löschen?", 0, New String() {"Beibehalten", "Löschen"}, 0) = 1)
                        ' Exit For leaves only the inner loop; Frage_gestellt skips the remaining
                        ' measurements, so the question is asked only once.
                        Frage_gestellt = True
                        Exit For
                    End If
                Next
            End If
        Next

        ' The second pass counts new points for active calculations and collects point numbers.
        For Messung_in_Meßstapel = 0 To Meßstapel.Length - 1
            If Not Meßstapel(Messung_in_Meßstapel) Is Nothing Then
                For Each Berechnung_in_Messung In Meßstapel(Messung_in_Meßstapel)
                    If Berechnung_in_Messung.Aktiv Then
                        ' Each type is counted by the stored steps of its step type. Types without
                        ' a case here add nothing. For example, an active intersection by arcs
                        ' with 3 steps plus an orthogonal calculation with 2 small-point steps and
                        ' 1 setting-out step add 6.
                        Select Case Berechnung_in_Messung.Typ
                            Case Berechnung.Typdefinitionen.Bogenschnitt
                                Anzahl_zu_berechnende_Neupunkte_bei_Neuauswertung += Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritteAnzahl(Berechnung_in_Messung.ID, Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt)

                            Case Berechnung.Typdefinitionen.Geraden_Parallelenschnitt
                                Anzahl_zu_berechnende_Neupunkte_bei_Neuauswertung += Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritteAnzahl(Berechnung_in_Messung.ID, Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt)

                            Case Berechnung.Typdefinitionen.GPS_erfassen
                                Anzahl_zu_berechnende_Neupunkte_bei_Neuauswertung += Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritteAnzahl(Berechnung_in_Messung.ID, Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen)

                            Case Berechnung.Typdefinitionen.Kreis_Geradenschnitt
                                Anzahl_zu_berechnende_Neupunkte_bei_Neuauswertung += Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritteAnzahl(Berechnung_in_Messung.ID, Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt)

                            Case Berechnung.Typdefinitionen.orthogonale_Kleinpunktberechnung
                                Anzahl_zu_berechnende_Neupunkte_bei_Neuauswertung += Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritteAnzahl(Berechnung_in_Messung.ID, Berechnungsschritt.Typdefinitionen_BS.orthogonale_Kleinpunktberechnung)
                                ' Orthogonal calculations count two step types, small points and
                                ' setting-out points, because both produce points.
                                Anzahl_zu_berechnende_Neupunkte_bei_Neuauswertung += Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritteAnzahl(Berechnung_in_Messung.ID, Berechnungsschritt.Typdefinitionen_BS.orthogonale_Absteckung)

                            Case Berechnung.Typdefinitionen.Ziele_erfassen
                                Anzahl_zu_berechnende_Neupunkte_bei_Neuauswertung += Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritteAnzahl(Berechnung_in_Messung.ID, Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen)
                            Case Berechnung.Typdefinitionen.Kreisbogenberechnung
                                ' The arc and transformation counts are not a plain step count, so
                                ' they are computed by the helpers below.
                                Anzahl_zu_berechnende_Neupunkte_bei_Neuauswertung += Anzahl_zu_berechnende_Neupunkte_Kreisbogenberechnung(Berechnung_in_Messung.ID)

                            Case Berechnung.Typdefinitionen.Transformation
                                Anzahl_zu_berechnende_Neupunkte_bei_Neuauswertung += Anzahl_zu_berechnende_Neupunkte_Transformation(Berechnung_in_Messung.ID)
                        End Select

                    End If

                    'In der Punktliste nur Punkte hinzufügen, welche in aktiven Berechnungen vorkommen oder wenn deaktivierte Berechnungen stehengelassen werden.
                    If Berechnung_in_Messung.Aktiv OrElse Berechnung_deaktivieren Then
                        ' Point numbers are added for active calculations, and for inactive ones
                        ' only when Berechnung_deaktivieren is True. Duplicates across
                        ' calculations are not removed.
                        Neu_zu_berechnende_Punkte.AddRange(Neu_zu_berechnende_Punkte_in_Berechnung(Berechnung_in_Messung))
                    End If
                Next
            End If
        Next

    End Function

    ''' <summary>
    ''' Counts the new points of one arc calculation by running the arc computation on its stored
    ''' starting values. If the count cannot be determined, it returns 1 and sets
    ''' Anzahl_zu_berechnende_Neupunkte_Kreisbogenberechnung_als_1_zählen. If no matching step is
    ''' found, it returns 0.
    ''' </summary>
    Private Function Anzahl_zu_berechnende_Neupunkte_Kreisbogenberechnung(ByVal BerechnungID As Integer) As Integer
        Dim Eigentliche_Punktanzahl As Integer

        Dim mystrVerbindungsknoten As String = ""
        Dim mystrAnzahlAusgangspunkte As Integer = 2
        ' With an upper bound of 2, each array holds three entries (indexes 0 to 2), one for each
        ' starting point of the arc.
        Dim mystrPunktNummern(mystrAnzahlAusgangspunkte) As String
        Dim myPunkte(mystrAnzahlAusgangspunkte) As Punkt
        Dim myLagen(mystrAnzahlAusgangspunkte) As Lage
        Dim myHöhen(mystrAnzahlAusgangspunkte) As Höhe

        Dim Bogenpunkteanzahl As Integer
        Dim mystrPunktcode As Berechnungsschritt.mögliche_Punktcodes
        Dim mystrDatarowIndex As Integer
        Dim Berechnungsschritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(BerechnungID)

        For DataRow_Index = 0 To Berechnungsschritte.Count - 1
            If Berechnungsschritte.Item(DataRow_Index).Typ = Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung_Ausgangswerte Then
                ' The arrays are filled in place from the starting-values step. The later arc step
                ' relies on this, so the starting-values step must come earlier in the step list.
                Ausgangspunkte_ermitteln(mystrAnzahlAusgangspunkte, Berechnungsschritte.Item(DataRow_Index), mystrPunktNummern, myPunkte, myLagen, myHöhen, mystrVerbindungsknoten, False)
                For mystrDatarowIndex = 0 To mystrAnzahlAusgangspunkte
                    ' If any of the three starting points or positions is missing, the arc cannot
                    ' be computed; it is counted as one point and the flag records this.
                    If myPunkte(mystrDatarowIndex) Is Nothing OrElse myLagen(mystrDatarowIndex) Is Nothing Then
                        Anzahl_zu_berechnende_Neupunkte_Kreisbogenberechnung_als_1_zählen = True
                        Return 1
                    End If
                Next
            ElseIf Berechnungsschritte.Item(DataRow_Index).Typ = Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung Then
                ' Only the first arc step is used, since every branch below leaves the loop. A
                ' step coded Ignorieren leaves the count at 0 and does not touch the flag.
                mystrPunktcode = CType(CInt(Berechnungsschritte.Item(DataRow_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index)), Berechnungsschritt.mögliche_Punktcodes)
                If mystrPunktcode = Berechnungsschritt.mögliche_Punktcodes.Ignorieren Then
                    Exit For
                Else
                    Bogenpunkteanzahl = CInt(Berechnungsschritte.Item(DataRow_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Anzahl_Bogenpunkte))
                    ' The arc is computed with the requested number of arc points; the result is
                    ' then read from _Bogenberechnung.
                    Rechnen_Bogenberechnung(myPunkte, myLagen, myHöhen, Bogenpunkteanzahl)

                    ' A computed arc gives its intermediate point count. If no arc results, 1 is
                    ' returned and the flag is set, as with missing starting points.
                    If _Bogenberechnung IsNot Nothing Then
                        Eigentliche_Punktanzahl = _Bogenberechnung.Zwischenpunktanzahl
                        Anzahl_zu_berechnende_Neupunkte_Kreisbogenberechnung_als_1_zählen = False
                        Exit For
                    Else
                        Eigentliche_Punktanzahl = 1
                        Anzahl_zu_berechnende_Neupunkte_Kreisbogenberechnung_als_1_zählen = True
                        Exit For
                    End If
                End If
            End If
        Next

        Return Eigentliche_Punktanzahl
    End Function

    ''' <summary>
    ''' Counts the points a Helmert transformation will produce by adding up the point numbers of
    ''' its transformation steps that are not coded Ignorieren. It is Shared and reads only from the
    ''' database.
    ''' </summary>
    Private Shared Function Anzahl_zu_berechnende_Neupunkte_Transformation(ByVal BerechnungID As Integer) As Integer
        Dim mystrPunktcode As Berechnungsschritt.mögliche_Punktcodes
        Dim Punktbereich_NR1 As String
        Dim Punktbereich_NR2 As String
        Dim Is_Punktgruppe As Integer
        Dim Nummernliste As List(Of String)
        Dim Berechnungsschritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(BerechnungID)

        For DataRow_Index = 0 To Berechnungsschritte.Count - 1
            With Berechnungsschritte
                If .Item(DataRow_Index).Typ = Berechnungsschritt.Typdefinitionen_BS.Transformation Then
                    mystrPunktcode = CType(CInt(.Item(DataRow_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index)), Berechnungsschritt.mögliche_Punktcodes)
                    If mystrPunktcode <> Berechnungsschritt.mögliche_Punktcodes.Ignorieren Then
                        Punktbereich_NR1 = .Item(DataRow_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                        Punktbereich_NR2 = .Item(DataRow_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)
                        Is_Punktgruppe = CInt(.Item(DataRow_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Einzelpunkt_oder_Punktgruppe))
                        Nummernliste = New List(Of String)
                        ' A single point (flag 0) counts one number, taken from PNR2; PNR1 is not
                        ' used then.
                        If Is_Punktgruppe = 0 Then
                            Nummernliste.Add(Punktbereich_NR2)
                        Else
                            ' For a point group, the range from PNR1 to PNR2 is expanded by
                            ' Nummernliste_anhand_Bereich. If it yields 100 to 104 as five
                            ' numbers, 5 is added.
                            Nummernliste = Nummernliste_anhand_Bereich(Punktbereich_NR1, Punktbereich_NR2, True, Nothing, False)
                        End If
                        ' The count accumulates in the function's return variable, so a
                        ' calculation without transformation steps returns 0.
                        Anzahl_zu_berechnende_Neupunkte_Transformation += Nummernliste.Count
                    End If
                End If
            End With
        Next
    End Function

#End Region

End Class
