' Shared helpers for a mobile surveying UI: loading transformation sets for GPS, converting
' between geographic and zone-prefixed UTM coordinates, and reading a height value out of a point
' remark. Remark helpers merge remarks from the project database with a cached XML list and
' recognise remark templates built from INI line-start codes. Depending on the template, a remark
' is rewritten, SY is set or a point is picked. The selection helper and the photo helper place a
' control on an overlay form and wait for it in a sleep-and-DoEvents loop. Shared flags set by
' event handlers end that loop, and the result is read from shared fields afterwards.
Option Strict Off
Option Explicit On

Imports System.Math
Imports NorbeTia.Basis
Imports NorbeTia.Formeln
Imports NorbeTia.Schnittstellen
Imports System.IO
Imports System.Data.SqlClient
Imports System.Threading
Imports OpenNETCF.Diagnostics
Imports OpenNETCF.Windows.Forms
Imports System.Media

Imports Datenbank
Imports MideVo_Controls
Imports System.Xml

Imports Resco.MessageBox

Imports TW = NorbeTia.Basis.Transformationswerkzeuge

Partial Public NotInheritable Class Funktionen

#Region "Transformationssätze"

    ''' <summary>
    ''' Shows the set's creation data, number of control points, rotation and scale in a message
    ''' box. An empty name only beeps, and nothing is shown when Laden fails.
    ''' </summary>
    Public Shared Sub Transformationssatz_Info_anzeigen(ByVal Transformationssatz As String)
        If Transformationssatz = String.Empty Then
            Beep()
            Exit Sub
        End If
        Dim TSS As New Transformationssatz
        If TSS.Laden(Transformationssatz) Then
            Dim Meldung As String
            Meldung = "Transformationssatz """ & Transformationssatz & """:" & Environment.NewLine & Environment.NewLine & _
                "Erstellungsdatum: " & TSS.Erstellungsdatum.ToString("dd.MM.yyyy HH:mm") & Environment.NewLine & _
                "Erstellungsprojekt: " & TSS.Erstellungsprojekt & Environment.NewLine & Environment.NewLine & _
                "Anzahl Paßpunkte: " & TSS.Anzahl_Paßpunkte & Environment.NewLine & _
                "Verdrehung: " & TSS.Verdrehung & Environment.NewLine & _
                "Maßstab: " & TSS.Maßstab
            Messagebox_mit_Standardbuttons_anzeigen(Meldung, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End If
    End Sub

    ''' <summary>
    ''' Sets the shared Transformationssatz_für_GPS. It becomes Nothing for an empty name, for the
    ''' Text_kein_Transformationssatz placeholder, or when Laden returns False, so later GPS code
    ''' never keeps a stale set.
    ''' </summary>
    Public Shared Sub Transformationssatz_für_Projekt_initialisieren(ByVal Transformationssatz As String)
        If Transformationssatz <> String.Empty AndAlso Transformationssatz <> Text_kein_Transformationssatz Then
            Dim TSS As New Transformationssatz ' für das Projekt immer mit Höhen
            If TSS.Laden(Transformationssatz) Then
                Transformationssatz_für_GPS = TSS
            Else
                Transformationssatz_für_GPS = Nothing
            End If
        Else
            Transformationssatz_für_GPS = Nothing
        End If
    End Sub

#End Region

#Region "Koordinatentransformationen"

    ''' <summary>
    ''' Koordinatentransformation_Geografisch_UTM
    ''' </summary>
    ''' <param name="latitude">Geografischen Koordinaten - Latitude (Y)</param>
    ''' <param name="longitude">Geografischen Longitude (X)</param>
    ''' <param name="Y">UTM Hochwert</param>
    ''' <param name="X">UTM Rechtswert</param>
    ''' <remarks>
    ''' Die Funktion wurde von GEOmobilFunktionen.Koordinatentransformation_GEOgraf kopiert
    ''' </remarks>
    Public Shared Sub Koordinatentransformation_Geografisch_UTM(ByVal latitude As Double, ByVal longitude As Double, ByRef Y As Double, ByRef X As Double, Optional ByVal runden As Boolean = True)
        ' A zero latitude or longitude is treated as no position: the sub returns without writing
        ' Y or X, so the caller's values stay as they were. The zone comes from the longitude
        ' value, and the transform changes the coordinate in place through the array. The zone is
        ' then added as millions to Y; for example, zone 32 and a computed 5500000.0 give
        ' 37500000.0.
        If latitude = 0 OrElse longitude = 0 Then Exit Sub
        Dim Zone As Integer = AlrinorDBX.UTMZoneErmittelnAusBreite(longitude)
        Dim Koordinate As AlrinorDBX.Koordinate
        Koordinate = New AlrinorDBX.Koordinate
        Koordinate.Y = latitude
        Koordinate.X = longitude
        AlrinorDBX.TransformGEOgrafToUTM(Zone, {Koordinate})
        ' With runden set, both results pass through NorbeTia.Basis.Funktionen.fns. Otherwise the
        ' raw transformed values are returned, with the same zone offset on Y.
        If runden Then
            X = Global.NorbeTia.Basis.Funktionen.fns(Koordinate.X)
            Y = Global.NorbeTia.Basis.Funktionen.fns(Koordinate.Y + Zone * 1000000)
        Else
            X = Koordinate.X
            Y = Koordinate.Y + Zone * 1000000
        End If
    End Sub

    ''' <summary>Koordinatentransformation_UTM_Geografisch
    ''' </summary>
    ''' <param name="Y">UTM Hochwert</param>
    ''' <param name="X">UTM Rechtswert</param>
    ''' <param name="latitude">Geografischen Koordinaten - Latitude (Y)</param>
    ''' <param name="longitude">Geografischen Longitude (X)</param>
    ''' <remarks>
    ''' Die Funktion wurde von GEOmobilFunktionen.Koordinatentransformation_GEOgraf kopiert
    ''' </remarks>
    Public Shared Sub Koordinatentransformation_UTM_Geografisch(ByVal Y As Double, ByVal X As Double, ByRef latitude As Double, ByRef longitude As Double)
        ' Zero input returns without touching latitude or longitude. The zone is read from the
        ' first two characters of Y's text, which matches the zone-times-1000000 prefix that
        ' Koordinatentransformation_Geografisch_UTM adds. For example, 32500000 gives zone 32. The
        ' full Y, prefix included, is then passed to the transform.
        If Y = 0 OrElse X = 0 Then Exit Sub
        Dim Zone As Integer = CInt(Y.ToString.Substring(0, 2))
        Dim Koordinate As AlrinorDBX.Koordinate
        Koordinate = New AlrinorDBX.Koordinate
        Koordinate.Y = Y
        Koordinate.X = X
        AlrinorDBX.TransformUTMToGEOgraf(Zone, {Koordinate})
        latitude = Koordinate.Y
        longitude = Koordinate.X
    End Sub

#End Region

    ''' <summary>
    ''' Ermittelt aus der Bemerkung, falls vorhanden, einen Höhenpunkt. Falls ein alter Punkt vorhanden ist, dann wird hiervon keine neue Höhe gebildet.
    ''' </summary>
    ''' <param name="Bemerkung"></param>
    ''' <returns>Gefundenen Höhenpunkt oder double.minvalue</returns>
    ''' <remarks>
    ''' kleine Funktion aus der Berechnung und ausserhalb des Projektes machbar
    ''' </remarks>
    Public Shared Function HP_aus_Bemerkung(ByVal Bemerkung As String) As Double
        ' Double.MinValue is the "no height" result for Nothing, for text without "hp=", and for
        ' anything that does not parse. Only the first "hp=" is read, and the remark is
        ' lower-cased first, so "HP=" is found as well.
        HP_aus_Bemerkung = Double.MinValue
        Try
            If Bemerkung Is Nothing Then Exit Function

            Bemerkung = Bemerkung.ToLower.Trim()
            If Bemerkung.Length > 3 AndAlso
                Bemerkung.Contains("hp=") Then
                Dim sHP As String = ""
                ' Scanning starts right after "hp=". Digits are collected, the first '.' or ',' is
                ' written as a comma, and '-' is accepted only as the first character. Spaces
                ' before the first digit are skipped, and any other character ends the number. For
                ' example, "punkt hp=12.5 m" collects "12,5" and stops at the space after the 5.
                Dim i As Integer = Bemerkung.IndexOf("hp=") + 3
                Dim Komma_gefunden As Boolean = False
                Dim Ziffer_gefunden As Boolean = False
                For n As Integer = i To Bemerkung.Length - 1
                    Select Case Bemerkung.Substring(n, 1)
                        Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9" ' => Ziffer
                            sHP = sHP & Bemerkung.Substring(n, 1)
                            Ziffer_gefunden = True

                        Case ",", "." 'Komma
                            If Komma_gefunden Then
                                Exit For ' ein zweites Komma soll als Zahlenende eingstuft werden.
                            Else
                                Komma_gefunden = True
                                ' A separator counts as a digit here, so a space after a lone
                                ' comma also ends the number.
                                Ziffer_gefunden = True
                                sHP = sHP & ","
                            End If

                        Case "-" ' negatives Vorzeichen
                            If n <> i Then Exit For ' ein negatives Vorzeichen nur direkt bei der Zahl erlaubt.
                            sHP = sHP & "-"

                        Case " " ' ein Leerzeichen nach der Ziffer soll als Zahlenende eingstuft werden.
                            If Ziffer_gefunden Then Exit For

                        Case "!", """", "#", "$", "%", "&", "'", "(", ")", "*", "+", "/" ' alle weiteren (Sonder-)zeichen sind nicht erlaubt.
                            Exit For
                        Case Else
                            Exit For
                    End Select
                Next
                ' The collected text is converted implicitly to Double. With the comma as
                ' separator, this conversion and the IsNumeric check follow the current culture.
                If IsNumeric(sHP) Then HP_aus_Bemerkung = sHP
            End If
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Fehler bei der Bestimmung eines Höhenpunktes aus der Bemerkung ('" & Bemerkung & "')", False)
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Function

