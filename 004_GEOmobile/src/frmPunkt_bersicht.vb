' Shows the loaded points as a grid with one row per old ("A") and new ("N") position, giving
' coordinates and a status column, and lets the user search by point number, sort by column,
' filter, add, edit and delete points. Points from Globale_Objekte are first narrowed to the
' current LSTs, or come from the last filter result. Punkte_Liste_zu_Grid_Liste turns them into
' GridPunkt entries. Tabelle_füllen then keeps those matching the search text, expands each into
' one or two SortRow entries, sorts them and loads them into GridPunkte. Column 4 of every row
' holds the key "A <PNR>" or "N <PNR>", which selection, editing, deletion and styling read back.
' Filter_Modus decides which of the two GridPunkt lists is shown, and edits or deletions rebuild
' or patch those lists before the table is refilled.
Imports GEO_mobile.Standard_Klasse_Punktattribute
Imports GEO_mobile.GEOINT_INI
Public Class frmPunktübersicht

  ''' <summary>
  ''' Per-point grid entry. It holds the standard old and new location picked for the displayed LSTs
  ''' (either may be Nothing), the decimal form of the PNR used for ordering, and flags that append
  ''' "*" to the LST column when more than one matching location exists.
  ''' </summary>
  Private Class GridPunkt
    Public PunktID As Integer
    Public PNR As String
    Public PNR_für_Sortierung As Decimal
    Public Lage_ALT As Lage
    Public Lage_NEU As Lage
    Public ALT_hat_mehrere_LSTs As Boolean
    Public NEU_hat_mehrere_LSTs As Boolean
  End Class

  ''' <summary>
  ''' One future grid row. It holds the ready-made Row, its source GridPunkt, whether it is the old
  ''' ("A") row, and its Y/X as numbers, so coordinate sorting compares doubles instead of the
  ''' formatted "0.000" strings.
  ''' </summary>
  Private Class SortRow
    Public Row As Resco.Controls.SmartGrid.Row
    Public Punkt As GridPunkt
    ''' <summary>
    ''' Set only for old-location rows. New-location rows keep the default False, which the
    ''' tie-breaking swap after sorting depends on.
    ''' </summary>
    Public ist_Alt As Boolean
    Public X As Double
    Public Y As Double
  End Class

  ''' <summary>
  ''' The GridPunkt lists for the normal view and for filter results are kept side by side, and
  ''' Punkte_für_Grid returns one of them according to Filter_Modus.
  ''' </summary>
  Private _Punkte_für_Grid_aktuelle_LSTs As New List(Of GridPunkt)
  Private _Punkte_für_Grid_Filter As New List(Of GridPunkt)
  ''' <summary>
  ''' Only the GST_bzw_DES_in_Grid_anzeigen setter changes this, so it can only be True while column
  ''' 3 shows DES.
  ''' </summary>
  Private _DES_in_Grid_anzeigen As Boolean = False
  Private _GST_bzw_DES_in_Grid_anzeigen As Boolean = True
  ''' <summary>
  ''' Setting this also decides what column 3 shows and its header. False shows the LST status. True
  ''' shows GST, or DES when the INI setting for the kind reads "des" in any letter case. The DES
  ''' flag is cleared first, so switching back to LST or GST never leaves it set.
  ''' </summary>
  Private Property GST_bzw_DES_in_Grid_anzeigen As Boolean
    Get
      Return Me._GST_bzw_DES_in_Grid_anzeigen
    End Get
    Set(Value As Boolean)
      Me._GST_bzw_DES_in_Grid_anzeigen = Value
      Me._DES_in_Grid_anzeigen = False
      If Value = False Then
        Me.GridPunkte.Columns.Item(3).HeaderText = "LST"
      Else
        If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Punktliste_GST_bzw_DES_anzeigen_Art).ToLower = "des" Then
          Me._DES_in_Grid_anzeigen = True
          Me.GridPunkte.Columns.Item(3).HeaderText = "DES"
        Else
          Me.GridPunkte.Columns.Item(3).HeaderText = "GST"
        End If
      End If
    End Set
  End Property
  Private _Filter_Modus As Boolean
  Private Property Filter_Modus As Boolean
    Get
      Return Me._Filter_Modus
    End Get
    Set(value As Boolean)
      Me._Filter_Modus = value
      ' Red bold text on the filter button tells the user that the grid shows filter results
      ' rather than all current-LST points.
      Me.cmdFilter.ForeColor = If(value, Color.Red, Color.Black)
      Me.cmdFilter.Font = New Font(Me.cmdFilter.Font.Name, Me.cmdFilter.Font.Size, If(value, FontStyle.Bold, FontStyle.Regular))
    End Set
  End Property
  ''' <summary>
  ''' Every search, fill and filter step reads its points through this property, so toggling
  ''' Filter_Modus is enough to switch the data source.
  ''' </summary>
  Private ReadOnly Property Punkte_für_Grid As List(Of GridPunkt)
    Get
      If Me.Filter_Modus = True Then
        Return Me._Punkte_für_Grid_Filter
      Else
        Return Me._Punkte_für_Grid_aktuelle_LSTs
      End If
    End Get
  End Property
  Private _Suchrichtung_von_links As Boolean = False
  ''' <summary>
  ''' The optional parameter lets callers change the direction without refilling. With its default
  ''' True, the table is refilled only when the search box holds non-blank text, because the same
  ''' text can match other points from the other end.
  ''' </summary>
  Private Property Suchrichtung_von_links(Optional ByVal Liste_aktualisieren As Boolean = True) As Boolean
    Get
      Return Me._Suchrichtung_von_links
    End Get
    Set(value As Boolean)
      Me._Suchrichtung_von_links = value
      If value = True Then
        Me.cmdSuchrichtung.Text = "PNR von links suchen:"
      Else
        Me.cmdSuchrichtung.Text = "PNR von rechts suchen:"
      End If
      If Not Me.txtPNR_Suche.Text Is Nothing AndAlso Me.txtPNR_Suche.Text.Trim <> String.Empty Then
        If Liste_aktualisieren Then
          Me.Tabelle_füllen(False)
        End If
      End If
    End Set
  End Property
  ''' <summary>
  ''' Points from Globale_Objekte.Punkte that own at least one location with a current LST. This
  ''' list is the input for the normal grid list and for the edit dialog outside filter mode.
  ''' </summary>
  Private _Punkte_Liste_nur_mit_aktuellen_LSTs As New List(Of Punkt)

  Private _vorhandene_Fotos As New Dictionary(Of String, List(Of String))
  ''' <summary>
  ''' While True, losing focus from the search box or from DetailView1 pulls the focus back to the
  ''' search box. Closing clears it so the focus handlers stop doing this.
  ''' </summary>
  Private _PNR_Fokus_aktiv As Boolean
  ''' <summary>
  ''' Grid column used for sorting: 1 sorts by Y, 2 by X, 3 by the column-3 text, and any other
  ''' value by the numeric PNR.
  ''' </summary>
  Private _Sortierung_nach_SpaltenNr As Integer = 0
  Private _Sortierung_aufsteigend As Boolean = True
  ''' <summary>
  ''' The refocus flag is cleared first so the LostFocus handlers don't move focus while the form
  ''' closes. The search direction is reset without refilling, the grid goes back to its first cell,
  ''' and the last filter is forgotten.
  ''' </summary>
  Private Sub frmPunktübersicht_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    Me._PNR_Fokus_aktiv = False
    Me.Suchrichtung_von_links(False) = False
    Me.GridPunkte.EnsureVisible(0, 0)
    Me.GridPunkte.ActivateCell(0, 0)
    Globale_Objekte.Letzter_Ausgeführter_Filter = Nothing
  End Sub

  ''' <summary>
  ''' Builds the list of the main LST plus the optional LSTs, then adds each point once, at its
  ''' first location whose Lagestatus is in that list. For example, with LST "X" and optional "Y", a
  ''' point with locations "Z" and "Y" is added, while one with only "Z" is left out.
  ''' </summary>
  Private Sub Punkte_Liste_nur_mit_aktuellen_LSTs_erstellen()
    Me._Punkte_Liste_nur_mit_aktuellen_LSTs.Clear()
    Dim ListeLSTs As New List(Of String)
    ListeLSTs.AddRange(Parameter.optionale_LSTs_als_Liste)
    ListeLSTs.Add(Parameter.LST)
    For i As Integer = 0 To Globale_Objekte.Punkte.Count - 1
      With Globale_Objekte.Punkte.Item(i)
        For i2 As Integer = 0 To .Lagen.Count - 1
          If ListeLSTs.Contains(.Lagen.Item(i2).Lagestatus) Then
            Me._Punkte_Liste_nur_mit_aktuellen_LSTs.Add(Globale_Objekte.Punkte.Item(i))
            Exit For
          End If
        Next i2
      End With
    Next i
  End Sub

  ''' <summary>
  ''' Position is clamped to Maximum. Above 9999 points the shorter "Pkt" label is used, and
  ''' portrait screens override both forms with "n / m". Example: (3, 12000) gives "Pkt 3 von
  ''' 12000", or "3 / 12000" in portrait.
  ''' </summary>
  Private Sub Aktualisiere_Punktposition(ByVal Position As Integer,
                                         ByVal Maximum As Integer)
    If Position > Maximum Then Position = Maximum
    If Maximum > 9999 Then
      Me.HeaderTitel2.Label = "Pkt " & CStr(Position) & " von " & CStr(Maximum)
    Else
      Me.HeaderTitel2.Label = "Punkt " & CStr(Position) & " von " & CStr(Maximum)
    End If
    If ist_Hochformat_Bildschirm() Then
      Me.HeaderTitel2.Label = CStr(Position) & " / " & CStr(Maximum)
    End If
    Me.DetailView1.Refresh()
  End Sub
  ''' <summary>
  ''' Order matters here. The lists are built before the first fill, and the fill gets the preselect
  ''' "dummy", which becomes the key "A dummy". Selektiere_PNR finds no such row, so the first row
  ''' stays active. The focus flag is set only after the fill, then Fokus_PNR puts the cursor into
  ''' the search box.
  ''' </summary>
  Private Sub frmPunktübersicht_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    Me.KeyPreview = True : Skalieren(Me, 0, 0) : Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
    If Me.GST_bzw_DES_in_Grid_anzeigen Then
      Me.HeaderTitel.Label = "Punktliste [LST " & Parameter.LST & "]"
    Else
      Me.HeaderTitel.Label = "Punktliste"
    End If
    ' Shows "Punkt 0 von 0" until the fill below reports the real row count.
    Me.Aktualisiere_Punktposition(0, 0)
    Me.Filter_Modus = False
    Me.Punkte_Liste_nur_mit_aktuellen_LSTs_erstellen()
    frmPunktübersicht.Punkte_Liste_zu_Grid_Liste(Me._Punkte_Liste_nur_mit_aktuellen_LSTs, Me._Punkte_für_Grid_aktuelle_LSTs, True, Punktfilter.mögliche_PunktArten.Neu_und_Alt)
    Me.txtPNR_Suche.Text = ""
    Me.Tabelle_füllen(, "dummy")
    Me._PNR_Fokus_aktiv = True : Me.Fokus_PNR()
  End Sub
 
  ''' <summary>
  ''' Converts Punkt objects into GridPunkt entries in the given target list, which is cleared
  ''' first. PunktArt limits which standard location (old, new or both) is looked up.
  ''' nur_aktuelle_LSTs decides whether points without a standard location are dropped or fall back
  ''' to any of their locations. Helper points can also be removed by their GST.
  ''' </summary>
  Private Shared Sub Punkte_Liste_zu_Grid_Liste(ByRef Punkte As List(Of Punkt),
                                                ByRef Punkte_für_Grid As List(Of GridPunkt),
                                                Optional ByVal nur_aktuelle_LSTs As Boolean = True,
                                                Optional ByVal PunktArt As Punktfilter.mögliche_PunktArten = Punktfilter.mögliche_PunktArten.Neu_und_Alt)
    ' Funktionen.Punktliste_sortieren is called on the caller's list itself before it is read.
    Funktionen.Punktliste_sortieren(Punkte, False)
    Punkte_für_Grid.Clear()
    Dim Punktstatus_Liste As New List(Of String)
    Punktstatus_Liste.AddRange(Parameter.optionale_LSTs_als_Liste)
    Punktstatus_Liste.Add(Parameter.LST)
    ' Linienhilfspunkte entfernen?
    Dim Hilfspunkte_wie_Detailpunkte_anzeigen As Boolean = INI_Wert_lesen(INIWert.Linien_Hilfspunkte_suchen) = "1"
    Dim Linien_Hilfspunkte_GST As String = INI_Wert_lesen(INIWert.Linien_Hilfspunkte_GST)
    If Linien_Hilfspunkte_GST = String.Empty Then Hilfspunkte_wie_Detailpunkte_anzeigen = True
    For i As Integer = 0 To Punkte.Count - 1
      Dim GridPunkt As New GridPunkt
      With GridPunkt
        .PunktID = Punkte.Item(i).ID
        .PNR = Punkte.Item(i).Punktnummer
        .PNR_für_Sortierung = Punkte.Item(i).Punktnummer_Decimal

        ' Only the standard location(s) asked for by PunktArt are looked up, and the other one
        ' stays Nothing. For nur_Neu, Lage_ALT stays Nothing, so no "A" row is produced.
        If (PunktArt = Punktfilter.mögliche_PunktArten.Neu_und_Alt) Then
          Call Punkt_Standard_Lage_und_Höhe_ermitteln_ALT_und_NEU(Punkte.Item(i), .Lage_ALT, Nothing, .Lage_NEU, Nothing, "", "", True, True, False)
        ElseIf (PunktArt = Punktfilter.mögliche_PunktArten.nur_Neu) Then
          Call Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Punkte.Item(i), .Lage_NEU, Nothing, "", "", True, True, False)
        ElseIf (PunktArt = Punktfilter.mögliche_PunktArten.nur_Alt) Then
          Call Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkte.Item(i), .Lage_ALT, Nothing, "", "", True, True, False)
        End If

        ' Neither kind of standard location was found for the current LSTs.
        If .Lage_ALT Is Nothing AndAlso .Lage_NEU Is Nothing Then
          ' Punkt hat keine Lage für die angezeigten LSTs (Hilfspunkte)
          If nur_aktuelle_LSTs = True Then
            Continue For
          Else
            ' Falls back to the first old and the first new location of any status, still
            ' respecting PunktArt. Any further location of the same kind only sets the matching
            ' "more than one" flag.
            For i2 As Integer = 0 To Punkte.Item(i).Lagen.Count - 1
              If Punkte.Item(i).Lagen.Item(i2).ist_Alt_Lage = True Then
                If (PunktArt <> Punktfilter.mögliche_PunktArten.nur_Neu) Then
                  If .Lage_ALT Is Nothing Then
                    .Lage_ALT = Punkte.Item(i).Lagen.Item(i2)
                  Else
                    .ALT_hat_mehrere_LSTs = True
                  End If
                End If
              ElseIf (PunktArt <> Punktfilter.mögliche_PunktArten.nur_Alt) Then
                If .Lage_NEU Is Nothing Then
                  .Lage_NEU = Punkte.Item(i).Lagen.Item(i2)
                Else
                  .NEU_hat_mehrere_LSTs = True
                End If
              End If
            Next i2
          End If
          ' Punkt hat eine Lage für die angezeigten LSTs
        Else
          ' Counts only locations whose status is a current LST, to decide the "*" marker.
          ' Example: two old locations with the main LST and an optional LST give Anzahl_ALT = 2,
          ' so the old row shows "*".
          Dim Anzahl_ALT As Integer = 0
          Dim Anzahl_NEU As Integer = 0
          For i2 As Integer = 0 To Punkte.Item(i).Lagen.Count - 1
            If Punktstatus_Liste.Contains(Punkte.Item(i).Lagen.Item(i2).Lagestatus) = True Then
              If Punkte.Item(i).Lagen.Item(i2).ist_Alt_Lage Then
                Anzahl_ALT += 1
              Else
                Anzahl_NEU += 1
              End If
            End If
          Next
          If Anzahl_ALT > 1 Then .ALT_hat_mehrere_LSTs = True
          If Anzahl_NEU > 1 Then .NEU_hat_mehrere_LSTs = True
        End If

        ' Removes helper-point locations by GST. A point left with neither location gets no grid
        ' entry at all.
        If Hilfspunkte_wie_Detailpunkte_anzeigen = False Then
          If .Lage_ALT Is Nothing = False AndAlso .Lage_ALT.ALKIS_Genauigkeitsstufe = Linien_Hilfspunkte_GST Then .Lage_ALT = Nothing
          If .Lage_NEU Is Nothing = False AndAlso .Lage_NEU.ALKIS_Genauigkeitsstufe = Linien_Hilfspunkte_GST Then .Lage_NEU = Nothing
          If .Lage_ALT Is Nothing AndAlso .Lage_NEU Is Nothing Then Continue For
        End If
      End With
      Punkte_für_Grid.Add(GridPunkt)
    Next i


  End Sub
  ''' <summary>
  ''' Escape closes the form. Enter opens the edit dialog for the selected row, except when neither
  ''' the grid nor the search box has focus and the on-screen keyboard setting is not "all fields".
  ''' </summary>
  Private Sub frmPunktübersicht_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
    If e.KeyChar = Chr(Keys.Escape) Then Me.Close()
    If e.KeyChar = Chr(Keys.Enter) Then
      If Me.GridPunkte.Focused = False Then
        ' bei Touchspot auch als Suchfeld funktioniert aber der Grid verliert den Focus.
        If Not Me.DetailView1.SelectedItem Is Me.txtPNR_Suche Then ' Bei Touchspot MUSS dies immer als Suchfeld behandelt werden aber auch für Rechner gleich!
          If Globale_Objekte.INI_Werte.Bildschirmtastatur_anzeigen <> INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.alle_Felder Then
            ' Skips the edit but still runs the search-box and shortcut handling below.
            GoTo tu_nix
          End If
        End If
      End If
      Me.Gewählten_Punkt_bearbeiten()
      e.Handled = True
    End If
tu_nix:
    ' Keys typed while the search box is selected go to the shared PNR input handler, which may
    ' mark them as handled.
    If Me.DetailView1.Focused AndAlso Me.DetailView1.SelectedItem Is Me.txtPNR_Suche Then
      Call PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, Me.txtPNR_Suche, e.Handled, True, False, False, 1)
    End If
    ' "f" and "g", in either case, open the filter dialog and the point graphic.
    If Char.ToLower(e.KeyChar) = "f" Then ' Filter
      e.Handled = True
      Call Me.cmdFilter_Click(Me.cmdFilter, New System.EventArgs)
    ElseIf Char.ToLower(e.KeyChar) = "g" Then ' Grafik
      e.Handled = True
      Call Grafik_aufrufen()
    End If
  End Sub

  ''' <summary>
  ''' Disposes any earlier point-matrix form, creates a new one if needed, loads all global points
  ''' into it, and shows it modally. It is disposed again after closing.
  ''' </summary>
  Private Shared Sub Grafik_aufrufen()
    Call Form_Dispose_x86(Globale_Objekte.myfrmPunktmatrix)
    If Globale_Objekte.myfrmPunktmatrix Is Nothing Then Globale_Objekte.myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
    Globale_Objekte.myfrmPunktmatrix.ReInit(Globale_Objekte.Punkte, 0, True, False, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)
    Globale_Objekte.myfrmPunktmatrix.ShowDialog()
    Call Form_Dispose_x86(Globale_Objekte.myfrmPunktmatrix)
  End Sub

  Private Sub frmPunktübersicht_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    ' A device key that the keyboard mapping reports as TAB, but which is not Keys.Tab itself, is
    ' turned into a real {TAB}. "+{TAB}" moves backwards when Shift is held.
    If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
      e.Handled = True : Call Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
    ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
      e.Handled = True
      ' F10 acts as the close button, but only when that button is visible and enabled.
      If Me.cmdSchließen.Visible AndAlso Me.cmdSchließen.Enabled Then Me.cmdSchließen_Click(Me.cmdSchließen, New System.EventArgs)
    Else
      ' The arrow keys move the active row here and are marked handled, so the grid and search box
      ' don't process them again. The row stays within 0 and the last index.
      If e.KeyCode = Keys.Down Then ' Pfeil unten
        If Me.GridPunkte.ActiveRowIndex < Me.GridPunkte.Rows.Count - 1 Then
          Me.GridPunkte.ActiveRowIndex += 1
        End If
        e.Handled = True
      ElseIf e.KeyCode = Keys.Up Then ' Pfeil oben
        If Me.GridPunkte.ActiveRowIndex > 0 Then
          Me.GridPunkte.ActiveRowIndex -= 1
        End If
        e.Handled = True
      End If
      If e.KeyCode = Keys.PageUp OrElse e.KeyCode = Keys.PageDown Then
        If Me.GridPunkte.Rows.Count > 0 Then
          e.Handled = True
          ' Page size is the number of rows that fit below the header. Example: height 200, header
          ' 20, row height 18 gives 180 / 18 = 10 rows per PageUp/PageDown, clamped to the first
          ' or last row.
          Dim Seitengröße As Integer = CType((Me.GridPunkte.Height - Me.GridPunkte.ColumnHeaderHeight) / Me.GridPunkte.RowHeight, Integer)
          If e.KeyCode = Keys.PageDown Then
            If Me.GridPunkte.ActiveRowIndex + Seitengröße < Me.GridPunkte.Rows.Count - 1 Then
              Me.GridPunkte.ActiveRowIndex += Seitengröße
            Else
              Me.GridPunkte.ActiveRowIndex = Me.GridPunkte.Rows.Count - 1
            End If
          Else
            If Me.GridPunkte.ActiveRowIndex - Seitengröße > 0 Then
              Me.GridPunkte.ActiveRowIndex -= Seitengröße
            Else
              Me.GridPunkte.ActiveRowIndex = 0
            End If
          End If
        End If
      End If

      If e.KeyData = Keys.Home Then ' Pos1 Str+
        ' With an input field selected, Home/End are left to that field to move its caret.
        If DetailView_Eingabefeld_selektiert(Me.DetailView1) Then Exit Sub ' Framework 3.5
        If Me.GridPunkte.Rows.Count > 0 Then
          Me.GridPunkte.EnsureVisible(0, 0)
          Me.GridPunkte.ActivateCell(0, 0)
          e.Handled = True
        End If
      End If
      If e.KeyData = Keys.End Then ' Ende Str+
        If DetailView_Eingabefeld_selektiert(Me.DetailView1) Then Exit Sub ' Framework 3.5
        If Me.GridPunkte.Rows.Count > 0 Then
          Me.GridPunkte.EnsureVisible(Me.GridPunkte.Rows.Count - 1, 0)
          Me.GridPunkte.ActivateCell(Me.GridPunkte.Rows.Count - 1, 0)
          e.Handled = True
        End If
        e.Handled = True
      End If
      If e.KeyData = Keys.Insert Then
        e.Handled = True
        cmdHinzu_Click(Nothing, New System.EventArgs)
      End If
      If e.KeyData = Keys.Delete Then
        e.Handled = True
        cmdLöschen_Click(Nothing, New System.EventArgs)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Activates the first row first, so that row stays selected when PNR is empty or no row key
  ''' matches. PNR must be the full column-4 key, e.g. "N 1234". Errors are logged, not rethrown.
  ''' </summary>
  Private Sub Selektiere_PNR(ByVal PNR As String)
    Try
      If Me.GridPunkte.Rows.Count > 0 Then
        Me.GridPunkte.EnsureVisible(0, 0)
        Me.GridPunkte.ActivateCell(0, 0)

        If PNR <> "" Then
          For i As Integer = 0 To Me.GridPunkte.Rows.Count - 1
            If Me.GridPunkte.Rows.Item(i).StringData(4) = PNR Then
              Me.GridPunkte.EnsureVisible(i, 0)
              Me.GridPunkte.ActivateCell(i, 0)
              Exit For
            End If
          Next i

        End If
      End If
    Catch ex As Exception
      Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswahl der PNR '" & PNR & "'", False)
    End Try
  End Sub

  ''' <summary>
  ''' Rebuilds the grid from the points matching the search text and restores a selection. Without
  ''' PNR_vorwählen the current row's key is kept. With it, the key is built from the PNR and the
  ''' A/N flag. Fokus_Setzen False keeps the focus in the search box while the user types.
  ''' </summary>
  Private Sub Tabelle_füllen(Optional ByVal Fokus_Setzen As Boolean = True,
                             Optional ByVal PNR_vorwählen As String = "",
                             Optional ByVal PNR_vorwählen_ist_Altpunkt As Boolean = True)
    Dim Punkt_Auswählen As String = PNR_vorwählen
    If PNR_vorwählen = "" Then
      If Me.GridPunkte.ActiveRowIndex >= 0 AndAlso Me.GridPunkte.Rows.Count > 0 Then
        Punkt_Auswählen = Me.GridPunkte.Rows(Me.GridPunkte.ActiveRowIndex).StringData(4)
      End If
    Else
      ' Example: ("1234", False) becomes the key "N 1234", matching column 4 of a new-location
      ' row.
      Punkt_Auswählen = (If(PNR_vorwählen_ist_Altpunkt = True, "A ", "N ")) & PNR_vorwählen
    End If
    ' DoEvents lets the wait cursor appear before the fill blocks the UI.
    Call Cursor_Waitcursor() : Application.DoEvents()
    ' Scrollbars, layout and input are suspended while all rows are cleared and re-added. They are
    ' restored at the end of this method.
    Me.GridPunkte.ScrollBars = ScrollBars.None : Me.GridPunkte.BeginInit()
    Me.GridPunkte.SuspendLayout()
    Me.GridPunkte.Rows.Clear()
    Me.GridPunkte.Enabled = False
    Dim Passende_Punkte As List(Of GridPunkt) = Me.PNR_Suche_passende_Punkte(Me.txtPNR_Suche.Text)
    Dim SortRow As New List(Of SortRow)

    ' Zeilen erzeugen
    For i As Integer = 0 To Passende_Punkte.Count - 1
      With Passende_Punkte.Item(i)
        ' Column layout: 0 displayed PNR, 1 Y, 2 X, 3 GST/DES or LST (with "*"), and 4 the
        ' unshortened key "A <PNR>" that every lookup reads.
        If (.Lage_ALT Is Nothing = False) Then
          Dim newrow As New SortRow
          Dim PNR As String = "A " & .PNR
          ' On portrait screens, numbers longer than 6 characters are shortened to their last
          ' four. Example: "12345678" is shown as "A ..5678", while column 4 keeps "A 12345678".
          If ist_Hochformat_Bildschirm() AndAlso .PNR.Length > 6 Then PNR = "A .." & .PNR.Substring(.PNR.Length - 4)
          If Me.GST_bzw_DES_in_Grid_anzeigen Then
            If Me._DES_in_Grid_anzeigen = False Then
              newrow.Row = New Resco.Controls.SmartGrid.Row(New String() {PNR, .Lage_ALT.Y.ToString("0.000"), .Lage_ALT.X.ToString("0.000"), .Lage_ALT.ALKIS_Genauigkeitsstufe, "A " & .PNR})
            Else
              newrow.Row = New Resco.Controls.SmartGrid.Row(New String() {PNR, .Lage_ALT.Y.ToString("0.000"), .Lage_ALT.X.ToString("0.000"), .Lage_ALT.ALKIS_Description, "A " & .PNR})
            End If
          Else
            newrow.Row = New Resco.Controls.SmartGrid.Row(New String() {PNR, .Lage_ALT.Y.ToString("0.000"), .Lage_ALT.X.ToString("0.000"), .Lage_ALT.Lagestatus & If(.ALT_hat_mehrere_LSTs = True, "*", ""), "A " & .PNR})
          End If
          newrow.Punkt = Passende_Punkte.Item(i)
          newrow.ist_Alt = True
          newrow.Y = .Lage_ALT.Y
          newrow.X = .Lage_ALT.X
          SortRow.Add(newrow)
        End If
        '
        If (.Lage_NEU Is Nothing = False) Then
          Dim newrow As New SortRow
          Dim PNR As String = "N " & .PNR
          If ist_Hochformat_Bildschirm() AndAlso .PNR.Length > 6 Then PNR = "N .." & .PNR.Substring(.PNR.Length - 4)
          If Me.GST_bzw_DES_in_Grid_anzeigen Then
            If Me._DES_in_Grid_anzeigen = False Then
              newrow.Row = New Resco.Controls.SmartGrid.Row(New String() {PNR, .Lage_NEU.Y.ToString("0.000"), .Lage_NEU.X.ToString("0.000"), .Lage_NEU.ALKIS_Genauigkeitsstufe, "N " & .PNR})
            Else
              newrow.Row = New Resco.Controls.SmartGrid.Row(New String() {PNR, .Lage_NEU.Y.ToString("0.000"), .Lage_NEU.X.ToString("0.000"), .Lage_NEU.ALKIS_Description, "N " & .PNR})
            End If
          Else
            newrow.Row = New Resco.Controls.SmartGrid.Row(New String() {PNR, .Lage_NEU.Y.ToString("0.000"), .Lage_NEU.X.ToString("0.000"), .Lage_NEU.Lagestatus & If(.NEU_hat_mehrere_LSTs = True, "*", ""), "N " & .PNR})
          End If
          newrow.Punkt = Passende_Punkte.Item(i)
          newrow.Y = .Lage_NEU.Y
          newrow.X = .Lage_NEU.X
          SortRow.Add(newrow)
        End If

      End With
    Next
    Passende_Punkte.Clear() : Passende_Punkte.TrimExcess()

    ' Sortieren
    If _Sortierung_nach_SpaltenNr < 0 Then _Sortierung_nach_SpaltenNr = 0
    Select Case _Sortierung_nach_SpaltenNr
      Case 1
        If _Sortierung_aufsteigend Then
          SortRow.Sort(Function(f1 As SortRow, f2 As SortRow) f1.Y.CompareTo(f2.Y))
        Else
          ' Descending order comes from swapping the parameter names, so the comparison runs on
          ' the reversed pair.
          SortRow.Sort(Function(f2 As SortRow, f1 As SortRow) f1.Y.CompareTo(f2.Y))
        End If
      Case 2
        If _Sortierung_aufsteigend Then
          SortRow.Sort(Function(f1 As SortRow, f2 As SortRow) f1.X.CompareTo(f2.X))
        Else
          SortRow.Sort(Function(f2 As SortRow, f1 As SortRow) f1.X.CompareTo(f2.X))
        End If
      Case 3
        If _Sortierung_aufsteigend Then
          ' Column 3 is compared as text, so GST, DES or LST values sort in string order, not
          ' numerically.
          SortRow.Sort(Function(f1 As SortRow, f2 As SortRow) f1.Row.StringData(_Sortierung_nach_SpaltenNr).CompareTo(f2.Row.StringData(_Sortierung_nach_SpaltenNr)))
        Else
          SortRow.Sort(Function(f2 As SortRow, f1 As SortRow) f1.Row.StringData(_Sortierung_nach_SpaltenNr).CompareTo(f2.Row.StringData(_Sortierung_nach_SpaltenNr)))
        End If
      Case Else
        If _Sortierung_aufsteigend Then
          ' Columns 0, 4 and any other index sort by the decimal PNR, so "10" comes after "9"
          ' rather than between "1" and "2".
          SortRow.Sort(Function(f1 As SortRow, f2 As SortRow) f1.Punkt.PNR_für_Sortierung.CompareTo(f2.Punkt.PNR_für_Sortierung))
        Else
          SortRow.Sort(Function(f2 As SortRow, f1 As SortRow) f1.Punkt.PNR_für_Sortierung.CompareTo(f2.Punkt.PNR_für_Sortierung))
        End If
    End Select

    ' Puts the old row before the new row of the same point when they sit next to each other with
    ' the new row first. Example: sorted "N 100", "A 100" becomes "A 100", "N 100".
    If SortRow.Count > 1 Then
      For i As Integer = 0 To SortRow.Count - 2
        If SortRow.Item(i).Punkt.PNR_für_Sortierung = SortRow.Item(i + 1).Punkt.PNR_für_Sortierung AndAlso SortRow.Item(i).ist_Alt = False Then SortRow.Reverse(i, 2)
      Next
    End If

    For i As Integer = 0 To SortRow.Count - 1
      Me.GridPunkte.Rows.Add(SortRow.Item(i).Row)
    Next i
    SortRow.Clear()
    SortRow.TrimExcess()


    ' Selection is applied while the grid is still in init mode, before layout resumes and columns
    ' are resized.
    Me.Selektiere_PNR(Punkt_Auswählen)
    Me.GridPunkte.EndInit()
    Me.GridPunkte.ResumeLayout()
    Me.GridPunkte.AutoResizeColumns()
    Me.GridPunkte.Enabled = True
    If Fokus_Setzen Then
      Me.GridPunkte.Focus()
      ' Re-activates the selected cell after Focus so the grid highlights it.
      If Me.GridPunkte.SelectedCell IsNot Nothing AndAlso Me.GridPunkte.SelectedCell.RowIndex >= 0 Then
        Me.GridPunkte.ActivateCell(Me.GridPunkte.SelectedCell.RowIndex, Me.GridPunkte.SelectedCell.ColumnIndex)
      End If
    End If
    ' ActiveRowIndex is 0-based, so 1 is added. With no active row (-1) this shows position 0.
    Me.Aktualisiere_Punktposition(Me.GridPunkte.ActiveRowIndex + 1, Me.GridPunkte.Rows.Count)
    ' Restores scrolling: vertical only, or both directions on portrait screens where the columns
    ' may not fit.
    Me.GridPunkte.ScrollBars = ScrollBars.Vertical
    If ist_Hochformat_Bildschirm() Then Me.GridPunkte.ScrollBars = ScrollBars.Both
    Call Cursor_Default()
  End Sub

  ''' <summary>
  ''' Blank text returns all points of the current source list. From the right, the PNR must end
  ''' with the text. From the left, it must start with it. The comparison is case-sensitive.
  ''' </summary>
  Private Function PNR_Suche_passende_Punkte(ByVal PNR As String) As List(Of GridPunkt)
    Dim Liste As New List(Of GridPunkt)
    PNR = PNR.Trim
    If PNR = "" Then
      Liste.AddRange(Me.Punkte_für_Grid)
    ElseIf Me.Suchrichtung_von_links = False Then
      ' rechts suchen
      For i As Integer = 0 To Me.Punkte_für_Grid.Count - 1
        With Me.Punkte_für_Grid.Item(i)
          ' AndAlso binds tighter than OrElse. A PNR with a dot also matches when the part before
          ' the first dot ends with the text, and "." alone matches every dotted PNR. Example:
          ' "1234.1" matches "34" via "1234".
          If .PNR.EndsWith(PNR) OrElse .PNR.Contains(".") AndAlso (PNR = "." OrElse .PNR.Substring(0, .PNR.IndexOf(".")).EndsWith(PNR)) Then
            Liste.Add(Me.Punkte_für_Grid.Item(i))
          End If
        End With
      Next i
    Else
      ' links suchen
      For i As Integer = 0 To Me.Punkte_für_Grid.Count - 1
        With Me.Punkte_für_Grid.Item(i)
          If .PNR.StartsWith(PNR) Then
            Liste.Add(Me.Punkte_für_Grid.Item(i))
          End If
        End With
      Next i
    End If
    Return Liste
  End Function

  ''' <summary>
  ''' Opens the point edit dialog, creating it once and keeping it in Globale_Objekte. It either
  ''' jumps to the selected row's point or starts with a new point. Afterwards the grid lists are
  ''' rebuilt when something changed.
  ''' </summary>
  Private Sub Init_frmPunktbearbeitung(ByVal neuen_Punkt_hinzufügen As Boolean)
    If Globale_Objekte.myfrmPunktBearbeitung Is Nothing Then
      Globale_Objekte.myfrmPunktBearbeitung = New frmPunktbearbeitung
    End If
    If Me.GridPunkte.ActiveRowIndex >= 0 Then
      ' Substring(1).Trim strips the "A"/"N" prefix and space from the key. The first character
      ' tells whether the row is the old location.
      Dim PNR As String = Me.GridPunkte.Rows.Item(Me.GridPunkte.ActiveRowIndex).StringData(4).Substring(1).Trim
      Globale_Objekte.myfrmPunktBearbeitung.Springe_zu_PNR = PNR
      Globale_Objekte.myfrmPunktBearbeitung.Springe_zu_PNR_ist_Altpunkt = Me.GridPunkte.Rows.Item(Me.GridPunkte.ActiveRowIndex).StringData(4).Substring(0, 1) = "A"
    Else
      ' Without a selected row, only adding a point makes sense.
      If neuen_Punkt_hinzufügen = False Then
        Exit Sub
      End If
    End If
    Call Cursor_Waitcursor() : Application.DoEvents()
    Dim Filterliste As List(Of Punkt) = Nothing
    ' In filter mode the dialog gets a copy of the filter result, trimmed to old or new points
    ' when the last filter asked for only one kind.
    If Me.Filter_Modus Then
      Filterliste = New List(Of Punkt)
      Filterliste.AddRange(Globale_Objekte.Filter_Punkte)
      If Not Globale_Objekte.Letzter_Ausgeführter_Filter Is Nothing Then
        Filterliste = Punktliste_filtern_nach_ALT_NEU(Filterliste, Globale_Objekte.Letzter_Ausgeführter_Filter.PunktArt)
      End If
    End If

    ' Outside filter mode the dialog gets the current-LST point list. The last two Booleans differ
    ' between editing and adding.
    If neuen_Punkt_hinzufügen = False Then
      Globale_Objekte.myfrmPunktBearbeitung.ReInit(Nothing, 0, If(Me.Filter_Modus, Filterliste, Me._Punkte_Liste_nur_mit_aktuellen_LSTs), False, False)
    Else
      ' The new point's first location is marked as old and given the main LST. This relies on a
      ' fresh Punkt already containing one location.
      Dim neuer_Punkt As New Punkt
      neuer_Punkt.Lagen.Item(0).ist_Alt_Lage = True
      neuer_Punkt.Lagen.Item(0).Lagestatus = Parameter.LST
      Globale_Objekte.myfrmPunktBearbeitung.ReInit(neuer_Punkt, 0, If(Me.Filter_Modus, Filterliste, Me._Punkte_Liste_nur_mit_aktuellen_LSTs), True, True)
    End If
    Call Cursor_Default()
    Dim hinzugefüger_Punkt As Punkt = Nothing
    If Globale_Objekte.myfrmPunktBearbeitung.ShowDialog() = DialogResult.OK Then
      If neuen_Punkt_hinzufügen = True Then
        hinzugefüger_Punkt = Globale_Objekte.myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog()
        If Not hinzugefüger_Punkt Is Nothing Then
          Call Punkt_Global_aktualisieren(hinzugefüger_Punkt, False, False, -1)
        End If
      End If
    End If
    ' Rebuilds the lists when the dialog edited points or a point was added. Otherwise only the
    ' row the dialog last showed is re-selected.
    If Globale_Objekte.myfrmPunktBearbeitung.Punkte_wurden_bearbeitet OrElse Not hinzugefüger_Punkt Is Nothing Then
      Me.Punkte_Liste_nur_mit_aktuellen_LSTs_erstellen()
      frmPunktübersicht.Punkte_Liste_zu_Grid_Liste(Me._Punkte_Liste_nur_mit_aktuellen_LSTs, Me._Punkte_für_Grid_aktuelle_LSTs, True, Punktfilter.mögliche_PunktArten.Neu_und_Alt)

      If Me.Filter_Modus AndAlso Not Globale_Objekte.Letzter_Ausgeführter_Filter Is Nothing Then
        ' Filter results are fetched again from the database with the last filter, so edits show
        ' up in the filtered view.
        Globale_Objekte.Filter_Punkte = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Globale_Objekte.Letzter_Ausgeführter_Filter, Nothing)
        Filterliste = New List(Of Punkt)
        Filterliste.AddRange(Globale_Objekte.Filter_Punkte)
        Filterliste = Punktliste_filtern_nach_ALT_NEU(Filterliste, Globale_Objekte.Letzter_Ausgeführter_Filter.PunktArt)
        frmPunktübersicht.Punkte_Liste_zu_Grid_Liste(Globale_Objekte.Filter_Punkte, Me._Punkte_für_Grid_Filter, Globale_Objekte.Letzter_Ausgeführter_Filter.nur_aktuelle_LSTs, Globale_Objekte.Letzter_Ausgeführter_Filter.PunktArt)
      End If

      If hinzugefüger_Punkt Is Nothing Then
        ' Preselects the point the dialog showed last, so the user lands where they left off. An
        ' added point is preselected as its old location.
        Me.Tabelle_füllen(, Globale_Objekte.myfrmPunktBearbeitung.zuletzt_angezeigte_PNR, Globale_Objekte.myfrmPunktBearbeitung.zuletzt_angezeigte_PNR_ist_Altpunkt)
      Else
        Me.Tabelle_füllen(, hinzugefüger_Punkt.Punktnummer, True)
      End If
    Else
      Me.Selektiere_PNR((If(Globale_Objekte.myfrmPunktBearbeitung.zuletzt_angezeigte_PNR_ist_Altpunkt = True, "A ", "N ")) & Globale_Objekte.myfrmPunktBearbeitung.zuletzt_angezeigte_PNR)
    End If


  End Sub

  Private Sub Gewählten_Punkt_bearbeiten()
    Me.Init_frmPunktbearbeitung(False)
  End Sub

  ''' <summary>
  ''' For Neu_und_Alt the list comes back untouched. Otherwise points whose Punktnummer has no entry
  ''' in _Punkte_für_Grid_Filter are removed from the passed list itself, which is also what is
  ''' returned. That grid list must already be built for the same filter.
  ''' </summary>
  Private Function Punktliste_filtern_nach_ALT_NEU(ByVal Punktliste As List(Of Punkt), ByVal PunktArt As Punktfilter.mögliche_PunktArten) As List(Of Punkt)

    If PunktArt = Punktfilter.mögliche_PunktArten.Neu_und_Alt Then
      Return Punktliste
    End If

    Dim NeuePunktliste As List(Of Punkt) = Punktliste
    If Punktliste.Count > 0 Then
      ' Runs backwards so RemoveAt does not shift points not yet checked.
      For i As Integer = Punktliste.Count - 1 To 0 Step -1
        Dim Punkt_vorhanden As Boolean = False
        For i2 As Integer = 0 To _Punkte_für_Grid_Filter.Count - 1
          If _Punkte_für_Grid_Filter(i2).PNR = Punktliste(i).Punktnummer Then
            Punkt_vorhanden = True
            Exit For
          End If
        Next
        If Not Punkt_vorhanden Then
          Punktliste.RemoveAt(i)
        End If
      Next
    End If

    Return NeuePunktliste

  End Function
  ''' <summary>
  ''' OK with a non-empty last filter turns filter mode on. OK with an empty or missing filter turns
  ''' it off. Cancel keeps the current mode. The grid is refilled in every case.
  ''' </summary>
  Private Sub cmdFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFilter.Click

    Call Form_Dispose_x86(Globale_Objekte.myfrmFilter)
    If Globale_Objekte.myfrmFilter Is Nothing Then Globale_Objekte.myfrmFilter = New frmFilter
    If Globale_Objekte.myfrmFilter.ShowDialog() = DialogResult.OK Then
      If Not Globale_Objekte.Letzter_Ausgeführter_Filter Is Nothing Then
        If Globale_Objekte.Letzter_Ausgeführter_Filter.istFilterLeer = True Then
          Me.Filter_Modus = False
        Else
          Me.Filter_Modus = True
        End If
      Else
        Me.Filter_Modus = False
      End If
    End If
    ' The point-matrix form is disposed here too, so it is created anew the next time it is
    ' needed.
    Call Form_Dispose_x86(Globale_Objekte.myfrmPunktmatrix)
    If Me.Filter_Modus Then
      ' The search text is cleared so the new filter result is shown in full.
      Me.txtPNR_Suche.Text = String.Empty
      frmPunktübersicht.Punkte_Liste_zu_Grid_Liste(Globale_Objekte.Filter_Punkte, Me._Punkte_für_Grid_Filter, Globale_Objekte.Letzter_Ausgeführter_Filter.nur_aktuelle_LSTs, Globale_Objekte.Letzter_Ausgeführter_Filter.PunktArt)
    End If
    Me.Tabelle_füllen()

  End Sub
  Private Sub cmdSchließen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSchließen.Click
    Me.Close()
  End Sub
  
  ''' <summary>
  ''' Non-selected rows whose key starts with "N" get the new-point style, and all others get
  ''' Style1. In GST/DES mode, column 3 is then coloured by its value when a colour is defined for
  ''' it.
  ''' </summary>
  Private Sub GridPunkte_CustomizeCell(sender As Object, e As Resco.Controls.SmartGrid.CustomizeCellEventArgs) Handles GridPunkte.CustomizeCell

    If Not e.Cell Is Nothing AndAlso e.Cell.RowIndex >= 0 Then
      If e.Cell.Selected = False AndAlso e.Cell.Row.StringData(4).StartsWith("N") Then
        e.Cell.Style = Me.Style_Neupunkt
      Else
        e.Cell.Style = Me.Style1
      End If
      If Me.GST_bzw_DES_in_Grid_anzeigen AndAlso e.Cell.ColumnIndex = 3 Then
        Dim GST_Farbe As Color
        If Me._DES_in_Grid_anzeigen = False Then
          GST_Farbe = Farbe_zu_GST(e.Cell.Text)
        Else
          GST_Farbe = Farbe_zu_DES(e.Cell.Text)
        End If
        If Not GST_Farbe.IsEmpty Then
          ' The colours are set on a new Style instance created from the cell's style, not on the
          ' shared Style1 or Style_Neupunkt fields.
          Dim Zellstil As New Resco.Controls.SmartGrid.Style(e.Cell.Style)
          Zellstil.BackColor = GST_Farbe : Zellstil.ForeColor = Color.Black
          e.Cell.Style = Zellstil
        End If
      End If
    End If
  End Sub

  Private Sub txtPNR_Suche_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_Suche.Changed
    ' Refills on each change without focusing the grid, so typing continues in the search box.
    Me.Tabelle_füllen(False)
  End Sub

  Private Sub GridPunkte_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPunkte.DoubleClick
    If Me.GridPunkte.ActiveRowIndex >= 0 Then
      Me.Gewählten_Punkt_bearbeiten()
    End If
  End Sub

  ''' <summary>
  ''' Clicking a new column sorts ascending by it, and clicking the same column again reverses the
  ''' order. The row that was active before the last selection change is then preselected.
  ''' </summary>
  Private Sub GridPunkte_HeaderClick(ByVal sender As Object, ByVal e As Resco.Controls.SmartGrid.CellEventArgs) Handles GridPunkte.HeaderClick
    If Not e.Cell Is Nothing Then
      If Me._Sortierung_nach_SpaltenNr <> e.Cell.ColumnIndex Then
        Me._Sortierung_nach_SpaltenNr = e.Cell.ColumnIndex
        Me._Sortierung_aufsteigend = True
      Else
        Me._Sortierung_aufsteigend = Not Me._Sortierung_aufsteigend
      End If
      Dim PNR As String = ""
      Dim PNR_ist_Altpunkt As Boolean
      Try
        ' _Letzter_RowIndex comes from SelectionChanging. If it does not point at a row, the
        ' exception is swallowed and PNR stays "", so Tabelle_füllen keeps the active row instead.
        PNR = Me.GridPunkte.Rows.Item(Me._Letzter_RowIndex).StringData(4).Substring(1).Trim
        PNR_ist_Altpunkt = Me.GridPunkte.Rows.Item(Me._Letzter_RowIndex).StringData(4).StartsWith("A")
      Catch ex As Exception
      End Try
      Me.Tabelle_füllen(, PNR, PNR_ist_Altpunkt)
    End If
  End Sub

  Private Sub GridPunkte_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPunkte.SelectionChanged
    Me.Aktualisiere_Punktposition(Me.GridPunkte.ActiveRowIndex + 1, Me.GridPunkte.Rows.Count)
  End Sub
  Private _Letzter_RowIndex As Integer


  Private Sub GridPunkte_SelectionChanging(ByVal sender As Object, ByVal e As Resco.Controls.SmartGrid.SelectionChangingEventArgs) Handles GridPunkte.SelectionChanging
    ' Stores the row active before the change, for use by HeaderClick.
    Me._Letzter_RowIndex = Me.GridPunkte.ActiveRowIndex
  End Sub

  Private Sub txtPNR_Suche_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_Suche.GotFocus

    ' Moves the caret to the end so new digits are appended to the existing search text.
    If Me.txtPNR_Suche.Text.Length > 0 Then Me.txtPNR_Suche.SelectionStart = Me.txtPNR_Suche.Text.Length

  End Sub

  Private Sub txtPNR_Suche_LostFocus(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_Suche.LostFocus
    Fokus_PNR()
  End Sub

  Private Sub DetailView1_LostFocus(sender As Object, e As EventArgs) Handles DetailView1.LostFocus
    Fokus_PNR()
  End Sub

  ''' <summary>
  ''' Puts the focus back into the search box while refocusing is enabled and no on-screen keyboard
  ''' is shown. The DetailView must be focused and the item selected before SetFocus.
  ''' </summary>
  Private Sub Fokus_PNR()
    If Me._PNR_Fokus_aktiv AndAlso Not Bildschirmtastatur_wird_angezeigt Then
      Me.DetailView1.Focus()
      Me.DetailView1.SelectedItem = Me.txtPNR_Suche
      Me.txtPNR_Suche.SetFocus()
    End If
  End Sub

  Private Sub cmdHinzu_Click(sender As System.Object, e As System.EventArgs) Handles cmdHinzu.Click
    Me.Init_frmPunktbearbeitung(True)
  End Sub

  ''' <summary>
  ''' Deletes the selected row's point, or only its old or new half, or every point in the current
  ''' filter. The global lists, filter lists and grid lists are then patched or rebuilt to match.
  ''' </summary>
  Private Sub cmdLöschen_Click(sender As System.Object, e As System.EventArgs) Handles cmdLöschen.Click
    If Me.GridPunkte.ActiveRowIndex < 0 Then Exit Sub
    Dim Antwort As MsgBoxResult
    Dim zuletzt_ausgewählte_Zeile As Integer = Me.GridPunkte.ActiveRowIndex
    Dim zu_löschende_PNR As String = Me.GridPunkte.Rows.Item(Me.GridPunkte.ActiveRowIndex).StringData(4).Substring(1).Trim
    Dim zu_löschende_PNR_ist_Altpunkt As Boolean = Me.GridPunkte.Rows.Item(Me.GridPunkte.ActiveRowIndex).StringData(4).Substring(0, 1) = "A"
    ' The Punkt object is looked up by the bare PNR. The A/N prefix only decides which half is
    ' deleted.
    Dim Löschpunkt As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(zu_löschende_PNR, -1)

    Dim alle_Punkte_im_Filter_löschen As Boolean = False
    ' A plain OK/Cancel question is enough outside filter mode, or when the filter or the grid
    ' holds a single point.
    If Not Me._Filter_Modus OrElse Globale_Objekte.Filter_Punkte.Count = 1 OrElse Me.GridPunkte.Rows.Count = 1 Then
      Antwort = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Punkt " & zu_löschende_PNR & If(zu_löschende_PNR_ist_Altpunkt = False, " (Neupunkt)", "") & " löschen?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button2, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
    Else
' Jump target used when the user answers No to the "really all" question, so the three-way choice
' is shown again.
zurück:
      Dim FrageText As String = "Punkt " & zu_löschende_PNR & If(zu_löschende_PNR_ist_Altpunkt = False, " (Neupunkt)", "") & System.Environment.NewLine & System.Environment.NewLine
      FrageText = FrageText & " ODER " & System.Environment.NewLine & System.Environment.NewLine
      FrageText = FrageText & "alle Punkte im Filter (" & Me.GridPunkte.Rows.Count & " Punkte) löschen?"
      Dim PunkteAuswahl As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen(FrageText, 2, {"Punkt " & zu_löschende_PNR & If(zu_löschende_PNR_ist_Altpunkt = False, " (Neupunkt)", ""), "alle Punkte im Filter", "Abbrechen"}, -1)
      Select Case PunkteAuswahl
        ' The choice index follows the option array: 0 is the selected point, 1 is all points in
        ' the filter, 2 is cancel.
        Case 0 ' nur den markierten Punkt löschen
          Antwort = MsgBoxResult.Ok
        Case 1 ' alle Punkte im Filter löschen
          ' Yes confirms bulk deletion, No returns to the choice, and Cancel leaves Antwort as
          ' Cancel so nothing is deleted.
          Antwort = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Wirklich alle Punkte im Filter (" & Me.GridPunkte.Rows.Count & " Punkte) löschen?", MessageBoxButtons.YesNoCancel, MessageBoxDefaultButton.Button3, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
          If Antwort = MsgBoxResult.No Then
            GoTo zurück
          ElseIf Antwort = MsgBoxResult.Yes Then
            Antwort = MsgBoxResult.Ok
            alle_Punkte_im_Filter_löschen = True
          End If
        Case 2 ' Abbruch
          Antwort = MsgBoxResult.Cancel
      End Select
    End If
    If Antwort = MsgBoxResult.Ok Then
      If alle_Punkte_im_Filter_löschen = False Then
        ' Counts grid rows, so "both halves present" means both an "A" and an "N" row for this PNR
        ' are currently visible.
        Dim Punkt_ist_als_AltNeu_vorhanden As Boolean = Punkt_als_ALT_und_NEU_Punkt_vorhanden(zu_löschende_PNR)
        If Punkt_ist_als_AltNeu_vorhanden = False Then
          Löschpunkt.Löschen()
        Else
          ' Only the locations and heights of the selected kind are deleted, and the point itself
          ' stays with its other half.
          For i As Integer = 0 To Löschpunkt.Lagen.Count - 1
            If zu_löschende_PNR_ist_Altpunkt = True Then
              If Löschpunkt.Lagen.Item(i).ist_Alt_Lage = True Then
                Löschpunkt.Lagen.Item(i).Löschen()
              End If
            Else
              If Löschpunkt.Lagen.Item(i).ist_Alt_Lage = False Then
                Löschpunkt.Lagen.Item(i).Löschen()
              End If
            End If
          Next i
          For i As Integer = 0 To Löschpunkt.Höhen.Count - 1
            If zu_löschende_PNR_ist_Altpunkt = True Then
              If Löschpunkt.Höhen.Item(i).ist_Alt_Höhe = True Then
                Löschpunkt.Höhen.Item(i).Löschen()
              End If
            Else
              If Löschpunkt.Höhen.Item(i).ist_Alt_Höhe = False Then
                Löschpunkt.Höhen.Item(i).Löschen()
              End If
            End If
          Next i
        End If
        ' Mirrors the deletion into the filter result by ID: the whole point is removed, or only
        ' its locations and heights of the deleted kind.
        If Me._Filter_Modus = True Then
          If Globale_Objekte.Filter_Punkte.Count = 0 Then Exit Sub
          If Löschpunkt.ID > 0 Then
            For i As Integer = 0 To Globale_Objekte.Filter_Punkte.Count - 1
              If Globale_Objekte.Filter_Punkte.Item(i).ID = Löschpunkt.ID Then
                If Punkt_ist_als_AltNeu_vorhanden = False Then
                  Globale_Objekte.Filter_Punkte.RemoveAt(i)
                Else
                  If Globale_Objekte.Filter_Punkte.Item(i).Lagen.Count > 0 Then
                    ' Backward loops keep RemoveAt from skipping entries.
                    For i2 As Integer = Globale_Objekte.Filter_Punkte.Item(i).Lagen.Count - 1 To 0 Step -1
                      If zu_löschende_PNR_ist_Altpunkt = True Then
                        If Globale_Objekte.Filter_Punkte.Item(i).Lagen.Item(i2).ist_Alt_Lage = True Then Globale_Objekte.Filter_Punkte.Item(i).Lagen.RemoveAt(i2)
                      Else
                        If Globale_Objekte.Filter_Punkte.Item(i).Lagen.Item(i2).ist_Alt_Lage = False Then Globale_Objekte.Filter_Punkte.Item(i).Lagen.RemoveAt(i2)
                      End If
                    Next i2
                  End If
                  If Globale_Objekte.Filter_Punkte.Item(i).Höhen.Count > 0 Then
                    For i2 As Integer = Globale_Objekte.Filter_Punkte.Item(i).Höhen.Count - 1 To 0 Step -1
                      If zu_löschende_PNR_ist_Altpunkt = True Then
                        If Globale_Objekte.Filter_Punkte.Item(i).Höhen.Item(i2).ist_Alt_Höhe = True Then Globale_Objekte.Filter_Punkte.Item(i).Höhen.RemoveAt(i2)
                      Else
                        If Globale_Objekte.Filter_Punkte.Item(i).Höhen.Item(i2).ist_Alt_Höhe = False Then Globale_Objekte.Filter_Punkte.Item(i).Höhen.RemoveAt(i2)
                      End If
                    Next i2
                  End If
                End If
                Exit For
              End If
            Next
          End If
        End If
        If Globale_Objekte.Punkte.Count = 0 Then Exit Sub
        ' Same mirroring for the global point list.
        If Löschpunkt.ID > 0 Then
          For i As Integer = 0 To Globale_Objekte.Punkte.Count - 1
            If Globale_Objekte.Punkte.Item(i).ID = Löschpunkt.ID Then
              If Punkt_ist_als_AltNeu_vorhanden = False Then
                Globale_Objekte.Punkte.RemoveAt(i)
              Else
                If Globale_Objekte.Punkte.Item(i).Lagen.Count > 0 Then
                  For i2 As Integer = Globale_Objekte.Punkte.Item(i).Lagen.Count - 1 To 0 Step -1
                    If zu_löschende_PNR_ist_Altpunkt = True Then
                      If Globale_Objekte.Punkte.Item(i).Lagen.Item(i2).ist_Alt_Lage = True Then Globale_Objekte.Punkte.Item(i).Lagen.RemoveAt(i2)
                    Else
                      If Globale_Objekte.Punkte.Item(i).Lagen.Item(i2).ist_Alt_Lage = False Then Globale_Objekte.Punkte.Item(i).Lagen.RemoveAt(i2)
                    End If
                  Next i2
                End If
                If Globale_Objekte.Punkte.Item(i).Höhen.Count > 0 Then
                  For i2 As Integer = Globale_Objekte.Punkte.Item(i).Höhen.Count - 1 To 0 Step -1
                    If zu_löschende_PNR_ist_Altpunkt = True Then
                      If Globale_Objekte.Punkte.Item(i).Höhen.Item(i2).ist_Alt_Höhe = True Then Globale_Objekte.Punkte.Item(i).Höhen.RemoveAt(i2)
                    Else
                      If Globale_Objekte.Punkte.Item(i).Höhen.Item(i2).ist_Alt_Höhe = False Then Globale_Objekte.Punkte.Item(i).Höhen.RemoveAt(i2)
                    End If
                  Next i2
                End If
              End If
              Exit For
            End If
          Next
        End If

        ' Patches both GridPunkt lists. The matching entry is removed, or only its old or new
        ' location is cleared, so a later search or fill does not bring the deleted row back.
        For Each Grid_Liste As List(Of GridPunkt) In New List(Of GridPunkt)() {Me._Punkte_für_Grid_Filter, Me._Punkte_für_Grid_aktuelle_LSTs}
          For i As Integer = 0 To Grid_Liste.Count - 1
            If Grid_Liste.Item(i).PunktID = Löschpunkt.ID Then
              If Punkt_ist_als_AltNeu_vorhanden = True Then
                If zu_löschende_PNR_ist_Altpunkt = True Then
                  Grid_Liste.Item(i).Lage_ALT = Nothing
                Else
                  Grid_Liste.Item(i).Lage_NEU = Nothing
                End If
              Else
                Grid_Liste.RemoveAt(i)
              End If
              Exit For
            End If
          Next
        Next
        For i As Integer = 0 To Me._Punkte_Liste_nur_mit_aktuellen_LSTs.Count - 1
          If Me._Punkte_Liste_nur_mit_aktuellen_LSTs.Item(i).ID = Löschpunkt.ID Then
            If Punkt_ist_als_AltNeu_vorhanden Then
              If Me._Punkte_Liste_nur_mit_aktuellen_LSTs.Item(i).Lagen.Count > 0 Then
                For i2 As Integer = Me._Punkte_Liste_nur_mit_aktuellen_LSTs.Item(i).Lagen.Count - 1 To 0 Step -1
                  ' Removes entries whose ist_Alt_Lage/ist_Alt_Höhe equals the deleted kind, which
                  ' is the same rule as above in compact form.
                  If Me._Punkte_Liste_nur_mit_aktuellen_LSTs.Item(i).Lagen.Item(i2).ist_Alt_Lage = zu_löschende_PNR_ist_Altpunkt Then Me._Punkte_Liste_nur_mit_aktuellen_LSTs.Item(i).Lagen.RemoveAt(i2)
                Next
              End If
              If Me._Punkte_Liste_nur_mit_aktuellen_LSTs.Item(i).Höhen.Count > 0 Then
                For i2 As Integer = Me._Punkte_Liste_nur_mit_aktuellen_LSTs.Item(i).Höhen.Count - 1 To 0 Step -1
                  If Me._Punkte_Liste_nur_mit_aktuellen_LSTs.Item(i).Höhen.Item(i2).ist_Alt_Höhe = zu_löschende_PNR_ist_Altpunkt Then Me._Punkte_Liste_nur_mit_aktuellen_LSTs.Item(i).Höhen.RemoveAt(i2)
                Next
              End If
            Else
              Me._Punkte_Liste_nur_mit_aktuellen_LSTs.RemoveAt(i)
            End If
            Exit For
          End If
        Next
        ' The row is removed directly instead of refilling. The same index is activated if a row
        ' still exists there, else the new last row. Example: deleting index 5 of 6 rows activates
        ' index 4.
        Me.GridPunkte.Rows.RemoveAt(zuletzt_ausgewählte_Zeile)
        If Me.GridPunkte.Rows.Count > zuletzt_ausgewählte_Zeile Then
          Me.GridPunkte.ActivateCell(zuletzt_ausgewählte_Zeile, 0)
        ElseIf Me.GridPunkte.Rows.Count > 0 Then
          Me.GridPunkte.ActivateCell(Me.GridPunkte.Rows.Count - 1, 0)
        Else
          Me.Aktualisiere_Punktposition(0, 0)
        End If
      Else
        ' A progress control is shown for filter results of 100 or more points, and the form is
        ' disabled while deleting.
        Dim Viele_Punkte_löschen As Boolean = Globale_Objekte.Filter_Punkte.Count >= 100
        Dim myctrlBitteWarten As ctrlBitteWarten = Nothing
        If Viele_Punkte_löschen = True Then
          myctrlBitteWarten = New ctrlBitteWarten
          myctrlBitteWarten.Starten(Me, Me.GridPunkte.Rows.Count, "", "lösche " & CStr(Me.GridPunkte.Rows.Count) & " Punkte", False, False)
        End If
        Call Cursor_Waitcursor()
        Me.Enabled = False
        Application.DoEvents()
        Dim i3 As Integer = 0
        Dim Schrittzähler As Integer = 0
        ' Each grid row is matched to its global point by bare PNR.
        For i As Integer = 0 To Me.GridPunkte.Rows.Count - 1
          For i2 As Integer = 0 To Globale_Objekte.Punkte.Count - 1
            If Globale_Objekte.Punkte.Item(i2).Punktnummer = Me.GridPunkte.Rows.Item(i).StringData(4).Substring(1).Trim Then
              Dim ist_Altpunkt As Boolean = False
              Dim ist_neupunkt As Boolean = False
              ' Checks whether the point owns both old and new locations, to decide between a
              ' partial and a full deletion.
              For i4 As Integer = 0 To Globale_Objekte.Punkte.Item(i2).Lagen.Count - 1
                If Globale_Objekte.Punkte.Item(i2).Lagen.Item(i4).ist_Alt_Lage = True Then
                  ist_Altpunkt = True
                Else
                  ist_neupunkt = True
                End If
              Next i4
              If ist_Altpunkt AndAlso ist_neupunkt Then
                ' sowohl Alt als Neu Punkt vorhanden
                Dim zu_löschende_ID_ist_alt As Boolean = Me.GridPunkte.Rows.Item(i).StringData(4).Substring(0, 1) = "A"
                If Globale_Objekte.Punkte.Item(i2).Lagen.Count > 0 Then
                  ' Each matching location is deleted via Löschen and then removed from the list,
                  ' walking backwards.
                  For i4 As Integer = Globale_Objekte.Punkte.Item(i2).Lagen.Count - 1 To 0 Step -1 ' alle zu löschendne Lagen löschen
                    If zu_löschende_ID_ist_alt = True Then ' Altpunkt
                      If Globale_Objekte.Punkte.Item(i2).Lagen.Item(i4).ist_Alt_Lage = True Then
                        Globale_Objekte.Punkte.Item(i2).Lagen.Item(i4).Löschen()
                        Globale_Objekte.Punkte.Item(i2).Lagen.RemoveAt(i4)
                      End If
                    Else ' neupunkt löschen
                      If Globale_Objekte.Punkte.Item(i2).Lagen.Item(i4).ist_Alt_Lage = False Then
                        Globale_Objekte.Punkte.Item(i2).Lagen.Item(i4).Löschen()
                        Globale_Objekte.Punkte.Item(i2).Lagen.RemoveAt(i4)
                      End If
                    End If
                  Next i4
                End If
                If Globale_Objekte.Punkte.Item(i2).Höhen.Count > 0 Then
                  For i4 As Integer = Globale_Objekte.Punkte.Item(i2).Höhen.Count - 1 To 0 Step -1 ' alle zu löschendne Höhen löschen
                    If zu_löschende_ID_ist_alt = True Then ' Altpunkt
                      If Globale_Objekte.Punkte.Item(i2).Höhen.Item(i4).ist_Alt_Höhe = True Then
                        Globale_Objekte.Punkte.Item(i2).Höhen.Item(i4).Löschen()
                        Globale_Objekte.Punkte.Item(i2).Höhen.RemoveAt(i4)
                      End If
                    Else ' neupunkt löschen
                      If Globale_Objekte.Punkte.Item(i2).Höhen.Item(i4).ist_Alt_Höhe = False Then
                        Globale_Objekte.Punkte.Item(i2).Höhen.Item(i4).Löschen()
                        Globale_Objekte.Punkte.Item(i2).Höhen.RemoveAt(i4)
                      End If
                    End If
                  Next i4
                End If
              Else
                ' nur neupunkt oder alt punkt vorhanden
                Globale_Objekte.Punkte.Item(i2).Löschen()
                Globale_Objekte.Punkte.RemoveAt(i2)
              End If
              i3 += 1
              If Viele_Punkte_löschen = True Then
                Schrittzähler += 1
                ' Progress advances in batches of 25 deleted points. Example: 230 points give 9
                ' steps, and the last 5 are not reported before the control closes.
                If Schrittzähler >= 25 Then
                  myctrlBitteWarten.PerformStep(Schrittzähler) : Schrittzähler = 0
                  Application.DoEvents()
                End If
              End If
              Exit For
            End If
          Next i2
        Next i
        If Viele_Punkte_löschen = True Then
          myctrlBitteWarten.Hide() : myctrlBitteWarten.Dispose()
        End If
        ' i3 counts deleted grid rows, both whole points and halves.
        Funktionen.Messagebox_mit_Standardbuttons_anzeigen(i3 & " Punkte gelöscht.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))

        ' After a bulk delete the filter no longer applies, so filter mode is turned off and the
        ' normal list is rebuilt from the global points.
        Globale_Objekte.Letzter_Ausgeführter_Filter = Nothing
        Me.Filter_Modus = False
        Me.Punkte_Liste_nur_mit_aktuellen_LSTs_erstellen()
        frmPunktübersicht.Punkte_Liste_zu_Grid_Liste(Me._Punkte_Liste_nur_mit_aktuellen_LSTs, Me._Punkte_für_Grid_aktuelle_LSTs, True, Punktfilter.mögliche_PunktArten.Neu_und_Alt)
        Call Cursor_Default()
        ' Re-enables the form that was disabled for the deletion loop.
        Me.Enabled = False : Me.Enabled = True : Application.DoEvents()
        ' No preselect is given, so the fill keeps whatever row index is active.
        Me.Tabelle_füllen(, , True)
        Me.Fokus_PNR()
      End If
    End If
  End Sub

  ''' <summary>
  ''' True as soon as two grid rows carry the same bare PNR, e.g. "A 100" and "N 100". Only rows
  ''' currently in the grid are counted.
  ''' </summary>
  Private Function Punkt_als_ALT_und_NEU_Punkt_vorhanden(ByVal PNR As String) As Boolean
    Dim Anzahl As Integer = 0
    For i As Integer = 0 To Me.GridPunkte.Rows.Count - 1
      If Me.GridPunkte.Rows.Item(i).StringData(4).Substring(1).Trim = PNR Then
        Anzahl += 1
        If Anzahl > 1 Then Return True
      End If
    Next i
    Return False
  End Function

  Public Sub New()
    InitializeComponent()
    ' The INI value must be convertible by CBool, e.g. "0"/"1" or "True"/"False". Setting the
    ' property here also sets the column-3 header before the form loads.
    Me.GST_bzw_DES_in_Grid_anzeigen = CBool(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Punktliste_GST_bzw_DES_anzeigen))
    Me.DetailView1.OnScreen_Tastatur_ENTER_nach_OK_senden = False
    ' Portrait screens get a narrower header, a smaller grid with both scrollbars, minimum column
    ' widths, and the four buttons rearranged below the grid.
    If ist_Hochformat_Bildschirm() Then
      Me.HeaderTitel.ItemWidth = 165
      Me.GridPunkte.Size = New System.Drawing.Size(240, 200)
      Me.GridPunkte.ScrollBars = ScrollBars.Both
      Me.Column0.MinimumWidth = 50
      Me.Column1.MinimumWidth = 40
      Me.Column2.MinimumWidth = 40
      Me.Column3.MinimumWidth = 40
      Me.Column0.AutoSizeColumnMode = CType(10, Resco.Controls.SmartGrid.AutoSizeColumnMode)
      Me.Column1.AutoSizeColumnMode = CType(6, Resco.Controls.SmartGrid.AutoSizeColumnMode)
      Me.Column2.AutoSizeColumnMode = CType(6, Resco.Controls.SmartGrid.AutoSizeColumnMode)
      Me.Column3.AutoSizeColumnMode = CType(6, Resco.Controls.SmartGrid.AutoSizeColumnMode)
      Me.cmdSchließen.Size = New System.Drawing.Size(110, 32)
      Me.cmdSchließen.Location = New System.Drawing.Point(125, 285)
      Me.cmdSchließen.TextAlignment = Resco.Controls.OutlookControls.Alignment.MiddleCenter
      Me.cmdFilter.Size = New System.Drawing.Size(110, 32)
      Me.cmdFilter.Location = New System.Drawing.Point(5, 285)
      Me.cmdFilter.TextAlignment = Resco.Controls.OutlookControls.Alignment.MiddleCenter
      Me.cmdHinzu.Size = New System.Drawing.Size(110, 32)
      Me.cmdHinzu.Location = New System.Drawing.Point(5, 245)
      Me.cmdLöschen.Size = New System.Drawing.Size(110, 32)
      Me.cmdLöschen.Location = New System.Drawing.Point(125, 245)
    End If
  End Sub

  Private Sub cmdSuchrichtung_Click(sender As System.Object, e As System.EventArgs) Handles cmdSuchrichtung.Click
    ' The setter updates the button text and refills the grid when search text is present.
    Me.Suchrichtung_von_links = Not (Me.Suchrichtung_von_links)
  End Sub
End Class
