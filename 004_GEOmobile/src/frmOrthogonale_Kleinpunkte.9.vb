' Drives the Absteckung panel of this form and the hand-over of its values into the list of new
' points. When the Absteckung point number loses focus, the point is looked up, its attributes and
' position fill the panel, the two measures are reset and the point is recalculated. The take-over
' button copies the panel into the main new-point fields, stores the entry in `_Neupunkte` at
' `Position_aktuell` with the Absteckung code, appends a fresh entry and advances the point number
' by the project increment. A property maps point codes to `cmbNeupunktArt` indices, and the
' change handlers on the start and end fields all mark page 1 as dirty.
Partial Public Class frmOrthogonale_Kleinpunkte
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' One entry of the new-point list: the two measures `Linie` and `seitlich`, attribute texts
    ''' and coordinates. It defaults to code Neubestimmung, empty strings and -1 for both IDs.
    ''' </summary>
    Private Class Neupunkt
        Public Punktcode As Berechnungsschritt.mögliche_Punktcodes = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
        Public Linie As Double
        Public seitlich As Double
        Public PNR As String = ""
        Public SY As String = ""
        Public ABM As String = ""
        Public OA As String = ""
        Public OA_SelectedIndex As Integer
        Public GST As String = ""
        Public DES As String = ""
        Public KST As String = ""
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public ID As Integer = -1
        Public Berechnungsschritt_ID As Integer = -1
        Public Absteckung_ALT_Punkt As Boolean = False

        ''' <summary>
        ''' True when at least one measure is non-zero, e.g. Linie 0 and seitlich 0.5 gives True,
        ''' and both 0 gives False. The take-over below uses it to decide whether the last entry
        ''' holds data worth keeping.
        ''' </summary>
        Public Function Linie_oder_seitlich_vorhanden() As Boolean
            If Linie = 0 AndAlso seitlich = 0 Then
                Return False
            Else
                Return True
            End If
        End Function
    End Class

    Private Sub txtPNR_Absteckung_LostFocus(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_Absteckung.LostFocus
        Dim Punkt_aktuell As New Punkt
        Dim Lage_aktuell As Lage
        Dim Höhe_aktuell As Höhe

        Lage_aktuell = New Lage
        Höhe_aktuell = New Höhe

        ' "0" and empty both mean no point, so no lookup is made and `Punkt_aktuell` keeps the new
        ' instance created above.
        If Not txtPNR_Absteckung.Text.ToString = "0" AndAlso Not txtPNR_Absteckung.Text.ToString = "" Then
            Call Punktnummerneingabe_prüfen_und_korrigieren(txtPNR_Absteckung)
            Punkt_aktuell = Ermittle_Punkt_zu_PNR(txtPNR_Absteckung.Text)
        End If

        If Punkt_aktuell IsNot Nothing Then
            If Not Punkt_aktuell.Punktnummer = "" Then
                ' The field's Tag acts as a switch: False reads the current position with the
                ' project LST/HST, True reads only ALT positions.
                If Not txtPNR_Absteckung.Tag Then
                    Call Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt_aktuell, Lage_aktuell, Höhe_aktuell, Parameter.LST, Parameter.HST, True, True, True)
                Else
                    Call Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt_aktuell, Lage_aktuell, Höhe_aktuell, "", "", True, True, True)
                End If

                ' No position was found, so the user is warned and the point's first Lage, if any,
                ' is used to fill the fields. The number is then reset to "0", which also keeps
                ' the not-found indicator hidden further down.
                If Lage_aktuell Is Nothing Then
                    Call Messagebox_mit_Standardbuttons_anzeigen("Der Punkt '" & txtPNR_Absteckung.Text & "' hat weder eine Lage mit " & _
                                                                       Environment.NewLine & "dem Standard-LST des Projekts, noch mit einem der optionalen LSTs!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxIcon.None, -1)
                    If Punkt_aktuell.Lagen.Count > 0 Then
                        Lage_aktuell = Punkt_aktuell.Lagen.Item(0)
                    Else
                        Lage_aktuell = Nothing
                    End If

                    txtPNR_Absteckung.Value = "0"
                    DetailView1.SelectedItem = txtPNR_Absteckung
                    txtPNR_Absteckung.SetFocus()
                End If
            End If

            txtABM_Absteckung.Text = Punkt_aktuell.ALKIS_Abmarkung
            txtSY_Absteckung.Text = Punkt_aktuell.Symbolcode

            ' If the mapped index lies outside `cmbOA.Items`, the exception is caught and the raw
            ' object type text is shown instead.
            Dim OA_SelectedIndex As Integer = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(Punkt_aktuell.ALKIS_Objektart)

            Try
                txtOA_Absteckung.Text = cmbOA.Items(OA_SelectedIndex)
            Catch ex As Exception
                txtOA_Absteckung.Text = Punkt_aktuell.ALKIS_Objektart
            End Try
        Else
            txtABM_Absteckung.Text = ""
            txtSY_Absteckung.Text = ""
            txtOA_Absteckung.Text = ""
        End If

        If Lage_aktuell IsNot Nothing Then
            txtDES_Absteckung.Text = Lage_aktuell.ALKIS_Description
            txtGST_Absteckung.Text = Lage_aktuell.ALKIS_Genauigkeitsstufe
            txtKST_Absteckung.Text = Lage_aktuell.ALKIS_Koordinatenstatus

            Dim Farbe_temp As Color

            Farbe_temp = Farbe_zu_GST(Lage_aktuell.ALKIS_Genauigkeitsstufe)

            ' An empty colour means no colour is assigned to this value, so the background is
            ' cleared rather than painted.
            If Farbe_temp.IsEmpty Then
                txtGST_Absteckung.TextBackColor = Color.Transparent
            Else
                txtGST_Absteckung.TextBackColor = Farbe_temp
            End If

            Dim Farbe_DES_temp As Color

            Farbe_DES_temp = Farbe_zu_DES(Lage_aktuell.ALKIS_Description)

            If Farbe_DES_temp.IsEmpty Then
                txtDES_Absteckung.TextBackColor = Color.Transparent
            Else
                txtDES_Absteckung.TextBackColor = Farbe_DES_temp
            End If

            ' The X fore colour marks ALT positions against new ones, and Y always copies it.
            If Lage_aktuell.ist_Alt_Lage Then
                txtX_Absteckung.TextForeColor = Farbe_Koordinaten_ALT
            Else
                txtX_Absteckung.TextForeColor = Farbe_Koordinaten_NEU
            End If

            txtY_Absteckung.TextForeColor = txtX_Absteckung.TextForeColor
        Else
            txtDES_Absteckung.Text = ""
            txtGST_Absteckung.Text = ""
            txtGST_Absteckung.TextBackColor = Color.Transparent
            txtDES_Absteckung.TextBackColor = Color.Transparent
            txtKST_Absteckung.Text = ""

            txtX_Absteckung.TextForeColor = Farbe_Koordinaten_NEU
            txtY_Absteckung.TextForeColor = txtX_Absteckung.TextForeColor
        End If

        ' Both measures are zeroed before `Berechnen(True)` so values from the previous point do
        ' not carry over into the new calculation.
        txtLinie_Absteckung.Value = 0
        txtLinie_seitl_Absteckung.Value = 0

        Call Berechnen(True)

        ' The indicator shows only when a real number was entered but either the point or its
        ' position could not be found.
        If txtPNR_Absteckung.Value Is Nothing OrElse _
          txtPNR_Absteckung.Text.Trim = "" OrElse _
          txtPNR_Absteckung.Text = "0" Then

            ItmAbsteckung_nicht_vorhanden.Visible = False

        Else
            ItmAbsteckung_nicht_vorhanden.Visible = (Punkt_aktuell Is Nothing OrElse Lage_aktuell Is Nothing)
        End If
    End Sub

    Private Sub cmdAbsteckung_Abbrechen_Click(sender As System.Object, e As System.EventArgs) Handles cmdAbsteckung_Abbrechen.Click
        txtLinie.SetFocus()
    End Sub

    Private Sub cmdAbsteckung_Übernehmen_Click(sender As System.Object, e As System.EventArgs) Handles cmdAbsteckung_Übernehmen.Click
        Call Aktuelle_Absteckung_zu_Zielpunkten_übertragen()
    End Sub

    ''' <summary>
    ''' Returns False when the demo limit is reached or no point number is entered, otherwise True.
    ''' The later steps run in a fixed order: save the shown entry, add a slot, copy the fields,
    ''' calculate, store, add the next slot, then clear and advance the number.
    ''' </summary>
    Private Function Aktuelle_Absteckung_zu_Zielpunkten_übertragen() As Boolean
        If Demomodus Then
            ' The demo limit counts the entries already in `_Neupunkte`.
            If _Neupunkte.Count >= Demomodus_Berechnungspunkte_maximal Then
                Beep()
                Call Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & Demomodus_Berechnungspunkte_maximal & " Punkten je Berechnung in der Demoversion wurde erreicht!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, -1)
                Return False
            End If
        End If

        Call Aktualisiere_Detailview_Werte(True)

        If txtPNR_Absteckung.Value Is Nothing OrElse _
              txtPNR_Absteckung.Value.ToString().Trim = "0" OrElse _
              txtPNR_Absteckung.Value.ToString().Trim = "" Then

            Beep()
            Call Messagebox_mit_Standardbuttons_anzeigen("Bitte erst eine Punktnummer für diesen Punkt eingeben.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, -1)
            txtPNR_Absteckung.SetFocus()
            Return False
        End If

        Call Cursor_Waitcursor()
        Application.DoEvents()

        ' If an earlier entry is displayed, it is saved, and the view jumps to the last entry. If
        ' the last entry is already displayed, it is saved only when it has a measure.
        If Not Position_aktuell = _Neupunkte.Count - 1 Then
            Call Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)

            Position_aktuell = _Neupunkte.Count - 1
            Call Aktuellen_Neupunkt_anzeigen()
        Else
            If _Neupunkte(Position_aktuell).Linie_oder_seitlich_vorhanden Then
                Call Angezeigten_Neupunkt_in_Liste_aktualisieren(False, False)
            End If
        End If

        ' A last entry with a measure is kept and a new slot is added for the Absteckung point. An
        ' empty last entry is reused for it instead.
        If _Neupunkte(Position_aktuell).Linie_oder_seitlich_vorhanden Then
            Call Neupunkt_hinzu(True)
        End If

        ' The code is set before the fields are copied, so the stored entry carries Absteckung
        ' rather than whatever the combobox showed.
        Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Absteckung

        txtPNR_N.Value = txtPNR_Absteckung.Value

        ' The number is kept here because `Leeren` clears the fields before the increment is
        ' computed.
        Dim PNR_weiterzählen As String = txtPNR_Absteckung.Value

        txtSY.Value = txtSY_Absteckung.Value
        ' An empty ABM is stored as Nothing, not as an empty string.
        txtABM.Value = If(txtABM_Absteckung.Value = "", Nothing, txtABM_Absteckung.Value)
        txtGST.Value = txtGST_Absteckung.Value
        txtDES.Value = txtDES_Absteckung.Value
        txtKST.Value = txtKST_Absteckung.Value
        Combobox_FindeWert(cmbOA, txtOA_Absteckung.Value)


        Call Berechnen(False)

        Call Angezeigten_Neupunkt_in_Liste_aktualisieren(False, True)

        Call Neupunkt_hinzu(False)

        txtPNR_Absteckung.Value = txtPNR_N.Value

        Call Leeren(False, 3)

        Dim PNR_neu_string As String = ""

        Try
            ' Dots become commas before `Convert.ToDecimal`, which uses the current culture, and
            ' back afterwards. With a comma-decimal culture, "12.5" plus increment "1" gives 13.5,
            ' shown as "13.5". A non-numeric number throws, the exception is swallowed, and the
            ' field is left empty.
            PNR_neu_string = (Convert.ToDecimal(PNR_weiterzählen.Replace(".", ",")) + Convert.ToDecimal(Parameter.PN_Inkrement.Replace(".", ","))).ToString.Replace(",", ".")
        Catch ex As Exception

        End Try

        txtPNR_Absteckung.Text = PNR_neu_string

        ' After adding, the last entry is shown, e.g. 5 entries give "Punkt 5 von 5".
        HeaderAbsteckung2.Label = "Punkt " & _Neupunkte.Count & " von " & _Neupunkte.Count

        Call Cursor_Default()

        txtPNR_Absteckung.SetFocus()

        Return True
    End Function

    ''' <summary>
    ''' The index layout depends on `Punktcode_Kontrollpunkt_anbieten`. With it on: 0 Neubestimmung,
    ''' 1 Kontrollpunkt, 2 Absteckung, 3 Ignorieren. With it off: 0 Neubestimmung, 1 Absteckung, 2
    ''' Ignorieren. Any other index, including -1, reads as Neubestimmung.
    ''' </summary>
    Private Property Punktcode_in_Combobox() As Berechnungsschritt.mögliche_Punktcodes
        Get
            If Parameter.Punktcode_Kontrollpunkt_anbieten Then
                Select Case Me.cmbNeupunktArt.SelectedIndex
                    Case 1
                        Return Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                    Case 2
                        Return Berechnungsschritt.mögliche_Punktcodes.Absteckung
                    Case 3
                        Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Case Else
                        Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                End Select
            Else
                Select Case Me.cmbNeupunktArt.SelectedIndex
                    Case 1
                        Return Berechnungsschritt.mögliche_Punktcodes.Absteckung
                    Case 2
                        Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Case Else
                        Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                End Select
            End If
        End Get
        Set(value As Berechnungsschritt.mögliche_Punktcodes)
            ' The Anschluss codes and Kanalprisma all land on index 0, so writing one of them
            ' reads back as Neubestimmung. With the option off, Kontrollpunkt also falls to index
            ' 0.
            If Parameter.Punktcode_Kontrollpunkt_anbieten Then
                Select Case value
                    Case Berechnungsschritt.mögliche_Punktcodes.Absteckung
                        Me.cmbNeupunktArt.SelectedIndex = 2
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z, Berechnungsschritt.mögliche_Punktcodes.Kanalprisma, Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                        Me.cmbNeupunktArt.SelectedIndex = 0
                    Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                        Me.cmbNeupunktArt.SelectedIndex = 3
                    Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                        Me.cmbNeupunktArt.SelectedIndex = 1
                    Case Else
                        Me.cmbNeupunktArt.SelectedIndex = 0
                End Select
            Else
                Select Case value
                    Case Berechnungsschritt.mögliche_Punktcodes.Absteckung
                        Me.cmbNeupunktArt.SelectedIndex = 1
                    Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                        Me.cmbNeupunktArt.SelectedIndex = 2
                    Case Else
                        Me.cmbNeupunktArt.SelectedIndex = 0
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Every change to the start or end measures or point numbers routes to `Seite1_dirty`, so page
    ''' 1 is treated as changed.
    ''' </summary>
    Private Sub txtMass_A_Changed_Seite1_dirty(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtMass_A.Changed
        Call Seite1_dirty()
    End Sub

    Private Sub txtMass_A_seitl_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtMass_A_seitl.Changed
        Call Seite1_dirty()
    End Sub

    Private Sub txtMass_E_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtMass_E.Changed
        Call Seite1_dirty()
    End Sub

    Private Sub txtMass_E_seitl_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtMass_E_seitl.Changed
        Call Seite1_dirty()
    End Sub

    Private Sub txtPNR_A_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_A.Changed
        Call Seite1_dirty()
    End Sub

    Private Sub txtPNR_E_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_E.Changed
        Call Seite1_dirty()
    End Sub

    ''' <summary>
    ''' Closing the selection helper window is passed on to `Auswahlhilfe_geschlossen`.
    ''' </summary>
    Private Sub Auswahlhilfe_Fenster_geschlossen(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Auswahlhilfe.Fenster_geschlossen
        Call Auswahlhilfe_geschlossen()
    End Sub

End Class
