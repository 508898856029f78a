' Exports the project's points into a DBX design file. After device, license and file-name checks,
' each point in the optional point-number range gets its current standard position and height,
' with an optional geoid undulation added, and is collected into a list. The existing DBX file is
' then read so that the number of Y digits before the decimal point can be matched to the file:
' leading digits are cut off, or digits from the file are put in front. Finally the output folder
' and project are created if they are missing, and the points are written. A progress control,
' when supplied, shows two steps.
Option Strict Off
Option Explicit On

Imports NorbeTia.Softlock
Imports NorbeTia.Formeln
Imports NorbeTia.GPS
Imports NorbeTia.Tachymeter

Imports Resco.Controls.CommonControls



Imports Resco.Threading
Imports Resco.Controls.AdvancedTree
Imports Resco.Controls.OutlookControls
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Basis


Imports NorbeTia.Platforminfo.Geräteinformationen
Imports NorbeTia.Basis.Globale_Objekte
Imports NorbeTia.Schnittstellen.Schnittstellen
Imports Microsoft.VisualBasic.FileIO
Imports NorbeTia.GPS.GPS
Imports NorbeTia.Formeln.Formeln
Imports NorbeTia.Tachymeter.Tachymeter
Imports Nini.Config
Imports System.IO

Partial Public NotInheritable Class Datenaustausch