#Region "UserControls global anzeigebar"

#Region "Auswahlhilfe"

    ''' <summary>
    ''' Zeigt die Auswahlhilfe mit der übergebenen Werteliste und Überschrift an.
    ''' </summary>
    ''' <param name="Werte"></param>
    ''' <param name="Überschrift"></param>
    ''' <returns>Auswahl</returns>
    Public Shared Function Auswahlhilfe_anzeigen(ByVal Werte As List(Of String), ByVal Überschrift As String, Optional ByVal Vorwahl As String = Nothing, Optional ByRef OverlayForm As MideVo_Controls.NorbeTia_OverlayForm = Nothing) As String
        ' The selection is reset first so that Escape, a non-OK close or an error all return an
        ' empty string. All dialog state lives in shared fields, so only one selection dialog can
        ' run at a time. A nested call would overwrite these fields.
        _myAuswahlhilfe_getroffene_Auswahl = String.Empty
        Cursor_Waitcursor()
        Application.DoEvents()

        _myAuswahlhilfe = New ctrlAuswahlhilfe

        ' An overlay form passed in by the caller is used instead of a new one, but it is still
        ' closed and disposed at the end of this function.
        If OverlayForm Is Nothing Then
            _myAuswahlhilfe_OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm
        Else
            _myAuswahlhilfe_OverlayForm = OverlayForm
        End If
        _myAuswahlhilfe_OverlayForm.KeyPreview = True
        _myAuswahlhilfe_OverlayForm_abgebrochen = False

        _myAuswahlhilfe.Location = zentrierte_Location_für_Control(_myAuswahlhilfe, _myAuswahlhilfe_OverlayForm)
        _myAuswahlhilfe_OverlayForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        _myAuswahlhilfe_OverlayForm.Controls.Add(_myAuswahlhilfe)
        Try
            _myAuswahlhilfe.init_eigene_Werteliste(_myAuswahlhilfe_OverlayForm, Werte, Vorwahl, Überschrift, False, Nothing, Nothing, Nothing, "", "", "", "")
            ' If the control is wider than the overlay, it is centred again with Nothing as the
            ' reference instead of the overlay.
            If _myAuswahlhilfe.Width > _myAuswahlhilfe_OverlayForm.Width Then
                _myAuswahlhilfe.Location = zentrierte_Location_für_Control(_myAuswahlhilfe, Nothing)
            End If
            _myAuswahlhilfe.Show()
            _myAuswahlhilfe_OverlayForm.Show()
            Cursor_Default()
            _myAuswahlhilfe.SmartGrid1.Focus()
            Application.DoEvents()
            Aktiviere_MDI_Hauptfenster_x86()

            ' This is a modal wait without ShowDialog. The loop keeps messages flowing every
            ' UserControls_Update_Intervall_ms. It ends when _myAuswahlhilfe_Fenster_geschlossen
            ' clears the flag or when the Escape handler sets
            ' _myAuswahlhilfe_OverlayForm_abgebrochen.
            _myAuswahlhilfe_wird_angezeigt = True
            While _myAuswahlhilfe_wird_angezeigt
                Thread.Sleep(UserControls_Update_Intervall_ms)
                Application.DoEvents()
                If _myAuswahlhilfe_OverlayForm_abgebrochen Then Exit While
            End While
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Anzeige der Auswahlliste!")
        End Try

        ' Close errors are swallowed so that Dispose always runs. The final DoEvents lets the
        ' closed overlay repaint away before the result is returned.
        If Not _myAuswahlhilfe_OverlayForm Is Nothing Then
            Try
                _myAuswahlhilfe_OverlayForm.Close()
            Catch
            End Try
            _myAuswahlhilfe_OverlayForm.Dispose()
        End If
        Application.DoEvents()
        Return _myAuswahlhilfe_getroffene_Auswahl
    End Function

    Private Shared Sub _myAuswahlhilfe_OverlayForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _myAuswahlhilfe_OverlayForm.KeyPress
        ' KeyPreview on the overlay lets this handler see Escape before the hosted control does.
        ' Setting the flag ends the wait loop with the selection still empty.
        If e.KeyChar = ChrW(Keys.Escape) Then ' Bei Escape soll die Funktion beendet werden.
            e.Handled = True
            _myAuswahlhilfe_OverlayForm_abgebrochen = True
        End If
    End Sub

    Private Shared Sub _myAuswahlhilfe_Fenster_geschlossen() Handles _myAuswahlhilfe.Fenster_geschlossen
        ' Only an OK result stores the chosen name. Any other close just ends the loop, and the
        ' caller gets an empty string.
        If _myAuswahlhilfe.DialogResult = Windows.Forms.DialogResult.OK Then _myAuswahlhilfe_getroffene_Auswahl = _myAuswahlhilfe.Gewählte_Bezeichnung
        _myAuswahlhilfe_wird_angezeigt = False
    End Sub

    ''' <summary>
    ''' Linienart_auswählen
    ''' </summary>
    ''' <returns>Name der gewählten Linienart</returns>
    ''' <remarks>Angezeigt werden die sichtbaren Einträge aus Linienarten_G8L.
    ''' </remarks>
    Public Shared Function Linienart_auswählen(Optional ByVal Überschrift As String = "Linienart auswählen", Optional ByVal Vorwahl As String = Nothing, Optional ByRef OverlayForm As MideVo_Controls.NorbeTia_OverlayForm = Nothing) As String
        Dim Auswahl As String = String.Empty
        Try
            Dim liste As New List(Of String)
            ' Only entries marked NorbeTia_sichtbar are offered. Any error returns an empty
            ' string.
            For Each item As Linienart_G8L In Linienarten_G8L
                If item.NorbeTia_sichtbar Then liste.Add(item.Name)
            Next
            Auswahl = Auswahlhilfe_anzeigen(liste, Überschrift, Vorwahl, OverlayForm)
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler im Linienartendialog aufgetreten!")
        End Try
        Return Auswahl
    End Function

