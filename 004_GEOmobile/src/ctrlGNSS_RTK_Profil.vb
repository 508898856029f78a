''' <summary>
''' Edits one RTK correction-data profile inside a Resco DetailView. The host passes the whole
''' profile list and the index being edited to Init, reads and writes the fields through the
''' properties, and reads DialogResult. DialogResult becomes OK only after Eingaben_prüfen accepts
''' the input, and becomes Cancel through the cancel button or Esc. The profile-type combo sets the
''' layout: index 0 shows and requires the internet fields (password, mountpoint, IP, port), while
''' any other index hides them and treats the user name as a numeric phone number. KeyDown and
''' KeyPress must be forwarded by the host; they drive a fixed focus cycle, F10 as OK, F12 as
''' on-screen keyboard and per-field keystroke filters.
''' </summary>
Public Class ctrlGNSS_RTK_Profil

#Region "Dim"
    ''' <summary>
    ''' Only read here, for the duplicate-name check, so Init must run before OK is pressed;
    ''' otherwise Count is called on Nothing and throws.
    ''' </summary>
    Private _RTK_Profile As List(Of Global.NorbeTia.GPS.RTK_Profil)
    ''' <summary>
    ''' The entry at this index is skipped in the duplicate check, so an unchanged name does not
    ''' clash with itself; with -1 every entry is compared.
    ''' </summary>
    Private _RTK_Profil_Bearbeiten_Index As Integer = -1 ' -1 heißt neues Profil

    ''' <summary>
    ''' Stays None until a button sets it; an OK press that fails validation leaves the previous
    ''' value untouched.
    ''' </summary>
    Private _DialogResult As DialogResult = Windows.Forms.DialogResult.None
#End Region


