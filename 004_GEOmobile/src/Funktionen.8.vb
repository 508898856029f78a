' Provides shared helpers for point-number entry fields, property-field prefill, fullscreen
' switching, the symbol-code/remark link, Y-coordinate import adjustment, overlay dialogs and a
' quick height lookup. Key handling filters characters by setting Handled, while PNR_Inkrement
' turns a point number plus a step into the next number. The fullscreen methods share
' _Fullscreen_initialisiert, so switching off only acts after a prior switch-on. Inputbox and
' Messwerte_Punktnavigation_Dialog both block by sleeping and calling Application.DoEvents until
' their control's DialogResult leaves None. The navigation dialog keeps its control and overlay in
' shared fields so the KeyDown and KeyPress handlers can forward keys to it.
Imports System.Environment
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports GEO_mobile.Globale_Objekte
Imports GEO_mobile.GEOINT_INI
Imports System.Threading
Imports NorbeTia.Basis
Imports NorbeTia.Formeln
Imports MideVo_Controls

Partial Public NotInheritable Class Funktionen

#Region "Punktnummern (Eingabefeld)"
    ''' <summary>
    ''' Resolves each point's current position for LST and measures the string length of Runden(Y,
    ''' 0). For example, if rounding gives 32512346, the count is 8. Längste_Y_Koordinate is only
    ''' overwritten on a strictly greater count, so the first point with the longest count wins. The
    ''' caller's value is kept if no point has a position. Returns 0 when Punkte is empty.
    ''' </summary>
    Public Shared Function Ermittle_größte_Anzahl_Y_Vorkommastellen_im_Projekt(Optional ByVal LST As String = "", Optional ByRef Längste_Y_Koordinate As Double = 0.0) As Integer
        Dim NEU_Lage As Lage = Nothing 'NEU
        Dim NEU_Höhe As Höhe = Nothing
        Dim i_NEU As Integer                                    ' Schleifenvariable aktuelle Vorkommastellen velgleich
        Dim Max_Vorkommastellen_Y As Integer = 0               ' Längste Anzahl Vorkommastellen der Y-Koordinate im Projekt

        For i_NEU = 0 To Punkte.Count - 1
            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkte(i_NEU), NEU_Lage, NEU_Höhe, LST, "", False, True, False)
            If NEU_Lage IsNot Nothing Then
                ' A negative Y counts its minus sign as one character of the length.
                Dim aktuelle_Vorkommastellen As Integer = Global.NorbeTia.Basis.Funktionen.Runden(NEU_Lage.Y, 0).ToString.Length
                If aktuelle_Vorkommastellen > Max_Vorkommastellen_Y Then
                    Max_Vorkommastellen_Y = aktuelle_Vorkommastellen
                    Längste_Y_Koordinate = NEU_Lage.Y
                End If
            End If
        Next i_NEU
        Return Max_Vorkommastellen_Y
    End Function

    ''' <summary>
    ''' Suppresses a key by setting Handled to True and never sets it back to False, so the caller
    ''' must pass in False. Digits and Backspace leave Handled untouched. When the whole text is
    ''' selected, the typed key replaces it, so the length and dot checks are skipped; an empty
    ''' field with zero selection also counts as fully selected.
    ''' </summary>
    Public Shared Sub PNR_Eingabefeld_verarbeite_Tastendruck(ByVal KeyChar As Char, ByVal DV_Item As Resco.Controls.DetailView.Item, ByRef Handled As Boolean, Optional ByVal Punkt_erlaubt As Boolean = True, Optional ByVal mehrere_Punkte_erlaubt As Boolean = False, Optional ByVal Punkt_nur_zulässig_wenn_Zahl_vorangestellt As Boolean = False, Optional ByVal Anzahl_mögliche_Nachkommastellen As Integer = 1)
        Dim Textmarkierung_vorhanden As Boolean = False
        If TypeOf DV_Item Is ItemTextBox_MideVo Then
            If CType(DV_Item, ItemTextBox_MideVo).SelectionLength = DV_Item.Text.Length Then
                Textmarkierung_vorhanden = True
            End If
        ElseIf TypeOf DV_Item Is ItemNumeric_MideVo Then
            If CType(DV_Item, ItemNumeric_MideVo).SelectionLength = DV_Item.Text.Length Then
                Textmarkierung_vorhanden = True
            End If
        End If


        Select Case Char.ToLower(KeyChar)
            Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9" 'Zahlenfelddaten
                If Textmarkierung_vorhanden = False Then
                    ' An Integer.MaxValue limit means unlimited decimals, and the check is also
                    ' skipped when several dots may be entered.
                    If Punkt_erlaubt = True AndAlso mehrere_Punkte_erlaubt = False AndAlso Anzahl_mögliche_Nachkommastellen <> Integer.MaxValue Then
                        'begrenzte Nachkommastellenzahl: Prüfung, ob Maximum (weitere Nachkommastellen nicht zulässig) schon erreicht ist
                        If Not DV_Item.Value Is Nothing AndAlso DV_Item.Text.Contains(".") = True Then
                            'Format beinhaltet Punkt
                            Dim Position_Punkt As Integer = DV_Item.Text.IndexOf(".")
                            ' Digits after the dot. For "12.3", the dot is at index 2, giving 4 -
                            ' 1 - 2 = 1. With the default limit of 1, a further digit is rejected.
                            Dim Anzahl_NKs As Integer = DV_Item.Text.Length - 1 - Position_Punkt
                            If Anzahl_NKs >= Anzahl_mögliche_Nachkommastellen Then
                                Handled = True
                            End If
                        End If
                    End If
                End If
            ' The dot is rejected when dots are not allowed, when a leading digit is required but
            ' the field is empty, or when a dot already exists and only one may be present.
            Case "."  'Punkt-Abfrage

                If Punkt_erlaubt = True Then
                    If Textmarkierung_vorhanden = False Then
                        ' No value yet means the dot would be the first character.
                        If DV_Item.Value Is Nothing Then
                            'bisher kein Wert eingegeben
                            If Punkt_nur_zulässig_wenn_Zahl_vorangestellt = True Then
                                'Punkt nur als zulässig erklären, wenn mindestens eine Zahl davor steht
                                Handled = True
                            End If
                        Else
                            'Wert (vermutlich eine Zahl) ist eingegeben
                            If DV_Item.Text.Length > 0 Then
                                ' IndexOf finds an existing dot; a second one is only accepted
                                ' when mehrere_Punkte_erlaubt is True.
                                If DV_Item.Text.IndexOf(".") >= 0 AndAlso mehrere_Punkte_erlaubt = False Then
                                    Handled = True
                                End If
                            Else
                                If Punkt_nur_zulässig_wenn_Zahl_vorangestellt = True Then
                                    'Punkt nur als zulässig erklären, wenn mindestens eine Zahl davor steht
                                    Handled = True
                                End If
                            End If
                        End If
                    End If
                Else
                    'Punkt ist nicht zulässig
                    Handled = True
                End If
            ' The comma itself is always swallowed; only the dot sent through SendKeys can reach
            ' the field.
            Case ","
                Handled = True
                'Das Komma des Nummernblocks wird genutzt zur Anzeige der Inkrement-Vorbelegung
                SendKeys(".")
            ' Backspace is the only non-digit, non-separator key let through.
            Case ChrW(Keys.Back)
                'Löschtaste: ok
            Case Else
                ' alle anderen Tastendrucke als unzulässig erklären
                Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Nothing or blank input gives "0". Otherwise dots are swapped for commas before
    ''' Convert.ToDecimal, which reads the string with the current culture, and commas are swapped
    ''' back afterwards. For example, "100.5" with a PN_Inkrement of "1" gives 101,5 and then
    ''' "101.5". A fixed step of 0 means Parameter.PN_Inkrement is used. Non-numeric text raises an
    ''' exception to the caller.
    ''' </summary>
    Public Shared Function PNR_Inkrement(ByVal PNR_Ausgang As String, Optional ByVal Dekrement As Boolean = False, Optional ByVal fester_Inkrement_Wert As Decimal = 0) As String
        If PNR_Ausgang Is Nothing OrElse PNR_Ausgang.Trim = String.Empty Then
            Return "0"
        Else
            Dim Ergebnis As String
            ' Dekrement flips the sign of the step, so "5" decremented by 1 gives "4".
            Ergebnis = (Convert.ToDecimal(PNR_Ausgang.Replace(".", ",")) + (If(Dekrement = True, -1, 1) * If(fester_Inkrement_Wert = 0, Convert.ToDecimal(Parameter.PN_Inkrement.Replace(".", ",")), fester_Inkrement_Wert))).ToString().Replace(",", ".").Trim
            'Prüfung, ob Ergebnis aus negativem Startwert durch Dekrementierung entstanden ist
            If Ergebnis.StartsWith("-") Then
                Return "0"
            Else
                Return Ergebnis
            End If
        End If

    End Function

    ''' <summary>
    ''' Treats the entries ".0" to ".8" as a shortcut. The digit selects the object-type combobox
    ''' index and the Parameter entry whose point number is incremented into the field. Returns True
    ''' only when such a shortcut was handled, so the caller knows the text was replaced. For
    ''' example, ".2" selects index 2 and writes PNR_Inkrement(Parameter(2)).
    ''' </summary>
    Public Shared Function PNR_Eingabefeld_Inkrement_und_OA_Automatik(ByRef Eingabefeld As ItemTextBox_MideVo, ByRef Combo_OA As ItemCombobox_MideVo, ByVal Ausgangs_PNR_für_Inkrement As String) As Boolean
        Dim Index_für_Inkrement As Integer
        ' Nothing becomes "0", which then falls to Case Else and returns False.
        If Eingabefeld.Text Is Nothing Then
            Eingabefeld.Text = "0"
        Else
            Eingabefeld.Text = Eingabefeld.Text.Trim
        End If

        Select Case Eingabefeld.Text
            ' ".9" is not listed and is therefore returned as not handled.
            Case ".0", ".1", ".2", ".3", ".4", ".5", ".6", ".7", ".8"                 'Inkrement
                'Zahl nach "." wird als Index zur Bestimmung des entsprechenden Eingabefeldes benutzt z.B. ".2" bedeutet 2. Eingabefeld wählen
                Index_für_Inkrement = CInt(Eingabefeld.Text.Substring(1, 1))

                'Objektart automatisch setzen
                Combo_OA.SelectedIndex = Index_für_Inkrement

                Eingabefeld.Text = PNR_Inkrement(Parameter(Index_für_Inkrement))
                Return True

            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Fills the property fields from the stored point matching PNR. An unknown PNR leaves all
    ''' fields untouched. Each field is set in its own Try so that one failing assignment does not
    ''' stop the others. Empty strings are written as Nothing, which clears the field instead of
    ''' showing an empty value.
    ''' </summary>
    Public Shared Sub PNR_Eigenschaftsfelder_vorbelegen(ByVal PNR As String, ByVal ist_Alt As Boolean, ByRef SY As Resco.Controls.DetailView.Item, ByRef ABM As Resco.Controls.DetailView.ItemNumeric, ByRef OA As Resco.Controls.DetailView.Item, ByRef GST As Resco.Controls.DetailView.ItemNumeric, ByRef KST As Resco.Controls.DetailView.ItemNumeric, ByRef DES As Resco.Controls.DetailView.ItemNumeric)
        'SY, ABM, OA erst mal für die Aktualisierung ausführen, weil die auch im Fall der Verwendung einer leeren Lagestufe (bei Kartenpunkten auf dem Plan) gefüllt werden sollen, wobei dann nicht über die Lagestufe der PNR zugegriffen werden kann.
        Dim myP As Punkt = Nothing

        'PNR-Eigenschaften zur (geänderten) PNR im Punktsystem holen
        Dim this_Index As Integer = -1
        myP = Ermittle_Punkt_zu_PNR(PNR, this_Index)

        If myP Is Nothing Then
            Return
        End If

        'Symbolcode
        Try
            SY.Value = If(myP.Symbolcode = "", Nothing, myP.Symbolcode)
        Catch ex As Exception
        End Try

        'Abmarkung
        Try
            ABM.Value = If(myP.ALKIS_Abmarkung = "", Nothing, myP.ALKIS_Abmarkung)
        Catch ex As Exception
        End Try

        'Objektart
        Try
            ' The OA item must be an ItemCombobox_MideVo; otherwise the cast fails and the object
            ' type is left as it was.
            CType(OA, ItemCombobox_MideVo).SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(myP.ALKIS_Objektart)
        Catch ex As Exception
        End Try

        '---- Zur Vorbelegung von GST, KST und DES müssen - je nach Lagestufe - die Lage- und Höhenstufe des NEU- oder ALT-Punktes herangezogen werden.
        Dim Lagestufe As Lage = Nothing
        ' The preferred position stage (ALT or NEU) is tried first, and the other one only when
        ' the first yields Nothing.
        If ist_Alt Then
            'Alt----
            'Bevorzugt ALT prüfen
            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(myP, Lagestufe, Nothing, "", "", True, True, False)
            If Lagestufe Is Nothing Then
                'ALT-Punkt nicht (vollständig) vorhanden, dann aber NEU prüfen
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(myP, Lagestufe, Nothing, "", "", True, True, False)
            End If
        Else
            'NEU----
            'Bevorzugt NEU prüfen
            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(myP, Lagestufe, Nothing, "", "", True, True, False)
            If Lagestufe Is Nothing Then
                'NEU-Punkt nicht (vollständig) vorhanden, dann aber ALT prüfen
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(myP, Lagestufe, Nothing, "", "", True, True, False)
            End If
        End If

        ' When neither stage exists, GST, KST and DES keep their previous values.
        If Lagestufe Is Nothing = False Then
            'Genauigkeitsstufe
            Try
                GST.Value = If(Lagestufe.ALKIS_Genauigkeitsstufe = "", Nothing, Lagestufe.ALKIS_Genauigkeitsstufe)
            Catch ex As Exception
            End Try
            'Koordinatenstatus
            Try
                KST.Value = If(Lagestufe.ALKIS_Koordinatenstatus = "", Nothing, Lagestufe.ALKIS_Koordinatenstatus)
            Catch ex As Exception
            End Try
            Try
                'Description
                DES.Value = If(Lagestufe.ALKIS_Description = "", Nothing, Lagestufe.ALKIS_Description)
            Catch ex As Exception
            End Try
        End If
    End Sub
#End Region

#Region "Fullscreen"
    ''' <summary>
    ''' Sets the flag only after both engine calls succeed, so a failure leaves
    ''' Vollbildmodus_deaktivieren doing nothing.
    ''' </summary>
    Public Shared Sub Vollbildmodus_aktivieren()
        _Fullscreen_Engine.InitFullScreen()
        _Fullscreen_Engine.DoFullScreen(True)
        _Fullscreen_initialisiert = True
    End Sub

    ''' <summary>
    ''' Without a prior activation nothing happens, so repeated calls are harmless.
    ''' </summary>
    Public Shared Sub Vollbildmodus_deaktivieren()
        If _Fullscreen_initialisiert = True Then
            _Fullscreen_Engine.DoFullScreen(False) 'ACHTUNG: Durch "False", Parameterübergabe ist wichtig, weil sonst der Fullscreen-Wechsel vom Engine intern als Wechsel von Full auf Nonfull erkannt wird und dann nicht erneut als Maximized aktiviert wird (Absturzgefahr!), Parameter mit False muss daher bestehn bleiben!!!                
            _Fullscreen_initialisiert = False
        End If
    End Sub

    ''' <summary>
    ''' Lets callers align the flag with a fullscreen state set elsewhere, which controls whether
    ''' Vollbildmodus_deaktivieren acts.
    ''' </summary>
    Public Shared Sub Vollbildmodus_initialisiere_Status(ByVal Vollbild_initialisiert As Boolean)
        _Fullscreen_initialisiert = Vollbild_initialisiert
    End Sub

    ''' <summary>
    ''' Applies the same switch to myfrmMain first and then up the Parent chain, each with
    ''' ist_Parent_Untersuchung True, before changing frm itself. Minimizing only changes forms that
    ''' are currently borderless, and restoring only changes forms that have a border, so forms
    ''' already in the target state are skipped. For myfrmMain itself the main-form recursion is
    ''' skipped, which stops endless recursion.
    ''' </summary>
    Public Shared Sub Form_Minimize(ByRef frm As Form, Optional ByVal Minimize As Boolean = True, Optional ByVal ist_Parent_Untersuchung As Boolean = False)
        If Minimize = True Then
            If Not frm Is myfrmMain Then
                Form_Minimize(myfrmMain, True, True)
            End If
            If Not frm.Parent Is Nothing Then
                'Rekursion der Parents
                Form_Minimize(frm.Parent, True, True)
            End If

            ' A borderless form is treated as fullscreen, so fullscreen mode is switched off
            ' before a border and window buttons are given back.
            If frm.FormBorderStyle = FormBorderStyle.None Then
                'Sollte vergrößert sein
                Vollbildmodus_deaktivieren()

                'Windows-Zustände wiederherstellen
                frm.FormBorderStyle = FormBorderStyle.FixedDialog
                frm.WindowState = FormWindowState.Normal
                frm.ControlBox = True
                frm.MinimizeBox = True
                frm.MaximizeBox = True
                NativeMethods.ShowWindow(frm.Handle, 6)
            End If
        Else

            If Not frm Is myfrmMain Then
                Form_Minimize(myfrmMain, False, True)
            End If
            If Not frm.Parent Is Nothing Then
                'Rekursion der Parents
                Form_Minimize(frm.Parent, False, True)
            End If
            ' A form with a border is treated as non-fullscreen and becomes borderless without
            ' window buttons.
            If Not frm.FormBorderStyle = FormBorderStyle.None Then
                'Sollte klein sein
                Vollbildmodus_aktivieren()
                'Windows-Zustände wiederherstellen
                frm.FormBorderStyle = FormBorderStyle.None
                frm.WindowState = FormWindowState.Normal
                frm.ControlBox = False
                frm.MinimizeBox = False
                frm.MaximizeBox = False
                NativeMethods.ShowWindow(frm.Handle, 8)
                ' DoEvents lets the window changes be processed before focus is set.
                Application.DoEvents()
                ' Only the form originally asked for gets focus, not the main form or parents
                ' reached by recursion.
                If ist_Parent_Untersuchung = False Then
                    frm.Focus()
                End If
            End If
        End If
    End Sub

#End Region

#Region "AUTOGRAF"

    ''' <summary>
    ''' Keeps symbol code and remark in step according to the INI mode (0 to 3). Under mode 3, a
    ''' symbol change wins over a remark change. Any other mode value returns without changes. The
    ''' first match in the symbol list is used in either direction.
    ''' </summary>
    Public Shared Sub Beziehung_SY_Bemerkung(ByRef SY As Resco.Controls.DetailView.Item, ByRef BEM As Resco.Controls.DetailView.Item, ByVal SY_geändert As Boolean, ByVal BEM_geändert As Boolean, Optional ByVal Polarpunkte As List(Of Polarpunkt) = Nothing, Optional ByVal GPS_Punkte As List(Of GPS_Punkt) = Nothing, Optional ByVal aktuelle_Position_in_Berechnung As Integer = -1, Optional ByVal Gewählte_Bemerkung_aus_Auswahlhilfe As String = Nothing)

        Try
            'Beziehung SY / Bemerkung ablesen
            Dim Beziehung = INI_Wert_lesen(INIWert.Beziehung_SY_BEM)
            ' bearbeite Beziehung:
            '       0: keine Beziehung
            '       1: SY -> Bemerkung
            '       2: Bemerkung -> SY
            '       3: SY -> Bemerkung und Bemerkung -> SY


            Dim BEM_ABFRAGEN As Boolean = False
            Dim SY_ABFRAGEN As Boolean = False

            'Aufteilung BEM_geändert; SY_geändert
            Select Case Beziehung
                ' Each mode only arms the direction whose source field was changed.
                Case "1"
                    '1: SY -> Bemerkung
                    If SY_geändert = True Then SY_ABFRAGEN = True

                Case "2"
                    '2: Bemerkung -> SY
                    If BEM_geändert = True Then BEM_ABFRAGEN = True

                Case "3"
                    '3: SY -> Bemerkung und Bemerkung -> SY}
                    If SY_geändert = True Then
                        SY_ABFRAGEN = True
                    Else
                        If BEM_geändert = True Then BEM_ABFRAGEN = True

                    End If
                ' Mode 0, an empty value or an unknown value ends the method here.
                Case Else
                    Return
            End Select

            '------------------------------------------------------------------------------------------------------------- 

            'Check auf Messpunkt nur wenn alle Englang- bzw- Fortesetzungssymbole herausgefiltert wurden
            Try
                '''geändert 150317 nur wenn ersterfasst wurde
                If SY_geändert = True AndAlso aktuelle_Position_in_Berechnung >= 1 AndAlso SY.Text IsNot Nothing Then

                    ' When the new symbol is one of the three configured AUTOGRAF symbols, the
                    ' remark is taken from the nearest earlier point with such a symbol. Polar
                    ' points are searched before GPS points. The position must lie inside the
                    ' list, and position 0 never searches.
                    If SY.Text.Trim = INI_Wert_lesen(INIWert.AUTOGRAF_SY_81) OrElse SY.Text.Trim = INI_Wert_lesen(INIWert.AUTOGRAF_SY_82) OrElse SY.Text.Trim = INI_Wert_lesen(INIWert.AUTOGRAF_SY_83) Then
                        If Polarpunkte IsNot Nothing AndAlso aktuelle_Position_in_Berechnung <= Polarpunkte.Count - 1 Then
                            ' Walks backwards from the previous point. For position 3, indices 2,
                            ' 1 and 0 are checked, and the first hit ends the whole method.
                            For i = aktuelle_Position_in_Berechnung - 1 To 0 Step -1
                                With Polarpunkte(i)
                                    If .SY IsNot Nothing Then
                                        If .SY.Trim = INI_Wert_lesen(INIWert.AUTOGRAF_SY_81) OrElse .SY.Trim = INI_Wert_lesen(INIWert.AUTOGRAF_SY_82) OrElse .SY.Trim = INI_Wert_lesen(INIWert.AUTOGRAF_SY_83) Then
                                            BEM.Text = Bemerkung_AUTOGRAF_Codes_entfernen(.Bemerkung)
                                            Return
                                        End If
                                    End If
                                End With
                            Next i
                        End If

                        If GPS_Punkte IsNot Nothing AndAlso aktuelle_Position_in_Berechnung <= GPS_Punkte.Count - 1 Then
                            For i = aktuelle_Position_in_Berechnung - 1 To 0 Step -1
                                With GPS_Punkte(i)
                                    If .SY IsNot Nothing Then
                                        If .SY.Trim = INI_Wert_lesen(INIWert.AUTOGRAF_SY_81) OrElse .SY.Trim = INI_Wert_lesen(INIWert.AUTOGRAF_SY_82) OrElse .SY.Trim = INI_Wert_lesen(INIWert.AUTOGRAF_SY_83) Then
                                            BEM.Text = Bemerkung_AUTOGRAF_Codes_entfernen(.Bemerkung)
                                            Return
                                        End If
                                    End If
                                End With
                            Next i
                        End If
                    End If
                End If

            Catch ex As Exception
                ' Errors here are logged and the standard symbol-list lookup still runs.
                If Debugger.IsAttached Then
                    Debugger.Break()
                End If
                Fehler_Log_Datei_schreiben(ex, "Fehler bei der Prüfung auf AUTOGRAF-Fortsetzung (SY/Bemerkung)!", False)
            End Try


            'PRÜFUNG SY / BEMERKUNG
            '-> SY auf Standard-Symbolcodes prüfen

            Dim SY_suchtext As String = "" 'Suche nach Symbolcodes laut Symbolcodes.XML im Programmverzeichnis
            Dim BEM_suchtext As String = "" 'Suche nach Bemerkungen laut Symbolcodes.XML im Programmverzeichnis
            ' Symbol codes are loaded lazily and cached in _Symbolcodes. If loading yields
            ' Nothing, the method returns without changes and loading is tried again on the next
            ' call.
            If _Symbolcodes Is Nothing Then _Symbolcodes = Funktionen_Auswahlhilfe.XML_Liste_zu_Typ(Funktionen_Auswahlhilfe.Typ.Symbolcode)
            If _Symbolcodes Is Nothing Then Return

            If SY_geändert Then
                If (SY Is Nothing) = False Then
                    SY_suchtext = SY.Text.Trim
                    ' Leading minus signs are stripped, so "-12" is looked up as "12".
                    If SY_suchtext.StartsWith("-") Then
                        SY_suchtext = SY_suchtext.TrimStart("-"c)
                    End If
                End If
            End If
            If BEM_geändert Then
                ' The remark is lowercased so that the match against Bezeichnung further down is
                ' case-insensitive.
                If (BEM Is Nothing) = False Then BEM_suchtext = BEM.Text.Trim.ToLower
            End If

            If SY_ABFRAGEN = True Then
                ' An empty or "0" symbol clears the remark.
                If Not SY_suchtext = "" AndAlso Not SY_suchtext = "0" Then
                    If String.IsNullOrEmpty(Gewählte_Bemerkung_aus_Auswahlhilfe) Then
                        'Es wurde keine Bemerkung aus der Auswahlhilfe mitübergeben
                        'dann aus SY die Bemerkung zusammenbasteln...
                        For i = 0 To _Symbolcodes.Count - 1
                            If _Symbolcodes(i).Kennung.Trim = SY_suchtext Then
                                'Bezeichnung Symbolcode gefunden
                                BEM.Text = _Symbolcodes(i).Bezeichnung

                                Exit For
                            End If
                        Next
                    Else
                        ' A remark picked in the selection helper overrides the symbol-list
                        ' lookup.
                        BEM.Text = Gewählte_Bemerkung_aus_Auswahlhilfe
                    End If
                    'Variablen abfragen
                    'gibt ein eingesetztes Variablenkürzel die Möglichkeit die Bemerkung abzufragen
                    'dazu gibt es einen Dialog im Punktsystem eine Bemerkung hinzuzufügen
                    Eigenschaftsfeld_Variablen_abfragen(BEM.Text)
                    Return
                Else
                    'Bemerkung für leeres Symbolfeld löschen (z.B. Symbolcode gelöscht)
                    BEM.Text = ""
                    Return
                End If

            End If


            ' Only reached when the symbol direction did not already return; no matching remark
            ' leaves SY unchanged.
            If BEM_ABFRAGEN Then
                'BEM auf Symbolcodes prüfen
                'SY=keiner, wenn kein SY zutreffend
                If Not BEM_suchtext = "" Then
                    For i = 0 To _Symbolcodes.Count - 1
                        If _Symbolcodes(i).Bezeichnung.ToLower.Trim = BEM_suchtext Then
                            'Bezeichnung Symbolcode gefunden
                            SY.Text = _Symbolcodes(i).Kennung
                            Exit For
                        End If
                    Next
                End If

            End If


        Catch ex As Exception
            ' Any error outside the AUTOGRAF block ends processing with an error dialog.
            Fehlerdialog(ex, "Fehler bei der Auswertung der Beziehung SY / BEM!")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Detects a Y value without zone prefix by its digit count and adds 30,000,000. The comma
    ''' search matches the decimal separator of a comma culture. For example, 4512345.67 prints as
    ''' "4512345,67", the comma sits at index 7, and the result is 34512345.67. Under a dot culture
    ''' only integral 7-character values match. Errors are logged and the input is returned
    ''' unchanged.
    ''' </summary>
    Public Shared Function Import_Y_Koordinate_bei_LST_489_prüfen(ByVal Y_Koordinate As Double) As Double
        Dim Y_MR As Integer 'Prüfung auf Meridianstreifensystem
        Try
            'Leider kann hier kein via Parameter mitgeteilter LST-Ausgang berücksichtigt werden, da für das ImportMapping keine Weitergabe des aktuellen LST vorgesehen.
            'Deshalb muss hier eine Unterscheidung über die Stellenzahl der Y-Koordinate getroffen werden (Hochkommastellen/Gesamtlängen etc.)
            Y_MR = Y_Koordinate.ToString.IndexOf(",")
            If Y_MR = 7 OrElse (Y_MR = -1 AndAlso Y_Koordinate.ToString.Length = 7) Then

                'Es handelt sich sehr wahrscheinlich um ein Meridianstreifensystem
                '----- Prüfung Meridianstreifensystem
                Y_Koordinate += 30000000

            End If
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Fehler beim Prüfen der Y-Koordinate (Import)!", False)
        End Try
        Return Y_Koordinate
    End Function

    ''' <summary>
    ''' Without a form, centres on the screen size; with a form, it returns coordinates relative to
    ''' the form's size. The Double halves are converted to Integer by Point. For example, a width
    ''' of 240 and a control width of 100 give 120 - 50 = 70.
    ''' </summary>
    Public Shared Function zentrierte_Location_für_Control(ByVal ctrl As Control, Optional ByVal ParentForm As Form = Nothing) As Point
        If (ParentForm Is Nothing) Then
            Return New Point(Bildschirm_width() / 2 - ctrl.Width / 2, Bildschirm_height() / 2 - ctrl.Height / 2)
        Else
            Return New Point(ParentForm.Width / 2 - ctrl.Width / 2, ParentForm.Height / 2 - ctrl.Height / 2)
        End If
    End Function

#Region "Inputbox"

    ''' <summary>
    ''' Lets other code tell whether Inputbox is currently blocking in its wait loop.
    ''' </summary>
    Public Shared ReadOnly Property Inputbox_wird_angezeigt() As Boolean
        Get
            Return _Inputbox_wird_angezeigt
        End Get
    End Property
    ''' <summary>
    ''' Shows the control on a borderless overlay and blocks until the control sets DialogResult.
    ''' Returns the entered text only on OK and "" otherwise. ist_abgebrochen is True for every
    ''' result other than OK. A WaitCursor active on entry is swapped for the default cursor while
    ''' the box is shown and restored afterwards.
    ''' </summary>
    Public Shared Function Inputbox(ByVal Titel As String, ByVal Pflichteingabe As Boolean, Optional ByVal Text_Vorbelegung As String = "", Optional ByVal Feld_Beschriftung As String = "", Optional ByRef ist_abgebrochen As Boolean = False, Optional ByVal Combobox_Werte As List(Of String) = Nothing, Optional ByVal SelectionStart As Integer = 0, Optional ByVal numerischeEingabe As Boolean = False) As String
        Dim Text As String = ""
        _Inputbox_wird_angezeigt = True
        Using ctrl As New ctrlInputbox(Titel, Pflichteingabe, Text_Vorbelegung, Feld_Beschriftung, Combobox_Werte, SelectionStart, numerischeEingabe)
            Dim war_WaitCursor As Boolean = (Cursor.Current Is Cursors.WaitCursor)
            Using ovl As New MideVo_Controls.NorbeTia_OverlayForm
                If war_WaitCursor = True Then
                    Cursor_Default()
                End If
                ctrl.Location = Funktionen.zentrierte_Location_für_Control(ctrl)
                ovl.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                ovl.Controls.Add(ctrl)
                ovl.Show()

                ctrl.Start()

                Try
                    ' Do ... Loop While checks after the first pass. Sleep throttles the polling,
                    ' and DoEvents pumps messages so the control can receive input and set its
                    ' result.
                    Do
                        ' Zeitlupen-Animation
                        Threading.Thread.Sleep(UserControls_Update_Intervall_ms)

                        Application.DoEvents()
                    Loop While ctrl.DialogResult = Windows.Forms.DialogResult.None

                    If ctrl.DialogResult = Windows.Forms.DialogResult.OK Then
                        Text = ctrl.Text_eingegeben
                    End If
                Catch ex As Exception
                    Fehlerdialog(ex, "Fehler in Inputbox!")
                End Try
                ' The overlay closes before the outer Using disposes ctrl, so ctrl.DialogResult
                ' can still be read below.
                ovl.Close()
            End Using
            Application.DoEvents()

            ist_abgebrochen = (ctrl.DialogResult <> Windows.Forms.DialogResult.OK)

            If war_WaitCursor Then
                Cursor_Waitcursor()
            End If
            _Inputbox_wird_angezeigt = False
        End Using
        Return Text
    End Function
