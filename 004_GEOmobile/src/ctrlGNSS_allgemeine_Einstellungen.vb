' A settings panel for general GNSS options that keeps no copy of its values: each public property
' reads or writes its editor item in the detail view directly. The host forwards key events to
' KeyDown and KeyPress, which move focus through a fixed cycle of items followed by the OK and
' Cancel buttons, and map Enter, Escape and F10. The buttons only record a result, which the host
' reads through DialogResult. Any edit sets Dirty.
Imports System.Globalization

Public Class ctrlGNSS_allgemeine_Einstellungen

#Region " Deklarationen "
    Private _Elevationswinkel_anzeigen As Boolean = True
    Private _DialogResult As DialogResult = DialogResult.None
#End Region

#Region " Ereignisse "
    ''' <summary>
    ''' Portrait changes are made before Skalieren, so the scaling is applied to the portrait size
    ''' and positions as well.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        If ist_Hochformat_Bildschirm() Then
            'Größe Hochformat
            Size = New Size(240, 230)

            'Linke Position der Buttons anpassen
            With cmdOK
                ' Both buttons move 40 pixels left to fit the narrower 240-pixel portrait width.
                .Left -= 40
            End With
            With cmdAbbrechen
                .Left -= 40
            End With

            'Text der Einstellungen anpassen
            txtMessung_auto_beenden_Epochen.Label = "  E. beenden"
            Item16.Text = "E. beenden"

            ' The two widths add up to the 240-pixel portrait width set above: 45 + 195 = 240.
            cmdTransformationssatz_Info.ItemWidth = 45
            cmbTransformationssatz.ItemWidth = 195
        End If
        Skalieren(Me)

        'Transformationssätze auflisten
        Transformationssätze_auflisten(cmbTransformationssatz)

    End Sub
    ''' <summary>
    ''' The setter also shows or hides the elevation field and its caption. The focus cycle checks
    ''' txtElevationswinkel.Visible, so hiding it makes Tab jump from the epoch deviation straight
    ''' to the height offset.
    ''' </summary>
    Public Property Elevationswinkel_anzeigen() As Boolean
        Get
            Return _Elevationswinkel_anzeigen
        End Get
        Set(ByVal Wert As Boolean)
            _Elevationswinkel_anzeigen = Wert
            txtElevationswinkel.Visible = Wert
            Item10.Visible = Wert
        End Set
    End Property
    ''' <summary>
    ''' The check mode is stored as the combo box's selected index, so the number depends on the
    ''' order of its entries.
    ''' </summary>
    Public Property KQ_prüfen() As Int32
        Get
            Return cmbKQ.SelectedIndex
        End Get
        Set(ByVal Wert As Int32)
            cmbKQ.SelectedIndex = Wert
        End Set
    End Property
    Public Property DOP_prüfen() As Int32
        Get
            Return cmbDOP.SelectedIndex
        End Get
        Set(ByVal Wert As Int32)
            cmbDOP.SelectedIndex = Wert
        End Set
    End Property
    Public Property KQ_Grenzwert() As Double
        Get
            Return CDbl(txtKQ.Value)
        End Get
        Set(ByVal Wert As Double)
            txtKQ.Value = Wert
        End Set
    End Property
    Public Property DOP_Grenzwert() As Double
        Get
            Return CDbl(txtDOP.Value)
        End Get
        Set(ByVal Wert As Double)
            txtDOP.Value = Wert
        End Set
    End Property
    Public Property Epochen_Grenzwert() As Double
        Get
            Return CDbl(txtAbweichungEpochen.Value)
        End Get
        Set(ByVal Wert As Double)
            txtAbweichungEpochen.Value = Wert
        End Set
    End Property
    Public Property Elevationswinkel() As Int32
        Get
            ' CInt rounds half to even, so an editor value of 10.5 gives 10 and 11.5 gives 12.
            Return CInt(txtElevationswinkel.Value)
        End Get
        Set(ByVal Wert As Int32)
            txtElevationswinkel.Value = Wert
        End Set
    End Property
    Public Property Höhenoffset() As Double
        Get
            Return CDbl(txtHöhenoffset.Value)
        End Get

        Set(ByVal Wert As Double)
            txtHöhenoffset.Value = Wert
        End Set
    End Property
    Public Property Messung_automatisch_beenden() As Boolean
        Get
            Return chkMessung_auto_beenden.Checked
        End Get
        Set(ByVal Wert As Boolean)
            chkMessung_auto_beenden.Checked = Wert
        End Set
    End Property
    Public Property Messung_automatisch_beenden_Epochen() As Integer
        Get
            Return CInt(txtMessung_auto_beenden_Epochen.Value)
        End Get
        Set(ByVal Wert As Integer)
            txtMessung_auto_beenden_Epochen.Value = Wert
        End Set
    End Property
    ''' <summary>
    ''' The getter returns an empty string when the list holds at most one entry or when the no-set
    ''' text is selected. Callers therefore never see the placeholder text.
    ''' </summary>
    Public Property Transformationssatz() As String
        Get
            If cmbTransformationssatz.Items.Length > 1 Then
                If cmbTransformationssatz.Text <> Text_kein_Transformationssatz Then
                    Return cmbTransformationssatz.Text
                Else
                    Return String.Empty
                End If
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Wert As String)
            ' If the name cannot be found, for example an empty string, the first entry is
            ' selected instead.
            If Combobox_FindeWert(cmbTransformationssatz, Wert) = False Then
                cmbTransformationssatz.SelectedIndex = 0
            End If
        End Set
    End Property
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' UpdateControl runs before the result is set, so the host sees the view's current editor
        ' values when it reads the properties after OK.
        DetailView_MideVo1.UpdateControl()
        _DialogResult = DialogResult.OK
    End Sub
    Private Sub cmdAbbrechen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        _DialogResult = DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' A key that is not the real Tab key but normalizes to the Tab code is re-sent as a real Tab,
    ''' or Shift+Tab when Shift is held. It then arrives here again and takes the ordinary Tab
    ''' branch below.
    ''' </summary>
    Public Sub KeyDown(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys((If(e.Shift, "+", "")) & "{TAB}")

        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If cmdOK.Enabled Then cmdOK_Click(cmdOK, New System.EventArgs)

        Else
            If e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift = False) Then
                ' While the selected combo box is dropped down, Down is left to the open list so
                ' it moves between entries instead of leaving the field.
                If DetailView_MideVo1.Focused AndAlso e.KeyCode = Keys.Down AndAlso Detailview_Combobox_selektiert(DetailView_MideVo1) AndAlso DirectCast(DetailView_MideVo1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub
                nächstes_Control()
                e.Handled = True
            End If

            If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
                If DetailView_MideVo1.Focused AndAlso e.KeyCode = Keys.Up AndAlso Detailview_Combobox_selektiert(DetailView_MideVo1) AndAlso DirectCast(DetailView_MideVo1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub
                vorheriges_Control()
                e.Handled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Escape cancels. Enter advances to the next item unless a combo box is selected and still
    ''' closed, in which case the key is left unhandled.
    ''' </summary>
    Public Sub KeyPress(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = ChrW(Keys.Escape) Then
            e.Handled = True
            cmdAbbrechen_Click(Nothing, New EventArgs)
        End If
        If e.KeyChar = ChrW(Keys.Enter) AndAlso DetailView_MideVo1.Focused Then
            If Detailview_Combobox_selektiert(DetailView_MideVo1) AndAlso DirectCast(DetailView_MideVo1.SelectedItem, ItemCombobox_MideVo).DroppedDown = False Then Exit Sub
            e.Handled = True
            nächstes_Control()
        End If
        'Punkt gegen Beistrich ersetzen
        If e.KeyChar = "." AndAlso NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
            ' The typed period is swallowed and a comma is sent instead. With a comma decimal
            ' separator, typing "2.5" therefore enters "2,5".
            e.Handled = True
            Funktionen.SendKeys(",")
        End If
    End Sub
    ''' <summary>
    ''' The buttons are checked first because they are outside the detail view. The forward order
    ''' is: KQ mode, KQ limit, DOP mode, DOP limit, epoch deviation, elevation (if visible), height
    ''' offset, auto-stop, epochs, transformation set, OK, Cancel, and then back to KQ mode. If the
    ''' selected item matches none of these, focus stays where it is.
    ''' </summary>
    Private Sub nächstes_Control()

        If cmdOK.Focused Then
            cmdAbbrechen.Focus()

        ElseIf cmdAbbrechen.Focused Then
            cmbKQ.SetFocus()

        ElseIf DetailView_MideVo1.SelectedItem Is cmbKQ Then
            txtKQ.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtKQ Then
            cmbDOP.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is cmbDOP Then
            txtDOP.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtDOP Then
            txtAbweichungEpochen.SetFocus()

        ElseIf DetailView_MideVo1.SelectedItem Is txtAbweichungEpochen Then
            If txtElevationswinkel.Visible Then
                txtElevationswinkel.SetFocus()
            Else
                txtHöhenoffset.SetFocus()
            End If
        ElseIf DetailView_MideVo1.SelectedItem Is txtElevationswinkel Then
            txtHöhenoffset.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtHöhenoffset Then
            chkMessung_auto_beenden.SetFocus()

        ElseIf DetailView_MideVo1.SelectedItem Is chkMessung_auto_beenden Then
            txtMessung_auto_beenden_Epochen.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtMessung_auto_beenden_Epochen Then
            cmbTransformationssatz.SetFocus()


        ElseIf DetailView_MideVo1.SelectedItem Is cmbTransformationssatz Then
            cmdOK.Focus()
        End If

    End Sub
    ''' <summary>
    ''' This is the exact reverse of nächstes_Control: from KQ mode it wraps to Cancel, and from OK
    ''' it goes back to the transformation set.
    ''' </summary>
    Private Sub vorheriges_Control()
        If cmdOK.Focused Then
            cmbTransformationssatz.SetFocus()
        ElseIf cmdAbbrechen.Focused Then
            cmdOK.Focus()

        ElseIf DetailView_MideVo1.SelectedItem Is cmbKQ Then
            cmdAbbrechen.Focus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtKQ Then
            cmbKQ.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is cmbDOP Then
            txtKQ.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtDOP Then
            cmbDOP.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtAbweichungEpochen Then
            txtDOP.SetFocus()

        ElseIf DetailView_MideVo1.SelectedItem Is txtElevationswinkel Then
            txtAbweichungEpochen.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtHöhenoffset Then
            ' The hidden elevation field is skipped here too, mirroring the forward cycle.
            If txtElevationswinkel.Visible Then
                txtElevationswinkel.SetFocus()
            Else
                txtAbweichungEpochen.SetFocus()
            End If

        ElseIf DetailView_MideVo1.SelectedItem Is chkMessung_auto_beenden Then
            txtHöhenoffset.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtMessung_auto_beenden_Epochen Then
            chkMessung_auto_beenden.SetFocus()

        ElseIf DetailView_MideVo1.SelectedItem Is cmbTransformationssatz Then
            txtMessung_auto_beenden_Epochen.SetFocus()

        End If
    End Sub
    ''' <summary>
    ''' The result stays None until a button or its key shortcut sets it, and nothing in this class
    ''' resets it.
    ''' </summary>
    Public ReadOnly Property DialogResult() As DialogResult
        Get
            Return _DialogResult
        End Get
    End Property
    Private _dirty As Boolean
    ''' <summary>
    ''' Nothing in this class sets the flag back to False, so clearing it is left to whoever uses
    ''' the setter.
    ''' </summary>
    Public Property Dirty() As Boolean
        Get
            Return _dirty
        End Get
        Set(ByVal Wert As Boolean)
            _dirty = Wert
        End Set
    End Property
    ''' <summary>
    ''' The Changed event of each listed editor item marks the settings as modified.
    ''' </summary>
    Private Sub Einstellung_geändert(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtKQ.Changed, txtDOP.Changed, txtElevationswinkel.Changed, txtHöhenoffset.Changed, txtAbweichungEpochen.Changed, txtMessung_auto_beenden_Epochen.Changed, chkMessung_auto_beenden.Changed, cmbTransformationssatz.Changed, cmbKQ.Changed, cmbDOP.Changed, cmbTransformationssatz.Changed
        Dirty = True
    End Sub
    Private Sub cmdTransformationssatz_Info_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdTransformationssatz_Info.Clicked
        ' The info is shown for the value returned by Transformationssatz, so with the no-set
        ' entry selected an empty string is passed. Focus then goes back to the combo box.
        Transformationssatz_Info_anzeigen(Transformationssatz)
        cmbTransformationssatz.SetFocus()
    End Sub
#End Region
End Class
