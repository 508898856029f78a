Imports NorbeTia.GPS
Imports Resco.Controls
Imports Resco.Controls.DetailView

Partial Public Class frmParameter
    Inherits MideVo_Controls.Form

#Region "Objektvariablen"

    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'GNSS-Sensor
    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Verwaltung der Internetprofile
    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Verwaltung der RTK-Profile
    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

#End Region

    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Allgemeine Funktionen
    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

    Public Function Mountpointliste_abfragen(Optional ByRef Mountpointabfrage_von_Antenne_unterstützt As Boolean = True) As List(Of String)

        ' Returns an empty list when anything fails, after the error dialog has been shown. The
        ' ByRef flag is set before the query, so a caller can tell an unsupported receiver from a
        ' failed query. Whichever receiver was used, the temporary one or the connected one, is
        ' disconnected at the end if it is still connected.
        Mountpointliste_abfragen = New List(Of String)
        Dim GPS_Antenne_temp As GPS_Antenne_Basis = Nothing

        Try

            Cursor_Waitcursor()

            ' Without a connected receiver, a temporary one is activated from the antenna type and
            ' interface currently selected on this screen.
            If GPS_Antenne Is Nothing OrElse GPS_Antenne.Antenne_verbunden = False Then
                GPS_Antenne_temp = GPS_Antenne_aktivieren(cmbGNSS_Antenne.SelectedItem.ToString, CStr(cmbGNSS_Schnittstelle.SelectedItem))
            Else
                GPS_Antenne_temp = GPS_Antenne
            End If

            GPS_Antenne_temp.ParentForm = Me

            Mountpointabfrage_von_Antenne_unterstützt = GPS_Antenne_temp.Mountpointliste_unterstützt

            ' The combobox index is used directly as a list index, which relies on
            ' Internetprofile_auflisten adding the profiles in list order. With no selection the
            ' index is -1, and the exception goes to the error dialog.
            GPS_Internetprofil = _Internetprofile(cmbGNSS_Internetzugang.SelectedIndex)

            ' Host and port come from the RTK profile editor, so this only works while that editor
            ' is open. Otherwise the null reference ends up in the catch block and the list stays
            ' empty.
            GPS_Antenne_temp.Einstellungen_ReadOnly.Mountpointliste_ermitteln_NtripIpAdresse = _ctrlGNSS_RTK_Profil.IP_Adresse
            GPS_Antenne_temp.Einstellungen_ReadOnly.Mountpointliste_ermitteln_NtripPort = _ctrlGNSS_RTK_Profil.Port

            Mountpointliste_abfragen = GPS_Antenne_temp.Mountpointliste_ermitteln()

        Catch ex As Exception

            Application.DoEvents()
            Fehlerdialog(ex, "Fehler beim Abfragen der Mountpointliste!")

        End Try

        ' This runs after the Try block, so the cursor is reset on both the success and the error
        ' path.
        Cursor_Default()

        'Antenne wieder trennen
        If GPS_Antenne_temp IsNot Nothing AndAlso GPS_Antenne_temp.Antenne_verbunden = True Then
            GPS_Antenne_temp.Antenne_trennen(False)
        End If

    End Function

