' Resolves the up to four starting points of a calculation step, merges a newly computed point
' with its stored record, and marks competing calculation steps as ignored. For each starting
' point, Ausgangspunkte_ermitteln loads the point and then picks a NEU or ALT position according
' to the flag stored on the step. When data is missing it asks the user through choice dialogs, or
' opens the point-editing form through Fehlenden_Punkt_nachtragen and Fehlende_Lage_nachtragen.
' Its outcome reaches the caller through the fields _Neuauswertung_Abbruch and
' _Berechnung_überspringen and through the ByRef arrays. Mittelung_und_Differenzen_prüfen adds the
' stored positions and heights to a new point and checks its averaging or its differences.
' PNR_Neuberechnung_auf_Ignorieren_setzen sets either the current step or an earlier one to
' Punktcode_Index 2.
Imports MideVo_Controls
Imports NorbeTia.Basis.Funktionen
Imports Resco.Controls.DetailView
Imports NorbeTia.Formeln

Partial Public Class frmMesswerte_Editieren
    Inherits MideVo_Controls.Form

#Region "Variablen deklarieren"

#End Region

#Region "Ausgangspunkte_ermitteln"
    ''' <summary>
    ''' Anzahl_Ausgangspunkte_Nullbasiert is the highest index, so 1 processes slots 0 and 1 and -1
    ''' processes none. The ByRef arrays are filled slot by slot and must hold at least that many
    ''' entries plus one. Only the values 0 to 3 reach the four PNR properties. The method ends
    ''' early through Exit Sub after setting _Neuauswertung_Abbruch or _Berechnung_überspringen, and
    ''' the caller has to test these fields. When fehlende_Daten_nachtragen is False, no dialog
    ''' opens and missing points or positions simply stay Nothing.
    ''' </summary>
    Private Sub Ausgangspunkte_ermitteln(ByVal Anzahl_Ausgangspunkte_Nullbasiert As Integer, ByVal Schritt As Berechnungsschritt, ByRef PNR() As String, ByRef Punkt() As Punkt, ByRef Punkt_Lagen() As Lage, ByRef Punkt_Höhen() As Höhe, ByRef Default_GST As String, Optional ByVal fehlende_Daten_nachtragen As Boolean = True)

        'Ermittlung der Ausgangspunkte für die Berechnung
        Dim Punkt_istAltpunkt(3) As Boolean

        ' Each guarded call passes one PNR slot and one flag slot together with the matching pair
        ' of step properties. A count of 1 therefore touches only PNR1/PNR1_istAltpunkt and
        ' PNR2/PNR2_istAltpunkt.
        If Anzahl_Ausgangspunkte_Nullbasiert >= 0 Then Ausgangspunkt_ermitteln(PNR(0), Punkt_istAltpunkt(0), Schritt, Berechnungsschritt.mögliche_Eigenschaften.PNR1, Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)
        If Anzahl_Ausgangspunkte_Nullbasiert >= 1 Then Ausgangspunkt_ermitteln(PNR(1), Punkt_istAltpunkt(1), Schritt, Berechnungsschritt.mögliche_Eigenschaften.PNR2, Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt)
        If Anzahl_Ausgangspunkte_Nullbasiert >= 2 Then Ausgangspunkt_ermitteln(PNR(2), Punkt_istAltpunkt(2), Schritt, Berechnungsschritt.mögliche_Eigenschaften.PNR3, Berechnungsschritt.mögliche_Eigenschaften.PNR3_istAltpunkt)
        If Anzahl_Ausgangspunkte_Nullbasiert >= 3 Then Ausgangspunkt_ermitteln(PNR(3), Punkt_istAltpunkt(3), Schritt, Berechnungsschritt.mögliche_Eigenschaften.PNR4, Berechnungsschritt.mögliche_Eigenschaften.PNR4_istAltpunkt)

        ' Each pass resolves one starting point completely, including the dialogs, before the next
        ' index starts. An abort or a skip for point 1 therefore leaves points 2 and later unread.
        For index As Integer = 0 To Anzahl_Ausgangspunkte_Nullbasiert Step 1

            ' Ausgangspunkte aus Datenbank holen -
            ' die Methoden geben nur die Punkte mit der
            ' höchsten ID (= zuletzt bearbeitete Punkte) zurück
            Punkt(index) = Ermittle_Punkt_zu_PNR(PNR(index))

            ' A point that is not in the database is first announced with the "nicht vorhanden"
            ' warning (Lage_fehlt defaults to False). After that the editing form opens, and it
            ' returns Nothing if the user cancels.
            If (Punkt(index) Is Nothing) Then
                If fehlende_Daten_nachtragen Then
                    Fehlender_Punkt_Lage_Warnung(Schritt, PNR(index), index)
                    Punkt(index) = Fehlenden_Punkt_nachtragen(PNR(index))
                End If
            End If

            ' wenn der Nutzer das Nachtragen des Punktes
            ' abgebrochen hat, dann abbrechen
            If (Punkt(index) Is Nothing) Then
                ' Reaching this with a Nothing point while filling in is allowed means the user
                ' cancelled the dialog, so the whole re-evaluation stops. Without filling in, the
                ' point stays Nothing and the block below is skipped for this index.
                If fehlende_Daten_nachtragen Then
                    _Neuauswertung_Abbruch = True
                    Exit Sub
                End If
            End If

            If (Not (Punkt(index) Is Nothing)) Then

                ' A False flag means NEU-first: the NEU position is tried first, and an ALT
                ' position is used only after the user confirms it.
                If Punkt_istAltpunkt(index) = False Then

                    ' This fills Punkt_Lagen(index) and Punkt_Höhen(index) for _Default_LST and
                    ' _Default_HST. A Nothing position afterwards means no matching NEU position
                    ' exists.
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Punkt(index), Punkt_Lagen(index), Punkt_Höhen(index), _Default_LST, _Default_HST, True, True)

                    If Punkt_Lagen(index) Is Nothing Then

                        'eine Neulage konnte nicht gefunden werden
                        'es muss also im folgenden gelten, dass _Default_LST mit dem LST der gefundenen oder vom Benutzer als Ersatz eingetragenen ALT-Lage übereinstimmt

                        Dim prefix As String = ""
                        ' The last argument False keeps the description short. For example,
                        ' Kreisbogenberechnung with index 2 gives " (Bogenendpunkt)", and
                        ' Bogenschnitt with index 0 gives " (Punkt 1)".
                        Dim PunktBeschreibung As String = ""

                        If fehlende_Daten_nachtragen Then
                            ' The description and the calculation name are needed only for the
                            ' message texts below. Without filling in, none of this runs and the
                            ' position stays Nothing.
                            Fehlender_Punkt_Bescheibung_zu_Berechnung(Schritt, index, PunktBeschreibung, prefix, False)

                            'es wird keine Neulage automatisch gefunden
                            'jetzt die Altlage
                            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt(index), Punkt_Lagen(index), Punkt_Höhen(index), _Default_LST, _Default_HST, True, True)

                            ' An ALT position exists, so the user chooses between three options.
                            ' The returned value is treated as an index into choices: 0 uses the
                            ' ALT position, 1 skips the calculation and 2 aborts.
                            If Not Punkt_Lagen(index) Is Nothing Then
                                'es gibt eine Altlage

                                Dim text As String = If(prefix = "", "", prefix & Environment.NewLine & Environment.NewLine) & _
                                                     "Keine NEU-Lage zu PNR " & Punkt(index).Punktnummer & PunktBeschreibung & " gefunden!" & Environment.NewLine & Environment.NewLine & _
                                                     "Zukünftig den ALT-Punkt verwenden?"
                                Dim choices() As String = New String() {"Altpunkt verwenden", "Berechnung überspringen", "Neuauswertung abbrechen"}

                                ' Any answer other than 0 or 2 ends up in the skip branch.
                                Dim Auswahl As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen(text, 1, choices, 2)

                                If Auswahl = 2 Then
                                    _Neuauswertung_Abbruch = True : Exit Sub
                                ElseIf Auswahl = 0 Then
                                    'gefundene Altlage verwenden -> eigenschaft "Punkt_istAltpunkt(index)" speichern und im Berechnungsteil die Punktdaten mit dem korrekten LST ermitteln

                                    Select Case index
                                        ' Setting the step's PNRn_istAltpunkt property to True and
                                        ' saving it makes later evaluations take the ALT-first
                                        ' branch for this slot, so the question does not come up
                                        ' again. For this run Punkt_Lagen(index) already holds the
                                        ' ALT position.
                                        Case 0 : Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, True)
                                        Case 1 : Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt, True)
                                        Case 2 : Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3_istAltpunkt, True)
                                        Case 3 : Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR4_istAltpunkt, True)
                                    End Select

                                    ' Persists the changed flag. Without this call the choice
                                    ' would be lost after the current run.
                                    Schritt.Speichern()

                                Else
                                    'Berechnung überspringen
                                    _Berechnung_überspringen = True : Exit Sub
                                End If


                            Else
                                'es wurde keine Alt- und keine Neulage gefunden


                                Dim text As String = If(prefix = "", "", prefix & Environment.NewLine & Environment.NewLine) & _
                                                     "Keine NEU-Lage zu PNR " & Punkt(index).Punktnummer & PunktBeschreibung & " gefunden!" & Environment.NewLine & Environment.NewLine
                                ' With neither a NEU nor an ALT position, the user can only skip
                                ' (index 0) or abort (index 1). Any answer other than 1 skips.
                                Dim choices() As String = New String() {"Berechnung überspringen", "Neuauswertung abbrechen"}

                                Dim Auswahl As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen(text, 0, choices, 1)

                                If Auswahl = 1 Then
                                    'Neuauswertung abbrechen
                                    _Neuauswertung_Abbruch = True : Exit Sub
                                Else
                                    'Berechnung überspringen
                                    _Berechnung_überspringen = True : Exit Sub

                                End If


                            End If
                        End If
                    End If

                    ' This lookup also runs after a position was found, because a NEU position can
                    ' exist without a NEU height. Passing Nothing and False for the position part
                    ' leaves Punkt_Lagen(index) unchanged while the ALT height is looked up.
                    If Punkt_Höhen(index) Is Nothing Then
                        'es konnte keine Neuhöhe gefunden werden
                        Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt(index), Nothing, Punkt_Höhen(index), _Default_LST, _Default_HST, True, False)
                    End If

                Else
                    'es wurde ein Altpunkt gefunden

                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt(index), Punkt_Lagen(index), Punkt_Höhen(index), _Default_LST, _Default_HST, True, True)

                    ' The ALT-first path: when no ALT position with the default LST exists, a NEU
                    ' position is tried next. If neither exists, the position stays Nothing and
                    ' the manual entry further down takes over.
                    If Punkt_Lagen(index) Is Nothing Then
                        'es gibt keine Altlage

                        Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Punkt(index), Punkt_Lagen(index), Punkt_Höhen(index), _Default_LST, _Default_HST, True, True)

                        ' A NEU position exists in place of the missing ALT one. The choices map
                        ' as follows: 0 keeps NEU for good, 1 clears the position so the manual
                        ' entry below opens, 2 skips and 3 aborts.
                        If Not Punkt_Lagen(index) Is Nothing Then
                            'es gibt neue Lagen
                            'nachfragen, ob der bestehende Neupunkt verwendet werden soll, oder ob der User einen Altpunkt nachtragen möchte

                            Dim myprefix As String = ""
                            Dim PunktBeschreibung As String = ""

                            Fehlender_Punkt_Bescheibung_zu_Berechnung(Schritt, index, PunktBeschreibung, myprefix, False)

                            Dim text As String = If(myprefix = "", "", myprefix & Environment.NewLine & Environment.NewLine) & _
                                                                "Keine ALT-Lage zu PNR " & Punkt(index).Punktnummer & PunktBeschreibung & " gefunden!" & Environment.NewLine & Environment.NewLine & _
                                                                "Zukünftig den NEU-Punkt verwenden?"
                            Dim choices() As String = New String() {"Neupunkt verwenden", "Altpunkt nachtragen", "Berechnung überspringen", "Neuauswertung abbrechen"}

                            ' As above, the result is used as an index into the four choices.
                            Dim Auswahl As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen(text, 2, choices, 3)

                            If Auswahl = 3 Then
                                'Neuauswertungs abbrechen
                                _Neuauswertung_Abbruch = True : Exit Sub
                            ElseIf Auswahl = 0 Then
                                'neue Lage verwenden -> eigenschaft "Punkt_istAltpunkt(index)" speichern und im Berechnungsteil die Punktdaten mit dem korrekten LST ermitteln

                                Select Case index
                                    ' Storing False switches this slot to NEU-first for later
                                    ' evaluations, which is the reverse of the ALT case above.
                                    Case 0 : Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, False)
                                    Case 1 : Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt, False)
                                    Case 2 : Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3_istAltpunkt, False)
                                    Case 3 : Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR4_istAltpunkt, False)
                                End Select

                                ' Persists the flag. The NEU position found in this run is used
                                ' right away.
                                Schritt.Speichern()

                            ElseIf Auswahl = 1 Then
                                'Altpunkt nachtragen -> die Lage wird routine gemäß unten weiterverarbeitet (Aufruf der Methode "Fehlende_Lage_nachtragen")
                                Punkt_Lagen(index) = Nothing
                            Else
                                'Berechnung überspringen
                                _Berechnung_überspringen = True : Exit Sub
                            End If

                        End If

                    End If

                End If

                ' wenn alles zumindest einmal durchprobiert,
                ' aber Lage trotzdem fehlt, dann Meldung
                If (Punkt_Lagen(index) Is Nothing) Then
                    ' This is the last attempt for a missing position. The warning text depends on
                    ' the stored flag, so an ALT-first slot is announced as a missing ALT
                    ' position. The dialog then adds the entered position to the existing point
                    ' object.
                    If fehlende_Daten_nachtragen Then
                        Fehlender_Punkt_Lage_Warnung(Schritt, PNR(index), index, True, Punkt_istAltpunkt(index))
                        Punkt_Lagen(index) = Fehlende_Lage_nachtragen(Punkt(index))
                    End If
                End If

                ' wenn auch nachtragen nicht erlaubt oder der Nutzer
                ' abgebrochen hat, dann abbrechen
                If (Punkt_Lagen(index) Is Nothing) Then
                    ' The position is still Nothing even though filling in was allowed, which
                    ' means the user cancelled the position dialog, so the re-evaluation stops.
                    If fehlende_Daten_nachtragen Then
                        _Neuauswertung_Abbruch = True
                        Exit Sub
                    End If
                End If


            End If

        Next


        '### ermitteln der für den Berechnungsschritt gültigen UTM-Zone ###

        Dim From_Punkt_Lage As New List(Of Lage)

        ' Only positions that were actually resolved are collected. Without filling in, some slots
        ' may be Nothing and are left out, and the list can be empty.
        For index As Integer = 0 To Anzahl_Ausgangspunkte_Nullbasiert Step 1
            If Not Punkt_Lagen(index) Is Nothing Then
                From_Punkt_Lage.Add(Punkt_Lagen(index))
            End If
        Next

        ' Derives the zone for the whole step from the collected starting positions and returns it
        ' through the ByRef Default_GST. This line runs only when no abort or skip ended the
        ' method earlier.
        Default_GST = Ermittle_Default_GST(From_Punkt_Lage)


    End Sub
