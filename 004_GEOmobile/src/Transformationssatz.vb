' Holds the parameters of a coordinate transformation together with its pairs of old and new
' control points, and reads and writes them as an INI file with the ".trs" extension through the
' Nini library. Laden and Speichern both remember the file name, and Dateipfad builds the full
' path from it. Laden uses the point count from the "info" section to decide how many
' control-point keys to read. Speichern writes that count from the current list, so a saved file
' reads back completely. Transformiere_Einzelpunkt applies tp1, tp2, tpo, tpa and Hoehenverschub
' to one point in place.
Option Explicit On
Option Strict On

Imports NorbeTia.Basis


Public NotInheritable Class Transformationssatz
    Public tp1 As Double
    Public tp2 As Double
    Public tpo As Double
    Public tpa As Double
    Public Hoehenverschub As Double
    Public Erstellungsdatum As Date
    Public Erstellungsprojekt As String
    Public Anzahl_Paßpunkte As Byte
    Public Verdrehung As Double
    Public Maßstab As Double

    Public NotInheritable Class Paßpunkt
        Public Aktiv As Boolean
        Public PNR_alt As String
        Public Y_alt As Double
        Public X_alt As Double
        Public Z_alt As Double
        Public PNR_neu As String
        Public Y_neu As Double
        Public X_neu As Double
        Public Z_neu As Double
    End Class
    Public Paßpunkte As New List(Of Paßpunkt)

    Private _Dateiname_ohne_Endung_und_Pfad As String = String.Empty
    ''' <summary>
    ''' Empty while no name has been set; otherwise TransformationsSätzePfad combined with the name
    ''' plus ".trs".
    ''' </summary>
    Public ReadOnly Property Dateipfad As String
        Get
            If _Dateiname_ohne_Endung_und_Pfad = String.Empty Then Return String.Empty
            Return System.IO.Path.Combine(TransformationsSätzePfad, _Dateiname_ohne_Endung_und_Pfad & ".trs")
        End Get
    End Property

    Public Function Laden(ByVal Dateiname_ohne_Endung_und_Pfad As String) As Boolean
        ' The name is stored before the existence check, so Dateipfad points to the requested file
        ' even when loading fails.
        _Dateiname_ohne_Endung_und_Pfad = Dateiname_ohne_Endung_und_Pfad
        If Not System.IO.File.Exists(Dateipfad) Then
            Return False
        End If
        ' Only the control points are cleared; scalar fields keep earlier values when the file
        ' lacks a section.
        Paßpunkte.Clear()
        Paßpunkte.TrimExcess()
        Try
            Dim config As New Nini.Config.IniConfigSource(Dateipfad)
            config.CaseSensitive = False
            For i As Integer = 0 To config.Configs.Count - 1
                ' Section names are compared lower-cased and trimmed; the key lookups are
                ' case-insensitive through CaseSensitive = False.
                Select Case config.Configs(i).Name.ToLower.Trim
                    Case "info"
                        Erstellungsdatum = CDate(config.Configs(i).GetString("Erstellungsdatum"))
                        Erstellungsprojekt = config.Configs(i).GetString("Erstellungsprojekt")
                        ' A count above 255 makes the Byte conversion throw an overflow, which the
                        ' catch reports, and Laden then returns False.
                        Anzahl_Paßpunkte = CType(config.Configs(i).GetInt("Anz_PP"), Byte)
                        Verdrehung = config.Configs(i).GetDouble("Verdrehung")
                        Maßstab = config.Configs(i).GetDouble("Maßstab")
                    Case "berechnung"
                        tp1 = config.Configs(i).GetDouble("tp1")
                        tp2 = config.Configs(i).GetDouble("tp2")
                        tpo = config.Configs(i).GetDouble("tpo")
                        tpa = config.Configs(i).GetDouble("tpa")
                        Hoehenverschub = config.Configs(i).GetDouble("hoehenverschub")
                    Case "passpunkte"
                        ' The loop bound comes from Anzahl_Paßpunkte. If the "passpunkte" section
                        ' is visited before "info", the count from an earlier state is used, which
                        ' is 0 on a new object.
                        For u As Integer = 0 To Anzahl_Paßpunkte - 1
                            Dim punkt_alt As String = config.Configs(i).GetString("PP_alt_" & CStr(u + 1))
                            Dim punkt_neu As String = config.Configs(i).GetString("PP_neu_" & CStr(u + 1))
                            If punkt_alt <> "" AndAlso punkt_neu <> "" Then
                                Dim Punkt_alt_splitt() As String = punkt_alt.Split(CChar("|"))
                                Dim Punkt_neu_splitt() As String = punkt_neu.Split(CChar("|"))
                                ' An old entry must have five fields (number, Y, X, Z, active
                                ' flag) and a new entry four (number, Y, X, Z). Pairs with other
                                ' counts, or with either key missing or empty, are skipped without
                                ' an error.
                                If Punkt_alt_splitt.Length = 5 AndAlso Punkt_neu_splitt.Length = 4 Then
                                    Dim Paßpunkt As New Paßpunkt
                                    Paßpunkt.PNR_alt = Punkt_alt_splitt(0)
                                    Paßpunkt.PNR_neu = Punkt_neu_splitt(0)
                                    Paßpunkt.Y_alt = CDbl(Punkt_alt_splitt(1).Replace(".", ","))
                                    Paßpunkt.Y_neu = CDbl(Punkt_neu_splitt(1).Replace(".", ","))
                                    Paßpunkt.X_alt = CDbl(Punkt_alt_splitt(2).Replace(".", ","))
                                    Paßpunkt.X_neu = CDbl(Punkt_neu_splitt(2).Replace(".", ","))
                                    Paßpunkt.Z_alt = CDbl(Punkt_alt_splitt(3).Replace(".", ","))
                                    Paßpunkt.Z_neu = CDbl(Punkt_neu_splitt(3).Replace(".", ","))
                                    ' Only the exact text "1" after trimming marks a point as
                                    ' active.
                                    Paßpunkt.Aktiv = (Punkt_alt_splitt(4).Trim = "1")
                                    Paßpunkte.Add(Paßpunkt)
                                End If
                            End If
                        Next
                End Select
            Next
            Return True
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Lesen des Transformationssatzes ('" & Dateiname_ohne_Endung_und_Pfad & "')!")
            Return False
        End Try
    End Function

    Public Function Speichern(ByVal Dateiname_ohne_Endung_und_Pfad As String) As Boolean
        _Dateiname_ohne_Endung_und_Pfad = Dateiname_ohne_Endung_und_Pfad
        Try
            ' An empty file is created first so IniDocument has something to open, and Close
            ' releases the handle that File.Create returns.
            If Not System.IO.File.Exists(Dateipfad) Then System.IO.File.Create(Dateipfad).Close()
            Global.NorbeTia.Basis.Funktionen.RemoveWriteProtection(Dateipfad)
            Dim document As New Nini.Ini.IniDocument(Dateipfad)
            Dim INI_Info As Nini.Ini.IniSection = Nothing
            For i As Integer = 0 To document.Sections.Count - 1
                ' Unlike Laden, sections are found by exact-case name; a section with different
                ' casing is not matched, and a new "Info" section is added next to it.
                If document.Sections(i).Name = "Info" Then
                    INI_Info = document.Sections(i)
                    Exit For
                End If
            Next
            If INI_Info Is Nothing Then
                Dim neue_INI_Info_section As New Nini.Ini.IniSection("Info")
                document.Sections.Add(neue_INI_Info_section)
                INI_Info = neue_INI_Info_section
            End If
            ' The current time is written, not the Erstellungsdatum field.
            INI_Info.Set("Erstellungsdatum", Now.ToString("dd.MM.yyyy HH:mm:ss"))
            INI_Info.Set("Erstellungsprojekt", Projektname)
            ' Anz_PP comes from the list size. Leftover PP_ keys with higher numbers from an older
            ' file remain in it, but Laden never reads them because it stops at this count.
            INI_Info.Set("Anz_PP", CStr(Paßpunkte.Count))
            INI_Info.Set("Verdrehung", CStr(Verdrehung))
            INI_Info.Set("Maßstab", CStr(Maßstab))

            Dim INI_Berechnung As Nini.Ini.IniSection = Nothing
            For i As Integer = 0 To document.Sections.Count - 1
                If document.Sections(i).Name = "Berechnung" Then
                    INI_Berechnung = document.Sections(i)
                    Exit For
                End If
            Next
            If INI_Berechnung Is Nothing Then
                Dim neueNiniSection As New Nini.Ini.IniSection("Berechnung")
                document.Sections.Add(neueNiniSection)
                INI_Berechnung = neueNiniSection
            End If
            INI_Berechnung.Set("tp1", CStr(tp1))
            INI_Berechnung.Set("tp2", CStr(tp2))
            INI_Berechnung.Set("tpo", CStr(tpo))
            INI_Berechnung.Set("tpa", CStr(tpa))
            INI_Berechnung.Set("Hoehenverschub", CStr(Hoehenverschub))


            Dim INI_Paßpunkte As Nini.Ini.IniSection = Nothing
            For i As Integer = 0 To document.Sections.Count - 1
                If document.Sections(i).Name = "Passpunkte" Then
                    INI_Paßpunkte = document.Sections(i)
                    Exit For
                End If
            Next
            If INI_Paßpunkte Is Nothing Then
                Dim neueNiniSection As New Nini.Ini.IniSection("Passpunkte")
                document.Sections.Add(neueNiniSection)
                INI_Paßpunkte = neueNiniSection
            End If

            For i As Integer = 0 To Paßpunkte.Count - 1
                ' The Aktiv flag is stored only as the fifth field of the old entry. CStr formats
                ' the numbers with the current culture, matching the comma handling in Laden.
                Dim paßpunkt_alt As String = Paßpunkte(i).PNR_alt & "|" & CStr(Paßpunkte(i).Y_alt) & "|" & CStr(Paßpunkte(i).X_alt) & "|" & CStr(Paßpunkte(i).Z_alt) & "|" & If(Paßpunkte(i).Aktiv, "1", "0")
                Dim paßpunkt_neu As String = Paßpunkte(i).PNR_neu & "|" & CStr(Paßpunkte(i).Y_neu) & "|" & CStr(Paßpunkte(i).X_neu) & "|" & CStr(Paßpunkte(i).Z_neu)
                INI_Paßpunkte.Set("PP_alt_" & CStr(i + 1), paßpunkt_alt)
                INI_Paßpunkte.Set("PP_neu_" & CStr(i + 1), paßpunkt_neu)
            Next

            document.Save(Dateipfad)
            Return True
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Speichern des Transformationssatzes ('" & Dateiname_ohne_Endung_und_Pfad & "')!")
            Return False
        End Try
    End Function

    Public Sub Transformiere_Einzelpunkt(ByRef X As Double, ByRef Y As Double, ByRef Z As Double)
        ' A point at X = 0 and Y = 0 is left unchanged, including its Z.
        If X = 0 AndAlso Y = 0 Then Exit Sub
        Dim Re, Ho As Double
        ' Both results are computed from the original X and Y before either is overwritten.
        ' Example: tp1 = 100, tp2 = 200, tpo = 1, tpa = 0, X = 10, Y = 20 gives Re = 110 and Ho =
        ' 180, so afterwards Y = 110 and X = 180.
        Re = tp1 + tpo * X + tpa * Y
        Ho = tp2 + tpa * X - tpo * Y
        ' The height only receives a constant shift and takes no part in the planar formula.
        Z = Z + Hoehenverschub
        Y = Re
        X = Ho
        Y = Global.NorbeTia.Basis.Funktionen.fns(Y)
        X = Global.NorbeTia.Basis.Funktionen.fns(X)
        Z = Global.NorbeTia.Basis.Funktionen.fns(Z)
    End Sub
End Class
