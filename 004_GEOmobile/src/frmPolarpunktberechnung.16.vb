Imports GEO_mobile.NorbeTia.Berechnungen
Imports Resco.Controls
Imports GEO_mobile.NorbeTia.Zieleingabe_Klassen
Imports GEO_mobile.NorbeTia.Basisklassen
Imports GEO_mobile.NorbeTia.Basisklassen.Polaraufnahmen
Imports GEO_mobile.NorbeTia.Schnittstellen.Meßtachymeter.Alrinor_TPS_GSI_16

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region " 'Nicht_speichern'-Funktion "

#Region " Eigenschaften "

#End Region

#End Region

#Region " Allgemeine Test- und Hilfs-Funktionen "

#Region " Werte zuweisen "
    ''' <summary>
    ''' Makes sure the free station point exists in the point store with a position in the default
    ''' LST at placeholder coordinates and, if heights are calculated, a height in the default HST.
    ''' An empty number or "0" leaves everything untouched.
    ''' </summary>
    Private Sub Freien_Standpunkt_im_Punktspeicher_prüfen()
        Try
            Dim Punkt_mit_PNR_gesucht_und_angelegt As Boolean = False
            Dim Lageeintrag_an_Punktspeicher_angehängt As Boolean = False

            '#Region " Punktnummer des freien Standpunktes prüfen "
            '                Punkt prüfen

            If _Standpunkt Is Nothing Then
                ' An empty or "0" point number means there is no station point, so nothing is
                ' created or written.
                If ((txtPNR_1.Value = String.Empty) OrElse (txtPNR_1.Value = "0")) Then ' Dann sind alle Punktwerte leer, oder mit 0 besetzt...
                    Exit Sub
                Else
                    _Standpunkt = New Punkt
                    _Standpunkt.Punktnummer = CStr(txtPNR_1.Value)
                    Punkt_mit_PNR_gesucht_und_angelegt = True
                    Lageeintrag_an_Punktspeicher_angehängt = True
                End If
            End If
            '                Punkt prüfen 
            '  #End Region

            '#Region " Lagepunktkoordinaten prüfen | übertragen "
            If _Standpunkt_Lage Is Nothing OrElse (Punkt_mit_PNR_gesucht_und_angelegt OrElse (_Standpunkt_Lage IsNot Nothing AndAlso _Standpunkt_Lage.ID <= 0)) Then

                Dim Lageeintrag_gesucht_und_angelegt As Boolean

                '                Punktspeicher | Lage suchen, ggf. neu erstellen
                Lageeintrag_gesucht_und_angelegt = False

                If Punkt_mit_PNR_gesucht_und_angelegt Then
                    ' A point created just above takes its first position entry without a lookup.
                    _Standpunkt_Lage = _Standpunkt.Lagen.Item(0)
                Else

                    ' txtPNR_1.Tag chooses between the current-only lookup and the ALT lookup. The
                    ' flag arguments differ from the height lookup further down only in whether
                    ' position or height is requested.
                    If Not txtPNR_1.Tag Then
                        GEO_mobile.Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(_Standpunkt, _Standpunkt_Lage, _Standpunkt_Höhe, _Default_LST, _Default_HST, False, True, False)
                    Else
                        GEO_mobile.Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(_Standpunkt, _Standpunkt_Lage, _Standpunkt_Höhe, _Default_LST, _Default_HST, False, True, False)
                    End If

                    If (_Standpunkt_Lage Is Nothing) OrElse ((_Standpunkt_Lage IsNot Nothing) AndAlso (_Standpunkt_Lage.ID <= 0)) Then ' Keine Lage unter diesem LST vorhanden! 
                        _Standpunkt_Lage = New Lage
                        Lageeintrag_gesucht_und_angelegt = True
                    End If
                End If

                ' Only the first non-ALT entry with the default LST is reused. If none matches,
                ' the flag stays True and the new entry is appended below.
                If Lageeintrag_gesucht_und_angelegt Then

                    ' Prüfen, ob es neben dem Lageeintrag auch eine ID gibt. Ist das der Fall, nur diese ID übernehmen, und so die 
                    ' vorhandene Lage noch mal 'updaten'.
                    ' Dadurch wird verhindert, daß die Gesamtlage gelöscht wird, alleine weil die ID auf 0 gesetzt und dann in die Kopfdaten geschrieben wurde.

                    For i As Integer = 0 To _Standpunkt.Lagen.Count - 1
                        If (_Standpunkt.Lagen.Item(i).Lagestatus = _Default_LST) AndAlso Not (_Standpunkt.Lagen.Item(i).ist_Alt_Lage) Then
                            Lageeintrag_gesucht_und_angelegt = False
                            _Standpunkt_Lage.ID = _Standpunkt.Lagen.Item(i).ID
                            _Standpunkt_Lage.Punkt_ID = _Standpunkt.Lagen.Item(i).Punkt_ID
                            _Standpunkt.Lagen.Item(i) = _Standpunkt_Lage
                            Exit For
                        End If
                    Next
                End If
                '                Punktspeicher | Lage suchen, ggf. neu erstellen 


                ' Koordinaten 1000 | 5000
                _Standpunkt_Lage.Lagestatus = _Default_LST
                ' Set for found and new entries alike, so any stored coordinates are replaced by X
                ' 5000 and Y 1000.
                _Standpunkt_Lage.X = 5000
                _Standpunkt_Lage.Y = 1000

                ' Lageeintrag 'Aufhängen'
                If Lageeintrag_gesucht_und_angelegt = True AndAlso Nicht_Speichern = False Then
                    ' Appends only when no existing entry was reused, so the list never gets a
                    ' second entry for the same LST.
                    _Standpunkt.Lagen.Add(_Standpunkt_Lage)
                End If

                ' A reused entry was changed in place, so the global update below is needed here
                ' as well.
                Lageeintrag_an_Punktspeicher_angehängt = True

            End If
            '#End Region

            '#Region " Höhenpunktkoordinate prüfen | übertragen "
            If chkMitHöhenberechnung.Checked Then


                ' Same entry conditions as for the position, checked against the height.
                If _Standpunkt_Höhe Is Nothing OrElse (Punkt_mit_PNR_gesucht_und_angelegt OrElse (_Standpunkt_Höhe IsNot Nothing AndAlso _Standpunkt_Höhe.ID <= 0)) Then


                    Dim Höheneintrag_gesucht_und_angelegt As Boolean

                    '                Punktspeicher | Höhe suchen, ggf. neu erstellen
                    Höheneintrag_gesucht_und_angelegt = False

                    If Punkt_mit_PNR_gesucht_und_angelegt Then

                        ' A newly created point with no heights at all gets a new height entry.
                        If _Standpunkt.Höhen.Count > 0 Then
                            _Standpunkt_Höhe = _Standpunkt.Höhen.Item(0)
                        Else ' Keine Höhe unter irgend einem HST vorhanden! 
                            _Standpunkt_Höhe = New Höhe
                            Höheneintrag_gesucht_und_angelegt = True
                        End If
                    Else

                        If Not txtPNR_1.Tag Then
                            GEO_mobile.Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(_Standpunkt, _Standpunkt_Lage, _Standpunkt_Höhe, _Default_LST, _Default_HST, False, False, True)
                        Else
                            GEO_mobile.Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(_Standpunkt, _Standpunkt_Lage, _Standpunkt_Höhe, _Default_LST, _Default_HST, False, False, True)
                        End If
                        If (_Standpunkt_Höhe Is Nothing) OrElse ((_Standpunkt_Höhe IsNot Nothing) AndAlso (_Standpunkt_Höhe.ID <= 0)) Then ' Keine Höhe unter diesem HST vorhanden! 
                            _Standpunkt_Höhe = New Höhe
                            Höheneintrag_gesucht_und_angelegt = True
                        End If

                    End If

                    ' From here on the entry gets the default HST and the starting value 100.
                    ' The search above decides, through its flag, whether a new entry replaces
                    ' an existing one or is appended.
                    If _Standpunkt_Höhe Is Nothing Then _Standpunkt_Höhe = New Höhe
                    _Standpunkt_Höhe.Höhenstatus = _Default_HST
                    _Standpunkt_Höhe.ci = 100

                    ' For a non-local station the height from the control targets replaces 100.
                    ' Double.MinValue means no height could be derived, so 100 stays.
                    If Not als_örtlichen_Standpunkt_berechnen_Prüfung() Then
                        Dim Höhe As Double = Berechne_Standpunkthöhe_aus_Anschlusszielen(False, True, Nothing)
                        If Höhe <> Double.MinValue Then _Standpunkt_Höhe.ci = Höhe
                    End If


                    If Höheneintrag_gesucht_und_angelegt Then

                        ' Prüfen, ob es neben der Höhe auch eine ID gibt. Ist das der Fall, nur diese ID übernehmen, und so die 
                        ' vorhandene Höhe noch mal 'updaten'.
                        ' Dadurch wird verhindert, daß die Gesamtlage gelöscht wird, alleine weil die ID auf 0 gesetzt und dann in die Kopfdaten geschrieben wurde.

                        For i As Integer = 0 To _Standpunkt.Höhen.Count - 1
                            ' Only the first non-ALT height with the default HST is replaced.
                            ' Without a match the new height is appended below.
                            If (_Standpunkt.Höhen.Item(i).Höhenstatus = _Default_HST) AndAlso Not (_Standpunkt.Höhen.Item(i).ist_Alt_Höhe) Then
                                Höheneintrag_gesucht_und_angelegt = False
                                _Standpunkt_Höhe.ID = _Standpunkt.Höhen.Item(i).ID
                                _Standpunkt_Höhe.Punkt_ID = _Standpunkt.Höhen.Item(i).Punkt_ID
                                _Standpunkt.Höhen.Item(i) = _Standpunkt_Höhe
                                Exit For
                            End If
                        Next

                    End If

                    If Höheneintrag_gesucht_und_angelegt = True AndAlso Nicht_Speichern = False Then
                        _Standpunkt.Höhen.Add(_Standpunkt_Höhe)
                    End If

                    ' Reuses the position flag so that a height change alone also triggers the
                    ' global update.
                    Lageeintrag_an_Punktspeicher_angehängt = True

                End If
            End If
            '#End Region
            If Nicht_Speichern = False Then
                If Lageeintrag_an_Punktspeicher_angehängt Then
                    Funktionen.Punkt_Global_aktualisieren(_Standpunkt, False, False, -1)
                End If
            End If


        Catch ex As Exception
            ' Errors are only shown. The fields may stay partly assigned.
            Funktionen.Fehlerdialog(ex, "Fehler beim Prüfen des freien Standpunktes im Speicher!")
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Es existiert mindestens ein Zielpunkt.
    ''' </summary>
    Private Function Fortgesetzte_Messung_Zielpunkte_vorhanden() As Boolean
        ' The list must be set whenever the checkbox is checked, because Count is read without a
        ' Nothing check. Points with an empty or "0" number are ignored, and the first one coded
        ' Anschluss_YXZ or Anschluss_YX ends the search with True.
        If chkFortgesetzteMessung.Checked = True AndAlso _Fortgesetzte_Messung_vorherige_Punkte.Count > 0 Then
            For i As Integer = 0 To _Fortgesetzte_Messung_vorherige_Punkte.Count - 1
                If _Fortgesetzte_Messung_vorherige_Punkte(i).PNR.Trim = "" OrElse _Fortgesetzte_Messung_vorherige_Punkte(i).PNR.Trim = "0" Then
                Else
                    Select Case _Fortgesetzte_Messung_vorherige_Punkte(i).Punktcode_SelectedIndex
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                            Return True
                    End Select
                End If
            Next
        End If
        Return False
    End Function