#End Region

#Region "Fotodialog"

    ''' <summary>
    ''' The caller's list is the default result. It is returned unchanged when the dialog raises an
    ''' error before the loop finishes. Otherwise Foto_Dateinamen_nach_Dialog is returned, also
    ''' after Escape or a cancel in the control. Unlike the selection dialog, a new overlay is
    ''' always created here.
    ''' </summary>
    Public Shared Function Fotodialog_anzeigen(ByVal Foto_Dateinamen As List(Of String), ByVal PNR As String, Optional ByVal nur_Anzeige As Boolean = False, Optional ByVal Kamera_App_direkt_starten As Boolean = False) As List(Of String)
        Fotodialog_anzeigen = Foto_Dateinamen

        Cursor_Waitcursor()
        Application.DoEvents()
        _myFotodialog = New ctrlFotos
        _myFotodialog_OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm
        _myFotodialog_OverlayForm.KeyPreview = True
        _myFotodialog_OverlayForm_abgebrochen = False

        _myFotodialog.Location = zentrierte_Location_für_Control(_myFotodialog, _myFotodialog_OverlayForm)
        _myFotodialog_OverlayForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        _myFotodialog_OverlayForm.Controls.Add(_myFotodialog)
        Try
            _myFotodialog.Init(Foto_Dateinamen, PNR, nur_Anzeige, Kamera_App_direkt_starten)
            If _myFotodialog.Width > _myFotodialog_OverlayForm.Width Then
                _myFotodialog.Location = zentrierte_Location_für_Control(_myFotodialog, Nothing)
            End If
            _myFotodialog.Show()
            _myFotodialog_OverlayForm.Show()
            Cursor_Default()
            _myFotodialog.Grid_Fotos.Focus()
            Application.DoEvents()
            Aktiviere_MDI_Hauptfenster_x86()

            ' The wait loop ends when _myFotodialog_wird_angezeigt is cleared, when Escape sets
            ' the overlay flag, or when the control reports ist_Abgebrochen.
            _myFotodialog_wird_angezeigt = True
            While _myFotodialog_wird_angezeigt
                Thread.Sleep(UserControls_Update_Intervall_ms)
                Application.DoEvents()
                If _myFotodialog_OverlayForm_abgebrochen Then Exit While
                If _myFotodialog.ist_Abgebrochen Then Exit While
            End While
            Fotodialog_anzeigen = _myFotodialog.Foto_Dateinamen_nach_Dialog
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Anzeige des Foto-Dialogs!")
        End Try

        If Not _myFotodialog_OverlayForm Is Nothing Then
            Try
                _myFotodialog_OverlayForm.Close()
            Catch
            End Try
            _myFotodialog_OverlayForm.Dispose()
        End If
        Application.DoEvents()
    End Function

    Private Shared Sub _myFotodialog_OverlayForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _myFotodialog_OverlayForm.KeyPress
        ' Escape on the overlay only stops the wait loop. The file list is still read from the
        ' control afterwards.
        If e.KeyChar = ChrW(Keys.Escape) Then ' Bei Escape soll die Funktion beendet werden.
            e.Handled = True
            _myFotodialog_OverlayForm_abgebrochen = True
        End If
    End Sub

