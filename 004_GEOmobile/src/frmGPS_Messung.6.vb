' Handles keyboard input for the GPS measurement form and manages its list of measured points. The
' KeyPress handler does several jobs: it maps single letters to DetailView fields according to the
' current page, lets Escape stop a running measurement or step back toward closing the form, turns
' Enter into moving on or completing a point number, and routes n, + and - to point-number
' completion or increment. Neupunkt_hinzu builds a new point from a predecessor, puts it into
' _GPS_Punkte and sets Position_aktuell. It then calls Aktuellen_GPS_Punkt_anzeigen, which clears
' per-point state and copies the selected point into the fields.
#Region "Imports"
Imports System.Globalization

#End Region

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' The key sections run in this order: general letter shortcuts, page-2 shortcuts, page-3
    ''' shortcuts, Escape, Enter, then n, + and - and the point-number fields. Only some sections
    ''' leave with Exit Sub, so one key can be acted on by more than one section.
    ''' </summary>
    Private Sub frmGPS_Messung_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' While the selection helper is shown, no key is processed here.
        If _Auswahlhilfe_angezeigt = True Then
            Exit Sub
        End If

        ' Key_handled is a one-shot flag. A key the DetailView already consumed is skipped, and
        ' the flag is reset so the next key is processed normally.
        If DetailView1.Key_handled = True Then
            DetailView1.Key_handled = False
            Exit Sub
        End If

        ' The shortcut block runs when txtPNR_N or txtAntennenhöhe is the selected item. It also
        ' runs when the DetailView lacks focus and one of the five listed buttons has it.
        ' Otherwise, letters typed into a field are left alone.
        If (Me.DetailView1.Focused = False OrElse DetailView1.SelectedItem Is Me.txtPNR_N OrElse DetailView1.SelectedItem Is Me.txtAntennenhöhe) AndAlso _
           (Me.cmdHinzu.Focused OrElse Me.cmdLinksNeu.Focused OrElse Me.cmdRechtsNeu.Focused OrElse Me.cmdLöschen.Focused OrElse _
           Me.cmdMessung_StartStop.Focused OrElse DetailView1.SelectedItem Is Me.txtPNR_N OrElse DetailView1.SelectedItem Is Me.txtAntennenhöhe) Then
            ' Both sides are lowered, so upper and lower case letters trigger the same shortcut.
            Select Case Char.ToLower(e.KeyChar)
                Case Char.ToLower("C"c)
                    If Me.cmbPunktcode.Enabled = True Then
                        Me.DetailView1.SelectedItem = Me.cmbPunktcode
                    End If

                Case Char.ToLower("H"c)
                    ' The antenna height opens only when no slanted measurement was done for this
                    ' point and no fixed GNSS antenna height is set. NaN stands for no fixed
                    ' height, as Aktuellen_GPS_Punkt_anzeigen also assumes.
                    If _Schrägmessung_durchgeführt = False Then
                        If Double.IsNaN(Funktionen.GNSS_fixe_Antennenhöhe) Then
                            Me.txtAntennenhöhe.Enabled = True
                            Me.DetailView1.SelectedItem = txtAntennenhöhe
                        End If
                    End If

                Case Char.ToLower("B"c)
                    Me.txtBemerkungZielpunkt.Enabled = True
                    Me.DetailView1.SelectedItem = Me.txtBemerkungZielpunkt

                Case Char.ToLower("Y"c)
                    Me.txtSY.Enabled = True
                    Me.DetailView1.SelectedItem = Me.txtSY

                Case Char.ToLower("M"c)
                    Me.txtABM.Enabled = True
                    Me.DetailView1.SelectedItem = Me.txtABM

                Case Char.ToLower("T"c)
                    Me.txtGST.Enabled = True
                    Me.DetailView1.SelectedItem = Me.txtGST

                Case Char.ToLower("K"c)
                    Me.txtKST.Enabled = True
                    Me.DetailView1.SelectedItem = Me.txtKST

                Case Char.ToLower("S"c)
                    Me.txtSH.Enabled = True
                    Me.DetailView1.SelectedItem = Me.txtSH

                Case Char.ToLower("D"c)
                    Me.txtDES.Enabled = True
                    Me.DetailView1.SelectedItem = Me.txtDES

                Case Char.ToLower("A"c)
                    Me.cmbOA.Enabled = True
                    Me.DetailView1.SelectedItem = Me.cmbOA

                Case Char.ToLower("N"c)
                    ' 'N' reaches the line-type button only in topography mode index 1.
                    If Me.cmbTopografieModus.SelectedIndex = 1 Then
                        Me.cmdAGLinienarten.Focus()
                    End If

                Case Char.ToLower("P"c)
                    ' 'P' works only while page index 1 is current and the number field is
                    ' enabled.
                    If Me.DetailView1.CurrentPageIndex = 1 AndAlso Me.txtPNR_N.Enabled = True Then
                        Me.DetailView1.SelectedItem = Me.txtPNR_N
                        Me.txtPNR_N.SetFocus()
                    End If

                ' '0' calls Neupunkt_hinzu with Position_aktuell. That replaces the point there if
                ' it exists and appends if the position is past the end. It is blocked while the
                ' DetailView has focus.
                Case Char.ToLower("0"c)
                    If Me.DetailView1.Focused = False Then
                        Neupunkt_hinzu(Me.Position_aktuell)
                    End If

            End Select

        End If

        ' On page index 2 the shortcuts also work while the DetailView has focus, except when this
        ' page's SY or remark field is selected, so those fields still accept letters.
        If Me.DetailView1.CurrentPageIndex = 2 Then
            If Me.DetailView1.Focused = False OrElse (Not DetailView1.SelectedItem Is Me.txtAbsteckung_SY AndAlso Not DetailView1.SelectedItem Is Me.txtAbsteckung_Bemerkung) Then
                Select Case Char.ToLower(e.KeyChar)
                    Case Char.ToLower("P"c)
                        If Me.txtPNR_Absteckung.Enabled = True Then
                            ' Setting Handled keeps the shortcut letter from being typed into the
                            ' field that now gets focus.
                            e.Handled = True
                            Me.DetailView1.SelectedItem = Me.txtPNR_Absteckung
                            Me.DetailView1.Focus()
                            Me.txtPNR_Absteckung.SetFocus()
                        End If

                    Case Char.ToLower("H"c)
                        If Me.txtAbsteckung_Antennenhöhe.Enabled = True Then
                            e.Handled = True
                            Me.DetailView1.SelectedItem = Me.txtAbsteckung_Antennenhöhe
                            Me.DetailView1.Focus()
                            Me.txtAbsteckung_Antennenhöhe.SetFocus()
                        End If

                    Case Char.ToLower("Y"c)
                        If Me.txtAbsteckung_SY.Enabled = True Then
                            e.Handled = True
                            Me.DetailView1.SelectedItem = Me.txtAbsteckung_SY
                            Me.DetailView1.Focus()
                            Me.txtAbsteckung_SY.SetFocus()
                        End If

                    Case Char.ToLower("B"c)
                        If txtAbsteckung_Bemerkung.Enabled = True Then
                            e.Handled = True
                            Me.DetailView1.SelectedItem = Me.txtAbsteckung_Bemerkung
                            Me.DetailView1.Focus()
                            Me.txtAbsteckung_Bemerkung.SetFocus()
                        End If
                End Select
            End If
        End If

        ' Page index 3 repeats the page-2 scheme with the axis-staking fields, and here 'P'
        ' targets txtSG_Punkt_N.
        If Me.DetailView1.CurrentPageIndex = 3 Then
            If Me.DetailView1.Focused = False OrElse (Not DetailView1.SelectedItem Is Me.txtAchsabsteckung_SY AndAlso Not DetailView1.SelectedItem Is Me.txtAchsabsteckung_Bemerkung) Then
                Select Case Char.ToLower(e.KeyChar)
                    Case Char.ToLower("P"c)
                        If Me.txtSG_Punkt_N.Enabled = True Then
                            e.Handled = True
                            Me.DetailView1.SelectedItem = Me.txtSG_Punkt_N
                            Me.DetailView1.Focus()
                            Me.txtSG_Punkt_N.SetFocus()
                        End If

                    Case Char.ToLower("H"c)
                        If Me.txtAchsabsteckung_Antennenhöhe.Enabled = True Then
                            e.Handled = True
                            Me.DetailView1.SelectedItem = Me.txtAchsabsteckung_Antennenhöhe
                            Me.DetailView1.Focus()
                            Me.txtAchsabsteckung_Antennenhöhe.SetFocus()
                        End If

                    Case Char.ToLower("Y"c)
                        If Me.txtAchsabsteckung_SY.Enabled = True Then
                            e.Handled = True
                            Me.DetailView1.SelectedItem = Me.txtAchsabsteckung_SY
                            Me.DetailView1.Focus()
                            Me.txtAchsabsteckung_SY.SetFocus()
                        End If

                    Case Char.ToLower("B"c)
                        If txtAchsabsteckung_Bemerkung.Enabled = True Then
                            e.Handled = True
                            Me.DetailView1.SelectedItem = Me.txtAchsabsteckung_Bemerkung
                            Me.DetailView1.Focus()
                            Me.txtAchsabsteckung_Bemerkung.SetFocus()
                        End If
                End Select
            End If
        End If

        If e.KeyChar = ChrW(System.Windows.Forms.Keys.Escape) Then
            ' While the antenna test runs, Escape is swallowed and does nothing else.
            If Antennentest_läuft Then
                e.Handled = True
                Exit Sub
            End If

            ' _Verarbeite_Tastendruck is held True while the calls below run, and every path out
            ' of this block sets it back to False.
            _Verarbeite_Tastendruck = True

            ' Outside edit mode, Escape first stops whichever measurement is running. Only when
            ' none runs does it navigate or close.
            If _Bearbeiten_Modus = False Then
                If _Messung_läuft Then
                    ' The two mode flags choose which start/stop click handler is called directly.
                    ' Focus then moves to that same button.
                    If _Messung_im_Absteckungmodus = False AndAlso _Messung_im_Achsabsteckungmodus = False Then
                        Me.cmdMessung_StartStop_Click(cmdMessung_StartStop, New System.EventArgs)
                        Me.cmdMessung_StartStop.Focus()
                    ElseIf _Messung_im_Absteckungmodus Then
                        Me.cmdMessung_StartStop_Absteckung_Click(cmdMessung_StartStop_Absteckung, New System.EventArgs)
                        Me.cmdMessung_StartStop_Absteckung.Focus()
                    Else
                        Me.cmdMessung_StartStop_SG_Click(cmdMessung_StartStop_SG, New System.EventArgs)
                        Me.cmdMessung_StartStop_SG.Focus()
                    End If
                Else
                    ' Page index 0, or any on-screen keyboard setting other than none, closes the
                    ' form at once.
                    If Me.DetailView1.CurrentPageIndex = 0 OrElse INI_Werte.Bildschirmtastatur_anzeigen <> INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine Then
                        Me.Close()

                        _Verarbeite_Tastendruck = False
                        Exit Sub
                    ElseIf Me.DetailView1.CurrentPageIndex = 1 Then
                        If Me.DetailView1.SelectedItem Is Me.txtPNR_N Then
                            Me.Close()

                            _Verarbeite_Tastendruck = False
                            Exit Sub
                        Else
                            Me.DetailView1.SelectedItem = Me.txtPNR_N
                        End If
                    Else
                        ' From other pages Escape returns to page index 1. txtPNR_N is selected
                        ' only if the page change actually took effect.
                        Me.DetailView1.CurrentPageIndex = 1

                        If Me.DetailView1.CurrentPageIndex = 1 Then
                            Me.DetailView1.SelectedItem = Me.txtPNR_N
                        End If
                    End If
                End If
            Else
                ' In edit mode Escape always closes the form.
                Me.Close()

                _Verarbeite_Tastendruck = False
                Exit Sub
            End If

            _Verarbeite_Tastendruck = False
        End If

        If e.KeyChar = ChrW(System.Windows.Forms.Keys.Enter) AndAlso Me.DetailView1.Focused Then
            ' Kann ein Combo-Box ausgeklappt sein? Jetzt wird nämlich die Enter-Taste zum auswählen des Eintrags verwendet
            If Detailview_Combobox_selektiert(DetailView1) Then
                ' A selected combobox that is not dropped down leaves the method here, so nothing
                ' after this point runs for that key.
                If DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown = False Then
                    Exit Sub
                End If
            End If

            ' The three nested checks decide where Enter leaves the attribute fields. The page-1
            ' fields go to cmdHinzu, the staking fields to cmdAbsteckung_Übernehmen and the
            ' axis-staking fields to cmdSG_Übernehmen. Any other field continues inside.
            If Not Me.DetailView1.SelectedItem Is Me.txtBemerkungZielpunkt AndAlso _
                Not Me.DetailView1.SelectedItem Is Me.txtABM AndAlso Not Me.DetailView1.SelectedItem Is Me.txtDES AndAlso Not Me.DetailView1.SelectedItem Is Me.txtGST AndAlso Not Me.DetailView1.SelectedItem Is Me.txtKST AndAlso _
                Not Me.DetailView1.SelectedItem Is Me.txtSH AndAlso Not Me.DetailView1.SelectedItem Is Me.txtSY AndAlso Not DetailView1.SelectedItem Is cmbOA AndAlso Not DetailView1.SelectedItem Is txtAntennenhöhe Then
                If Not DetailView1.SelectedItem Is txtAbsteckung_RH AndAlso Not DetailView1.SelectedItem Is txtAbsteckung_Bemerkung AndAlso Not DetailView1.SelectedItem Is txtAbsteckung_SY Then
                    If Not DetailView1.SelectedItem Is txtAchsabsteckung_Antennenhöhe AndAlso Not DetailView1.SelectedItem Is txtAchsabsteckung_Bemerkung AndAlso Not DetailView1.SelectedItem Is txtAchsabsteckung_SY AndAlso Not DetailView1.SelectedItem Is txtSG_Punkt_N Then
                        e.Handled = True
                        If DetailView1.SelectedItem Is txtPNR_N Then
                            ' bei Punktnummerneingabe wird direkt die Nummer vervollständigt. So wird verhindert, dass durch Danebenklicken versehentlich - 1 als Punktnummer an eine Absteckung übertragen wird
                            If txtPNR_N.Text <> "" AndAlso txtPNR_N.Text <> "0" Then
                                ' A number other than empty or "0" is completed in place.
                                PNR_Vervollständigen(False, False, True, False)

                            Else
                                ' An empty field or "0" starts a search instead. Coordinates of
                                ' the current position are taken with the entered antenna height
                                ' and offered in a nearby-point selection dialog.
                                Dim xy_Koordinaten As frmGPS_Messung.PNR_gemittelte_Koordinaten = ermittle_Koordinaten_zu_aktueller_Position(CDbl(Me.txtAntennenhöhe.Value))

                                ' An X or Y of 0 counts as no position, so the code beeps and
                                ' resets the field to "0".
                                If xy_Koordinaten.X <> 0 AndAlso xy_Koordinaten.Y <> 0 Then
                                    Dim naheste_PNR As String = PNR_im_Umkreis_suchen_mit_Auswahldialog(xy_Koordinaten.Y, xy_Koordinaten.X, 0)

                                    If naheste_PNR <> "" Then
                                        ' A leading N or A is stripped, and Tag records whether it
                                        ' was A. For example, "A 17" gives text "17" with Tag
                                        ' True, and "N 17" gives "17" with Tag False.
                                        If naheste_PNR.StartsWith("N") OrElse naheste_PNR.StartsWith("A") Then
                                            Me.txtPNR_N.Tag = naheste_PNR.StartsWith("A")

                                            naheste_PNR = naheste_PNR.Substring(1).Trim
                                        End If

                                        Me.txtPNR_N.Text = naheste_PNR

                                        Me.txtPNR_N.SetFocus()

                                        Nächstes_Control()
                                    Else
                                        ' If no point was chosen, the field shows "0" and keeps
                                        ' focus so a number can be typed.
                                        Me.txtPNR_N.Text = "0"

                                        Me.txtPNR_N.SetFocus()
                                    End If
                                Else
                                    Beep()

                                    Me.txtPNR_N.Text = "0"

                                    Me.txtPNR_N.SetFocus()
                                End If
                            End If

                        ElseIf DetailView1.SelectedItem Is txtPNR_Absteckung Then
                            ' The DetailView values are refreshed first, then the staking number
                            ' is completed or searched the same way as txtPNR_N.
                            Aktualisiere_Detailview_Werte(True)

                            If txtPNR_Absteckung.Text <> "" AndAlso txtPNR_Absteckung.Text <> "0" Then
                                PNR_Vervollständigen(False, False, True, False)

                            Else
                                PNR_Suchmessung_Absteckung()
                            End If

                        ElseIf DetailView1.SelectedItem Is txtSG_Punkt_A OrElse DetailView1.SelectedItem Is txtSG_Punkt_E Then
                            ' The start and end fields of the axis staking are only completed,
                            ' never searched.
                            PNR_Vervollständigen(False, False, True, False)
                        Else
                            Nächstes_Control()
                        End If
                    Else
                        ' Enter on an axis-staking field clears the selection and moves focus to
                        ' cmdSG_Übernehmen.
                        e.Handled = True
                        Me.DetailView1.SelectedItem = Nothing
                        Me.cmdSG_Übernehmen.Focus()
                    End If
                Else
                    ' Enter on a staking field clears the selection and moves focus to
                    ' cmdAbsteckung_Übernehmen.
                    e.Handled = True
                    Me.DetailView1.SelectedItem = Nothing
                    Me.cmdAbsteckung_Übernehmen.Focus()
                End If
            Else
                ' Enter on a page-1 attribute field clears the selection and moves focus to
                ' cmdHinzu.
                e.Handled = True
                Me.DetailView1.SelectedItem = Nothing
                Me.cmdHinzu.Focus()
            End If
        End If

        If Char.ToLower(e.KeyChar) = "n"c Then
            ' Vervollständigung der Punktnummer mit der nächsten freien Nummer
            ' Wenn in einem Eingabefeld der PNR der Buchstabe 'n' eingegeben wird, soll die Punktnummer automatisch vervollständigt werden

            If DetailView1.SelectedItem Is Me.txtPNR_N OrElse DetailView1.SelectedItem Is Me.txtPNR_Absteckung OrElse DetailView1.SelectedItem Is Me.txtSG_Punkt_A OrElse DetailView1.SelectedItem Is Me.txtSG_Punkt_E Then
                Dim vervollständigen As Boolean = True

                ' In topography mode 1, an 'n' in txtPNR_N is not consumed here. It falls through
                ' to the shared input routine below.
                If DetailView1.SelectedItem Is Me.txtPNR_N AndAlso cmbTopografieModus.SelectedIndex = 1 Then
                    ' hier bekommt den 'n' zur Editierung einer vorangegangenen LinienErfassung verwendet
                    vervollständigen = False
                End If

                If vervollständigen Then
                    e.Handled = True

                    ' The 'n' is consumed, and the number is completed with the next free number.
                    PNR_Vervollständigen(False, True, True, False)
                    Exit Sub
                End If
            End If
        End If

        If e.KeyChar = "+" OrElse e.KeyChar = "-" Then
            ' Inkrementieren der Punktnummer oder Vervollständigung der nächsten Punktnummer eine Zeile oberhalb

            If DetailView1.SelectedItem Is Me.txtPNR_N Then
                ' Any failure while incrementing is ignored, but the key is still consumed.
                Try
                    ' At position 0 there is no previous point, so incrementing starts from 0.
                    ' Otherwise it starts from the PNR of the point before the current one. '-' is
                    ' passed as True in the second argument.
                    If Me._Position_aktuell = 0 Then
                        Me.txtPNR_N.Text = PNR_Inkrement(0, e.KeyChar = "-", 0)
                    Else
                        Me.txtPNR_N.Text = PNR_Inkrement(Me._GPS_Punkte(Me._Position_aktuell - 1).PNR, e.KeyChar = "-", 0)
                    End If
                    txtPNR_N.SelectionStart = 0
                    ' The selection starts at the beginning of the number and spans up to 255
                    ' characters.
                    txtPNR_N.SelectionLength = 255
                Catch ex As Exception

                End Try

                e.Handled = True
                Exit Sub
            ElseIf DetailView1.SelectedItem Is Me.txtPNR_Absteckung Then
                Try
                    ' For staking, the increment starts from the field's own text rather than from
                    ' a stored point.
                    Me.txtPNR_Absteckung.Text = PNR_Inkrement(Me.txtPNR_Absteckung.Text, e.KeyChar = "-", 0)
                    txtPNR_Absteckung.SelectionStart = 0
                    txtPNR_Absteckung.SelectionLength = 255
                Catch ex As Exception

                End Try

                e.Handled = True
                Exit Sub
            End If
        Else
            ' Any other key in a point-number field goes to the shared input routine, which may
            ' set e.Handled. Nothing after this call runs for those fields.
            If Me.DetailView1.SelectedItem Is Me.txtPNR_N OrElse DetailView1.SelectedItem Is Me.txtPNR_Absteckung OrElse DetailView1.SelectedItem Is Me.txtSG_Punkt_A OrElse DetailView1.SelectedItem Is Me.txtSG_Punkt_E OrElse DetailView1.SelectedItem Is Me.txtSG_Punkt_N Then
                Funktionen.PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, Me.DetailView1.SelectedItem, e.Handled, True, False, False, 1)

                Exit Sub
            End If

            If DetailView1.Pages(0).IsCurrent AndAlso Char.ToLower(e.KeyChar) = Char.ToLower("M"c) Then
                ' 'M' on page 0 switches the page through the page-switch button's handler.
                cmdSeiteWechseln_Clicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)

                e.Handled = True
                Exit Sub
            End If

            ' Where the current culture uses a comma as the decimal separator, a typed '.' is
            ' dropped and ',' is sent in its place.
            If e.KeyChar = "." AndAlso NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
                e.Handled = True
                Funktionen.SendKeys(",")
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does the same nearby-point search as the Enter path for txtPNR_N, but writes into
    ''' txtPNR_Absteckung. A "0" left in the field means no point was found or no position was
    ''' available.
    ''' </summary>
    Private Sub PNR_Suchmessung_Absteckung()
        Dim xy_Koordinaten As frmGPS_Messung.PNR_gemittelte_Koordinaten = ermittle_Koordinaten_zu_aktueller_Position(CDbl(Me.txtAntennenhöhe.Value))

        If xy_Koordinaten.X <> 0 AndAlso xy_Koordinaten.Y <> 0 Then
            Dim naheste_PNR As String = PNR_im_Umkreis_suchen_mit_Auswahldialog(xy_Koordinaten.Y, xy_Koordinaten.X, 0)

            If naheste_PNR <> "" Then
                If naheste_PNR.StartsWith("N") OrElse naheste_PNR.StartsWith("A") Then
                    Me.txtPNR_Absteckung.Tag = naheste_PNR.StartsWith("A")

                    naheste_PNR = naheste_PNR.Substring(1).Trim
                End If

                Me.txtPNR_Absteckung.Text = naheste_PNR

                Me.txtPNR_Absteckung.SetFocus()

                Nächstes_Control()

            Else
                Me.txtPNR_Absteckung.Text = "0"

                Me.txtPNR_Absteckung.SetFocus()
            End If
        Else
            Beep()

            Me.txtPNR_Absteckung.Text = "0"

            Me.txtPNR_Absteckung.SetFocus()
        End If
    End Sub

    ''' <summary>
    ''' Einfüge_Position -1 appends the new point. A position inside the list replaces the point
    ''' there, or inserts before it when the insert flag is set. A position past the end becomes an
    ''' append unless the insert flag is set.
    ''' </summary>
    Private Sub Neupunkt_hinzu(Optional ByVal Einfüge_Position As Integer = -1, Optional ByVal Fortgesetzte_Messung As Boolean = False, _
                                Optional ByVal bei_Einfügeposition_Insert_durchführen_statt_ersetzen As Boolean = False, Optional ByVal Fokus_Setzen As Boolean = True)
        Dim Punkt_zuletzt As GPS_Punkt = Nothing

        If Einfüge_Position > _GPS_Punkte.Count - 1 AndAlso bei_Einfügeposition_Insert_durchführen_statt_ersetzen = False Then
            Einfüge_Position = -1
        End If

        ' Punkt_zuletzt is the template: the last point when appending, the point before the
        ' target otherwise, and none at position 0. At position 0 the new point therefore keeps
        ' PNR "0" and the antenna height from the field.
        If Einfüge_Position < 0 Then
            If _GPS_Punkte.Count > 0 Then
                Punkt_zuletzt = _GPS_Punkte.Item(_GPS_Punkte.Count - 1)
            End If
        ElseIf Einfüge_Position <> 0 Then
            Punkt_zuletzt = _GPS_Punkte.Item(Einfüge_Position - 1)
        End If

        ' The new point starts with the antenna height from the field and PNR "0" until a template
        ' overrides them.
        Dim Punkt_neu As New GPS_Punkt(txtAntennenhöhe.Value)
        Punkt_neu.PNR = "0"

        If Not Punkt_zuletzt Is Nothing Then ' falls ein Punkt 'zuletzt' vorhanden ist
            Dim PNR_neu, PNR_zuletzt As String

            ' The new number is the last point's PNR plus Parameter.PN_Inkrement. Both are parsed
            ' as invariant decimals after ',' is turned into '.'. In any culture, "100.1" plus
            ' "1" gives 101.1, which is written back as "101.1". A PNR that does not parse throws
            ' here, before the list is changed.
            PNR_zuletzt = _GPS_Punkte.Item(_GPS_Punkte.Count - 1).PNR

            ' die GPS_Punktnummer (PNR) sollte immer hochgezählt werden
            PNR_neu = (Convert.ToDecimal(PNR_zuletzt.Replace(",", "."), CultureInfo.InvariantCulture) + Convert.ToDecimal(Parameter.PN_Inkrement.Replace(",", "."), CultureInfo.InvariantCulture)).ToString(CultureInfo.InvariantCulture).Replace(",", ".")

            Punkt_neu.PNR = PNR_neu


            ' Die Einträge in den Detailview-Edits sollten demendsprechend übernommen werden.

            Punkt_neu.Antennenhöhe = Punkt_zuletzt.Antennenhöhe
            ' SY and GST are copied as they are. The remark is copied with AUTOGRAF codes removed.
            ' ABM, DES, KST, SH and the codes are not carried over.
            Punkt_neu.SY = Punkt_zuletzt.SY
            Punkt_neu.Bemerkung = Bemerkung_AUTOGRAF_Codes_entfernen(Punkt_zuletzt.Bemerkung)
            Punkt_neu.GST = Punkt_zuletzt.GST

            ' In topography mode 1, a template with exactly one entry passes on only a line-point
            ' entry. It is copied as a fresh Linienerfassung with the same function and line type.
            If Me.cmbTopografieModus.SelectedIndex = 1 Then
                If Punkt_zuletzt.Linienerfassungen.Count = 1 Then
                    Dim LE As Linienerfassung = Punkt_zuletzt.Linienerfassungen(0)

                    Select Case LE.Linienfunktion
                        Case Linienerfassung.eLinienfunktion.Linienpunkt
                            Dim LE_Neu As New Linienerfassung
                            LE_Neu.Linienfunktion = LE.Linienfunktion
                            LE_Neu.Linienart = LE.Linienart

                            Punkt_neu.Linienerfassungen.Add(LE_Neu)
                    End Select

                ElseIf Punkt_zuletzt.Linienerfassungen.Count > 1 Then
                    ' der letzte Punkt hatte mehrerer Linienfunktionen, beim neuen Punkt soll davon ausgegangen werden, dass der nächste Punkt genauso punktweise erfasst wird:

                    Dim Pos As Integer = Me.Position_aktuell

                    If Einfüge_Position >= 0 Then
                        ' es wird ein späterer Punkt als der letzte anhand als Vorlage verwendet, sind bis zu dieser Position die Linienerfassungen eindeutig?
                        Pos = Einfüge_Position
                    End If

                    ' With several entries, the loop walks back from Pos toward index 0 to the
                    ' nearest point with exactly one entry. It copies that entry only if it is a
                    ' line point, and stops there either way. A Pos of 0 or 1 skips the search.
                    If Pos > 1 Then
                        For iPkt As Integer = Pos To 0 Step -1
                            If _GPS_Punkte(iPkt).Linienerfassungen.Count = 1 Then
                                Dim LE As Linienerfassung = _GPS_Punkte(iPkt).Linienerfassungen(0)

                                Select Case LE.Linienfunktion
                                    Case Linienerfassung.eLinienfunktion.Linienpunkt
                                        Dim LE_Neu As New Linienerfassung
                                        LE_Neu.Linienfunktion = LE.Linienfunktion
                                        LE_Neu.Linienart = LE.Linienart
                                        Punkt_neu.Linienerfassungen.Add(LE_Neu)
                                End Select

                                Exit For
                            End If
                        Next
                    End If
                End If
            End If

        End If
        If Einfüge_Position < 0 Then
            _GPS_Punkte.Add(Punkt_neu)

            ' An appended point becomes the current one at the last index.
            Me.Position_aktuell = _GPS_Punkte.Count - 1
        Else
            If bei_Einfügeposition_Insert_durchführen_statt_ersetzen = False Then
                _GPS_Punkte.Item(Einfüge_Position) = Punkt_neu
            Else
                _GPS_Punkte.Insert(Einfüge_Position, Punkt_neu)
            End If

            ' After a replace or insert, the current position is the target index.
            Me.Position_aktuell = Einfüge_Position
        End If

        ' Showing the point resets per-point flags and loads the new point's values into the
        ' fields.
        Me.Aktuellen_GPS_Punkt_anzeigen()

        If Fokus_Setzen Then
            Me.DetailView1.SelectedItem = Me.txtPNR_N
            Me.txtPNR_N.SetFocus()
        End If
    End Sub

    ''' <summary>
    ''' With nur_für_Neuauswertung set, the point-number check and the coordinate and camera buttons
    ''' are left untouched, and only the fields are reloaded.
    ''' </summary>
    Private Sub Aktuellen_GPS_Punkt_anzeigen(Optional ByVal nur_für_Neuauswertung As Boolean = False)
        ' These per-point flags and the photo list are cleared before loading. A position outside
        ' the list therefore leaves them cleared while the fields keep their old values.
        _zuletzt_gemessene_PNR = ""
        _PNR_Suchmessung_durchgeführt = False
        _Schrägmessung_durchgeführt = False
        _Foto_Dateinamen.Clear()

        If _GPS_Punkte.Count - 1 >= Position_aktuell Then
            If Not _GPS_Punkte.Item(Position_aktuell) Is Nothing Then
                Me.txtSY.Value = _GPS_Punkte.Item(Position_aktuell).SY
                ' Empty strings are shown as Nothing, so the fields appear blank instead of
                ' holding "".
                Me.txtABM.Value = If(_GPS_Punkte.Item(Position_aktuell).ABM = "", Nothing, _GPS_Punkte.Item(Position_aktuell).ABM)
                Me.txtGST.Value = If(_GPS_Punkte.Item(Position_aktuell).GST = "", Nothing, _GPS_Punkte.Item(Position_aktuell).GST)
                Me.txtDES.Value = If(_GPS_Punkte.Item(Position_aktuell).DES = "", Nothing, _GPS_Punkte.Item(Position_aktuell).DES)
                Me.txtKST.Value = If(_GPS_Punkte.Item(Position_aktuell).KST = "", Nothing, _GPS_Punkte.Item(Position_aktuell).KST)
                Me.txtSH.Value = _GPS_Punkte.Item(Position_aktuell).SH
                Me.cmbOA.SelectedIndex = _GPS_Punkte.Item(Position_aktuell).OA_SelectedIndex

                ' A PNR of Nothing is shown as an empty field.
                If _GPS_Punkte.Item(Position_aktuell).PNR Is Nothing Then
                    Me.txtPNR_N.Value = ""
                Else
                    Me.txtPNR_N.Value = If(_GPS_Punkte.Item(Position_aktuell).PNR = "", "", _GPS_Punkte.Item(Position_aktuell).PNR)
                End If

                Me.txtAntennenhöhe.Value = _GPS_Punkte.Item(Position_aktuell).Antennenhöhe

                ' A configured fixed GNSS antenna height overrides the stored height in the field.
                If Double.IsNaN(Funktionen.GNSS_fixe_Antennenhöhe) = False Then
                    Me.txtAntennenhöhe.Value = Funktionen.GNSS_fixe_Antennenhöhe
                End If

                Punktcode_in_Combobox = _GPS_Punkte.Item(Position_aktuell).Punktcode_SelectedIndex


                Me.txtBemerkungZielpunkt.Value = _GPS_Punkte.Item(Position_aktuell).Bemerkung

                _Linienerfassungen = _GPS_Punkte.Item(Position_aktuell).Linienerfassungen

                Linienerfassungen_darstellen()
                ' Because the list was cleared above, the photo list now holds exactly this
                ' point's file names.
                _Foto_Dateinamen.AddRange(_GPS_Punkte.Item(Position_aktuell).Foto_Dateinamen)


                ' The stored slant flag is restored after the reset above, and it blocks the 'H'
                ' shortcut for this point.
                _Schrägmessung_durchgeführt = _GPS_Punkte.Item(Position_aktuell).Schrägmessung_durchgeführt

                AH_Text_Höhenoffset_anpassen()

                ' The point-code box is enabled when the point has GPS coordinates or control
                ' points are offered. When it is disabled, the dummy box is shown in its place.
                Me.cmbPunktcode.Enabled = If(_GPS_Punkte.Item(Position_aktuell).GPS_Koordinaten_vorhanden = False AndAlso Parameter.Punktcode_Kontrollpunkt_anbieten = False, False, True)
                Me.cmbPunktcode.Visible = cmbPunktcode.Enabled

                Me.cmbPunktcode_Dummy.Visible = Not Me.cmbPunktcode.Visible

                If nur_für_Neuauswertung = False Then
                    ' The check against existing numbers is done with the text just loaded, and
                    ' the result is shown on cmdPNR_N.
                    Me.Neupunktnummer_vorhanden_prüfen(Me.txtPNR_N.Text, Me.cmdPNR_N)
                End If

                ' 10.06.2014: Nach dem Wechsel der PNR_N von der Linkbar zur Detailview (Global_Versionen/2014.zip) wird die alte PNR immer wieder als geändert erkannt.
                ' Deswegen bleibt nun die alte PNR-Vervollständigung als 'Altsystem' weiterhin bestehen. Beim erneuten Anzeigen eines GPS-Punktes muss der Zwischenspeicher gelöscht werden.
                _PNR_N_zuletzt_in_Vervollständigung = CStr(Me.txtPNR_N.Value)
            End If
        End If

        ' The coordinate and camera buttons are refreshed even when no point exists at
        ' Position_aktuell.
        If nur_für_Neuauswertung = False Then
            XYZ_Koordinatenbutton_aktualisieren()
            Kamera_Button_anpassen()
        End If
    End Sub

End Class
