' Shows the orientation result of a polar point computation as a dialog: station number,
' orientation in gon, scale, station height and a list of target points with their transverse
' (ΔQ), distance (ΔS) and height (ΔZ) deviations next to the allowed values. Initialisiere_Werte
' has to be called before the list shows anything; it fills the header fields, sorts the targets
' and calls Liste_aufbauen. advancedList1_CustomizeCell then maps each rendered row back to its
' target to colour deviations that exceed their tolerance and to tint GST/DES cells. The
' constructor reads the GST/DES display settings and rearranges the layout on portrait screens.
' The dialog ends only through DialogResult OK or Cancel, and Load and Closing pass a caller's
' wait cursor through the time the dialog is open.
Imports System.ComponentModel
Imports Resco.Controls.AdvancedList

Public Class frmPolarpunktberechnung_Orientierung

    ''' <summary>
    ''' Holds the caller's list itself after Initialisiere_Werte, not a copy, so sorting it also
    ''' reorders the caller's list. List rows are created for every entry whose Polarpunkt_Objekt is
    ''' not Nothing, in this order, and CustomizeCell depends on that correspondence.
    ''' </summary>
    Dim _Zielpunkte As New List(Of frmPolarpunktberechnung.Zielpunkt_Berechnung)

    ''' <summary>
    ''' True only when GST/DES display is on and the INI display kind is "des"; only the property
    ''' setter changes it.
    ''' </summary>
    Dim _DES_in_Grid_anzeigen As Boolean = False
    Dim _GST_bzw_DES_in_Grid_anzeigen As Boolean = True
    ''' <summary>
    ''' Records whether a wait cursor was showing when the form loaded, so Closing can bring it
    ''' back.
    ''' </summary>
    Dim _WaitCursor As Boolean = False
    ''' <summary>
    ''' Every assignment recomputes the DES flag; assigning False also forces the DES flag to False.
    ''' </summary>
    Private Property GST_bzw_DES_in_Grid_anzeigen As Boolean
        Get
            Return _GST_bzw_DES_in_Grid_anzeigen
        End Get
        Set(ByVal value As Boolean)
            _GST_bzw_DES_in_Grid_anzeigen = value
            _DES_in_Grid_anzeigen = False
            ' The INI value is compared in lower case, so "DES" and "des" both select DES; any
            ' other value means GST is shown.
            If value AndAlso GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Punktliste_GST_bzw_DES_anzeigen_Art).ToLower = "des" Then _DES_in_Grid_anzeigen = True
        End Set
    End Property

    ''' <summary>
    ''' Load switched the wait cursor to the default cursor, so it is turned back on here and the
    ''' caller's busy state continues after the dialog closes.
    ''' </summary>
    Private Sub frmPolarpunktberechnung_Orientierung_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If _WaitCursor Then Cursor_Waitcursor()
    End Sub

    Private Sub frmPolarpunktberechnung_Orientierung_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' A key that Bereinige_Keycode maps to the tab key, but that is not the real Tab key, is
        ' turned into a real Tab keystroke; with Shift held, "+{TAB}" moves focus backwards.
        If e.KeyCode <> Keys.Tab AndAlso _
             (Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB) Then
            e.Handled = True
            Funktionen.SendKeys((If(e.Shift, "+", "")) & "{TAB}")
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
            e.Handled = True
            Zeige_TelemetrieTachymeter_Menü(Me, False, False)
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            ' F10 works like OK only while the OK button is enabled.
            If cmdOK.Enabled Then cmdOK_Click(cmdOK, New System.EventArgs)
        Else 'Navigieren in der Liste der Zielpunkte:
            ' Down/Right moves focus forward around the ring cmdGrafik → cmdOK → cmdAbbrechen →
            ' list, and Up/Left moves it backwards. Keys pressed while the list has focus are left
            ' unhandled, so the list does its own row navigation.
            If e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Right Then
                If cmdAbbrechen.Focused Then
                    e.Handled = True
                    advancedList1.Focus()
                ElseIf cmdOK.Focused Then
                    e.Handled = True
                    cmdAbbrechen.Focus()
                ElseIf cmdGrafik.Focused Then
                    e.Handled = True
                    cmdOK.Focus()
                End If
            End If
            If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Left Then
                If cmdAbbrechen.Focused Then
                    e.Handled = True
                    cmdOK.Focus()
                ElseIf cmdOK.Focused Then
                    e.Handled = True
                    cmdGrafik.Focus()
                ElseIf cmdGrafik.Focused Then
                    e.Handled = True
                    advancedList1.Focus()
                End If
            End If
            ' End jumps to OK, but only on DetailView page 0. When a DetailView input field is
            ' selected, the sub exits before Handled is set, so the field still receives the key.
            If e.KeyCode = Keys.End Then
                If DetailView_Eingabefeld_selektiert(DetailView1) Then Exit Sub
                If DetailView1.CurrentPageIndex = 0 Then cmdOK.Focus()
                e.Handled = True
            End If
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
                e.Handled = True
                RTF_anzeigen("Polarpunktberechnung_Orientierung.rtf", Me, Nothing)
            End If
        End If
    End Sub

    Private Sub frmPolarpunktberechnung_Orientierung_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Escape cancels the dialog through the same path as the Cancel button.
        If e.KeyChar = ChrW(Keys.Escape) Then
            e.Handled = True
            Call cmdAbbrechen_Click(cmdAbbrechen, New System.EventArgs)
        End If
    End Sub

    Private Sub frmPolarpunktberechnung_Orientierung_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Skalieren(Me, 0, 0)
        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

        ' If the caller left a wait cursor showing, it is switched to the default cursor while the
        ' dialog is open and remembered for Closing.
        If System.Windows.Forms.Cursor.Current Is Cursors.WaitCursor Then
            _WaitCursor = True
            Cursor_Default()
        Else
            _WaitCursor = False
        End If

        Me.KeyPreview = True
        ' Resets the remembered row so that the first time the list gets focus, row 0 is selected.
        _zuletzt_selektierte_DataRow = 0

        cmdOK.Focus() 'OK-Button setzen, um direkte Navigation in der Liste zu verhindern
    End Sub

    ''' <summary>
    ''' Orientation is shown with 4 decimals in gon, scale with 6 decimals and station height with 3
    ''' decimals in metres. A NaN or infinite height is shown as "-" instead of a number.
    ''' </summary>
    Public Sub Initialisiere_Werte(ByVal Zielpunkte As List(Of frmPolarpunktberechnung.Zielpunkt_Berechnung), ByVal Standpunktnummer As String, ByVal Orientierung As Double, ByVal Maßstab As Double, ByVal Standpunkthöhe As Double)
        HeaderTitel.Text = "StandPkt " & Standpunktnummer
        itmOrientierung.Text = Orientierung.ToString("0.0000") & " Gon"
        itmMaßstab.Text = Maßstab.ToString("0.000000")
        If Double.IsNaN(Standpunkthöhe) OrElse Double.IsInfinity(Standpunkthöhe) Then
            itmStandpunkthöhe.Text = "-"
        Else
            itmStandpunkthöhe.Text = Standpunkthöhe.ToString("0.000") & " m"
        End If

        'Zähle durch, ob Ziele mit Höhenabweichungen existieren und ermittle die max. Höhenabweichung
        Dim max_dZ As Double = 0
        Dim Höhenabweichungen_vorhanden As Boolean = False
        ' Only targets coded Anschluss_YXZ or Anschluss_Z take part. The largest deviation is
        ' picked by absolute value but keeps its sign, e.g. ΔZ values 0.012 and -0.030 give "max.
        ' ΔZ: -0.030 m". With no such target, max_dZ stays 0 and the label is hidden.
        For i As Integer = 0 To Zielpunkte.Count - 1 Step 1
            If Zielpunkte(i).Polarpunkt_Objekt Is Nothing Then Continue For
            Select Case Zielpunkte(i).Polarpunkt_Objekt.Punktcode_SelectedIndex
                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                    Höhenabweichungen_vorhanden = True
                    If System.Math.Abs(Zielpunkte(i).dZx_Höhenabweichung) > System.Math.Abs(max_dZ) Then max_dZ = Zielpunkte(i).dZx_Höhenabweichung
                Case Else
                    '--> Punkt hat keine Höhenangabe, also Ziel nicht mitzählen
            End Select
        Next
        itmMaxdZ.Text = "(max. ΔZ: " & max_dZ.ToString("0.000") & " m)"
        itmMaxdZ.Visible = Höhenabweichungen_vorhanden

        'Zieldaten übertragen und Liste Aufbauen
        _Zielpunkte = Zielpunkte
        ' Sorts by PNR converted to Decimal, so the order is numeric ("9" comes before "10").
        ' Every PNR must be convertible to a Decimal.
        _Zielpunkte.Sort(Function(ByVal p1 As frmPolarpunktberechnung.Zielpunkt_Berechnung, ByVal p2 As frmPolarpunktberechnung.Zielpunkt_Berechnung) Convert.ToDecimal(p1.PNR).CompareTo(Convert.ToDecimal(p2.PNR)))
        Liste_aufbauen()
    End Sub

    ''' <summary>
    ''' Clears and rebuilds all rows from _Zielpunkte. Each filled row carries seven values in
    ''' order: label, GST/DES, ΔQ, ΔS, ΔZ, allowed Q, allowed S. " [N]" is added to the label when
    ''' Ziel_ALT_Koordinaten is False.
    ''' </summary>
    Public Sub Liste_aufbauen()
        'advancedlist leeren
        advancedList1.DataRows.Clear()

        'advancedlist mit Daten befüllen
        If _Zielpunkte.Count > 0 Then
            For i As Integer = 0 To _Zielpunkte.Count - 1 Step 1
                If _Zielpunkte(i).Polarpunkt_Objekt Is Nothing Then Continue For
                Dim l As New List(Of Object)
                Select Case _Zielpunkte(i).Polarpunkt_Objekt.Punktcode_SelectedIndex
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                        l.Add("Y/X Ziel: " & _Zielpunkte(i).PNR & If(_Zielpunkte(i).Polarpunkt_Objekt.Ziel_ALT_Koordinaten, "", " [N]"))
                        l.Add(GST_für_Anzeige(_Zielpunkte(i).Polarpunkt_Objekt))
                        ' When both the direction angle and the distance from coordinates are 0,
                        ' the deviations are shown as "?" and the allowed values are left blank.
                        ' CustomizeCell skips cells that contain "?", so they are never coloured.
                        If _Zielpunkte(i).Richtungswinkel_aus_Koordinaten <> 0 OrElse _Zielpunkte(i).Strecke_aus_Koordinaten <> 0 Then
                            l.Add("ΔQ=" & _Zielpunkte(i).dQx_Querabweichung.ToString("0.000"))
                            l.Add("ΔS=" & _Zielpunkte(i).dSx_Streckenabweichung.ToString("0.000"))
                            l.Add("")
                            l.Add("erl.=" & _Zielpunkte(i).dQx_erlaubt.ToString("0.000"))
                            l.Add("erl.=" & _Zielpunkte(i).dSx_erlaubt.ToString("0.000"))
                        Else
                            l.Add("ΔQ=?")
                            l.Add("ΔS=?")
                            l.Add("")
                            l.Add("")
                            l.Add("")
                        End If
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                        l.Add("Y/X/Z Ziel: " & _Zielpunkte(i).PNR & If(_Zielpunkte(i).Polarpunkt_Objekt.Ziel_ALT_Koordinaten, "", " [N]"))
                        l.Add(GST_für_Anzeige(_Zielpunkte(i).Polarpunkt_Objekt))
                        ' Same rule as for Y/X targets, but the ΔZ value is shown in both
                        ' branches, since the height deviation does not depend on the coordinate
                        ' values.
                        If _Zielpunkte(i).Richtungswinkel_aus_Koordinaten <> 0 OrElse _Zielpunkte(i).Strecke_aus_Koordinaten <> 0 Then
                            l.Add("ΔQ=" & _Zielpunkte(i).dQx_Querabweichung.ToString("0.000"))
                            l.Add("ΔS=" & _Zielpunkte(i).dSx_Streckenabweichung.ToString("0.000"))
                            l.Add("ΔZ=" & _Zielpunkte(i).dZx_Höhenabweichung.ToString("0.000"))
                            l.Add("erl.=" & _Zielpunkte(i).dQx_erlaubt.ToString("0.000"))
                            l.Add("erl.=" & _Zielpunkte(i).dSx_erlaubt.ToString("0.000"))
                        Else
                            l.Add("ΔQ=?")
                            l.Add("ΔS=?")
                            l.Add("ΔZ=" & _Zielpunkte(i).dZx_Höhenabweichung.ToString("0.000"))
                            l.Add("")
                            l.Add("")
                        End If
                    ' Height-only targets leave the ΔQ/ΔS and allowed-value columns empty and fill
                    ' only the ΔZ column.
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                        l.Add("Z Ziel: " & _Zielpunkte(i).PNR & If(_Zielpunkte(i).Polarpunkt_Objekt.Ziel_ALT_Koordinaten, "", " [N]"))
                        l.Add(GST_für_Anzeige(_Zielpunkte(i).Polarpunkt_Objekt))
                        l.Add("")
                        l.Add("")
                        l.Add("ΔZ=" & _Zielpunkte(i).dZx_Höhenabweichung.ToString("0.000"))
                        l.Add("")
                        l.Add("")
                    ' Other codes add no values, but a row is still inserted with an empty list.
                    ' This keeps row indices equal to the count of non-Nothing entries that
                    ' CustomizeCell uses.
                    Case Else
                        '--> andere Punktegultigkeiten (wie YXZH, Streckenmessung) berücksichtigen wir nicht
                        '    bei der Orientierung
                End Select

                Dim R As New Resco.Controls.AdvancedList.Row(0, 1, l)
                advancedList1.InsertRow(R, advancedList1.DataRows.Count)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns DES or GST depending on _DES_in_Grid_anzeigen. In landscape the value gets a
    ''' 5-character prefix "DES: "/"GST: "; in portrait there is no prefix. Returns an empty string
    ''' when the display is off or the value is Nothing or blank.
    ''' </summary>
    Private Function GST_für_Anzeige(ByVal PP As Polarpunkt) As String
        If GST_bzw_DES_in_Grid_anzeigen Then
            If _DES_in_Grid_anzeigen Then
                If PP.DES IsNot Nothing AndAlso PP.DES.Trim <> String.Empty Then Return If(ist_Hochformat_Bildschirm(), "", "DES: ") & PP.DES
            Else
                If PP.GST IsNot Nothing AndAlso PP.GST.Trim <> String.Empty Then Return If(ist_Hochformat_Bildschirm(), "", "GST: ") & PP.GST
            End If
        End If
        Return String.Empty
    End Function


    ''' <summary>
    ''' Disposes the previous point matrix form and creates a new one if the reference is Nothing
    ''' afterwards. It then reinitialises the form with Punkte, applies the calculation zoom so all
    ''' points are visible, and shows it modally. Any exception ends in the error dialog instead of
    ''' leaving this form.
    ''' </summary>
    Private Sub cmdGrafik_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGrafik.Click
        'myfrmPunktmatrix initialisieren
        Try
            Form_Dispose_x86(myfrmPunktmatrix)
            If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
            myfrmPunktmatrix.ReInit(Punkte, 0, False, False, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)

            'Zoom der Punktmatrix entsprechend skalieren, damit alle Punkte sichtbar sind
            myfrmPolarPunktBerechnung.Berechnungszoom_initialisieren(True)
            myfrmPunktmatrix.cmdBerechnungszoom.Checked = True

            myfrmPunktmatrix.ShowDialog()
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Anzeigen der Grafik!")
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Called for each cell being drawn. The row index is mapped to a target by counting only
    ''' entries whose Polarpunkt_Objekt is not Nothing, the same skip that Liste_aufbauen uses.
    ''' Example: entries [A, B(Nothing), C] produce rows 0 = A and 1 = C, so row 1 gives i = 2.
    ''' </summary>
    Private Sub advancedList1_CustomizeCell(ByVal sender As Object, ByVal e As Resco.Controls.AdvancedList.CustomizeCellEventArgs) Handles advancedList1.CustomizeCell
        'Berechnung des erlaubten dQ bzw. dS und rot markieren, wenn über erlaubter Toleranz
        Try
            ' Blank cells and "?" cells are left unchanged, so missing values are never compared
            ' with a tolerance.
            If e.Data Is Nothing OrElse e.Data.ToString.Trim = "" OrElse e.Data.ToString.Contains("?") Then Exit Sub
            'berechneten erlaubten Wert holen, wenn DataRow Soll-dQ oder Soll-dS darstellt:
            Dim erlaubt As Double, dXx As Double
            'identifiziere das Ziel
            Dim ind As Integer, ziel As Integer = _Zielpunkte.Count
            For i As Integer = 0 To _Zielpunkte.Count - 1 Step 1
                If _Zielpunkte(i).Polarpunkt_Objekt Is Nothing Then Continue For
                If ind = e.DataRow.Index Then ziel = i : Exit For
                ind += 1
            Next
            ind = ziel
            ' If no target matched, ziel stays at Count and nothing is coloured.
            If ind > _Zielpunkte.Count - 1 Then Exit Sub 'zb. auch bei der Überschrift
            'Dem Ziel die zu rendernden Toleranzen zuweisen:
            If e.Data.ToString.Contains("S") Then
                ' Cell text containing "S" (as in "ΔS=") is checked against the distance deviation
                ' and its tolerance.
                erlaubt = _Zielpunkte(ind).dSx_erlaubt
                dXx = _Zielpunkte(ind).dSx_Streckenabweichung
            Else
                ' Any other cell text is checked against the transverse deviation and its
                ' tolerance.
                erlaubt = _Zielpunkte(ind).dQx_erlaubt
                dXx = _Zielpunkte(ind).dQx_Querabweichung
            End If

            'Überschreitung der erlaubten Toleranz -> Farbe Rot
            If Math.Abs(dXx) > erlaubt Then e.Cell.ForeColor = Drawing.Color.Red
            'rot, wenn Ziel nur alte Koordinaten hat:
            If e.Cell.Name = "Y/X/Z Ziel" AndAlso _Zielpunkte(ind).Polarpunkt_Objekt.Ziel_ALT_Koordinaten = False Then e.Cell.ForeColor = Drawing.Color.Red
            'ggf. GST oder DES einfärben
            '(wenn Zell-Inhalt = "GST:" bzw. = "DES:" oder mit "DES:"/"GST:" beginnt):
            If GST_bzw_DES_in_Grid_anzeigen AndAlso e.Cell.Name = "GST" Then
                ' The landscape prefix is "GST: " or "DES: "; Substring(4) removes the four
                ' characters before the space and Trim removes the space. Portrait cells have no
                ' prefix and are only trimmed.
                Dim GST As String
                If ist_Hochformat_Bildschirm() Then
                    GST = e.Data.ToString.Trim
                Else
                    GST = e.Data.ToString.Substring(4).Trim
                End If
                ' The colour lookup uses GST or DES to match what GST_für_Anzeige showed.
                If GST.Length > 0 Then
                    Dim c As System.Drawing.Color
                    If _DES_in_Grid_anzeigen = False Then
                        c = Farbe_zu_GST(GST)
                    Else
                        c = Farbe_zu_DES(GST)
                    End If
                    ' An empty colour from the lookup gives a transparent background. Text is
                    ' always set to black on a coloured cell, which also overrides the red set
                    ' above.
                    If c.IsEmpty Then
                        e.Cell.BackColor = Drawing.Color.Transparent
                    Else
                        e.Cell.BackColor = c
                    End If
                    e.Cell.ForeColor = Drawing.Color.Black
                End If
            End If
        Catch ex As Exception
            ' Rendering errors are swallowed so that one bad cell does not stop the list from
            ' drawing; execution only stops when a debugger is attached.
            If System.Diagnostics.Debugger.IsAttached Then Stop
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the last selected row between focus changes, since LostFocus clears the selection and
    ''' GotFocus restores it.
    ''' </summary>
    Private _zuletzt_selektierte_DataRow As Integer = 0
    Private Sub advancedList1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles advancedList1.GotFocus
        ' The range check is needed because Liste_aufbauen may have rebuilt the list with fewer
        ' rows since the index was stored.
        If _zuletzt_selektierte_DataRow >= 0 AndAlso advancedList1.DataRows.Count - 1 >= _zuletzt_selektierte_DataRow Then
            advancedList1.DataRows(_zuletzt_selektierte_DataRow).Selected = True
        End If
    End Sub

    Private Sub advancedList1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles advancedList1.LostFocus
        'Ziel-Zeile deselektieren
        If advancedList1.DataRows.Count > 0 Then
            ' Remembers the selected row before clearing it, so the selection highlight only shows
            ' while the list has focus.
            For i As Integer = 0 To advancedList1.DataRows.Count - 1 Step 1
                If advancedList1.DataRows(i).Selected Then
                    advancedList1.DataRows(i).Selected = False
                    _zuletzt_selektierte_DataRow = i
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the GST/DES display switch from the INI through the property, so the DES flag is
    ''' computed at construction. Portrait screens then get a different layout.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.GST_bzw_DES_in_Grid_anzeigen = CBool(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Punktliste_GST_bzw_DES_anzeigen))

        'Hochformat: Controls versetzen bzw. vergrößern:
        If ist_Hochformat_Bildschirm() Then
            ' In portrait the header label is placed above the text and centred, and the list is
            ' moved down below it.
            HeaderTitel.Style = Resco.Controls.DetailView.RescoItemStyle.LabelTop
            HeaderTitel.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Center
            HeaderTitel.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
            advancedList1.Top = HeaderTitel.Height + HeaderTitel.LabelHeight 'Liste weiter nach unten schieben, damit der Text "Standpunkt xyz" noch dazwischen passt
            advancedList1.Width = 240 : advancedList1.Height = 180 'breiter (Text soll möglichst ohne Zeilenumbruch passen) und etwas höher (Platzersparnis durch neue Zeilen auf dem VGA-Pocket PC)
            Item2.Height += 57 'Detailview-Item vergrößern, in dem die neue Liste quasi als Eingabewert dargestellt wird
            itmMaxdZ.LabelWidth = itmStandpunkthöhe.LabelWidth 'Leerzeile zwischen Standpunkthöhe und max. dH weglassen
            itmMaxdZ.NewLine = True
            cmdOK.Size = New Size(110, 29) : cmdOK.Location = New Point(5, 288) 'Button verkleinern und Position anpassen
            cmdAbbrechen.Size = New Size(110, 29) : cmdAbbrechen.Location = New Point(125, 288)

            'Zellvorlage "RowTemplate":
            Dim t As Resco.Controls.AdvancedList.TextCell = RowTemplate.CellTemplates(1)
            t.TextFont = New System.Drawing.Font(t.TextFont.Name, 7, t.TextFont.Style) : t = Nothing 'kleinere Schrift 7pt, sonst wird die zweite Zeile abgeschnitten
            RowTemplate.CellTemplates(1).Bounds = New Rectangle(205, RowTemplate.CellTemplates(1).Bounds.Y, 35, RowTemplate.CellTemplates(1).Bounds.Height) 'kleiner und etwas weiter rechts, da kleine Schrift        
            RowTemplate.CellTemplates(2).Bounds = New Rectangle(RowTemplate.CellTemplates(2).Bounds.X, RowTemplate.CellTemplates(2).Bounds.Y, 80, RowTemplate.CellTemplates(2).Bounds.Height) 'schmaler, da kleine Schrift
            RowTemplate.CellTemplates(3).Bounds = New Rectangle(80, RowTemplate.CellTemplates(3).Bounds.Y, 80, RowTemplate.CellTemplates(3).Bounds.Height) 'schmaler, da kleine Schrift
            RowTemplate.CellTemplates(4).Bounds = New Rectangle(160, RowTemplate.CellTemplates(4).Bounds.Y, -1, RowTemplate.CellTemplates(4).Bounds.Height) 'etwas weiter rechts, schmaler, da kleine Schrift
            RowTemplate.CellTemplates(5).Bounds = New Rectangle(RowTemplate.CellTemplates(5).Bounds.X, RowTemplate.CellTemplates(5).Bounds.Y, 80, RowTemplate.CellTemplates(5).Bounds.Height) 'schmaler, da kleine Schrift
            RowTemplate.CellTemplates(6).Bounds = New Rectangle(80, RowTemplate.CellTemplates(6).Bounds.Y, 80, RowTemplate.CellTemplates(6).Bounds.Height) 'schmaler, da kleine Schrift

            'Zellvorlage "RowTemplateSelektiert":
            Dim t1 As Resco.Controls.AdvancedList.TextCell = RowTemplateSelektiert.CellTemplates(1)
            t1.TextFont = New System.Drawing.Font(t1.TextFont.Name, 7, t1.TextFont.Style) : t1 = Nothing 'kleinere Schrift 7pt, sonst wird die zweite Zeile abgeschnitten
            RowTemplateSelektiert.CellTemplates(1).Bounds = New Rectangle(205, RowTemplateSelektiert.CellTemplates(1).Bounds.Y, 35, RowTemplateSelektiert.CellTemplates(1).Bounds.Height) 'kleiner und etwas weiter rechts, da kleine Schrift        
            RowTemplateSelektiert.CellTemplates(2).Bounds = New Rectangle(RowTemplateSelektiert.CellTemplates(2).Bounds.X, RowTemplateSelektiert.CellTemplates(2).Bounds.Y, 80, RowTemplateSelektiert.CellTemplates(2).Bounds.Height) 'schmaler, da kleine Schrift
            RowTemplateSelektiert.CellTemplates(3).Bounds = New Rectangle(80, RowTemplateSelektiert.CellTemplates(3).Bounds.Y, 80, RowTemplateSelektiert.CellTemplates(3).Bounds.Height) 'schmaler, da kleine Schrift
            RowTemplateSelektiert.CellTemplates(4).Bounds = New Rectangle(160, RowTemplateSelektiert.CellTemplates(4).Bounds.Y, -1, RowTemplateSelektiert.CellTemplates(4).Bounds.Height) 'etwas weiter rechts, schmaler, da kleine Schrift
            RowTemplateSelektiert.CellTemplates(5).Bounds = New Rectangle(RowTemplateSelektiert.CellTemplates(5).Bounds.X, RowTemplateSelektiert.CellTemplates(5).Bounds.Y, 80, RowTemplateSelektiert.CellTemplates(5).Bounds.Height) 'schmaler, da kleine Schrift
            RowTemplateSelektiert.CellTemplates(6).Bounds = New Rectangle(80, RowTemplateSelektiert.CellTemplates(6).Bounds.Y, 80, RowTemplateSelektiert.CellTemplates(6).Bounds.Height) 'schmaler, da kleine Schrift
        End If
    End Sub
End Class