#End Region

#Region "Punktnavigation"

    ''' <summary>
    ''' Uses the same blocking overlay pattern as Inputbox but keeps the control and overlay in
    ''' shared fields so the key handlers below can reach them. Returns aktueller_Index when the
    ''' dialog is cancelled or fails, and Gewählter_Index only on OK. The control and overlay are
    ''' disposed after every run.
    ''' </summary>
    Public Shared Function Messwerte_Punktnavigation_Dialog(ByVal aktueller_Index As Integer, ByVal Maximum As Integer, ByVal Punkte_in_Berechnung As List(Of ctrlPunktnavigation.PNR_Suche_Daten), Optional ByVal Punktcode_anzeigen As Boolean = True) As Integer
        Dim Neuer_Index As Integer = aktueller_Index

        Try
            Cursor_Waitcursor()
            Application.DoEvents()

            _myPunktnavigation = New ctrlPunktnavigation(aktueller_Index, Maximum, Punkte_in_Berechnung, Punktcode_anzeigen)

            _OverlayForm_Punktnavigation = New MideVo_Controls.NorbeTia_OverlayForm
            ' KeyPreview lets the overlay receive keys before its child control, so the handlers
            ' below can forward them.
            _OverlayForm_Punktnavigation.KeyPreview = True  'für Punktnavigation-KeyDown()

            _myPunktnavigation.Location = Funktionen.zentrierte_Location_für_Control(_myPunktnavigation)
            _OverlayForm_Punktnavigation.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            _OverlayForm_Punktnavigation.Controls.Add(_myPunktnavigation)
            _OverlayForm_Punktnavigation.Show()

            Cursor_Default()
            Application.DoEvents()
            _myPunktnavigation.Setze_Fokus()
            ' Unlike Inputbox, the result is checked before the first pass.
            Do While _myPunktnavigation.DialogResult = Windows.Forms.DialogResult.None
                ' Zeitlupen-Animation
                Threading.Thread.Sleep(UserControls_Update_Intervall_ms)

                Application.DoEvents()
            Loop
            If _myPunktnavigation.DialogResult = Windows.Forms.DialogResult.OK Then
                Neuer_Index = _myPunktnavigation.Gewählter_Index
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Anzeige des Punktnavigationsdialogs!")
        End Try

        Cursor_Default()

        If _myPunktnavigation Is Nothing = False Then
            _myPunktnavigation.Dispose()
            _myPunktnavigation = Nothing
        End If

        If _OverlayForm_Punktnavigation Is Nothing = False Then
            _OverlayForm_Punktnavigation.Close()
            _OverlayForm_Punktnavigation.Dispose()
        End If

        Return Neuer_Index
    End Function

    ''' <summary>
    ''' Forwards overlay key events to the navigation control; this only happens while the dialog is
    ''' shown and _myPunktnavigation is set.
    ''' </summary>
    Private Shared Sub _OverlayForm_Punktnavigation_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _OverlayForm_Punktnavigation.KeyDown
        _myPunktnavigation.KeyDown(sender, e)
    End Sub

    Private Shared Sub _OverlayForm_Punktnavigation_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _OverlayForm_Punktnavigation.KeyPress
        _myPunktnavigation.KeyPress(sender, e)
    End Sub

#End Region

#Region "GPS"

    ''' <summary>
    ''' Prefers the height for the configured HST and otherwise takes the first stored height,
    ''' returning its ci value. An unknown PNR or a point without heights gives 0.0, which a caller
    ''' cannot tell apart from a stored zero.
    ''' </summary>
    Public Shared Function Höhe_zu_PNR_anhand_Punktspeicher(ByVal PNR As String) As Double
        '150705
        'Schnelle Ermittlung der Höhe zu einer PNR
        Dim myP As Punkt = Nothing

        Dim this_Index As Integer = -1
        myP = Ermittle_Punkt_zu_PNR(PNR, this_Index)
        If myP Is Nothing = False Then
            Dim H As Höhe = myP.Höhe_zu_HST_nur_aktuell(Parameter.HST)
            If Not H Is Nothing Then
                Return H.ci
            Else
                If myP.Höhen.Count > 0 Then
                    Return myP.Höhen(0).ci
                End If
            End If
        End If
        Return 0.0
    End Function

#End Region


End Class
