' Shared helpers of the Funktionen class for point handling, message boxes and form design. Point
' lookups go through Ermittle_Punkt_zu_PNR and the global list Globale_Objekte.Punkte. New or
' edited points are saved with Speichern before they are stored in that list.
' Parallelpunkt_initialisieren can open the point editing dialog to create a missing point first.
' The standard-button message box maps its buttons onto the selection-list box, which shows a
' Resco menu box, and the shared flag _Messagebox_wird_angezeigt tells other code while a box is
' open. Controls_Design_anpassen walks a control tree recursively and restyles known control
' types, and Skalierung_Form_aus_Cache_entfernen drops a form from the shared _skalierte_Forms
' list.
Imports NorbeTia
Imports NorbeTia.Formeln
Imports MideVo_Controls

Partial Public NotInheritable Class Funktionen

    ''' <summary>
    ''' Gibt aus einer Liste von Punkten den ermittelten Punkt mit der grössten Punktnummer zurück
    ''' </summary>
    ''' <param name="Punkte">CUG_Haupt_Punktliste</param>
    ''' <returns>Punktnummer des grössten Punktes als String zurück. Leer, wenn keine Punkte gefunden werden konnten!</returns>
    Public Shared Function PNR_Größte_ermitteln(ByVal Punkte As List(Of Punkt)) As String
        ' Starts at the smallest value a Decimal can hold (all 96 mantissa bits set, negative
        ' sign, scale 0), so any real point number is larger and the value doubles as the marker
        ' for nothing found.
        Dim Max As Decimal = New Decimal(-1, -1, -1, True, 0)
        Dim P As Decimal

        ' With an empty list the loop does not run and the sentinel stays, giving an empty string.
        ' Example: numbers 12, 7.5 and 105 leave Max at 105.
        For N As Integer = 0 To Punkte.Count - 1
            If Punkte(N) IsNot Nothing Then     'Punkte_Nach_PNR_sortieren kann einen Leerplatz sortieren, der dann leer ist!
                P = Punkte(N).Punktnummer_Decimal
                If P > Max Then Max = P
            End If
        Next

        ' Still equal to the sentinel means the list was empty or held only Nothing entries.
        If Max = New Decimal(-1, -1, -1, True, 0) Then
            'Nicht ermittlungsfähige PNR
            Return String.Empty
        Else
            ' Decimal.ToString follows the current culture, so a comma decimal separator is turned
            ' into a dot, e.g. 105,5 becomes "105.5"; whole numbers such as 105 stay "105".
            Return Max.ToString.Replace(",", ".")
        End If
    End Function

    ''' <summary>
    ''' Überprüft ob PNR im Punktspeicher vorhanden ist und ob die Daten sinnvoll vorhanden sind. 
    ''' Wenn Punkt nicht vorhanden, werden die Punktdaten abgefragt und Punkt allenfalls angelegt.
    ''' </summary>
    ''' <returns>Gibt einen Parallelpunkt initialisert zurück. Wenn keine Daten (Punedaten_Ortho)
    ''' vorhanden sind, wird als Ergebnis Nothing zurückgegeben!</returns>
    ''' <remarks>PNR wird verwendet, um den entsprechenden Punkt aus dem Punktspeicher heraus zu lesen.
    ''' Daraus wird letztlich der Parallelpunkt initialisiert.</remarks>
    Public Shared Function Parallelpunkt_initialisieren(ByVal PNR As String, Optional ByVal Default_LST As String = "", Optional ByVal Default_HST As String = "",
                                                     Optional ByVal ist_Altpunkt As Boolean = False) As Formeln.Ortho
        ' A blank or whitespace-only number skips everything and ends in the final Return Nothing,
        ' without any dialog.
        If PNR.Trim <> "" Then
            Dim myPNR As String = PNR
            Dim Axy_Punkt, tmpPunkt As Punkt
            Dim GK As Lage
            Dim HK As Höhe
            Dim idx As Integer = -1
            ' Looks up the point in the global store; the index returned in idx is not used
            ' further here.
            Axy_Punkt = Ermittle_Punkt_zu_PNR(myPNR, idx)
            ' Blank defaults are replaced by the global position status and height status, so both
            ' later steps always receive a status.
            If Default_LST.Trim = "" Then
                Default_LST = Globale_Objekte.Parameter.LST
            End If
            If Default_HST.Trim = "" Then
                Default_HST = Globale_Objekte.Parameter.HST
            End If
            If Axy_Punkt Is Nothing Then
                ' Only when the user agrees to enter data now is a new point built and the editing
                ' dialog opened; otherwise Axy_Punkt stays Nothing and the function returns
                ' Nothing.
                If Abfrage_Punktdaten_jetzt_eingeben(PNR, Abfrage_Punktdaten_Art.Punkt, Nothing) Then
                    '--------------------------------------------------------------------------------
                    tmpPunkt = New Punkt   'Xy-Punkt
                    ' The new point takes the trimmed number, while the query and the message use
                    ' PNR as passed.
                    tmpPunkt.Punktnummer = PNR.Trim
                    tmpPunkt.Lagen(0).Lagestatus = Default_LST
                    ' The first height entry is set only when one exists, while the first position
                    ' entry is used without such a check.
                    If tmpPunkt.Höhen.Count > 0 Then
                        tmpPunkt.Höhen(0).Höhenstatus = Default_HST
                    End If
                    Globale_Objekte.myfrmPunktBearbeitung.ReInit(tmpPunkt, 0, Nothing, False, False)
                    ' On any dialog result other than OK nothing is saved or added, so Axy_Punkt
                    ' stays Nothing.
                    If Globale_Objekte.myfrmPunktBearbeitung.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Axy_Punkt = Globale_Objekte.myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog
                        ' The point is saved first and then appended to the global list, the same
                        ' order Punkt_Global_aktualisieren uses.
                        Axy_Punkt.Speichern(True, True, Nothing, True, True)
                        Globale_Objekte.Punkte.Add(Axy_Punkt)
                    End If
                    '----------------------------------
                End If
            End If
            '--------------------------------------------------------------------------------------------
            If Not Axy_Punkt Is Nothing Then
                ' Reset so that only what the following call sets is checked afterwards.
                GK = Nothing : HK = Nothing
                If ist_Altpunkt = False Then
                    'Annahme: Parallelpunkt kommt aus Scan -> es soll hier der aktuelle Default_LST verwendet werden!
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Axy_Punkt, GK, HK, Default_LST, Default_HST, True, True, True)
                Else
                    'Annahme: Parallelpunkt kommt aus Import-Punktbezug-> es soll hier der Altsystem-Übertragungs-LST verwendet werden!
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Axy_Punkt, GK, HK, Default_LST, Default_HST, True, True, True)
                End If
                '------------------------------------------------------------
                If GK IsNot Nothing Then
                    If HK IsNot Nothing Then
                        ' Ortho is built with Y before X, plus the height from HK.ci.
                        Return New Formeln.Ortho(GK.Y, GK.X, HK.ci)
                    Else
                        ' Without a height the point is still returned, with height 0.0, so
                        ' callers cannot tell a missing height from a real zero.
                        Return New Formeln.Ortho(GK.Y, GK.X, 0.0)
                    End If
                Else
                    ' Without a position the user is told and the function falls through to Return
                    ' Nothing; the text gains "ALT-" for old-system points.
                    Messagebox_mit_Standardbuttons_anzeigen("Keine " & If(ist_Altpunkt = True, "ALT-", "") & "Lage im aktuellen LST zu Punkt " &
                                                     PNR & " vorhanden!")
                End If
            End If
        End If
        ' Reached for a blank number, a declined or cancelled entry, and a missing position.
        Return Nothing
    End Function

    ''' <summary>
    ''' Wandelt einen Berechnungstyp in einen String symbolischen String um. Es wird der Text zurückgegeben, der idR dem Dialogtitel entspricht.
    ''' </summary>
    ''' <returns>Berechnungstyp in String formatiert</returns>
    Public Shared Function Berechnungstyp_zu_String(Berechnungstyp As Berechnung.Typdefinitionen) As String
        ' Maps each calculation type to the label used as dialog title;
        ' Richtungswinkel_und_Entfernung is shown as "Streckenberechnung".
        Select Case Berechnungstyp
            Case Berechnung.Typdefinitionen.Bogenschnitt
                Return "Bogenschnitt"
            Case Berechnung.Typdefinitionen.Flächenberechnung
                Return "Flächenberechnung"
            Case Berechnung.Typdefinitionen.Geraden_Parallelenschnitt
                Return "Geraden/Parallelenschnitt"
            Case Berechnung.Typdefinitionen.Kreis_Geradenschnitt
                Return "Kreis/Geradenschnitt"
            Case Berechnung.Typdefinitionen.Kreisbogenberechnung
                Return "Kreisbogenberechnung"
            Case Berechnung.Typdefinitionen.orthogonale_Kleinpunktberechnung
                Return "orth. Kleinpunktberechnung"
            Case Berechnung.Typdefinitionen.Richtungswinkel_und_Entfernung
                Return "Streckenberechnung"
            Case Berechnung.Typdefinitionen.Transformation
                Return "Transformation"
            Case Berechnung.Typdefinitionen.Ziele_erfassen
                Return "Ziele erfassen"
            Case Berechnung.Typdefinitionen.GPS_erfassen
                Return "GPS erfassen"
            ' Any type not listed yields an empty string instead of an exception.
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Globalen Punkt aktualisieren. Wenn der Punkt noch gar nicht existiert, wird er global aktualisiert und hinzugefügt.
    ''' </summary>
    Public Shared Sub Punkt_Global_aktualisieren(ByRef P As Punkt, Optional ByVal Nur_Hinzufügen As Boolean = False, Optional ByVal Punkt_aus_Import As Boolean = False,
                                                 Optional ByVal vorhandener_Punkt_globaler_Index As Integer = -1)
        ' Receives the list position from Ermittle_Punkt_zu_PNR in the lookup branch.
        Dim idx As Integer

        If P Is Nothing Then Exit Sub

        ' Unless only adding is requested, an existing entry is replaced in place and the sub
        ' ends, so the demo limit below never blocks updates of existing points.
        If Nur_Hinzufügen = False Then
            ' Only a positive index is used directly; 0 or a negative value leads to a lookup by
            ' point number instead.
            If vorhandener_Punkt_globaler_Index > 0 Then
                ' P takes over the ID of the entry it replaces before saving, then overwrites that
                ' slot, so the list length stays the same.
                P.ID = Globale_Objekte.Punkte(vorhandener_Punkt_globaler_Index).ID
                P.Speichern(True, True, Nothing, True, True)
                Globale_Objekte.Punkte(vorhandener_Punkt_globaler_Index) = P
                Exit Sub
            Else
                Dim Pexists As Punkt = Ermittle_Punkt_zu_PNR(P.Punktnummer, idx)
                ' No point with that number: execution falls through to the add path below.
                If Pexists IsNot Nothing Then
                    P.ID = Pexists.ID
                    P.Speichern(True, True, Nothing, True, True)
                    Globale_Objekte.Punkte(idx) = P
                    Exit Sub
                End If
            End If
        End If

        '-------------------------------------------------------------------------------------------
        If Globale_Objekte.Demomodus = True Then
            ' Once the list holds the maximum number of demo points, new points are neither saved
            ' nor added.
            If Globale_Objekte.Punkte.Count >= Globale_Objekte.Demomodus_Punkte_maximal Then
                ' The warning appears once while the limit is reached; the Else branch clears the
                ' flag as soon as a point fits under the limit, so the warning can show again the
                ' next time the limit is hit.
                If _Punkt_Global_aktualisieren_Demo_Warnung_angezeigt = False Then
                    Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & Globale_Objekte.Demomodus_Punkte_maximal & " Punkten in der Demoversion wurde erreicht!" &
                                                            Environment.NewLine & Environment.NewLine & "Weitere Punkte werden nicht im Punktspeicher eingeführt.")
                    _Punkt_Global_aktualisieren_Demo_Warnung_angezeigt = True
                End If
                '-------------------
                Exit Sub
            Else
                _Punkt_Global_aktualisieren_Demo_Warnung_angezeigt = False
            End If
        End If

        ' Both branches differ only in the fourth Speichern argument; in either case the point is
        ' saved before it is appended.
        If Punkt_aus_Import = False Then
            P.Speichern(True, True, Nothing, True, True)            '--> Punkt in Datenbank abspeichern
        Else
            P.Speichern(True, True, Nothing, False, True)            '--> Punkt in Datenbank abspeichern, ohne verknüpfte Daten
        End If
        ' With Nur_Hinzufügen True no lookup is made, so a point whose number already exists is
        ' appended as another entry.
        Globale_Objekte.Punkte.Add(P)
    End Sub

    ''' <summary>
    ''' Gibt die Messagebox-Funktion aus, ob einen Messagebox angezeigt ist. Wird benötigt, dass eine laufende
    ''' Timer-Funktion erkennt, ob die MessageBox gerade besetzt ist.
    ''' </summary>
    Public Shared ReadOnly Property Messagebox_wird_angezeigt As Boolean
        Get
            ' True while one of the message box functions below is running; they set it before
            ' showing and clear it afterwards.
            Return _Messagebox_wird_angezeigt
        End Get
    End Property

    ''' <summary>
    ''' Identischer sub-Aufruf wie die MessageBoxFunktion. Wird für die Messagebox-Familie benötigt, um für allenfällige Fensterdesignanpassungen die ReturnWerte bereit zu stellen
    ''' </summary>
    Public Shared Sub Messagebox_mit_Standardbuttons_anzeigen_mit_ByRef_Rückgabe(ByVal text As String,
                                                            Optional ByVal buttons As System.Windows.Forms.MessageBoxButtons = Nothing,
                                                            Optional ByVal defaultButton As System.Windows.Forms.MessageBoxDefaultButton = Nothing,
                                                            Optional ByVal Icon As System.Windows.Forms.MessageBoxIcon = Nothing,
                                                            Optional ByVal CancelButton As System.Windows.Forms.MessageBoxDefaultButton = -1,
                                                            Optional ByRef ret As MsgBoxResult = MsgBoxResult.Ok)
        ' Forwards all arguments and passes the result out through ret, so callers that need a Sub
        ' form receive the same MsgBoxResult.
        ret = Messagebox_mit_Standardbuttons_anzeigen(text, buttons, defaultButton, Icon, CancelButton)
    End Sub

    ''' <summary>
    ''' Messageboxanzeige mit Resco-Checkboxoptionen.
    ''' </summary>
    ''' <remarks>Gemäss Originaldefinitionen wird die genau gleiche Messageboxfunktion
    ''' eingebaut. Nur dass hier Resco-Checkboxen oder als Default-Buttons anstatt Standardbuttons des Systems verwendet werden!</remarks>
    Public Shared Function Messagebox_mit_Standardbuttons_anzeigen(ByVal text As String,
                                                            Optional ByVal buttons As System.Windows.Forms.MessageBoxButtons = Nothing,
                                                            Optional ByVal defaultButton As System.Windows.Forms.MessageBoxDefaultButton = Nothing,
                                                            Optional ByVal Icon As System.Windows.Forms.MessageBoxIcon = Nothing,
                                                            Optional ByVal CancelButton As System.Windows.Forms.MessageBoxDefaultButton = -1) As MsgBoxResult

        Dim tArr() As String
        Dim defInd, cancelInd, rückgabeIndex As Integer

        ' Set before DoEvents so that a timer tick processed there already sees the box as shown.
        _Messagebox_wird_angezeigt = True
        System.Windows.Forms.Application.DoEvents()
        Resco.Controls.MessageBox.MessageBoxEx.Settings.TopMost = True

        ' Nothing for defaultButton equals Button1, so the default index is 0 unless Button2 or
        ' Button3 is given.
        Select Case defaultButton
            Case Windows.Forms.MessageBoxDefaultButton.Button1
                defInd = 0
            Case Windows.Forms.MessageBoxDefaultButton.Button2
                defInd = 1
            Case Windows.Forms.MessageBoxDefaultButton.Button3
                defInd = 2
        End Select

        ' A negative CancelButton (the default -1) takes the default button, e.g. default Button2
        ' gives cancel index 1.
        If CancelButton < 0 Then CancelButton = defaultButton
        Select Case CancelButton
            Case Windows.Forms.MessageBoxDefaultButton.Button1
                cancelInd = 0
            Case Windows.Forms.MessageBoxDefaultButton.Button2
                cancelInd = 1
            Case Windows.Forms.MessageBoxDefaultButton.Button3
                cancelInd = 2
        End Select

        ' The texts are German button labels; for sets containing "Abbrechen" the cancel index
        ' points at it regardless of the argument, while YesNo keeps the derived index. Nothing
        ' for buttons equals OK and lands in Case Else.
        Select Case buttons
            Case Windows.Forms.MessageBoxButtons.AbortRetryIgnore
                tArr = New String() {"Abbrechen", "Wiederholen", "Ignorieren"}
                cancelInd = 0
            Case Windows.Forms.MessageBoxButtons.OKCancel
                tArr = New String() {"OK", "Abbrechen"}
                cancelInd = 1
            Case Windows.Forms.MessageBoxButtons.RetryCancel
                tArr = New String() {"Wiederholen", "Abbrechen"}
                cancelInd = 1
            Case Windows.Forms.MessageBoxButtons.YesNo
                tArr = New String() {"Ja", "Nein"}
            Case Windows.Forms.MessageBoxButtons.YesNoCancel
                tArr = New String() {"Ja", "Nein", "Abbrechen"}
                cancelInd = 2
            Case Else
                tArr = New String() {"OK"}
        End Select

        Try
            ' The selection box returns the index of the chosen label, which is mapped back
            ' through its text. Example: YesNoCancel with Button2 as default shows
            ' Ja/Nein/Abbrechen with index 1 preselected; choosing index 2 gives "Abbrechen" and
            ' thus MsgBoxResult.Cancel.
            rückgabeIndex = Messagebox_mit_Auswahlliste_anzeigen(text, defInd, tArr, cancelInd)
            Select Case tArr(rückgabeIndex)
                Case "OK" : Messagebox_mit_Standardbuttons_anzeigen = MsgBoxResult.Ok
                Case "Abbrechen" : Messagebox_mit_Standardbuttons_anzeigen = MsgBoxResult.Cancel
                Case "Ja" : Messagebox_mit_Standardbuttons_anzeigen = MsgBoxResult.Yes
                Case "Nein" : Messagebox_mit_Standardbuttons_anzeigen = MsgBoxResult.No
                Case "Wiederholen" : Messagebox_mit_Standardbuttons_anzeigen = MsgBoxResult.Retry
                Case "Ignorieren" : Messagebox_mit_Standardbuttons_anzeigen = MsgBoxResult.Ignore
            End Select
        Catch ex As Exception
            ' Any failure, including an index outside tArr, is logged and the system MessageBox is
            ' shown with the original arguments and an empty caption, so the caller still gets a
            ' result.
            Fehler_Log_Datei_schreiben(ex, "Fehler beim Anzeigen der Resco-Messagebox!", False)
            Messagebox_mit_Standardbuttons_anzeigen = System.Windows.Forms.MessageBox.Show(text, "", buttons, Icon, defaultButton)
        End Try
        ' Cleared after either path; the nested selection box clears it itself when it completes,
        ' so this matters mainly for the fallback.
        _Messagebox_wird_angezeigt = False
    End Function

    ''' <summary>
    ''' Identischer sub-Aufruf wie die MessageBoxFunktion. Wird für die Messagebox-Familie benötigt, um für allenfällige Fensterdesignanpassungen die ReturnWerte bereit zu stellen
    ''' </summary>
    Public Shared Sub Messagebox_mit_Auswahlliste_anzeigen_mit_ByRef_Rückgabe(ByVal text As String,
                                                                              ByVal DefaultItem As Integer, ByVal Items() As String,
                                                            Optional ByVal CancelItem As Integer = -1,
                                                            Optional ByRef ret As Integer = -1)
        ' Same forwarding as the standard-button variant, returning the chosen index through ret.
        ret = Messagebox_mit_Auswahlliste_anzeigen(text, DefaultItem, Items, CancelItem)
    End Sub

    ''' <summary>
    ''' Resco-Messageboxfunktion in der Originalfunktion vorhandene Formate, um eine Auswahlliste anzuzeigen!
    ''' </summary>
    Public Shared Function Messagebox_mit_Auswahlliste_anzeigen(ByVal text As String,
                                                                 ByVal DefaultItem As Integer, ByVal Items() As String,
                                                                 Optional ByVal CancelItem As Integer = -1) As Integer

        Dim rm() As Resco.Controls.MessageBox.MenuItem

        _Messagebox_wird_angezeigt = True

        ' A wait cursor is switched to the default cursor while the box is open and restored
        ' afterwards; other cursors are left alone.
        Dim war_WaitCursor As Boolean = (Cursor.Current Is Cursors.WaitCursor)
        If war_WaitCursor = True Then Cursor_Default()

        ' Each label becomes a Resco menu item whose value is its array index, so Show(Of Integer)
        ' returns that index.
        ReDim rm(Items.Length - 1)
        For a As Integer = 0 To Items.Length - 1
            rm(a) = New Resco.Controls.MessageBox.MenuItem(Items(a), a)
        Next
        ' A cancel index outside 0 to Items.Length - 1 falls back to DefaultItem, e.g. CancelItem
        ' 5 with three items becomes DefaultItem.
        If CancelItem < 0 OrElse CancelItem > Items.Length - 1 Then CancelItem = DefaultItem
        ' Pending window messages are processed before the box is shown on top of other windows.
        System.Windows.Forms.Application.DoEvents()
        Resco.Controls.MessageBox.MessageBoxEx.Settings.TopMost = True
        Dim ret As Integer = Resco.Controls.MessageBox.MessageBoxEx.Show(Of Integer)(System.Windows.Forms.MessageBoxIcon.Question, True,
                                                                                     text, DefaultItem, CancelItem, rm)
        If war_WaitCursor = True Then Cursor_Waitcursor()
        _Messagebox_wird_angezeigt = False
        Return ret
    End Function

    ''' <summary>
    ''' Checkt und gibt true/false zurück, ob das Detailview aktuell eine Combobox selektiert hat
    ''' </summary>
    Public Shared Function Detailview_Combobox_selektiert(ByVal Detailview As DetailView_MideVo) As Boolean
        ' False when no item is selected, since TypeOf on Nothing yields False.
        Return TypeOf Detailview.SelectedItem Is ItemCombobox_MideVo
    End Function

    ''' <summary>
    ''' Passt das Design der in einem Control enthaltenen Komponenten übers Control an.
    ''' Kann ein Form oder Control (Panel etc.) sein. Wird von "Controls_Design_anpassen" aufgerufen.
    ''' </summary>
    Private Shared Sub Controls_Design_anpassen(ByVal ctrl As Windows.Forms.Control)
        ' found lets at most one of the type branches below apply to each control; child controls
        ' are visited afterwards in any case.
        Dim found As Boolean

        If TypeOf ctrl Is MideVo_Controls.ImageButton_MideVo Then
            found = True
            With DirectCast(ctrl, MideVo_Controls.ImageButton_MideVo)
                ' Only gradient-content buttons with a coloured background are restyled; white or
                ' transparent ones keep their look.
                If .ButtonStyle = Resco.Controls.OutlookControls.ImageButton.ButtonType.GradientContent Then
                    If .BackColor = Color.White OrElse .BackColor = Color.Transparent Then
                        'nichts anpassen
                    Else
                        ' Focus is moved to the parent while the style changes and given back at
                        ' the end.
                        Dim fo As Boolean = .Focused
                        If fo = True Then .Parent.Focus()
                        .BorderStyle = Resco.Controls.RescoBorderStyle.FixedSingle
                        .BorderCornerSize = 0
                        ' Border width follows the horizontal scale factor, e.g. factor 2 gives a
                        ' border of 2.
                        .BorderSize = 1 * Globale_Objekte.Skalierungsfaktor_X
                        .VistaButtonInflate = New Size(-1, -1)
                        .BorderColor = Color.DimGray
                        .FocusedBorderColor = Color.Black
                        ' After switching to the plain Gradient style the button no longer matches
                        ' GradientContent, so a later pass does not restyle it again.
                        .ButtonStyle = Resco.Controls.OutlookControls.ImageButton.ButtonType.Gradient
                        ' Normal, focused and pressed gradients are copied colour by colour from
                        ' the global button definitions instead of assigning the objects.
                        .GradientColors.StartColor = Globale_Objekte.Button_GradientStandard_Normal.StartColor
                        .GradientColors.EndColor = Globale_Objekte.Button_GradientStandard_Normal.EndColor
                        .GradientColors.FillDirection = Globale_Objekte.Button_GradientStandard_Normal.FillDirection
                        .GradientColorsFocused.StartColor = Globale_Objekte.Button_GradientStandard_Focused.StartColor
                        .GradientColorsFocused.EndColor = Globale_Objekte.Button_GradientStandard_Focused.EndColor
                        .GradientColorsFocused.FillDirection = Globale_Objekte.Button_GradientStandard_Focused.FillDirection
                        .GradientColorsPressed.StartColor = Globale_Objekte.Button_GradientStandard_Pressed.StartColor
                        .GradientColorsPressed.EndColor = Globale_Objekte.Button_GradientStandard_Pressed.EndColor
                        .GradientColorsPressed.FillDirection = Globale_Objekte.Button_GradientStandard_Pressed.FillDirection
                        If fo = True Then .Focus()
                    End If
                ElseIf .ButtonStyle = Resco.Controls.OutlookControls.ImageButton.ButtonType.TransparentContent Then
                    ' On OMNIA7 and Juno devices a black background of transparent-content buttons
                    ' becomes MidnightBlue; other devices keep it.
                    Select Case Platforminfo.Platforminfo.Gerätetyp
                        Case Platforminfo.Platforminfo.mögliche_Gerätetypen.OMNIA7, Platforminfo.Platforminfo.mögliche_Gerätetypen.Juno
                            If .BackColor = Color.Black Then
                                .BackColor = Color.MidnightBlue
                            End If
                    End Select
                End If
            End With
        End If

        If found = False AndAlso TypeOf ctrl Is DetailView_MideVo Then
            found = True
            With DirectCast(ctrl, DetailView_MideVo)
                ' The white background gradient is applied only when the view does not force its
                ' own gradient colour.
                If .GradientColor_erzwingen = False Then
                    .GradientBackColor = New Resco.Controls.DetailView.GradientColor(Color.White, Color.White, Resco.Controls.DetailView.FillDirection.FromTopToBottom)
                    .UseGradient = True
                End If
                For F As Integer = 0 To .Items.Count - 1
                    ' Label and text backgrounds still in the old title colour switch to the new
                    ' one; other colours stay.
                    If .Items(F).LabelBackColor = _Titel_Backcolor_alt Then .Items(F).LabelBackColor = _Titel_Backcolor_neu
                    If .Items(F).TextBackColor = _Titel_Backcolor_alt Then .Items(F).TextBackColor = _Titel_Backcolor_neu

                    If TypeOf .Items(F) Is ItemLink_MideVo Then
                        Dim il As ItemLink_MideVo = .Items(F)
                        ' Link items whose normal gradient starts at exactly this colour get a new
                        ' start and end colour pair; any other start colour is left as it is.
                        If il.GradientColor_Normal.StartColor = Color.FromArgb(254, 206, 159) Then
                            il.GradientColor_Normal.StartColor = Color.FromArgb(255, 210, 160)
                            il.GradientColor_Normal.EndColor = Color.FromArgb(255, 170, 120)
                        End If
                    End If
                Next
            End With
        End If

        If found = False AndAlso TypeOf ctrl Is Windows.Forms.Label Then
            found = True
            With DirectCast(ctrl, Windows.Forms.Label)
                ' Labels follow the same title colour swap as the detail view items.
                If .BackColor = _Titel_Backcolor_alt Then .BackColor = _Titel_Backcolor_neu
            End With
        End If

        If found = False AndAlso TypeOf ctrl Is Resco.Controls.SmartGrid.SmartGrid Then
            found = True
            With DirectCast(ctrl, Resco.Controls.SmartGrid.SmartGrid)
                ' Grids get fixed header and selection colours regardless of their current ones.
                .HeaderVistaStyle = True
                .SelectionVistaStyle = True
                .HeaderBackColor = Color.WhiteSmoke
                .HeaderForeColor = Color.Black
                .SelectionBackColor = Color.DarkBlue
                .SelectionForeColor = Color.White
            End With
        End If

        If found = False AndAlso TypeOf ctrl Is MideVo_Controls.ProgressBar_MideVo Then
            found = True
            With DirectCast(ctrl, MideVo_Controls.ProgressBar_MideVo)
                ' Progress bars get a fixed vertical gradient from light blue to dark blue with
                ' transparent middle colours.
                .BarGradientColor.StartColor = Color.FromArgb(206, 226, 252)
                .BarGradientColor.EndColor = Color.DarkBlue
                .BarGradientColor.MiddleColor1 = Color.Transparent
                .BarGradientColor.MiddleColor2 = Color.Transparent
                .BarGradientColor.FillDirection = Resco.Controls.ProgressBar.FillDirection.Vertical
            End With
        End If

        '---------------------------------------------------------------------------

        For F As Integer = 0 To ctrl.Controls.Count - 1
            '-----------------------------------------------------------
            Controls_Design_anpassen(ctrl.Controls(F))
            '-----------------------------------------------------------
        Next
    End Sub


    Private Shared Sub Controls_Design_anpassen_initialisiere_GradientBackColor(ByRef ctrl As Windows.Forms.Control)

    End Sub

    ''' <summary>
    ''' Eine verfügbare Form aus dem Cache entfernen, damit beim erneuten Aufruf auch die Systeminstallationsvariablen eingerechnet werden.
    ''' Wird als Beispiel benötigt, sobald die Mini-Keyboards hinzu programmiert wurden, oder wenn neu die Formatierungen eingestellt wurden.
    ''' </summary>
    Public Shared Sub Skalierung_Form_aus_Cache_entfernen(ByVal frm As Windows.Forms.Form)
        ' Forms are compared by reference, so only this exact instance is removed; a form not in
        ' the cache is ignored.
        For F As Integer = 0 To _skalierte_Forms.Count - 1
            If _skalierte_Forms(F) Is frm Then
                ' Leaving the loop right after RemoveAt is needed because the loop bound was fixed
                ' at the start, so continuing would index past the shortened list; only the first
                ' occurrence is removed.
                _skalierte_Forms.RemoveAt(F)
                Exit For
            End If
        Next
    End Sub

End Class