#End Region

#End Region ' UserControls global nutzbar

#Region "Simuliertes OnClick"

    ' Diese Prozedur wird benötigt, da es in WindowsCE nicht möglich ist, ein Click ohne direkt auf einem Button zu sein nachzustellen.
    ' In der CF3 geht dies etwas besser, jedoch kann Click nur ausgelöst werden, wenn der Control auch den Fokus hat!
    ' Als Lösung muss ein eigener Click nachgestellt werden.

    Public Shared Sub PerformClick(ByVal control As Control)
        ' A native left-button down is sent and the control is repainted. After a 100 ms pause the
        ' matching button up is sent, which makes the control see a complete click without having
        ' focus. The shared flag stays set for the whole sequence, so handlers can use
        ' PerformClick_wird_durchgeführt to tell this click from a real one.
        _PerformClick_wird_durchgeführt = True
        Const WM_LBUTTONDOWN As Int32 = &H201
        Const WM_LBUTTONUP As Int32 = &H202
        NativeMethods.SendMessage(control.Handle, WM_LBUTTONDOWN, 0, 0)
        control.Update()
        System.Threading.Thread.Sleep(100)
        NativeMethods.SendMessage(control.Handle, WM_LBUTTONUP, 0, 0)
        _PerformClick_wird_durchgeführt = False
    End Sub
    ''' <summary>
    ''' Reports whether PerformClick is between sending the button down and the button up.
    ''' </summary>
    Public Shared ReadOnly Property PerformClick_wird_durchgeführt() As Boolean
        Get
            PerformClick_wird_durchgeführt = _PerformClick_wird_durchgeführt
        End Get
    End Property

#End Region

#Region "Funktionen zur Schnittstelle"

    ''' <summary>Bemerkungen_für_Auswahlhilfe_ermitteln fügt die in der XML-Datei gelisteten Bemerkungen zu den im Projekt vorkommenden hinzu.</summary>
    Public Shared Function Bemerkungen_für_Auswahlhilfe_ermitteln() As List(Of String)
        ' Project remarks come first, in database order, followed by XML remarks that are not yet
        ' present. Matching ignores case and surrounding spaces. The inner loop also scans entries
        ' already appended, so a remark listed twice in the XML is added only once. The cached XML
        ' list is only read and never changed here.
        Dim ausProjekt As List(Of String) = Bemerkungen_im_Projekt_ermitteln()
        Bemerkungen_für_Auswahlhilfe_ermitteln = Bemerkungen_aus_XML()

        Dim i, j As Integer
        Dim Bemerkung_xml_vorhanden_im_Projekt As Boolean
        ' Schauen, welche Bemerkungen aus der Liste momentan im Projekt fehlen.
        For i = 0 To Bemerkungen_für_Auswahlhilfe_ermitteln.Count - 1
            Bemerkung_xml_vorhanden_im_Projekt = False
            For j = 0 To ausProjekt.Count - 1
                If Bemerkungen_für_Auswahlhilfe_ermitteln(i).ToLower.Trim = ausProjekt(j).ToLower.Trim Then
                    Bemerkung_xml_vorhanden_im_Projekt = True
                    Exit For
                End If
            Next
            If Not Bemerkung_xml_vorhanden_im_Projekt Then ausProjekt.Add(Bemerkungen_für_Auswahlhilfe_ermitteln(i)) ' Bemerkung hinzufügen, wenn sie nicht vorhanden ist
        Next
        Return ausProjekt
    End Function

    ''' <summary>Bemerkungen_im_Projekt_ermitteln ermittelt die vorhandenen Bemerkungen aus der Projektdatenbank</summary>
    Public Shared Function Bemerkungen_im_Projekt_ermitteln() As List(Of String)
        ' Any database error, for example a locked project file, returns an empty list without a
        ' message. The selection dialog then still gets the XML remarks.
        Dim Bemerkungen As New List(Of String)
        Try
            Bemerkungen = Globale_Objekte.SQL_Datenbankzugriff.getBemerkungen(10)
        Catch ex As Exception
            ' Diese Fehlermeldungen nicht in einem Meldungsfenster zeigen. Das passiert sonst bei jedem vorgang mit der auswahlhilfe und kann sehr störend sein als Benutzer, z.B. wenn hier einmal die Projektdatei gelockt ist.
            If Debugger.IsAttached Then Debugger.Break()
        End Try
        Return Bemerkungen
    End Function


    ''' <summary>
    ''' The list is built once and cached in _Bemerkungen_aus_XML. A missing or unreadable file
    ''' leaves an empty cached list, and loading is not tried again while the process runs. Setting
    ''' XmlResolver to Nothing stops external resources from being resolved during Load.
    ''' </summary>
    Public Shared Function Bemerkungen_aus_XML() As List(Of String)
        If _Bemerkungen_aus_XML Is Nothing Then
            _Bemerkungen_aus_XML = New List(Of String)
            Try
                Dim BemerkungenPfad As String = System.IO.Path.Combine(ParameterPfad, "Bemerkungen.xml")

                Dim xmlDoc As XmlDocument = New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(BemerkungenPfad)
                ' Only the first child's name is checked on each level. A top-level element whose
                ' first child is "Bemerkung" is walked, and each child whose first child is "Wert"
                ' adds that element's text. For example,
                ' <Bemerkungen><Bemerkung><Wert>Zaun</Wert></Bemerkung></Bemerkungen> adds "Zaun".
                For Each ChildNode As XmlNode In xmlDoc.ChildNodes ' Bemerkungen
                    If ChildNode.HasChildNodes AndAlso ChildNode.FirstChild.Name = "Bemerkung" Then
                        For Each Bemerkungszweig As XmlNode In ChildNode.ChildNodes ' Bemerkung
                            If Bemerkungszweig.HasChildNodes AndAlso Bemerkungszweig.FirstChild.Name = "Wert" Then
                                _Bemerkungen_aus_XML.Add(Bemerkungszweig.FirstChild.InnerText)
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                If Debugger.IsAttached Then Debugger.Break()
            End Try
        End If
        Return _Bemerkungen_aus_XML
    End Function

    Public Shared Function Bemerkung_ist_AUTOGRAF_Vorlage(ByVal Bemerkung As String) As Boolean
        ' Nothing, or text that is empty after trimming and removing brackets, returns False. A
        ' remark is a template only if it equals a template or starts with one followed by a space
        ' or "=". For example, "[NL12=Zaun]" becomes "nl12=zaun" and matches "NL12", while "nlx"
        ' matches neither "NL" nor "NL12".
        If Bemerkung Is Nothing Then Exit Function
        Bemerkung = Bemerkung.ToLower.Trim.Replace("[", String.Empty).Replace("]", String.Empty)
        If Bemerkung = String.Empty Then Exit Function ' Leere Bemerkung ist keine Vorlage

        For i As Integer = 0 To Bemerkung_AUTOGRAF_Vorlagen().Count - 1
            Dim t As String = Bemerkung_AUTOGRAF_Vorlagen()(i).ToLower.Trim
            If Bemerkung.Contains(t) Then
                If Bemerkung = t Then
                    Return True
                ElseIf Bemerkung.StartsWith(t & " ") OrElse Bemerkung.StartsWith(t & "=") Then
                    Return True
                End If
            End If
        Next
    End Function

    Private Shared Function Bemerkung_AUTOGRAF_Vorlagen() As List(Of String)
        ' Built once from the INI line-start code mapping and cached, so INI changes made later
        ' are not seen. Codes are trimmed and upper-cased, blank codes are skipped, and "NL" is
        ' added in front when missing, so " 12 " becomes "NL12". The fixed templates NL, EP, ANP
        ' and ABP are always appended.
        If _Bemerkung_AUTOGRAF_Vorlagen Is Nothing Then
            _Bemerkung_AUTOGRAF_Vorlagen = New List(Of String)
            For Each item As GEOINT_INI.cLinienstartcode_Linienart_Zuordnung In GEOINT_INI.Linienstartcode_Linienart_Zuordnung
                Dim Code As String = item.Startcode.Trim.ToUpper
                If Code = String.Empty Then Continue For
                If Code.StartsWith("NL") Then
                    _Bemerkung_AUTOGRAF_Vorlagen.Add(Code)
                Else
                    _Bemerkung_AUTOGRAF_Vorlagen.Add("NL" & Code)
                End If
            Next
            _Bemerkung_AUTOGRAF_Vorlagen.Add("NL")
            _Bemerkung_AUTOGRAF_Vorlagen.Add("EP")
            _Bemerkung_AUTOGRAF_Vorlagen.Add("ANP")
            _Bemerkung_AUTOGRAF_Vorlagen.Add("ABP")
        End If
        Return _Bemerkung_AUTOGRAF_Vorlagen
    End Function

    Public Shared Sub Bemerkung_AUTOGRAF_Vorlage_prüfen_und_ggf_ausführen(ByRef Bemerkung As String, ByRef SY As String)
        ' The checks run in a fixed order: NL first, then EP, then ANP or ABP, each tested on the
        ' upper-cased remark. The first match decides how the remark is rewritten.
        If Not Bemerkung_ist_AUTOGRAF_Vorlage(Bemerkung) Then Exit Sub
        Dim B As String = Bemerkung.ToUpper
        If B.Contains("NL") Then
            ' nur den Linienartencode vor dem "=" aus der Bemerkung verwenden
            If B.Contains("=") Then
                ' Brackets are removed before the code is taken. For example,
                ' "[NL12=abc]" becomes "NL12".
                Dim Code As String = Bemerkung.Replace("[", "").Replace("]", "")
                ' Only the code before the "=" is kept, without brackets and in the case it was
                ' typed. For example, "[nl12=Zaun]" becomes "nl12". SY is then set from the
                ' AUTOGRAF_SY_81 INI value.
                Bemerkung = Code.Substring(0, Code.IndexOf("=")).Trim
            Else
                Bemerkung = Bemerkung.Replace("[", "").Replace("]", "").Trim
            End If

            SY = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.AUTOGRAF_SY_81)
            Exit Sub
        End If
        If B.Contains("EP") Then
            ' Bemerkung  auf nur "EP" setzen
            Bemerkung = "EP"
            Exit Sub
        End If
        If B.Contains("ANP") OrElse B.Contains("ABP") Then
            ' Punktauswahl zum Auswählen des Punktes anzeigen.
            Dim Vorwahl As String
            If B.Contains("ANP") Then
                Vorwahl = "ANP"
            Else
                Vorwahl = "ABP"
            End If
            ' The prefix is removed and the rest is used as a preselected point number only if it
            ' is numeric and the point exists. For example, "ANP 105" preselects 105. The picked
            ' point then gives "ANP" plus its point number with no space between them. If no
            ' single point is picked, the remark is cleared.
            Dim PNR_Vorwahl As String = B.Replace(Vorwahl, String.Empty).Trim
            If Not IsNumeric(PNR_Vorwahl) OrElse Ermittle_Punkt_zu_PNR(PNR_Vorwahl, -1) Is Nothing Then
                PNR_Vorwahl = String.Empty
            End If
            Dim Punkte As List(Of frmPunktmatrix.Gewählter_Punkt) = Punkte_aus_Grafik_wählen(1, {Vorwahl}, False, False, PNR_Vorwahl)
            If Punkte.Count = 1 AndAlso Not Punkte(0) Is Nothing AndAlso Not Punkte(0).Punkt Is Nothing Then
                Bemerkung = Vorwahl & Punkte(0).Punkt.Punktnummer
            Else
                Bemerkung = String.Empty
            End If
        End If
    End Sub

    Public Shared Function Punkte_aus_Grafik_wählen(Optional ByVal Anzahl As Integer = 1, Optional ByVal Hinzu_Button_Text() As String = Nothing, Optional ByVal Linien_ziehen As Boolean = False, Optional ByVal beliebige_Anzahl_bis_zum_Maximum As Boolean = False, Optional ByVal PNR_Vorwahl As String = Nothing) As List(Of frmPunktmatrix.Gewählter_Punkt)

        Try
            ' Form_Dispose_x86 has an empty body, so an existing myfrmPunktmatrix is kept and
            ' reused. A new form is created only when none exists, and ReInit resets it for this
            ' selection.
            Form_Dispose_x86(myfrmPunktmatrix)
            If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
            myfrmPunktmatrix.ReInit(Punkte, Anzahl, True, Linien_ziehen, beliebige_Anzahl_bis_zum_Maximum, Hinzu_Button_Text, 0, Berechnung.Typdefinitionen.Dateibeginn) ' 0 = Anzahl Nachkommastellen
            If Not PNR_Vorwahl Is Nothing AndAlso PNR_Vorwahl.Trim <> String.Empty Then myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(PNR_Vorwahl)
            myfrmPunktmatrix.ShowDialog()
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Punktauswahl!")
        End Try
        ' The selection is read from the form after ShowDialog returns, and also after an error
        ' has been shown.
        Return myfrmPunktmatrix.Punktwahl_Gewählte_Punkte

    End Function