#Region "Verwaltung der GNSS-Internetprofile"

    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Verwaltung der Internetprofile
    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

    ''' <summary>Zeigt eine Hinweismeldung an, wenn das GNSS-Internetprofil lokaler Internetzugang ist</summary>
    ''' <param name="IP">GNSS-Internetprofil</param>
    ''' <param name="BearbeitenArt">"bearbeitet" oder "gelöscht"</param>
    Private Sub Hinweismeldung_GNSS_Internetprofil_lokaler_Internetzugang(ByVal IP As Internetprofil, BearbeitenArt As String)

        ' Used both for blocked editing and blocked deletion of the preconfigured local profile.
        ' BearbeitenArt completes the sentence.
        Messagebox_mit_Standardbuttons_anzeigen("Das Profil '" & IP.Profilname & "' kann nicht " + BearbeitenArt + " werden:" & Environment.NewLine & _
                                             Environment.NewLine & _
                                             "Dieses Profil ist vorkonfiguriert und verwendet fest die im Betriebssystem eingerichtete Internetverbindung " + _
                                             "(z.B. SIM-Karte im TABLET oder WLAN per Handy-Hotspot).")

    End Sub

    ''' <summary>GNSS-Internetprofil bearbeiten</summary>
    ''' <param name="vorhandener_Profilname">vorhandener_Profilname leer...neues Profil, sonst Name eines deketierten vorhandenen Profils</param>
    Private Sub Internetprofil_bearbeiten(Optional ByVal vorhandener_Profilname As String = "")

        'Profildaten holen
        Dim GPS_Internetprofil_temp As Internetprofil = Nothing
        ' A value of -1 means a new profile. It decides three things later: replace versus append,
        ' whether to select the new entry, and the index passed to the editor's Init.
        Dim GNSS_Internetprofil_Index As Integer = -1

        If vorhandener_Profilname <> "" Then

            For i = 0 To _Internetprofile.Count - 1

                If _Internetprofile(i).Profilname = vorhandener_Profilname Then

                    'Profil existiert bereits
                    GPS_Internetprofil_temp = _Internetprofile(i)
                    GNSS_Internetprofil_Index = i

                    Exit For

                End If

            Next

        End If

        ' The preconfigured local internet profile can never be edited. The method leaves before
        ' any editor is created and before the display flag is set.
        If GPS_Internetprofil_temp Is Nothing Then

            'Neues Profil
            GPS_Internetprofil_temp = New Internetprofil()

        ElseIf GPS_Internetprofil_temp.ist_lokaler_Internetzugang = True Then

            Hinweismeldung_GNSS_Internetprofil_lokaler_Internetzugang(GPS_Internetprofil_temp, "bearbeitet")
            Me.DetailView1.Focus()
            Me.cmdGNSS_INET_bearbeiten.SetFocus()
            Exit Sub

        End If

        Try

            _GNSS_Internetprofil_wird_angezeigt = True 'Event kapseln

            Cursor_Waitcursor()
            Application.DoEvents()

            ' Only one editor instance exists at a time. An editor left over from an earlier call
            ' that failed is disposed here.
            If _ctrlGNSS_Internetzugang IsNot Nothing Then _ctrlGNSS_Internetzugang.Dispose()

            'Neues Control
            _ctrlGNSS_Internetzugang = New ctrlGNSS_Internetzugang()
            _ctrlGNSS_Internetzugang.Location = zentrierte_Location_für_Control(_ctrlGNSS_Internetzugang)

            _ctrlGNSS_Internetzugang.Init(_Internetprofile, GNSS_Internetprofil_Index)

            _ctrlGNSS_Internetzugang.Profilname = GPS_Internetprofil_temp.Profilname
            _ctrlGNSS_Internetzugang.APN = GPS_Internetprofil_temp.APN
            _ctrlGNSS_Internetzugang.PIN = GPS_Internetprofil_temp.PIN
            _ctrlGNSS_Internetzugang.Benutzername = GPS_Internetprofil_temp.Benutzername
            _ctrlGNSS_Internetzugang.Kennwort = GPS_Internetprofil_temp.Kennwort

            _ctrlGNSS_Internetzugang.Parent = Me
            _ctrlGNSS_Internetzugang.Show()
            _ctrlGNSS_Internetzugang.BringToFront()

            Aktiviere_MDI_Hauptfenster_x86()

            Cursor_Default()
            Application.DoEvents()

            ' Reset after the fields have been filled, so that only the user's later edits count
            ' as changes.
            _ctrlGNSS_Internetzugang.Dirty = False

            'Focus
            _ctrlGNSS_Internetzugang.txtProfilname.SetFocus()

            ' This is a modal wait inside the form. It polls every 20 ms and pumps messages so the
            ' editor stays usable, and it ends on any DialogResult other than None. Only OK
            ' applies the data.
            Do While _ctrlGNSS_Internetzugang.DialogResult = Windows.Forms.DialogResult.None
                Threading.Thread.Sleep(20)
                Application.DoEvents()
            Loop

            If _ctrlGNSS_Internetzugang.DialogResult = Windows.Forms.DialogResult.OK Then

                'Profildaten übernehmen
                GPS_Internetprofil_temp.Profilname = _ctrlGNSS_Internetzugang.Profilname
                GPS_Internetprofil_temp.APN = _ctrlGNSS_Internetzugang.APN
                GPS_Internetprofil_temp.PIN = _ctrlGNSS_Internetzugang.PIN
                GPS_Internetprofil_temp.Benutzername = _ctrlGNSS_Internetzugang.Benutzername
                GPS_Internetprofil_temp.Kennwort = _ctrlGNSS_Internetzugang.Kennwort

                If GNSS_Internetprofil_Index >= 0 Then
                    'Vorhandener Eintrag 

                    _Internetprofile(GNSS_Internetprofil_Index) = GPS_Internetprofil_temp

                Else
                    'Neuer Eintrag 

                    _Internetprofile.Add(GPS_Internetprofil_temp)

                End If

                'Liste neu aufbauen
                Internetprofile_auflisten()

                ' A new profile is selected by its name. For an existing profile,
                ' Internetprofile_auflisten restores the previously selected name instead.
                If GNSS_Internetprofil_Index < 0 Then
                    'neuer Eintrag -> selektieren
                    Combobox_FindeWert(cmbGNSS_Internetzugang, GPS_Internetprofil_temp.Profilname)
                End If

            End If


            ' Disposal happens only on the normal path. If an exception occurs, the control stays
            ' referenced until the next call disposes it.
            _ctrlGNSS_Internetzugang.Dispose()
            _ctrlGNSS_Internetzugang = Nothing

        Catch ex As Exception

            Fehlerdialog(ex, "Fehler bei der Anzeige der GNSS-Internetprofil-Einstellungen!")

        End Try

        ' This is outside the Try block, so an error never leaves the display flag set.
        _GNSS_Internetprofil_wird_angezeigt = False
        Cursor_Default()
        Application.DoEvents()
        Me.DetailView1.Focus()

        ' Focus goes back to the link that opened the editor: "neu" for a new profile,
        ' "bearbeiten" for an existing one.
        If vorhandener_Profilname = "" Then
            Me.cmdGNSS_INET_neu.SetFocus()
        Else
            Me.cmdGNSS_INET_bearbeiten.SetFocus()
        End If

    End Sub

    Private Sub cmdGNSS_INET_neu_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
                                         Handles cmdGNSS_INET_neu.Clicked
        Internetprofil_bearbeiten()
    End Sub

    Private Sub cmdGNSS_INET_bearbeiten_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
                                                Handles cmdGNSS_INET_bearbeiten.Clicked
        If cmbGNSS_Internetzugang.SelectedItem IsNot Nothing Then
            Internetprofil_bearbeiten(cmbGNSS_Internetzugang.SelectedItem.ToString)
        Else
            Internetprofil_bearbeiten()
        End If
    End Sub

    Private Sub cmdGNSS_INET_löschen_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
                                             Handles cmdGNSS_INET_löschen.Clicked
        If cmbGNSS_Internetzugang.SelectedItem IsNot Nothing Then

            ' The selected index maps straight into _Internetprofile, because the combobox is
            ' built in list order. The local profile is blocked from deletion just as it is from
            ' editing.
            If _Internetprofile(cmbGNSS_Internetzugang.SelectedIndex).ist_lokaler_Internetzugang = True Then
                'lokaler Internetzugang - Löschen verboten
                Hinweismeldung_GNSS_Internetprofil_lokaler_Internetzugang(_Internetprofile(cmbGNSS_Internetzugang.SelectedIndex), "gelöscht")
                Me.DetailView1.Focus()
                Me.cmdGNSS_INET_löschen.SetFocus()
                Return
            End If

            Dim result = Messagebox_mit_Standardbuttons_anzeigen("Internetzugangsprofil '" + cmbGNSS_Internetzugang.SelectedItem.ToString + _
                                                                 "' wirklich löschen?", _
                                                                 MessageBoxButtons.YesNo, _
                                                                 MessageBoxDefaultButton.Button2, _
                                                                 MessageBoxIcon.Question)
            If result = MsgBoxResult.Ok Then

                ' The entry is removed by the same index, before the combobox is rebuilt from the
                ' shortened list.
                _Internetprofile.RemoveAt(cmbGNSS_Internetzugang.SelectedIndex)

                'Aktualisieren der Combobox
                Internetprofile_auflisten()

                'OnChaged ausführen (auch wenn index gleich bleibt aber neue Daten)
                Me.cmbGNSS_Internetzugang_Changed(Me.cmbGNSS_Internetzugang, New Resco.Controls.DetailView.ItemEventArgs)

            End If

            ' After the last profile is deleted, the Changed handler disables delete. Focus then
            ' falls back to the "neu" link.
            If Me.cmdGNSS_INET_löschen.Enabled = True Then
                Me.cmdGNSS_INET_löschen.SetFocus()
            Else
                Me.cmdGNSS_INET_neu.SetFocus()
            End If


        End If
    End Sub

    ''' <summary>Internetprofile in Combobox auflisten</summary>
    Private Sub Internetprofile_auflisten()

        Dim Ausgewählter_Eintrag As String = ""

        'Ausgwählte Internetprofil merken
        If cmbGNSS_Internetzugang.SelectedItem IsNot Nothing Then
            Ausgewählter_Eintrag = cmbGNSS_Internetzugang.SelectedItem.ToString
        End If

        cmbGNSS_Internetzugang.Clear()

        For i = 0 To _Internetprofile.Count - 1
            cmbGNSS_Internetzugang.Add(_Internetprofile(i).Profilname)
        Next

        ' Index 0 is selected first, so a selection exists whenever the list is not empty. The
        ' previous name is looked up after that.
        If cmbGNSS_Internetzugang.Items.Length > 0 Then cmbGNSS_Internetzugang.SelectedIndex = 0

        'Vorherige Selektion wieder herstellen
        If Ausgewählter_Eintrag <> "" Then
            Combobox_FindeWert(cmbGNSS_Internetzugang, Ausgewählter_Eintrag)
        End If

    End Sub

    Private Sub cmbGNSS_Internetzugang_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
                                               Handles cmbGNSS_Internetzugang.Changed

        ' Edit and delete are enabled only while "neu" is enabled and a profile is selected.
        ' Delete always mirrors edit.
        Me.cmdGNSS_INET_bearbeiten.Enabled = If(Me.cmdGNSS_INET_neu.Enabled AndAlso _
                                                     Me.cmbGNSS_Internetzugang.SelectedItem IsNot Nothing AndAlso _
                                                     Me.cmbGNSS_Internetzugang.SelectedIndex >= 0, 1, 0)

        Me.cmdGNSS_INET_löschen.Enabled = Me.cmdGNSS_INET_bearbeiten.Enabled

    End Sub

