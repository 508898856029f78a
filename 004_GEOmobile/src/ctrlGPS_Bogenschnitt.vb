''' <summary>
''' Lets the user derive a point from the GPS point P1 passed in, either by intersecting two arcs
''' around P1 and a second point P2 measured here, or by going a typed distance from P1 towards the
''' sun or towards a stored reference point. A timer polls NMEA sentences from the receiver or, in a
''' test mode, from a text file. It keeps them in a cache, refreshes the satellite, DOP, accuracy
''' and connection icons, and while a P2 measurement runs it hands each new batch to the measurement
''' lists. Stopping the measurement checks the accuracy limits, turns the lists into P2's properties
''' and recomputes the intersection, which changes of a radius, reference or tab page also trigger.
''' OK and Cancel only set the public DialogResult field, and GPS_Punkt_nach_Schnitt builds the
''' result point on request from whichever tab page is active. Schließen_und_Aufräumen stops both
''' timers and drops the cache, after which the cache-reading methods must not run.
''' </summary>
Public Class ctrlGPS_Bogenschnitt

    ' Rückgabe des Controls:
    ' an übergeordnetes Form:
    '   DialogResult:   vbcancelled
    '                   vbok
    ' Rückgabe ansonsten:
    '   GPS_Punkt


    'GPS-Empfängerdaten:
    Private _GPS_KQ_prüfen_DB As Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert
    ''' <summary>
    ''' Filled in the constructor from the project parameters. The KQ mode chooses 2D or 3D accuracy
    ''' and the DOP mode chooses HDOP or PDOP, both for the display and the checks. The three limits
    ''' are compared with the measurement maxima when P2 is evaluated, and the KQ limit also
    ''' separates a green fix from a yellow one.
    ''' </summary>
    Private _GPS_DOP_prüfen_DB As Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert
    Private _GPS_KQ_Grenzwert As Double
    Private _GPS_DOP_Grenzwert As Double
    Private _GPS_Epochen_Grenzwert As Double