#End Region

#Region "Logdatei Projekt"

    Private Shared ReadOnly Property Projekt_Logdatei_Pfad() As String
        Get
            ' The log file is named after the project and lies in DatenPfad.
            Return Path.Combine(DatenPfad, Projektname & ".log")
        End Get
    End Property

    ''' <summary>
    ''' Both overloads write to the same project log with the same date mode,
    ''' Datum_einmalig_nur_bei_erstem_Aufruf.
    ''' </summary>
    Public Shared Sub Projekt_Logdatei_Eintrag(ByVal Text As String)
        ' Daten hinzufügen
        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(Projekt_Logdatei_Pfad, Text, Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.Datum_einmalig_nur_bei_erstem_Aufruf)
    End Sub
    Public Shared Sub Projekt_Logdatei_Eintrag(ByVal Text As List(Of String))
        ' Daten hinzufügen
        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(Projekt_Logdatei_Pfad, Text, Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.Datum_einmalig_nur_bei_erstem_Aufruf)
    End Sub


#End Region


    ''' <summary>
    ''' The body is empty, so a call leaves frm and its reference unchanged. Callers such as
    ''' Punkte_aus_Grafik_wählen depend on this to reuse their form.
    ''' </summary>
    Public Shared Sub Form_Dispose_x86(ByRef frm As Form)
    End Sub


End Class
