Imports System.ComponentModel

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region "Klassenwerte"

#End Region

#Region "Private Methoden"


    Private Sub frmPolarpunktberechnung_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' The timer is switched off first so it cannot fire while the points are saved and the
        ' form state is reset.
        tmr_Messung.Enabled = False

        ' Errors in the save and delete steps are only shown in a dialog. The registry writes and
        ' resets after End Try still run, and e.Cancel is never set, so the form always closes.
        Try


            If _Seite1_dirty Then
                'Falls der Nutzer bei den Bearbeitungsparametern etwas verändert hat, diese speichern,
                'bzw. forciert neu berechnen
                Berechnung_Ausgangswerte_Speichern()

                ' After a forced recomputation, the starting values are saved a second time so
                ' they match the recomputed points.
                If Not _Bearbeiten_Modus AndAlso _Seite1_dirty_und_neu_berechnen Then
                    Punkte_neu_berechnen(True)
                    Berechnung_Ausgangswerte_Speichern()
                End If
            End If

            'letzten Polarpunkt speichern, falls er sich verändert hat
            Angezeigten_Polarpunkt_in_Liste_aktualisieren(True, True)

            'Der letzte Polarpunkt behält seinen BerechnungsschrittID = -1
            'und darf deshalb NICHT gelöscht werden!
            If Not _Bearbeiten_Modus AndAlso _Polarpunkte.Count > 1 Then
                'Bei der Berechnung die alten Schritte löschen (falls vorhanden) und neu bearbeiten
                Dim alte_Schritte As New List(Of Integer)
                ' Points with an ID of zero or less have no saved step yet; only these can set
                ' mind_1_Punkt, and only if they have measurement data. Positive IDs are old
                ' steps. Example: IDs 5, 7 and -1 (with data) give alte_Schritte = {5, 7} and
                ' mind_1_Punkt = True.
                Dim iii As Integer
                Dim mind_1_Punkt As Boolean = False
                For iii = 0 To _Polarpunkte.Count - 1
                    If _Polarpunkte(iii).BerechnungsschrittID <= 0 Then
                        If _Polarpunkte(iii).Messdaten_SRZ_vorhanden Then
                            mind_1_Punkt = True
                        End If
                    Else
                        alte_Schritte.Add(_Polarpunkte(iii).BerechnungsschrittID)
                    End If
                Next

                ' The list is rewritten only when at least one new point carries measurement data.
                ' Otherwise the old steps stay as they are.
                If mind_1_Punkt Then

                    Cursor_Waitcursor()

                    Dim fehler As Boolean = False
                    Try
                        ' Re-saving all points and deleting the old steps happen in one
                        ' transaction, so they succeed or fail together.
                        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()

                        Dim ii As Integer
                        ' Each point gets ID -1 and becomes the displayed position, so the update
                        ' call below saves it as a new step.
                        For ii = 0 To _Polarpunkte.Count - 1
                            _Polarpunkte(ii).BerechnungsschrittID = -1
                            _Position_aktuell = ii
                            Aktuellen_Polarpunkt_anzeigen(False)

                            'Polarpunkt speichern
                            Angezeigten_Polarpunkt_in_Liste_aktualisieren(False, True)
                            ' An ID still at -1 after saving means no step was stored. The loop
                            ' stops and the transaction is rolled back.
                            If _Polarpunkte(ii).BerechnungsschrittID = -1 Then
                                fehler = True
                                Exit For
                            End If
                        Next

                        If Not fehler Then
                            'Berechnungschritte muss nach der Berechnung gelöscht werden, weil ggf. bei mehreren
                            'Punktarten die gleichen Messungen nochmals benötigt werden. (Deshalb muß die Funktion
                            '"aktueller Polarpunkte anzeigen(x)" funktionieren.)
                            Dim iv As Integer
                            ' The old steps are deleted inside the same transaction, so a rollback
                            ' also keeps them.
                            For iv = 0 To alte_Schritte.Count - 1
                                Globale_Objekte.SQL_Datenbankzugriff.deleteBerechnungsschritt(alte_Schritte(iv))
                            Next

                        End If
                    Catch ex As Exception
                        ' Any exception inside the transaction is reported and marks it failed; it
                        ' is then rolled back.
                        fehler = True
                        Fehlerdialog(ex, "Fehler beim Speichern der Polarpunkte!")
                    End Try


                    ' Commit and rollback sit outside the inner Try, so a rollback also happens
                    ' after a caught exception, including one thrown by Transaction_Begin.
                    If Not fehler Then
                        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
                    Else
                        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Rollback()
                    End If

                    Cursor_Default()


                End If

            End If

            'Der letzte Polarpunkt behält seinen BerechnungsschrittID = -1
            'und darf im Bearbeitungs-, sowie im Automatikmodus NICHT gelöscht werden!
            If _Polarpunkte.Count > 1 AndAlso _Polarpunkte(_Polarpunkte.Count - 1).BerechnungsschrittID > -1 _
                AndAlso Not _Polarpunkte(_Polarpunkte.Count - 1).Messdaten_SRZ_vorhanden Then
                ' This runs in both edit and new mode. The last point's stored step is removed
                ' only when it has a saved step but no measurement data.
                Globale_Objekte.SQL_Datenbankzugriff.deleteBerechnungsschritt(_Polarpunkte(_Polarpunkte.Count - 1).BerechnungsschrittID)
            End If

            ' A calculation is a candidate for deletion when there are no points, or a single
            ' point that is either unsaved (-1) or has no measurement data.
            If Not _Bearbeiten_Modus AndAlso Not _Berechnung_zum_Bearbeiten Is Nothing Then
                'Ggf. ungenutzte Berechnung löschen
                Dim lösche_Berechnung As Boolean = False
                If _Polarpunkte.Count = 1 Then
                    If _Polarpunkte(0).BerechnungsschrittID = -1 OrElse Not _Polarpunkte(0).Messdaten_SRZ_vorhanden Then
                        lösche_Berechnung = True
                    End If
                ElseIf _Polarpunkte.Count = 0 Then
                    lösche_Berechnung = True
                End If

                If lösche_Berechnung Then
                    ' The database then decides: the calculation is kept if it has more than one
                    ' Ziele_erfassen step. Example: with two such steps the counter reaches 2 and
                    ' the calculation is kept; with one it is deleted.
                    Dim alle_Berechnungsschritte = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(_Berechnung_zum_Bearbeiten.ID)
                    Dim iii As Integer
                    Dim counter_Ziele_erfassen As Integer = 0
                    For iii = 0 To alle_Berechnungsschritte.Count - 1
                        If alle_Berechnungsschritte(iii).Typ = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen Then
                            counter_Ziele_erfassen += 1
                            If counter_Ziele_erfassen > 1 Then
                                lösche_Berechnung = False
                                Exit For
                            End If
                        End If
                    Next

                    If lösche_Berechnung Then
                        _Berechnung_zum_Bearbeiten.Löschen()
                    End If

                End If
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Schließen der Polarpunktberechnung!")
        End Try


        ' The checkbox is stored as "1" or "0" and the axis as its display text. These writes run
        ' even after an error above.
        RegWrite_MIDEVO("Polar", "mit_Hoehenberechnung", If(chkMitHöhenberechnung.Checked, "1", "0"))
        RegWrite_MIDEVO("Polar", "letzte_Achse", cmbAchse.Text)

        ' The stake-out axes are written back under MeßstapelIndex before the field is cleared.
        Globale_Objekte.SQL_Datenbankzugriff.setAchsen_für_Achsabsteckung(_Achsabsteckung_Achsen, MeßstapelIndex)
        Me._Achsabsteckung_Achsen = Nothing

        ' Resets the session fields to their defaults: no edit mode, mean orientation 0,
        ' transformation scale 1, residual distribution on. The point lists are emptied and
        ' trimmed to release their capacity.
        _Berechnung_zum_Bearbeiten = Nothing
        _Berechnung_Ausgangswerte = Nothing
        _Bearbeiten_Modus = False
        _Bearbeiten_Automatikmodus = False
        DetailView1.BackgroundImage = Nothing
        _Fehler_mittlere_Orientierung_angezeigt = False

        Achsabsteckung_Modus = False

        _letzte_mittlere_Orientierung = 0
        _letzte_Paßpunkte_freie_Stationierung.Clear()
        _letzte_Paßpunkte_freie_Stationierung.TrimExcess()
        _Trafo_durchgeführt = False
        _Trafo_Maßstab = 1
        _Trafo_Restklaffen_verteilen = True
        _Trafo_PNR_Liste_Ursprung.Clear()
        _Trafo_PNR_Liste_Ziel.Clear()
        _Trafo_PNR_Liste_Aktiv.Clear()
        _Trafo_PNR_Liste_Ursprung.TrimExcess()
        _Trafo_PNR_Liste_Ziel.TrimExcess()
        _Trafo_PNR_Liste_Aktiv.TrimExcess()

        DetailView1.CurrentPageIndex = 0
        _Verarbeite_Tastendruck = False

        ' When the connection should stay open, the form is re-enabled and pending window messages
        ' are processed before the close routine is called with True.
        If Tachymeterverbindung_offen_halten() Then
            Me.Enabled = True
            System.Windows.Forms.Application.DoEvents()
            Call Tachymeterverbindung_ggf_schließen(True)
        Else
            Tachymeterverbindung_ggf_schließen(False)
        End If

    End Sub

    ''' <summary>
    ''' With anzeigen True, all six measurement and stake-out buttons get the first special-function
    ''' image; with False their cached images are restored. Showing is skipped when the driver has
    ''' no special menu. Both cases are skipped unless page 1 or 2 is shown.
    ''' </summary>
    Private Sub Messbuttons_ALT_Funktion_anzeigen(ByVal anzeigen As Boolean)

        If anzeigen AndAlso Not Tachymetertreiber_unterstützt_Spezialmenü() Then
            Exit Sub
        End If

        If DetailView1.CurrentPageIndex <> 1 AndAlso DetailView1.CurrentPageIndex <> 2 Then
            Exit Sub
        End If

        'Buttons initialisieren


        If _Messbutton_Images Is Nothing Then
            ' The original images are cached once, before any overwrite, in the order E, I, R, W,
            ' Absteckung_I, Absteckung_R. The restore branch reads the cache by these indexes, so
            ' the order must match.
            _Messbutton_Images = New List(Of Bitmap)
            _Messbutton_Images.Add(cmdMessung_E.ImageDefault)
            _Messbutton_Images.Add(cmdMessung_I.ImageDefault)
            _Messbutton_Images.Add(cmdMessung_R.ImageDefault)
            _Messbutton_Images.Add(cmdMessung_W.ImageDefault)
            _Messbutton_Images.Add(cmdAbsteckung_I.ImageDefault)
            _Messbutton_Images.Add(cmdAbsteckung_R.ImageDefault)

            _Messbutton_Images_VGA = New List(Of Bitmap)
            _Messbutton_Images_VGA.Add(cmdMessung_E.ImageVgaDefault)
            _Messbutton_Images_VGA.Add(cmdMessung_I.ImageVgaDefault)
            _Messbutton_Images_VGA.Add(cmdMessung_R.ImageVgaDefault)
            _Messbutton_Images_VGA.Add(cmdMessung_W.ImageVgaDefault)
            _Messbutton_Images_VGA.Add(cmdAbsteckung_I.ImageVgaDefault)
            _Messbutton_Images_VGA.Add(cmdAbsteckung_R.ImageVgaDefault)
        End If


        If anzeigen Then
            cmdMessung_E.ImageDefault = ImageList_Messbutton_Spezialfunktionen.Images(0)
            cmdMessung_E.ImageVgaDefault = ImageList_Messbutton_Spezialfunktionen.Images(0)
            cmdMessung_I.ImageDefault = ImageList_Messbutton_Spezialfunktionen.Images(0)
            cmdMessung_I.ImageVgaDefault = ImageList_Messbutton_Spezialfunktionen.Images(0)
            cmdMessung_R.ImageDefault = ImageList_Messbutton_Spezialfunktionen.Images(0)
            cmdMessung_R.ImageVgaDefault = ImageList_Messbutton_Spezialfunktionen.Images(0)
            cmdMessung_W.ImageDefault = ImageList_Messbutton_Spezialfunktionen.Images(0)
            cmdMessung_W.ImageVgaDefault = ImageList_Messbutton_Spezialfunktionen.Images(0)
            cmdAbsteckung_I.ImageDefault = ImageList_Messbutton_Spezialfunktionen.Images(0)
            cmdAbsteckung_I.ImageVgaDefault = ImageList_Messbutton_Spezialfunktionen.Images(0)
            cmdAbsteckung_R.ImageDefault = ImageList_Messbutton_Spezialfunktionen.Images(0)
            cmdAbsteckung_R.ImageVgaDefault = ImageList_Messbutton_Spezialfunktionen.Images(0)
        Else
            cmdMessung_E.ImageDefault = _Messbutton_Images(0)
            cmdMessung_E.ImageVgaDefault = _Messbutton_Images_VGA(0)
            cmdMessung_I.ImageDefault = _Messbutton_Images(1)
            cmdMessung_I.ImageVgaDefault = _Messbutton_Images_VGA(1)
            cmdMessung_R.ImageDefault = _Messbutton_Images(2)
            cmdMessung_R.ImageVgaDefault = _Messbutton_Images_VGA(2)
            cmdMessung_W.ImageDefault = _Messbutton_Images(3)
            cmdMessung_W.ImageVgaDefault = _Messbutton_Images_VGA(3)
            cmdAbsteckung_I.ImageDefault = _Messbutton_Images(4)
            cmdAbsteckung_I.ImageVgaDefault = _Messbutton_Images_VGA(4)
            cmdAbsteckung_R.ImageDefault = _Messbutton_Images(5)
            cmdAbsteckung_R.ImageVgaDefault = _Messbutton_Images_VGA(5)
        End If

        ' Refresh redraws the buttons so the new images show at once.
        cmdMessung_E.Refresh()
        cmdMessung_I.Refresh()
        cmdMessung_R.Refresh()
        cmdMessung_W.Refresh()
        cmdAbsteckung_I.Refresh()
        cmdAbsteckung_R.Refresh()
    End Sub

    Private Sub Aktualisiere_I_Button()

        If Not Tachymetertreiber Is Nothing AndAlso Tachymetertreiber.I_Messung_im_Trackingmodus Then

            If Not cmdAbsteckung_T.ImageDefault Is Nothing Then
                ' The image is cloned so the two buttons do not share one Image object. A missing
                ' source image leaves the current icon unchanged.
                cmdMessung_I.ImageDefault = CType(cmdAbsteckung_T.ImageDefault.Clone, Image)
            End If

            If Not cmdAbsteckung_T.ImageVgaDefault Is Nothing Then
                cmdMessung_I.ImageVgaDefault = CType(cmdAbsteckung_T.ImageVgaDefault.Clone, Image)
            End If

        Else

            'Icon für einmalige Messung anzeigen
            If Not cmdAbsteckung_I.ImageDefault Is Nothing Then
                cmdMessung_I.ImageDefault = CType(cmdAbsteckung_I.ImageDefault.Clone, Image)
            End If

            If Not cmdAbsteckung_I.ImageVgaDefault Is Nothing Then
                cmdMessung_I.ImageVgaDefault = CType(cmdAbsteckung_I.ImageVgaDefault.Clone, Image)
            End If

        End If

    End Sub

#End Region


End Class