#Region " TESTMODUS- Daten aus Datei einlesen "

    ''' <summary>
    ''' Toggled with F2. While True, each timer tick reads the next lines from the file reader
    ''' instead of the receiver, and the shared flag GPS_Daten_werden_aus_Datei_eingelesen is always
    ''' set to the same value.
    ''' </summary>
    Private _Daten_aus_Datei_Testmodus As Boolean
    ''' <summary>
    ''' Open only while test mode is on and the file existed; it is rewound whenever it reaches its
    ''' end, so the file replays in a loop.
    ''' </summary>
    Private _Daten_aus_Datei_StreamReader As IO.StreamReader

#End Region

    'Rückgabe des Controls:
    Public DialogResult As DialogResult = Windows.Forms.DialogResult.None


    ''' <summary>
    ''' Owning measurement form; its image lists supply every icon drawn by the Zeige_ methods.
    ''' </summary>
    Private _GPS_Form As frmGPS_Messung



    'GPS-Messung:
    Private _GPS_Punkt1 As GPS_Punkt
    ''' <summary>
    ''' P2 belongs to this control and is refilled from the measurement lists each time a
    ''' measurement stops; an epoch count above 0 is the test used everywhere for whether P2 has
    ''' been measured.
    ''' </summary>
    Private _GPS_Punkt2 As New GPS_Punkt(0)
    ''' <summary>
    ''' Set when a measurement starts on a receiver that uses tilt measurement. It stays True after
    ''' the stop, because the evaluation runs after the stop and uses it to add P1's antenna height
    ''' to P2's heights.
    ''' </summary>
    Private _Schrägmessung_durchgeführt As Boolean = False
    '
    Private _Messung_läuft As Boolean = False
    'Messdaten:
    Private _Messung_GGQ As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)
    ''' <summary>
    ''' One list per sentence type, cleared when a measurement starts and filled through
    ''' Vermerke_Messdaten while it runs; the GGA count is the epoch count shown on the button and
    ''' used for the automatic stop.
    ''' </summary>
    Private _Messung_LLQ As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)
    Private _Messung_GGA As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)
    Private _Messung_GSA As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)
    Private _Messung_GST As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)
    'Die folgenden 5 Variablen sollten parallel ergänzt/verwendet werden, um zu verhindern, dass im noch nicht vollständig aktualisierten Zustand ein Event feuert:
    Private _Messung_letzter_GGQ_Satz As Global.NorbeTia.GPS.GPS_Datensatz = Nothing
    Private _Messung_letzter_LLQ_Satz As Global.NorbeTia.GPS.GPS_Datensatz = Nothing
    Private _Messung_letzter_GGA_Satz As Global.NorbeTia.GPS.GPS_Datensatz = Nothing
    Private _Messung_letzter_GSA_Satz As Global.NorbeTia.GPS.GPS_Datensatz = Nothing
    Private _Messung_letzter_GST_Satz As Global.NorbeTia.GPS.GPS_Datensatz = Nothing
    ''' <summary>
    ''' Passed with the previous-sentence fields into Vermerke_Messdaten and reset to an empty
    ''' string at each start.
    ''' </summary>
    Private _Messung_letzte_BasisStation As String = ""
    ''' <summary>
    ''' Satellite count gathered during the measurement and handed on to P2's properties at
    ''' evaluation.
    ''' </summary>
    Private _Messung_SV As Integer
    ''' <summary>
    ''' Worst KQ, DOP and epoch deviation seen in the current measurement. They are reset at each
    ''' start and compared with the three limits at the stop; answering No to the discard question
    ''' also zeroes them.
    ''' </summary>
    Private _Messung_max_KQ As Double
    Private _Messung_max_DOP As Double
    Private _Messung_max_Abweichung_Epochen As Double
    ''' <summary>
    ''' Handed to GPS_Messdaten_zu_Punkteigenschaften as P2's antenna height; nothing in this
    ''' control writes it, so it stays 0 unless the owner sets the property.
    ''' </summary>
    Private _Antennenhöhe As Double

    'Speicheraufräumen:
    Private _Speicher_aufräumen As New System.Diagnostics.Stopwatch
    ''' <summary>
    ''' Once this many milliseconds have passed, the data tick resets the stopwatch, calls the cache
    ''' helper on _GPS_Daten and requests a garbage collection.
    ''' </summary>
    Private Const _Speicher_aufräumen_Intervall As Integer = 60000 'Intervall in Millisekunden


    'GPS Status:
    Private _GPS_Daten_Übertragung_aktiv As Boolean = False
    ''' <summary>
    ''' Time of the last batch holding at least one valid sentence; six seconds without one switch
    ''' _GPS_Daten_Übertragung_aktiv off.
    ''' </summary>
    Private _GPS_Daten_Übertragung_zuletzt As DateTime
    ''' <summary>
    ''' Cache of every parsed sentence. The status display, the sun bearing and the measurement all
    ''' read from it, and Schließen_und_Aufräumen sets it to Nothing.
    ''' </summary>
    Private _GPS_Daten As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)
    ''' <summary>
    ''' Previously drawn states. Together with _GPS_Status_Ausgangswerte_angezeigt they let
    ''' GPS_Status_anzeigen redraw an icon only when its value changes; the satellite total is
    ''' reused when the newest epoch has no GSA sentence.
    ''' </summary>
    Private _letzte_Anzahl_Satelliten_Gesamt As Integer = -1
    Private _letzter_Fix_Status As Integer = -1
    Private _letzter_Antennen_Status As Boolean
    Private _letzter_Daten_Status As Boolean
    Private _GPS_Status_Ausgangswerte_angezeigt As Boolean
    ''' <summary>
    ''' Background of the intersection-angle line: pink when the intersection failed, transparent
    ''' otherwise.
    ''' </summary>
    Private Farbe_Fehler As Drawing.Color = Drawing.Color.Pink
    Private Farbe_OK As Drawing.Color = Drawing.Color.Transparent

    ''' <summary>
    ''' Last arc intersection. Berechnen rebuilds it on the first tab page, cmdOK_Click requires its
    ''' Werte, and GPS_Punkt_nach_Schnitt reads the coordinates from it.
    ''' </summary>
    Private _Berechnung As Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt
    ''' <summary>
    ''' Re-entry guard for Berechnen, which can be set off again by Changed events while it is
    ''' updating items.
    ''' </summary>
    Private _Berechnung_Läuft As Boolean = False

    'Referenzrichtung:
    Private _Referenzpunkt As Punkt = Nothing
    ''' <summary>
    ''' Both are set together by Referenzpunkt_ermitteln, and only when the point exists and has a
    ''' position; either being Nothing means there is no usable reference.
    ''' </summary>
    Private _Referenzpunkt_Lage As Lage = Nothing

    ''' <summary>
    ''' Order matters here. The status icons are drawn once before the data timer starts, Leeren
    ''' resets the display, and the saved height choice, reference number and tab page are restored
    ''' last, so Start finds them in place.
    ''' </summary>
    Public Sub New(ByVal GPS_Form As frmGPS_Messung, ByVal GPS_Punkt1 As GPS_Punkt)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Skalieren(Me, 0, 0)


        _GPS_Punkt1 = GPS_Punkt1
        _GPS_Form = GPS_Form

        'GPS_Status_anzeigen aufrufen, um die Event net auszulösen:
        GPS_Status_anzeigen()

        tmr_GPS_Daten.Enabled = True 'ctrlGPS_Messung wird mit Show() geöffnet!

        ' Leeren also runs the clock tick once, which writes the date line and calls Berechnen.
        Leeren()

        '+-------------------------------
        '| GPS-Empfängerdaten:
        _GPS_KQ_prüfen_DB = Parameter.GPS_KQ_prüfen_interpretiert
        _GPS_DOP_prüfen_DB = Parameter.GPS_DOP_prüfen_interpretiert
        _GPS_KQ_Grenzwert = Parameter.GPS_KQ_max
        _GPS_DOP_Grenzwert = Parameter.GPS_DOP_max
        _GPS_Epochen_Grenzwert = Parameter.GPS_Abweichung_Epochen_max
        '
        Select Case _GPS_KQ_prüfen_DB
            ' The accuracy label says 2D or 3D to match the value GPS_Status_anzeigen will show;
            ' any other enum value leaves the designer's label.
            Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
                txtKQ_2D_3D.Label = "2D KQ:"
            Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
                txtKQ_2D_3D.Label = "3D KQ:"
        End Select
        Select Case _GPS_DOP_prüfen_DB
            Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.HDOP
                txtDOP.Label = "HDOP:"
            Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.PDOP
                txtDOP.Label = "PDOP:"
        End Select

        'Höhen:
        cmbHöhe.SelectedIndex = RegRead_MIDEVO("GPS_Bogenschnitt", "Höhenart", "0")

        'Referenzrichtung:
        txtReferenzPNR.Text = Globale_Objekte.SQL_Datenbankzugriff.getParameter("GPS_ID_Referenzpunkt", String.Empty)
        ' A stored reference number means the last OK on the second page used a reference point,
        ' so that option (index 1) is preselected.
        If txtReferenzPNR.Text <> String.Empty Then
            cmbReferenz.SelectedIndex = 1
        End If

        ' Reopens the tab page that was active at the last OK; only cmdOK_Click writes this value
        ' back.
        Me.DetailView_MideVo1.CurrentPageIndex = RegRead_MIDEVO("GPS_Bogenschnitt", "Reiterkarte", "0")

    End Sub

    ''' <summary>
    ''' Resets the accuracy, DOP, radii and angle fields to their empty state and clears the error
    ''' color of the intersection line.
    ''' </summary>
    Private Sub Leeren()

        Me.txtKQ_2D_3D.Text = "-"
        Me.txtDOP.Text = "-"
        Me.txtStreckeS1.Value = 0
        Me.txtStreckeS2.Value = 0
        Me.itmSchnittwinkel.Text = "-"
        Me.itmSchnittwinkel.TextBackColor = Me.Farbe_OK

        Me.itmWinkel.Text = "-"

        ' Called directly with Nothing arguments, which the handler ignores; it refreshes the date
        ' line, recomputes and disables the clock timer.
        Me.tmrUhrzeit_Tick(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Puts the focus on the first input of the active page. On the reference page the reference
    ''' point is resolved and the bearing is computed at once, so the angle line is filled before
    ''' the user types anything.
    ''' </summary>
    Public Sub Start()
        If Me.DetailView_MideVo1.CurrentPageIndex = 0 Then
            Me.txtStreckeS1.SetFocus()
        Else
            Me.cmbReferenz.SetFocus()
            Call Referenzpunkt_ermitteln()
            Call Berechnen()
        End If
    End Sub

    ''' <summary>
    ''' Key handling forwarded by the owner; e is ByRef so setting Handled reaches the caller's
    ''' event arguments.
    ''' </summary>
    Public Sub KeyPress(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyPressEventArgs)

        ' While a measurement runs, Esc stops it through the measure button handler instead of
        ' closing, because Cancel is disabled during a measurement.
        If e.KeyChar = Chr(27) Then
            'Esc
            e.Handled = True
            If Not Me.Messung_läuft Then
                Call Me.cmdAbbrechen_Click(Nothing, Nothing)
            Else
                Call Me.cmdMessen_P2_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
            End If
        End If
        ' Enter moves through the inputs only when the DetailView has focus.
        If (e.KeyChar = vbCr) AndAlso Me.DetailView_MideVo1.Focused = True Then
            ' On a closed combobox the Enter key is left unhandled and nothing else is done here;
            ' an open one falls through, is marked handled and moves on.
            If Funktionen.Detailview_Combobox_selektiert(Me.DetailView_MideVo1) Then
                If DirectCast(Me.DetailView_MideVo1.SelectedItem, GEO_mobile.ItemCombobox_MideVo).DroppedDown = False Then
                    Exit Sub
                End If
            End If

            e.Handled = True

            ' On the measure button Enter is swallowed; the button handles the click itself, and
            ' moving on here would leave the measurement.
            If Me.DetailView_MideVo1.SelectedItem Is Me.cmdMessen_P2 Then
                'Hier sonst nix machen!
                Exit Sub
            ElseIf DetailView_MideVo1.SelectedItem Is Me.txtReferenzPNR Then
                ' In the reference number field Enter first completes the number, which also moves
                ' on when the result is valid.
                Me.PNR_Vervollständigen()
            Else
                Me.nächstes_Control()
            End If

        End If

        'Komma in Dezimaltrennzeichen punktgenau verwandeln:
        If CStr(e.KeyChar) = "." Then
            ' With a comma as the culture's decimal separator, a typed period is swallowed and a
            ' comma is sent instead, e.g. "12.5" arrives as "12,5".
            If System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
                e.Handled = True
                Funktionen.SendKeys(",")
            End If
        End If

        ' Passes every key in the reference number field to the shared point-number input handler,
        ' which may set e.Handled.
        If Me.DetailView_MideVo1.SelectedItem Is Me.txtReferenzPNR Then
            'PNR eingeben:
            Call PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView_MideVo1.SelectedItem, e.Handled, True, False, False, 1)
        End If

    End Sub

    ''' <summary>
    ''' Maps device keys to Tab, F10 and F2 through Tastaturbelegung.Bereinige_Keycode and moves the
    ''' focus with the arrow and Tab keys.
    ''' </summary>
    Public Sub KeyDown(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs)
        ' A key that is mapped to Tab but is not the real Tab key is replaced by a sent Tab, or
        ' Shift+Tab when Shift is held, so it reaches the normal Tab handling.
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            If e.Shift Then
                Funktionen.SendKeys("+{TAB}")
            Else
                Funktionen.SendKeys("{TAB}")
            End If
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            'Return
            e.Handled = True
            ' F10 acts as OK, but only while OK is enabled, i.e. not during a measurement.
            If Me.cmdOK.Enabled Then
                Call Me.cmdOK_Click(Me.cmdOK, New EventArgs)
            End If

        Else
            ' Down and Tab move forward, except on an open combobox, where the key must reach the
            ' dropdown list.
            If e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift = False) Then
                '+----------------------
                '| vwz: NUR FÜR COMBOBOXEN!!!
                'nur für comboboxen verwendbar, um zu sehen, ob diese gedroppt sind oder nicht.
                If Me.DetailView_MideVo1.Focused AndAlso Funktionen.Detailview_Combobox_selektiert(Me.DetailView_MideVo1) Then
                    ' An open dropdown keeps the key for choosing a list entry.
                    If DirectCast(Me.DetailView_MideVo1.SelectedItem, GEO_mobile.ItemCombobox_MideVo).DroppedDown = True Then
                        Exit Sub
                    End If
                End If
                '+----------------------
                Me.nächstes_Control()
                e.Handled = True
            End If

            ' Up and Shift+Tab move backwards with the same dropdown exception.
            If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
                '+----------------------
                '| vwz: NUR FÜR COMBOBOXEN!!!
                'nur für comboboxen verwendbar, um zu sehen, ob diese gedroppt sind oder nicht.
                If Me.DetailView_MideVo1.Focused AndAlso Funktionen.Detailview_Combobox_selektiert(Me.DetailView_MideVo1) Then
                    If DirectCast(Me.DetailView_MideVo1.SelectedItem, GEO_mobile.ItemCombobox_MideVo).DroppedDown = True Then
                        Exit Sub
                    End If
                End If
                '+----------------------
                Me.vorheriges_Control()
                e.Handled = True
            End If

            ' F2 switches the file test mode on or off.
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F2 Then
                'F2 - Daten aus Datei nehmen:

                Dim auswahl As Integer
                ' The list shows the current state, preselects "ausschalten" when active, and
                ' returns the chosen index; 0 switches on, any other result switches off.
                auswahl = Funktionen.Messagebox_mit_Auswahlliste_anzeigen("GPS - Daten aus Datei lesen: " & If(_Daten_aus_Datei_Testmodus, "aktiv", "inaktiv"), If(_Daten_aus_Datei_Testmodus, 1, 0), {"einschalten", "ausschalten"})
                Dim _Daten_aus_Datei_Testmodus_vorher As Boolean = Me._Daten_aus_Datei_Testmodus
                Select Case auswahl
                    Case 0
                        Me._Daten_aus_Datei_Testmodus = True
                        GPS_Daten_werden_aus_Datei_eingelesen = True
                    Case Else
                        Me._Daten_aus_Datei_Testmodus = False
                        GPS_Daten_werden_aus_Datei_eingelesen = False
                End Select

                ' Only a real change of state resets the cache and swaps the data source.
                If _Daten_aus_Datei_Testmodus_vorher <> Me._Daten_aus_Datei_Testmodus Then

                    'Alle vorhandenen Daten aus dieser Liste löschen:
                    Me._GPS_Daten.Clear()
                    ' Old receiver sentences must not mix with file sentences, so the cache is
                    ' emptied.
                    Me._GPS_Daten.TrimExcess()

                    If Me._Daten_aus_Datei_Testmodus Then
                        ' The file is expected as gps.txt in the program folder.
                        Dim Pfad_GPS_Datei As String = IO.Path.Combine(ProgrammPfad, "gps.txt")
                        If IO.File.Exists(Pfad_GPS_Datei) Then
                            'STREAM ÖFFNEN:
                            Me._Daten_aus_Datei_StreamReader = New IO.StreamReader(Pfad_GPS_Datei, System.Text.Encoding.Default, True)
                            ' The real receiver is disconnected so its data no longer competes
                            ' with the file.
                            If GPS_Antenne IsNot Nothing AndAlso GPS_Antenne.Antenne_verbunden Then
                                Call GPS_Antenne.Antenne_trennen(False)
                            End If
                            ' Collects every distinct sentence type in the file from the three
                            ' characters after the talker prefix, e.g. "$GPGGA,..." gives "GGA".
                            Dim liste_SA As New List(Of String)
                            While Not Me._Daten_aus_Datei_StreamReader.EndOfStream
                                Dim Zeile_Datei As String = Me._Daten_aus_Datei_StreamReader.ReadLine()
                                ' Any text before a "$" that is not at index 0 is cut off, so the
                                ' descriptor lands at index 3.
                                If Zeile_Datei.IndexOf("$") >= 1 Then
                                    'Überflüssige Zeichen vorneweg entfernen:
                                    Zeile_Datei = Zeile_Datei.Substring(Zeile_Datei.IndexOf("$")).Trim
                                End If
                                ' Lines of up to six characters are skipped because they cannot
                                ' hold a "$" prefix plus a three-letter type.
                                If Zeile_Datei.Length > 6 Then
                                    Dim deskriptor As String = Zeile_Datei.Substring(3, 3)
                                    If Not liste_SA.Contains(deskriptor) Then liste_SA.Add(deskriptor)
                                End If
                            End While
                            'Cursor wieder auf StreamBegin sezten und neu starten:
                            Me._Daten_aus_Datei_StreamReader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
                            ' Tries five receiver classes in fixed order and keeps the first that
                            ' supports every sentence type found. Types other than the seven
                            ' checked are ignored; if none fits, the class tried last stays
                            ' active.
                            For GPS_Antennen_index As Integer = 0 To 4
                                Select Case GPS_Antennen_index
                                    Case 0
                                        GPS_Antenne = New Global.NorbeTia.GPS.GPS_Alrinor_GG02_03
                                    Case 1
                                        GPS_Antenne = New Global.NorbeTia.GPS.GPS_Stonex_S9
                                    Case 2
                                        GPS_Antenne = New Global.NorbeTia.GPS.GPS_Altus_APS3_V2
                                    Case 3
                                        GPS_Antenne = New Global.NorbeTia.GPS.GPS_Stonex_S9_III
                                    Case 4
                                        GPS_Antenne = New Global.NorbeTia.GPS.GPS_GeoMax_Zenith25
                                End Select
                                'GPS_Antenne ist vorhanden
                                Dim prüfe_deskriptor As Boolean = True
                                ' Any unsupported type rejects the candidate at once.
                                For Each SA As String In liste_SA
                                    Select Case SA
                                        Case "GSV"
                                            If Not GPS_Antenne.KANN_GSV Then
                                                prüfe_deskriptor = False
                                                Exit For
                                            End If
                                        Case "GSA"
                                            If Not GPS_Antenne.KANN_GSA Then
                                                prüfe_deskriptor = False
                                                Exit For
                                            End If
                                        Case "GGA"
                                            If Not GPS_Antenne.KANN_GGA Then
                                                prüfe_deskriptor = False
                                                Exit For
                                            End If
                                        Case "GGQ"
                                            If Not GPS_Antenne.KANN_GGQ Then
                                                prüfe_deskriptor = False
                                                Exit For
                                            End If
                                        Case "RMC"
                                            If Not GPS_Antenne.KANN_RMC Then
                                                prüfe_deskriptor = False
                                                Exit For
                                            End If
                                        Case "LLQ"
                                            If Not GPS_Antenne.KANN_LLQ Then
                                                prüfe_deskriptor = False
                                                Exit For
                                            End If
                                        Case "GST"
                                            If Not GPS_Antenne.KANN_GST Then
                                                prüfe_deskriptor = False
                                                Exit For
                                            End If
                                    End Select
                                Next
                                ' Stops at the first receiver that supports all found types.
                                If prüfe_deskriptor Then Exit For

                            Next
                        Else
                            ' Without the file the test mode is switched off again and the
                            ' configured receiver is reactivated from the parameters.
                            Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Datei '" & Pfad_GPS_Datei & "' ist nicht vorhanden!")
                            Me._Daten_aus_Datei_Testmodus = False
                            GPS_Daten_werden_aus_Datei_eingelesen = False

                            If GPS_Antenne IsNot Nothing AndAlso GPS_Antenne.Antenne_verbunden Then Call GPS_Antenne.Antenne_trennen(False)
                            GPS_Antenne = Nothing
                            GPS_Antenne = myfrmParameter.GPS_Antenne_aktivieren(Parameter.GPS_Antennentyp, Parameter.GPS_Schnittstelle)

                        End If
                    Else
                        ' Switching off reconnects the configured receiver and closes the file
                        ' reader.
                        GPS_Antenne = Nothing
                        GPS_Antenne = myfrmParameter.GPS_Antenne_aktivieren(Parameter.GPS_Antennentyp, Parameter.GPS_Schnittstelle)

                        If Me._Daten_aus_Datei_StreamReader IsNot Nothing Then
                            Call Me._Daten_aus_Datei_StreamReader.Close()
                        End If
                        Me._Daten_aus_Datei_StreamReader = Nothing

                    End If
                End If
                ' After the choice the focus returns to the measure button.
                Me.cmdMessen_P2.SetFocus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fixed forward focus order. First page: S1, measure button, S2, height choice, OK, Cancel,
    ''' then S1 again. Second page: reference choice, the PNR button when visible, PNR field,
    ''' distance, then OK.
    ''' </summary>
    Private Sub nächstes_Control()
        If Me.cmdOK.Focused Then
            Me.cmdAbbrechen.Focus()
        ElseIf Me.cmdAbbrechen.Focused Then
            Me.DetailView_MideVo1.Focus()
            Me.txtStreckeS1.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtStreckeS1 Then
            Me.DetailView_MideVo1.Focus()
            Me.cmdMessen_P2.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.cmdMessen_P2 Then
            Me.txtStreckeS2.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtStreckeS2 Then
            Me.cmbHöhe.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.cmbHöhe Then
            Me.cmdOK.Focus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.cmbReferenz Then
            If Me.cmdReferenzPNR.Visible Then
                Me.cmdReferenzPNR.SetFocus()
            Else
                Me.txtStrecke.SetFocus()
            End If
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.cmdReferenzPNR Then
            Me.txtReferenzPNR.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtReferenzPNR Then
            Me.txtStrecke.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtStrecke Then
            Me.cmdOK.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Backward counterpart of nächstes_Control; from the distance it goes to the PNR field when
    ''' visible, otherwise to the reference choice.
    ''' </summary>
    Private Sub vorheriges_Control()
        If Me.cmdOK.Focused Then
            Me.cmbHöhe.SetFocus()
        ElseIf Me.cmdAbbrechen.Focused Then
            Me.cmdOK.Focus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtStreckeS1 Then
            Me.cmdAbbrechen.Focus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.cmdMessen_P2 Then
            Me.txtStreckeS1.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtStreckeS2 Then
            Me.cmdMessen_P2.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.cmbHöhe Then
            Me.txtStreckeS2.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.cmbReferenz Then
            Me.cmdAbbrechen.Focus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.cmdReferenzPNR Then
            Me.cmbReferenz.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtReferenzPNR Then
            Me.cmdReferenzPNR.SetFocus()
        ElseIf Me.DetailView_MideVo1.SelectedItem Is Me.txtStrecke Then
            If Me.txtReferenzPNR.Visible Then
                Me.txtReferenzPNR.SetFocus()
            Else
                Me.cmbReferenz.SetFocus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates the active page and only then sets DialogResult to OK; every failed check shows a
    ''' message and returns with DialogResult unchanged.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        If Me.DetailView_MideVo1.CurrentPageIndex = 0 Then
            'Schnittkoordinaten berechnen:

            If Me._GPS_Punkt2 Is Nothing OrElse (Me._GPS_Punkt2 IsNot Nothing AndAlso Me._GPS_Punkt2.Anzahl_der_Epochen <= 0) Then
                ' P2 counts as measured only with at least one epoch.
                Call Messagebox_mit_Standardbuttons_anzeigen("Bitte P2 messen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None)
                Exit Sub
            End If

            'Schnittkoordinaten müssen berechnet sein!
            If (Me._Berechnung Is Nothing) OrElse (Me._Berechnung IsNot Nothing AndAlso Me._Berechnung.Werte Is Nothing) Then
                ' The status of the failed intersection picks the message text; other statuses
                ' leave it empty.
                Dim fehlermeldung As String = ""
                If Not Me._Berechnung Is Nothing Then
                    Select Case Me._Berechnung.Status
                        Case Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt.InitCodes.BogenpunkteGleich
                            fehlermeldung = "Bogenpunkte sind identisch!"
                        Case Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt.InitCodes.KeinSchnittMöglich
                            fehlermeldung = "Kein Schnittpunkt!"
                        Case Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt.InitCodes.NurEinSchnittpunkt
                            fehlermeldung = "Es ergibt sich nur ein Schnittpunkt!"
                        Case Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt.InitCodes.SchleifenderSchnitt
                            fehlermeldung = "Schleifender Schnitt!"
                    End Select
                End If
                ' The text ends in "!" without a reason and in ":" followed by a blank line and
                ' the reason otherwise, e.g. "Berechnung nicht möglich:" then "Kein
                ' Schnittpunkt!".
                Call Messagebox_mit_Standardbuttons_anzeigen("Berechnung nicht möglich" & If(fehlermeldung = "", "!", ":") & Environment.NewLine & Environment.NewLine & fehlermeldung, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None)
                Exit Sub
            End If

            ' The height choice is stored so the next call of the constructor preselects it.
            Call RegWrite_MIDEVO("GPS_Bogenschnitt", "Höhenart", Me.cmbHöhe.SelectedIndex)

        Else

            ' Commits pending DetailView edits so the reference number and distance below are
            ' current.
            Call Aktualisiere_Detailview_Werte()

            ' With the reference-point option a resolved point with a position is required.
            If Me.cmbReferenz.SelectedIndex = 1 Then
                If Me._Referenzpunkt Is Nothing OrElse Me._Referenzpunkt_Lage Is Nothing Then
                    Call Messagebox_mit_Standardbuttons_anzeigen("Bitte einen gültigen Referenzpunkt angeben!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None)
                    Me.txtReferenzPNR.SetFocus()
                    Exit Sub
                End If
            End If
            ' A distance of 0 counts as not entered.
            If Me.txtStrecke.Value = 0 Then
                Call Messagebox_mit_Standardbuttons_anzeigen("Bitte die Strecke zum Zentrum angeben!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None)
                Me.txtStrecke.SetFocus()
                Exit Sub
            End If

            '+---------------------
            '| PNR von der Referenz speichern:

            If Me.cmbReferenz.SelectedIndex = 1 Then
                'Referenz soll ermittelt werden:
                Globale_Objekte.SQL_Datenbankzugriff.setParameter("GPS_ID_Referenzpunkt", Me.txtReferenzPNR.Text)
            Else
                ' Storing an empty number makes the constructor preselect the sun option next
                ' time.
                Globale_Objekte.SQL_Datenbankzugriff.setParameter("GPS_ID_Referenzpunkt", String.Empty)
            End If
        End If

        ' Stored for both pages and read back by the constructor.
        Call RegWrite_MIDEVO("GPS_Bogenschnitt", "Reiterkarte", Me.DetailView_MideVo1.CurrentPageIndex)

        ' The owner sees the result only through this public field.
        Me.DialogResult = Windows.Forms.DialogResult.OK


    End Sub

    ''' <summary>
    ''' On the first page an existing P2 measurement is only discarded after the user confirms with
    ''' OK; the second default button makes Cancel the preselected answer.
    ''' </summary>
    Private Sub cmdAbbrechen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click

        If Me.DetailView_MideVo1.CurrentPageIndex = 0 Then
            'Bei Schnittberechnung mit P1 / P2:
            If Me._GPS_Punkt2 IsNot Nothing AndAlso Me._GPS_Punkt2.Anzahl_der_Epochen > 0 Then
                'Ask -frage
                If Messagebox_mit_Standardbuttons_anzeigen("Bogenschnitt abbrechen und Messung von P2 verwerfen?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> MsgBoxResult.Ok Then
                    Exit Sub
                End If
            End If
        End If

        ' Reached on the second page, without a measured P2, or after confirmation.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    ''' <summary>
    ''' Setting this property also switches the UI and the receiver's tilt mode, so the field must
    ''' not be written directly.
    ''' </summary>
    Private Property Messung_läuft() As Boolean
        Get
            Return Me._Messung_läuft
        End Get
        Set(ByVal neuerWert As Boolean)
            Me._Messung_läuft = neuerWert
            ' Radii, OK, Cancel and the second page's tab are disabled while measuring so the
            ' result cannot change or be taken in mid-measurement.
            Me.txtStreckeS1.Enabled = (Not neuerWert)
            Me.txtStreckeS2.Enabled = (Not neuerWert)

            Me.cmdOK.Enabled = Not neuerWert
            Me.cmdAbbrechen.Enabled = Not neuerWert
            Me.DetailView_MideVo1.Pages(1).PagingItem.Enabled = Not neuerWert

            ' Refresh and DoEvents draw the new enabled states at once; DoEvents can also run
            ' queued timer ticks here.
            Call Me.DetailView_MideVo1.Refresh()
            System.Windows.Forms.Application.DoEvents()


            'Schrägmessung:
            If Not GPS_Antenne Is Nothing AndAlso GPS_Antenne.Verwendet_Schrägmessung Then
                ' Starting on a tilt receiver switches its static mode on with P1's antenna
                ' height; stopping switches it off with Double.MinValue.
                If _Messung_läuft Then
                    _Schrägmessung_durchgeführt = True
                    GPS_Antenne.StatischerModus(True, Me._GPS_Punkt1.Antennenhöhe)
                Else
                    GPS_Antenne.StatischerModus(False, Double.MinValue)
                End If
            Else
                ' Only reached when there is no receiver or it does not use tilt measurement, so
                ' the flag set at the start survives the stop.
                _Schrägmessung_durchgeführt = False
            End If

        End Set
    End Property

    ''' <summary>
    ''' Toggles the P2 measurement: a click while idle starts it, a click while running stops and
    ''' evaluates it. Esc, Messung_Verwerfen and the automatic epoch stop also call it while a
    ''' measurement runs.
    ''' </summary>
    Private Sub cmdMessen_P2_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdMessen_P2.Clicked

        Dim InitMessung As Boolean = Not Me.Messung_läuft 'Beim Start: True; Bei erneuter Notierung beim Messung läuft: False

        'Messung initialisieren
        If InitMessung = True Then
            ' A start clears all lists, counters and maxima and P2's old data, so nothing from an
            ' earlier measurement is evaluated.
            Me._Messung_letzter_GGA_Satz = Nothing
            Me._Messung_GGA.Clear()
            Me._Messung_LLQ.Clear()
            Me._Messung_GGQ.Clear()
            Me._Messung_GSA.Clear()
            Me._Messung_GST.Clear()
            Me._Messung_SV = 0
            Me._GPS_Punkt2.Messdaten.Clear()
            Me._Messung_max_KQ = 0
            Me._Messung_max_DOP = 0
            Me._Messung_max_Abweichung_Epochen = 0
            Me._Messung_letzte_BasisStation = ""
        Else
            'Messung stoppen und Daten auswerten...
            Me.Messung_läuft = False
        End If


        ' A start is refused when no valid sentence has arrived for six seconds; Messung_läuft
        ' stays False.
        If InitMessung = True AndAlso Me._GPS_Daten_Übertragung_aktiv = False Then
            Me.Messung_läuft = False
            Call Messagebox_mit_Standardbuttons_anzeigen("Keine aktuellen GPS-Daten vorhanden!" & Environment.NewLine & Environment.NewLine & "Bitte prüfen Sie, ob eine Verbindung zum Empfänger besteht.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None)
            Exit Sub
        End If

        ' The cache helper runs on both start and stop before the branch-specific work.
        Global.NorbeTia.GPS.Funktionen.Hole_letzte_GPS_Daten_aus_Cache(Me._GPS_Daten, 3, True)

        If InitMessung = True Then
            'Messung initialisieren
            Call Funktionen.GPS.Messungsverzögerung(Me.cmdMessen_P2)

            Call Sound_abspielen(Midevo_Sound.Messung_läuft)

            ' The number in brackets is the epoch count, which Daten_auswerten updates as GGA
            ' epochs arrive.
            Me.cmdMessen_P2.Text = "Stop (0)"
            Me.picMessungOK.Visible = False
            Me.itmSchnittwinkel.Text = "-"
            Me.itmSchnittwinkel.TextBackColor = Me.Farbe_OK

            Me.DetailView_MideVo1.SelectedItem = Me.cmdMessen_P2
            Me.DetailView_MideVo1.Focus()

            Me.cmdMessen_P2.SetFocus()

        Else
            'Messung beenden und auswerten:
            Call Sound_abspielen(Midevo_Sound.Messung_beendet)

            ' The stop path: Messung_läuft was already set False above, so no new epochs are added
            ' while the lists are evaluated.
            Me.cmdMessen_P2.Text = "P2 messen"

            '+-----------------------------
            '| Grenzwerte prüfen:

            Call GPS_Messdaten_auswerten(Me._Messung_GGQ, Me._Messung_GGA, Me._Messung_GSA, Me._Messung_LLQ, Me._Messung_GST)

            ' The check mark appears only when P2 ended up with epochs, i.e. not after choosing to
            ' discard.
            Me.picMessungOK.Visible = (Me._GPS_Punkt2 IsNot Nothing AndAlso Me._GPS_Punkt2.Anzahl_der_Epochen > 0)


            '+--------------------------
            'Schnitt berechnen:
            Call Me.Berechnen()

            ' A usable P2 moves on to its radius; otherwise the focus stays on the button for a
            ' new measurement.
            If Me.picMessungOK.Visible Then
                Me.DetailView_MideVo1.SelectedItem = Me.txtStreckeS2
                Me.DetailView_MideVo1.Focus()
                Me.txtStreckeS2.SetFocus()
            Else
                Me.DetailView_MideVo1.SelectedItem = Me.cmdMessen_P2
                Me.DetailView_MideVo1.Focus()
                Me.cmdMessen_P2.SetFocus()
            End If

        End If
        ' Forces the changed button text and icon to be drawn before the state switch below.
        Call Me.DetailView_MideVo1.Update()
        Call Me.DetailView_MideVo1.Refresh()
        Call Me.DetailView_MideVo1.Invalidate()
        System.Windows.Forms.Application.DoEvents()

        ' Running the setter last turns the start into a running measurement (inputs off, tilt
        ' mode on) and confirms the stop state after evaluation.
        Me.Messung_läuft = InitMessung

    End Sub

    ''' <summary>
    ''' Called when Vermerke_Messdaten stops the measurement. The lists are emptied first, so the
    ''' stop path that follows evaluates an empty series and P2 ends without a check mark.
    ''' </summary>
    Private Sub Messung_Verwerfen()
        Me._Messung_GGQ.Clear()
        Me._Messung_LLQ.Clear()
        Me._Messung_GGA.Clear()
        Me._Messung_GSA.Clear()
        Me._Messung_GST.Clear()
        Me._Messung_SV = 0

        '+------------------------------ 
        '| Alten Stand wiederherstellen:
        Call Me.cmdMessen_P2_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
        Me.cmdMessen_P2.SetFocus()
    End Sub


    ''' <summary>
    ''' The measured second point; its contents change with each measurement stop.
    ''' </summary>
    Public ReadOnly Property GPS_Punkt2() As GPS_Punkt
        Get
            Return Me._GPS_Punkt2
        End Get
    End Property

    ''' <summary>
    ''' P2's antenna height in meters for the evaluation; the control only stores it.
    ''' </summary>
    Public Property Antennenhöhe() As Double 'Anzeige bzw. Eingabe in Metern
        Get
            Return Me._Antennenhöhe
        End Get
        Set(ByVal Wert As Double)
            Me._Antennenhöhe = Wert
        End Set
    End Property

    ''' <summary>
    ''' The parameters are the same list objects as the _Messung_ fields, so clearing the fields on
    ''' discard also empties what is then turned into P2's properties.
    ''' </summary>
    Private Sub GPS_Messdaten_auswerten(ByVal Messdaten_GGQ As List(Of Global.NorbeTia.GPS.GPS_Datensatz), ByVal Messdaten_GGA As List(Of Global.NorbeTia.GPS.GPS_Datensatz), ByVal Messdaten_GSA As List(Of Global.NorbeTia.GPS.GPS_Datensatz), ByVal Messdaten_LLQ As List(Of Global.NorbeTia.GPS.GPS_Datensatz), ByVal Messdaten_GST As List(Of Global.NorbeTia.GPS.GPS_Datensatz))
        '+------------------------------
        '| GPS-Punkt aus der Messreihe erstellen und Grenzwerte der Fehlertoleranz prüfen.
        '| Sind die Grenzwerte größer, als die Parameter nach Projekteinstellung zulassen, dann bekommt der Benutzer die Chance, die Messwerte trotzdem zu akzeptieren bzw. zu verwerfen.

        Me._GPS_Punkt2.Messdaten.Clear()

        ' Limits are checked only if at least one GGA epoch was recorded.
        If Messdaten_GGA.Count > 0 Then
            '+------------------------------
            '| Grenzwerte prüfen:
            Dim strMeldung As String = ""
            Dim mbResult As MsgBoxResult
            ' Each exceeded limit adds a paragraph, e.g. a maximum KQ of 0.045 against a limit of
            ' 0.030 reads "KQ: 0.045 m > Grenzwert: 0.030 m".
            If _Messung_max_KQ > _GPS_KQ_Grenzwert Then strMeldung = "Grenzwert für KQ wurde überschritten (KQ: " & _Messung_max_KQ.ToString("0.000") & " m > Grenzwert: " & _GPS_KQ_Grenzwert.ToString("0.000") & " m)!"
            If _Messung_max_DOP > _GPS_DOP_Grenzwert Then
                If strMeldung <> "" Then strMeldung &= Environment.NewLine & Environment.NewLine
                strMeldung &= "Grenzwert für DOP wurde überschritten (DOP: " & _Messung_max_DOP.ToString("0.0") & " > Grenzwert: " & _GPS_DOP_Grenzwert.ToString("0.0") & ")!"
            End If
            If _Messung_max_Abweichung_Epochen > _GPS_Epochen_Grenzwert Then
                If strMeldung <> "" Then strMeldung &= Environment.NewLine & Environment.NewLine
                strMeldung &= "Grenzwert für die max. Abweichung zwischen den Epochen wurde überschritten (" & _Messung_max_Abweichung_Epochen.ToString("0.000") & " m > Grenzwert: " & _GPS_Epochen_Grenzwert.ToString("0.000") & " m)!"
            End If
            'Nachricht anzeigen:
            If strMeldung <> "" Then
                strMeldung &= Environment.NewLine & Environment.NewLine & "Messung verwerfen?"
                ' No is the preselected answer, so accepting the measurement despite the exceeded
                ' limits is the default.
                mbResult = Messagebox_mit_Standardbuttons_anzeigen(strMeldung, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                ' Yes empties the lists and P2's coordinates, so P2 ends with no epochs and no
                ' intersection is possible.
                If mbResult = MsgBoxResult.Yes Then
                    'Messung verwerfen:
                    Me._Messung_GGQ.Clear()
                    Me._Messung_LLQ.Clear()
                    Me._Messung_GGA.Clear()
                    Me._Messung_GSA.Clear()
                    Me._Messung_GST.Clear()
                    Me._Messung_SV = 0
                    Me._GPS_Punkt2.Y_Koordinate = Nothing
                    Me._GPS_Punkt2.X_Koordinate = Nothing
                    Me._GPS_Punkt2.Z_Koordinate = Nothing
                    Me.cmdMessen_P2.SetFocus()
                Else
                    ' No keeps the data; the maxima are zeroed so the same warning is not raised
                    ' again.
                    Me._Messung_max_KQ = 0
                    Me._Messung_max_DOP = 0
                    Me._Messung_max_Abweichung_Epochen = 0
                End If
            End If
        End If

        '+----------------------
        '| Punkteigenschaften neu zuweisen:
        Call Funktionen.GPS.GPS_Messdaten_zu_Punkteigenschaften(Me._GPS_Punkt2, Messdaten_GGQ, Messdaten_GGA, Messdaten_GSA, Messdaten_LLQ, Messdaten_GST, Me._Messung_SV, Me.Antennenhöhe, 0)

        ' With tilt measurement P1's antenna height is added to both P2 heights after the
        ' properties are assigned, so reassigning them would lose the correction.
        If Me._Schrägmessung_durchgeführt Then
            '+----------------------
            '| Die Antennenhöhe zur Ursprungsbasis in die Z-Koordinaten umbuchen
            Me._GPS_Punkt2.Z_Koordinate += Me._GPS_Punkt1.Antennenhöhe
            Me._GPS_Punkt2.Z_Koordinate_GPS += Me._GPS_Punkt1.Antennenhöhe


        End If

    End Sub


    ''' <summary>
    ''' The timer is stopped while the tick runs, because the work below can call DoEvents and would
    ''' otherwise let further ticks run inside this one.
    ''' </summary>
    Private Sub tmr_GPS_Daten_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmr_GPS_Daten.Tick

        Me.tmr_GPS_Daten.Enabled = False

        If Not Me._Speicher_aufräumen.IsRunning Then Me._Speicher_aufräumen.Start()
        ' Every 60 seconds the cache helper and the garbage collection run once, then the
        ' stopwatch starts counting again.
        If _Speicher_aufräumen.ElapsedMilliseconds >= ctrlGPS_Bogenschnitt._Speicher_aufräumen_Intervall Then
            Call Me._Speicher_aufräumen.Reset()
            Call Global.NorbeTia.GPS.Funktionen.Hole_letzte_GPS_Daten_aus_Cache(Me._GPS_Daten, 3, True)
            Call Funktionen.GC_Release(50, 50)
        End If

        ' Reads and evaluates the next data batch and refreshes the status icons.
        Call Me.GPS_NMEA_Daten_holen()

        ' Re-enabled only after all work of this tick is done.
        Me.tmr_GPS_Daten.Enabled = True
    End Sub

    ''' <summary>
    ''' Any exception here is caught and dropped, so the tick handler still re-enables the timer.
    ''' </summary>
    Private Sub GPS_NMEA_Daten_holen()
        Try
            ' Test mode needs an open reader; without one only the status is refreshed.
            If Me._Daten_aus_Datei_Testmodus Then
                'TESTMODUS - Daten aus Datei einlesen:
                If Me._Daten_aus_Datei_StreamReader IsNot Nothing Then
                    ' At the end of the file the stream is rewound, so the file is replayed from
                    ' its first line.
                    If Me._Daten_aus_Datei_StreamReader.EndOfStream Then
                        'am Anfang weitermachen:
                        Me._Daten_aus_Datei_StreamReader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
                    End If
                    '8 Datenstream-Zeilen auf einmal einlesen:
                    Dim _Messdaten_TESTMODUS As New List(Of String)
                    ' Reads at most eight lines per tick, fewer if the file ends first.
                    For z As Integer = 1 To 8
                        If Not Me._Daten_aus_Datei_StreamReader.EndOfStream Then
                            _Messdaten_TESTMODUS.Add(Me._Daten_aus_Datei_StreamReader.ReadLine())
                        End If
                    Next
                    For index As Integer = 0 To _Messdaten_TESTMODUS.Count - 1
                        ' Text before a "$" that is not at the line's start is removed so the
                        ' sentence parser gets a clean line.
                        If _Messdaten_TESTMODUS(index).IndexOf("$") >= 1 Then
                            'Überflüssige Zeichen vorneweg entfernen:
                            _Messdaten_TESTMODUS(index) = _Messdaten_TESTMODUS(index).Substring(_Messdaten_TESTMODUS(index).IndexOf("$")).Trim
                        End If
                    Next


                    Daten_auswerten(_Messdaten_TESTMODUS)

                End If
                Call Me.GPS_Status_anzeigen()
            Else
                ' Without a receiver object nothing is read, but the status is still refreshed and
                ' shows no connection.
                If Not GPS_Antenne Is Nothing Then
                    Daten_auswerten(GPS_Antenne.Hole_NMEA_Daten())
                End If
                Call Me.GPS_Status_anzeigen()
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Parses each non-blank line into a sentence object, caches the valid ones, updates the
    ''' transmission flag, and while measuring passes the new data on to the measurement.
    ''' </summary>
    Private Sub Daten_auswerten(ByVal Datensätze As List(Of String))

        Dim neue_Datensätze As Boolean
        For index As Integer = 0 To Datensätze.Count - 1
            ' Blank lines and sentences the parser rejects are dropped without notice.
            If Datensätze(index).Trim <> "" Then
                Dim NMEA_Datensatz As New Global.NorbeTia.GPS.GPS_Datensatz(Datensätze(index), True)
                If NMEA_Datensatz.Datensatz_ok Then
                    neue_Datensätze = True
                    Call Me._GPS_Daten.Add(NMEA_Datensatz)
                End If
            End If
        Next
        ' The given list is emptied after parsing.
        Call Datensätze.Clear()
        Call Datensätze.TrimExcess()

        ' A valid sentence renews the time stamp; without one the flag drops once six seconds have
        ' passed, e.g. last data at 10:00:00 makes the flag False from 10:00:06.
        If neue_Datensätze Then
            Me._GPS_Daten_Übertragung_zuletzt = Now
            Me._GPS_Daten_Übertragung_aktiv = True
        ElseIf DateDiff(DateInterval.Second, Me._GPS_Daten_Übertragung_zuletzt.AddSeconds(6), Now) >= 0 Then
            Me._GPS_Daten_Übertragung_aktiv = False
        End If


        ' The measurement is only fed while it runs and only with a batch that brought new
        ' sentences.
        If Me.Messung_läuft Then
            '++++++++++++++++++++++++++++++
            '| Datenstreams für die Messung einlesen:
            If neue_Datensätze Then
                ' A False result means the measurement had to stop, so it is discarded and nothing
                ' else is done in this call.
                If Not Funktionen.GPS.Vermerke_Messdaten(Me._GPS_Daten, Me._Messung_GGQ, Me._Messung_LLQ, Me._Messung_GGA, Me._Messung_GSA, Me._Messung_GST, _
                                                          Me._Messung_letzter_GGQ_Satz, Me._Messung_letzter_LLQ_Satz, Me._Messung_letzter_GGA_Satz, Me._Messung_letzter_GSA_Satz, Me._Messung_letzter_GST_Satz, _
                                                          Me._Messung_letzte_BasisStation, Me._Messung_SV, Me._GPS_KQ_prüfen_DB, Me._GPS_DOP_prüfen_DB, _
                                                          Me._Messung_max_KQ, Me._Messung_max_DOP, Not Me._Daten_aus_Datei_Testmodus, Me._Messung_max_Abweichung_Epochen, Double.MinValue, 0) Then
                    'Messung musste gestoppt werden!
                    Me.Messung_Verwerfen()
                    Exit Sub
                Else
                    ' The epoch count is the number of GGA entries.
                    Dim Anzahl_gemessener_Epochen As Integer = Me._Messung_GGA.Count
                    ' With automatic stopping enabled and a limit of, say, 10 epochs, the tenth
                    ' GGA epoch stops and evaluates the measurement as a button click would.
                    Me.cmdMessen_P2.Text = "Stop (" & Anzahl_gemessener_Epochen & ")"

                    'Abbruchkriterium erreicht?
                    If Parameter.GPS_Messung_beenden AndAlso Anzahl_gemessener_Epochen >= Parameter.GPS_Messung_beenden_Epochen Then
                        'Messung beenden und auswerten:
                        Call Me.cmdMessen_P2_Clicked(Nothing, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Derives satellite count, DOP, accuracy class and connection states from the newest cached
    ''' epoch and redraws only what changed since the last call.
    ''' </summary>
    Private Sub GPS_Status_anzeigen()

        Dim GPS_Epoche As Global.NorbeTia.GPS.GPS_Epoche = Nothing
        ' Without active transmission there is no epoch, and every value below falls back to "no
        ' data".
        If Me._GPS_Daten_Übertragung_aktiv Then
            GPS_Epoche = Global.NorbeTia.GPS.Funktionen.Hole_aktuellste_Epoche_aus_Cache(Me._GPS_Daten)
        End If
        'Wenn die GPS-Daten zu alt sind, wird GPS_Epoche auf Nothing gesetzt:
        If Not GPS_Epoche Is Nothing AndAlso GPS_Epoche.GSA.Count > 0 Then
            ' An epoch whose first GSA time stamp is more than 15 seconds old is treated as no
            ' data.
            If DateDiff(DateInterval.Second, GPS_Epoche.GSA(0).Datum_und_Uhrzeit.AddSeconds(15), Now) > 0 Then
                'Wenn der letzte Wert unter 15 Sekunden alt ist, soll trotzdem noch alles grün sein...
                'dann sind die Daten alt genug!
                GPS_Epoche = Nothing
            End If
        End If


        '+-----------------------------------------------
        '| Satelliten:
        Dim Anzahl_Satelliten_Gesamt As Integer
        Dim Anzahl_Satelliten_GPS As Integer
        If Not GPS_Epoche Is Nothing Then
            ' Counts each satellite number once across all GSA sentences of the epoch; only
            ' Galileo and GPS kinds add to the total, although other kinds still enter the list.
            If GPS_Epoche.GSA.Count > 0 Then
                Dim Liste_verwendeter_Satelliten As New List(Of Integer) 'zur Identifizierung der doppelten Nennungen in GSA
                For MeldeIndex As Integer = 0 To GPS_Epoche.GSA.Count - 1
                    For Satelliten_index As Integer = 0 To GPS_Epoche.GSA(MeldeIndex).Daten_GSA.verwendete_Satelliten.Count - 1
                        With GPS_Epoche.GSA(MeldeIndex).Daten_GSA.verwendete_Satelliten(Satelliten_index)
                            If Not Liste_verwendeter_Satelliten.Contains(.Satelliten_Nummer) Then
                                'Neuer Satellit
                                Select Case GPS_Epoche.GSA(MeldeIndex).Daten_GSA.verwendete_Satelliten(Satelliten_index).Satelliten_Art
                                    Case Global.NorbeTia.GPS.GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.Galileo
                                        Anzahl_Satelliten_Gesamt += 1 'Galileo
                                    Case Global.NorbeTia.GPS.GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GPS
                                        Anzahl_Satelliten_Gesamt += 1 'GPS
                                        Anzahl_Satelliten_GPS += 1 'GPS
                                End Select
                                Call Liste_verwendeter_Satelliten.Add(.Satelliten_Nummer)
                            End If
                        End With
                    Next
                Next
            Else
                ' An epoch without GSA keeps the last total, which is -1 before anything was shown
                ' and then gives a gray fix.
                Anzahl_Satelliten_Gesamt = Me._letzte_Anzahl_Satelliten_Gesamt
            End If
        Else
            'Daten sind zu alt:
            Anzahl_Satelliten_Gesamt = 0
            ' Stale or missing data shows zero satellites.
            Anzahl_Satelliten_GPS = 0
        End If
        ' The first call always draws, since _GPS_Status_Ausgangswerte_angezeigt starts False.
        If Me._letzte_Anzahl_Satelliten_Gesamt <> Anzahl_Satelliten_Gesamt OrElse Not Me._GPS_Status_Ausgangswerte_angezeigt Then Call Me.Zeige_Satelliten_Summe(Anzahl_Satelliten_Gesamt)


        '+-------------------------------------------
        '| DOP-Wert:
        'DOP suchen:
        Dim DOP_Wert As Double = -1
        ' The largest HDOP or PDOP among the epoch's GSA sentences is shown, per the project
        ' setting.
        If Not GPS_Epoche Is Nothing AndAlso GPS_Epoche.GSA.Count > 0 Then
            For MeldeIndex As Integer = 0 To GPS_Epoche.GSA.Count - 1
                Select Case Me._GPS_DOP_prüfen_DB
                    Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.HDOP
                        Dim HDOP As Double = GPS_Epoche.GSA(MeldeIndex).Daten_GSA.HDOP
                        If DOP_Wert < HDOP Then
                            DOP_Wert = HDOP
                        End If
                    Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.PDOP
                        Dim PDOP As Double = GPS_Epoche.GSA(MeldeIndex).Daten_GSA.PDOP
                        If DOP_Wert < PDOP Then
                            DOP_Wert = PDOP
                        End If
                End Select
            Next
        End If
        ' No DOP value, or one of 0, shows "-".
        If DOP_Wert <= 0 Then 'Keine DOP-Daten gefunden
            Me.txtDOP.Value = "-"
        Else
            Me.txtDOP.Value = DOP_Wert.ToString("0.0")
        End If


        '+-----------------------------------------------
        '| FIX: (KQ 2D oder 3D von GST, GGQ oder LLQ)
        Dim Anzahl_Satelliten_FIX As Integer '0 = Rot; 1 = Gelb; 2 = Grün; 3 = grau
        ' MaxValue marks "no accuracy value found"; it then falls into the red class and shows
        ' "-".
        Dim Fehler2D3D As Double = Double.MaxValue
        ' Accuracy comes from GST first, then GGQ, then LLQ; with no satellites the fix is gray
        ' (3).
        If Anzahl_Satelliten_Gesamt > 0 Then
            If Not GPS_Epoche Is Nothing Then
                If Not GPS_Epoche.GST Is Nothing Then
                    '+------------------------------------------------------
                    '| 2D oder 3D von GST:
                    Select Case Me._GPS_KQ_prüfen_DB
                        Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
                            Fehler2D3D = GPS_Epoche.GST.Daten_GST.zweiDimensionaleGenauigkeit

                        Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
                            Fehler2D3D = GPS_Epoche.GST.Daten_GST.dreiDimensionaleGenauigkeit

                    End Select
                ElseIf Not GPS_Epoche.GGQ Is Nothing Then
                    '+------------------------------------------------------
                    '| 2D oder 3D von GGQ:
                    Select Case Me._GPS_KQ_prüfen_DB
                        Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
                            Fehler2D3D = GPS_Epoche.GGQ.Daten_GGQ.Koordinatenqualität_in_Meter_2D
                        Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
                            Fehler2D3D = GPS_Epoche.GGQ.Daten_GGQ.Koordinatenqualität_in_Meter
                    End Select

                ElseIf Not GPS_Epoche.LLQ Is Nothing Then
                    '+------------------------------------------------------
                    '| 2D oder 3D von LLQ:
                    ' KQ-Maße von LLQ sind nicht anders interpretierbar.
                    Select Case Me._GPS_KQ_prüfen_DB
                        Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
                            Fehler2D3D = GPS_Epoche.LLQ.Daten_LLQ.Koordinatenqualität_in_Meter
                        Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
                            Fehler2D3D = GPS_Epoche.LLQ.Daten_LLQ.Koordinatenqualität_in_Meter
                    End Select
                End If
            End If

            'Bewertung der erhaltenen Daten:
            '-----------------------------------------
            If Fehler2D3D <= Me._GPS_KQ_Grenzwert Then
                ' A value within the KQ limit is green (2), below 5 m yellow (1), anything else
                ' red (0); e.g. with a 0.03 m limit, 0.02 m is green, 1.2 m yellow and 7 m red.
                Anzahl_Satelliten_FIX = 2
            ElseIf Fehler2D3D < 5 Then
                Anzahl_Satelliten_FIX = 1
            Else
                Anzahl_Satelliten_FIX = 0
            End If
            If Fehler2D3D = Double.MaxValue Then
                Me.txtKQ_2D_3D.Value = "-"
            Else
                Me.txtKQ_2D_3D.Value = Fehler2D3D.ToString("0.000")
            End If
        Else
            Anzahl_Satelliten_FIX = 3
            Me.txtKQ_2D_3D.Value = "-"
        End If

        ' The fix icon is redrawn only on a change or on the first call.
        If Me._letzter_Fix_Status <> Anzahl_Satelliten_FIX OrElse Not Me._GPS_Status_Ausgangswerte_angezeigt Then Call Me.Zeige_Fix_Status(Anzahl_Satelliten_FIX)

        '+----------------
        '| Antennen_Status:
        If Not GPS_Antenne Is Nothing Then
            ' The antenna counts as working when connected, or in test mode, and the newest GGA
            ' latitude is not "0".
            If GPS_Antenne.Antenne_verbunden OrElse Me._Daten_aus_Datei_Testmodus Then
                If Not GPS_Epoche Is Nothing AndAlso Not GPS_Epoche.GGA Is Nothing AndAlso GPS_Epoche.GGA.Daten_GGA.Breite <> "0" Then
                    Call Me.Zeige_Verbindung_Antenne(True)
                Else
                    Call Me.Zeige_Verbindung_Antenne(False)
                End If
            Else
                Call Me.Zeige_Verbindung_Antenne(False)
            End If

            ' The correction-data icon is green only with corrections connected (or test mode) and
            ' a green fix.
            If GPS_Antenne.Echtzeitkorrekturen_verbunden OrElse Me._Daten_aus_Datei_Testmodus Then
                Call Me.Zeige_Verbindung_Daten((Anzahl_Satelliten_FIX = 2))
            Else
                Call Me.Zeige_Verbindung_Daten(False)
            End If
        Else
            Call Me.Zeige_Verbindung_Antenne(False)
            Call Me.Zeige_Verbindung_Daten(False)
        End If

        ' The DetailView is invalidated only when a tracked state differs from the last call or
        ' nothing has been shown yet.
        If Not (Me._GPS_Status_Ausgangswerte_angezeigt AndAlso Me._letzte_Anzahl_Satelliten_Gesamt = Anzahl_Satelliten_Gesamt AndAlso Me._letzter_Fix_Status = Anzahl_Satelliten_FIX AndAlso _
                           ((Not GPS_Antenne Is Nothing AndAlso Me._letzter_Antennen_Status = GPS_Antenne.Antenne_verbunden) OrElse (GPS_Antenne Is Nothing)) AndAlso _
           ((Not GPS_Antenne Is Nothing AndAlso Me._letzter_Daten_Status = (GPS_Antenne.Echtzeitkorrekturen_verbunden AndAlso Anzahl_Satelliten_FIX = 2)) OrElse (GPS_Antenne Is Nothing))) Then
            'Nur bei Änderung diese Controls neu anzeigen:
            Call Me.DetailView_MideVo1.Invalidate()
        End If

        ' These values are what the next call compares against.
        Me._letzte_Anzahl_Satelliten_Gesamt = Anzahl_Satelliten_Gesamt
        Me._letzter_Fix_Status = Anzahl_Satelliten_FIX
        If Not GPS_Antenne Is Nothing Then
            Me._letzter_Antennen_Status = GPS_Antenne.Antenne_verbunden
            Me._letzter_Daten_Status = (GPS_Antenne.Echtzeitkorrekturen_verbunden AndAlso Anzahl_Satelliten_FIX = 2)
        Else
            Me._letzter_Antennen_Status = False
            Me._letzter_Daten_Status = False
        End If

        ' From now on redraws happen only on changes.
        Me._GPS_Status_Ausgangswerte_angezeigt = True

    End Sub

    ''' <summary>
    ''' Maps the fix class 0 to 2 to the image with the same index and anything else to image 3;
    ''' unscaled screens use the normal list, scaled ones the 64 list.
    ''' </summary>
    Private Sub Zeige_Fix_Status(ByVal Fix As Integer)
        If Skalierungsfaktor_X = 1.0 Then
            Select Case Fix
                Case 0
                    Me.ItemPic_Fix.Image = Me._GPS_Form.ImageList_FixStatus.Images(0)
                Case 1
                    Me.ItemPic_Fix.Image = Me._GPS_Form.ImageList_FixStatus.Images(1)
                Case 2
                    Me.ItemPic_Fix.Image = Me._GPS_Form.ImageList_FixStatus.Images(2)
                Case Else
                    Me.ItemPic_Fix.Image = Me._GPS_Form.ImageList_FixStatus.Images(3)
            End Select
        Else
            Select Case Fix
                Case 0
                    Me.ItemPic_Fix.Image = Me._GPS_Form.ImageList_FixStatus64.Images(0)
                Case 1
                    Me.ItemPic_Fix.Image = Me._GPS_Form.ImageList_FixStatus64.Images(1)
                Case 2
                    Me.ItemPic_Fix.Image = Me._GPS_Form.ImageList_FixStatus64.Images(2)
                Case Else
                    Me.ItemPic_Fix.Image = Me._GPS_Form.ImageList_FixStatus64.Images(3)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The satellite count is the image index, clamped to the list: negative counts show image 0
    ''' and large ones the last image, e.g. 20 satellites with 13 images shows image 12.
    ''' </summary>
    Private Sub Zeige_Satelliten_Summe(ByVal Anzahl As Integer)
        If Skalierungsfaktor_X = 1.0 Then
            If Anzahl < 0 Then
                Me.ItemPic_Satelliten_Summe.Image = Me._GPS_Form.ImageList_Sat_S.Images(0)
            ElseIf Anzahl < Me._GPS_Form.ImageList_Sat_S.Images.Count Then
                Me.ItemPic_Satelliten_Summe.Image = Me._GPS_Form.ImageList_Sat_S.Images(Anzahl)
            Else
                Me.ItemPic_Satelliten_Summe.Image = Me._GPS_Form.ImageList_Sat_S.Images(Me._GPS_Form.ImageList_Sat_S.Images.Count - 1)
            End If
        Else
            If Anzahl < 0 Then
                Me.ItemPic_Satelliten_Summe.Image = Me._GPS_Form.ImageList_Sat_S64.Images(0)
            ElseIf Anzahl < Me._GPS_Form.ImageList_Sat_S.Images.Count Then
                Me.ItemPic_Satelliten_Summe.Image = Me._GPS_Form.ImageList_Sat_S64.Images(Anzahl)
            Else
                Me.ItemPic_Satelliten_Summe.Image = Me._GPS_Form.ImageList_Sat_S64.Images(Me._GPS_Form.ImageList_Sat_S.Images.Count - 1)
            End If
        End If
        ' The second page shows the same image.
        Me.ItemPic_Satelliten_Summe2.Image = Me.ItemPic_Satelliten_Summe.Image
    End Sub

    ''' <summary>
    ''' Images 0 and 1 show connected and not connected; the copy on the second page gets the same
    ''' image.
    ''' </summary>
    Private Sub Zeige_Verbindung_Antenne(ByVal Verbunden As Boolean)
        If Skalierungsfaktor_X = 1.0 Then
            If Verbunden Then
                Me.ItemPic_Antennenstatus.Image = Me._GPS_Form.ImageList_Verbindung.Images(0)
            Else
                Me.ItemPic_Antennenstatus.Image = Me._GPS_Form.ImageList_Verbindung.Images(1)
            End If
        Else
            If Verbunden Then
                Me.ItemPic_Antennenstatus.Image = Me._GPS_Form.ImageList_Verbindung32.Images(0)
            Else
                Me.ItemPic_Antennenstatus.Image = Me._GPS_Form.ImageList_Verbindung32.Images(1)
            End If
        End If
        Me.ItemPic_Antennenstatus2.Image = Me.ItemPic_Antennenstatus.Image
    End Sub

    ''' <summary>
    ''' Uses images 2 and 3 of the same lists for the correction-data state and mirrors it to the
    ''' second page.
    ''' </summary>
    Private Sub Zeige_Verbindung_Daten(ByVal Verbunden As Boolean)
        If Skalierungsfaktor_X = 1.0 Then
            If Verbunden Then
                Me.ItemPic_Datenstatus.Image = Me._GPS_Form.ImageList_Verbindung.Images(2)
            Else
                Me.ItemPic_Datenstatus.Image = Me._GPS_Form.ImageList_Verbindung.Images(3)
            End If
        Else
            If Verbunden Then
                Me.ItemPic_Datenstatus.Image = Me._GPS_Form.ImageList_Verbindung32.Images(2)
            Else
                Me.ItemPic_Datenstatus.Image = Me._GPS_Form.ImageList_Verbindung32.Images(3)
            End If
        End If
        Me.ItemPic_Datenstatus2.Image = Me.ItemPic_Datenstatus.Image
    End Sub


#Region " Schließen und Aufräumen "

    ''' <summary>
    ''' Stops both timers before anything is released, so no tick touches the reader or the cache
    ''' afterwards.
    ''' </summary>
    Public Sub Schließen_und_Aufräumen()

        'TESTMODUS:
        Me.tmr_GPS_Daten.Enabled = False
        Me.tmrUhrzeit.Enabled = False
        Me._Daten_aus_Datei_Testmodus = False
        If Me._Daten_aus_Datei_StreamReader IsNot Nothing Then
            Call Me._Daten_aus_Datei_StreamReader.Close()
            Me._Daten_aus_Datei_StreamReader = Nothing
        End If

        'Speicher freigeben:
        Me._GPS_Daten.Clear()
        Me._GPS_Daten.TrimExcess()
        ' After this the cache is Nothing, so Daten_auswerten and the sun branches would fail if
        ' they ran again.
        Me._GPS_Daten = Nothing
        Call Funktionen.GC_Release(50, 50)

    End Sub

#End Region


    ''' <summary>
    ''' First page: computes the arc intersection and shows its angle or the reason it failed.
    ''' Second page: shows the bearing towards the sun or towards the reference point.
    ''' </summary>
    Private Sub Berechnen()

        ' Prevents nested runs triggered by Changed events.
        If Me._Berechnung_Läuft = True Then Exit Sub

        If Me.DetailView_MideVo1.CurrentPageIndex = 0 Then
            'Schnitt:

            If Me._GPS_Punkt1 IsNot Nothing AndAlso Me._GPS_Punkt2 IsNot Nothing AndAlso _
                Me._GPS_Punkt1.Anzahl_der_Epochen > 0 AndAlso Me._GPS_Punkt2.Anzahl_der_Epochen > 0 Then

                ' Both points need at least one epoch; otherwise the angle line shows "-".
                Me._Berechnung_Läuft = True
                ' A new object each time, so a failed run never leaves old coordinates in
                ' _Berechnung.
                Me._Berechnung = New Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt
                ' Arc centers are P1 and P2 at their GPS coordinates, passed in Y, X, Z order.
                Me._Berechnung.MP1 = New Global.NorbeTia.Formeln.Ortho(Me._GPS_Punkt1.Y_Koordinate_GPS, Me._GPS_Punkt1.X_Koordinate_GPS, Me._GPS_Punkt1.Z_Koordinate_GPS)
                Me._Berechnung.MP2 = New Global.NorbeTia.Formeln.Ortho(Me._GPS_Punkt2.Y_Koordinate_GPS, Me._GPS_Punkt2.X_Koordinate_GPS, Me._GPS_Punkt2.Z_Koordinate_GPS)

                Dim DeltaY, DeltaX As Double
                DeltaY = 0
                DeltaX = 0
                Call Richtungswinkel(DeltaY, DeltaX, Me._Berechnung.MP1, Me._Berechnung.MP2, False)

                '++++++++++++++++++++
                'Berechnen:

                Me._Berechnung.R1 = Me.txtStreckeS1.Value
                Me._Berechnung.R2 = Me.txtStreckeS2.Value
                ' The radii are the typed distances S1 and S2; Init must run before Rechnen.
                Me._Berechnung.Init()
                Me._Berechnung.Rechnen()
                ' OK statuses show the angle rounded to a whole number; the four failure statuses
                ' show their reason in pink. Any other status leaves the previous text.
                Select Case Me._Berechnung.Status
                    Case Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt.InitCodes.OK, Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt.InitCodes.OKMitHinweis
                        'OK!
                        Me.itmSchnittwinkel.Text = Global.NorbeTia.Basis.Funktionen.Runden(Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(Me._Berechnung.SchnittWinkel), 0) & " Gon"
                        Me.itmSchnittwinkel.TextBackColor = Me.Farbe_OK
                    Case Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt.InitCodes.BogenpunkteGleich
                        Me.itmSchnittwinkel.Text = "P1/P2 identisch!"
                        Me.itmSchnittwinkel.TextBackColor = Me.Farbe_Fehler
                    Case Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt.InitCodes.KeinSchnittMöglich
                        Me.itmSchnittwinkel.Text = "kein Schnitt möglich!"
                        Me.itmSchnittwinkel.TextBackColor = Me.Farbe_Fehler
                    Case Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt.InitCodes.NurEinSchnittpunkt
                        Me.itmSchnittwinkel.Text = "nur ein Schnittpunkt!"
                        Me.itmSchnittwinkel.TextBackColor = Me.Farbe_Fehler
                    Case Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt.InitCodes.SchleifenderSchnitt
                        Me.itmSchnittwinkel.Text = "schleifender Schnitt!"
                        Me.itmSchnittwinkel.TextBackColor = Me.Farbe_Fehler
                End Select

            Else
                Me.itmSchnittwinkel.Text = "-"
                Me.itmSchnittwinkel.TextBackColor = Me.Farbe_OK
            End If

        Else
            'Sonnen-/Punkt-Referenz:

            If Me.cmbReferenz.SelectedIndex = 0 Then

                Dim Richtungswinkel_Sonne_zu_GPS As Double
                ' The sun bearing needs P1's GPS coordinates and, when a GGA sentence is cached,
                ' its latitude and longitude.
                Dim Punkt_oder_Sonne As New frmGPS_Messung.PNR_gemittelte_Koordinaten
                Punkt_oder_Sonne.X = Me._GPS_Punkt1.X_Koordinate_GPS
                Punkt_oder_Sonne.Y = Me._GPS_Punkt1.Y_Koordinate_GPS
                Punkt_oder_Sonne.Z = Me._GPS_Punkt1.Z_Koordinate_GPS

                '+-----------------------------------------------------------------
                '| GGA holen:
                Dim GGA_ReferenzrichtungOLD As Global.NorbeTia.GPS.GPS_Datensatz = Global.NorbeTia.GPS.Funktionen.Hole_aktuellsten_Satz_aus_Cache(Me._GPS_Daten, Global.NorbeTia.GPS.GPS_Datensatz.mögliche_Arten.GGA_GPS_Positionsdaten)
                If Not GGA_ReferenzrichtungOLD Is Nothing Then
                    ' NMEA GGA gives latitude as ddmm.mmmm (kept with a comma). It is converted to
                    ' decimal degrees, e.g. 4807,038 (48° 07.038') becomes 48.1173.
                    Punkt_oder_Sonne.GGA_Breite = Global.NorbeTia.GPS.Funktionen.Breite_ToDouble(GGA_ReferenzrichtungOLD.Daten_GGA.Breite)
                    Punkt_oder_Sonne.GGA_Länge = Global.NorbeTia.GPS.Funktionen.Länge_ToDouble(GGA_ReferenzrichtungOLD.Daten_GGA.Länge)
                End If
                '+--------------------------------------------------
                Richtungswinkel_Sonne_zu_GPS = Funktionen.GPS.Absteckung_Sonnenwinkel(Punkt_oder_Sonne)

                ' Shown with up to four decimals.
                Me.itmWinkel.Text = Richtungswinkel_Sonne_zu_GPS.ToString("0.####")

            Else
                ' Without a resolved reference point the angle line shows "-".
                If Not Me._Referenzpunkt_Lage Is Nothing Then
                    Dim Richtungswinkel_Punkt_gemessen, Richtungswinkel_Punkt_gemessen_alt_Gon As Double

                    ' Bearing from P1 to the reference position; the second output is in radians
                    ' and is converted below.
                    Call Richtungswinkel(Richtungswinkel_Punkt_gemessen_alt_Gon, Richtungswinkel_Punkt_gemessen, Me._GPS_Punkt1.Y_Koordinate_GPS, Me._GPS_Punkt1.X_Koordinate_GPS, Me._Referenzpunkt_Lage.Y, Me._Referenzpunkt_Lage.X, False, Double.MaxValue)
                    Dim Richtungswinkel_Punkt_gemessen_Gon As Double = Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(Richtungswinkel_Punkt_gemessen)

                    Me.itmWinkel.Text = Richtungswinkel_Punkt_gemessen_Gon.ToString("0.####")

                Else
                    Me.itmWinkel.Text = "-"
                End If

            End If
        End If

        ' Cleared at the end so the next call can run.
        Me._Berechnung_Läuft = False

    End Sub

    ''' <summary>
    ''' Every change of S1 or S2 recomputes the intersection at once.
    ''' </summary>
    Private Sub txtStreckeS1_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtStreckeS1.Changed, txtStreckeS2.Changed
        Call Berechnen()
    End Sub

    ''' <summary>
    ''' Builds the result point from the active tab page. Only meaningful after cmdOK_Click
    ''' accepted, since the first page reads _Berechnung.Werte without a check.
    ''' </summary>
    Public ReadOnly Property GPS_Punkt_nach_Schnitt() As GPS_Punkt
        Get
            Dim DatenPunkt As New GPS_Punkt(0)
            ' After this assignment DatenPunkt refers to the P1 object itself, so every property
            ' set below is written onto P1.
            DatenPunkt = Me._GPS_Punkt1

            ' Keeps P1's original GPS Y and X before they are overwritten, for the "[alt: ...]"
            ' note at the end.
            Dim KorrigierterSchnittpunkt_X As Double = DatenPunkt.Y_Koordinate_GPS
            Dim KorrigierterSchnittpunkt_Y As Double = DatenPunkt.X_Koordinate_GPS

            If Me.DetailView_MideVo1.CurrentPageIndex = 0 Then

                ' The result takes the weaker value of P1 and P2 for every quality figure: fewer
                ' epochs, higher DOPs and KQs, fewer satellites.
                If Me._GPS_Punkt2.Anzahl_der_Epochen < DatenPunkt.Anzahl_der_Epochen Then DatenPunkt.Anzahl_der_Epochen = Me._GPS_Punkt2.Anzahl_der_Epochen

                '+----------------------
                '| DOPs:
                If IsNumeric(Me._GPS_Punkt2.HDOP) AndAlso IsNumeric(DatenPunkt.HDOP) Then
                    ' Only compared when both values are numeric; otherwise P1's value stays.
                    If CDbl(Me._GPS_Punkt2.HDOP) > CDbl(DatenPunkt.HDOP) Then

                        DatenPunkt.HDOP = Me._GPS_Punkt2.HDOP
                    End If
                End If


                If IsNumeric(Me._GPS_Punkt2.VDOP) AndAlso IsNumeric(DatenPunkt.VDOP) Then
                    If CDbl(Me._GPS_Punkt2.VDOP) > CDbl(DatenPunkt.VDOP) Then
                        DatenPunkt.VDOP = Me._GPS_Punkt2.VDOP
                    End If
                End If

                If IsNumeric(Me._GPS_Punkt2.KQ2D) AndAlso IsNumeric(DatenPunkt.KQ2D) Then
                    If CDbl(Me._GPS_Punkt2.KQ2D) > CDbl(DatenPunkt.KQ2D) Then
                        DatenPunkt.KQ2D = Me._GPS_Punkt2.KQ2D
                    End If
                End If

                If IsNumeric(Me._GPS_Punkt2.KQ3D) AndAlso IsNumeric(DatenPunkt.KQ3D) Then
                    If CDbl(Me._GPS_Punkt2.KQ3D) > CDbl(DatenPunkt.KQ3D) Then
                        DatenPunkt.KQ3D = Me._GPS_Punkt2.KQ3D
                    End If
                End If

                If IsNumeric(Me._GPS_Punkt2.PDOP) AndAlso IsNumeric(DatenPunkt.PDOP) Then
                    If CDbl(Me._GPS_Punkt2.PDOP) > CDbl(DatenPunkt.PDOP) Then
                        DatenPunkt.PDOP = Me._GPS_Punkt2.PDOP
                    End If
                End If

                'SVs:
                If IsNumeric(Me._GPS_Punkt2.SV) AndAlso IsNumeric(DatenPunkt.SV) Then
                    ' Satellites go the other way: the smaller count is kept.
                    If CInt(Me._GPS_Punkt2.SV) < CInt(DatenPunkt.SV) Then DatenPunkt.SV = Me._GPS_Punkt2.SV
                End If

                ' Plan coordinates come from the intersection, rounded to three decimals
                ' (millimeters).
                DatenPunkt.X_Koordinate_GPS = Global.NorbeTia.Basis.Funktionen.Runden(Me._Berechnung.Werte.X, 3)
                DatenPunkt.X_Koordinate = DatenPunkt.X_Koordinate_GPS
                DatenPunkt.Y_Koordinate_GPS = Global.NorbeTia.Basis.Funktionen.Runden(Me._Berechnung.Werte.Y, 3)
                DatenPunkt.Y_Koordinate = DatenPunkt.Y_Koordinate_GPS
                ' Height source per the height choice: 0 takes P1, 1 takes P2, 2 the mean and 3
                ' takes P2 and marks SY.
                Select Case Me.cmbHöhe.SelectedIndex
                    Case 0
                        'von P1
                        DatenPunkt.Z_Koordinate_GPS = Me._GPS_Punkt1.Z_Koordinate_GPS

                    Case 1
                        'von P2
                        DatenPunkt.Z_Koordinate_GPS = Me._GPS_Punkt2.Z_Koordinate_GPS

                    ' The mean of both GPS heights, e.g. 101.20 and 101.30 give 101.25.
                    Case 2
                        'mitteln
                        DatenPunkt.Z_Koordinate_GPS = (Me._GPS_Punkt1.Z_Koordinate_GPS + Me._GPS_Punkt2.Z_Koordinate_GPS) / 2

                    ' SY gets a leading "-": an empty value becomes "-", "12" becomes "-12", and a
                    ' value already starting with "-" stays.
                    Case 3
                        'von P2 - ohne Neigung und geschätzt:
                        DatenPunkt.Z_Koordinate_GPS = Me._GPS_Punkt2.Z_Koordinate_GPS
                        '++++++++++++++++++++++++++++++++++
                        '| prüfe, ob der geschätzte Bereich schon vergeben wurde:
                        If DatenPunkt.SY Is Nothing OrElse DatenPunkt.SY.Trim = String.Empty Then
                            'Muss als Schätzung eingegeben werden:
                            DatenPunkt.SY = "-"
                        ElseIf Not DatenPunkt.SY.Trim.StartsWith("-") Then
                            'Falls vorhandene Bereichseingaben schon verwendet sind:
                            'mit minus kennzeichnen, dass nur die Z-Koordinate geändert wurde
                            DatenPunkt.SY = "-" & DatenPunkt.SY.Trim
                        End If

                End Select

                ' A GPS height of 0 counts as missing, so the ground height is left as it was.
                If DatenPunkt.Z_Koordinate_GPS <> 0 Then
                    DatenPunkt.Z_Koordinate = (DatenPunkt.Z_Koordinate_GPS - DatenPunkt.Antennenhöhe)
                End If
                ' Notes the method and both typed radii.
                DatenPunkt.Bemerkung_intern = "IM " & Me.txtStreckeS1.Text & " " & Me.txtStreckeS2.Text
            ElseIf Me.cmbReferenz.SelectedIndex = 0 Then

                '+++++++++++++++++++++
                '| eine Sonne als Referenz:
                'Richtungswinkel vom Übergabepunkt zu Sonne:
                Dim Richtungswinkel_Sonne_zu_GPS As Double
                ' Sun case: P1 is moved by the typed distance along the sun bearing.
                Dim Punkt_oder_Sonne As New frmGPS_Messung.PNR_gemittelte_Koordinaten
                Punkt_oder_Sonne.X = Me._GPS_Punkt1.X_Koordinate_GPS
                Punkt_oder_Sonne.Y = Me._GPS_Punkt1.Y_Koordinate_GPS
                Punkt_oder_Sonne.Z = Me._GPS_Punkt1.Z_Koordinate_GPS


                '+-----------------------------------------------------------------
                '| GGA holen:
                Dim GGA_ReferenzrichtungOLD As Global.NorbeTia.GPS.GPS_Datensatz = Global.NorbeTia.GPS.Funktionen.Hole_aktuellsten_Satz_aus_Cache(Me._GPS_Daten, Global.NorbeTia.GPS.GPS_Datensatz.mögliche_Arten.GGA_GPS_Positionsdaten)
                If Not GGA_ReferenzrichtungOLD Is Nothing Then
                    Punkt_oder_Sonne.GGA_Breite = Global.NorbeTia.GPS.Funktionen.Breite_ToDouble(GGA_ReferenzrichtungOLD.Daten_GGA.Breite)
                    Punkt_oder_Sonne.GGA_Länge = Global.NorbeTia.GPS.Funktionen.Länge_ToDouble(GGA_ReferenzrichtungOLD.Daten_GGA.Länge)
                End If
                '+--------------------------------------------------
                Richtungswinkel_Sonne_zu_GPS = Funktionen.GPS.Absteckung_Sonnenwinkel(Punkt_oder_Sonne)

                ' The bearing is scaled by 1/0.9 before the conversion, e.g. 90 becomes 100.
                Dim Richtungswinkel_Bogenmaß As Double = Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(Richtungswinkel_Sonne_zu_GPS * (1 / 0.9))
                ' Despite the variable names, the sine part is added to Y and the cosine part to
                ' X; a bearing of 0 adds the whole distance to X.
                Dim Streckendifferenz_x_sonne_zu_gps As Double = Math.Sin(Richtungswinkel_Bogenmaß) * Me.txtStrecke.Value
                Dim Streckendifferenz_y_sonne_zu_gps As Double = Math.Cos(Richtungswinkel_Bogenmaß) * Me.txtStrecke.Value

                DatenPunkt.X_Koordinate_GPS = Global.NorbeTia.Basis.Funktionen.Runden(DatenPunkt.X_Koordinate_GPS + Streckendifferenz_y_sonne_zu_gps, 3)
                DatenPunkt.X_Koordinate = DatenPunkt.X_Koordinate_GPS
                DatenPunkt.Y_Koordinate_GPS = Global.NorbeTia.Basis.Funktionen.Runden(DatenPunkt.Y_Koordinate_GPS + Streckendifferenz_x_sonne_zu_gps, 3)
                DatenPunkt.Y_Koordinate = DatenPunkt.Y_Koordinate_GPS

                ' The note records the distance and the angle in radians rounded to four decimals.
                DatenPunkt.Bemerkung_intern = "IM " & Me.txtStrecke.Text & " (Sonne " & Global.NorbeTia.Basis.Funktionen.Runden(Richtungswinkel_Bogenmaß, 4) & ")"
            Else
                ' The reference is resolved again here so a number typed without leaving the field
                ' is still used.
                Call Me.Referenzpunkt_ermitteln()
                If Not Me._Referenzpunkt Is Nothing AndAlso Not Me._Referenzpunkt_Lage Is Nothing Then

                    ' The line runs from P1 (PA) to the reference position (PE) with heights 0;
                    ' the distance is given as X and 0 as Y, with no staking offsets.
                    Dim Kleinpunktberechnung As New Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung
                    Kleinpunktberechnung.Höhen = True

                    'V.A.
                    Kleinpunktberechnung.PA = New Global.NorbeTia.Formeln.Ortho(Me._GPS_Punkt1.Y_Koordinate_GPS, Me._GPS_Punkt1.X_Koordinate_GPS, 0)

                    'V.E.
                    Kleinpunktberechnung.PE = New Global.NorbeTia.Formeln.Ortho(Me._Referenzpunkt_Lage.Y, Me._Referenzpunkt_Lage.X, 0)

                    'verlassende Theodolitbeobachtung:
                    Kleinpunktberechnung.Y = 0
                    Kleinpunktberechnung.X = Me.txtStrecke.Value

                    'ggf. Absteckungsstrecken:
                    Kleinpunktberechnung.PAX = 0
                    Kleinpunktberechnung.PAY = 0
                    Kleinpunktberechnung.PEX = 0
                    Kleinpunktberechnung.PEY = 0


                    Kleinpunktberechnung.Init()
                    Kleinpunktberechnung.Rechnen()

                    ' If the reference cannot be resolved, this block is skipped and the result
                    ' keeps P1's coordinates and note.
                    DatenPunkt.X_Koordinate_GPS = Global.NorbeTia.Basis.Funktionen.Runden(Kleinpunktberechnung.m_Werte.X, 3)
                    DatenPunkt.X_Koordinate = DatenPunkt.X_Koordinate_GPS
                    DatenPunkt.Y_Koordinate_GPS = Global.NorbeTia.Basis.Funktionen.Runden(Kleinpunktberechnung.m_Werte.Y, 3)
                    DatenPunkt.Y_Koordinate = DatenPunkt.Y_Koordinate_GPS

                    DatenPunkt.Bemerkung_intern = "IM " & Me.txtStrecke.Text & " (PNR " & Me._Referenzpunkt.Punktnummer & ")"

                End If
            End If

            ' On every page the note ends with P1's original GPS Y and X rounded to millimeters.
            DatenPunkt.Bemerkung_intern &= " [alt: " & Global.NorbeTia.Basis.Funktionen.Runden(KorrigierterSchnittpunkt_X, 3) & " / " & Global.NorbeTia.Basis.Funktionen.Runden(KorrigierterSchnittpunkt_Y, 3) & "]"

            Return DatenPunkt
        End Get
    End Property

    ''' <summary>
    ''' Shows date and time once and recomputes; the timer disables itself, so the line is not
    ''' updated by later ticks.
    ''' </summary>
    Private Sub tmrUhrzeit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrUhrzeit.Tick

        Me.itmDatumUhrzeit.Text = Now.ToString("dd.MM.yyyy") & " / " & Now.ToString("HH:mm") & " Uhr"

        Call Me.Berechnen()

        ' Uhrzeit nur 1x auslösen:
        Me.tmrUhrzeit.Enabled = False

    End Sub

    ''' <summary>
    ''' Option 1 (reference point) shows the PNR button, field and Item15; option 0 (sun) shows
    ''' Item13 and the date line. The sketch image has the same index as the option.
    ''' </summary>
    Private Sub cmbReferenz_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbReferenz.Changed

        Me.cmdReferenzPNR.Visible = (Me.cmbReferenz.SelectedIndex = 1)
        Me.txtReferenzPNR.Visible = (Me.cmbReferenz.SelectedIndex = 1)
        Me.Item15.Visible = (Me.cmbReferenz.SelectedIndex = 1)

        Me.Item13.Visible = (Me.cmbReferenz.SelectedIndex = 0)
        Me.itmDatumUhrzeit.Visible = (Me.cmbReferenz.SelectedIndex = 0)

        ' The sketch is set only for a valid selection and a filled image list.
        If Me.cmbReferenz.SelectedIndex >= 0 AndAlso Me.ImageList_Referenzrichtung.Images.Count > 0 Then
            Me.ItemPic_Skizze_Referenzrichtung.Image = Me.ImageList_Referenzrichtung.Images(Me.cmbReferenz.SelectedIndex)
        End If

    End Sub

    ''' <summary>
    ''' Also handles reference choice changes, so switching between sun and point recomputes the
    ''' bearing.
    ''' </summary>
    Private Sub txtReferenzPNR_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtReferenzPNR.Changed, cmbReferenz.Changed
        Call Berechnen()
    End Sub

    ''' <summary>
    ''' Leaving the field resolves the typed number so the bearing and OK check use it.
    ''' </summary>
    Private Sub txtReferenzPNR_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtReferenzPNR.LostFocus

        Call Me.Referenzpunkt_ermitteln()

    End Sub

    ''' <summary>
    ''' Both reference fields are cleared first, so any failure leaves them Nothing.
    ''' </summary>
    Private Sub Referenzpunkt_ermitteln()

        Me._Referenzpunkt = Nothing
        Me._Referenzpunkt_Lage = Nothing

        ' Empty text and "0" mean no reference number.
        If (Not Me.txtReferenzPNR.Value Is Nothing) AndAlso (Not Me.txtReferenzPNR.Value = "") AndAlso (Not Me.txtReferenzPNR.Value = "0") Then
            Dim PNR_Text As String = CStr(Me.txtReferenzPNR.Value)

            '+------------------------------------------------
            '| Messpunkt finden:
            Dim AktuellerPunktindex As Integer = -1
            ' An unknown number leaves both fields Nothing.
            Dim Punkt_iE As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(PNR_Text, AktuellerPunktindex)
            Dim Lage_iE As Lage = Nothing
            Dim Höhe_iE As Höhe = Nothing

            If Punkt_iE Is Nothing Then
                'Punkt nicht gefunden!
            Else
                'Punkt gefunden!

                '+-----------------------------------------------------
                '| Wenn LST ausgewählt wurde, dann nur Kleinpunkt wählen, der auch in der Liste der LST ist:
                Dim Lage_iE_LST As String = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_LST)

                'Alle relevanten Höhen und Lagen suchen:
                If Not Me.txtReferenzPNR.Tag Then
                    ' The Tag, set by the point list dialog, chooses between the current position
                    ' and the old-point position; both look-ups use the coordinate system read
                    ' from the INI file.
                    Call Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt_iE, Lage_iE, Höhe_iE, Lage_iE_LST, "", False, True, False)
                Else
                    Call Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt_iE, Lage_iE, Höhe_iE, Lage_iE_LST, "", False, True, False)
                End If

                ' A point without a position cannot be used as a reference.
                If Lage_iE Is Nothing Then
                    'Punkt muss eine Lage aufweisen!
                Else
                    'Punkt ist zur Entfernung auswählbar:
                    Me._Referenzpunkt = Punkt_iE
                    Me._Referenzpunkt_Lage = Lage_iE
                    Exit Sub
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Completes the typed reference number from the known points, fires Changed and LostFocus by
    ''' hand so the bearing and reference update, then moves on when a number remains.
    ''' </summary>
    Private Sub PNR_Vervollständigen(Optional ByVal Liste_erzwingen As Boolean = False, Optional ByVal Neueingabe_erzwingen As Boolean = False, Optional ByVal automatisch_Weiterspringen As Boolean = True, Optional ByVal übereinstimmende_PNR_auch_ohne_passenden_LST_listen As Boolean = False)

        Try
            ' Acts only when the DetailView has focus and the reference field is selected.
            If Me.DetailView_MideVo1.Focused Then
                Call Me.Aktualisiere_Detailview_Werte()

                Dim txtItem As Resco.Controls.DetailView.Item = Me.DetailView_MideVo1.SelectedItem
                If txtItem Is Me.txtReferenzPNR Then
                    If txtItem.Text <> "" AndAlso txtItem.Text <> "0" Then
                        'Hier wird kein neuer Wert, sondern ggf. die Liste (z.B. mit Alt/Neu-Punkten) geholt:
                        If Not Neueingabe_erzwingen Then txtItem.Value = Funktionen.Ermittle_Ähnliche_PNR(CStr(txtItem.Value), Nothing, True, Liste_erzwingen, True, "", übereinstimmende_PNR_auch_ohne_passenden_LST_listen, txtItem.Tag)
                        ' An empty lookup result becomes "0", which the later checks read as no
                        ' number.
                        If txtItem.Text = "" Then txtItem.Value = "0"
                    End If
                    Dim txtItemEventArgs As New Resco.Controls.DetailView.ItemEventArgs
                    ' The events are raised directly so the recompute and the reference look-up
                    ' run even though the value was set in code.
                    txtItem.OnChanged(txtItem, txtItemEventArgs)
                    txtItem.OnLostFocus(txtItem, txtItemEventArgs)

                    Call BringToFront_nach_Dialog()

                    ' With automatic moving on, only a valid number leaves the field; otherwise
                    ' the field stays selected.
                    If automatisch_Weiterspringen Then
                        If txtItem.Text <> "" AndAlso txtItem.Text <> "0" Then
                            Call Me.nächstes_Control()
                        Else
                            Me.DetailView_MideVo1.SelectedItem = txtItem
                        End If
                    Else
                        Me.DetailView_MideVo1.SelectedItem = txtItem
                    End If
                End If
            End If
        Catch ex As Exception
            Call Fehlerdialog(ex, "Fehler beim Vervollständigen der PNR!")
        End Try
    End Sub

    Private Sub BringToFront_nach_Dialog()
    End Sub

    ''' <summary>
    ''' Commits the DetailView's editors and restores the selected item afterwards, so callers keep
    ''' their position in the list.
    ''' </summary>
    Private Sub Aktualisiere_Detailview_Werte(Optional ByVal Events_ignorieren As Boolean = True)
        Dim tmpItem As Object = Me.DetailView_MideVo1.SelectedItem
        Call Me.DetailView_MideVo1.UpdateControl()
        Me.DetailView_MideVo1.SelectedItem = tmpItem
    End Sub

    ''' <summary>
    ''' Switching the tab page recomputes the values for the page.
    ''' </summary>
    Private Sub DetailView_MideVo1_PageChanging(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.PageChangeEventArgs) Handles DetailView_MideVo1.PageChanging
        Call Me.Berechnen()
    End Sub

    ''' <summary>
    ''' Lets the user pick the reference point from the point list dialog.
    ''' </summary>
    Private Sub cmdPNR_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdReferenzPNR.Clicked

        ' The previous dialog instance is disposed first; a new one is built if the variable is
        ' Nothing afterwards.
        Call Funktionen.Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then
            myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        End If
        Call myfrmPunktmatrix.ReInit(Punkte, 1, True, True, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)
        Call myfrmPunktmatrix.ShowDialog()
        Dim geklickte_Punkte As List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
        Call BringToFront_nach_Dialog()
        ' Only a single chosen point is taken; otherwise the field just gets the focus back.
        If geklickte_Punkte.Count = 1 Then
            Me.txtReferenzPNR.Value = geklickte_Punkte(0).Punkt.Punktnummer
            ' Remembers whether the chosen point is an old point, which decides the position
            ' look-up in Referenzpunkt_ermitteln.
            Me.txtReferenzPNR.Tag = geklickte_Punkte(0).ist_Altpunkt
            Me.DetailView_MideVo1.Focus()
            Me.DetailView_MideVo1.SelectedItem = Me.txtReferenzPNR
            Me.txtReferenzPNR.SetFocus()
            Call Me.nächstes_Control()
        Else
            Me.DetailView_MideVo1.Focus()
            Me.DetailView_MideVo1.SelectedItem = Me.txtReferenzPNR
            Me.txtReferenzPNR.SetFocus()
        End If


        'Daten neu berechnen:
        Call Me.Berechnen()

    End Sub

End Class