#Region "New"
    Public Sub New()
        InitializeComponent()

        ' Portrait layout: the control becomes 240x320 and both buttons move 80 px left and 80 px
        ' down, so a button at (150, 200) ends at (70, 280).
        If Funktionen.ist_Hochformat_Bildschirm() Then
            '-- Steuerelement --
            Me.Size = New Size(240, 320)

            '-- Buttons --
            cmdOK.Location = New Point(cmdOK.Location.X - 80, cmdOK.Location.Y + 80)
            cmdAbbrechen.Location = New Point(cmdAbbrechen.Location.X - 80, cmdAbbrechen.Location.Y + 80)

            '-- Textbox (vergrößern) --
            txtMountPoint.ItemWidth = 200
        End If

        ' Scaling runs in both orientations and comes after the portrait adjustments, so it works
        ' on the already moved positions.
        Funktionen.Skalieren(Me, 0, 0)
    End Sub

    ''' <summary>
    ''' Only stores the references; the field values are set separately through the properties.
    ''' </summary>
    Public Sub Init(ByVal RTK_Profile As List(Of Global.NorbeTia.GPS.RTK_Profil), ByVal Bearbeiten_Index As Integer)
        _RTK_Profile = RTK_Profile
        _RTK_Profil_Bearbeiten_Index = Bearbeiten_Index
    End Sub
#End Region

#Region "Properties"
    Public Property Profilname() As String
        Get
            Return txtProfilname.Text
        End Get
        Set(ByVal value As String)
            txtProfilname.Text = value
        End Set
    End Property

    Public Property Benutzername() As String
        Get
            Return txtBenutzername.Text
        End Get
        Set(ByVal value As String)
            txtBenutzername.Text = value
        End Set
    End Property

    Public Property Kennwort() As String
        Get
            Return txtKennwort.Text
        End Get
        Set(ByVal value As String)
            txtKennwort.Text = value
        End Set
    End Property

    Public Property Mountpoint() As String
        Get
            Return txtMountPoint.Text
        End Get
        Set(ByVal value As String)
            txtMountPoint.Text = value
        End Set
    End Property

    Public Property IP_Adresse() As String
        Get
            Return txtIP.Text
        End Get
        Set(ByVal value As String)
            txtIP.Text = value
        End Set
    End Property

    Public Property Port() As String
        Get
            Return txtPort.Text
        End Get
        Set(ByVal value As String)
            txtPort.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The enum value equals the combo's list position; with no selection the getter casts -1 to
    ''' the enum, and the setter needs a value that is a valid index.
    ''' </summary>
    Public Property Korrektursignal() As Global.NorbeTia.GPS.GPS_Antenne_Einstellungen.eKorrekturSignal
        Get
            Return CType(cmbKorrektursignal.SelectedIndex, Global.NorbeTia.GPS.GPS_Antenne_Einstellungen.eKorrekturSignal)
        End Get
        Set(ByVal value As Global.NorbeTia.GPS.GPS_Antenne_Einstellungen.eKorrekturSignal)
            cmbKorrektursignal.SelectedIndex = CInt(value)
        End Set
    End Property

    ''' <summary>
    ''' Uses the same index mapping as Korrektursignal; position 0 is the internet type that needs
    ''' all connection fields.
    ''' </summary>
    Public Property Profilart() As Global.NorbeTia.GPS.RTK_Profil.mögliche_Profilarten
        Get
            Return CType(cmbProfilart.SelectedIndex, Global.NorbeTia.GPS.RTK_Profil.mögliche_Profilarten)
        End Get
        Set(ByVal value As Global.NorbeTia.GPS.RTK_Profil.mögliche_Profilarten)
            cmbProfilart.SelectedIndex = CInt(value)
        End Set
    End Property

    ''' <summary>
    ''' Read-only for callers; only the two button handlers change it, either directly or through
    ''' the key handlers that call them.
    ''' </summary>
    Public ReadOnly Property DialogResult() As DialogResult
        Get
            Return _DialogResult
        End Get
    End Property

#End Region

#Region "Button"
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        'Update des Detailview's durchführen, sobald der Focus weg ist
        DetailView_MideVo1.UpdateControl()

        ' On failure the validator has already shown its message and moved focus to the offending
        ' item.
        If Eingaben_prüfen() Then _DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub cmdAbbrechen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        _DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


    ''' <summary>
    ''' Checks in a fixed order and stops at the first problem, showing one message and focusing the
    ''' item concerned: name present, name unique, then the fields the profile type requires.
    ''' </summary>
    Private Function Eingaben_prüfen() As Boolean
        'Profilname überprüfen
        If txtProfilname.Text.Trim = "" Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte geben Sie einen Profilnamen ein!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            txtProfilname.SetFocus()
            Return False
        Else
            ' The comparison is trimmed and case-insensitive. When editing index 2 in a list whose
            ' entry 1 is "home ", the name "Home" is rejected, while entry 2 itself is skipped.
            For i = 0 To _RTK_Profile.Count - 1
                If i <> _RTK_Profil_Bearbeiten_Index AndAlso _RTK_Profile.Item(i).Profilname.Trim.ToLower = txtProfilname.Text.Trim.ToLower Then
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Es ist bereits ein Profil mit dem gleichen Namen vorhanden." + System.Environment.NewLine + System.Environment.NewLine + _
                                                   "Bitte vergeben Sie einen anderen Profilnamen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))

                    txtProfilname.SetFocus()
                    Return False
                End If
            Next
        End If

        ' Index 0 is the internet connection type; every other index is handled as the
        ' mobile-network type.
        If cmbProfilart.SelectedIndex = 0 Then
            'Verbindung über Internet (Mountpoints über Internet ansteuerbar)
            If txtBenutzername.Text.Trim = "" OrElse txtKennwort.Text.Trim = "" OrElse txtMountPoint.Text.Trim = "" _
            OrElse txtIP.Text.Trim = "" OrElse txtPort.Text.Trim = "" Then
                ' Focus goes to the first empty field in display order, which matches the order of
                ' the condition above.
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte füllen Sie alle Felder aus!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                If txtBenutzername.Text.Trim = "" Then
                    txtBenutzername.SetFocus()
                ElseIf txtKennwort.Text.Trim = "" Then
                    txtKennwort.SetFocus()
                ElseIf txtMountPoint.Text.Trim = "" Then
                    txtMountPoint.SetFocus()
                ElseIf txtIP.Text.Trim = "" Then
                    txtIP.SetFocus()
                ElseIf txtPort.Text.Trim = "" Then
                    txtPort.SetFocus()
                End If
                Return False
            End If
        Else
            'Verbindung über Handynetzwerk (Mountpoints nicht ansteuerbar)
            'Telefonnr. testen
            If txtBenutzername.Text.Trim = "" Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte füllen Sie alle Felder aus!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                txtBenutzername.SetFocus()
                Return False
            ElseIf Not IsNumeric(txtBenutzername.Text.Trim) Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte geben Sie eine gültige Telefonnummer ein.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                txtBenutzername.SetFocus()
                Return False
            End If
        End If
        Return True
    End Function
#End Region

#Region "Keyboardsteuerung"
    ''' <summary>
    ''' The host must forward key events here. This method translates device keys that
    ''' Bereinige_Keycode maps to TAB, F10 or F12, and it moves focus on arrow keys and Tab.
    ''' </summary>
    Public Sub KeyDown(ByVal sender As System.Object, ByRef e As System.Windows.Forms.KeyEventArgs)
        'Tab / SHIFT+Tab / CTRL+Tab -> Fokuswechsel 
        If e.KeyCode <> System.Windows.Forms.Keys.Tab AndAlso _
        Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            ' A key other than a real Tab that maps to the TAB function is re-sent as a genuine
            ' Tab, keeping Shift. Because the first condition excludes Keys.Tab, a re-sent Tab is
            ' not translated again here.
            e.Handled = True

            If e.Shift Then
                Funktionen.SendKeys("+" & "{TAB}")
            Else
                Funktionen.SendKeys("{TAB}")
            End If
            Exit Sub
        End If

        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            ' Takes the same path as clicking OK, including validation, and is ignored while the
            ' button is disabled.
            If cmdOK.Enabled Then cmdOK_Click(cmdOK, New EventArgs)
        Else
            If e.KeyCode = System.Windows.Forms.Keys.Down OrElse (e.KeyCode = System.Windows.Forms.Keys.Tab AndAlso Not e.Shift) Then
                ' While a combobox in the DetailView is dropped down, the arrow key is left
                ' unhandled so that it moves within the open list.
                If DetailView_MideVo1.Focused AndAlso e.KeyCode = System.Windows.Forms.Keys.Down AndAlso _
                Funktionen.Detailview_Combobox_selektiert(DetailView_MideVo1) AndAlso CType(DetailView_MideVo1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    '"Down-Taste" im Detailview bei Anzeige der Combobox nicht verarbeiten
                    Exit Sub
                End If
                nächstes_Control()
                e.Handled = True
            End If
            If e.KeyCode = System.Windows.Forms.Keys.Up OrElse (e.KeyCode = System.Windows.Forms.Keys.Tab AndAlso e.Shift) Then
                If DetailView_MideVo1.Focused AndAlso e.KeyCode = System.Windows.Forms.Keys.Up AndAlso _
                Funktionen.Detailview_Combobox_selektiert(DetailView_MideVo1) AndAlso CType(DetailView_MideVo1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    '"Up-Taste" im Detailview bei Anzeige der Combobox nicht verarbeiten
                    Exit Sub
                End If
                vorheriges_Control()
                e.Handled = True
            End If
            ' F12 opens the on-screen keyboard only for the free-text items; the port field and
            ' the combos are excluded. The text returned by the keyboard replaces the item text.
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F12 Then
                e.Handled = True
                'Texteingabefelder: Bildschirmtastatur anzeigen
                Dim Auswahl_Item As Resco.Controls.DetailView.Item = DetailView_MideVo1.SelectedItem
                If Auswahl_Item Is txtProfilname OrElse Auswahl_Item Is txtMountPoint OrElse Auswahl_Item Is txtBenutzername _
                OrElse Auswahl_Item Is txtKennwort OrElse Auswahl_Item Is txtIP Then
                    With Auswahl_Item
                        .Text = CStr(Funktionen.Bildschirmtastatur_anzeigen(CType(Auswahl_Item, ItemTextBox_MideVo).Beschreibung_OnScreen_Tastatur, .Text, False, 0, "{0}", False, False, False, False))
                    End With
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' KeyPress des Formulars
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub KeyPress(ByVal sender As System.Object, ByRef e As System.Windows.Forms.KeyPressEventArgs)

        'ESC-Taste
        If e.KeyChar = Chr(27) Then
            ' Esc cancels the same way as the cancel button; the checks below still run for this
            ' key.
            e.Handled = True
            cmdAbbrechen_Click(Nothing, New EventArgs)
        End If

        'Enter auf Detailview
        If e.KeyChar = vbCr AndAlso DetailView_MideVo1.Focused Then   'Enter
            ' Enter on a closed combobox returns early without being consumed, which also skips
            ' the filters below. In all other DetailView cases, Enter advances focus like Down.
            If Funktionen.Detailview_Combobox_selektiert(DetailView_MideVo1) AndAlso Not CType(DetailView_MideVo1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub
            e.Handled = True
            nächstes_Control()
        End If

        'nur erlaubte Zeichen eingeben bei IP-Feld
        If DetailView_MideVo1.SelectedItem Is txtIP Then
            ' Each field gets its own keystroke filter: the IP and port fields pass different
            ' option flags. For the mobile type (index 1), the user-name field gets the same
            ' filter as the port.
            Funktionen.PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView_MideVo1.SelectedItem, e.Handled, True, True, False, Integer.MaxValue)
        ElseIf DetailView_MideVo1.SelectedItem Is txtPort Then
            Funktionen.PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView_MideVo1.SelectedItem, e.Handled, False, False, False, 1)
        End If
        If DetailView_MideVo1.SelectedItem Is txtBenutzername AndAlso cmbProfilart.SelectedIndex = 1 Then
            Funktionen.PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView_MideVo1.SelectedItem, e.Handled, False, False, False, 1)
        End If
    End Sub

    ''' <summary>
    ''' The forward focus cycle is Profilname, Profilart, Benutzername, Kennwort, MountPoint, query
    ''' button, IP, Port, Korrektursignal, OK, Abbrechen, then back to Profilname. The buttons sit
    ''' outside the DetailView and use Focus, while the items use SetFocus.
    ''' </summary>
    Private Sub nächstes_Control()
        If cmdOK.Focused Then
            cmdAbbrechen.Focus()
        ElseIf cmdAbbrechen.Focused Then
            txtProfilname.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtProfilname Then
            cmbProfilart.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is cmbProfilart Then
            txtBenutzername.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtBenutzername Then
            ' When the internet fields are hidden, the next visible item after the user name is
            ' the correction signal.
            If txtKennwort.Visible Then
                txtKennwort.SetFocus()
            Else
                cmbKorrektursignal.SetFocus()
            End If
        ElseIf DetailView_MideVo1.SelectedItem Is txtKennwort Then
            txtMountPoint.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtMountPoint Then
            cmdMountPoint_Abfrage.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is cmdMountPoint_Abfrage Then
            txtIP.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtIP Then
            txtPort.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtPort Then
            cmbKorrektursignal.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is cmbKorrektursignal Then
            cmdOK.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Runs the exact reverse of nächstes_Control, with the same skip over the hidden internet
    ''' fields.
    ''' </summary>
    Private Sub vorheriges_Control()
        If cmdOK.Focused Then
            cmbKorrektursignal.SetFocus()
        ElseIf cmdAbbrechen.Focused Then
            cmdOK.Focus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtProfilname Then
            cmdAbbrechen.Focus()
        ElseIf DetailView_MideVo1.SelectedItem Is cmbProfilart Then
            txtProfilname.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtBenutzername Then
            cmbProfilart.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtKennwort Then
            txtBenutzername.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtMountPoint Then
            txtKennwort.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is cmdMountPoint_Abfrage Then
            txtMountPoint.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtIP Then
            cmdMountPoint_Abfrage.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is txtPort Then
            txtIP.SetFocus()
        ElseIf DetailView_MideVo1.SelectedItem Is cmbKorrektursignal Then
            ' Port is hidden together with the other internet fields, so going back from the
            ' correction signal then lands on the user name.
            If txtPort.Visible Then
                txtPort.SetFocus()
            Else
                txtBenutzername.SetFocus()
            End If
        End If
    End Sub
