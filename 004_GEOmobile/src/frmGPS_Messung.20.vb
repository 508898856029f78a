' Drives the line-capture buttons on the GPS measurement form: clicks cycle the line type, line
' function and arc function through their string lists. Each change is written into the first
' entry of the in-memory list _Linienerfassungen, and the buttons are then redrawn from that list.
' The line management dialog can replace the whole list, and it can also push edited parallel
' lines back onto matching points in _GPS_Punkte, saving each of those points as a calculation
' step. The same part sends camera clicks to the photo dialog that belongs to the current
' DetailView page, switches the stakeout height columns between Z and ΔZ, and hands antenna
' heights to the slant measurement setup.
#Region "Imports"

Imports GEO_mobile.GPS_Höhen
Imports GEO_mobile.Linienerfassung
Imports GEO_mobile.Linienerfassung.csLinienfunktion
Imports GEO_mobile.Streckaufnahme
Imports GEO_mobile.Freie_Stationierung
Imports Resco.Controls.DetailView

#End Region

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

#Region "Steuerelemente"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Height display mode for the stakeout page; HeaderAbsteckungDZ_Clicked flips between the two
    ''' values and relabels the header to match.
    ''' </summary>
    Public Enum eAbsteckungZ
        DeltaZ = 0
        Z = 1
    End Enum

    ''' <summary>
    ''' Height display mode for the axis stakeout page, flipped by HeaderAchsabsteckungDZ_Clicked in
    ''' the same way as eAbsteckungZ.
    ''' </summary>
    Public Enum eAchsabsteckungZ
        DeltaZ = 0
        Z = 1
    End Enum

#End Region

