' Implements the main form's helpers for the symbol-code export, numeric key filtering, colour
' buttons, line styles and the device license. Line styles are read from a local G8L XML file into
' _Linienarten_G8L, which feeds the combo boxes and the preview bitmaps, and an import replaces
' that file and reloads it. The license is taken from the server or the device, its module demos
' are checked for expiry, and the result is written back to the device or the application folder.
' Geoid tables are listed either from the local Parameter folder or from the connected device,
' depending on Tablet_Version.
Imports System.IO
Imports NorbeTia_Verwaltung.Funktionen
Imports Janus.Windows.Common
Imports Janus.Windows.EditControls
Imports Janus.Windows.GridEX.EditControls
Imports OpenNETCF.Desktop.Communication
Imports Microsoft.Win32
Imports GsMessageBox
Imports System.Linq
Imports System.IO.Compression
Imports System.Xml

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "ReiterkarteMenü"

    Private Sub Exportiere_Datei(ByVal Exportdatei As String)
        Try
            ' Matching ignores case on the last four characters. A name shorter than four
            ' characters throws and is reported through Fehlermeldung.
            Dim Dateiendung As String = Exportdatei.Substring(Exportdatei.Length - 4)
            ' Only .txt, .csv and .xml match a case; any other extension writes no file.
            Select Case Dateiendung.ToLower
                Case ".txt", ".csv"
                    ' FileMode.Create truncates an existing file, so each export replaces the
                    ' previous content rather than appending.
                    Using Dateistream As New FileStream(Exportdatei, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                        Using Datenstream As New StreamWriter(Dateistream, System.Text.Encoding.Default)
                            For Each Symbolcode As Symbolcode In _Symbolcodes
                                ' One line per code in "Wert;Bezeichner" form, written in the
                                ' system's default ANSI encoding; values are not quoted, so a
                                ' semicolon inside a value adds an extra column.
                                Datenstream.WriteLine(Symbolcode.Wert & ";" & Symbolcode.Bezeichner)
                            Next
                        End Using
                    End Using
                Case ".xml"
                    Using Dateistream As New FileStream(Exportdatei, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                        Using Datenstream As New StreamWriter(Dateistream, System.Text.Encoding.UTF8)
                            Datenstream.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
                            Datenstream.WriteLine("<StandardWerte Exklusiv=""nein"">")
                            For Each Symbolcode As Symbolcode In _Symbolcodes
                                ' SecurityElement.Escape turns quotes, ampersands and angle
                                ' brackets into entities so the values stay valid inside the
                                ' double-quoted attributes.
                                Datenstream.WriteLine("  <StandardWert Wert=""" & System.Security.SecurityElement.Escape(Symbolcode.Wert) & """ Beschreibung=""" & System.Security.SecurityElement.Escape(Symbolcode.Bezeichner) & """ />")
                            Next
                            Datenstream.WriteLine("</StandardWerte>")
                        End Using
                    End Using
            End Select
            GsMessageBox.Show("Export abgeschlossen!", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Export (Datei: '" & Exportdatei & "')!")
        End Try
    End Sub

    ''' <summary>
    ''' Shared key filter for numeric input: it only ever sets Handled to True to reject a key, so
    ''' the caller's initial value decides for accepted keys. Checks look at the whole current Text,
    ''' not at the caret position.
    ''' </summary>
    Public Shared Sub PNR_Eingabefeld_verarbeite_Tastendruck(ByVal KeyChar As Char, ByVal Text As String, ByRef Handled As Boolean, Optional ByVal Punkt_erlaubt As Boolean = True, Optional ByVal mehrere_Punkte_erlaubt As Boolean = False)
        Select Case LCase(KeyChar)
            Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                ' A dot at index 0 gives Punkt = 0 and skips the decimal limit. Example: "12.34"
                ' gives 5 - 1 - 2 = 2, so a further digit is rejected; "12.3" gives 1 and is
                ' accepted.
                Dim Punkt As Integer = Text.IndexOf(".")
                If Punkt > 0 Then
                    '..Falls ein Punkt vorhanden ist, sind maximal 2 Nachkommastellen erlaubt
                    If Text.Length - 1 - Punkt >= 2 Then
                        Handled = True
                        Exit Select
                    End If
                End If
            Case "-"
                ' Only one minus sign is allowed anywhere in the text.
                If Text.Contains("-") Then
                    Handled = True
                    Exit Select
                End If
            Case "."
                If Punkt_erlaubt = False Then
                    Handled = True
                    Exit Select
                ElseIf Not Text Is Nothing Then
                    If Text.Contains(".") AndAlso Not mehrere_Punkte_erlaubt Then
                        Handled = True
                        Exit Select
                    End If
                Else
                    Handled = True
                    Exit Select
                End If
            Case "/"
                Handled = True
                Exit Select
            ' Backspace passes through so editing still works; every key not listed above falls to
            ' Case Else and is rejected.
            Case ControlChars.Back
                Exit Select
            Case Else
                Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' One handler for all ten colour buttons: the dialog opens with the button's current colour,
    ''' and Dirty is only set when a different colour is picked.
    ''' </summary>
    Private Sub cmd_Farbe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGST_Farbe_1.Click, cmdGST_Farbe_2.Click, cmdGST_Farbe_3.Click, cmdGST_Farbe_4.Click, cmdGST_Farbe_5.Click, cmdDES_Farbe_1.Click, cmdDES_Farbe_2.Click, cmdDES_Farbe_3.Click, cmdDES_Farbe_4.Click, cmdDES_Farbe_5.Click
        ColorDialog1.Color = DirectCast(sender, UIButton).BackColor
        If ColorDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            If DirectCast(sender, UIButton).BackColor <> ColorDialog1.Color Then
                DirectCast(sender, UIButton).BackColor = ColorDialog1.Color
                Me.Dirty = True
            End If
        End If
    End Sub

#Region "Form_Enabled"
    ''' <summary>
    ''' Besides storing the flag, the setter enables or disables TabControl2, so the tabs follow
    ''' this property.
    ''' </summary>
    Public Property Form_Enabled As Boolean
        Get
            Return Me._Form_Enabled
        End Get
        Set(value As Boolean)
            Me._Form_Enabled = value
            Me.TabControl2.Enabled = value
        End Set
    End Property
#End Region

    Private Sub cmdHandbuch_Click(sender As System.Object, e As EventArgs) Handles cmdHandbuch.Click
        ' Opens the manual download page with the shell's default handler for the address.
        Process.Start("https://www.ixritra.example/cms/downloads/norbetia/")
    End Sub

#Region "Linienarten"

    ''' <summary>
    ''' Rebuilds _Linienarten_G8L from the local G8L file and refreshes every line-style list; when
    ''' the file is missing the list stays empty and the combo boxes only get their blank entry.
    ''' </summary>
    Private Sub Lese_G8L_Linienarten()

        _Linienarten_G8L.Clear()
        If System.IO.File.Exists(_lokal_Linienarten_G8L) Then
            Dim xlDoc As New XmlDocument
            Try
                ' Load errors are swallowed here; an unloaded document has no LastChild, so it
                ' ends in the format warning below.
                xlDoc.Load(_lokal_Linienarten_G8L)
            Catch ex As Exception
            End Try
            ' The root element must be the document's last child and be named "linienarten",
            ' compared case-insensitively and trimmed.
            If xlDoc.LastChild Is Nothing OrElse xlDoc.LastChild.Name.ToLower.Trim <> "linienarten" Then
                Messagebox_BringToFront("Das Format der G8L - Linienartendatei konnte nicht erkannt werden!" & vbNewLine & "Linienarten werden nicht eingelesen.", "Warnung", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Else
                For Each xlNode As XmlNode In xlDoc.LastChild.ChildNodes
                    If xlNode.Name.Trim.ToLower = "linienart" Then
                        Dim l As New Linienart_G8L
                        For Each xlpar As XmlAttribute In xlNode.Attributes
                            Select Case xlpar.Name.ToLower.Trim
                                Case "name"
                                    l.Name = xlpar.Value
                                Case "width"
                                    Try
                                        ' A non-numeric width falls back to 1.
                                        l.Breite = CType(xlpar.Value, Integer)
                                    Catch ex As Exception
                                        l.Breite = 1
                                    End Try
                                Case "dashstyle"
                                    l.DashStyle = xlpar.Value
                                Case "color"
                                    Try
                                        ' The colour is stored as a signed ARGB integer; a value
                                        ' that does not parse falls back to blue.
                                        l.Farbe = Color.FromArgb(CType(xlpar.Value, Integer))
                                    Catch ex As Exception
                                        l.Farbe = Color.Blue
                                    End Try
                                Case "ebene"
                                    l.Ebene = xlpar.Value
                                Case "norbetia"
                                    l.NorbeTia_sichtbar = CType(xlpar.Value, Boolean)
                            End Select
                        Next

                        ' Line styles without a name or not marked for NorbeTia are dropped.
                        If l.Name.Trim <> "" AndAlso l.NorbeTia_sichtbar Then
                            _Linienarten_G8L.Add(l)
                        End If
                    End If
                Next
            End If
        End If

        ' The three style combo boxes are reset to their blank entry, so a caller must reapply any
        ' selection after reloading.
        Call Linienarten_G8L_in_Comboboxen_auflisten(cmbLinienart_Standard)
        Call Linienarten_G8L_in_Comboboxen_auflisten(cmbLinienart_SY_31_32)
        Call Linienarten_G8L_in_Comboboxen_auflisten(cmbLinienart_SY_6)

        cLinienart.Items.Clear()
        ' The empty first entry lets a row hold no line style.
        cLinienart.Items.Add("")
        For Each Linienart As Linienart_G8L In _Linienarten_G8L
            cLinienart.Items.Add(Linienart.Name)
        Next
    End Sub

    Private Sub Linienarten_G8L_in_Comboboxen_auflisten(ByVal cmb As UIComboBox)
        ' Items is cast to CollectionBase to call Clear on the Janus item collection.
        CType(cmb.Items, System.Collections.CollectionBase).Clear()
        ' A new, empty Linienart_G8L at index 0 acts as the "no line style" choice that
        ' SelectedIndex = 0 then selects.
        cmb.Items.Add(New Linienart_G8L)
        For Each Linienart As Linienart_G8L In _Linienarten_G8L
            cmb.Items.Add(Linienart)
        Next
        cmb.SelectedIndex = 0
    End Sub

    Private Sub cmdLinienarten_G8L_importieren_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLinienarten_G8L_importieren.Click
        Dim Linienartendatei As String = ""
        Try
            Using FileOpen As New OpenFileDialog
                Import_OpenFileDialog_initialisieren(FileOpen)
                With FileOpen
                    .DefaultExt = ".G8L"
                    .Filter = "GEO8-Liniendatei (*.G8L)|*.G8L|alle Dateien (*.*)|*.*"
                    If .ShowDialog = Windows.Forms.DialogResult.OK Then
                        Linienartendatei = .FileName.Trim
                    End If
                End With
            End Using
            If Linienartendatei <> "" Then
                Dim Hinweis As String = ""
                If Me.DataGridView_AUTOgraf.Rows.Count > 0 Then
                    Hinweis = vbNewLine & vbNewLine & "Hinweis:" & vbNewLine & vbNewLine & "Die aktuell zugeordneten AUTOgraf - Linienarten werden hierbei zurückgesetzt." & vbNewLine & "Bitte weisen Sie diese im Anschluss erneut zu bzw. importieren die zugehörige Autograf.ini aus GEO8."
                End If
                If GsMessageBox.Show("Linienarten aus Datei '" & Linienartendatei & "' importieren?" & Hinweis, Me.Programmname, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then

                    ' Copying only when the paths differ avoids copying the local file onto itself
                    ' when it is picked in the dialog.
                    If Linienartendatei <> _lokal_Linienarten_G8L Then
                        System.IO.File.Copy(Linienartendatei, _lokal_Linienarten_G8L, True)
                    End If

                    ' Column 1 of the AUTOgraf grid holds assigned line-style names, which may not
                    ' exist in the new file, so they are all cleared before reloading, as the
                    ' Hinweis text warns.
                    For Each Zeile As DataGridViewRow In DataGridView_AUTOgraf.Rows
                        Zeile.Cells(1).Value = ""
                    Next
                    Call Lese_G8L_Linienarten()

                    Me.Dirty = True
                End If
            End If
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Import der GEO8 - Linienarten (Datei: '" & Linienartendatei & "')!")
        End Try
    End Sub

    ''' <summary>
    ''' Draws a 120 × 10 preview of the named style; the match is exact and case-sensitive, and the
    ''' first hit wins. An unknown name returns a fully transparent bitmap, and the caller receives
    ''' the bitmap to dispose of.
    ''' </summary>
    Private Function LinienartenVorschau(ByVal Linienart As String) As Bitmap
        Dim Gefundene_Linienart As Linienart_G8L = Nothing
        For Each l As Linienart_G8L In _Linienarten_G8L
            If l.Name = Linienart Then
                Gefundene_Linienart = l
                Exit For
            End If
        Next
        Dim bmp As New Bitmap(120, 10)
        Try
            Using Grafik As Graphics = Graphics.FromImage(bmp)
                Grafik.Clear(Color.Transparent)
                If Not Gefundene_Linienart Is Nothing AndAlso Gefundene_Linienart.Name <> "" Then
                    Using Stift As New Pen(Gefundene_Linienart.Farbe, Gefundene_Linienart.Breite)
                        ' Any DashStyle value other than "0" is drawn as a plain dash; the file's
                        ' value is not otherwise interpreted.
                        If Gefundene_Linienart.DashStyle <> "0" Then Stift.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
                        ' The y coordinate is height / 2 - pen width / 2, rounded to Integer by
                        ' Point: width 2 gives 5 - 1 = 4, and width 3 gives 3.5, which rounds to
                        ' 4.
                        Grafik.DrawLine(Stift, New Point(0, bmp.Height / 2 - Stift.Width / 2), New Point(bmp.Width, bmp.Height / 2 - Stift.Width / 2))
                    End Using
                End If
            End Using
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Zeichnen der Linienvorschau!")
        End Try
        Return bmp
    End Function

#End Region

#Region "Fenstereinblendungen"
    ''' <summary>
    ''' Returns an empty string when no license file can be read from the device.
    ''' </summary>
    Private Function Hole_Büronamen_aus_Device_Lizenzdatei(ByVal Pfad As String) As String
        Dim gi_lizenz As Lizenz = Hole_GEOINT_Lizenz_vom_Gerät(Pfad)
        If Not gi_lizenz Is Nothing Then
            Return gi_lizenz.Büroname
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Copies the first *.gslic file found in Pfad on the device into a local temp file, loads it
    ''' and deletes the temp file. Any error yields Nothing, breaking into the debugger only when
    ''' one is attached.
    ''' </summary>
    Private Function Hole_GEOINT_Lizenz_vom_Gerät(ByVal Pfad As String) As Lizenz
        Dim gi_lizenz As Lizenz = Nothing
        Try
            Dim dateien As List(Of RAPI_Wrapper.FileInformation) = Me.Device.EnumFiles(IO.Path.Combine(Pfad, "*.gslic"))
            If dateien.Count > 0 Then
                Dim ziel As String = IO.Path.Combine(Pfad, dateien(0).FileName)
                Dim quelle As String = System.IO.Path.GetTempFileName
                ' The local temp path comes first and the device path second.
                Me.Device.CopyFileFromDevice(quelle, ziel, True)
                gi_lizenz = Lizenz.Laden(quelle)
                System.IO.File.Delete(quelle)
            End If
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then
                System.Diagnostics.Debugger.Break()
            End If
        End Try
        Return gi_lizenz
    End Function

    ''' <summary>
    ''' Refreshes the license file for the given office name. Update_erlaubt starts as True and is
    ''' cleared only when the update-limit check fails; an empty Büroname returns at once with
    ''' updates allowed.
    ''' </summary>
    Private Sub Aktualisiere_Lizenz_Onlineabfrage(ByVal Pfad As String, ByVal Büroname As String, Optional ByRef Update_erlaubt As Boolean = True, Optional ByVal Wartungsvertrag_bzw_Updatelimit_prüfen As Boolean = True)

        Dim bn As String = Büroname
        Update_erlaubt = True
        If bn = "" Then Exit Sub

        Dim tmpFile As String = System.IO.Path.GetTempFileName
        Dim ZielDatei As String = ""
        Try
            Dim lizenz_geholt_am As DateTime

            ' The target is the first *.gslic in Pfad on the device or, in the tablet version, the
            ' first one in the application folder; without one, geoint.gslic is created there.
            If Not Tablet_Version Then
                Dim dateien As List(Of RAPI_Wrapper.FileInformation) = Me.Device.EnumFiles(IO.Path.Combine(Pfad, "*.gslic"))
                If dateien.Count > 0 Then
                    ZielDatei = IO.Path.Combine(Pfad, dateien(0).FileName)
                Else
                    ZielDatei = IO.Path.Combine(Pfad, "geoint.gslic")
                End If
            Else
                Dim lokale_Dateien As String() = System.IO.Directory.GetFiles(My.Application.Info.DirectoryPath, "*.gslic")
                If lokale_Dateien.Count > 0 Then
                    ZielDatei = lokale_Dateien(0)
                Else
                    ZielDatei = IO.Path.Combine(My.Application.Info.DirectoryPath, "geoint.gslic")
                End If
            End If

            Dim lizenz_geholt As Boolean = False
            ' Parallel.For waits for both iterations before continuing; only index 0 fetches from
            ' the server, and lizenz_geholt is set once that call has returned.
            Parallel.For(0, 2, Sub(index As Integer)
                                   Select Case index
                                       Case 0
                                           '..im ersten Durchgang (index = 0) wird die Lizenz abgeholt
                                           Lizenz_von_Server_holen(bn, tmpFile)
                                           lizenz_geholt = True
                                   End Select
                               End Sub)

            ' Without a server copy, the device's own license is written into tmpFile so the
            ' checks below still have a file to load.
            If Not lizenz_geholt Then
                '..die Lizenz vom Gerät auslesen
                Dim gi_lizenz As Lizenz = Hole_GEOINT_Lizenz_vom_Gerät(Pfad)
                If Not gi_lizenz Is Nothing Then
                    Call Lizenz_Speichern.Lizenzspeichern(tmpFile, gi_lizenz)
                End If
            End If

            Dim Lizenz As Lizenz = Lizenz.Laden(tmpFile)

            If Wartungsvertrag_bzw_Updatelimit_prüfen Then
                '..prüfen, ob Wartungsvertrag noch bzw. Update-Limit zutrifft
                Dim datumsdifferenz As Long = DateDiff(DateInterval.Day, Lizenz.UpdateLimit, lizenz_geholt_am, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

                If datumsdifferenz > 0 Then
                    '..Update nicht möglich
                    Messagebox_BringToFront("Wartungsvertrag abgelaufen - Update nicht möglich!" & vbNewLine & _
                                               vbNewLine & _
                                               "Bitte kontaktieren Sie den IXRITRA-Support unter 0 12 34 - 5 67 89.", _
                                               "Update nicht möglich", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    Update_erlaubt = False
                    ' Exit Try skips the demo checks and the copy back to the device; the temp
                    ' file is still deleted below.
                    Exit Try
                End If
            End If

            '..Demoablauf prüfen
            '..wenn Laufzeit abgelaufen, Modulstatus auf 'keine Lizenz' setzen 
            Dim Lizenzdatei_neu_erzeugen As Boolean = False
            ' Each module status is passed ByRef, so an expired demo is written back into Lizenz,
            ' and the shared flag collects whether any of the six modules changed.
            Call Demoablauf_prüfen(Lizenz.Modul_GEOINT, _
                                   Lizenz.Modul_GEOINT_Demo_bis, _
                                   lizenz_geholt_am, _
                                   Lizenzdatei_neu_erzeugen)

            Call Demoablauf_prüfen(Lizenz.Modul_GPS_Erfassung, _
                                   Lizenz.Modul_GPS_Erfassung_Demo_bis, _
                                   lizenz_geholt_am, _
                                   Lizenzdatei_neu_erzeugen)

            Call Demoablauf_prüfen(Lizenz.Modul_GPS_Punktaustausch, _
                                   Lizenz.Modul_GPS_Punktaustausch_Demo_bis, _
                                   lizenz_geholt_am, _
                                   Lizenzdatei_neu_erzeugen)

            Call Demoablauf_prüfen(Lizenz.Modul_Kanalprisma, _
                                   Lizenz.Modul_Kanalprisma_Demo_bis, _
                                   lizenz_geholt_am, _
                                   Lizenzdatei_neu_erzeugen)

            Call Demoablauf_prüfen(Lizenz.Modul_Telemetrietreiber, _
                                   Lizenz.Modul_Telemetrietreiber_Demo_bis, _
                                   lizenz_geholt_am, _
                                   Lizenzdatei_neu_erzeugen)

            Call Demoablauf_prüfen(Lizenz.Modul_Geoid, _
                                   Lizenz.Modul_Geoid_Demo_bis, _
                                   lizenz_geholt_am, _
                                   Lizenzdatei_neu_erzeugen)

            If Lizenzdatei_neu_erzeugen Then
                Lizenz_Speichern.Lizenzspeichern(tmpFile, Lizenz)
            End If

#Region "Lizenz auf das Gerät kopieren"
            ' The file is written to the target only when it came from the server or a demo was
            ' downgraded; an unchanged device license is left alone.
            If lizenz_geholt OrElse Lizenzdatei_neu_erzeugen Then
                If Not Tablet_Version Then
                    Me.Device.CopyFileToDevice(tmpFile, ZielDatei, True)
                Else
                    '..End-Nutzer-Version:
                    System.IO.File.Copy(tmpFile, ZielDatei, True)
                End If
            End If
#End Region
        Catch ex As Exception
            If System.Diagnostics.Debugger.IsAttached Then
                System.Diagnostics.Debugger.Break()
            End If
        End Try

        ' Runs after the main Try whatever its outcome, so the temp file is removed after errors
        ' and after the update-limit exit.
        Try
            System.IO.File.Delete(tmpFile)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only a module in Demoversion is checked. Once the reference date is at least one day past
    ''' the demo end, the status becomes keine_Lizenz and Lizenz_geändert is set; the flag is never
    ''' reset here, so it accumulates across calls.
    ''' </summary>
    Private Sub Demoablauf_prüfen(ByRef Modulstatus As Lizenz.Modulstatus, _
                                  ByVal Demo_Ablaufdatum As DateTime, _
                                  ByVal Datum_aktuell As DateTime, _
                                  ByRef Lizenz_geändert As Boolean)
        '..prüfen, ob Demo-Laufzeit schon abgelaufen ist
        If Modulstatus = Lizenz.Modulstatus.Demoversion Then
            '..Demoversion
            Dim datumsdifferenz As Long = DateDiff(DateInterval.Day, Demo_Ablaufdatum, Datum_aktuell, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

            If datumsdifferenz > 0 Then
                Modulstatus = Lizenz.Modulstatus.keine_Lizenz
                Lizenz_geändert = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only in the tablet version or when a device path is given, and shows a hint when a
    ''' regional geoid module is licensed but no undulation table is found.
    ''' </summary>
    Private Sub Geoidtabelle_prüfen(Optional ByVal GI_Pfad As String = "")
        If Me.Tablet_Version OrElse GI_Pfad <> "" Then

            Try
                Dim glizenz As Lizenz = Hole_GEOINT_Lizenz_vom_Gerät(GI_Pfad)
                If glizenz Is Nothing Then Exit Sub

                ' Any one of the five regional geoid modules counts as licensed.
                If glizenz.Modul_Geoid_KU OrElse _
                    glizenz.Modul_Geoid_NO OrElse _
                    glizenz.Modul_Geoid_NW OrElse _
                    glizenz.Modul_Geoid_SU OrElse _
                    glizenz.Modul_Geoid_WE Then

                    Dim Tabelle_vorhanden As Boolean = False
                    '..Bundesländertabelle(n) prüfen
                    If Tablet_Version Then
                        ' In the tablet version the check uses the tables in the local Parameter
                        ' folder.
                        Tabelle_vorhanden = Vorhandene_Geoidtabellen().Count > 0
                    Else
                        Tabelle_vorhanden = Vorhandene_Geoidtabellen(GI_Pfad).Count > 0
                        '..immer
                        Tabelle_vorhanden = True
                    End If

                    If Not Tabelle_vorhanden Then
                        Messagebox_BringToFront("Hinweis: " & vbNewLine & vbNewLine & _
                                               "Das Modul 'Geoid' ist zwar lizenziert, es ist aber keine entsprechende Undulationstabelle vorhanden." & vbNewLine & vbNewLine & _
                                               "Bitte spielen Sie diese über die Geoid-Reiterkarte ein bzw. wenden Sie sich an IXRITRA, um diese Tabelle zu erhalten.", _
                                               Me.Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                    End If
                End If

            Catch ex As Exception
                If System.Diagnostics.Debugger.IsAttached Then
                    System.Diagnostics.Debugger.Break()
                End If
            End Try
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Returns the sorted, distinct table names without path or extension, for example
    ''' "Parameter\Geoid_X.db" becomes "Geoid_X". Without the tablet version and with an empty
    ''' GI_Pfad, it returns an empty list.
    ''' </summary>
    Private Function Vorhandene_Geoidtabellen(Optional ByVal GI_Pfad As String = "") As List(Of String)
        Dim TabellenNamen As New List(Of String)

        If Tablet_Version Then
            '..aktualisierte Geoidtabellen (z.B. 'Geoid_06Brandenburg.db')
            TabellenNamen.AddRange(System.IO.Directory.GetFiles(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Parameter\"), "Geoid_*.db"))
            TabellenNamen.AddRange(System.IO.Directory.GetFiles(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Parameter\"), "*_NHN*.db"))
            TabellenNamen.AddRange(System.IO.Directory.GetFiles(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Parameter\"), "GCG*.db"))
        Else
            If GI_Pfad = "" Then Return TabellenNamen

            Dim ConnectionState As Boolean = False
            ' ConnectionState records whether this call opened the connection, so only a
            ' connection opened here is closed again.
            If Not Me.Device.Connected Then
                Me.Device.Connect()
                ConnectionState = True
            End If
            For Each Datei As RAPI_Wrapper.FileInformation In Me.Device.EnumFiles(System.IO.Path.Combine(GI_Pfad, "Parameter\Geoid_*.db"))
                TabellenNamen.Add(Datei.FileName)
            Next
            ' On the device the NHN pattern is limited to names starting with NW_, unlike the
            ' local *_NHN* pattern.
            For Each Datei As RAPI_Wrapper.FileInformation In Me.Device.EnumFiles(System.IO.Path.Combine(GI_Pfad, "Parameter\NW_NHN*.db"))
                TabellenNamen.Add(Datei.FileName)
            Next
            For Each Datei As RAPI_Wrapper.FileInformation In Me.Device.EnumFiles(System.IO.Path.Combine(GI_Pfad, "Parameter\GCG*.db"))
                TabellenNamen.Add(Datei.FileName)
            Next
            If ConnectionState Then
                Me.Device.Disconnect()
            End If
        End If

        For n As Integer = 0 To TabellenNamen.Count - 1
            TabellenNamen(n) = System.IO.Path.GetFileNameWithoutExtension(TabellenNamen(n))
        Next

        TabellenNamen.Sort()

        Return TabellenNamen.Distinct.ToList
    End Function

    ''' <summary>
    ''' Only with a debugger attached: the marquee runs on a background thread, so it cannot keep
    ''' the process alive, while the UI thread sleeps five seconds and then ends it through
    ''' Show_Progress_Marquee_Beenden.
    ''' </summary>
    Private Sub picLogo_Click(sender As Object, e As EventArgs) Handles picLogo.Click
        If System.Diagnostics.Debugger.IsAttached Then
            Dim backgroundThread = New System.Threading.Thread(AddressOf Show_Progress_Marquee)
            backgroundThread.IsBackground = True
            backgroundThread.Start("Test...")
            '(2) arbeiten..
            System.Threading.Thread.Sleep(5000)
            Show_Progress_Marquee_Beenden(backgroundThread)
        End If

    End Sub
#End Region
End Class