#End Region

#Region "Dirty-BooleanWert"
    ''' <summary>
    ''' Set to True by Einstellung_geändert and never cleared inside this control.
    ''' </summary>
    Public Property Dirty() As Boolean
        Get
            Return _dirty
        End Get
        Set(ByVal value As Boolean)
            _dirty = value
        End Set
    End Property
    Private _dirty As Boolean
    'Beim Ändern einer Einstellung wird vom DetailView das Changed-Ereignis ausgelöst, welches den internen Wert "_dirty" auf True setzt
    Private Sub Einstellung_geändert(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtProfilname.Changed, txtBenutzername.Changed, _
                        txtKennwort.Changed, txtMountPoint.Changed, txtIP.Changed, txtPort.Changed, cmbKorrektursignal.Changed
        ' cmbProfilart is not in this handler list, so changing only the profile type does not set
        ' Dirty.
        Me.Dirty = True
    End Sub
#End Region

    ''' <summary>
    ''' Only IP and port must be filled before querying. The query is done by
    ''' myfrmParameter.Mountpointliste_abfragen, and its result selects one of three outcomes.
    ''' </summary>
    Private Sub cmdMountPoint_Abfrage_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdMountPoint_Abfrage.Clicked

        'Mindestens die IP-Adresse und Port müssen gefüllt sein
        If txtIP.Text.Trim = "" OrElse txtPort.Text.Trim = "" Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Für die Abfrage der verfügbaren Mountpoints müssen zumindest IP-Adresse und Portnummer eingetragen sein!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Exit Sub
        End If

        ' Disables the control and lets pending messages run, so the disabled state is painted
        ' before the synchronous query; the control is re-enabled the same way afterwards.
        Me.Enabled = False
        Application.DoEvents()
        Dim Timeout_aufgetreten As Boolean
        Dim Mountpointliste As List(Of String) = myfrmParameter.Mountpointliste_abfragen(Timeout_aufgetreten)
        Me.Enabled = True
        Application.DoEvents()

        ' A non-empty list is used even if Timeout_aufgetreten was also set.
        If Mountpointliste.Count > 0 Then

            Dim mpList(Mountpointliste.Count - 1) As String
            For i As Integer = 0 To Mountpointliste.Count - 1
                mpList(i) = Mountpointliste.Item(i)
            Next

            Try
                ' The current mountpoint is passed as the preselection; an empty return leaves the
                ' text as it was.
                Dim Auswahl As String = Funktionen.Auswahlhilfe_anzeigen(Mountpointliste, _
                                                                        "Mountpoint wählen", txtMountPoint.Text, Nothing)

                If Auswahl <> String.Empty Then
                    txtMountPoint.Text = Auswahl
                End If

            Catch ex As Exception
                Funktionen.Fehlerdialog(ex, "Fehler bei der Mountpointauswahl!")
            End Try

        ElseIf Timeout_aufgetreten Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Die verfügbaren Mountpoints konnten nicht ermittelt werden!" & System.Environment.NewLine & System.Environment.NewLine & _
                    "Bitte überprüfen Sie die Verbindungseinstellungen und stoßen die Abfrage ggf. erneut an.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        Else
            ' An empty list without a timeout is reported as unsupported for the current antenna
            ' rather than as a connection problem.
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Die verfügbaren Mountpoints können bei der eingestellten Antenne aktuell noch nicht abgefragt werden.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End If


        ' Selection and focus return to the query button after every outcome, since the message
        ' boxes and the picker take focus away.
        DetailView_MideVo1.SelectedItem = cmdMountPoint_Abfrage
        DetailView_MideVo1.Focus()
        cmdMountPoint_Abfrage.SetFocus()

    End Sub

    ''' <summary>
    ''' Index 0 shows the five internet items and any other index hides them all. The user name
    ''' stays visible in both cases, and the focus cycling depends on these Visible flags.
    ''' </summary>
    Private Sub cmbProfilart_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbProfilart.Changed
        txtIP.Visible = cmbProfilart.SelectedIndex = 0
        txtKennwort.Visible = cmbProfilart.SelectedIndex = 0
        txtMountPoint.Visible = cmbProfilart.SelectedIndex = 0
        cmdMountPoint_Abfrage.Visible = cmbProfilart.SelectedIndex = 0
        txtPort.Visible = cmbProfilart.SelectedIndex = 0
    End Sub
End Class
