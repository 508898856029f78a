' Provides a user control for entering or editing one internet access profile (profile name, APN,
' PIN, user name, password), validated against a list of existing profiles. Init must supply that
' list and the index being edited before OK is pressed, because the OK handler checks the profile
' name against every other entry. The control never closes itself: it only records the outcome in
' DialogResult, which stays None until OK passes validation or Cancel is pressed. KeyDown and
' KeyPress have no Handles clause, so keyboard navigation works only when the surrounding code
' forwards its key events to them.
Imports OpenNETCF.Windows.Forms
Imports Resco.Controls.DetailView

Imports NorbeTia.Basis
Imports NorbeTia.GPS
Imports NorbeTia.Schnittstellen

Public Class ctrlGNSS_Internetzugang

    Private _Internetprofile As List(Of Internetprofil)
    ''' <summary>
    ''' Index of the profile being edited within _Internetprofile; -1 matches no list position, so
    ''' the duplicate-name check then compares against every profile.
    ''' </summary>
    Private _Internetprofil_Bearbeiten_Index As Integer = -1
    Private _DialogResult As DialogResult = DialogResult.None


    Public Sub New()

        InitializeComponent()


        'falls Gerät im Hochformat betrieben wird
        If ist_Hochformat_Bildschirm() Then

            ' Portrait layout: both buttons move 80 pixels left and 80 down, and the label widths
            ' shrink to 80.
            Me.Size = New Size(240, 320)
            cmdOK.Location = New System.Drawing.Point(cmdOK.Location.X - 80, cmdOK.Location.Y + 80)
            cmdAbbrechen.Location = New System.Drawing.Point(cmdAbbrechen.Location.X - 80, cmdAbbrechen.Location.Y + 80)


            txtProfilname.LabelWidth = 80
            txtAPN.LabelWidth = 80
            txtPIN.LabelWidth = 80

            txtBenutzername.Label = "Benutzer:"
            txtBenutzername.LabelWidth = 80

            txtKennwort.LabelWidth = 80

        End If

        ' Called after the portrait changes, so it works on the already adjusted sizes and
        ' positions.
        Skalieren(Me, 0, 0)

    End Sub

    Public Sub Init(ByVal Internetprofile As List(Of Internetprofil), ByVal Bearbeiten_Index As Integer)
        Me._Internetprofile = Internetprofile
        Me._Internetprofil_Bearbeiten_Index = Bearbeiten_Index
    End Sub

    Public Property Profilname() As String
        Get
            Return Me.txtProfilname.Text
        End Get
        Set(ByVal value As String)
            Me.txtProfilname.Text = value
        End Set
    End Property

    Public Property APN() As String
        Get
            Return Me.txtAPN.Text
        End Get
        Set(ByVal value As String)
            Me.txtAPN.Text = value
        End Set
    End Property

    Public Property PIN() As String
        Get
            Return Me.txtPIN.Text
        End Get
        Set(ByVal value As String)
            Me.txtPIN.Text = value
        End Set
    End Property

    Public Property Benutzername() As String
        Get
            Return Me.txtBenutzername.Text
        End Get
        Set(ByVal value As String)
            Me.txtBenutzername.Text = value
        End Set
    End Property

    Public Property Kennwort() As String
        Get
            Return Me.txtKennwort.Text
        End Get
        Set(ByVal value As String)
            Me.txtKennwort.Text = value
        End Set
    End Property

    Public ReadOnly Property DialogResult() As DialogResult
        Get
            Return Me._DialogResult
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' Runs before validation so that the checks work on the current state of the detail view
        ' items.
        DetailView_MideVo1.UpdateControl()

        ' On failure DialogResult is left as it was, so a rejected OK does not change the recorded
        ' outcome.
        If Eingaben_prüfen() Then
            Me._DialogResult = DialogResult.OK
        End If

    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        Me._DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Checks three rules in order and stops at the first failure, showing a message and focusing
    ''' the offending field: the name is not blank, the name is not already used, and the APN is not
    ''' blank.
    ''' </summary>
    Private Function Eingaben_prüfen() As Boolean

        If Me.txtProfilname.Text.Trim = "" Then
            Messagebox_mit_Standardbuttons_anzeigen("Bitte geben Sie einen Profilnamen ein!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None)
            Me.txtProfilname.SetFocus()
            Return False
        End If

        For i As Integer = 0 To Me._Internetprofile.Count - 1
            ' Skips the profile being edited, so saving it under its own name is allowed. With
            ' profiles "Web" and "Firma", editing index 1 as " web " is rejected, because index 0
            ' trims and lowercases to "web". Editing index 0 as "Web" is accepted.
            If i = Me._Internetprofil_Bearbeiten_Index Then Continue For
            If Me._Internetprofile(i).Profilname.Trim.ToLower = Me.txtProfilname.Text.Trim.ToLower Then
                Messagebox_mit_Standardbuttons_anzeigen("Es ist bereits ein Profil mit dem gleichen Namen vorhanden." & Environment.NewLine & Environment.NewLine & _
                                    "Bitte vergeben Sie einen anderen Profilnamen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None)
                Me.txtProfilname.SetFocus()
                Return False
            End If
        Next

        If Me.txtAPN.Text.Trim = "" Then
            Messagebox_mit_Standardbuttons_anzeigen("Bitte geben Sie den APN (Zugangspunkt) ein!" & Environment.NewLine & Environment.NewLine & _
                                    "Beispiel: web.vodafone.de", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None)
            Me.txtAPN.SetFocus()
            Return False
        End If

        Return True
    End Function

    Public Sub KeyDown(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs)

        'TAB-Taste
        If e.KeyCode <> Keys.Tab AndAlso Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
            Exit Sub
        End If

        'OK-Button
        If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then
            e.Handled = True

            ' F10 acts like clicking OK, but only while the button is enabled; the key counts as
            ' handled either way.
            If Me.cmdOK.Enabled Then
                Me.cmdOK_Click(Me.cmdOK, New System.EventArgs)
            End If
            Exit Sub
        End If

        If e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then

            ' When the selected item is an open combobox, Down or Up is left unhandled so the list
            ' can move its selection.
            If DetailView_MideVo1.Focused AndAlso e.KeyCode = Keys.Down Then
                'bei ComboBoxen: weitergeben, wenn geöffnet
                If Detailview_Combobox_selektiert(DetailView_MideVo1) Then
                    If CType(Me.DetailView_MideVo1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                        Exit Sub
                    End If
                End If
            End If

            nächstes_Control()
            e.Handled = True

        End If

        If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then

            If DetailView_MideVo1.Focused AndAlso e.KeyCode = Keys.Up Then
                'bei ComboBoxen: weitergeben, wenn geöffnet
                If Detailview_Combobox_selektiert(DetailView_MideVo1) Then
                    If CType(Me.DetailView_MideVo1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                        Exit Sub
                    End If
                End If
            End If

            vorheriges_Control()
            e.Handled = True

        End If

        'Bildschirmtastatur
        If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F12 Then
            e.Handled = True

            Dim ausgewähltesItem As Resco.Controls.DetailView.Item = Me.DetailView_MideVo1.SelectedItem

            ' The on-screen keyboard is offered only for name, APN, user name and password; the
            ' PIN item gets no keyboard here.
            If ausgewähltesItem Is txtProfilname OrElse ausgewähltesItem Is txtAPN OrElse ausgewähltesItem Is txtBenutzername OrElse ausgewähltesItem Is txtKennwort Then
                ausgewähltesItem.Text = CStr(Bildschirmtastatur_anzeigen(CType(ausgewähltesItem, ItemTextBox_MideVo).Beschreibung_OnScreen_Tastatur, ausgewähltesItem.Text))
                Exit Sub
            End If

        End If

    End Sub

    Public Sub KeyPress(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyPressEventArgs)

        ' Escape records Cancel and does not return early, so the checks below still run for this
        ' key.
        If e.KeyChar = ChrW(Keys.Escape) Then
            e.Handled = True
            cmdAbbrechen_Click(Nothing, New System.EventArgs)
        End If

        If e.KeyChar = ChrW(Keys.Enter) AndAlso DetailView_MideVo1.Focused Then
            ' Enter on a closed combobox is left unhandled. Enter on any other item moves to the
            ' next field.
            If Detailview_Combobox_selektiert(DetailView_MideVo1) AndAlso Not CType(Me.DetailView_MideVo1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub
            e.Handled = True
            nächstes_Control()
        End If

        ' Keys typed while the PIN item is selected go to PNR_Eingabefeld_verarbeite_Tastendruck,
        ' which receives e.Handled.
        If Me.DetailView_MideVo1.SelectedItem Is txtPIN Then
            PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, Me.DetailView_MideVo1.SelectedItem, e.Handled)
        End If

    End Sub

    ''' <summary>
    ''' Forward focus cycle: Profilname, APN, PIN, Benutzername, Kennwort, OK, Abbrechen, and back
    ''' to Profilname. If none of these holds focus, nothing moves.
    ''' </summary>
    Private Sub nächstes_Control()

        If Me.cmdOK.Focused Then
            Me.cmdAbbrechen.Focus()
        ElseIf Me.cmdAbbrechen.Focused Then
            Me.txtProfilname.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtProfilname Then
            Me.txtAPN.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtAPN Then
            Me.txtPIN.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtPIN Then
            Me.txtBenutzername.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtBenutzername Then
            Me.txtKennwort.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtKennwort Then
            Me.cmdOK.Focus()
        End If

    End Sub


    ''' <summary>
    ''' Reverse of nächstes_Control. Profilname goes back to Abbrechen, so the cycle wraps in both
    ''' directions.
    ''' </summary>
    Private Sub vorheriges_Control()

        If Me.cmdOK.Focused Then
            Me.txtKennwort.SetFocus()
        ElseIf Me.cmdAbbrechen.Focused Then
            Me.cmdOK.Focus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtProfilname Then
            Me.cmdAbbrechen.Focus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtAPN Then
            Me.txtProfilname.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtPIN Then
            Me.txtAPN.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtBenutzername Then
            Me.txtPIN.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtKennwort Then
            Me.txtBenutzername.SetFocus()
        End If

    End Sub

    ''' <summary>
    ''' Set to True by any change in the five fields. Only the public setter can clear it again.
    ''' </summary>
    Private _dirty As Boolean
    Public Property Dirty() As Boolean
        Get
            Return Me._dirty
        End Get
        Set(ByVal value As Boolean)
            Me._dirty = value
        End Set
    End Property

    Private Sub Einstellung_geändert(ByVal sender As Object, ByVal e As ItemEventArgs) Handles _
        txtProfilname.Changed, txtAPN.Changed, txtPIN.Changed, txtBenutzername.Changed, txtKennwort.Changed

        Me.Dirty = True

    End Sub


End Class