#Region "Linienerfassung bearbeiten"
    ''' <summary>
    ''' Focus never stays on the line type item: it moves on to the line function button while that
    ''' button is enabled, otherwise to the dialog button.
    ''' </summary>
    Private Sub itmAGLinienart_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles itmAGLinienart.GotFocus
        If cmdAGLinienfunktion.Enabled = True Then
            cmdAGLinienfunktion.Focus()
        Else
            cmdAGDialog.Focus()
        End If
    End Sub

    ''' <summary>
    ''' With no line types in the database, the management dialog opens instead, because cycling
    ''' indexes element 0 and would fail on an empty list.
    ''' </summary>
    Private Sub cmdAGLinienarten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAGLinienarten.Click
        Try
            If Parameter.Linienerfassung_Linienarten_in_DB.Count = 0 Then
                Linienverwaltung_aufrufen()
            Else
                Linienart_Topografie_durchschalten(True)
            End If
        Catch ex As Exception
            Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler beim Wechseln der Linienart!", False)
        End Try
    End Sub

    ''' <summary>
    ''' Steps to the next or previous line type in Parameter.Linienerfassung_Linienarten_in_DB and
    ''' wraps at both ends. Example with types A, B, C: forward from C gives A, backward from A
    ''' gives C. An empty button text starts at the first type (forward) or the last (backward).
    ''' </summary>
    Private Sub Linienart_Topografie_durchschalten(Optional ByVal vorwärts As Boolean = True)
        Try
            Dim Linienart_vorher As String = cmdAGLinienarten.Text

            If Linienart_vorher = String.Empty Then
                If vorwärts = True Then
                    cmdAGLinienarten.Text = Parameter.Linienerfassung_Linienarten_in_DB(0)
                Else
                    cmdAGLinienarten.Text = Parameter.Linienerfassung_Linienarten_in_DB(Parameter.Linienerfassung_Linienarten_in_DB.Count - 1)
                End If
            ElseIf vorwärts = True Then
                ' Matching is done against the saved old text, not the button text, so setting the
                ' button inside the loop cannot cause a second step. If the old text is in the
                ' list twice, the last match wins. If it is not in the list at all, for example
                ' the comma-joined display of several lines, the text stays unchanged.
                For i As Integer = 0 To Parameter.Linienerfassung_Linienarten_in_DB.Count - 1
                    If Parameter.Linienerfassung_Linienarten_in_DB(i) = Linienart_vorher Then
                        If i = Parameter.Linienerfassung_Linienarten_in_DB.Count - 1 Then
                            cmdAGLinienarten.Text = Parameter.Linienerfassung_Linienarten_in_DB(0)
                        Else
                            cmdAGLinienarten.Text = Parameter.Linienerfassung_Linienarten_in_DB(i + 1)
                        End If
                    End If
                Next
            Else
                For i As Integer = 0 To Parameter.Linienerfassung_Linienarten_in_DB.Count - 1
                    If Parameter.Linienerfassung_Linienarten_in_DB(i) = Linienart_vorher Then
                        If i = 0 Then
                            cmdAGLinienarten.Text = Parameter.Linienerfassung_Linienarten_in_DB(Parameter.Linienerfassung_Linienarten_in_DB.Count - 1)
                        Else
                            cmdAGLinienarten.Text = Parameter.Linienerfassung_Linienarten_in_DB(i - 1)
                        End If
                    End If
                Next
            End If

            ' The new choice only takes effect once it is written into the RAM list; that call
            ' also redraws the buttons.
            aktualisiere_Linienerfassung_im_RAM()

        Catch ex As Exception
            Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler beim Wechseln der Linienart!", False)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a single entry if the list is empty, then copies the three button texts into the
    ''' first entry only. Line and arc functions are stored as indexes into their string lists.
    ''' </summary>
    Private Sub aktualisiere_Linienerfassung_im_RAM()
        If _Linienerfassungen.Count = 0 Then
            'es existiert noch keine Linienerfassung -> neu erzeugen
            Dim neue_Linienerfassung As New Linienerfassung
            _Linienerfassungen.Add(neue_Linienerfassung)
        End If
        _Linienerfassungen.Item(0).Linienart = cmdAGLinienarten.Text
        ' IndexOf returns -1 when the button text is not in the list, for example while the
        ' comma-joined multi-line display is shown, and that -1 is stored as it is.
        _Linienerfassungen.Item(0).Linienfunktion = Linienerfassung.Linienfunktionen_StringListe.IndexOf(cmdAGLinienfunktion.Text)
        _Linienerfassungen.Item(0).Bogenfunktion = Linienerfassung.Bogenfunktionen_StringListe.IndexOf(cmdAGBogenfunktion.Text)
        Linienerfassungen_darstellen()
    End Sub

    ''' <summary>
    ''' Rebuilds the button texts from _Linienerfassungen. The function button can only be edited
    ''' while there are zero or one entries, since a single function cannot stand for several lines.
    ''' </summary>
    Private Sub Linienerfassungen_darstellen()
        cmdAGLinienfunktion.Enabled = (_Linienerfassungen.Count <= 1)
        If _Linienerfassungen.Count > 0 Then
            If _Linienerfassungen.Count = 1 Then
                'Normalfall (nur eine Linie im RAM -> alle Werte anzeigen
                With _Linienerfassungen.Item(0)
                    cmdAGLinienarten.Text = .Linienart
                    cmdAGLinienfunktion.Text = Linienerfassung.Linienfunktion_to_String(.Linienfunktion)
                    cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktion_to_String(.Bogenfunktion)
                End With
            Else
                'es ist eine Liste vorhanden -> nur Linienarten anzeigen
                Dim Liste_der_Linienarten As New List(Of Integer)
                ' Each line type string is cut at its first "-" and the leading part is converted
                ' with CInt, so it must be numeric or CInt throws. Sorting the numbers gives, for
                ' "12-a" and "3-b", the text "3, 12".
                For Each Linienerfassung_Element In _Linienerfassungen
                    Liste_der_Linienarten.Add(CInt(Linienerfassung_Element.Linienart.Split("-"c)(0)))
                Next
                Liste_der_Linienarten.Sort()

                Dim Linienarten_als_String As String = String.Empty
                For Each Linienart As Integer In Liste_der_Linienarten
                    If Linienarten_als_String <> String.Empty Then
                        Linienarten_als_String &= ", "
                    End If

                    Linienarten_als_String &= CStr(Linienart)
                Next
                cmdAGLinienarten.Text = Linienarten_als_String
                cmdAGLinienfunktion.Text = Linienerfassung.Linienfunktion_to_String(eLinienfunktion.ohne)
                cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktion_to_String(eBogenfunktion.ohne)
            End If
        Else
            cmdAGLinienarten.Text = String.Empty
            cmdAGLinienfunktion.Text = Linienerfassung.Linienfunktion_to_String(eLinienfunktion.ohne)
            cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktion_to_String(eBogenfunktion.ohne)
        End If

        ' The arc and line type buttons are enabled only when the function button is editable and
        ' its function is not "ohne". With several lines the function button is disabled, so both
        ' of these are disabled too.
        cmdAGBogenfunktion.Enabled = (cmdAGLinienfunktion.Enabled = True AndAlso cmdAGLinienfunktion.Text <> Linienerfassung.Linienfunktion_to_String(eLinienfunktion.ohne))
        cmdAGLinienarten.Enabled = cmdAGBogenfunktion.Enabled
    End Sub

    ''' <summary>
    ''' Advances to the next line function and wraps after the last one. An unknown text (index -1)
    ''' starts again at the first entry.
    ''' </summary>
    Private Sub cmdAGLinienfunktion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAGLinienfunktion.Click
        Dim aktuelle_Position_in_Funktions_Stringliste As Integer = Linienerfassung.Linienfunktionen_StringListe.IndexOf(cmdAGLinienfunktion.Text)
        If aktuelle_Position_in_Funktions_Stringliste < 0 OrElse aktuelle_Position_in_Funktions_Stringliste = Linienerfassung.Linienfunktionen_StringListe.Count - 1 Then
            cmdAGLinienfunktion.Text = Linienerfassung.Linienfunktionen_StringListe(0)
        Else
            cmdAGLinienfunktion.Text = Linienerfassung.Linienfunktionen_StringListe(aktuelle_Position_in_Funktions_Stringliste + 1)
        End If
        ' The enable rule is applied again here because the function text has just changed, and no
        ' redraw has happened yet.
        cmdAGBogenfunktion.Enabled = (cmdAGLinienfunktion.Enabled = True AndAlso cmdAGLinienfunktion.Text <> Linienerfassung.Linienfunktion_to_String(eLinienfunktion.ohne))
        cmdAGLinienarten.Enabled = cmdAGBogenfunktion.Enabled

        ' If no line type has been chosen yet, the line type click is reused: it picks the first
        ' type from the database or opens the management dialog.
        If cmdAGLinienarten.Text = String.Empty Then
            cmdAGLinienarten_Click(Nothing, Nothing)
        End If
        aktualisiere_Linienerfassung_im_RAM()
    End Sub

    ''' <summary>
    ''' Cycles the arc function with the same wrap rule as the line function, then stores it through
    ''' aktualisiere_Linienerfassung_im_RAM.
    ''' </summary>
    Private Sub cmdAGBogenfunktion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAGBogenfunktion.Click
        Dim aktuelle_Position_in_Funktions_Stringliste As Integer = Linienerfassung.Bogenfunktionen_StringListe.IndexOf(cmdAGBogenfunktion.Text)
        If aktuelle_Position_in_Funktions_Stringliste < 0 OrElse aktuelle_Position_in_Funktions_Stringliste = Linienerfassung.Bogenfunktionen_StringListe.Count - 1 Then
            cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktionen_StringListe(0)
        Else
            cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktionen_StringListe(aktuelle_Position_in_Funktions_Stringliste + 1)
        End If
        aktualisiere_Linienerfassung_im_RAM()
    End Sub

    ''' <summary>
    ''' Returns OK only if the dialog was confirmed. Cancel is the default result, and it is also
    ''' returned after an error, which is shown in an error dialog.
    ''' </summary>
    Private Function Linienverwaltung_aufrufen() As System.Windows.Forms.DialogResult
        Dim Dialog_Result As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.Cancel

        Try
            Using dlg As New frmLinienerfassung
                ' The dialog receives the calculation step ID of the point at Position_aktuell, so
                ' that index must be valid in _GPS_Punkte.
                dlg.Linienerfassungen_initialisieren(_Linienerfassungen, _GPS_Punkte.Item(Position_aktuell).BerechnungsschrittID, _GPS_Punkte, Nothing)

                If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    _Linienerfassungen = dlg.Linienerfassungen_aus_Dialog()
                    Dialog_Result = Windows.Forms.DialogResult.OK
                End If

                ' This block runs whether or not the dialog was confirmed. Each local point whose
                ' step ID was reported as an edited parallel start gets the line captures of the
                ' dialog point with the same step ID, and is then saved as a calculation step.
                If dlg.bearbeitete_Parallelen_AnfangspunktIDs.Count > 0 Then
                    For i As Integer = 0 To _GPS_Punkte.Count - 1
                        If dlg.bearbeitete_Parallelen_AnfangspunktIDs.Contains(_GPS_Punkte.Item(i).BerechnungsschrittID) Then
                            Dim GPS_Punkt_mit_Linienerfassungen As GPS_Punkt = Nothing
                            'In dlg.Berechnungspunkte_GNSS muss sich nun auch die Parallele mit gleicher BerechnungsschrittID aber anderener PNR befinden
                            For Each GPS_Punkt As GPS_Punkt In dlg.Berechnungspunkte_GNSS
                                If GPS_Punkt.BerechnungsschrittID = _GPS_Punkte.Item(i).BerechnungsschrittID Then
                                    GPS_Punkt_mit_Linienerfassungen = GPS_Punkt
                                    Exit For
                                End If
                            Next

                            ' A point without a match in dlg.Berechnungspunkte_GNSS keeps its old
                            ' line captures and is not saved.
                            If GPS_Punkt_mit_Linienerfassungen Is Nothing = False Then
                                _GPS_Punkte.Item(i).Linienerfassungen = GPS_Punkt_mit_Linienerfassungen.Linienerfassungen
                                Dim Berechnungsschritt As Berechnungsschritt = Funktionen.GPS.GPS_Punkt_als_Berechnungsschritt(_GPS_Punkte.Item(i), _Berechnung_zum_Bearbeiten)
                                Berechnungsschritt.Speichern(Nothing)
                            End If
                        End If
                    Next
                End If
                ' Redrawn in every case, because both the list and the parallel points may have
                ' changed even on Cancel.
                Linienerfassungen_darstellen()
            End Using
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler in der Linienverwaltung!")
        End Try

        Return Dialog_Result
    End Function

    ''' <summary>
    ''' After a confirmed dialog the add button gets focus, ready to record the point.
    ''' </summary>
    Private Sub cmdAGDialog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAGDialog.Click
        If Linienverwaltung_aufrufen() = Windows.Forms.DialogResult.OK Then
            cmdHinzu.Focus()
        End If
    End Sub

