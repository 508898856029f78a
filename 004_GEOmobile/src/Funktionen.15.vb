' Holds shared helpers of Funktionen that cover several jobs: creating backup folders, converting
' second-face angles, reading text files and the HST.xml/LST.xml status files, a
' confirm-and-delete flow for new points, default and fixed antenna heights, compass correction,
' and registry wrappers. Many routines catch exceptions and report them through Fehlerdialog or
' the error log, then return whatever partial result they had built. The wait-dialog routines all
' work on one shared field, _myWarten. They are meant to be called in the order show, then steps
' or cancel checks, then close, and they do nothing while no dialog is shown. Disto setup swaps
' the global driver in Globale_Objekte and opens the new link on a background thread, which clears
' the driver again if connecting fails.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.InteropServices
Imports System.Collections.Generic


Partial Public NotInheritable Class Funktionen

    ''' <summary>
    ''' Returns the backup folder below the folder named by the INI backup setting and creates it if
    ''' it is missing. The function name doubles as the result variable. CreateDirectory also
    ''' creates any missing parent folders on the way.
    ''' </summary>
    Private Shared Function BACKUP_Verzeichnis_NorbeTia() As String

        ' With an empty INI value, Path.Combine gives the relative folder "NorbeTia Sicherung".
        BACKUP_Verzeichnis_NorbeTia = IO.Path.Combine(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Sicherung_Verzeichnis), "NorbeTia Sicherung")
        If Not System.IO.Directory.Exists(BACKUP_Verzeichnis_NorbeTia) Then IO.Directory.CreateDirectory(BACKUP_Verzeichnis_NorbeTia)

    End Function

    ''' <summary>
    ''' Returns the "Papierkorb" subfolder of the backup folder and creates it on demand, so callers
    ''' can write into the returned path straight away.
    ''' </summary>
    Private Shared Function BACKUP_Verzeichnis_Papierkorb() As String

        Dim Verzeichnis As String

        Verzeichnis = BACKUP_Verzeichnis_NorbeTia()

        ' Calling BACKUP_Verzeichnis_NorbeTia first makes sure the parent folder exists.
        BACKUP_Verzeichnis_Papierkorb = IO.Path.Combine(Verzeichnis, "Papierkorb")
        If Not System.IO.Directory.Exists(BACKUP_Verzeichnis_Papierkorb) Then IO.Directory.CreateDirectory(BACKUP_Verzeichnis_Papierkorb)

    End Function

    ''' <summary>
    ''' Angles are in radians, and both arguments are ByRef, so the caller's variables change in
    ''' place. Example: Zenit 4.0 and Richtung 1.0 become Zenit 2π−4.0 ≈ 2.283 and Richtung
    ''' WinkelOk(1.0+π). A zenith up to π, or exactly 2π, leaves both values untouched.
    ''' </summary>
    Public Shared Sub ZweiteLage(ByRef Richtung As Double,
                                 ByRef Zenit As Double)

        'Bei Zenitwert > 180° (Pi) => "Zweite Messlage" => Zenit + 200 gon umrechnen, sowie Richtung - 200 gon
        If Zenit > Math.PI AndAlso Zenit <> Math.PI * 2 Then
            Richtung = Global.NorbeTia.Formeln.Helfer.WinkelOk(Richtung + Math.PI)
            Zenit = Math.PI * 2 - Zenit
        Else
            'bleibt alles, wie es ist
        End If

    End Sub

    ''' <summary>
    ''' Liest Zeilenweise den Inhalt einer Textdatei (Pfad) in eine Liste ein (jeder Index == eine Zeile)
    ''' </summary>
    Public Shared Function Textdatei_einlesen(ByVal Pfad As String) As List(Of String)

        ' A missing file gives an empty list. On a read error the dialog is shown and the lines
        ' read so far are returned.
        Textdatei_einlesen = New System.Collections.Generic.List(Of String)

        Try
            If System.IO.File.Exists(Pfad) Then
                ' FileShare.ReadWrite lets the file be read while another process still has it
                ' open for writing.
                Using FR As New IO.FileStream(Pfad, System.IO.FileMode.Open, System.IO.FileAccess.Read, IO.FileShare.ReadWrite)
                    ' Encoding.Default is the system code page, and the True flag lets a byte
                    ' order mark in the file override it.
                    Using SR As New System.IO.StreamReader(FR, System.Text.Encoding.Default, True)
                        While Not SR.EndOfStream
                            ' ReadLine strips the line terminator, so an empty line becomes an
                            ' empty string entry and the count matches the lines in the file.
                            Textdatei_einlesen.Add(SR.ReadLine)
                        End While
                    End Using
                End Using
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Lesen der Datei '" & Pfad & "'.")
        End Try

    End Function

    ''' <summary>
    ''' Returns True when either delete choice is picked. This holds even when Berechnungsschritt_ID
    ''' is 0 or negative, in which case nothing is deleted.
    ''' </summary>
    Public Shared Function Berechnung_Punkt_löschen_Abfrage(ByVal PNR As String,
                                                            ByVal Berechnungsschritt_ID As Integer) As Boolean

        Dim Antwort As Integer
        Dim Auswahl As String()
        Dim Punkt As Punkt
        Dim Punkt_Index As Integer

        Berechnung_Punkt_löschen_Abfrage = False
        Dim Aus_Punktspeicher_löschen As Boolean = False

        Try
            'Messagebox anzeigen
            If Not ist_Hochformat_Bildschirm() Then
                ' Landscape screens get long labels and portrait screens short ones. Both arrays
                ' keep the same order, so the answer indices below mean the same thing on either
                ' screen.
                Auswahl = {"Ja, nur in Berechnung",
                           "Ja, in Berechnung und Punktspeicher",
                           "Abbrechen"}
            Else
                Auswahl = {"nur in Berechnung",
                           "in Berech. + Punktspeicher",
                           "Abbrechen"}
            End If
            Antwort = Messagebox_mit_Auswahlliste_anzeigen("Neupunkt wirklich löschen?" & System.Environment.NewLine & System.Environment.NewLine &
                                                           "=> Meßstapel sollte ggf. unter 'Stapel bearbeiten / auswerten' neu ausgewertet werden!", 2, Auswahl, 2)
            'Antwort auswerten
            Select Case Antwort
                ' Index 0 is the first label (calculation only) and 1 the second (calculation and
                ' point store). Any other answer, including "Abbrechen", keeps the result False.
                Case 0
                    Berechnung_Punkt_löschen_Abfrage = True
                Case 1
                    Berechnung_Punkt_löschen_Abfrage = True
                    Aus_Punktspeicher_löschen = True
            End Select
            'Neupunkt aus Berechnung löschen
            If Berechnung_Punkt_löschen_Abfrage = True AndAlso
                        Berechnungsschritt_ID > 0 Then
                ' The calculation step is removed from the database before the point store is
                ' touched.
                Globale_Objekte.SQL_Datenbankzugriff.deleteBerechnungsschritt(Berechnungsschritt_ID)
            End If

            'Neupunkt aus Punktspeicher löschen
            If Aus_Punktspeicher_löschen AndAlso
                        Berechnungsschritt_ID > 0 Then
                ' Point store removal needs the second choice, a positive step ID and a non-empty
                ' PNR; a Nothing PNR is skipped here too.
                If Not PNR Is Nothing AndAlso PNR <> String.Empty Then
                    ' Punkt_Index receives the point's position in Globale_Objekte.Punkte, which
                    ' RemoveAt uses further down.
                    Punkt = Ermittle_Punkt_zu_PNR(PNR, Punkt_Index)
                    If Not Punkt Is Nothing Then
                        'Lagen und Höhen löschen und Objekt aus Liste entfernen
                        'Lagen löschen
                        For l As Integer = Punkt.Lagen.Count - 1 To 0 Step -1
                            ' Both loops run from the last index down, so RemoveAt does not shift
                            ' items that have not been visited yet.
                            With Punkt.Lagen.Item(l)
                                ' Only positions not flagged ist_Alt_Lage are deleted; old
                                ' positions stay with the point.
                                If Not .ist_Alt_Lage Then
                                    'Neupunkt => löschen
                                    .Löschen()
                                    Punkt.Lagen.RemoveAt(l)
                                Else
                                    'Alter Punkt => NICHT löschen
                                End If
                            End With
                        Next
                        'HÖhen löschen
                        For h As Integer = Punkt.Höhen.Count - 1 To 0 Step -1
                            With Punkt.Höhen.Item(h)
                                If Not .ist_Alt_Höhe Then
                                    'Neupunkt => löschen
                                    .Löschen()
                                    ' Heights flagged ist_Alt_Höhe stay on the point object.
                                    Punkt.Höhen.RemoveAt(h)
                                Else
                                    'Alter Punkt => NICHT löschen
                                End If
                            End With
                        Next
                        'Punkt löschen, wenn keine Lage mehr vorhanden ist
                        If Punkt.Lagen.Count = 0 Then
                            ' The whole point goes once no position is left, even if old heights
                            ' remain on it.
                            Punkt.Löschen()
                            Globale_Objekte.Punkte.RemoveAt(Punkt_Index)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' If an exception occurs midway, the result keeps the value set before it, so True can
            ' be returned after a partial deletion.
            Fehlerdialog(ex, "Fehler beim Löschen eines Neupunktes aus der Berechnung!")
        End Try

    End Function

    ''' <summary>
    ''' Expects three levels: document-level nodes, entries below them, and field elements below
    ''' each entry. Nodes without children, such as an XML declaration, are skipped.
    ''' </summary>
    Public Shared Function Höhenstati_XML_einlesen() As List(Of Höhenstatus)

        Dim HST_Dateipfad As String
        Dim myXMLDoc As Xml.XmlDocument

        Höhenstati_XML_einlesen = New System.Collections.Generic.List(Of Höhenstatus)

        Try
            'Einlesen der XML-Datei
            HST_Dateipfad = IO.Path.Combine(Globale_Objekte.ParameterPfad, "HST.xml")
            If System.IO.File.Exists(HST_Dateipfad) Then

                myXMLDoc = New Xml.XmlDocument
                myXMLDoc.Load(HST_Dateipfad)

                If myXMLDoc.ChildNodes.Count > 0 Then

                    Dim nZielstaat As Integer
                    Dim nAbbildung As Integer
                    Dim nHST As Integer
                    Dim HST As Höhenstatus
                    Dim Name As String

                    For nZielstaat = 0 To myXMLDoc.ChildNodes.Count - 1
                        If myXMLDoc.ChildNodes(nZielstaat).HasChildNodes Then

                            'Einträge als Objekt speichern
                            For nAbbildung = 0 To myXMLDoc.ChildNodes(nZielstaat).ChildNodes.Count - 1
                                ' Each entry gets a new object. Field names are lowercased and
                                ' trimmed, so <Wert> and <wert> both match. Unknown names are
                                ' ignored, and a repeated name overwrites the earlier value.
                                HST = New Höhenstatus
                                If myXMLDoc.ChildNodes(nZielstaat).ChildNodes(nAbbildung).HasChildNodes Then
                                    For nHST = 0 To myXMLDoc.ChildNodes(nZielstaat).ChildNodes(nAbbildung).ChildNodes.Count - 1
                                        Name = myXMLDoc.ChildNodes(nZielstaat).ChildNodes(nAbbildung).ChildNodes(nHST).Name.ToLower.Trim
                                        Select Case Name
                                            Case "bezeichner"
                                                HST.Bezeichner = myXMLDoc.ChildNodes(nZielstaat).ChildNodes(nAbbildung).ChildNodes(nHST).InnerText
                                            Case "wert"
                                                HST.HST = myXMLDoc.ChildNodes(nZielstaat).ChildNodes(nAbbildung).ChildNodes(nHST).InnerText
                                            Case "undulationstabelle"
                                                HST.Undulationstabelle = myXMLDoc.ChildNodes(nZielstaat).ChildNodes(nAbbildung).ChildNodes(nHST).InnerText
                                        End Select
                                    Next
                                    ' Entries with empty or missing "wert" text are dropped; VB
                                    ' string comparison treats Nothing as equal to String.Empty.
                                    If Not HST.HST = String.Empty Then
                                        Höhenstati_XML_einlesen.Add(HST)
                                    End If
                                End If
                            Next

                        End If
                    Next

                End If

            End If

        Catch ex As Exception
            ' The dialog is shown and the entries collected so far are returned.
            Fehlerdialog(ex, "Fehler beim Einlesen der 'HST.xml'.")
        End Try

    End Function

    ''' <summary>
    ''' Reads LST.xml from ParameterPfad. Unlike the HST reader, each entry carries its data as the
    ''' attributes LST, Wert, Abbildung and Fehlergrenze.
    ''' </summary>
    Public Shared Function Lagestaten_XML_einlesen() As List(Of Lagestatus)

        Dim LST_Dateipfad As String
        Dim myXMLDoc As Xml.XmlDocument

        Lagestaten_XML_einlesen = New System.Collections.Generic.List(Of Lagestatus)

        Try
            'Einlesen der XML-Datei
            LST_Dateipfad = IO.Path.Combine(Globale_Objekte.ParameterPfad, "LST.xml")
            If System.IO.File.Exists(LST_Dateipfad) Then

                myXMLDoc = New Xml.XmlDocument
                myXMLDoc.Load(LST_Dateipfad)

                If myXMLDoc.ChildNodes.Count > 0 Then

                    Dim ZS As Integer
                    Dim LS As Integer
                    Dim LST As Lagestatus

                    For ZS = 0 To myXMLDoc.ChildNodes.Count - 1
                        If myXMLDoc.ChildNodes(ZS).HasChildNodes Then

                            'Einträge als Objekt speichern
                            For LS = 0 To myXMLDoc.ChildNodes(ZS).ChildNodes.Count - 1
                                LST = New Lagestatus
                                ' ItemOf yields Nothing for a missing attribute, so .Value throws.
                                ' The catch then shows the dialog, and the list keeps only the
                                ' entries read before that one.
                                LST.LST = myXMLDoc.ChildNodes(ZS).ChildNodes(LS).Attributes.ItemOf("LST").Value
                                LST.Wert = myXMLDoc.ChildNodes(ZS).ChildNodes(LS).Attributes.ItemOf("Wert").Value
                                ' The Abbildung text is converted to the
                                ' Lagestatus.Abbildungsvorschriften enum.
                                LST.Abbildungsvorschrift = CType(myXMLDoc.ChildNodes(ZS).ChildNodes(LS).Attributes.ItemOf("Abbildung").Value, Lagestatus.Abbildungsvorschriften)
                                LST.Fehlergrenze = myXMLDoc.ChildNodes(ZS).ChildNodes(LS).Attributes.ItemOf("Fehlergrenze").Value
                                ' Entries with an empty LST attribute are skipped.
                                If Not LST.LST = String.Empty Then
                                    Lagestaten_XML_einlesen.Add(LST)
                                End If
                            Next

                        End If
                    Next

                End If

            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Einlesen der 'Lagestaten.xml'.")
        End Try

    End Function

    ''' <summary>
    ''' True only when the view exists and its selected item is a text or numeric input item. These
    ''' are either the _MideVo item types or the control library's ItemTextBox or ItemNumeric. Any
    ''' other item, no selection or a Nothing view gives False.
    ''' </summary>
    Public Shared Function DetailView_Eingabefeld_selektiert(ByVal DV As DetailView_MideVo) As Boolean

        If Not DV Is Nothing AndAlso
                Not DV.SelectedItem Is Nothing Then
            If TypeOf DV.SelectedItem Is ItemTextBox_MideVo OrElse
                            TypeOf DV.SelectedItem Is ItemNumeric_MideVo Then
                Return True
            ElseIf TypeOf DV.SelectedItem Is Resco.Controls.DetailView.ItemTextBox OrElse
                            TypeOf DV.SelectedItem Is Resco.Controls.DetailView.ItemNumeric Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    Public Shared Function Fotopfad_zum_aktuellen_Projekt() As String

        'für NorbeTia irrelevant
        Return String.Empty

    End Function

    Public Shared Sub Foto_Dateinamen_in_Berechnungsschritt_vermerken(ByRef Schritt As Berechnungsschritt,
                                                                      ByVal Foto_Dateinamen As List(Of String))

        'Für NorbeTia irrelevant

    End Sub

    Public Shared Function Foto_Dateinamen_aus_Berechnungsschritt_ermitteln(ByVal Schritt As Berechnungsschritt) As List(Of String)

        'für NorbeTia irrelevant
        Return New List(Of String)

    End Function

    ''' <summary>
    ''' The project photo list is stored in the database as one parameter, "Projektfotos", with
    ''' entries joined and split on "*". Each Get reads the database again, and changes reach the
    ''' database only when a list is assigned through Set.
    ''' </summary>
    Public Shared Property Fotos_zum_Projekt As List(Of String)
        Get
            Return Global.NorbeTia.Basis.Funktionen.String_zu_Generic_List(Globale_Objekte.SQL_Datenbankzugriff.getParameter("Projektfotos", String.Empty), "*")
        End Get
        Set(value As List(Of String))
            Globale_Objekte.SQL_Datenbankzugriff.setParameter("Projektfotos", Global.NorbeTia.Basis.Funktionen.Generic_List_zu_String(value, "*"))
        End Set
    End Property

    ''' <summary>
    ''' Groups photo file names of calculation steps by each step's PNR1. Steps for the same point
    ''' merge into one list without duplicates. Example: step A for "100" with a,b and step B for
    ''' "100" with b,c give "100" → a,b,c.
    ''' </summary>
    Public Shared Function Fotos_zu_Punkten_im_Projekt() As Dictionary(Of String, List(Of String))

        Dim Ergebnis As Dictionary(Of String, List(Of String))

        Ergebnis = New Dictionary(Of String, List(Of String))

        Try
            For Each schritt As Berechnungsschritt In Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte_mit_Fotos
                Dim Punktnummer As String = schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                Dim Fotoliste As List(Of String) = Nothing
                If Not Ergebnis.TryGetValue(Punktnummer, Fotoliste) Then
                    Fotoliste = New List(Of String)
                End If
                'Fotoliste ergänzen
                For Each dateiname As String In Foto_Dateinamen_aus_Berechnungsschritt_ermitteln(schritt)
                    If Not Fotoliste.Contains(dateiname) Then Fotoliste.Add(dateiname)
                Next
                Ergebnis(Punktnummer) = Fotoliste
            Next
        Catch ex As Exception
            ' Errors are written to the log file, and the dictionary built so far is still
            ' returned.
            Fehler_Log_Datei_schreiben(ex, "Fehler bei der Fotoauswertung!", False)
        End Try

        Return Ergebnis

    End Function

    ''' <summary>
    ''' Only one wait dialog exists at a time, in _myWarten, so an open one is closed before a new
    ''' one starts. Exceptions are swallowed, and the caller then carries on without a dialog.
    ''' </summary>
    Public Shared Sub WarteDialogAnzeigen(ByRef ParentForm As System.Windows.Forms.Form,
                                          ByVal Anzahl_Schritte As Integer,
                                          Optional ByVal Text_Überschrift As String = "",
                                          Optional ByVal Text_Info As String = "Bitte warten...",
                                          Optional ByVal Marquee As Boolean = False,
                                          Optional ByVal Abbruch_möglich As Boolean = False)

        Try
            If Not _myWarten Is Nothing Then
                WarteDialogSchließen()
            End If
            _myWarten = New ctrlBitteWarten
            _myWarten.Starten(ParentForm, Anzahl_Schritte, Text_Überschrift, Text_Info, Marquee, Abbruch_möglich)
        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub WarteDialogPerformStep(Optional ByVal Add As Integer = 1)

        Try
            If Not _myWarten Is Nothing Then
                If _myWarten.InvokeRequired Then
                    ' From a worker thread the method calls itself again on the dialog's thread
                    ' through Invoke with the same argument. That second call takes the Else
                    ' branch.
                    _myWarten.Invoke(New Warten_PerformStep_Invoker(AddressOf WarteDialogPerformStep), Add)
                Else
                    _myWarten.PerformStep(Add)
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub WarteDialogPerformStepMitInfoText(ByVal Infotext As String)

        Try
            If Not _myWarten Is Nothing Then
                If _myWarten.InvokeRequired Then
                    ' Same thread handoff as WarteDialogPerformStep, but using the PerformStep
                    ' overload that takes a text.
                    _myWarten.Invoke(New Warten_PerformStepMitInfoText_Invoker(AddressOf WarteDialogPerformStepMitInfoText), Infotext)
                Else
                    _myWarten.PerformStep(Infotext)
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' With no dialog shown, abgebrochen keeps the value the caller passed in.
    ''' </summary>
    Public Shared Sub WarteDialogAbgebrochenPrüfen(ByRef abgebrochen As Boolean)

        Try
            If Not _myWarten Is Nothing Then
                If _myWarten.InvokeRequired Then
                    Dim Argumente As Object() = {abgebrochen}
                    _myWarten.Invoke(New Warten_AbgebrochenPrüfen_Invoker(AddressOf WarteDialogAbgebrochenPrüfen), Argumente)
                    abgebrochen = CBool(Argumente(0))
                Else
                    abgebrochen = _myWarten.ist_abgebrochen
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub WarteDialogSchließen()

        Try
            If Not _myWarten Is Nothing Then
                If _myWarten.InvokeRequired Then
                    _myWarten.Invoke(New Warten_Schließen_Invoker(AddressOf WarteDialogSchließen))
                Else
                    ' The field is cleared after Dispose, so later calls see no dialog and
                    ' WarteDialogAnzeigen does not close it a second time.
                    _myWarten.Hide()
                    _myWarten.Dispose()
                    _myWarten = Nothing
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub GetVersionsnummer(ByRef Versionsnummer As String)

        Versionsnummer = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString

    End Sub

    Public Shared Sub Disto_initialisieren(Optional ByVal Distoname As String = Nothing)

        Try
            ' The shared flag makes a call that arrives while it is set return at once without
            ' touching the driver.
            If _Disto_initialisieren_läuft Then 'Abbrechen, wenn diese Funktion bereits läuft!!!
                Exit Sub
            Else
                _Disto_initialisieren_läuft = True
            End If

            ' Without a name the Disto type of the project settings is taken. A driver of that type
            ' stays as it is; another one is closed first. "kein Disto" leaves no driver.
            If Distoname Is Nothing Then Distoname = Globale_Objekte.Parameter.Distotyp
            If Globale_Objekte.Disto IsNot Nothing Then
                ' Exit Try leaves the block, but the Finally block still runs and resets the flag.
                If Globale_Objekte.Disto.DistoName = Distoname Then Exit Try
                Globale_Objekte.Disto.SchließeVerbindung()
                Globale_Objekte.Disto = Nothing
            End If
            ' getDistotreiber may return Nothing, as for "kein Disto". No thread is started then.
            Globale_Objekte.Disto = DistoBasis.getDistotreiber(Distoname)
            If Globale_Objekte.Disto IsNot Nothing Then
                ' The link is opened in the background, so the menu does not wait for the device.
                Dim Verbindung As New Threading.Thread(AddressOf Disto_initialisieren_Thread)
                Verbindung.IsBackground = True
                Verbindung.Start()
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Initialisierung der Disto-Verbindung!")
        Finally
            ' The flag is reset when this method returns, not when the background connection has
            ' finished.
            _Disto_initialisieren_läuft = False
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the background thread. A failed connection sets Globale_Objekte.Disto to Nothing, so
    ''' other code sees no driver, and errors only go to the log.
    ''' </summary>
    Private Shared Sub Disto_initialisieren_Thread()

        Try
            Dim Funktionsergebnis As Boolean

            Funktionsergebnis = Globale_Objekte.Disto.InitialisiereVerbindung()
            If Funktionsergebnis = False Then
                Globale_Objekte.Disto = Nothing
            End If

        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Fehler bei der Initialisierung der Disto-Verbindung!", False)
        End Try

    End Sub

    ''' <summary>
    ''' Computed once. The flag is set before reading, so a failed read is not retried. When no
    ''' RH.xml entry matches, the value is NaN from Default_Höhe_aus_RH_XML; on an exception the
    ''' field keeps whatever value it had.
    ''' </summary>
    Public Shared ReadOnly Property Default_Antennenhöhe As Double
        Get
            If Not _Default_Antennenhöhe_ermittelt Then
                _Default_Antennenhöhe_ermittelt = True
                Try
                    _Default_Antennenhöhe = Default_Höhe_aus_RH_XML("Antennenhöhe")
                Catch ex As Exception
                    'Nichts tun => _Default_Antennenhöhe bleibt Nothing
                End Try
            End If
            Return _Default_Antennenhöhe
        End Get
    End Property

    ''' <summary>
    ''' Same lazy, one-time lookup as Default_Antennenhöhe, using the "Reflektorhöhe" entries.
    ''' </summary>
    Public Shared ReadOnly Property Default_Reflektorhöhe As Double
        Get
            If Not _Default_Reflektorhöhe_ermittelt Then
                _Default_Reflektorhöhe_ermittelt = True
                Try
                    _Default_Reflektorhöhe = Default_Höhe_aus_RH_XML("Reflektorhöhe")
                Catch ex As Exception
                    'Nichts tun => _Default_Reflektorhöhe bleibt Nothing
                End Try
            End If
            Return _Default_Reflektorhöhe
        End Get
    End Property

    ''' <summary>
    ''' Deserialization errors are not caught here; they reach the property's Try. The first entry
    ''' whose zustaendigestelle matches, whose Bezeichner equals Boolean.TrueString ("True") and
    ''' whose Wert parses wins. A missing file or no usable entry gives NaN.
    ''' </summary>
    Private Shared Function Default_Höhe_aus_RH_XML(ByVal ZustaendigeStelle As String) As Double

        Dim RH_Info As List(Of Reflektorhoehe)
        Dim _Pfad As String

        _Pfad = IO.Path.Combine(Globale_Objekte.ParameterPfad, "RH.xml")
        If IO.File.Exists(_Pfad) Then
            RH_Info = CType(Global.NorbeTia.Basis.Funktionen.DeSerialisiereObjekt_XML(GetType(List(Of Reflektorhoehe)), _Pfad, True, Nothing), List(Of Reflektorhoehe))
            For Each r As Reflektorhoehe In RH_Info
                If r.zustaendigestelle = ZustaendigeStelle AndAlso
                            Not String.IsNullOrEmpty(r.Bezeichner) AndAlso
                            r.Bezeichner = Boolean.TrueString Then
                    Try
                        Return Convert.ToDouble(r.Wert.Replace(".", ","))
                    Catch ex As Exception
                        'nichts tun => nächsten Wert versuchen
                    End Try
                End If
            Next
        End If

        Return Double.NaN

    End Function

    ''' <summary>
    ''' Read from the INI on every call, unlike the cached defaults. The result is NaN unless the
    ''' flag is "1" and the value parses; for example "2.000" becomes "2,000", which is 2.0 under a
    ''' comma-decimal culture.
    ''' </summary>
    Public Shared ReadOnly Property GNSS_fixe_Antennenhöhe() As Double
        Get

            Dim Ergebnis As Double
            Ergebnis = Double.NaN

            Try
                If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Antennenhöhe_Fix_JaNein) = "1" Then
                    Return Convert.ToDouble(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Antennenhöhe_Fix_Wert).Replace(".", ","))
                End If
            Catch ex As Exception
                'nichts tun
            End Try

            Return Ergebnis

        End Get
    End Property

    ''' <summary>
    ''' A negative device reading is returned without correction. Otherwise, for example, 350 + 15 =
    ''' 365, which becomes 5. Exactly 360 is kept, and a negative correction can give a negative
    ''' result because only the upper end is wrapped. A non-numeric INI value makes CType throw, and
    ''' there is no Try here.
    ''' </summary>
    Public Shared Function Kompassrichtung() As Integer

        'Richtung auslesen
        Kompassrichtung = Softlock.Geräteinformationen.Kompass_Richtung
        If Kompassrichtung >= 0 Then
            'Korrekturwert addieren
            Kompassrichtung += CType(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Kompasskorrektur), Integer)
            'Eventuell alles über 360 von 360 abziehen
            Do While Kompassrichtung > 360
                Kompassrichtung -= 360
            Loop
        End If

    End Function

#Region "Reg-Funktionen"
    Public Shared Function RegRead_LocalMachine(ByVal Pfad As String,
                                                ByVal Feldname As String,
                                                Optional ByVal DefaultWert As String = "") As String

        ' In VB a Nothing string also equals String.Empty, so a Nothing Pfad returns DefaultWert
        ' as well.
        If Pfad = String.Empty Then
            Return DefaultWert
        End If

        ' OpenSubKey opens read-only and yields Nothing for a missing key, which returns DefaultWert
        ' without creating the key. A missing value returns DefaultWert, and a non-string value is
        ' converted to text by CStr.
        Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Pfad)
            If Key Is Nothing Then Return DefaultWert
            Return CStr(Key.GetValue(Feldname, DefaultWert))
        End Using

    End Function

    Public Shared Sub RegWrite_LocalMachine(ByVal Pfad As String,
                                            ByVal Feldname As String,
                                            ByVal Wert As Object)

        If Pfad = String.Empty Then Exit Sub
        If Wert Is Nothing Then Wert = String.Empty

        ' CreateSubKey creates missing keys along the path. Wert is replaced by an empty string
        ' when Nothing because SetValue does not accept Nothing.
        Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(Pfad)
            Key.SetValue(Feldname, Wert)
        End Using

    End Sub

    Public Shared Sub RegDelete_LocalMachine(ByVal Pfad As String,
                                             Optional ByVal Feldname As String = "")

        If Pfad = String.Empty Then Exit Sub

        'Feldname gefüllt => nur Feldname und Wert löschen
        If Not Feldname = String.Empty Then
            Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(Pfad)
                ' With throwOnMissingValue set to False, a value that is not there is ignored.
                ' CreateSubKey creates the key if it is missing.
                Key.DeleteValue(Feldname, False)
            End Using
            'Feldname leer => Registry-Eintrag und alle untergeordneten Shlüssel/Werte ebenfalls löschen
        Else
            ' Deletes the key and everything below it. There is no Try here, so registry errors
            ' reach the caller.
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(Pfad)
        End If

    End Sub

    Public Shared Function RegRead_CurrentUser(ByVal Pfad As String,
                                               ByVal Feldname As String,
                                               Optional ByVal DefaultWert As String = "") As String

        If Pfad = String.Empty Then
            Return DefaultWert
        End If

        ' Unlike the LocalMachine read, the key is created if missing; DefaultWert is
        ' returned for a missing value.
        Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Pfad)
            ' A Nothing Pfad also returns DefaultWert through the check above.
            Return CStr(Key.GetValue(Feldname, DefaultWert))
        End Using

    End Function

    Public Shared Sub RegWrite_CurrentUser(ByVal Pfad As String,
                                           ByVal Feldname As String,
                                           ByVal Wert As Object)

        If Pfad = String.Empty Then Exit Sub
        If Wert Is Nothing Then Wert = String.Empty

        Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Pfad)
            Key.SetValue(Feldname, Wert)
        End Using

    End Sub

    Public Shared Sub RegDelete_CurrentUser(ByVal Pfad As String,
                                            Optional ByVal Feldname As String = "")

        If Pfad = String.Empty Then Exit Sub

        'Feldname gefüllt => nur Feldname und Wert löschen
        If Not Feldname = String.Empty Then
            ' As in the LocalMachine variant, a missing value is ignored, and the key is created
            ' first if needed.
            Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Pfad)
                Key.DeleteValue(Feldname, False)
            End Using
            'Feldname leer => Registry-Eintrag und alle untergeordneten Shlüssel/Werte ebenfalls löschen
        Else
            ' Removes the whole subkey tree. Exceptions reach the caller.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(Pfad)
        End If

    End Sub

    ''' <summary>
    ''' Puts a fixed application key in front of the caller's subpath. An empty Pfad gives an empty
    ''' string, so the wrappers below return DefaultWert or do nothing instead of acting on the
    ''' application root. A Nothing Pfad throws on .Length.
    ''' </summary>
    Private Shared Function GetRegPfad_GEOINT(ByVal Pfad As String) As String

        If Pfad.Length > 0 Then
            Return "Software\IXRITRA\GEOINT_Mobile\" & Pfad
        Else
            Return String.Empty
        End If

    End Function

    Public Shared Function RegRead_MIDEVO(ByVal Pfad As String,
                                          ByVal Feldname As String,
                                          Optional ByVal DefaultWert As String = "") As String

        ' Every value is read below HKEY_CURRENT_USER under the application key, and a missing key
        ' is created by RegRead_CurrentUser.
        Return RegRead_CurrentUser(GetRegPfad_GEOINT(Pfad), Feldname, DefaultWert)

    End Function

    Public Shared Sub RegWrite_MIDEVO(ByVal Pfad As String,
                                      ByVal Feldname As String,
                                      ByVal Wert As Object)
        RegWrite_CurrentUser(GetRegPfad_GEOINT(Pfad), Feldname, Wert)
    End Sub

    Public Shared Sub RegDelete_GEOINT(ByVal Pfad As String,
                                       Optional ByVal Feldname As String = "")

        ' An empty Feldname deletes the whole subkey tree below the application key path.
        RegDelete_CurrentUser(GetRegPfad_GEOINT(Pfad), Feldname)

    End Sub