#End Region

#Region "Fehlender_Punkt_bzw.Lage_zu_Berechnung_melden"
    ''' <summary>
    ''' Fills two texts used in messages. Berechnungsbeschreibung depends only on Schritt.Typ, and
    ''' Punktbeschreibung depends on the type and the index. With the last argument True, the point
    ''' number always comes first; for example, Kreisbogenberechnung with index 1 gives "Punkt 2
    ''' (Kreisbogenmittelpunkt)". With False, only the role in parentheses is returned, falling back
    ''' to " (Punkt n)".
    ''' </summary>
    Private Shared Sub Fehlender_Punkt_Bescheibung_zu_Berechnung(ByVal Schritt As Berechnungsschritt, ByVal PunktIndex As Integer, ByRef Punktbeschreibung As String, ByRef Berechnungsbeschreibung As String, ByVal ggf_Punktindex_und_Beschreibung_ausgeben As String)

        'Ergänzung zur Funktion "Fehlender_Punkt_Lage_Warnung" -> zur Fehlermeldung ermittelt diese Funktion anhand von Berechnungstyp und Punktindex die Punkt- und Berechnungsbeschreibung

        Punktbeschreibung = ""              'z.B. "Bogenanfangspunkt"
        ' Both ByRef outputs are reset first, so values the caller passed in never leak into the
        ' message.
        Berechnungsbeschreibung = ""        'z.B. "Geraden-/Parallelenschnitt"

        Select Case Schritt.Typ

            Case Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt_Ausgangswerte

                Berechnungsbeschreibung = "Bogenschnitt"

            Case Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt_Ausgangswerte

                Berechnungsbeschreibung = "Geraden/Parallelenschnitt"


            Case Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt_Ausgangswerte

                Berechnungsbeschreibung = "Kreis/Geradenschnitt"

                ' For a circle/line intersection only the third point (index 2) has a named role;
                ' the other indexes get the generic number later.
                Select Case PunktIndex

                    Case 2 : Punktbeschreibung = " (Kreismittelpunkt)"

                End Select

            Case Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung_Ausgangswerte

                Berechnungsbeschreibung = "Kreisbogenberechnung"

                Select Case PunktIndex

                    Case 0 : Punktbeschreibung = " (Bogenanfangspunkt)"
                    Case 1 : Punktbeschreibung = " (Kreisbogenmittelpunkt)"
                    Case 2 : Punktbeschreibung = " (Bogenendpunkt)"

                End Select

            Case Berechnungsschritt.Typdefinitionen_BS.orthogonale_Ausgangswerte

                Berechnungsbeschreibung = "orthogonale Kleinpunktberechnung"

                Select Case PunktIndex

                    Case 0 : Punktbeschreibung = " (Linienanfangspunkt)"
                    Case 1 : Punktbeschreibung = " (Linienendpunkt)"

                End Select

            ' This type sets no calculation name, so the message appears without a leading prefix
            ' line.
            Case Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte


            Case Berechnungsschritt.Typdefinitionen_BS.Transformation_Ausgangswerte

                Berechnungsbeschreibung = "Helmerttransformation"

        End Select

        If ggf_Punktindex_und_Beschreibung_ausgeben Then
            ' The index is zero-based and is shown one-based; index 0 with no role gives "Punkt
            ' 1".
            Punktbeschreibung = "Punkt " & (PunktIndex + 1) & Punktbeschreibung
        Else
            ' A role found above is kept as it is; only a point without a role gets the numbered
            ' fallback.
            If Punktbeschreibung = "" Then
                Punktbeschreibung = " (Punkt " & (PunktIndex + 1) & ")"
            End If
        End If




    End Sub

    ''' <summary>
    ''' Shows one of three messages: the point is missing, a position with the chosen LST is
    ''' missing, or an ALT position is missing explicitly. A PunktIndex of -1 leaves out the
    ''' "Ausgangspunkt" part of the text, and the description built for -1 is then not used.
    ''' </summary>
    Private Shared Sub Fehlender_Punkt_Lage_Warnung(ByVal Schritt As Berechnungsschritt, ByVal Punktnummer As String, Optional ByVal PunktIndex As Integer = -1, Optional ByVal Lage_fehlt As Boolean = False, Optional ByVal ALT_Lage_fehlt_explizit As Boolean = False)

        Dim prefix As String = ""                   'z.B. "Kreisbogenberechnung"
        Dim Punktbeschreibung As String = ""        'z.B. "Punkt 1 (Bogenanfangspunkt)"
        Dim Sätze_ohne_prefix As String = ""

        ' The prefix comes first in the message and is separated from the body by an empty line
        ' when it is not empty.
        Fehlender_Punkt_Bescheibung_zu_Berechnung(Schritt, PunktIndex, Punktbeschreibung, prefix, True)


        ' Lage_fehlt False is the default and covers the case where the whole point is missing.
        If Lage_fehlt = False Then
            '###    Punkt fehlt komplett    ###
            Sätze_ohne_prefix = If(PunktIndex = -1, "", "Ausgangspunkt " & Punktbeschreibung & " / ") & "PNR " & Punktnummer & " nicht vorhanden!" _
                                 & Environment.NewLine & Environment.NewLine & _
                                 "Bitte tragen Sie diesen nun nach, um die Berechnung fortzusetzen."
        Else
            '###    Lage fehlt    ###
            If Not ALT_Lage_fehlt_explizit Then
                'eine Neulage fehlt
                Sätze_ohne_prefix = If(PunktIndex = -1, "Keine Lage mit benötigtem LST zu ", "Keine Lage mit gewähltem LST zu Ausgangspunkt " & Punktbeschreibung & " / ") & "PNR " & Punktnummer & " vorhanden!" _
                                     & Environment.NewLine & Environment.NewLine & _
                                     "Bitte tragen Sie diese nun nach, um die Berechnung fortzusetzen."
            Else
                'explizit eine ALT-lage fehlt
                Sätze_ohne_prefix = If(PunktIndex = -1, "Keine ALT-Lage mit benötigtem LST zu ", "Keine ALT-Lage mit gewähltem LST zu Ausgangspunkt " & Punktbeschreibung & " / ") & "PNR " & Punktnummer & " vorhanden!" _
                     & Environment.NewLine & Environment.NewLine & _
                     "Bitte tragen Sie diese nun nach, um die Berechnung fortzusetzen."

            End If

        End If

        ' The message box is shown with the normal cursor. A wait cursor that was active before is
        ' restored afterwards, so the calling long-running step still looks busy.
        Dim War_WaitCursor As Boolean = Cursor.Current Is Cursors.WaitCursor

        If War_WaitCursor Then Cursor_Default()
        Messagebox_mit_Standardbuttons_anzeigen((If(prefix = "", "", prefix & Environment.NewLine & Environment.NewLine) & Sätze_ohne_prefix))
        If War_WaitCursor Then Cursor_Waitcursor()

        ' Lets pending paint messages run so the area behind the closed message box is redrawn
        ' before work continues.
        Application.DoEvents()

    End Sub

