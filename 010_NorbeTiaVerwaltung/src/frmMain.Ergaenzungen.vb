Imports System.IO
Imports Janus.Windows.EditControls

''' <summary>
''' The members of frmMain that its callers use and no file held: the form's start, the device
''' polling, the loading and binding of the parameter files and the helpers they call.
''' </summary>
Partial Public Class frmMain

    ''' <summary>
    ''' The Fehlergrenze column of the LST grid. Shared, because StandardWert.Fehlergrenze_Text
    ''' (a nested class) maps stored values onto its entries.
    ''' </summary>
    Private Shared colFehlergrenzeCombo As DataGridViewComboBoxColumn

    ''' <summary>
    ''' Runs once when the form opens and prepares it before any device is known: line types and
    ''' settings from the local working copies, both installation lists (empty until a device is
    ''' found), the WinCE option, and the tab-dependent setup. Polling starts only at the end, so
    ''' Timer1_Tick never meets a half-built form.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The settings page shows the defaults until an installation's files are loaded.
        Lese_G8L_Linienarten()
        ' Reads whatever file _lokal_GEOINT_ini names at this point; Update_DevicePfade has not
        ' yet run for any installation.
        Lese_GEOINT_ini(_lokal_GEOINT_ini)
        ' Both installation lists start from the same list; Timer1_Tick fills them again once a
        ' device has been searched.
        Einrichtung_Init_Installationen(_GEOINT_Installationen)
        Update_Init_Installationen(_GEOINT_Installationen)
        rbWinCE.Checked = True
        ' Calls the tab handler directly, so the setup it does for the selected tab also happens
        ' at start, without the user switching tabs.
        TabControl1_SelectedIndexChanged(TabControl1, EventArgs.Empty)
        ' Cleared after all setup steps, so nothing they changed counts as an unsaved edit.
        Dirty = False
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Polls the device. When one is found, its installations are searched once and listed; when it
    ''' is gone, the device picture blinks until it is back.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The timer is stopped for the whole tick. The device search can take long and calls
        ' Application.DoEvents, which would otherwise let the next tick start inside this one.
        Timer1.Enabled = False
        Try
            ' Any exception from here on lands in the Catch, which shows "Kein Gerät verbunden"
            ' and leaves Timer2 as it was.
            If Device.DevicePresent Then
                ' Stops the blinking that Timer2 drives while no device is present.
                Timer2.Enabled = False
                picDevice.Image = ImageList1.Images(0)
                If Not _Installationen_initialisiert Then
                    ' The flag is set before the search. If the search throws, it is not retried
                    ' until the device has gone and come back, because only the disconnect branch
                    ' resets the flag.
                    _Installationen_initialisiert = True
                    lbVerbindungsstatus.Text = "Suche NorbeTia-Installationen auf dem Gerät..."
                    ' Lets the label repaint before the search blocks the UI thread.
                    Application.DoEvents()
                    ' The new list replaces the old one, and both combo boxes are rebuilt from it.
                    _GEOINT_Installationen = Suche_GEOINT_Installationen_auf_dem_Gerät()
                    Update_Init_Installationen(_GEOINT_Installationen)
                    Einrichtung_Init_Installationen(_GEOINT_Installationen)
                End If
                ' Runs on every tick, but GetDeviceName only reads the name anew on every tenth
                ' call.
                lbVerbindungsstatus.Text = "Verbunden: " & GetDeviceName()
            Else
                ' Runs only on the first tick after the device is lost. The list is emptied once
                ' so both combo boxes show no installations, and the reset flag makes the next
                ' connection search again.
                If _Installationen_initialisiert Then
                    _Installationen_initialisiert = False
                    _GEOINT_Installationen = New List(Of Funktionen.GEOINT_Installation)
                    Update_Init_Installationen(_GEOINT_Installationen)
                End If
                lbVerbindungsstatus.Text = "Kein Gerät verbunden"
                ' Timer2 makes the device picture blink until DevicePresent is true again.
                Timer2.Enabled = True
            End If
        Catch ex As Exception
            lbVerbindungsstatus.Text = "Kein Gerät verbunden"
        End Try
        ' Reached after both success and a caught exception, so polling never stops for good.
        Timer1.Enabled = True
    End Sub

    Private Sub DataGridView_Exzentren_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridView_Exzentren.DataError
        ' RowIndex is zero-based, so the user sees 1-based row numbers. For example, RowIndex 0 is
        ' reported as "Zeile 1".
        Fehlermeldung(e.Exception, "Ungültiger Wert in Zeile " & (e.RowIndex + 1) & ", Spalte '" & DataGridView_Exzentren.Columns(e.ColumnIndex).HeaderText & "' der Exzentren!")
        ' Suppresses the grid's own exception after the message is shown, so a bad cell value does
        ' not reach the user a second time.
        e.ThrowException = False
    End Sub

    ''' <summary>The device name is read again on every tenth call only: each read connects anew.</summary>
    Private Function GetDeviceName() As String
        ' The counter starts at 0, so the first call reads the name. Calls 1 to 9 return the
        ' cached _DeviceName; call 10 reads again, then call 20, and so on. At one call per tick,
        ' the name is refreshed every tenth tick.
        If _GetDeviceName_Zähler Mod 10 = 0 Then _DeviceName = Device.DeviceName
        _GetDeviceName_Zähler += 1
        Return _DeviceName
    End Function

    Private ReadOnly Property Update_kann_erzwungen_werden As Boolean
        Get
            ' Forcing an update needs an installed version; an empty version string means none was
            ' found.
            Return Funktionen.InstallierteVersion() <> String.Empty
        End Get
    End Property

    ''' <summary>Selects the entry whose value (or else text) is Wert; without one the selection stays.</summary>
    Private Sub Combobox_suche_Wert(ByVal cmb As UIComboBox, ByVal Wert As String)
        ' Nothing matches no entry, so the current selection is kept.
        If Wert Is Nothing Then Exit Sub
        ' All values are tried before any text, and the first match wins. For example, with
        ' entries (Value "2", Text "A") and (Value "5", Text "2"), Wert "2" selects the first
        ' entry by its value.
        For i As Integer = 0 To cmb.Items.Count - 1
            If cmb.Items(i).Value IsNot Nothing AndAlso cmb.Items(i).Value.ToString = Wert Then cmb.SelectedIndex = i : Exit Sub
        Next
        For i As Integer = 0 To cmb.Items.Count - 1
            If cmb.Items(i).Text = Wert Then cmb.SelectedIndex = i : Exit Sub
        Next
    End Sub

    ''' <summary>Fetches the office's licence file from the licence server into Zieldatei.</summary>
    Private Sub Lizenz_von_Server_holen(ByVal Büroname As String, ByVal Zieldatei As String)
        ' The address is the Lizenzserver setting, then the office's online file name, then
        ' ".gslic". Failure becomes an IOException, so callers handle it like any other file
        ' error.
        If Not Funktionen.DownloadFile(My.Settings.Lizenzserver & Funktionen.Lizenz_Online_Dateiname(Büroname) & ".gslic", Zieldatei) Then
            Throw New IOException("Die Lizenz konnte nicht vom Lizenzserver geholt werden.")
        End If
    End Sub

#Region "Parameterdateien"

    ''' <summary>The device and local path of every parameter file, device path first.</summary>
    Private Function Dateipaare() As List(Of KeyValuePair(Of String, String))
        ' Key is the device path and Value is the local path. LadeDateien relies on this order.
        ' The paths are read when this function is called, so Update_DevicePfade must have run
        ' first.
        Dim Paare As New List(Of KeyValuePair(Of String, String))
        ' There are fourteen pairs: the twelve tables of Kopieren plus geoint.ini and
        ' Linienarten.G8L.
        For Each Paar In {({_Device_LST_xml, _lokal_LST_xml}), ({_Device_HST_xml, _lokal_HST_xml}), ({_Device_SY_xml, _lokal_SY_xml}),
                          ({_Device_RH_xml, _lokal_RH_xml}), ({_Device_Exzentren_xml, _lokal_Exzentren_xml}), ({_Device_Prismen_xml, _lokal_Prismen_xml}),
                          ({_Device_ABM_xml, _lokal_ABM_xml}), ({_Device_DES_xml, _lokal_DES_xml}), ({_Device_GST_xml, _lokal_GST_xml}),
                          ({_Device_KST_xml, _lokal_KST_xml}), ({_Device_Bemerkungen_xml, _lokal_Bemerkungen_xml}), ({_Device_Meßstapel_xml, _lokal_Meßstapel_xml}),
                          ({_Device_GEOINT_ini, _lokal_GEOINT_ini}), ({_Device_Linienarten_G8L, _lokal_Linienarten_G8L})}
            Paare.Add(New KeyValuePair(Of String, String)(Paar(0), Paar(1)))
        Next
        Return Paare
    End Function

    ''' <summary>
    ''' The files of the chosen installation: its Parameter folder on the device, and a working copy
    ''' of each in the local temp folder.
    ''' </summary>
    Private Sub Update_DevicePfade()
        ' The selected value of the installation combo box is used as the installation's folder on
        ' the device.
        Dim Geraet As String = Path.Combine(CStr(cmbGEOINTInstallation_Einrichtung.SelectedValue), "Parameter")
        ' All installations share one local folder, so choosing another installation makes
        ' LadeDateien overwrite the working copies.
        Dim Lokal As String = Path.Combine(Path.GetTempPath(), "NorbeTia Verwaltung")
        ' Does nothing when the folder already exists.
        Directory.CreateDirectory(Lokal)
        _Device_LST_xml = Path.Combine(Geraet, "LST.xml") : _lokal_LST_xml = Path.Combine(Lokal, "LST.xml")
        _Device_HST_xml = Path.Combine(Geraet, "HST.xml") : _lokal_HST_xml = Path.Combine(Lokal, "HST.xml")
        _Device_SY_xml = Path.Combine(Geraet, "SY.xml") : _lokal_SY_xml = Path.Combine(Lokal, "SY.xml")
        _Device_RH_xml = Path.Combine(Geraet, "RH.xml") : _lokal_RH_xml = Path.Combine(Lokal, "RH.xml")
        _Device_Exzentren_xml = Path.Combine(Geraet, "Exzentren.xml") : _lokal_Exzentren_xml = Path.Combine(Lokal, "Exzentren.xml")
        _Device_Prismen_xml = Path.Combine(Geraet, "Prismen.xml") : _lokal_Prismen_xml = Path.Combine(Lokal, "Prismen.xml")
        _Device_ABM_xml = Path.Combine(Geraet, "ABM.xml") : _lokal_ABM_xml = Path.Combine(Lokal, "ABM.xml")
        _Device_DES_xml = Path.Combine(Geraet, "DES.xml") : _lokal_DES_xml = Path.Combine(Lokal, "DES.xml")
        _Device_GST_xml = Path.Combine(Geraet, "GST.xml") : _lokal_GST_xml = Path.Combine(Lokal, "GST.xml")
        _Device_KST_xml = Path.Combine(Geraet, "KST.xml") : _lokal_KST_xml = Path.Combine(Lokal, "KST.xml")
        _Device_Bemerkungen_xml = Path.Combine(Geraet, "Bemerkungen.xml") : _lokal_Bemerkungen_xml = Path.Combine(Lokal, "Bemerkungen.xml")
        _Device_Meßstapel_xml = Path.Combine(Geraet, "Meßstapel.xml") : _lokal_Meßstapel_xml = Path.Combine(Lokal, "Meßstapel.xml")
        _Device_GEOINT_ini = Path.Combine(Geraet, "geoint.ini") : _lokal_GEOINT_ini = Path.Combine(Lokal, "geoint.ini")
        _Device_Linienarten_G8L = Path.Combine(Geraet, "Linienarten.G8L") : _lokal_Linienarten_G8L = Path.Combine(Lokal, "Linienarten.G8L")
    End Sub

    ''' <summary>Copies the parameter files of the chosen installation from the device into the working copies.</summary>
    Private Sub LadeDateien()
        ' Reset first, so Kopieren refuses to write until LeseDateien has read a full new set.
        _Dateien_geladen = False
        Try
            Device.Connect()
            Dim gefunden As Integer = 0
            For Each Paar In Dateipaare()
                ' The old working copy is removed even if the device lacks the file. A table
                ' missing on the device therefore loads as empty, not as a leftover from the
                ' previous installation. Write protection is removed first because File.Delete
                ' fails on read-only files.
                If File.Exists(Paar.Value) Then Funktionen.RemoveWriteProtection(Paar.Value) : File.Delete(Paar.Value)
                If Device.DeviceFileExists(Paar.Key) Then
                    Device.CopyFileFromDevice(Paar.Value, Paar.Key, True)
                    gefunden += 1
                End If
            Next
            Device.Disconnect()
            ' The notice appears at most once, because this code never resets the flag.
            If gefunden = 0 AndAlso Not _keine_Dateien_Meldung_angezeigt Then
                _keine_Dateien_Meldung_angezeigt = True
                Messagebox_BringToFront("In der gewählten NorbeTia-Installation wurden keine Einstellungsdateien gefunden." & vbNewLine & vbNewLine & "Es werden die Standardwerte angezeigt.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Laden der Dateien vom mobilen Gerät!")
        End Try
    End Sub

    ''' <summary>Reads the working copies into the tables, the line types and the settings page.</summary>
    Private Sub LeseDateien()
        Try
            ' Wherever deserialisation yields Nothing, an empty list is used instead, so every
            ' table can be bound.
            _Lagestati = If(DeSerialisiereObjekt_XML(GetType(List(Of StandardWert)), _lokal_LST_xml), New List(Of StandardWert))
            _Höhenstati = If(DeSerialisiereObjekt_XML(GetType(List(Of Höhenstatus)), _lokal_HST_xml), New List(Of Höhenstatus))
            _Symbolcodes = If(DeSerialisiereObjekt_XML(GetType(List(Of Symbolcode)), _lokal_SY_xml), New List(Of Symbolcode))
            _Reflektorhöhen = If(DeSerialisiereObjekt_XML(GetType(List(Of Reflektorhoehe)), _lokal_RH_xml), New List(Of Reflektorhoehe))
            _Exzentren = If(DeSerialisiereObjekt_XML(GetType(List(Of Exzentrum)), _lokal_Exzentren_xml), New List(Of Exzentrum))
            _Prismen = If(DeSerialisiereObjekt_XML(GetType(List(Of Prisma)), _lokal_Prismen_xml), New List(Of Prisma))
            _Abmarkungsarten = If(DeSerialisiereObjekt_XML(GetType(List(Of Abmarkungsart)), _lokal_ABM_xml), New List(Of Abmarkungsart))
            _Herkuenfte = If(DeSerialisiereObjekt_XML(GetType(List(Of Herkunft)), _lokal_DES_xml), New List(Of Herkunft))
            _Genauigkeitsstufen = If(DeSerialisiereObjekt_XML(GetType(List(Of Genauigkeitsstufe)), _lokal_GST_xml), New List(Of Genauigkeitsstufe))
            _Koordinatenstatus = If(DeSerialisiereObjekt_XML(GetType(List(Of EinKoordinatenstatus)), _lokal_KST_xml), New List(Of EinKoordinatenstatus))
            _Bemerkungen = If(DeSerialisiereObjekt_XML(GetType(List(Of Bemerkung)), _lokal_Bemerkungen_xml), New List(Of Bemerkung))
            _Meßstapel = If(DeSerialisiereObjekt_XML(GetType(List(Of Meßstapel)), _lokal_Meßstapel_xml), New List(Of Meßstapel))
            ' Runs only after all twelve lists are assigned, because the bindings and combo boxes
            ' read them.
            Update_DataBindings()
            Lese_G8L_Linienarten()
            Lese_GEOINT_ini(_lokal_GEOINT_ini)
            ' Uses _Genauigkeitsstufen, so it must come after that list is read.
            Combobox_GST_befüllen()
            ' Set only when every step above succeeded. After a failure, Kopieren keeps returning
            ' -1.
            _Dateien_geladen = True
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Einlesen der Dateien!")
        End Try
        ' Cleared even after a failure, so a failed read does not leave the form marked as
        ' changed.
        Dirty = False
    End Sub

    ''' <summary>
    ''' Writes table Index (1 LST … 12 Meßstapel, the order of cmdOK_Click) into its working copy and
    ''' returns the number of entries; -1 when no files were loaded or the file could not be written.
    ''' </summary>
    Private Function Kopieren(ByVal Index As Integer) As Integer
        If Not _Dateien_geladen Then Return -1
        ' Index-1 selects the row. For example, Index 5 gives Tabellen(4): _Exzentren written to
        ' Exzentren.xml. Reordering these rows changes the file each index of cmdOK_Click writes.
        Dim Tabellen As Object()() = {({_Lagestati, _lokal_LST_xml}), ({_Höhenstati, _lokal_HST_xml}), ({_Symbolcodes, _lokal_SY_xml}),
                                      ({_Reflektorhöhen, _lokal_RH_xml}), ({_Exzentren, _lokal_Exzentren_xml}), ({_Prismen, _lokal_Prismen_xml}),
                                      ({_Abmarkungsarten, _lokal_ABM_xml}), ({_Herkuenfte, _lokal_DES_xml}), ({_Genauigkeitsstufen, _lokal_GST_xml}),
                                      ({_Koordinatenstatus, _lokal_KST_xml}), ({_Bemerkungen, _lokal_Bemerkungen_xml}), ({_Meßstapel, _lokal_Meßstapel_xml})}
        ' Valid indexes run from 1 to 12. Zero, negative numbers and anything above 12 return -1
        ' without writing.
        If Index < 1 OrElse Index > Tabellen.Length Then Return -1
        ' Each list is handled as an ICollection only for its Count, which becomes the return
        ' value.
        Dim Liste As ICollection = CType(Tabellen(Index - 1)(0), ICollection)
        If Not SerialisiereObjekt_XML(Liste, CStr(Tabellen(Index - 1)(1))) Then Return -1
        Return Liste.Count
    End Function

