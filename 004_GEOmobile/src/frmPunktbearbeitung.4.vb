' Handles the toolbar of the point-editing form: it steps through, adds and deletes entries on
' whichever DetailView1 page is current, where page 0 shows Punkte, page 1 the Lagen of the
' current point and page 2 its Höhen. Each page keeps its own index (Position_Punkt,
' Position_Lagen, Position_Höhen); the handlers change that index and then redraw through
' Punkt_anzeigen, Lage_anzeigen or Höhe_anzeigen. Adding appends a new object, points the index at
' the last element and switches the form into edit mode with Bearbeiten_Buttons_Anzeigen(True).
' Deleting calls Löschen on the affected objects, sets _Punkte_wurden_bearbeitet, and then removes
' the matching entries by ID from Filter_Punkte (only in filter mode), from Globale_Objekte.Punkte
' and from the form's own list.
Option Explicit On
Option Infer On

Imports GEO_mobile.Funktionen

Partial Public Class frmPunktbearbeitung
    Inherits MideVo_Controls.Form

#Region "Variablen"

#End Region

#Region "Events"
    ''' <summary>
    ''' Only the odd toolbar indices 1 to 15 are mapped to actions. Any other SelectedIndex falls
    ''' through the Select without a Case and does nothing.
    ''' </summary>
    Private Sub ToolbarControl1_ItemEntered(ByVal sender As Object, ByVal e As EventArgs) Handles ToolbarControl1.ItemEntered
        Select Case ToolbarControl1.SelectedIndex
            Case 1
                Toolbar_links()
            Case 3
                Toolbar_rechts()
            Case 5
                Toolbar_hinzu()
            Case 7
                Toolbar_löschen()
            Case 9
                Toolbar_bearbeiten()
            Case 11
                Toolbar_suchen()
            Case 13
                Toolbar_ok()
            Case 15
                Toolbar_abbrechen()
        End Select
    End Sub

    ''' <summary>
    ''' Only the page whose IsCurrent is true is affected. The index is decremented here without a
    ''' range check, so Position_Punkt 0 becomes -1 before it reaches the display method. The
    ''' display call passes False, whereas the add handlers pass True for a fresh entry.
    ''' </summary>
    Private Sub Toolbar_links()
        If DetailView1.Pages(0).IsCurrent Then
            'Punkt
            Position_Punkt -= 1
            Punkt_anzeigen(False)
        ElseIf DetailView1.Pages(1).IsCurrent Then
            'Lagen
            Position_Lagen -= 1
            Lage_anzeigen(False)
        ElseIf DetailView1.Pages(2).IsCurrent Then
            'Höhen
            Position_Höhen -= 1
            Höhe_anzeigen(False)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors Toolbar_links with a step of +1 on the current page's index, again with no range
    ''' check in this method and with False passed to the display method.
    ''' </summary>
    Private Sub Toolbar_rechts()
        If DetailView1.Pages(0).IsCurrent Then
            'Punkte
            Position_Punkt += 1
            Punkt_anzeigen(False)
        ElseIf DetailView1.Pages(1).IsCurrent Then
            'Lagen
            Position_Lagen += 1
            Lage_anzeigen(False)
        ElseIf DetailView1.Pages(2).IsCurrent Then
            'Höhen
            Position_Höhen += 1
            Höhe_anzeigen(False)
        End If
    End Sub

    ''' <summary>
    ''' Each of the three branches appends one new object to the list of the current page and moves
    ''' that page's index to it. The Lage and Höhe branches first refuse when no point exists or
    ''' when every configured status is already used on the current point.
    ''' </summary>
    Private Sub Toolbar_hinzu()
        If DetailView1.Pages(0).IsCurrent Then
            'Punkt

            If Demomodus Then
                ' The limit message appears only when Punkte.Count is strictly greater than
                ' Demomodus_Punkte_maximal. For example, with a maximum of 50 the add is still
                ' carried out at 50 existing points and is blocked from 51 on.
                If Me.Punkte.Count > Demomodus_Punkte_maximal Then
                    GEO_mobile.Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & Demomodus_Punkte_maximal & " Punkten in der Demoversion wurde erreicht!",
                                       System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxIcon.None, -1)
                    Exit Sub
                End If
            End If

            ' The index before the append is saved here, before Position_Punkt is moved to the new
            ' element, so the earlier position stays available.
            _Position_vor_Neuanlage = Position_Punkt
            ' A new Punkt is expected to come with at least one Lage: Lagen(0) is used below
            ' without a count check, while Höhen(0) is guarded by the Count test.
            Me.Punkte.Add(New Geo_mobile.Punkt)
            ' The new point's first Lage takes the project default status Parameter.LST and is
            ' flagged as ist_Alt_Lage.
            Me.Punkte.Item(Me.Punkte.Count - 1).Lagen(0).Lagestatus = Parameter.LST
            Me.Punkte.Item(Me.Punkte.Count - 1).Lagen(0).ist_Alt_Lage = True
            If Me.Punkte.Item(Me.Punkte.Count - 1).Höhen.Count > 0 Then
                Me.Punkte.Item(Me.Punkte.Count - 1).Höhen(0).Höhenstatus = Parameter.HST
                Me.Punkte.Item(Me.Punkte.Count - 1).Höhen(0).ist_Alt_Höhe = True
            End If
            ' Add appends to the list, so the last index is the new point. For example, with 4
            ' existing points the new one is at index 4.
            Position_Punkt = Me.Punkte.Count - 1
            Punkt_anzeigen(True)

            ' Edit mode is switched on and the cursor is placed in the point-number field, so the
            ' new point is filled in straight away.
            Bearbeiten_Buttons_Anzeigen(True)
            txtPNR.SetFocus()
        ElseIf DetailView1.Pages(1).IsCurrent Then
            'Lagen
            If Me.Punkte.Count = 0 Then
                GEO_mobile.Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte erst einen zugehörigen Punkt anlegen!",
                                       System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxIcon.None, -1)
                Exit Sub
            End If

            ' If the point already holds as many Lagen as there are Lagestati, no unused status
            ' can remain. For example, 3 Lagestati and 3 Lagen end the add here.
            If Me._Lagen_aktueller_Punkt.Count = Parameter.Lagestati.Count Then
                GEO_mobile.Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Alle in diesem Projekt verfügbaren Lagestati wurden bereits zu diesem Punkt eingetragen!",
                                       System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxIcon.None, -1)
                Exit Sub
            End If

            ' Status choice: the default Parameter.LST is used unless the point already has it. In
            ' that case the first unused entry of optionale_LSTs_als_Liste is taken; failing that,
            ' the first unused entry of Parameter.Lagestati. For example, with LST "A" already
            ' present, optional list ["B"] with "B" present, and Lagestati A, B, C, the result is
            ' "C". If nothing is free, Lage_LST stays at the default.
            _Position_vor_Neuanlage = Position_Lagen
            Dim Lage_LST As String = Parameter.LST
            If Lagestatus_am_Punkt_vorhanden(Punkt_aktuell, Lage_LST) Then
                Dim gefunden As Boolean = False
                If Parameter.optionale_LSTs_als_Liste.Count > 0 Then
                    For i = 0 To Parameter.optionale_LSTs_als_Liste.Count - 1
                        If Not Lagestatus_am_Punkt_vorhanden(Punkt_aktuell, Parameter.optionale_LSTs_als_Liste.Item(i)) Then
                            Lage_LST = Parameter.optionale_LSTs_als_Liste.Item(i)
                            gefunden = True
                            Exit For
                        End If
                    Next
                End If
                ' This fallback runs only when the optional list gave no unused status, including
                ' when that list is empty.
                If gefunden = False Then
                    If Parameter.Lagestati.Count > 0 Then
                        'alle auflisten, aber nur einen Hinzufügen!
                        For i = 0 To Parameter.Lagestati.Count - 1
                            If Not Lagestatus_am_Punkt_vorhanden(Punkt_aktuell, Parameter.Lagestati(i).LST) Then
                                Lage_LST = Parameter.Lagestati(i).LST
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
            ' The new Lage is appended to the current point's list, flagged ist_Alt_Lage and made
            ' current by moving Position_Lagen to the last index.
            Me._Lagen_aktueller_Punkt.Add(New Geo_mobile.Lage)
            Me._Lagen_aktueller_Punkt.Item(Me._Lagen_aktueller_Punkt.Count - 1).Lagestatus = Lage_LST
            Me._Lagen_aktueller_Punkt.Item(Me._Lagen_aktueller_Punkt.Count - 1).ist_Alt_Lage = True
            Position_Lagen = Me._Lagen_aktueller_Punkt.Count - 1
            Lage_anzeigen(True)

            Bearbeiten_Buttons_Anzeigen(True)
            cmbLagen_LST.SetFocus()
        ElseIf DetailView1.Pages(2).IsCurrent Then
            'Höhen
            If Me.Punkte.Count = 0 Then
                GEO_mobile.Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte erst einen zugehörigen Punkt anlegen!",
                                       System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxIcon.None, -1)
                Exit Sub
            End If

            ' This check comes before the count comparison below. With no Höhenstati and no Höhen,
            ' 0 = 0 would otherwise report that all statuses are already used instead of pointing
            ' to the project settings.
            If Parameter.Höhenstati.Count = 0 Then
                GEO_mobile.Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Dem aktuellen Projekt sind keine Höhenstati zugeordnet!" & Environment.NewLine & _
                                       "Bitte prüfen Sie die Projekteinstellungen.",
                                       System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxIcon.Information, -1)

                Exit Sub
            End If

            If Me._Höhen_aktueller_Punkt.Count = Parameter.Höhenstati.Count Then
                GEO_mobile.Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Alle in diesem Projekt verfügbaren Höhenstati wurden bereits zu diesem Punkt eingetragen!",
                                       System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxIcon.None, -1)
                Exit Sub
            End If

            _Position_vor_Neuanlage = Position_Höhen
            ' Unlike the Lage branch, there is no optional list here. If Parameter.HST is already
            ' on the point, the first unused entry of Parameter.Höhenstati is taken; if none is
            ' found, the default stays.
            Dim Höhe_HST As String = Parameter.HST
            If Höhenstatus_am_Punkt_vorhanden(Punkt_aktuell, Höhe_HST) Then
                If Parameter.Höhenstati.Count > 0 Then
                    'alle auflisten, aber nur einen Hinzufügen!
                    For i = 0 To Parameter.Höhenstati.Count - 1
                        If Not Höhenstatus_am_Punkt_vorhanden(Punkt_aktuell, Parameter.Höhenstati(i).HST) Then
                            Höhe_HST = Parameter.Höhenstati(i).HST
                            Exit For
                        End If
                    Next
                End If
            End If
            ' The new Höhe is appended, flagged ist_Alt_Höhe and made current, in the same way as
            ' a new Lage.
            Me._Höhen_aktueller_Punkt.Add(New Geo_mobile.Höhe)
            Me._Höhen_aktueller_Punkt.Item(Me._Höhen_aktueller_Punkt.Count - 1).Höhenstatus = Höhe_HST
            Me._Höhen_aktueller_Punkt.Item(Me._Höhen_aktueller_Punkt.Count - 1).ist_Alt_Höhe = True
            Position_Höhen = Me._Höhen_aktueller_Punkt.Count - 1
            Höhe_anzeigen(True)

            Bearbeiten_Buttons_Anzeigen(True)
            cmbHöhen_HST.SetFocus()
        End If
    End Sub

    ''' <summary>
    ''' On the point page, either the current point or every point in the filter is deleted. On the
    ''' Lagen and Höhen pages only the current entry is deleted, and it is also removed from the
    ''' copies of its parent point in Filter_Punkte and Globale_Objekte.Punkte.
    ''' </summary>
    Private Sub Toolbar_löschen()
        If DetailView1.Pages(0).IsCurrent Then
            'Punkt

            If Me.Punkte.Count = 0 Then Exit Sub

            Dim r As Microsoft.VisualBasic.MsgBoxResult
            Dim alle_im_Filter As Boolean = False
            ' A plain Yes/No question is enough when no filter is active or the filter holds only
            ' the current point. Otherwise the user chooses between this point and all filtered
            ' points.
            If Not _Filter_Modus OrElse Filter_Punkte.Count = 1 Then
                ' The prompt adds " (Neupunkt)" when Punkt_aktuell_ist_Neupunkt returns True for
                ' the current point.
                r = Messagebox_mit_Standardbuttons_anzeigen("Punkt " & Punkt_aktuell.Punktnummer & If(Punkt_aktuell_ist_Neupunkt(), " (Neupunkt)", "") & " löschen?",
                                               System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxDefaultButton.Button2, System.Windows.Forms.MessageBoxIcon.None, -1)
            Else
' Jump target for the GoTo below: answering No in the second confirmation returns the user to this
' choice list instead of ending the delete.
WEITER:
                Dim i As Integer = Messagebox_mit_Auswahlliste_anzeigen("Punkt " & Punkt_aktuell.Punktnummer & Environment.NewLine & Environment.NewLine & _
                              " ODER " & Environment.NewLine & Environment.NewLine & _
                              "alle Punkte im Filter (" & Filter_Punkte.Count & " Punkte)" & " löschen?",
                              2, {"Punkt " & Punkt_aktuell.Punktnummer, "alle Punkte im Filter", "Abbrechen"}, -1)
                ' Each choice is turned into a value of r so that the single Ok test further down
                ' decides. 0 deletes the current point, 1 deletes all filtered points after a
                ' second confirmation, 2 cancels. Any other return leaves r at its default 0,
                ' which is not Ok, so nothing is deleted.
                Select Case i
                    Case 0
                        r = Microsoft.VisualBasic.MsgBoxResult.Ok
                    Case 1
                        r = Messagebox_mit_Standardbuttons_anzeigen("Wirklich alle Punkte im Filter (" & Filter_Punkte.Count & " Punkte) löschen?",
                                               MessageBoxButtons.YesNoCancel, MessageBoxDefaultButton.Button3, MessageBoxIcon.Question, -1)
                        If r = Microsoft.VisualBasic.MsgBoxResult.No Then GoTo WEITER
                        ' Only Yes continues; Cancel or any other result ends the handler before
                        ' anything is deleted.
                        If r <> Microsoft.VisualBasic.MsgBoxResult.Yes Then Exit Sub
                        r = Microsoft.VisualBasic.MsgBoxResult.Ok
                        alle_im_Filter = True
                    Case 2
                        r = Microsoft.VisualBasic.MsgBoxResult.Cancel
                End Select
            End If

            If r <> Microsoft.VisualBasic.MsgBoxResult.Ok Then Exit Sub

            ' The edited flag is set before any list is touched, as soon as the deletion is
            ' confirmed.
            _Punkte_wurden_bearbeitet = True

            If Not alle_im_Filter Then
                ' If the same point number exists both as an ALT and a NEU variant, the point
                ' object is kept and only its Lagen and Höhen are deleted. ist_Altpunkt is read
                ' from the first Lage before deletion, and it decides which half (Alt or Neu
                ' entries) is stripped from the filter and global copies.
                Dim neupunkt_vorhanden As Boolean = Punkt_als_ALT_und_NEU_Punkt_vorhanden(Punkt_aktuell.Punktnummer)
                Dim ist_Altpunkt As Boolean = Punkt_aktuell.Lagen(0).ist_Alt_Lage
                If Not neupunkt_vorhanden Then
                    Punkt_aktuell.Löschen()
                Else
                    For i = 0 To Punkt_aktuell.Lagen.Count - 1
                        Punkt_aktuell.Lagen(i).Löschen()
                    Next
                    For i = 0 To Punkt_aktuell.Höhen.Count - 1
                        Punkt_aktuell.Höhen(i).Löschen()
                    Next
                End If

                'Filter
                If _Filter_Modus Then
                    If Filter_Punkte.Count = 0 Then Exit Sub
                    ' Only points with an ID above 0 are looked up in Filter_Punkte, and entries
                    ' are matched by ID rather than by reference.
                    If Punkt_aktuell.ID > 0 Then
                        For i = 0 To Filter_Punkte.Count - 1
                            If Filter_Punkte.Item(i).ID = Punkt_aktuell.ID Then
                                If Not neupunkt_vorhanden Then
                                    Filter_Punkte.RemoveAt(i)
                                Else
                                    If Filter_Punkte.Item(i).Lagen.Count > 0 Then
                                        ' The loop runs backwards so that RemoveAt(j) never shifts
                                        ' an index that has not been visited yet.
                                        For j = Filter_Punkte.Item(i).Lagen.Count - 1 To 0 Step -1
                                            If ist_Altpunkt Then
                                                If Filter_Punkte.Item(i).Lagen.Item(j).ist_Alt_Lage Then Filter_Punkte.Item(i).Lagen.RemoveAt(j)
                                            Else
                                                If Not Filter_Punkte.Item(i).Lagen.Item(j).ist_Alt_Lage Then Filter_Punkte.Item(i).Lagen.RemoveAt(j)
                                            End If
                                        Next
                                    End If
                                    If Filter_Punkte.Item(i).Höhen.Count > 0 Then
                                        For j = Filter_Punkte.Item(i).Höhen.Count - 1 To 0 Step -1
                                            If ist_Altpunkt Then
                                                If Filter_Punkte.Item(i).Höhen.Item(j).ist_Alt_Höhe Then Filter_Punkte.Item(i).Höhen.RemoveAt(j)
                                            Else
                                                If Not Filter_Punkte.Item(i).Höhen.Item(j).ist_Alt_Höhe Then Filter_Punkte.Item(i).Höhen.RemoveAt(j)
                                            End If
                                        Next
                                    End If
                                End If
                                ' Leaving after the first ID match is required: after RemoveAt(i),
                                ' the loop bound fixed at the start would run past the end of the
                                ' shortened list.
                                Exit For
                            End If
                        Next
                    End If
                End If

                'Punktebestand
                If Globale_Objekte.Punkte.Count = 0 Then Exit Sub
                ' The global point list is cleaned in the same way as the filter list: the whole
                ' entry is removed, or only the Alt or Neu Lagen and Höhen.
                If Punkt_aktuell.ID > 0 Then
                    For i = 0 To Globale_Objekte.Punkte.Count - 1
                        If Globale_Objekte.Punkte.Item(i).ID = Punkt_aktuell.ID Then
                            If Not neupunkt_vorhanden Then
                                Globale_Objekte.Punkte.RemoveAt(i)
                            Else
                                If Globale_Objekte.Punkte.Item(i).Lagen.Count > 0 Then
                                    For j = Globale_Objekte.Punkte.Item(i).Lagen.Count - 1 To 0 Step -1
                                        If ist_Altpunkt Then
                                            If Globale_Objekte.Punkte.Item(i).Lagen.Item(j).ist_Alt_Lage Then Globale_Objekte.Punkte.Item(i).Lagen.RemoveAt(j)
                                        Else
                                            If Not Globale_Objekte.Punkte.Item(i).Lagen.Item(j).ist_Alt_Lage Then Globale_Objekte.Punkte.Item(i).Lagen.RemoveAt(j)
                                        End If
                                    Next
                                End If
                                If Globale_Objekte.Punkte.Item(i).Höhen.Count > 0 Then
                                    For j = Globale_Objekte.Punkte.Item(i).Höhen.Count - 1 To 0 Step -1
                                        If ist_Altpunkt Then
                                            If Globale_Objekte.Punkte.Item(i).Höhen.Item(j).ist_Alt_Höhe Then Globale_Objekte.Punkte.Item(i).Höhen.RemoveAt(j)
                                        Else
                                            If Not Globale_Objekte.Punkte.Item(i).Höhen.Item(j).ist_Alt_Höhe Then Globale_Objekte.Punkte.Item(i).Höhen.RemoveAt(j)
                                        End If
                                    Next
                                End If
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' The point leaves the form's own list last, and the index moves back by one but
                ' never below 0. For example, deleting index 3 shows index 2, and deleting index 0
                ' shows the new index 0.
                Punkte.RemoveAt(Position_Punkt)
                If Position_Punkt >= 1 Then
                    Position_Punkt -= 1
                Else
                    Position_Punkt = 0
                End If
                Punkt_anzeigen(False)
            Else
                'ALLE IM FILTER LÖSCHEN
                Dim mycontrol As ctrlBitteWarten
                ' The progress control is only shown for 100 or more filtered points. The form is
                ' disabled and DoEvents lets the wait cursor and control appear before the long
                ' loop starts.
                Dim warten As Boolean = (Filter_Punkte.Count >= 100)
                If warten Then
                    mycontrol = New ctrlBitteWarten
                    mycontrol.Starten(Me, Filter_Punkte.Count, "", "lösche " & Filter_Punkte.Count & " Punkte", False, False)
                End If
                Cursor_Waitcursor()
                Me.Enabled = False
                Application.DoEvents()

                Dim anz_punkte As Integer = 0
                Dim j As Integer = 0
                Dim schritte As Integer = 0

                ' For every point in Me.Punkte, the first entry with the same ID is looked up in
                ' Globale_Objekte.Punkte. Points without a match are skipped and not counted.
                For i = 0 To Me.Punkte.Count - 1
                    For j = 0 To Globale_Objekte.Punkte.Count - 1
                        If Globale_Objekte.Punkte.Item(j).ID = Me.Punkte.Item(i).ID Then
                            Dim has_alt As Boolean = False
                            Dim has_neu As Boolean = False

                            ' has_alt and has_neu are taken from the Lage flags of the global
                            ' entry. Only when both are true does the entry carry two variants. In
                            ' that case only the half matching this point's first Lage is deleted;
                            ' otherwise the whole global point is deleted and removed.
                            For e = 0 To Globale_Objekte.Punkte.Item(j).Lagen.Count - 1
                                If Globale_Objekte.Punkte.Item(j).Lagen.Item(e).ist_Alt_Lage Then has_alt = True Else has_neu = True
                            Next

                            If has_alt AndAlso has_neu Then
                                Dim ist_Altpunkt As Boolean = Me.Punkte.Item(i).Lagen(0).ist_Alt_Lage
                                If Globale_Objekte.Punkte.Item(j).Lagen.Count > 0 Then
                                    ' The backward loop keeps RemoveAt(k) from skipping entries.
                                    ' Löschen is called on each entry before it leaves the list.
                                    For k = Globale_Objekte.Punkte.Item(j).Lagen.Count - 1 To 0 Step -1
                                        If ist_Altpunkt Then
                                            If Globale_Objekte.Punkte.Item(j).Lagen.Item(k).ist_Alt_Lage Then
                                                Globale_Objekte.Punkte.Item(j).Lagen.Item(k).Löschen()
                                                Globale_Objekte.Punkte.Item(j).Lagen.RemoveAt(k)
                                            End If
                                        Else
                                            If Not Globale_Objekte.Punkte.Item(j).Lagen.Item(k).ist_Alt_Lage Then
                                                Globale_Objekte.Punkte.Item(j).Lagen.Item(k).Löschen()
                                                Globale_Objekte.Punkte.Item(j).Lagen.RemoveAt(k)
                                            End If
                                        End If
                                    Next
                                End If
                                If Globale_Objekte.Punkte.Item(j).Höhen.Count > 0 Then
                                    For k = Globale_Objekte.Punkte.Item(j).Höhen.Count - 1 To 0 Step -1
                                        If ist_Altpunkt Then
                                            If Globale_Objekte.Punkte.Item(j).Höhen.Item(k).ist_Alt_Höhe Then
                                                Globale_Objekte.Punkte.Item(j).Höhen.Item(k).Löschen()
                                                Globale_Objekte.Punkte.Item(j).Höhen.RemoveAt(k)
                                            End If
                                        Else
                                            If Not Globale_Objekte.Punkte.Item(j).Höhen.Item(k).ist_Alt_Höhe Then
                                                Globale_Objekte.Punkte.Item(j).Höhen.Item(k).Löschen()
                                                Globale_Objekte.Punkte.Item(j).Höhen.RemoveAt(k)
                                            End If
                                        End If
                                    Next
                                End If
                            Else
                                Globale_Objekte.Punkte.Item(j).Löschen()
                                Globale_Objekte.Punkte.RemoveAt(j)
                            End If
                            ' anz_punkte counts matched points, including those where only one
                            ' variant was removed, and feeds the closing message.
                            anz_punkte += 1
                            If warten Then
                                schritte += 1
                                ' Progress is reported in batches of 25, with a DoEvents after
                                ' each batch. For example, 130 matched points give 5 steps of 25,
                                ' and the last 5 are not reported before the control is closed.
                                If schritte >= 25 Then
                                    mycontrol.PerformStep(schritte)
                                    schritte = 0
                                    Application.DoEvents()
                                End If
                            End If
                            ' Exit For also keeps the inner loop from reading past the end after
                            ' RemoveAt(j) has shortened the global list.
                            Exit For
                        End If
                    Next
                Next

                If warten Then
                    mycontrol.Hide()
                    mycontrol.Dispose()
                End If
                Messagebox_mit_Standardbuttons_anzeigen(anz_punkte & " Punkte gelöscht.",
                                               MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, -1)
                ' After a bulk delete the last filter is dropped and filter mode is left through
                ' the Filter_Modus property, not through the _Filter_Modus field read above.
                Letzter_Ausgeführter_Filter = Nothing
                Filter_Modus = False

                ' Restores the cursor and re-enables the form that was disabled before the loop.
                Cursor_Default()
                Me.Enabled = True
                Application.DoEvents()
            End If
        ElseIf DetailView1.Pages(1).IsCurrent Then
            'Lagen
            If _Lagen_aktueller_Punkt.Count <= 1 Then
                Messagebox_mit_Standardbuttons_anzeigen("Mindestens eine Lage zum Punkt benötigt!",
                                             System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxIcon.None, -1)
                Exit Sub
            End If
            Dim r As Microsoft.VisualBasic.MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen("Lage löschen?",
                                               System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxDefaultButton.Button2, System.Windows.Forms.MessageBoxIcon.None, -1)
            ' The deletion runs only when the helper's result equals MsgBoxResult.Ok; any other
            ' result leaves everything unchanged.
            If r = Microsoft.VisualBasic.MsgBoxResult.Ok Then
                _Punkte_wurden_bearbeitet = True
                ' The ID of the deleted Lage is collected in a list so that the filter and global
                ' copies can be matched with Contains. Löschen runs before the ID is read.
                Dim ids_to_delete As New List(Of Integer)
                Lage_aktuell.Löschen()
                ids_to_delete.Add(Lage_aktuell.ID)

                ' The parent's ID is captured once and used to find the same point in
                ' Filter_Punkte and in Globale_Objekte.Punkte.
                Dim PUNKTID As Integer = Me.Punkt_aktuell.ID

                'Filter
                If _Filter_Modus Then
                    If Filter_Punkte.Count = 0 Then Exit Sub
                    If PUNKTID > 0 Then
                        For i = 0 To Filter_Punkte.Count - 1
                            If Filter_Punkte.Item(i).ID = PUNKTID Then
                                ' A matching point without Lagen has nothing to remove, so the
                                ' search ends there.
                                If Filter_Punkte.Item(i).Lagen.Count <= 0 Then Exit For
                                For j = Filter_Punkte.Item(i).Lagen.Count - 1 To 0 Step -1
                                    If ids_to_delete.Contains(Filter_Punkte.Item(i).Lagen.Item(j).ID) Then
                                        Filter_Punkte.Item(i).Lagen.RemoveAt(j)
                                    End If
                                Next
                                Exit For
                            End If
                        Next
                    End If
                End If
                'Punktebestand
                If Globale_Objekte.Punkte.Count = 0 Then Exit Sub
                If PUNKTID > 0 Then
                    For i = 0 To Globale_Objekte.Punkte.Count - 1
                        If Globale_Objekte.Punkte.Item(i).ID = PUNKTID Then
                            If Globale_Objekte.Punkte.Item(i).Lagen.Count <= 0 Then Exit For
                            For j = Globale_Objekte.Punkte.Item(i).Lagen.Count - 1 To 0 Step -1
                                If ids_to_delete.Contains(Globale_Objekte.Punkte.Item(i).Lagen.Item(j).ID) Then
                                    Globale_Objekte.Punkte.Item(i).Lagen.RemoveAt(j)
                                End If
                            Next
                            Exit For
                        End If
                    Next
                End If

                ' Removes the Lage from the current point's list and steps the index back, never
                ' below 0, as with points.
                _Lagen_aktueller_Punkt.RemoveAt(Position_Lagen)
                If Position_Lagen >= 1 Then
                    Position_Lagen -= 1
                Else
                    Position_Lagen = 0
                End If
                ' The point page is redrawn before the Lage page so that both show the state after
                ' the delete.
                Punkt_anzeigen(False)
                Lage_anzeigen(False)
            End If
        ElseIf DetailView1.Pages(2).IsCurrent Then
            'Höhen
            If _Höhen_aktueller_Punkt.Count = 0 Then Exit Sub
            ' Unlike Lagen, Höhen may be deleted down to none; the handler only stops when there
            ' is nothing left to delete.
            Dim r As Microsoft.VisualBasic.MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen("Höhe löschen?",
                                               System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxDefaultButton.Button2, System.Windows.Forms.MessageBoxIcon.None, -1)
            If r = Microsoft.VisualBasic.MsgBoxResult.Ok Then
                _Punkte_wurden_bearbeitet = True
                ' The Höhe deletion follows the same steps as the Lage deletion: Löschen is
                ' called, then the ID is removed from the filter copy and the global copy of the
                ' parent point.
                Dim ids_to_delete As New List(Of Integer)
                Höhe_aktuell.Löschen()
                ids_to_delete.Add(Höhe_aktuell.ID)

                Dim PUNKTID As Integer = Me.Punkt_aktuell.ID

                'Filter
                If _Filter_Modus Then
                    If Filter_Punkte.Count = 0 Then Exit Sub
                    If PUNKTID > 0 Then
                        For i = 0 To Filter_Punkte.Count - 1
                            If Filter_Punkte.Item(i).ID = PUNKTID Then
                                If Filter_Punkte.Item(i).Höhen.Count <= 0 Then Exit For
                                For j = Filter_Punkte.Item(i).Höhen.Count - 1 To 0 Step -1
                                    If ids_to_delete.Contains(Filter_Punkte.Item(i).Höhen.Item(j).ID) Then
                                        Filter_Punkte.Item(i).Höhen.RemoveAt(j)
                                    End If
                                Next
                                Exit For
                            End If
                        Next
                    End If
                End If
                'Punktebestand
                If Globale_Objekte.Punkte.Count = 0 Then Exit Sub
                If PUNKTID > 0 Then
                    For i = 0 To Globale_Objekte.Punkte.Count - 1
                        If Globale_Objekte.Punkte.Item(i).ID = PUNKTID Then
                            If Globale_Objekte.Punkte.Item(i).Höhen.Count <= 0 Then Exit For
                            For j = Globale_Objekte.Punkte.Item(i).Höhen.Count - 1 To 0 Step -1
                                If ids_to_delete.Contains(Globale_Objekte.Punkte.Item(i).Höhen.Item(j).ID) Then
                                    Globale_Objekte.Punkte.Item(i).Höhen.RemoveAt(j)
                                End If
                            Next
                            Exit For
                        End If
                    Next
                End If

                ' Removes the Höhe from the current point's list and clamps the index at 0. For
                ' example, deleting index 0 of two Höhen shows the remaining one at index 0.
                _Höhen_aktueller_Punkt.RemoveAt(Position_Höhen)
                If Position_Höhen >= 1 Then
                    Position_Höhen -= 1
                Else
                    Position_Höhen = 0
                End If
                Punkt_anzeigen(False)
                Höhe_anzeigen(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False in single-point mode, when no point is current, or when the first Lage is
    ''' flagged ist_Alt_Lage; in all other cases it returns True. Lagen(0) must exist, which the
    ''' at-least-one-Lage rule in the delete handler keeps.
    ''' </summary>
    Private Function Punkt_aktuell_ist_Neupunkt() As Boolean
        If Me._Einzelpunktmodus Then Return False

        If Me.Punkt_aktuell Is Nothing Then Return False
        If Me.Punkt_aktuell.Lagen(0).ist_Alt_Lage Then Return False
        Return True
    End Function
#End Region
End Class