#End Region

    ''' <summary>
    ''' Opens the editing form in mode 0 with a template point that has the PNR, the given or
    ''' default LST marked as an ALT position, and the default HST. On OK the point returned by the
    ''' dialog is saved and refreshed in the global point data, and that point is returned. On
    ''' cancel the return value is Nothing. Lagen.Item(0) is used without a check, so a new Punkt
    ''' starts with one position; the heights list is checked because it can be empty.
    ''' </summary>
    Private Function Fehlenden_Punkt_nachtragen(ByVal PNR As String, Optional ByVal LST As String = "") As Punkt

        Dim War_WaitCursor As Boolean = Cursor.Current Is Cursors.WaitCursor
        If War_WaitCursor Then Cursor_Default()

        Dim myzupdatender_Punkt As New Punkt
        myzupdatender_Punkt.Punktnummer = PNR
        myzupdatender_Punkt.Lagen.Item(0).Lagestatus = If(LST = "", _Default_LST, LST)
        myzupdatender_Punkt.Lagen.Item(0).ist_Alt_Lage = True
        If myzupdatender_Punkt.Höhen.Count > 0 Then
            myzupdatender_Punkt.Höhen.Item(0).Höhenstatus = _Default_HST
        End If

        ' The form is created on first use and kept in a field that Fehlende_Lage_nachtragen also
        ' uses.
        If myfrmPunktBearbeitung Is Nothing Then myfrmPunktBearbeitung = New GEO_mobile.frmPunktbearbeitung
        myfrmPunktBearbeitung.ReInit(myzupdatender_Punkt, 0)

        ' The form is disposed on both the OK path and the cancel path, and the cursor state from
        ' before is restored on both.
        If myfrmPunktBearbeitung.ShowDialog = DialogResult.OK Then
            myzupdatender_Punkt = myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog
            myzupdatender_Punkt.Speichern()
            Punkt_Global_aktualisieren(myzupdatender_Punkt, True) 'Wichtig, sonst wird die neue LST nicht gefunden

            Form_Dispose_x86(myfrmPunktBearbeitung)

            If War_WaitCursor Then Cursor_Waitcursor()
            Application.DoEvents()
            Return myzupdatender_Punkt
        End If

        Form_Dispose_x86(myfrmPunktBearbeitung)

        If War_WaitCursor Then Cursor_Waitcursor()

        Application.DoEvents()
        Return Nothing

    End Function

    ''' <summary>
    ''' Opens the editing form in mode 1 with a template that carries only the PNR, the LST and the
    ''' HST. On OK the single position from the dialog is appended to the passed-in point, so the
    ''' caller's Punkt object gains the position, and that position is returned. Cancel returns
    ''' Nothing and leaves zu_Punkt unchanged.
    ''' </summary>
    Private Function Fehlende_Lage_nachtragen(ByRef zu_Punkt As Punkt, Optional ByVal LST As String = "") As Lage

        Dim War_WaitCursor As Boolean = Cursor.Current Is Cursors.WaitCursor
        If War_WaitCursor Then Cursor_Default()

        Dim myzupdatender_Punkt As New Punkt
        myzupdatender_Punkt.Punktnummer = zu_Punkt.Punktnummer
        myzupdatender_Punkt.Lagen.Item(0).Lagestatus = If(LST = "", _Default_LST, LST)
        If myzupdatender_Punkt.Höhen.Count > 0 Then
            myzupdatender_Punkt.Höhen.Item(0).Höhenstatus = _Default_HST
        End If

        myfrmPunktBearbeitung.ReInit(myzupdatender_Punkt, 1)

        If myfrmPunktBearbeitung.ShowDialog = DialogResult.OK Then
            Dim myEinzellage As Lage = myfrmPunktBearbeitung.EinzelLage_aus_Dialog

            'Den ursprünglichen Punkt ergänzen und nicht einen anderen neuen Punkt speichern
            zu_Punkt.Lagen.Add(myEinzellage)

            Punkt_Global_aktualisieren(zu_Punkt, False)    'Wichtig, sonst wird die neue LST nicht gefunden

            If War_WaitCursor Then Cursor_Waitcursor()
            Application.DoEvents()
            Return myEinzellage
        End If

        If War_WaitCursor Then Cursor_Waitcursor()

        Application.DoEvents()
        Return Nothing

    End Function

#Region "Mittelzahlen und Differenzen prüfen"
    ''' <summary>
    ''' With chkAusgabe checked and a control point code, the method only compares the point with
    ''' the existing coordinates and returns Nothing. Otherwise it links Neupunkt to the stored
    ''' point with the same PNR and appends the stored positions and heights. It then runs the
    ''' averaging check and, if that check fails, may show the differences. Lagen(0) and Höhen(0)
    ''' must be the newly measured values, because every stored entry is appended after them.
    ''' </summary>
    Private Function Mittelung_und_Differenzen_prüfen(ByVal Neupunkt As Punkt, ByVal aktueller_Berechnungsschritt As Berechnungsschritt) As Punkt

        'Prüft die Differenzen des neuen Einzelpunktes zur ersten Lage -> nur wenn eine prüfung gewünscht ist, wird auch eine Differenz zur Aktlage geprüft

        If chkAusgabe.Checked Then
            ' The Punktcode is stored as text on the step and is converted to Integer and then to
            ' the enum. A value that is not numeric would make CInt throw.
            Dim Punktcode As Berechnungsschritt.mögliche_Punktcodes = CType(CInt(aktueller_Berechnungsschritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index)), Berechnungsschritt.mögliche_Punktcodes)
            Select Case Punktcode
                Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt, _
                     Berechnungsschritt.mögliche_Punktcodes.Abmarkungskontrolle, _
                     Berechnungsschritt.mögliche_Punktcodes.GNSS_Kontrolle

                    'Kontrollpunkte werden nur mit den vorhandenen Koordinaten verglichen
                    Dim HST As String = String.Empty
                    Dim ci As Double = 0
                    ' A point without a height is compared with an empty HST and ci 0.
                    If Neupunkt.Höhen.Count > 0 Then
                        HST = Neupunkt.Höhen(0).Höhenstatus
                        ci = Neupunkt.Höhen(0).ci
                    End If
                    With Neupunkt.Lagen(0)
                        Kontrollpunkt_Differenzen_prüfen(Neupunkt.Punktnummer, .Lagestatus, HST, .Y, .X, ci, chkAusgabe.Checked)
                    End With
                    Return Nothing
            End Select
        End If

        ' Leading "-" on the symbol code removes all new heights and strips the sign; for example
        ' "-12" becomes "12" and "-" becomes "".
        Dim AltPunkt As Punkt = Ermittle_Punkt_zu_PNR(Neupunkt.Punktnummer)
        If Not Neupunkt.Symbolcode Is Nothing Then
            If Neupunkt.Symbolcode.StartsWith("-") Then
                Neupunkt.Höhen.Clear()
                If Neupunkt.Symbolcode.Length > 1 Then
                    Neupunkt.Symbolcode = Neupunkt.Symbolcode.Substring(1)
                Else
                    Neupunkt.Symbolcode = String.Empty
                End If
            End If
        End If

        If Not AltPunkt Is Nothing Then

            ' Taking over the stored ID ties Neupunkt to the existing database record.
            Neupunkt.ID = AltPunkt.ID
            Dim Alt_Lage As Lage = Nothing
            Dim Alt_Höhe As Höhe = Nothing

            '### Lage hinzufügen ###

            For Each lag As Lage In AltPunkt.Lagen
                ' A position with a different LST is carried over unchanged. For the same LST,
                ' only the ALT position is kept, as the comparison base Alt_Lage; the stored NEU
                ' position is dropped because the measured one replaces it.
                If lag.Lagestatus <> Neupunkt.Lagen(0).Lagestatus Then
                    'Lage hinzufügen
                    Neupunkt.Lagen.Add(lag)
                Else
                    'es ist die LST der gemessenen Lage zugeordnet

                    If lag.ist_Alt_Lage Then
                        'es ist die Altlage, mit der verglichen werden soll
                        Alt_Lage = lag
                        Neupunkt.Lagen.Add(lag)
                    Else
                        'es ist die Neulage, also wird nicht verglichen
                    End If

                End If
            Next

            '### Höhe hinzufügen ###

            For Each Höhe As Höhe In AltPunkt.Höhen
                ' The same rule as for positions, keyed on Höhenstatus. When the new point has no
                ' height, only a stored ALT height is taken over, and it also becomes the
                ' comparison base.
                If Neupunkt.Höhen.Count > 0 Then
                    If Höhe.Höhenstatus <> Neupunkt.Höhen(0).Höhenstatus Then
                        'Höhe hinzufügen
                        Neupunkt.Höhen.Add(Höhe)
                    Else
                        'es ist die LST der gemessenen Höhe zugeordnet

                        If Höhe.ist_Alt_Höhe Then
                            'es ist die Althöhe, mit der verglichen werden soll
                            Alt_Höhe = Höhe
                            Neupunkt.Höhen.Add(Höhe)
                        Else
                            'es ist die Neuhöhe, also wird nicht verglichen
                        End If

                    End If
                Else
                    'wenn bisher in der Datenbank nur die Neuhöhe gespeichert wurde
                    If Höhe.ist_Alt_Höhe Then
                        'es ist die Althöhe, mit der verglichen werden soll
                        Alt_Höhe = Höhe
                        Neupunkt.Höhen.Add(Höhe)
                    End If
                End If
            Next

            ' der Höhenschichtmittelwert der Neuhöhe
            Dim ciHöhe As Double = 0
            ' Only a height whose ID is 0 or negative counts as new; a stored height gives ciHöhe
            ' 0.
            If Neupunkt.Höhen.Count > 0 Then
                If Neupunkt.Höhen(0).ID <= 0 Then ciHöhe = Neupunkt.Höhen(0).ci
            End If

            Dim mittelung_verworfen_neuer_Punkt_eintragen As Boolean
            Dim mittelung_verworfen_neuer_Punkt_ignorieren As Boolean


            ' Mittelung_prüfen also returns two ByRef flags that tell which of the two competing
            ' calculations should be set to ignored.
            Dim mittlung_ok As Boolean = Mittelung_prüfen(Neupunkt.Punktnummer, aktueller_Berechnungsschritt.ID, Neupunkt.Lagen(0).Y, Neupunkt.Lagen(0).X, ciHöhe, chkAusgabe.Checked, mittelung_verworfen_neuer_Punkt_eintragen, mittelung_verworfen_neuer_Punkt_ignorieren)
            If mittlung_ok Then
                If (Neupunkt.Höhen.Count > 0 AndAlso Neupunkt.Höhen(0).ID <= 0) Then
                    Neupunkt.Höhen(0).ci = ciHöhe
                End If
                ' When the box is checked, "eintragen" passes True, so the earlier calculation is
                ' ignored and this one is kept. "ignorieren" passes False, so the current step
                ' itself is ignored.
                If Me.chkMittelung_Punktcodes.Checked Then
                    If mittelung_verworfen_neuer_Punkt_eintragen = True Then
                        PNR_Neuberechnung_auf_Ignorieren_setzen(Neupunkt.Punktnummer, aktueller_Berechnungsschritt, True)
                    ElseIf mittelung_verworfen_neuer_Punkt_ignorieren = True Then
                        PNR_Neuberechnung_auf_Ignorieren_setzen(Neupunkt.Punktnummer, aktueller_Berechnungsschritt, False)
                    End If
                End If
            End If


            ' The differences dialog appears only when the averaging was not accepted and output
            ' is enabled.
            If (Not mittlung_ok) AndAlso chkAusgabe.Checked Then

                'es werden nur Differenz der Neulage mit der zugehörtigen Altlage geprüft

                Dim dY As Double
                Dim dX As Double
                Dim dc As Double

                If (Alt_Lage IsNot Nothing) OrElse (Alt_Höhe IsNot Nothing) Then

                    dX = Neupunkt.Lagen(0).X
                    If Not Alt_Lage Is Nothing Then
                        dX -= Alt_Lage.X
                    End If

                    dY = Neupunkt.Lagen(0).Y
                    If Not Alt_Lage Is Nothing Then
                        dY -= Alt_Lage.Y
                    End If

                    dc = 0
                    If Neupunkt.Höhen.Count > 0 AndAlso Neupunkt.Höhen(0).ID <= 0 Then
                        dc = Neupunkt.Höhen(0).ci
                    End If
                    If Not Alt_Höhe Is Nothing Then
                        dc -= Alt_Höhe.ci
                    End If

                    '### plus = rechte Koord. - linke Koord. untereinander ###

                    dY *= -1      '-1 korrigiert Differenzen auf "Plusdifferenz = rechte Koord. - linke Koord. untereinander"
                    dX *= -1
                    dc *= -1

                    Dim dS As Double
                    Dim nzdY As Double      'nullunterdrücke Zahl

                    nzdY = dX
                    ' nzdY stands in for dX in the distance, and an exact zero is replaced by a
                    ' tiny value. For example, dY 0.03 and dX 0.04 give Sqrt(0.0009 + 0.0016) =
                    ' 0.05, which is then divided by Rechenparameter.QStr.
                    If nzdY = 0 Then nzdY = 0.00000000000000001

                    dS = Math.Sqrt(dY * dY + nzdY * nzdY) / Rechenparameter.QStr

                    Dim myMeldung As String = "Differenzen zu PNR " & Neupunkt.Punktnummer & Environment.NewLine & Environment.NewLine & _
                            "ΔY: " & Global.NorbeTia.Basis.Funktionen.fns(dY).ToString("0.000") & Environment.NewLine & _
                            "ΔX: " & Global.NorbeTia.Basis.Funktionen.fns(dX).ToString("0.000") & Environment.NewLine & _
                            "ΔZ: " & Global.NorbeTia.Basis.Funktionen.fns(dc).ToString("0.000") & Environment.NewLine & Environment.NewLine & _
                            " S: " & Global.NorbeTia.Basis.Funktionen.fns(dS).ToString("0.000")

                    ' Choice 0 is plain OK. Any other answer unchecks chkAusgabe, and later calls
                    ' then skip both the control point branch and this dialog.
                    Dim auswahl As Integer = Messagebox_mit_Auswahlliste_anzeigen(myMeldung, 0, New String() {msgtxt_Button_OK, msgtxt_Button_OK_ohne_weitere_Abfragen}, -1)

                    If auswahl <> 0 Then
                        chkAusgabe.Checked = False
                    End If

                End If

            End If

        End If

        ' Returns the merged point, or the point passed in unchanged apart from the symbol code
        ' handling when no stored point exists.
        Return Neupunkt

    End Function

    ''' <summary>
    ''' With False, the current step's Punktcode_Index is set to 2 and saved. With True, the
    ''' calculations are searched backwards, starting from the current one, for an earlier step
    ''' whose PNR1 matches and whose Punktcode_Index is "0"; that step is then set to 2.
    ''' </summary>
    Public Shared Sub PNR_Neuberechnung_auf_Ignorieren_setzen(ByVal PNR As String, ByVal aktueller_Berechnungsschritt As Berechnungsschritt, ByVal vorherige_Berechnung_auf_Ignorieren_setzen As Boolean)

        'Ignoriert alle betroffenen Berechnungsschritte der PNR bei der Berechnung/Ergebnishaltung

        'Neuberechnung bei PNR-Kumulation auf ignorieren setzen -> Der Benutzer soll entscheiden, ob diese Berechnung oder die zuvor erstellte bei der PNR-
        'Kummulation verwendet wird. Zu diesem Zweck wird hier festgelegt, dass dieser Berechnungsschritt bei einer weiteren Ergebnisbegutachung nicht
        'nochmals vorkommt.

        'wenn der Parmeter "vorherige_Berechnung_auf_Ignorieren_setzen" = True gesetzt wurde, wird statt der aktuellen Neuberechnung die vorherige Berechnung auf Ignorieren gesetzt (er kann aber per parameter gewählt werden)

        If Not vorherige_Berechnung_auf_Ignorieren_setzen Then

            'die neue Berechnung auf Ignorieren setzen
            aktueller_Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, 2)
            aktueller_Berechnungsschritt.Speichern()

        Else

            '###    die vorherige Berechnung auf Ignorieren setzen    ###
            Dim alleBerechnunen As List(Of Berechnung) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen()

            ' Stays False until the loop meets the step's own calculation. Calculations that come
            ' after it in the list are skipped, and every calculation from there back to the start
            ' of the list is searched.
            Dim gefunden_aktuelle_Berechnung As Boolean

            If alleBerechnunen.Count > 0 Then

                'es gibt ältere Berechnungen, in welchen das PNR enthalten sein könnte
                'es wird per For-Next-Schleife die neueste abgespeicherte Berechnung gesucht, welche vor der Neuberechnung des Punktes abgespeichert wurde
                For CounterBerechnungen As Integer = alleBerechnunen.Count - 1 To 0 Step -1

                    ' The ID comparison uses the calculation the step belongs to, not the step's
                    ' own ID.
                    If alleBerechnunen.Item(CounterBerechnungen).ID = aktueller_Berechnungsschritt.gehört_zu_Berechnung_ID Then gefunden_aktuelle_Berechnung = True

                    If gefunden_aktuelle_Berechnung Then

                        'Berechnungsschritte der Berechnung laden
                        Dim allebs As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(alleBerechnunen.Item(CounterBerechnungen).ID)

                        If allebs.Count > 0 Then

                            'auf abbruchbedingung hin, schon gefunden wurde
                            Dim bereits_Ignorius_gesetzt_worden As Boolean

                            ' Steps are checked from last to first. In the current calculation
                            ' only steps with a lower ID than the current step count, so the step
                            ' never ignores itself. In earlier calculations every step counts.
                            For CounterBS As Integer = allebs.Count - 1 To 0 Step -1

                                Select Case allebs.Item(CounterBS).Typ
                                    Case _
                                            Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt, _
                                            Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt, _
                                            Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt, _
                                            Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung, _
                                            Berechnungsschritt.Typdefinitionen_BS.orthogonale_Kleinpunktberechnung, _
                                            Berechnungsschritt.Typdefinitionen_BS.Transformation, _
                                            Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen

                                        If alleBerechnunen.Item(CounterBerechnungen).ID <> aktueller_Berechnungsschritt.gehört_zu_Berechnung_ID OrElse _
                                            allebs.Item(CounterBS).ID < aktueller_Berechnungsschritt.ID Then

                                            ' The PNR must match PNR1 exactly as text, and only a
                                            ' step whose code is still "0" is changed, so steps
                                            ' that are already ignored are never picked again.
                                            If allebs.Item(CounterBS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1) = PNR AndAlso _
                                            allebs.Item(CounterBS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index) = "0" Then

                                                'die mittelnde Berechnung auf ignorieren setzen
                                                allebs.Item(CounterBS).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, 2)
                                                allebs.Item(CounterBS).Speichern()

                                                bereits_Ignorius_gesetzt_worden = True

                                                ' A match of any type other than GPS_erfassen ends
                                                ' the search of the steps. The flag then also ends
                                                ' the search of the calculations at 668, so normally
                                                ' only the newest matching earlier step is changed.
                                                If Not allebs.Item(CounterBS).Typ = Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen Then
                                                    Exit For
                                                End If


                                            End If
                                        End If
                                End Select
                            Next

                            ' Without this check the outer loop would go on and could set a
                            ' second, older calculation to ignored as well.
                            If bereits_Ignorius_gesetzt_worden Then Exit For

                        End If

                    End If

                Next

            End If

        End If

    End Sub


#End Region

End Class
