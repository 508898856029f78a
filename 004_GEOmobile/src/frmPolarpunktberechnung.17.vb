' Recomputes the polar-point calculation of the form. It either fits a free station by
' transformation or uses a station whose position is already known, then derives local coordinates
' for control points and for the currently selected row. Control points come from _Polarpunkte
' and, when continued measurement is ticked, also from _Fortgesetzte_Messung_vorherige_Punkte. A
' first scan counts control points that have a stored position. The free-station branch gathers
' points with measurement data into a fit list and compares it with
' _letzte_Paßpunkte_freie_Stationierung to decide whether frmTransformation must run again; after
' a transformation the station is written to the point store, the _Trafo_ settings are kept and
' the method restarts from its label.
Imports InTheHand.Net.Sockets
Imports OpenNETCF
Imports OpenNETCF.Windows.Forms
Imports Resco.Controls.AdvancedList
Imports Resco.Controls.AdvancedTree
Imports Resco.Controls.CommonControls
Imports Resco.Controls.DetailView
Imports Resco.Controls.OutlookControls
Imports Resco.Controls.SmartGrid
Imports System.Math
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports NorbeTia.GPS
Imports NorbeTia.Schnittstellen
Imports ProgrammIdentifikation
Imports NorbeTia.Formeln.Constants
Imports System.Security.Cryptography
Imports MideVo_Controls

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Without Erzwingen, returns at once when there are no polar points or the only one has number
    ''' "" or "0"; with Erzwingen these guards are skipped. Any exception from the steps below ends
    ''' in the Catch block, and changes already made to fields and stored points stay in place.
    ''' </summary>
    Private Sub Berechnen(Optional ByVal Erzwingen As Boolean = False)
        Try
' Restart target for the GoTo jumps after a transformation. Variables declared below with an
' initializer, such as weitere_Standpunktberechnung and _letzte_Paßpunkte, are set afresh on each
' pass.
Berechnen_ab_Anfang:
            If Erzwingen = False Then
                If _Polarpunkte.Count = 0 Then Exit Sub
                If _Polarpunkte.Count = 1 Then
                    If _Polarpunkte.Item(0).PNR = "" OrElse _Polarpunkte.Item(0).PNR = "0" Then Exit Sub
                End If
            End If

            Dim freie_Stationierung As Boolean
            Dim mit_Höhenberechnung As Boolean
            Dim als_örtlichen_Standpunkt_berechnen As Boolean
            ' Becomes True once any control point with a stored position is found. Without one,
            ' the free-station branch only recomputes the current row from the known station, and
            ' the other branch shows a message and returns.
            Dim weitere_Standpunktberechnung As Boolean = False
            ' Counts control points with code Anschluss_YXZ or Anschluss_YX, measurement data and
            ' a stored position, across both lists; the transformation below needs at least two of
            ' them.
            Dim Anzahl_Anschlusspunkte_durchsucht As Integer

            Dim HP As Double
            Dim p As Integer
            Dim Anschlusspunkt As Punkt
            Dim Anschlusspunkt_Lage As Lage
            Dim i As Integer
            Dim Temppolarpunkt_i As Polarpunkt

            freie_Stationierung = chkFreieStationierung.Checked
            mit_Höhenberechnung = chkMitHöhenberechnung.Checked
            als_örtlichen_Standpunkt_berechnen = als_örtlichen_Standpunkt_berechnen_Prüfung()

            ' When the station is treated as local, this scan is skipped, so
            ' weitere_Standpunktberechnung stays False. Otherwise the previous measurement's
            ' points and the current ones are scanned the same way; entries with number "" or "0",
            ' without measurement data, or with a code other than the two position codes are
            ' ignored, so height-only Anschluss_Z points are not counted.
            If als_örtlichen_Standpunkt_berechnen = False Then
                If chkFortgesetzteMessung.Checked = True Then
                    If _Fortgesetzte_Messung_vorherige_Punkte.Count > 0 Then
                        For p = 0 To _Fortgesetzte_Messung_vorherige_Punkte.Count - 1
                            If _Fortgesetzte_Messung_vorherige_Punkte.Item(p).PNR.Trim = "" Then Continue For
                            If _Fortgesetzte_Messung_vorherige_Punkte.Item(p).PNR.Trim = "0" Then Continue For

                            ' The empty Case bodies work as an allow-list: the two position
                            ' control codes fall through to the code after End Select, and any
                            ' other code skips the point.
                            Select Case _Fortgesetzte_Messung_vorherige_Punkte(p).Punktcode_SelectedIndex
                                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                                Case Else
                                    Continue For
                            End Select

                            If _Fortgesetzte_Messung_vorherige_Punkte.Item(p).Messdaten_SRZ_vorhanden = True Then
                                Anschlusspunkt = Ermittle_Punkt_zu_PNR(_Fortgesetzte_Messung_vorherige_Punkte.Item(p).PNR, -1)
                                If Not Anschlusspunkt Is Nothing Then
                                    Anschlusspunkt_Lage = Nothing
                                    ' Ziel_ALT_Koordinaten decides whether the old or the new
                                    ' stored position of the target is looked up.
                                    ' Anschlusspunkt_Lage is reset to Nothing just before, so a
                                    ' position found for an earlier point cannot count for this
                                    ' one.
                                    If _Fortgesetzte_Messung_vorherige_Punkte.Item(p).Ziel_ALT_Koordinaten = False Then
                                        Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Anschlusspunkt, Anschlusspunkt_Lage, Nothing, "", "", True, True, False)
                                    Else
                                        Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Anschlusspunkt, Anschlusspunkt_Lage, Nothing, "", "", True, True, False)
                                    End If

                                    If Not Anschlusspunkt_Lage Is Nothing Then
                                        'ausreichende Anschlusspunkt-Koordinaten gefunden
                                        weitere_Standpunktberechnung = True
                                        Anzahl_Anschlusspunkte_durchsucht += 1
                                    End If
                                End If
                            End If

                        Next
                    End If
                End If

                ' Same test as above, now for the points of the current measurement.
                For i = 0 To _Polarpunkte.Count - 1
                    If _Polarpunkte.Item(i).PNR.Trim = "" Then Continue For
                    If _Polarpunkte.Item(i).PNR.Trim = "0" Then Continue For

                    Select Case _Polarpunkte(i).Punktcode_SelectedIndex
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                        Case Else
                            Continue For
                    End Select

                    If _Polarpunkte.Item(i).Messdaten_SRZ_vorhanden Then
                        Anschlusspunkt = Ermittle_Punkt_zu_PNR(_Polarpunkte.Item(i).PNR, -1)
                        If Not Anschlusspunkt Is Nothing Then
                            Anschlusspunkt_Lage = Nothing
                            If _Polarpunkte.Item(i).Ziel_ALT_Koordinaten = False Then
                                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Anschlusspunkt, Anschlusspunkt_Lage, Nothing, "", "", True, True, False)
                            Else
                                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Anschlusspunkt, Anschlusspunkt_Lage, Nothing, "", "", True, True, False)
                            End If

                            If Not Anschlusspunkt_Lage Is Nothing Then
                                'ausreichende Anschlusspunkt-Koordinaten gefunden
                                weitere_Standpunktberechnung = True
                                Anzahl_Anschlusspunkte_durchsucht += 1
                            End If
                        End If
                    End If
                Next
            End If

            ' Fit list for the free station, filled in order: control points of the current
            ' measurement first, then those of the continued measurement. The order matters for
            ' the pairwise comparison with the stored list further down.
            Dim _letzte_Paßpunkte As New List(Of Polarpunkt)

            Dim lagewerte_vorhanden As Boolean
            If freie_Stationierung = True Then
                ' freie_Stationierung is already True here, so the point-store check runs when the
                ' station position is missing or has no ID above zero, or when the station height
                ' is missing or has no ID above zero.
                If freie_Stationierung = True _
                                    AndAlso (_Standpunkt_Lage Is Nothing OrElse _Standpunkt_Lage.ID <= 0) _
                                    OrElse (_Standpunkt_Höhe Is Nothing OrElse _Standpunkt_Höhe.ID <= 0) Then
                    Freien_Standpunkt_im_Punktspeicher_prüfen()
                End If

                Dim Zwischenwert As Double

                ' The station height is refined only when one exists and heights are computed.
                ' Nivellierte_Standpunkthöhe_in_aktueller_Berechnung is treated as giving no value
                ' when it returns 0, Berechne_Standpunkthöhe_aus_Anschlusszielen when it returns
                ' Double.MinValue; if both give a value, the second one wins. For a local station
                ' the typed height is used unless it is 0.
                If _Standpunkt_Höhe IsNot Nothing Then
                    If mit_Höhenberechnung = True Then
                        If als_örtlichen_Standpunkt_berechnen = False Then
                            Zwischenwert = Nivellierte_Standpunkthöhe_in_aktueller_Berechnung()
                            If Zwischenwert <> 0 Then _Standpunkt_Höhe.ci = Zwischenwert

                            Zwischenwert = Berechne_Standpunkthöhe_aus_Anschlusszielen(False, True, Nothing)
                            If Zwischenwert <> Double.MinValue Then _Standpunkt_Höhe.ci = Zwischenwert
                        Else
                            If Not txtStandpunkthöhe.Value = 0 Then
                                _Standpunkt_Höhe.ci = txtStandpunkthöhe.Value
                            End If
                        End If
                    End If
                End If

                ' Per-row pass. Control codes, including height-only Anschluss_Z, get local
                ' coordinates and, with measurement data, join the fit list. Every other code is
                ' computed only for the row at Position_aktuell.
                For i = 0 To _Polarpunkte.Count - 1
                    Temppolarpunkt_i = _Polarpunkte.Item(i)

                    Select Case Temppolarpunkt_i.Punktcode_SelectedIndex
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z

                            If Temppolarpunkt_i.PNR.Trim = "" Then Continue For
                            If Temppolarpunkt_i.PNR.Trim = "0" Then Continue For

                            Anschlusspunkt = Ermittle_Punkt_zu_PNR(_Polarpunkte.Item(i).PNR, -1)
                            If Anschlusspunkt Is Nothing Then
                                With Temppolarpunkt_i
                                    ' A control point missing from the point store still becomes a
                                    ' fit point if its remark holds an HP= value that can be read.
                                    ' As in the continued-measurement branch below, this needs code
                                    ' Anschluss_Z and measurement data.
                                    If .Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z AndAlso .Messdaten_SRZ_vorhanden = True _
                                        AndAlso .Bemerkung IsNot Nothing AndAlso .Bemerkung.ToUpper.Contains("HP=") = True Then
                                        HP = HP_aus_Bemerkung(.Bemerkung)
                                        If HP <> Double.MinValue Then
                                            Berechne_örtliche_Koordinaten(Temppolarpunkt_i, Double.MinValue, Double.MinValue, Double.MinValue, True, 0, False)
                                            _letzte_Paßpunkte.Add(Temppolarpunkt_i)
                                        End If
                                    End If
                                End With
                            End If

                            ' For a point found in the store, station X and Y are passed as
                            ' Double.MinValue, unlike the known-station path, which passes
                            ' _Standpunkt_Lage.X and .Y.
                            If Not Anschlusspunkt Is Nothing Then
                                If Not _Standpunkt_Höhe Is Nothing AndAlso freie_Stationierung = False Then
                                    Berechne_örtliche_Koordinaten(Temppolarpunkt_i, Double.MinValue, Double.MinValue, _Standpunkt_Höhe.ci, True, 0, False)
                                Else
                                    Berechne_örtliche_Koordinaten(Temppolarpunkt_i, Double.MinValue, Double.MinValue, Double.MinValue, True, 0, False)
                                End If

                                ' A control point without measurement data still gets its
                                ' coordinates computed but is kept out of the fit list.
                                If Temppolarpunkt_i.Messdaten_SRZ_vorhanden Then
                                    _letzte_Paßpunkte.Add(_Polarpunkte.Item(i))
                                End If
                            End If

                        Case Else
                            ' Only the current row is recomputed. Once a transformation has been
                            ' done, the fifth argument becomes False and the row's coordinates are
                            ' then mapped by myfrmTransformation.
                            If i = Position_aktuell Then
                                If Not _Standpunkt_Höhe Is Nothing AndAlso freie_Stationierung = False Then
                                    Berechne_örtliche_Koordinaten(Temppolarpunkt_i, Double.MinValue, Double.MinValue, _Standpunkt_Höhe.ci, Not _Trafo_durchgeführt, 0, False)
                                Else
                                    Berechne_örtliche_Koordinaten(Temppolarpunkt_i, Double.MinValue, Double.MinValue, Double.MinValue, Not _Trafo_durchgeführt, 0, False)
                                End If

                                If _Trafo_durchgeführt = True Then
                                    myfrmTransformation.Transformiere_Einzelpunkt(Temppolarpunkt_i.X_Koordinate, Temppolarpunkt_i.Y_Koordinate, Temppolarpunkt_i.Z_Koordinate)

                                    ' With a typed station height and no height from the control
                                    ' targets, Z is shifted by the typed height minus 100.
                                    ' Example: typed 102.5 and Z 98.0 give 98.0 - (100 - 102.5) =
                                    ' 100.5, which is then passed through fns.
                                    If Not txtStandpunkthöhe.Value = 0 Then
                                        If Berechne_Standpunkthöhe_aus_Anschlusszielen(False, True, Nothing) = Double.MinValue Then
                                            Temppolarpunkt_i.Z_Koordinate = Global.NorbeTia.Basis.Funktionen.fns(Temppolarpunkt_i.Z_Koordinate - (100 - txtStandpunkthöhe.Value))
                                        End If
                                    End If
                                End If
                            End If
                    End Select
                Next

                ' Control points of the previous measurement are handled like the ones above and
                ' appended after them to the fit list. A point missing from the store joins only
                ' with code Anschluss_Z, measurement data and a readable HP= value in its remark.
                If chkFortgesetzteMessung.Checked = True Then
                    If _Fortgesetzte_Messung_vorherige_Punkte.Count > 0 Then

                        For i = 0 To _Fortgesetzte_Messung_vorherige_Punkte.Count - 1
                            If _Fortgesetzte_Messung_vorherige_Punkte.Item(i).PNR.Trim = "" Then Continue For
                            If _Fortgesetzte_Messung_vorherige_Punkte.Item(i).PNR.Trim = "0" Then Continue For

                            Select Case _Fortgesetzte_Messung_vorherige_Punkte.Item(i).Punktcode_SelectedIndex
                                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z

                                    Anschlusspunkt = Ermittle_Punkt_zu_PNR(_Fortgesetzte_Messung_vorherige_Punkte.Item(i).PNR, -1)
                                    If Not Anschlusspunkt Is Nothing Then
                                        If Not _Standpunkt_Höhe Is Nothing AndAlso freie_Stationierung = False Then
                                            Berechne_örtliche_Koordinaten(_Fortgesetzte_Messung_vorherige_Punkte.Item(i), Double.MinValue, Double.MinValue, _Standpunkt_Höhe.ci, True, 0, False)
                                        Else
                                            Berechne_örtliche_Koordinaten(_Fortgesetzte_Messung_vorherige_Punkte.Item(i), Double.MinValue, Double.MinValue, Double.MinValue, True, 0, False)
                                        End If

                                        If _Fortgesetzte_Messung_vorherige_Punkte.Item(i).Messdaten_SRZ_vorhanden Then
                                            _letzte_Paßpunkte.Add(_Fortgesetzte_Messung_vorherige_Punkte(i))
                                        End If

                                    Else
                                        If freie_Stationierung = True Then
                                            Select Case _Fortgesetzte_Messung_vorherige_Punkte(i).Punktcode_SelectedIndex
                                                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                                                    With _Fortgesetzte_Messung_vorherige_Punkte.Item(i)
                                                        If .Messdaten_SRZ_vorhanden = True Then
                                                            If .Bemerkung IsNot Nothing AndAlso .Bemerkung.ToUpper.Contains("HP=") = True Then
                                                                HP = HP_aus_Bemerkung(.Bemerkung)
                                                                If HP <> Double.MinValue Then
                                                                    Berechne_örtliche_Koordinaten(_Fortgesetzte_Messung_vorherige_Punkte.Item(i), Double.MinValue, Double.MinValue, Double.MinValue, True, 0, False)
                                                                    _letzte_Paßpunkte.Add(_Fortgesetzte_Messung_vorherige_Punkte.Item(i))
                                                                End If
                                                            End If
                                                        End If
                                                    End With
                                            End Select
                                        End If
                                    End If

                                Case Else
                            End Select
                        Next
                    End If
                End If

                'keinen freien Standpunkt berechnen
                If weitere_Standpunktberechnung = False Then
                    ' Path without any located control point: the method returns when there is no
                    ' station position, or when the position is X 5000, Y 1000 with no height or a
                    ' height of 100, the same values later passed to Transformiere_Einzelpunkt.
                    ' Otherwise only the current row is computed from the station position, with
                    ' height 0 when there is no station height, and the method returns without a
                    ' transformation.
                    If _Standpunkt_Lage Is Nothing Then
                        Exit Sub
                    ElseIf _Standpunkt_Lage.X = 5000 AndAlso _Standpunkt_Lage.Y = 1000 AndAlso _
                        (_Standpunkt_Höhe Is Nothing OrElse _Standpunkt_Höhe.ci = 100) Then
                        Exit Sub
                    End If

                    For i = 0 To _Polarpunkte.Count - 1
                        If i = Position_aktuell Then
                            If Not _Standpunkt_Höhe Is Nothing Then
                                Berechne_örtliche_Koordinaten(_Polarpunkte.Item(i), _Standpunkt_Lage.X, _Standpunkt_Lage.Y, _Standpunkt_Höhe.ci, True, 0, False)
                            Else
                                Berechne_örtliche_Koordinaten(_Polarpunkte.Item(i), _Standpunkt_Lage.X, _Standpunkt_Lage.Y, 0, True, 0, False)
                            End If
                        End If
                    Next
                    Exit Sub
                End If

                ' The counts must match first; then the entries are compared pairwise by index on
                ' number, both eccentricities, the ALT flag, R, S, Z and the HP value from the
                ' remark. Example: stored [A, B] and new [A, B] with unchanged readings give True;
                ' new [B, A] gives False, because order counts.
                If _letzte_Paßpunkte_freie_Stationierung.Count = _letzte_Paßpunkte.Count Then
                    lagewerte_vorhanden = True
                    For i = 0 To _letzte_Paßpunkte_freie_Stationierung.Count - 1
                        If _letzte_Paßpunkte_freie_Stationierung.Item(i).PNR.Trim = _letzte_Paßpunkte.Item(i).PNR.Trim Then
                            If _letzte_Paßpunkte_freie_Stationierung.Item(i).Messdaten.Exz_Lin = _letzte_Paßpunkte.Item(i).Messdaten.Exz_Lin Then
                                If _letzte_Paßpunkte_freie_Stationierung.Item(i).Messdaten.Exz_Seit = _letzte_Paßpunkte.Item(i).Messdaten.Exz_Seit Then
                                    If _letzte_Paßpunkte_freie_Stationierung.Item(i).Ziel_ALT_Koordinaten = _letzte_Paßpunkte.Item(i).Ziel_ALT_Koordinaten Then
                                        If _letzte_Paßpunkte_freie_Stationierung.Item(i).Messdaten.R = _letzte_Paßpunkte.Item(i).Messdaten.R Then
                                            If _letzte_Paßpunkte_freie_Stationierung.Item(i).Messdaten.S = _letzte_Paßpunkte.Item(i).Messdaten.S Then
                                                If _letzte_Paßpunkte_freie_Stationierung.Item(i).Messdaten.Z = _letzte_Paßpunkte.Item(i).Messdaten.Z Then
                                                    If HP_aus_Bemerkung(_letzte_Paßpunkte_freie_Stationierung.Item(i).Bemerkung) = HP_aus_Bemerkung(_letzte_Paßpunkte.Item(i).Bemerkung) Then Continue For
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Reached only when some field differs, since a full match leaves the
                        ' iteration through Continue For.
                        lagewerte_vorhanden = False
                        Exit For
                    Next
                Else
                    lagewerte_vorhanden = False
                End If

                ' The stored list is replaced before the transformation runs. If the dialog is
                ' cancelled (see the exit below), the list is emptied so the next call offers the
                ' transformation again. The list holds the same Polarpunkt objects, not copies.
                _letzte_Paßpunkte_freie_Stationierung.Clear()
                ' TrimExcess releases the spare capacity of the emptied list before it is
                ' refilled.
                _letzte_Paßpunkte_freie_Stationierung.TrimExcess()
                _letzte_Paßpunkte_freie_Stationierung.AddRange(_letzte_Paßpunkte)

                ' In manual mode the transformation runs only when the fit list changed. In
                ' automatic mode it runs only while no transformation has been done, whether or
                ' not the list changed. Example: automatic mode with _Trafo_durchgeführt True
                ' fails both conditions, so no dialog appears.
                If lagewerte_vorhanden = False OrElse (_Bearbeiten_Automatikmodus = True AndAlso _Trafo_durchgeführt = False) Then
                    If _Bearbeiten_Automatikmodus = False OrElse _Trafo_durchgeführt = False Then
                        'Prüfen, ob mehr als Standpunkthöhen-Transformation ausreichend.
                        If Anzahl_Anschlusspunkte_durchsucht >= 2 Then

                            'Transformation durchführen
                            Dim TempHP As Double = 100

                            If mit_Höhenberechnung = True Then
                                If Not txtStandpunkthöhe.Value Is Nothing AndAlso Not txtStandpunkthöhe.Value = 0 Then
                                    TempHP = txtStandpunkthöhe.Value
                                End If
                            End If

                            ' A new frmTransformation is created only when the field is Nothing
                            ' after Form_Dispose_x86.
                            Form_Dispose_x86(myfrmTransformation)
                            If myfrmTransformation Is Nothing Then
                                myfrmTransformation = New frmTransformation
                            End If

                            ' The fit list and the _Trafo_ settings kept from the previous run are
                            ' passed in, so the dialog starts from the last choices.
                            myfrmTransformation.Initialisiere_zu_transformierende_Polarpunkte(_letzte_Paßpunkte, _
                                                                                              _Trafo_Restklaffen_verteilen, _
                                                                                              _Trafo_Maßstab, _
                                                                                              _Trafo_PNR_Liste_Aktiv, _
                                                                                              _Bearbeiten_Automatikmodus, _
                                                                                              txtPNR_1.Text, TempHP, mit_Höhenberechnung)
                            ' With continued measurement and a calculation ID above zero, the
                            ' dialog is not shown, and the code goes on with the transformation as
                            ' it was initialized.
                            If chkFortgesetzteMessung.Checked = True AndAlso _Fortgesetzte_Messung_BerechnungID > 0 Then
                            Else
                                ' Otherwise the dialog shows in manual mode, or in automatic mode
                                ' with info when it reports at least two fit points.
                                ' _Bearbeiten_Automatikmodus_ohne_Trafoanzeige suppresses it in
                                ' every case.
                                If _Bearbeiten_Automatikmodus_ohne_Trafoanzeige = False Then
                                    If _Bearbeiten_Automatikmodus = False _
                                        OrElse (_Bearbeiten_Automatikmodus = True AndAlso (_Bearbeiten_Automatik_mit_Info = True AndAlso myfrmTransformation.Anzahl_Passpunkte(False) >= 2)) Then
                                        myfrmTransformation.ShowDialog()
                                        ' DoEvents processes queued window messages after the
                                        ' modal dialog closes, before the store updates below.
                                        Application.DoEvents()

                                    End If
                                End If
                            End If

                            ' A cancel leaves the station point and the _Trafo_ fields untouched
                            ' and empties the stored control list.
                            If myfrmTransformation.Neuauswertung_wurde_abgebrochen = True Then
                                _letzte_Paßpunkte_freie_Stationierung.Clear()
                                Exit Sub
                            End If

                            ' The station follows from mapping the fixed values 5000, 1000 and 100
                            ' through the transformation. The transformed results are read back
                            ' from these three variables.
                            Dim TempX, TempY, TempZ As Double

                            TempX = 5000
                            TempY = 1000
                            TempZ = 100

                            myfrmTransformation.Transformiere_Einzelpunkt(TempX, TempY, TempZ)

                            ' The station is written to the point store only when it has a number
                            ' other than "" or "0" and Nicht_Speichern is False.
                            If Not txtPNR_1.Text = "" AndAlso txtPNR_1.Text <> "0" Then
                                If Nicht_Speichern = False Then
                                    Dim Standpunkt_Global As Punkt = Ermittle_Punkt_zu_PNR(txtPNR_1.Text, -1)
                                    Dim TempLage As Lage = Nothing
                                    Dim TempHöhe As Höhe = Nothing
                                    ' If the transformation left the height at 100 and heights are
                                    ' computed, the seed TempHP is used instead.
                                    If mit_Höhenberechnung = True AndAlso TempZ = 100 Then TempZ = TempHP

                                    ' A station not yet in the store gets one position with status
                                    ' Parameter.LST and, when the height box is ticked, one height
                                    ' with Parameter.HST.
                                    If Standpunkt_Global Is Nothing Then
                                        Standpunkt_Global = New Punkt
                                        Standpunkt_Global.Punktnummer = txtPNR_1.Text.Trim
                                        Standpunkt_Global.Lagen.Clear()
                                        Standpunkt_Global.Höhen.Clear()

                                        TempLage = New Lage
                                        TempHöhe = New Höhe
                                        TempLage.Lagestatus = Parameter.LST
                                        TempLage.X = TempX
                                        TempLage.Y = TempY
                                        Standpunkt_Global.Lagen.Add(TempLage)

                                        If chkMitHöhenberechnung.Checked = True Then
                                            TempHöhe.ci = TempZ
                                            TempHöhe.Höhenstatus = Parameter.HST
                                            Standpunkt_Global.Höhen.Add(TempHöhe)
                                        End If

                                        Punkt_Global_aktualisieren(Standpunkt_Global, False, False, -1)

                                    Else
                                        'die bestehenden abarbeiten, um Punkte zu erhalten, ohne gepatchte Alt- oder Neu-Bestandteile von Lage oder Höhe
                                        Dim Alterstatus_Lage As Lage = Nothing
                                        Dim Alterstatus_Höhe As Höhe = Nothing

                                        ' For a station already in the store, the first new LST
                                        ' position is removed and reused, and so is the first new
                                        ' HST height when heights are on; their other fields are
                                        ' kept and old entries stay untouched. A fresh object is
                                        ' made only when no match is found, and the entry is then
                                        ' appended at the end of its list.
                                        For i = 0 To Standpunkt_Global.Lagen.Count - 1
                                            If Standpunkt_Global.Lagen.Item(i).Lagestatus = Parameter.LST AndAlso Standpunkt_Global.Lagen.Item(i).ist_Alt_Lage = False Then
                                                Alterstatus_Lage = Standpunkt_Global.Lagen.Item(i)
                                                Standpunkt_Global.Lagen.Remove(Standpunkt_Global.Lagen.Item(i))
                                                Exit For
                                            End If
                                        Next

                                        If chkMitHöhenberechnung.Checked = True Then
                                            For i = 0 To Standpunkt_Global.Höhen.Count - 1
                                                If Standpunkt_Global.Höhen.Item(i).Höhenstatus = Parameter.HST AndAlso Standpunkt_Global.Höhen.Item(i).ist_Alt_Höhe = False Then
                                                    Alterstatus_Höhe = Standpunkt_Global.Höhen.Item(i)
                                                    Standpunkt_Global.Höhen.Remove(Standpunkt_Global.Höhen.Item(i))
                                                    Exit For
                                                End If
                                            Next
                                        End If

                                        If Not Alterstatus_Lage Is Nothing Then
                                            TempLage = Alterstatus_Lage
                                        Else
                                            TempLage = New Lage
                                            TempLage.Lagestatus = Parameter.LST
                                        End If

                                        TempLage.X = TempX
                                        TempLage.Y = TempY
                                        Standpunkt_Global.Lagen.Add(TempLage)

                                        If chkMitHöhenberechnung.Checked = True Then
                                            If Not Alterstatus_Höhe Is Nothing Then
                                                TempHöhe = Alterstatus_Höhe

                                            Else
                                                TempHöhe = New Höhe
                                                TempHöhe.Höhenstatus = Parameter.HST
                                            End If

                                            TempHöhe.ci = TempZ

                                            Standpunkt_Global.Höhen.Add(TempHöhe)
                                        End If

                                        Punkt_Global_aktualisieren(Standpunkt_Global, False, False, -1)
                                    End If
                                End If
                            End If

                            ' The dialog's settings are kept so the next call to
                            ' Initialisiere_zu_transformierende_Polarpunkte starts from them.
                            _Trafo_durchgeführt = True

                            _Trafo_Restklaffen_verteilen = myfrmTransformation.Restklaffen_verteilen
                            _Trafo_Maßstab = myfrmTransformation.Maßstab
                            _Trafo_PNR_Liste_Ursprung = myfrmTransformation.PNR_Liste_Ursprung
                            _Trafo_PNR_Liste_Ziel = myfrmTransformation.PNR_Liste_Ziel
                            _Trafo_PNR_Liste_Aktiv = myfrmTransformation.PNR_Liste_Aktiv

                            _Seite1_dirty = True

                            ' Automatic mode saves the starting values and restarts. On the second
                            ' pass _Trafo_durchgeführt is True, so this transformation block is
                            ' not entered again.
                            If _Bearbeiten_Automatikmodus = True Then
                                Berechnung_Ausgangswerte_Speichern()
                                GoTo Berechnen_ab_Anfang
                            End If

                            ' Manual mode restarts only when the fit list had changed. The stored
                            ' list now holds the same objects, so unless readings change in
                            ' between, the rerun finds the lists equal and skips the
                            ' transformation.
                            If lagewerte_vorhanden = False Then
                                GoTo Berechnen_ab_Anfang
                            End If
                        End If
                    End If
                End If

            Else

                ' Known-station branch with no located control point. In edit mode without info
                ' nothing is shown. Otherwise the message appears, either plain or, with info, as
                ' a choice where any answer other than the first entry turns off further info
                ' messages. The method then returns.
                If weitere_Standpunktberechnung = False Then
                    If _Bearbeiten_Modus = True AndAlso _Bearbeiten_Automatik_mit_Info = False Then
                    Else
                        Dim meld_text_gesamt As String = "Keine Zielpunkte vorhanden oder Schalter 'freier Standpunkt' nicht aktiv!"
                        If _Bearbeiten_Automatik_mit_Info = False Then
                            Messagebox_mit_Standardbuttons_anzeigen(meld_text_gesamt, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                            ' Only the plain-message path resets _Neuberechnung_läuft.
                            _Neuberechnung_läuft = False
                        Else
                            'Im Automatik-Modus Nachfrage mit "Ok-ohne weitere Meldungen"
                            Dim auswahl As Integer = Messagebox_mit_Auswahlliste_anzeigen(meld_text_gesamt, 0, _
                                        {frmMesswerte_Editieren.msgtxt_Button_OK, _
                                         frmMesswerte_Editieren.msgtxt_Button_OK_ohne_weitere_Abfragen}, -1)
                            If auswahl <> 0 Then
                                _Bearbeiten_Automatik_mit_Info = False
                            End If
                        End If
                    End If
                    Exit Sub
                End If

                ' Both the station point and its position are needed for the polar computation
                ' below.
                If _Standpunkt Is Nothing OrElse _Standpunkt_Lage Is Nothing Then Exit Sub
                Dim _Standpunkt_Höhenwert As Double = 0

                ' Height source order: control targets first; then the levelled station height
                ' when the targets give Double.MinValue; then the stored station height when the
                ' result is 0. Example: targets give MinValue, levelled gives 0, stored ci is
                ' 352.10, so 352.10 is used. With heights off the value stays 0.
                If mit_Höhenberechnung = True Then
                    _Standpunkt_Höhenwert = Berechne_Standpunkthöhe_aus_Anschlusszielen(False, False, Nothing)
                    If _Standpunkt_Höhenwert = Double.MinValue Then
                        _Standpunkt_Höhenwert = Nivellierte_Standpunkthöhe_in_aktueller_Berechnung()
                    End If
                    If _Standpunkt_Höhenwert = 0 AndAlso Not _Standpunkt_Höhe Is Nothing Then
                        _Standpunkt_Höhenwert = _Standpunkt_Höhe.ci
                    End If
                End If

                'Orientierung mitteln und den aktuellen Punkt aktualisieren
                Dim Mittlere_Orientierung As Double = Berechne_mittlere_Orientierung()

                ' Only the row at Position_aktuell is computed, and only for the codes listed with
                ' empty Case bodies; any other code skips it. The mean orientation computed just
                ' above is passed as the sixth argument.
                For i = 0 To _Polarpunkte.Count - 1
                    If i = Position_aktuell Then
                        'Neupunktberechnung
                        Select Case _Polarpunkte.Item(i).Punktcode_SelectedIndex
                            Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung

                            Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ

                            Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX

                            Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z

                            Case Berechnungsschritt.mögliche_Punktcodes.Kanalprisma

                            Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt

                            Case Berechnungsschritt.mögliche_Punktcodes.Abmarkungskontrolle

                            Case Berechnungsschritt.mögliche_Punktcodes.GNSS_Kontrolle

                            Case Else
                                Continue For
                        End Select

                        ' The station height is written back only when heights are ticked and a
                        ' non-zero value was found. A missing or old height is replaced by the
                        ' station's first new HST height, or by a new height when none exists, so
                        ' old values stay untouched. An existing new height is changed in place,
                        ' matched by ID, and only when its value differs.
                        If chkMitHöhenberechnung.Checked = True AndAlso _Standpunkt_Höhenwert <> 0 Then
                            'den Standpunkt aktualisieren
                            If _Standpunkt_Höhe Is Nothing OrElse _Standpunkt_Höhe.ist_Alt_Höhe = True Then
                                Dim Standpunkt_Höhe_neu As Höhe = Nothing
                                Dim bereits_vorhanden As Boolean = False

                                For n = 0 To _Standpunkt.Höhen.Count - 1
                                    If _Standpunkt.Höhen.Item(n).ist_Alt_Höhe = False AndAlso _Standpunkt.Höhen.Item(n).Höhenstatus = Parameter.HST Then
                                        Standpunkt_Höhe_neu = _Standpunkt.Höhen.Item(n)
                                        bereits_vorhanden = True
                                        Exit For
                                    End If
                                Next

                                If bereits_vorhanden = False Then Standpunkt_Höhe_neu = New Höhe
                                Standpunkt_Höhe_neu.Höhenstatus = Parameter.HST
                                ' Punkt_ID ties the height to the station point before it goes to
                                ' the store.
                                Standpunkt_Höhe_neu.Punkt_ID = _Standpunkt.ID

                                Standpunkt_Höhe_neu.ci = _Standpunkt_Höhenwert
                                Standpunkt_Höhe_neu.ist_Alt_Höhe = False

                                If bereits_vorhanden = False Then
                                    _Standpunkt.Höhen.Add(Standpunkt_Höhe_neu)
                                End If

                                Punkt_Global_aktualisieren(_Standpunkt, False, False, -1)
                                ' _Standpunkt_Höhe now refers to the entry just written, so later
                                ' comparisons against ci and ID use it.
                                _Standpunkt_Höhe = Standpunkt_Höhe_neu

                            Else
                                If Not _Standpunkt_Höhe.ci = _Standpunkt_Höhenwert Then

                                    For n = 0 To _Standpunkt.Höhen.Count - 1
                                        If _Standpunkt.Höhen.Item(n).ID = _Standpunkt_Höhe.ID Then
                                            _Standpunkt.Höhen.Item(n).ci = _Standpunkt_Höhenwert
                                            _Standpunkt_Höhe = _Standpunkt.Höhen.Item(n)
                                            Exit For
                                        End If
                                    Next

                                    Punkt_Global_aktualisieren(_Standpunkt, False, False, -1)
                                End If
                            End If
                        End If

                        ' Local coordinates of the current row from the station position, the
                        ' chosen height and the mean orientation. Unlike the free-station calls,
                        ' real station coordinates are passed here instead of Double.MinValue.
                        Berechne_örtliche_Koordinaten(_Polarpunkte.Item(i), _Standpunkt_Lage.X, _Standpunkt_Lage.Y, _Standpunkt_Höhenwert, True, Mittlere_Orientierung, False)

                    End If
                Next
            End If

        Catch ex As Exception
            ' Fehlerdialog receives the exception and the message text. Nothing done before the
            ' failure is undone.
            Fehlerdialog(ex, "Fehler bei der Neuberechnung (polar)!")
        End Try

    End Sub
End Class