#End Region

#Region "Fotodialog"
    ''' <summary>
    ''' The current page chooses the point number field and the photo list: page 1 uses txtPNR_N,
    ''' page 2 the stakeout fields, page 3 the axis stakeout fields. Pages 2 and 3 also need a
    ''' stored last measured point number. On any other page nothing happens.
    ''' </summary>
    Private Sub Kamera_Button_Klick(Optional ByVal Kamera_App_direkt_starten As Boolean = False)
        Try
            If DetailView1.CurrentPageIndex = 1 Then
                If txtPNR_N.Text Is Nothing OrElse txtPNR_N.Text.Trim = String.Empty Then
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte zunächst eine PNR eintragen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Else
                    ' The list returned by the photo dialog replaces the stored file names for the
                    ' measurement page.
                    _Foto_Dateinamen = Funktionen.Fotodialog_anzeigen(_Foto_Dateinamen, txtPNR_N.Text, False, Kamera_App_direkt_starten)
                End If
            ElseIf DetailView1.CurrentPageIndex = 2 Then
                If txtPNR_Absteckung.Text Is Nothing OrElse txtPNR_Absteckung.Text.Trim = String.Empty Then
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte zunächst eine PNR eintragen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Else

                    If _zuletzt_gemessene_PNR_Absteckung = "" Then
                        Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte zunächst die Messung durchführen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    Else

                        _Foto_Dateinamen_Absteckung = Funktionen.Fotodialog_anzeigen(_Foto_Dateinamen_Absteckung, txtPNR_Absteckung.Text, False, Kamera_App_direkt_starten)
                    End If

                End If
            ElseIf DetailView1.CurrentPageIndex = 3 Then
                If txtSG_Punkt_N.Text Is Nothing OrElse txtSG_Punkt_N.Text.Trim = String.Empty Then
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte zunächst eine PNR eintragen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Else

                    If _zuletzt_gemessene_PNR_Achsabsteckung = "" Then
                        Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte zunächst die Messung durchführen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    Else

                        _Foto_Dateinamen_Achsabsteckung = Funktionen.Fotodialog_anzeigen(_Foto_Dateinamen_Achsabsteckung, txtSG_Punkt_N.Text, False, Kamera_App_direkt_starten)
                    End If

                End If
            End If
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Anzeige des Foto-Dialogs!")
        End Try
        Kamera_Button_anpassen()
    End Sub
    ''' <summary>
    ''' A normal click opens the photo dialog first, without starting the camera app.
    ''' </summary>
    Private Sub cmdFoto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFoto.Click
        Kamera_Button_Klick(False)
    End Sub

    ''' <summary>
    ''' A right click passes True, so the camera app is started directly.
    ''' </summary>
    Private Sub cmdFoto_Rechtsklick(ByVal sender As MideVo_Controls.ImageButton_MideVo) Handles cmdFoto.Rechtsklick
        Kamera_Button_Klick(True)
    End Sub

    Private Sub Kamera_Button_anpassen()
        Exit Sub

    End Sub

#End Region

#Region "Schrägmessung - Antennenhöhe eintragen"

    ''' <summary>
    ''' On leaving the field, the value goes through CDbl to the slant measurement setup; the axis
    ''' stakeout field below uses the same routine.
    ''' </summary>
    Private Sub txtAbsteckung_Antennenhöhe_LostFocus(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_Antennenhöhe.LostFocus
        Schrägmessung_Antennenhöhe_initialisieren(CDbl(txtAbsteckung_Antennenhöhe.Value))
    End Sub

    Private Sub txtAchsabsteckung_Antennenhöhe_LostFocus(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAchsabsteckung_Antennenhöhe.LostFocus
        Schrägmessung_Antennenhöhe_initialisieren(CDbl(txtAchsabsteckung_Antennenhöhe.Value))
    End Sub
#End Region

#Region "Klick auf Header-Item zum Wechsel Z gemessen / ΔZ"
    ''' <summary>
    ''' Handles clicks on both the header and its label. The label shows the mode that is now
    ''' active, so leaving ΔZ shows "Z".
    ''' </summary>
    Private Sub HeaderAbsteckungDZ_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles HeaderAbsteckungDZ.Clicked, HeaderAbsteckungDZ.LabelClicked
        If AbsteckungZModus = eAbsteckungZ.DeltaZ Then
            HeaderAbsteckungDZ.Label = "Z"
            AbsteckungZModus = eAbsteckungZ.Z
        Else
            HeaderAbsteckungDZ.Label = "ΔZ"
            AbsteckungZModus = eAbsteckungZ.DeltaZ
        End If
    End Sub

    ''' <summary>
    ''' Same toggle for the axis stakeout header, but in ΔZ mode the label is "ΔZA" rather than
    ''' "ΔZ".
    ''' </summary>
    Private Sub HeaderAchsabsteckungDZ_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles HeaderAchsabsteckungDZ.Clicked, HeaderAchsabsteckungDZ.LabelClicked
        If AchsabsteckungZModus = eAchsabsteckungZ.DeltaZ Then
            HeaderAchsabsteckungDZ.Label = "Z"
            AchsabsteckungZModus = eAchsabsteckungZ.Z
        Else
            HeaderAchsabsteckungDZ.Label = "ΔZA"
            AchsabsteckungZModus = eAchsabsteckungZ.DeltaZ
        End If
    End Sub

#End Region

#Region "Auswahlhilfe_geschlossen"

    ''' <summary>
    ''' Forwards the selection helper's window-closed event to Auswahlhilfe_geschlossen.
    ''' </summary>
    Private Sub Auswahlhilfe_Fenster_geschlossen(ByVal sender As Object, ByVal e As System.EventArgs) Handles Auswahlhilfe.Fenster_geschlossen
        Auswahlhilfe_geschlossen()
    End Sub

