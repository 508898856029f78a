Imports System.IO
Imports System.Globalization

Partial Public NotInheritable Class Datenaustausch

    ''' <summary>
    ''' Point exchange with SELVATRO and TRIMBLE controllers: CSV files ("PNR,Y,X,Z,Code" with a
    ''' decimal point; Y is the easting, X the northing) and, for export, JobXML (.jxl) files.
    ''' A point-number range limits the points; with Undulation_anbringen heights are turned
    ''' from normal heights into ellipsoidal ones on export and back on import.
    ''' </summary>
    Partial Public Class SELVATRO_und_TRIMBLE

        ''' <summary>
        ''' Passed to Initialisiere_von_bis_PNR at the start of each import and export together with
        ''' the user's bounds; PNR_im_Bereich compares against them, so that call must come before
        ''' any range check.
        ''' </summary>
        Private Shared _von_PNR_Dec As Decimal
        Private Shared _bis_PNR_Dec As Decimal

        ''' <summary>
        ''' With both bounds empty or Nothing, every point passes, including non-numeric numbers.
        ''' Otherwise the point is turned into a comma and the number is parsed with the current
        ''' culture; a number that does not parse is excluded. Example: bounds 100 and 200 let "150"
        ''' pass but not "250" or "A1".
        ''' </summary>
        Private Shared Function PNR_im_Bereich(ByVal PNR As String, ByVal von_PNR As String, ByVal bis_PNR As String) As Boolean
            If (von_PNR Is Nothing OrElse von_PNR.Trim = "") AndAlso (bis_PNR Is Nothing OrElse bis_PNR.Trim = "") Then Return True
            Dim PNR_Dec As Decimal
            If Not Decimal.TryParse(PNR.Replace(".", ","), PNR_Dec) Then Return False
            Return PNR_Dec >= _von_PNR_Dec AndAlso PNR_Dec <= _bis_PNR_Dec
        End Function

        ''' <summary>Reads a CSV point file into the project. Returns False on an error.</summary>
        Public Shared Function Import_Punkte_über_Datei(ByVal Dateiname As String, ByVal Datei_nach_Import_löschen As Boolean,
                                                        Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing,
                                                        Optional ByVal von_PNR As String = "", Optional ByVal bis_PNR As String = "",
                                                        Optional ByVal Undulation_anbringen As Boolean = False) As Boolean
            ' A missing file is reported to the user and gives False without reaching the error
            ' dialog.
            If Dateiname Is Nothing OrElse Not File.Exists(Dateiname) Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte eine vorhandene Importdatei angeben!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Return False
            End If
            Try
                Initialisiere_von_bis_PNR(von_PNR, bis_PNR, _von_PNR_Dec, _bis_PNR_Dec)
                Dim Daten As New List(Of Import_Daten)
                ' Each line is split on plain commas only, so a code that itself contains a comma
                ' is cut at that comma.
                For Each Zeile As String In File.ReadAllLines(Dateiname)
                    Dim Werte() As String = Zeile.Split(","c)
                    ' Blank lines and lines with fewer than three fields are passed over.
                    If Werte.Length < 3 Then Continue For
                    Dim Y, X, Z As Double
                    ' Y and X must both be numbers with a decimal point, else the line is skipped;
                    ' a header line such as "PNR,Y,X,Z,Code" drops out here.
                    If Not Double.TryParse(Werte(1), NumberStyles.Float, CultureInfo.InvariantCulture, Y) OrElse
                       Not Double.TryParse(Werte(2), NumberStyles.Float, CultureInfo.InvariantCulture, X) Then Continue For
                    ' The height is optional: when it is missing or not a number, Z keeps 0,
                    ' because TryParse writes 0 on failure.
                    If Werte.Length > 3 Then Double.TryParse(Werte(3), NumberStyles.Float, CultureInfo.InvariantCulture, Z)
                    Dim PNR As String = Importdaten_unzulässige_Zeichen_filtern(Werte(0).Trim)
                    ' The range is checked on the number after its characters are filtered, so the
                    ' stored number is the one that was compared.
                    If Not PNR_im_Bereich(PNR, von_PNR, bis_PNR) Then Continue For
                    Dim Punkt As New Import_Daten
                    Punkt.PNR = PNR
                    Punkt.Y = Y
                    Punkt.X = X
                    Punkt.Z = Z
                    ' Imported points take the position and height status currently set in the
                    ' parameters.
                    Punkt.LST = Globale_Objekte.Parameter.LST
                    Punkt.HST = Globale_Objekte.Parameter.HST
                    If Werte.Length > 4 Then Punkt.SY = Importdaten_unzulässige_Zeichen_filtern(Werte(4).Trim)
                    Daten.Add(Punkt)
                Next
                ' Storing and any undulation correction on import are left to
                ' Punkte_und_Linien_speichern; if it fails, the file is kept.
                If Not Punkte_und_Linien_speichern(Daten, ctrlProgress, Undulation_anbringen) Then Return False
                ' The file is deleted only after the points were saved.
                If Datei_nach_Import_löschen Then File.Delete(Dateiname)
                Return True
            Catch ex As Exception
                Funktionen.Fehlerdialog(ex, "Datenaustausch (SELVATRO/TRIMBLE Import)")
                Return False
            End Try
        End Function

        ''' <summary>Points in range with their current position and height, as written to a file.</summary>
        Private Shared Function Exportpunkte(ByVal von_PNR As String, ByVal bis_PNR As String, ByVal Undulation_anbringen As Boolean) As List(Of Import_Daten)
            Initialisiere_von_bis_PNR(von_PNR, bis_PNR, _von_PNR_Dec, _bis_PNR_Dec)
            Dim Liste As New List(Of Import_Daten)
            ' The flag is replaced by the result of opening the geoid database, so when it cannot
            ' be opened, heights go out without undulation and the close at the end is skipped.
            If Undulation_anbringen Then Undulation_anbringen = Geoid_Höhen_SQLite.Geoid_DB_öffnen(Nothing)
            For Each P As Punkt In Globale_Objekte.Punkte
                If Not PNR_im_Bereich(P.Punktnummer, von_PNR, bis_PNR) Then Continue For
                Dim Lage As Lage = Nothing
                Dim Höhe As Höhe = Nothing
                ' Only the current standard position and height in the parameters' status are
                ' used.
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(P, Lage, Höhe, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, False, True, True)
                ' Points without a position in that status are not exported.
                If Lage Is Nothing Then Continue For
                Dim E As New Import_Daten
                E.PNR = P.Punktnummer
                E.Y = Lage.Y
                E.X = Lage.X
                E.SY = P.Symbolcode
                ' A point without a height is written with Z = 0 and gets no undulation.
                If Höhe IsNot Nothing Then
                    E.Z = Höhe.ci
                    ' The geoid height at the point's position is added. Example: a height of
                    ' 250.000 with a geoid value of 47.500 is written as 297.500.
                    If Undulation_anbringen Then E.Z += Geoid_Höhen_SQLite.Geoid_Höhe(E.Y, E.X, False)
                End If
                Liste.Add(E)
            Next
            If Undulation_anbringen Then Geoid_Höhen_SQLite.Geoid_DB_schließen()
            Return Liste
        End Function

        ''' <summary>
        ''' Three decimals with a point in any culture. Example: 1234.5 becomes "1234.500", matching
        ''' what the import parses.
        ''' </summary>
        Private Shared Function Zahl(ByVal Wert As Double) As String
            Return Wert.ToString("0.000", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Writes the points to a CSV file. Returns False on an error.</summary>
        Public Shared Function Export_Punkte_über_Datei_CSV(ByVal Dateiname As String, Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing,
                                                           Optional ByVal von_PNR As String = "", Optional ByVal bis_PNR As String = "",
                                                           Optional ByVal Undulation_anbringen As Boolean = False) As Boolean
            If Dateiname Is Nothing OrElse Dateiname = "" Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte einen Namen für die Exportdatei angeben!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Return False
            End If
            Try
                Dim Zeilen As New List(Of String)
                For Each P As Import_Daten In Exportpunkte(von_PNR, bis_PNR, Undulation_anbringen)
                    ' Field order PNR,Y,X,Z,Code is the one the import reads, so an exported file
                    ' can be read back in.
                    Zeilen.Add(P.PNR & "," & Zahl(P.Y) & "," & Zahl(P.X) & "," & Zahl(P.Z) & "," & P.SY)
                Next
                ' An existing file of that name is overwritten.
                File.WriteAllLines(Dateiname, Zeilen.ToArray)
                Return True
            Catch ex As Exception
                Funktionen.Fehlerdialog(ex, "Datenaustausch (TRIMBLE CSV-Export)")
                Return False
            End Try
        End Function

        ''' <summary>Writes the points as point records of a JobXML file. Returns False on an error.</summary>
        Public Shared Function Export_Punkte_über_Datei_JXL(ByVal Dateiname As String, Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing,
                                                           Optional ByVal von_PNR As String = "", Optional ByVal bis_PNR As String = "",
                                                           Optional ByVal Undulation_anbringen As Boolean = False) As Boolean
            If Dateiname Is Nothing OrElse Dateiname = "" Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte einen Namen für die Exportdatei angeben!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Return False
            End If
            Try
                Dim Einstellungen As New Xml.XmlWriterSettings
                Einstellungen.Indent = True
                ' The Using block closes and flushes the file even when writing fails partway.
                Using W As Xml.XmlWriter = Xml.XmlWriter.Create(Dateiname, Einstellungen)
                    W.WriteStartElement("JOBFile")
                    ' The job name is the file name without its folder and extension.
                    W.WriteAttributeString("jobName", Path.GetFileNameWithoutExtension(Dateiname))
                    W.WriteAttributeString("version", "5.6")
                    W.WriteStartElement("FieldBook")
                    ' Counts the records written, so IDs run 1, 2, 3 in export order.
                    Dim ID As Integer = 0
                    For Each P As Import_Daten In Exportpunkte(von_PNR, bis_PNR, Undulation_anbringen)
                        ID += 1
                        W.WriteStartElement("PointRecord")
                        ' IDs are eight-digit hexadecimal. Example: record 26 gets "0000001A".
                        W.WriteAttributeString("ID", ID.ToString("X8"))
                        W.WriteElementString("Name", P.PNR)
                        W.WriteElementString("Code", P.SY)
                        W.WriteElementString("Method", "KeyedIn")
                        W.WriteElementString("Classification", "Normal")
                        W.WriteStartElement("Grid")
                        ' North takes X and East takes Y, because X is the northing here.
                        W.WriteElementString("North", Zahl(P.X))
                        W.WriteElementString("East", Zahl(P.Y))
                        W.WriteElementString("Elevation", Zahl(P.Z))
                        ' The first end closes Grid and the second closes PointRecord; the ends
                        ' must match the order of the starts.
                        W.WriteEndElement()
                        W.WriteEndElement()
                    Next
                    ' These two ends close FieldBook and then JOBFile.
                    W.WriteEndElement()
                    W.WriteEndElement()
                End Using
                Return True
            Catch ex As Exception
                ' Any error during writing is shown in a dialog, and the method gives False
                ' instead of throwing.
                Funktionen.Fehlerdialog(ex, "Datenaustausch (TRIMBLE JXL-Export)")
                Return False
            End Try
        End Function

    End Class

End Class