#Region "Andere (nicht LAT) Punkttabellen exportieren / importieren"

    Partial Public Class ALRINOR_DBX

        '---------------------------------------------------
        ' ALRINOR_DBX-Design-Dateien lesen / exportieren
        '---------------------------------------------------
        Public Shared Function Export_Punkte_über_Datei(ByVal Dateiname As String, _
                                                         Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing, _
                                                         Optional ByVal von_PNR As String = "", Optional ByVal bis_PNR As String = "", _
                                                         Optional ByVal Undulation_anbringen As Boolean = False) As Boolean

            ' Both values are handed to the digit-count helpers below. The text of y_nach_Komma
            ' supplies the leading digits that are put in front when the export has fewer Y digits
            ' than the file.
            Dim y_nach_Komma As Double
            Dim y_vor_Komma As Double
            Dim import_Y_Vorkommastellen As Integer
            Dim Anzahl_Y_Vorkommastellen As Integer

            ' The checks run in order: device support, license, file name. Each failure shows a
            ' message and returns False before any file is read or written.
            If Softlock.Geräteinformationen.unterstützt_DBX_Zugriff = False Then 'wird nur mit DBX-Datei unterstützt
                Messagebox_mit_Standardbuttons_anzeigen("Diese Funktion wird von ihrem Gerät leider nicht unterstützt!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Return False
            End If

            If Globale_Objekte.Lizenz.Modul_GPS_Punktaustausch = Softlock.Lizenz.Modulstatus.gesperrt Then
                Messagebox_mit_Standardbuttons_anzeigen("Für das Modul 'GPS-Datenaustausch' liegt keine Lizenz vor!" & _
                                        System.Environment.NewLine & System.Environment.NewLine & _
                                        "Bitte wenden Sie sich an IXRITRA, um eine (Demo-) Lizenz zu erhalten.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Return False
            End If

            If Dateiname Is Nothing OrElse Dateiname = "" Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte einen Namen für die Exportdatei angeben!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Return False
            End If

            Dim b As Boolean
            Dim LST As String
            Dim HST As String

            Try
                ' Read once and used twice: to pick each point's position and height, and as the
                ' status written into each exported point.
                LST = Globale_Objekte.Parameter.LST
                HST = Globale_Objekte.Parameter.HST

                ' Sets the shared decimal bounds _von_PNR_Dec and _bis_PNR_Dec that the range
                ' check inside the loop compares against.
                Initialisiere_von_bis_PNR(von_PNR, bis_PNR, _von_PNR_Dec, _bis_PNR_Dec)

                If ctrlProgress IsNot Nothing Then
                    ' Two steps in total, and one is performed after the Y adjustment. With the
                    ' default "" arguments neither bound is Nothing, so the "prüfe" text is shown.
                    ctrlProgress.ProgressBar1.Maximum = 2
                    If von_PNR IsNot Nothing OrElse bis_PNR IsNot Nothing Then
                        ctrlProgress.itmInfotext.Label = "prüfe " & Globale_Objekte.Punkte.Count & " Punkte"
                    Else
                        ctrlProgress.itmInfotext.Label = "cache " & Globale_Objekte.Punkte.Count & " Punkte"
                    End If
                End If



                Dim DBX As New AlrinorDBX

                Dim Punktliste As New List(Of AlrinorDBX.Punkte)
                ' The flag is cleared and set again only if the geoid database opens. If it fails
                ' to open, heights are exported without correction instead of aborting. The flag
                ' also decides whether the database is closed later.
                If Undulation_anbringen Then
                    Undulation_anbringen = False
                    Undulation_anbringen = Geoid_Höhen_SQLite.Geoid_DB_öffnen(Nothing)
                End If
                For i As Integer = 0 To Globale_Objekte.Punkte.Count - 1

                    ' Double.MaxValue marks "no value found". The checks before the point is
                    ' filled test against it.
                    Dim h As Double = Double.MaxValue
                    Dim X As Double = Double.MaxValue
                    Dim Y As Double = Double.MaxValue

                    Dim Lage As Lage = Nothing
                    Dim Höhe As Höhe = Nothing

                    Dim pnr_lag_innerhalb_von_bis_PNR As Boolean = True
                    ' The range check runs only when a bound is given. Nothing and "" both
                    ' mean no bound.
                    If Not String.IsNullOrEmpty(von_PNR) OrElse Not String.IsNullOrEmpty(bis_PNR) Then
                        ' '.' is replaced by ',' before a culture-dependent conversion, so "12.5"
                        ' becomes 12.5 under a comma-decimal culture. A point number that cannot
                        ' be converted throws, and the outer handler turns that into False for the
                        ' whole export.
                        Dim punkt_PNR_dec As Decimal = Convert.ToDecimal(Globale_Objekte.Punkte(i).Punktnummer.Replace(".", ","))

                        ' Both bounds are inclusive: a point equal to either bound is exported.
                        If punkt_PNR_dec < _von_PNR_Dec OrElse punkt_PNR_dec > _bis_PNR_Dec Then
                            pnr_lag_innerhalb_von_bis_PNR = False
                        End If
                    End If

                    If pnr_lag_innerhalb_von_bis_PNR Then
                        Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Globale_Objekte.Punkte(i), Lage, Höhe, LST, HST, False, True, True)

                        If Lage IsNot Nothing Then
                            X = Lage.X
                            Y = Lage.Y
                        End If

                        If Höhe IsNot Nothing Then
                            h = Höhe.ci
                            ' falls bei der Punkttabelle eine Undulation angegeben ist, muss diese vor dem Export angebracht werden
                            If Undulation_anbringen AndAlso Lage IsNot Nothing Then
                                ' The geoid lookup takes Y first, then X. It runs only when a
                                ' position exists, because the lookup needs coordinates.
                                h += Geoid_Höhen_SQLite.Geoid_Höhe(Y, X, False)
                            End If
                        End If

                        ' Every point in range is added, even one with neither position nor
                        ' height. In that case only its point number is set.
                        Dim Punkt As New AlrinorDBX.Punkte

                        Punkt.Punktnummer = Globale_Objekte.Punkte(i).Punktnummer

                        ' If only one coordinate is known, the other is written as 0. For example,
                        ' X = 5400000 with no Y exports Y = 0.
                        If X <> Double.MaxValue OrElse Y <> Double.MaxValue Then
                            If X = Double.MaxValue Then X = 0
                            If Y = Double.MaxValue Then Y = 0
                            Punkt.Lagestatus = LST
                            Punkt.ETRSKoordinate.X = X
                            Punkt.ETRSKoordinate.Y = Y
                        End If

                        If h <> Double.MaxValue Then
                            Punkt.Höhenstatus = HST
                            Punkt.ETRSKoordinate.H = h
                        End If

                        Punktliste.Add(Punkt)
                    End If
                Next
                ' The database is closed right after the loop, and the flag is cleared so the
                ' outer handler does not close it a second time.
                If Undulation_anbringen Then
                    Geoid_Höhen_SQLite.Geoid_DB_schließen()
                    Undulation_anbringen = False
                End If

                ' die Y-Koordinate kann maximal 6 Stellen vor der Komma haben. Falls es welche mehr sind, müssen die Stellen abgeschnitten werden
                ' oder, falls zu wenig Stellen vorhanden sind, müssen die abgeschnittenen Stellen wieder angefügt werden
                Try
                    Dim ImportDaten As List(Of Datenaustausch.Import_Daten)
                    Dim D As ctrlBitteWarten = Nothing

                    ' The target file is read with no point-number range and no progress control,
                    ' only to learn how many Y digits its points carry.
                    ImportDaten = Lese_ALRINOR_DBX(Dateiname, D, "", "")


                    Anzahl_Y_Vorkommastellen = Ermittle_größte_Anzahl_Y_Vorkommastellen_in_Exportdaten(Punktliste, y_vor_Komma)
                    import_Y_Vorkommastellen = Datenaustausch.Ermittle_größte_Anzahl_Y_Vorkommastellen_in_Importdaten(ImportDaten, y_nach_Komma)

                    ' Six digits before the decimal point is the limit the comment above names for
                    ' Y.
                    Dim Anzahl As Integer = 6
                    ' Only when both sides reach six digits is the export matched to the file.
                    ' Equal counts leave the points unchanged.
                    If Anzahl_Y_Vorkommastellen >= Anzahl AndAlso import_Y_Vorkommastellen >= Anzahl Then
                        If Anzahl_Y_Vorkommastellen = import_Y_Vorkommastellen Then
                        ElseIf Anzahl_Y_Vorkommastellen < import_Y_Vorkommastellen Then
                            For i As Integer = 0 To Punktliste.Count - 1
                                ' The digit count is the character length of the rounded Y value's
                                ' text. Only points with at least six digits and fewer than the
                                ' file's count are extended.
                                Dim anzahl_vor_Komma As Integer = Runden(Punktliste(i).ETRSKoordinate.Y, 0).ToString.Length()
                                If anzahl_vor_Komma >= Anzahl AndAlso anzahl_vor_Komma < import_Y_Vorkommastellen Then
                                    ' The invariant form is parsed back to the numeric Y with the
                                    ' same culture, so it does not depend on the device's
                                    ' decimal separator.
                                    Dim Y_String As String = Punktliste(i).ETRSKoordinate.Y.ToString(System.Globalization.CultureInfo.InvariantCulture)
                                    ' Example: the file has 7 digits and the point has Y =
                                    ' 512345.67 (6 digits). One leading character of
                                    ' y_nach_Komma's text is put in front, so if that text starts
                                    ' with "3" the result is 3512345.67.
                                    Y_String = y_nach_Komma.ToString.Substring(0, (import_Y_Vorkommastellen - anzahl_vor_Komma)) & Y_String
                                    Punktliste(i).ETRSKoordinate.Y = Double.Parse(Y_String, System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            Next
                        ElseIf Anzahl_Y_Vorkommastellen > import_Y_Vorkommastellen Then
                            For i As Integer = 0 To Punktliste.Count - 1
                                Dim anzahl_vor_Komma As Integer = Runden(Punktliste(i).ETRSKoordinate.Y, 0).ToString.Length
                                If anzahl_vor_Komma >= Anzahl AndAlso anzahl_vor_Komma > import_Y_Vorkommastellen Then
                                    Dim Y_String As String = Punktliste(i).ETRSKoordinate.Y.ToString(System.Globalization.CultureInfo.InvariantCulture)
                                    ' damit die Vorkommastellen entfernt werden
                                    Y_String = Y_String.Substring(anzahl_vor_Komma - import_Y_Vorkommastellen)
                                    Punktliste(i).ETRSKoordinate.Y = Double.Parse(Y_String, System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            Next
                        End If
                    Else
                        ' falls es mehr wie 6 Vorkommastellen in den Exportdaten sind, dann die führenden Stellen entfernen
                        If Anzahl_Y_Vorkommastellen > Anzahl Then
                            For i As Integer = 0 To Punktliste.Count - 1
                                Dim anzahl_vor_Komma As Integer = Runden(Punktliste(i).ETRSKoordinate.Y, 0).ToString.Length
                                If anzahl_vor_Komma > Anzahl Then
                                    Dim Y_String As String = Punktliste(i).ETRSKoordinate.Y.ToString(System.Globalization.CultureInfo.InvariantCulture)
                                    ' damit die Vorkommastellen entfernt werden
                                    Y_String = Y_String.Substring(anzahl_vor_Komma - Anzahl)
                                    Punktliste(i).ETRSKoordinate.Y = Double.Parse(Y_String, System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ' Any error while adjusting the digits shows both digit counts and stops the
                    ' export before anything is written.
                    Fehlerdialog(ex, "Fehler beim Anpassen der Y-Koordinatenlänge (PELVOMEX: " & Anzahl_Y_Vorkommastellen & " / DBX: " & import_Y_Vorkommastellen & ")!")
                    Return False
                End Try

                If ctrlProgress IsNot Nothing Then
                    ctrlProgress.PerformStep(1)
                End If

                ' With an empty list nothing is written, and the message points to the
                ' point-number range as a likely cause.
                If Punktliste.Count > 0 Then
                    If ctrlProgress IsNot Nothing Then
                        ctrlProgress.itmInfotext.Label = "schreibe " & Punktliste.Count & If(Punktliste.Count = 1, " Punkt", " Punkte")
                        ctrlProgress.Refresh()
                    End If

                    Try
                        ' prüfen, ob es den Ordner, in dem die Datei liegen soll, überhaupt gibt. Falls nicht, erstellen
                        If Not File.Exists(Dateiname) Then
                            ' For a file that does not exist yet, the output is moved into a
                            ' folder named after the file. Example: "\Daten\Proj.dbx" gives n =
                            ' "Proj" and p = "\Daten". Because "Proj" is not found in p, the
                            ' folder "\Daten\Proj" is created and the file becomes
                            ' "\Daten\Proj\Proj.dbx".
                            Dim n As String = Dateiname.Substring(Dateiname.LastIndexOf("\") + 1)
                            n = n.Substring(0, n.IndexOf("."))
                            Dim p As String = Dateiname.Substring(0, Dateiname.LastIndexOf("\"))
                            If p.IndexOf(n) <= 0 Then
                                n = Path.Combine(p, n)
                                If Not Directory.Exists(n) Then
                                    Directory.CreateDirectory(n)
                                End If
                                Dateiname = Dateiname.Replace(p, n)
                            End If
                        End If
                    Catch ex As Exception
                        ' Failures here are only logged. The export goes on with the file name as
                        ' it stands at that moment.
                        Fehler_Log_Datei_schreiben(ex, "Fehler beim Erstellen des Ausgabeverzeichnisses für XCF-Datei '" & Dateiname & "')", False)
                    End Try

                    ' A missing file gets a new project first, so the write below always has a
                    ' project to write into.
                    If Not System.IO.File.Exists(Dateiname) Then
                        AlrinorDBX.ErstelleProjekt(Dateiname)
                    End If

                    ' A False result from the writer becomes a message and a False return.
                    If Not DBX.SchreibeGeoIntPunkte(Dateiname, Punktliste) Then
                        Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Schreiben der Punkte in die DBX - Datei!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                        Return False
                    End If
                Else
                    Messagebox_mit_Standardbuttons_anzeigen("Keine Punkte für den Export vorhanden!" & _
                        System.Environment.NewLine & System.Environment.NewLine & _
                        "Bitte prüfen Sie ggf. den eingestellten Punktnummernbereich.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    Return False
                End If

                ' True is returned only when the points were written. Write failures, an empty
                ' selection and exceptions return False.
                b = True
            Catch ex As Exception
                ' Closes the geoid database if an exception struck while it was still open.
                If Undulation_anbringen Then
                    Geoid_Höhen_SQLite.Geoid_DB_schließen()
                End If
                Fehlerdialog(ex, "Datenaustausch (ALRINOR DBX EX)")
                b = False
            End Try

            Return b

        End Function

    End Class


    ''' <summary>
    ''' Three modes with values 0, 1 and 2 in declaration order: keep the existing entry, always
    ''' overwrite it, or ask.
    ''' </summary>
    Public Enum Überschreibmodus_Typ
        alt_beibehalten
        neu_immer_überschreiben
        fragen
    End Enum

#End Region

End Class