#End Region

#Region " 'als örtlichen Standpunkt berechnen' "

    ''' <summary>
    ''' Die globale Koordinate des Standpunktes soll nicht im System angelegt, sondern im aktuellen Lagestatus als 5000|1000 abgewickelt werden, der LST mit den globalen Koordinaten wird als Default-LST wieder hergestellt.
    ''' </summary>
    ''' <remarks>
    ''' Bedingungen zur Abfrage, ob örtlicher Standpunkt berechnet werden soll:
    ''' -nur bei freier Stationierung
    ''' -Wenn der erste Standpunkt laut Codierung nicht örtlich interpretiert wird
    ''' -Wenn der aktuelle LST der lokale LST laut INI ist oder lokal abgebildet wird
    ''' -Wenn die erste Zielerfassung die zu bearbeitende Berechnung ist
    ''' </remarks>
    Private Function als_örtlichen_Standpunkt_berechnen_Prüfung() As Boolean
        If Not chkFreieStationierung.Checked Then
            Return False
        End If
        If Not Globale_Objekte.Parameter.Auswertung_Codierung_erster_Standpunkt_örtlich_interpretiert Then
            ' The current LST counts as local if it is the LST from the project INI or if its
            ' projection is local.
            If Globale_Objekte.Parameter.LST = _lokaler_LST_laut_INI OrElse Globale_Objekte.Parameter.Lagestatus_aktuell.Abbildungsvorschrift = Lagestatus.Abbildungsvorschriften.lokal Then
                ' Only the first Ziele_erfassen calculation in the stack decides. It gives True
                ' only if it is the calculation being edited. If the stack holds no such
                ' calculation, the result is True.
                Dim Bs As List(Of Berechnung) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(CStr(Globale_Objekte.MeßstapelIndex))
                For i As Integer = 0 To Bs.Count - 1
                    Select Case Bs(i).Typ
                        Case Berechnung.Typdefinitionen.Ziele_erfassen
                            If _Berechnung_zum_Bearbeiten Is Nothing Then
                                Return False
                            End If
                            Return Bs(i).ID = _Berechnung_zum_Bearbeiten.ID
                    End Select
                Next
                Return True
            End If
        End If
        Return False
    End Function