#End Region

#Region "Subklassen, Schnittstellen, Strukturen und Enumerationen"

    ''' <summary>
    ''' Plain holder for a point with its list index, its number, the measured and reference heights
    ''' and their difference; nothing here computes the difference.
    ''' </summary>
    Public Class GPS_Punkt_mit_Höhendifferenz
        Public Index As Integer
        Public PNR As String = ""
        Public Höhe_gemessen As Double
        Public Höhe_Referenz As Double
        Public Differenz As Double
    End Class

    ''' <summary>
    ''' Plain holder for Y, X, Z coordinates together with the latitude and longitude from a GGA
    ''' position message.
    ''' </summary>
    Public Class PNR_gemittelte_Koordinaten
        Public Y As Double
        Public X As Double
        Public Z As Double

        Public GGA_Breite As Double
        Public GGA_Länge As Double
    End Class

    Public Class AGLinienartenButton : Inherits MideVo_Controls.ImageButton_MideVo
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)

        End Sub

    End Class

    ''' <summary>
    ''' The ways a stakeout value can be determined: from north, from the sun, from the sun plus 180
    ''' degrees, or from any chosen axis.
    ''' </summary>
    Public Enum Absteckwerte_mögliche_Bestimmungsarten
        Nord
        Sonne
        Sonne_plus_180_Grad
        beliebige_Achse
    End Enum

#End Region

End Class