#End Region

#Region "Verwaltung der GNSS-RTK-Profile"

    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Verwaltung der RTK-Profile
    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

    ''' <summary>GNSS-RTK-Profil bearbeiten</summary>
    ''' <param name="vorhandener_Profilname">vorhandener_Profilname leer...neues Profil, sonst Name eines deketierten vorhandenen Profils</param>
    Private Sub RTK_Profil_bearbeiten(Optional ByVal vorhandener_Profilname As String = "")

        'Profildaten holen
        Dim GPS_RTK_Profil_temp As RTK_Profil = Nothing
        Dim GNSS_RTK_Profil_Index As Integer = -1

        If vorhandener_Profilname <> "" Then

            For i = 0 To _RTK_Profile.Count - 1

                If _RTK_Profile(i).Profilname = vorhandener_Profilname Then

                    'Profil existiert bereits
                    GPS_RTK_Profil_temp = _RTK_Profile(i)
                    GNSS_RTK_Profil_Index = i

                    Exit For

                End If

            Next

        End If

        ' RTK profiles have no locked entry. Every existing profile can be edited and deleted.
        If GPS_RTK_Profil_temp Is Nothing Then
            'Neues Profil
            GPS_RTK_Profil_temp = New RTK_Profil()
        End If

        Try

            _GNSS_RTK_Profil_wird_angezeigt = True 'Event kapseln

            Cursor_Waitcursor()
            Application.DoEvents()

            If _ctrlGNSS_RTK_Profil IsNot Nothing Then _ctrlGNSS_RTK_Profil.Dispose()

            'Neues Control
            _ctrlGNSS_RTK_Profil = New ctrlGNSS_RTK_Profil()
            _ctrlGNSS_RTK_Profil.Location = zentrierte_Location_für_Control(_ctrlGNSS_RTK_Profil)

            _ctrlGNSS_RTK_Profil.Init(_RTK_Profile, GNSS_RTK_Profil_Index)

            _ctrlGNSS_RTK_Profil.Profilname = GPS_RTK_Profil_temp.Profilname
            _ctrlGNSS_RTK_Profil.Benutzername = GPS_RTK_Profil_temp.Benutzername
            _ctrlGNSS_RTK_Profil.Kennwort = GPS_RTK_Profil_temp.Kennwort
            _ctrlGNSS_RTK_Profil.Mountpoint = GPS_RTK_Profil_temp.Mountpoint
            _ctrlGNSS_RTK_Profil.IP_Adresse = GPS_RTK_Profil_temp.IP_Adresse
            _ctrlGNSS_RTK_Profil.Port = GPS_RTK_Profil_temp.Port
            _ctrlGNSS_RTK_Profil.Korrektursignal = GPS_RTK_Profil_temp.Korrektursignal
            _ctrlGNSS_RTK_Profil.Profilart = GPS_RTK_Profil_temp.Profilart

            Aktiviere_MDI_Hauptfenster_x86()
            _ctrlGNSS_RTK_Profil.Parent = Me
            _ctrlGNSS_RTK_Profil.Show()
            _ctrlGNSS_RTK_Profil.BringToFront()

            Cursor_Default()
            Application.DoEvents()

            ' Reset after the fields have been filled, so that only the user's later edits count
            ' as changes.
            _ctrlGNSS_RTK_Profil.Dirty = False

            'Focus
            _ctrlGNSS_RTK_Profil.txtProfilname.SetFocus()

            ' This is the same modal wait as for internet profiles: a 20 ms poll with message
            ' pumping until the editor sets a DialogResult.
            Do While _ctrlGNSS_RTK_Profil.DialogResult = Windows.Forms.DialogResult.None
                Threading.Thread.Sleep(20)
                Application.DoEvents()
            Loop

            If _ctrlGNSS_RTK_Profil.DialogResult = Windows.Forms.DialogResult.OK Then

                'Profildaten übernehmen
                GPS_RTK_Profil_temp.Profilname = _ctrlGNSS_RTK_Profil.Profilname
                GPS_RTK_Profil_temp.Benutzername = _ctrlGNSS_RTK_Profil.Benutzername
                GPS_RTK_Profil_temp.Kennwort = _ctrlGNSS_RTK_Profil.Kennwort
                GPS_RTK_Profil_temp.Mountpoint = _ctrlGNSS_RTK_Profil.Mountpoint
                GPS_RTK_Profil_temp.IP_Adresse = _ctrlGNSS_RTK_Profil.IP_Adresse
                GPS_RTK_Profil_temp.Port = _ctrlGNSS_RTK_Profil.Port
                GPS_RTK_Profil_temp.Korrektursignal = _ctrlGNSS_RTK_Profil.Korrektursignal
                GPS_RTK_Profil_temp.Profilart = _ctrlGNSS_RTK_Profil.Profilart

                If GNSS_RTK_Profil_Index >= 0 Then
                    'Vorhandener Eintrag

                    _RTK_Profile(GNSS_RTK_Profil_Index) = GPS_RTK_Profil_temp

                Else
                    'Neuer Eintrag 

                    _RTK_Profile.Add(GPS_RTK_Profil_temp)

                End If

                'Liste neu aufbauen
                RTK_Profile_auflisten()

                If GNSS_RTK_Profil_Index < 0 Then
                    'neuer Eintrag -> selektieren
                    Combobox_FindeWert(cmbGNSS_RTK_Profil, GPS_RTK_Profil_temp.Profilname)
                End If

            End If


            ' Disposal happens only on the normal path. After an exception, the next call disposes
            ' the control before creating a new one.
            _ctrlGNSS_RTK_Profil.Dispose()
            _ctrlGNSS_RTK_Profil = Nothing

        Catch ex As Exception

            Fehlerdialog(ex, "Fehler bei der Anzeige der GNSS-RTK-Profil-Einstellungen!")

        End Try

        ' This is outside the Try block, so an error never leaves the display flag set.
        _GNSS_RTK_Profil_wird_angezeigt = False
        Cursor_Default()
        Application.DoEvents()
        Me.DetailView1.Focus()

        If vorhandener_Profilname = "" Then
            Me.cmdGNSS_RTK_neu.SetFocus()
        Else
            Me.cmdGNSS_RTK_bearbeiten.SetFocus()
        End If

    End Sub

    Private Sub cmdGNSS_RTK_neu_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
                                        Handles cmdGNSS_RTK_neu.Clicked
        RTK_Profil_bearbeiten()
    End Sub

    Private Sub cmdGNSS_RTK_bearbeiten_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
                                               Handles cmdGNSS_RTK_bearbeiten.Clicked
        If cmbGNSS_RTK_Profil.SelectedItem IsNot Nothing Then
            RTK_Profil_bearbeiten(cmbGNSS_RTK_Profil.SelectedItem.ToString)
        Else
            RTK_Profil_bearbeiten()
        End If
    End Sub

    Private Sub cmdGNSS_RTK_löschen_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
                                            Handles cmdGNSS_RTK_löschen.Clicked
        If cmbGNSS_RTK_Profil.SelectedItem IsNot Nothing Then

            Dim result = Messagebox_mit_Standardbuttons_anzeigen("RTK-Profil '" + cmbGNSS_RTK_Profil.SelectedItem.ToString + _
                                                                 "' wirklich löschen?", _
                                                                 MessageBoxButtons.YesNo, _
                                                                 MessageBoxDefaultButton.Button2, _
                                                                 MessageBoxIcon.Question)
            If result = MsgBoxResult.Ok Then

                _RTK_Profile.RemoveAt(cmbGNSS_RTK_Profil.SelectedIndex)

                'Aktualisieren der Combobox
                RTK_Profile_auflisten()

                'OnChaged ausführen (auch wenn index gleich bleibt aber neue Daten)
                Me.cmbGNSS_RTK_Profil_Changed(Me.cmbGNSS_RTK_Profil, New Resco.Controls.DetailView.ItemEventArgs)

            End If

            If Me.cmdGNSS_RTK_löschen.Enabled = True Then
                Me.cmdGNSS_RTK_löschen.SetFocus()
            Else
                Me.cmdGNSS_RTK_neu.SetFocus()
            End If

        End If
    End Sub

    ''' <summary>RTK-Profile aufzeigen</summary>
    Private Sub RTK_Profile_auflisten()

        Dim Ausgewählter_Eintrag As String = ""

        'Ausgwählte RTK-Profil merken
        If cmbGNSS_RTK_Profil.SelectedItem IsNot Nothing Then
            Ausgewählter_Eintrag = cmbGNSS_RTK_Profil.SelectedItem.ToString
        End If

        cmbGNSS_RTK_Profil.Clear()

        For i = 0 To _RTK_Profile.Count - 1
            cmbGNSS_RTK_Profil.Add(_RTK_Profile(i).Profilname)
        Next

        If cmbGNSS_RTK_Profil.Items.Length > 0 Then cmbGNSS_RTK_Profil.SelectedIndex = 0

        'Vorherige Selektion wieder herstellen
        If Ausgewählter_Eintrag <> "" Then
            Combobox_FindeWert(cmbGNSS_RTK_Profil, Ausgewählter_Eintrag)
        End If

    End Sub

    Private Sub cmbGNSS_RTK_Profil_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
                                           Handles cmbGNSS_RTK_Profil.Changed

        ' Unlike the internet profiles, this does not depend on the state of the "neu" link.
        Me.cmdGNSS_RTK_bearbeiten.Enabled = If(Me.cmbGNSS_RTK_Profil.SelectedItem IsNot Nothing AndAlso _
                                                    Me.cmbGNSS_RTK_Profil.SelectedIndex >= 0, 1, 0)

        Me.cmdGNSS_RTK_löschen.Enabled = Me.cmdGNSS_RTK_bearbeiten.Enabled

    End Sub

#End Region

    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    'Standardeinstellungen übernehmen
    '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

    Private Sub cmdGNSS_als_Standard_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
                                             Handles cmdGNSS_als_Standard.Clicked

        'GNSS-Einstellungen in der Registry speichern
        RegWrite_MIDEVO("GNSS_Einstellungen_Default", "Antenne", cmbGNSS_Antenne.SelectedItem)
        RegWrite_MIDEVO("GNSS_Einstellungen_Default", "Schnittstelle", cmbGNSS_Schnittstelle.SelectedItem)
        RegWrite_MIDEVO("GNSS_Einstellungen_Default", "SNR", txtGNSS_Seriennummer.Text)
        RegWrite_MIDEVO("GNSS_Einstellungen_Default", "Internet", cmbGNSS_Internetzugang.SelectedItem)
        RegWrite_MIDEVO("GNSS_Einstellungen_Default", "RTK", cmbGNSS_RTK_Profil.SelectedItem)

        'Evul_GNSS in der INI speichern
        INI_Werte_Klasse.GPS_KQ_prüfen = If(_KQ_Prüfen = 0, INI_Werte_Klasse.enum_GPS_KQ_prüfen.nur_Pos, INI_Werte_Klasse.enum_GPS_KQ_prüfen.Pos_und_Höhe)
        ' Decimals are written with a fixed number of places and a comma as separator, whatever
        ' the culture formats. For example, 0.05 becomes "0,050" and 2.34567 becomes "2,346".
        INI_Wert_schreiben(INIWert.GPS_KQ_max, _KQ_Grenzwert.ToString("0.000").Replace(".", ","))
        INI_Werte_Klasse.GPS_DOP_prüfen = If(_DOP_Prüfen = 1, INI_Werte_Klasse.enum_GPS_DOP_prüfen.PDOP, INI_Werte_Klasse.enum_GPS_DOP_prüfen.HDOP)
        ' DOP keeps one decimal place, so 1.25 is stored as a one-decimal value and 3 becomes
        ' "3,0".
        INI_Wert_schreiben(INIWert.GPS_DOP_max, _DOP_Grenzwert.ToString("0.0").Replace(".", ","))
        INI_Wert_schreiben(INIWert.GPS_Abweichung_Epochen_max, _Epochen_Grenzwert.ToString("0.000").Replace(".", ","))
        INI_Wert_schreiben(INIWert.GPS_Elevationswinkel, _Elevationswinkel)

        INI_Wert_schreiben(INIWert.GPS_Höhenoffset, _Höhenoffset.ToString("0.000").Replace(".", ","))

        INI_Wert_schreiben(INIWert.GPS_Messung_automatisch_beenden, If(_Messung_automatisch_beenden, "1", "0"))
        INI_Wert_schreiben(INIWert.GPS_Messung_automatisch_beenden_Epochen, _Messung_automatisch_beenden_Epochen)

        Messagebox_mit_Standardbuttons_anzeigen("Standardwerte für die GNSS-Einstellungen gespeichert!")

        ' The link is re-selected after the message box, so the cursor in the detail view stays on
        ' this button.
        DetailView1.SelectedItem = cmdGNSS_als_Standard

        Me.DetailView1.Focus()

    End Sub

    ''' <summary>
    ''' Each value falls back to the first combobox entry when no default is stored. Antenna and
    ''' interface assume their lists are never empty. Internet and RTK are read only when their
    ''' lists have entries, because Items(0) would fail on an empty list.
    ''' </summary>
    Private Sub GNSS_Einstellungen_mit_Standardeinstellungen_vorbelegen()

        'Antenne
        Dim wert = RegRead_MIDEVO("GNSS_Einstellungen_Default", "Antenne", cmbGNSS_Antenne.Items(0))
        Combobox_FindeWert(cmbGNSS_Antenne, wert)

        'Schnittstelle
        wert = RegRead_MIDEVO("GNSS_Einstellungen_Default", "Schnittstelle", cmbGNSS_Schnittstelle.Items(0))
        Combobox_FindeWert(cmbGNSS_Schnittstelle, wert)

        'Seriennummer
        wert = RegRead_MIDEVO("GNSS_Einstellungen_Default", "SNR", "")
        Me.txtGNSS_Seriennummer.Text = wert

        'Internetprofil
        If cmbGNSS_Internetzugang.Items.Length > 0 Then
            wert = RegRead_MIDEVO("GNSS_Einstellungen_Default", "Internet", cmbGNSS_Internetzugang.Items(0))
            Combobox_FindeWert(cmbGNSS_Internetzugang, wert)
        End If

        'RTK-Profil
        If cmbGNSS_RTK_Profil.Items.Length > 0 Then
            wert = RegRead_MIDEVO("GNSS_Einstellungen_Default", "RTK", cmbGNSS_RTK_Profil.Items(0))
            Combobox_FindeWert(cmbGNSS_RTK_Profil, wert)
        End If

    End Sub

    Private Sub cmdGrund_als_Standard_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) _
                                              Handles cmdGrund_als_Standard.Clicked

        'Übernehmen der Daten
        Me.DetailView1.UpdateControl()

        '--------------------------------------------------------------------------------------------
        'Einstellungen speichern

        'PNR Inkrement
        INI_Wert_schreiben(INIWert.PNR_Inkrement, Me.txtPNInkrement.Text)

        'Selektierte Vorwahl speichern
        INI_Wert_schreiben(INIWert.Vorwahl_Berechnung, cmbSpeichernVorwahl.SelectedIndex)

        'Erste Standardcodetexteinträge örtlich speichern
        INI_Wert_schreiben(INIWert.Codierung_erster_Standpunkt_örtlich, If(Me.chkErsterStandpunktÖrtlich_Codierung_auswerten.Checked, "1", "0"))

        'Bundesland
        INI_Wert_schreiben(INIWert.Land, Me.cmbBundesland.SelectedItem.ToString)

        ' When separate number ranges are enabled, nine values are written, one per object type
        ' (indices 0 to 8). _nächste_PNR_zu_Objektart must therefore hold at least nine entries.
        ' Otherwise only nächste_PNR_0 is written, from the text field.
        If INI_Wert_lesen(INIWert.PNR_OA_Automatik_verschiedene_Nummernbereiche) = "1" Then

            For i% = 0 To 8
                RegWrite_MIDEVO("Grundeinstellungen_Default", "nächste_PNR_" & CStr(i), PNR_Inkrement(_nächste_PNR_zu_Objektart(i)))
            Next

        Else
            RegWrite_MIDEVO("Grundeinstellungen_Default", "nächste_PNR_0", PNR_Inkrement(Me.txtPNR_als_nächstes.Value.ToString))
        End If

        Messagebox_mit_Standardbuttons_anzeigen("Standardwerte für die Grundeinstellungen gespeichert!")

        DetailView1.SelectedItem = cmdGrund_als_Standard

        Me.DetailView1.Focus()


    End Sub

    ''' <summary>
    ''' Anzeige der PNR zur gewählten Objektart
    ''' </summary>
    Private Sub cmbPNR_als_nächstes_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbPNR_als_nächstes.Changed

        ' Shows the stored number for the selected object type. The guard flag keeps
        ' txtPNR_als_nächstes_Changed from treating this write as a user edit.
        If Me.cmbPNR_als_nächstes.SelectedIndex >= 0 Then
            _cmbPNR_als_nächstes_läuft = True
            Me.txtPNR_als_nächstes.Text = _nächste_PNR_zu_Objektart(Me.cmbPNR_als_nächstes.SelectedIndex)
            _cmbPNR_als_nächstes_läuft = False
        End If

    End Sub

    Private Sub txtPNR_als_nächstes_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_als_nächstes.Changed
        ' Ignores changes made by the combobox handler. Only user edits are stored.
        If _cmbPNR_als_nächstes_läuft Then Exit Sub

        'hier kann einfach die PNR aktuell selektiert aktualisiert werden
        If Me.cmbPNR_als_nächstes.SelectedIndex >= 0 Then
            ' The edit goes into the slot of the currently selected object type. Switching the
            ' type then shows that type's own number.
            _nächste_PNR_zu_Objektart(Me.cmbPNR_als_nächstes.SelectedIndex) = Me.txtPNR_als_nächstes.Text
        End If
    End Sub

End Class