#End Region


    Partial Private Class Form_Hardwarekeys_Handler

        ''' <summary>
        ''' WithEvents allows Handles clauses on _frm's events within this class.
        ''' </summary>
        Private WithEvents _frm As Windows.Forms.Form

        Private messageWindow As myMessageWindow

        Public Sub New(ByVal frm As Form)

            _frm = frm

            ' The message window receives this handler instance, and its window handle is
            ' registered for the record hardware key, so key messages arrive at that window.
            messageWindow = New myMessageWindow(Me)
            GEO_mobile.HardwareButtons.RegisterHKeys.RegisterRecordKey(messageWindow.Hwnd)

        End Sub

    End Class

    ''' <summary>
    ''' Declarations of native functions in coredll, the Windows CE system library.
    ''' </summary>
    Friend Class NativeMethods

        Friend Const SW_MINIMIZED As Integer = &H6S
        Friend Const WM_LBUTTONDOWN As Integer = &H201
        Friend Const WM_LBUTTONUP As Integer = &H202

        <DllImport("coredll.dll")>
        Friend Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Integer
        End Function

        Friend Declare Function waveOutSetVolume Lib "coredll.dll" (ByVal DeviceID As IntPtr, ByVal volume As Integer) As Integer

        ''' <summary>
        ''' lpdwVolume is ByRef, so the native call writes the current volume into the caller's
        ''' variable.
        ''' </summary>
        Friend Declare Function waveOutGetVolume Lib "coredll.dll" (ByVal DeviceID As IntPtr, ByRef lpdwVolume As Integer) As Integer

        ''' <summary>
        ''' Declared as a Sub, so the result of the message is discarded.
        ''' </summary>
        <DllImport("coredll")>
        Friend Shared Sub SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wparam As Integer, ByVal lparam As Integer)
        End Sub

    End Class

End Class