#End Region

#Region " Ziele eingeben | Standpunkt berechnen | LST abfragen "

    ''' <summary>
    ''' Es existieren keine Zielpunkte.
    ''' </summary>
    Private Function Abfrage_örtliches_System_wenn_keine_Ziele_vorhanden() As Boolean
        Try
            ' The INI value must be exactly "1", and at least two polar points are required.
            ' Otherwise the function returns True without asking.
            If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Polar_freier_Standpunkt_ohne_Ziele_immer_örtlich) = "1" AndAlso (chkFortgesetzteMessung.Checked = False) AndAlso (chkFreieStationierung.Checked = True) AndAlso (_Polarpunkte.Count >= 2) Then
                ' Counts the points coded Anschluss_YXZ or Anschluss_YX.
                Dim HzT_vorhanden As Integer = 0
                For i As Integer = 0 To _Polarpunkte.Count - 1
                    Select Case _Polarpunkte(i).Punktcode_SelectedIndex
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                            HzT_vorhanden += 1
                        Case Else
                            ' Lage- oder Höhen-Anschlusszielpunkt liegt vor.
                    End Select
                Next
                ' The user is asked only if there are no such points and the current LST is not
                ' already local.
                If HzT_vorhanden = 0 AndAlso Globale_Objekte.Parameter.LST <> _lokaler_LST_laut_INI AndAlso Globale_Objekte.Parameter.Lagestatus_aktuell.Abbildungsvorschrift <> Lagestatus.Abbildungsvorschriften.lokal Then
                    Dim Berechnung_bereits_ausgeführt As Boolean = False
                    ' Checks whether the calculation being edited is already stored in the stack
                    ' as Ziele_erfassen. Without one being edited, the flag stays False.
                    If _Berechnung_zum_Bearbeiten IsNot Nothing Then
                        Dim Bs As List(Of Berechnung) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(CStr(Globale_Objekte.MeßstapelIndex))
                        For i As Integer = 0 To Bs.Count - 1
                            If (Bs(i).Typ = Berechnung.Typdefinitionen.Ziele_erfassen) AndAlso (Bs(i).ID = _Berechnung_zum_Bearbeiten.ID) Then
                                Berechnung_bereits_ausgeführt = True
                                Exit For
                            End If
                        Next
                    End If
                    If Berechnung_bereits_ausgeführt Then
                        Dim t As String = "Keine Zielpunkte vorhanden, örtliche Koordinaten berechnen?"
                        t &= Environment.NewLine & Environment.NewLine & ">> LST wird auf '" & _lokaler_LST_laut_INI & "' (lokal) umgestellt"
                        ' Answering No to the switch leads to a second question: local coordinates
                        ' in the current LST. Yes there returns True, No returns False.
                        If Funktionen.Messagebox_mit_Standardbuttons_anzeigen(t, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton)) = MsgBoxResult.No Then
                            If Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Örtliche Koordinaten im LST " & Globale_Objekte.Parameter.LST & " erstellen?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton)) = MsgBoxResult.Yes Then
                                Return True
                            Else
                                Return False
                            End If
                        Else
                            ' The local state is checked again right before the LST is switched.
                            If Globale_Objekte.Parameter.LST <> _lokaler_LST_laut_INI AndAlso Globale_Objekte.Parameter.Lagestatus_aktuell.Abbildungsvorschrift <> Lagestatus.Abbildungsvorschriften.lokal Then
                                ' Only if adding the LST succeeds are the LST and default
                                ' switched. Clearing position and height makes
                                ' Freien_Standpunkt_im_Punktspeicher_prüfen look both up again
                                ' under the new LST.
                                If Funktionen.LST_zum_Projekt_hinzu(_lokaler_LST_laut_INI, True, 0, 0) = True Then
                                    Globale_Objekte.Parameter.LST = _lokaler_LST_laut_INI
                                    _Default_LST = _lokaler_LST_laut_INI
                                    _Standpunkt_Lage = Nothing
                                    _Standpunkt_Höhe = Nothing
                                End If
                            End If
                        End If
                    Else
                        ' If the calculation is not stored yet, only the question about the
                        ' current LST is asked.
                        If Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Örtliche Koordinaten im LST " & Globale_Objekte.Parameter.LST & " erstellen?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton)) = MsgBoxResult.Yes Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are only logged, and the function then returns True.
            Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler bei der 'örtliches System'-Abfrage.", False)
        End Try
        ' Reached when the question does not apply, after a switch to the local LST, or after an
        ' error. All of these count as True.
        Return True
    End Function

#End Region


End Class