#End Region

#Region "Tabellen"

    ''' <summary>The LST grid: its columns, with the Fehlergrenze and Abbildung as choices.</summary>
    Private Sub DataGridView_LST_aufbauen()
        DataGridView_LST.AutoGenerateColumns = False
        ' Clearing first lets this method run again without duplicating columns.
        DataGridView_LST.Columns.Clear()
        ' Each pair is the property name (also used as the column name) and the header text.
        For Each Spalte In {({"LST", "LST"}), ({"Wert", "Bezeichnung"}), ({"FlächenMGH", "Flächen MGH"}), ({"FlächenMRW", "Flächen MRW"}),
                            ({"KooStreckenMGH", "Koo.-Strecken MGH"}), ({"KooStreckenMRW", "Koo.-Strecken MRW"})}
            DataGridView_LST.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = Spalte(0), .HeaderText = Spalte(1), .Name = Spalte(0)})
        Next
        ' Kept in the shared field so StandardWert.Fehlergrenze_Text and Update_DataBindings can
        ' reach its entries.
        colFehlergrenzeCombo = New DataGridViewComboBoxColumn With {.DataPropertyName = "Fehlergrenze_Text", .HeaderText = "Fehlergrenze", .Name = "Fehlergrenze"}
        ' Only one choice is built in. Update_DataBindings adds stored values that
        ' Fehlergrenze_Text does not turn into something else.
        colFehlergrenzeCombo.Items.Add("NRW ab 1996")
        DataGridView_LST.Columns.Add(colFehlergrenzeCombo)
        Dim colAbbildung As New DataGridViewComboBoxColumn With {.DataPropertyName = "Abbildung_Text", .HeaderText = "Abbildung", .Name = "Abbildung"}
        colAbbildung.Items.AddRange("GK", "UTM", "lokal")
        DataGridView_LST.Columns.Add(colAbbildung)
    End Sub

    ''' <summary>The undulation tables of the chosen installation, as choices of the HST grid.</summary>
    Private Sub HST_vorhandene_Undulationstabellen_auflisten()
        ' Rebuilt from scratch on each call. The empty entry comes first, so a status without a
        ' table still has a valid choice.
        HST_colUndulationstabelleCombo.Items.Clear()
        HST_colUndulationstabelleCombo.Items.Add(String.Empty)
        Dim Tabellen As New List(Of String)
        Try
            ' Nothing from the combo box becomes an empty string before the call.
            Tabellen.AddRange(Vorhandene_Geoidtabellen(If(CStr(cmbGEOINTInstallation_Einrichtung.SelectedValue), String.Empty)))
        Catch ex As Exception
            ' After an error, the list still gets the tables named in the loaded stati.
            Fehlermeldung(ex, "Fehler beim Auflisten der Undulationstabellen!")
        End Try
        ' Tables named in the loaded stati are added even when missing from the installation. A
        ' combo cell whose value is not among its items raises DataError.
        For Each H As Höhenstatus In _Höhenstati
            Tabellen.Add(H.Undulationstabelle)
        Next
        For Each Tabelle As String In Tabellen
            ' Empty names and duplicates are skipped. The empty entry is already first.
            If Not String.IsNullOrEmpty(Tabelle) AndAlso Not HST_colUndulationstabelleCombo.Items.Contains(Tabelle) Then HST_colUndulationstabelleCombo.Items.Add(Tabelle)
        Next
    End Sub

    ''' <summary>Binds the tables to their grids; HST, RH, Exzentren and Prismen get their own columns on the first call.</summary>
    Private Sub Update_DataBindings()
        ' The HST combo column doubles as the marker that the columns of these four grids already
        ' exist, so they are added only once.
        If HST_colUndulationstabelleCombo Is Nothing Then
            DataGridView_HST.AutoGenerateColumns = False
            DataGridView_HST.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "Wert", .HeaderText = "HST", .Name = "Wert"})
            DataGridView_HST.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "Bezeichner", .HeaderText = "Bezeichnung", .Name = "Bezeichner"})
            HST_colUndulationstabelleCombo = New DataGridViewComboBoxColumn With {.DataPropertyName = "Undulationstabelle", .HeaderText = "Undulationstabelle", .Name = "Undulationstabelle"}
            DataGridView_HST.Columns.Add(HST_colUndulationstabelleCombo)

            DataGridView_AH_RH.AutoGenerateColumns = False
            AH_RH_Art_colTypCombo = New DataGridViewComboBoxColumn With {.DataPropertyName = "zustaendigestelle", .HeaderText = "Art", .Name = "Art"}
            AH_RH_Art_colTypCombo.Items.AddRange("Reflektorhöhe", "Antennenhöhe")
            DataGridView_AH_RH.Columns.Add(AH_RH_Art_colTypCombo)
            DataGridView_AH_RH.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "Wert", .HeaderText = "Höhe [m]", .Name = "Wert"})
            ' The checkbox writes into Bezeichner: "True" when checked and Nothing when unchecked.
            AH_RH_Standard_colTypCheckbox = New DataGridViewCheckBoxColumn With {.DataPropertyName = "Bezeichner", .HeaderText = "Standard", .Name = "Standard", .TrueValue = Boolean.TrueString, .FalseValue = Nothing}
            DataGridView_AH_RH.Columns.Add(AH_RH_Standard_colTypCheckbox)

            DataGridView_Exzentren.AutoGenerateColumns = False
            Exzentren_colTypCombo = New DataGridViewComboBoxColumn With {.DataPropertyName = "zustaendigestelle", .HeaderText = "Art", .Name = "Art"}
            Exzentren_colTypCombo.Items.AddRange("linear", "seitlich")
            DataGridView_Exzentren.Columns.Add(Exzentren_colTypCombo)
            DataGridView_Exzentren.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "Wert", .HeaderText = "Wert [m]", .Name = "Wert"})
            DataGridView_Exzentren.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "Bezeichner", .HeaderText = "Bezeichnung", .Name = "Bezeichner"})

            DataGridView_Prismen.AutoGenerateColumns = False
            DataGridView_Prismen.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "Bezeichner", .HeaderText = "Bezeichnung", .Name = "Bezeichner"})
            DataGridView_Prismen.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "Wert", .HeaderText = "Prismenkonstante [mm]", .Name = "Wert"})
            DataGridView_Prismen.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "ID", .HeaderText = "ID", .Name = "ID"})
        End If

        For Each Wert As StandardWert In _Lagestati
            ' A stored Fehlergrenze is added as a choice whenever Fehlergrenze_Text maps it to a
            ' different text.
            If Not String.IsNullOrEmpty(Wert.Fehlergrenze) AndAlso Wert.Fehlergrenze_Text <> Wert.Fehlergrenze Then colFehlergrenzeCombo.Items.Add(Wert.Fehlergrenze)
        Next
        For Each R As Reflektorhoehe In _Reflektorhöhen
            ' Art values in the loaded file beyond the two built-in ones become choices, once
            ' each, so those cells stay valid.
            If Not String.IsNullOrEmpty(R.zustaendigestelle) AndAlso Not AH_RH_Art_colTypCombo.Items.Contains(R.zustaendigestelle) Then AH_RH_Art_colTypCombo.Items.Add(R.zustaendigestelle)
        Next
        ' Runs before the binding, so the choices exist when the rows are shown.
        HST_vorhandene_Undulationstabellen_auflisten()

        ' Each row holds a BindingSource, the list it wraps, and the grid that shows it.
        For Each Bindung In {({BS_LST, _Lagestati, DataGridView_LST}), ({BS_HST, _Höhenstati, DataGridView_HST}), ({BS_SY, _Symbolcodes, DataGridView_SY}),
                             ({BS_RH, _Reflektorhöhen, DataGridView_AH_RH}), ({BS_Exzentren, _Exzentren, DataGridView_Exzentren}), ({BS_Prismen, _Prismen, DataGridView_Prismen}),
                             ({BS_ABM, _Abmarkungsarten, DataGridView_ABM}), ({BS_DES, _Herkuenfte, DataGridView_DES}), ({BS_GST, _Genauigkeitsstufen, DataGridView_GST}),
                             ({BS_KST, _Koordinatenstatus, DataGridView_KST}), ({BS_Bemerkungen, _Bemerkungen, DataGridView_Bemerkungen}), ({BS_Meßstapel, _Meßstapel, DataGridView_Meßstapel})}
            ' The new list replaces the old one on every load. Edits in the grid go into the list
            ' that Kopieren later writes.
            CType(Bindung(0), BindingSource).DataSource = Bindung(1)
            CType(Bindung(2), DataGridView).DataSource = Bindung(0)
        Next
    End Sub

    ''' <summary>The look of the grids: rows alternate in colour and the columns fill the width.</summary>
    Private Sub initialisiere_Style(ByVal Ctrl As Control)
        ' Walks every descendant control, so grids inside panels and tab pages are styled too.
        For Each Kind As Control In Ctrl.Controls
            If TypeOf Kind Is DataGridView Then
                With DirectCast(Kind, DataGridView)
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    .AlternatingRowsDefaultCellStyle.BackColor = Color.WhiteSmoke
                    .AllowUserToResizeRows = False
                End With
            End If
            ' The recursion also enters the grids themselves, which only matters if a grid has
            ' grid children.
            initialisiere_Style(Kind)
        Next
    End Sub

#End Region

End Class
