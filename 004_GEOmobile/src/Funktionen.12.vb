' Shared helpers for the mobile screens and their point and area data. They label point-number
' fields with coordinates or point attributes, apply a date passed in a temporary file, and run a
' single on-screen keyboard dialog. They also find enclosing overlay forms and detail views, build
' rotated fonts, expand arc markers in area outlines into points, manage optional control codes in
' comboboxes, report differences between a control measurement and stored positions, and list
' transformation files. The keyboard form and its open flag are shared across calls and make the
' keyboard non-reentrant; the cached screen orientation feeds the wording of the transformation
' list. Rechenparameter.QStr is changed only temporarily while area arcs are computed, and it
' scales the distances reported for control points; several methods catch their own exceptions and
' log them, show them or break into an attached debugger instead of passing them on.
Imports System.IO
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Formeln
Imports NorbeTia.Schnittstellen
Imports Resco.Controls.AdvancedList

Imports Resco.Controls.DetailView
Imports Resco.Controls.CommonControls
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Collections.Generic
Imports System.Windows.Forms

Imports Microsoft.WindowsCE.Forms

Partial Public NotInheritable Class Funktionen

#Region "Other"


#Region "PNR-Eingabefeld Punktinfo"


    ''' <summary>
    ''' Fills one of the two info labels beside a point-number field from the position L: the
    ''' configured info type pairs two kinds of value, and InfoNummer_0_oder_1 False picks the first
    ''' while True picks the second. Nothing happens if InfoHeader or L is Nothing, and any
    ''' exception is swallowed after a debugger break, so the label may be left partly updated.
    ''' </summary>
    Public Shared Sub PNR_Eingabefeld_PunktInfo(ByRef InfoHeader As Resco.Controls.DetailView.Item, _
                                                ByVal InfoNummer_0_oder_1 As Boolean, _
                                                ByVal Maximale_Anzahl_Zeichen As Integer, _
                                                ByVal L As Lage)
        Try
            If InfoHeader IsNot Nothing AndAlso L IsNot Nothing Then

                ' Both flags stay True for coordinates, GST and DES, so those labels are cut to
                ' Maximale_Anzahl_Zeichen keeping their end; OA and ABM clear both and are never
                ' cut.
                Dim Ende_behalten As Boolean = True
                Dim Länge_begrenzen As Boolean = True
                Dim Info As String = String.Empty

                ' Maps the configured pair to two codes; any type not listed falls back to the
                ' coordinate pair, Y for the first label and X for the second.
                Select Case PNR_Eingabefeld_PunktInfo_Typ_interpretiert
                    Case ePNR_Eingabefeld_PunktInfo_Typ.GST_OA
                        Info = If(Not InfoNummer_0_oder_1, "GST", "OA")

                    Case ePNR_Eingabefeld_PunktInfo_Typ.DES_OA
                        Info = If(Not InfoNummer_0_oder_1, "DES", "OA")

                    Case ePNR_Eingabefeld_PunktInfo_Typ.ABM_OA
                        Info = If(Not InfoNummer_0_oder_1, "ABM", "OA")

                    Case ePNR_Eingabefeld_PunktInfo_Typ.ABM_GST
                        Info = If(Not InfoNummer_0_oder_1, "ABM", "GST")

                    Case Else
                        Info = If(Not InfoNummer_0_oder_1, "Y", "X")
                End Select

                Select Case Info
                    Case "Y"
                        InfoHeader.LabelAlignment = HorizontalAlignment.Left
                        ' Coordinates get three decimals and a fore colour for old or new
                        ' position, chosen by ist_Alt_Lage.
                        InfoHeader.Label = L.Y.ToString("0.000")
                        InfoHeader.LabelForeColor = If(L.ist_Alt_Lage, Farbe_Koordinaten_ALT, Farbe_Koordinaten_NEU)
                        InfoHeader.LabelBackColor = Color.Transparent

                    Case "X"
                        InfoHeader.LabelAlignment = HorizontalAlignment.Left
                        InfoHeader.Label = L.X.ToString("0.000")
                        InfoHeader.LabelForeColor = If(L.ist_Alt_Lage, Farbe_Koordinaten_ALT, Farbe_Koordinaten_NEU)
                        InfoHeader.LabelBackColor = Color.Transparent

                    Case "GST"
                        InfoHeader.LabelAlignment = HorizontalAlignment.Center
                        ' A missing accuracy level is replaced by an empty string in L itself, so
                        ' Farbe_zu_GST and the length check below never see Nothing.
                        If L.ALKIS_Genauigkeitsstufe Is Nothing Then
                            L.ALKIS_Genauigkeitsstufe = ""
                        End If
                        InfoHeader.Label = L.ALKIS_Genauigkeitsstufe
                        InfoHeader.LabelForeColor = Color.Black

                        ' An empty Color from Farbe_zu_GST means no colour belongs to that level,
                        ' so the background is reset to transparent instead of keeping the colour
                        ' of a previously shown point.
                        Dim Farbe_GST As Color = Farbe_zu_GST(L.ALKIS_Genauigkeitsstufe)
                        If Not Farbe_GST.IsEmpty Then
                            InfoHeader.LabelBackColor = Farbe_GST
                        Else
                            InfoHeader.LabelBackColor = Color.Transparent
                        End If

                    Case "DES"
                        InfoHeader.LabelAlignment = HorizontalAlignment.Center
                        If L.ALKIS_Description Is Nothing Then
                            L.ALKIS_Description = ""
                        End If
                        InfoHeader.Label = L.ALKIS_Description
                        InfoHeader.LabelForeColor = Color.Black

                        ' Same rule as for GST: an empty colour gives a transparent background,
                        ' and a missing description is written back into L as an empty string.
                        Dim Farbe_DES As Color = Farbe_zu_DES(L.ALKIS_Description)
                        If Not Farbe_DES.IsEmpty Then
                            InfoHeader.LabelBackColor = Farbe_DES
                        Else
                            InfoHeader.LabelBackColor = Color.Transparent
                        End If

                    Case "OA"
                        InfoHeader.TextAlign = HorizontalAlignment.Left
                        ' Object type and marking are read from the Punkt, not the Lage, so the
                        ' point is looked up by L.Punkt_ID; if none is found the label is blanked.
                        Dim Punkt_OA As Punkt = Ermittle_Punkt_zu_PunktID(L.Punkt_ID)
                        If Punkt_OA IsNot Nothing Then
                            If Punkt_OA.ALKIS_Objektart Is Nothing Then
                                Punkt_OA.ALKIS_Objektart = ""
                            End If
                            ' The stored object type is turned into a combobox index and the label
                            ' shows the entry at that index in the object type list, the same text
                            ' the user would see in that combobox.
                            InfoHeader.Label = Combobox_Liste_OA_Objektarten()(Objektart_ComboboxIndex_zu_OA(Punkt_OA.ALKIS_Objektart))
                        Else
                            InfoHeader.Label = ""
                        End If
                        InfoHeader.LabelForeColor = Color.Black
                        ' OA and ABM texts are shown in full, without truncation.
                        Ende_behalten = False
                        Länge_begrenzen = False

                    Case "ABM"
                        InfoHeader.TextAlign = HorizontalAlignment.Center
                        Dim Punkt_ABM As Punkt = Ermittle_Punkt_zu_PunktID(L.Punkt_ID)
                        If Punkt_ABM IsNot Nothing Then
                            If Punkt_ABM.ALKIS_Abmarkung Is Nothing Then
                                Punkt_ABM.ALKIS_Abmarkung = ""
                            End If
                            InfoHeader.Label = Punkt_ABM.ALKIS_Abmarkung
                        Else
                            InfoHeader.Label = ""
                        End If
                        InfoHeader.LabelForeColor = Color.Black
                        Ende_behalten = False
                        Länge_begrenzen = False
                End Select

                'Länge begrenzen
                If Länge_begrenzen AndAlso InfoHeader.Label.Length > Maximale_Anzahl_Zeichen Then
                    ' Keeping the end matters for coordinates: with 8 characters allowed,
                    ' 5432109.876 becomes 2109.876, so the decimals survive; the other branch
                    ' keeps the start instead.
                    If Ende_behalten Then
                        InfoHeader.Label = InfoHeader.Label.Substring(InfoHeader.Label.Length - Maximale_Anzahl_Zeichen)
                    Else
                        InfoHeader.Label = InfoHeader.Label.Substring(0, Maximale_Anzahl_Zeichen)
                    End If
                End If

            End If

        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub


#End Region


#Region "Importieren und Exportieren"


    ''' <summary>
    ''' Applies a date handed over through the file dat.tmp in the program folder: the file's whole
    ''' text is parsed as a date and assigned to Today when it differs, then the file is deleted so
    ''' the date is applied only once. Without the file nothing happens.
    ''' </summary>
    Public Shared Sub Datum_aktualisieren_ImEx()

        Dim Test_pfad As String = Path.Combine(ProgrammPfad, "dat.tmp")
        If Not File.Exists(Test_pfad) Then
            Exit Sub
        End If

        Dim Datum_Text As String = ""
        Try
            ' Reads with Encoding.Default and byte-order-mark detection; a read error leaves
            ' Datum_Text empty, which then fails to parse below.
            Using Reader As New StreamReader(Test_pfad, Encoding.Default, True)
                Datum_Text = Reader.ReadToEnd()
            End Using

        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try

        Try
            Dim Newdate_cleardate As DateTime
            ' Convert.ToDateTime parses with the current culture; text it cannot parse throws and
            ' is caught, leaving Today unchanged.
            Newdate_cleardate = Convert.ToDateTime(Datum_Text)
            If Newdate_cleardate <> Today Then
                Today = Newdate_cleardate
            End If

        Catch ex As Exception
            ' does not matter
            If Debugger.IsAttached Then Debugger.Break()
        End Try

        ' The file is deleted whether or not the date could be read or parsed.
        File.Delete(Test_pfad)
    End Sub


#End Region


#Region "Bildschirmtastatur"


    ''' <summary>
    ''' True only while Bildschirmtastatur_anzeigen has its dialog open; the flag is reset after the
    ''' dialog closes, also after an error.
    ''' </summary>
    Public Shared ReadOnly Property Bildschirmtastatur_wird_angezeigt() As Boolean
        Get
            Return _Bildschirmtastatur_wird_angezeigt
        End Get
    End Property


    ''' <summary>
    ''' Creates the keyboard form once and keeps it in _frm_Bildschirmtastatur; later calls reuse
    ''' the same instance, which Init reconfigures on every display.
    ''' </summary>
    Public Shared Sub Bildschirmtastatur_Instanz_erstellen()

        'Instanz erstellen
        If _frm_Bildschirmtastatur Is Nothing Then
            _frm_Bildschirmtastatur = New frmTastatur
        End If
    End Sub
    ''' <summary>
    ''' Shows the on-screen keyboard modally and returns the entered value, or the default on
    ''' cancel. The ByRef flags report cancel and, for point-number fields, whether plus or minus
    ''' was pressed; each is written only on the paths that set it.
    ''' </summary>
    Public Shared Function Bildschirmtastatur_anzeigen(Optional ByVal Titel As String = "", _
                                                       Optional ByVal Vorbelegung As Object = Nothing, _
                                                       Optional ByVal nur_numerisch As Boolean = False, Optional ByVal Decimalplaces As Integer = Nothing, _
                                                       Optional ByVal DisplayFormat As String = "{0}", _
                                                       Optional ByVal ist_PNR_Feld As Boolean = False, _
                                                       Optional ByRef ist_abgebrochen As Boolean = False, _
                                                       Optional ByRef PNR_Feld_PLUS_gedrückt As Boolean = False, _
                                                       Optional ByRef PNR_Feld_MINUS_gedrückt As Boolean = False) As Object


        'Prüfe ob Bildschirmtastatur schon aktiv ist!
        If _Bildschirmtastatur_wird_angezeigt Then
            ' Re-entry guard: a second call while the keyboard is open returns Nothing and reports
            ' a cancel instead of opening another dialog on the shared form.
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            ist_abgebrochen = True
            Return Nothing
        End If


        Dim Ausgang As Object

        ' Numeric mode turns a missing or empty default into 0 so the keyboard gets a number; text
        ' mode only replaces Nothing with an empty string. Ausgang starts as 0 or empty text and
        ' stays so if the dialog fails.
        If nur_numerisch Then
            Ausgang = 0

            If Vorbelegung Is Nothing OrElse (TypeOf Vorbelegung Is String AndAlso CStr(Vorbelegung) = "") Then
                Vorbelegung = 0
            End If

        Else
            Ausgang = ""

            If Vorbelegung Is Nothing Then
                Vorbelegung = ""
            End If
        End If


        ' The flag is set before the form is created and shown, and cleared only after the Try
        ' block, so an exception in Init or ShowDialog still releases the guard.
        Try

            'Bildschirmtastatur wird angezeigt
            _Bildschirmtastatur_wird_angezeigt = True

            'Instanz (neu) erstellen
            Bildschirmtastatur_Instanz_erstellen()

            'Einstellen
            _frm_Bildschirmtastatur.Init(Titel, Vorbelegung, nur_numerisch, Decimalplaces, DisplayFormat, ist_PNR_Feld)

            'Im Vordergrund
            _frm_Bildschirmtastatur.TopMost = True
            ' TopMost and BringToFront place the keyboard above other windows before it is shown
            ' modally.
            _frm_Bildschirmtastatur.BringToFront()


            If _frm_Bildschirmtastatur.ShowDialog() = DialogResult.OK Then

                'Ok gedrückt
                Ausgang = _frm_Bildschirmtastatur.get_Eingabe()

                'Ist PNR-Feld und +/- wurde gedrückt
                PNR_Feld_PLUS_gedrückt = _frm_Bildschirmtastatur.PNR_PLUS_gedrückt
                ' The plus and minus flags are read only after OK; on cancel they keep the values
                ' the caller passed.
                PNR_Feld_MINUS_gedrückt = _frm_Bildschirmtastatur.PNR_MINUS_gedrückt

                ist_abgebrochen = False
            Else

                'Abbrechen gedrückt
                Ausgang = Vorbelegung
                ' Cancel returns the normalised default, so a numeric caller gets 0 rather than
                ' Nothing or an empty string.
                ist_abgebrochen = True
            End If


        Catch ex As Exception
            ' After an error the result stays at its initial 0 or empty text and ist_abgebrochen
            ' keeps the value the caller passed.
            Fehlerdialog(ex, "Fehler bei der Anzeige der Bildschirmtastatur!")

        End Try

        'Bildschirmtastatur ist nichtmehr aktiv
        _Bildschirmtastatur_wird_angezeigt = False

        ' DoEvents lets pending messages, such as repaints of the area the dialog covered, run
        ' before the caller continues.
        Application.DoEvents()

        Return Ausgang


    End Function


#End Region


#Region "Infocontrols in Detailfeldern"


    ''' <summary>
    ''' Returns the nearest NorbeTia_OverlayForm among the ancestors of Ctrl, or Nothing. Ctrl
    ''' itself is not tested and must not be Nothing.
    ''' </summary>
    Public Shared Function Parent_Overlayform(ByVal Ctrl As Control) As MideVo_Controls.NorbeTia_OverlayForm

        ' Walks the Parent links upward; the loop ends at the top-level control, whose Parent is
        ' Nothing.
        Dim Elterncontrol As Control = Ctrl.Parent
        While Elterncontrol IsNot Nothing
            If TypeOf Elterncontrol Is MideVo_Controls.NorbeTia_OverlayForm Then
                Return Elterncontrol
            End If

            Elterncontrol = Elterncontrol.Parent
        End While

        Return Nothing
    End Function
    ''' <summary>
    ''' Finds the DetailView_MideVo holding Ctrl. It is either an ancestor or a DetailView on a form
    ''' or user control along the way whose bounds contain those of Ctrl.
    ''' </summary>
    Public Shared Function Parent_Detailview(ByVal Ctrl As Control) As DetailView_MideVo
        ' Starts at the parent, so Ctrl being a DetailView itself does not count.
        Dim Ausgang As Control = Ctrl.Parent
        While Ausgang IsNot Nothing

            If TypeOf Ausgang Is DetailView_MideVo Then
                Return Ausgang

            ElseIf TypeOf Ausgang Is Form OrElse TypeOf Ausgang Is UserControl Then

                ' On a form or user control the DetailView may be a sibling of the chain rather
                ' than an ancestor; the first such child in Controls order whose Bounds contain
                ' Ctrl.Bounds is returned. Ctrl.Bounds is used unchanged at every level, in the
                ' coordinates of Ctrl's own parent.
                For n As Integer = 0 To Ausgang.Controls.Count - 1
                    If TypeOf Ausgang.Controls(n) Is DetailView_MideVo Then

                        If Ausgang.Controls(n).Bounds.Contains(Ctrl.Bounds) Then
                            Return Ausgang.Controls(n)

                        End If
                    End If
                Next
            End If

            Ausgang = Ausgang.Parent
        End While

        Return Nothing
    End Function

#End Region


    ''' <summary>
    ''' Orientation is decided once and cached in _ist_Hochformat_Bildschirm: -1 means not yet
    ''' known, 1 portrait, 0 landscape. A screen 480 wide and 640 high gives 1; a square screen
    ''' gives 0 because height must be strictly greater. A later rotation is not picked up, since
    ''' the cache is never reset here.
    ''' </summary>
    Public Shared Function ist_Hochformat_Bildschirm() As Boolean
        If _ist_Hochformat_Bildschirm = -1 Then
            _ist_Hochformat_Bildschirm = If(Bildschirm_height() > Bildschirm_width(), 1, 0)
        End If

        Return _ist_Hochformat_Bildschirm = 1
    End Function


    ''' <summary>
    ''' Removes leading template labels from a remark, repeatedly, so several stacked labels are all
    ''' stripped. Nothing or empty input returns an empty string; on an error the text, as far as it
    ''' was stripped, is logged and returned.
    ''' </summary>
    Public Shared Function Bemerkung_AUTOGRAF_Codes_entfernen(ByVal Bemerkung As String) As String

        If Bemerkung Is Nothing OrElse Bemerkung = String.Empty Then
            Return String.Empty
        End If

        Try
            Dim istenthalten As Boolean

            ' Each pass restarts the template list after one removal; the loop stops when a full
            ' pass finds no template at the start.
            Do
                istenthalten = False
                For Each _AUTOGRAF_Bezeichnung As String In Bemerkung_AUTOGRAF_Vorlagen()

                    ' Matching ignores case and surrounding spaces on both sides, so a remark
                    ' starting with spaces and ag1 still matches a template AG1.
                    If Bemerkung.ToLower.Trim.StartsWith(_AUTOGRAF_Bezeichnung.ToLower.Trim) Then
                        istenthalten = True

                        ' The space is searched from where the template text first occurs in the
                        ' lower-case remark, so the cut falls at the first space after the label.
                        ' Example: template AG1, remark AG1 Grenzstein alt, label at 0, space at
                        ' 3, result Grenzstein alt.
                        Dim Pos_Leerzeichen As Integer = Bemerkung.IndexOf(" ", Bemerkung.ToLower.IndexOf(_AUTOGRAF_Bezeichnung.ToLower.Trim))
                        If Pos_Leerzeichen > 0 Then
                            'Bemerkungstext ab nach Vorlage beginnen
                            Bemerkung = Bemerkung.Substring(Pos_Leerzeichen).TrimStart
                            Exit For
                        Else
                            ' No space after the label (IndexOf gives -1) clears the whole remark;
                            ' for example AG1 alone or AG1x both give an empty string.
                            Bemerkung = String.Empty
                            Exit For
                        End If
                    End If
                Next
            Loop While istenthalten

        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Fehler beim Anpassen der Bemerkungszeile '" & Bemerkung & "'", False)
        End Try


        Return Bemerkung
    End Function


    ''' <summary>
    ''' Builds a rotated font through a LOGFONT, whose escapement and orientation are given in
    ''' tenths of a degree, so 45 degrees becomes 450. Height takes Size as given.
    ''' </summary>
    Public Shared Function CreateRotatedFont(ByVal fontname As String, ByVal Size As Integer, ByVal angleInDegrees As Integer, _
                                         Optional ByVal Winkel_aus_Geo8_anpassen As Boolean = False) As Font
        ' Optional angle conversion: subtract 90, wrap into 0 to 360, then take 360 minus the
        ' result, which reverses the turning direction. Examples: 0 gives -90, then 270, then 90;
        ' 90 gives 0 and then 360; 180 gives 90 and then 270.
        If Winkel_aus_Geo8_anpassen Then
            angleInDegrees -= 90
            If angleInDegrees < 0 Then
                angleInDegrees += 360
            ElseIf angleInDegrees > 360 Then
                angleInDegrees -= 360
            End If
            angleInDegrees = 360 - angleInDegrees
        End If

        Dim logFont As New LogFont()

        logFont.Height = Size
        logFont.Escapement = angleInDegrees * 10
        logFont.Orientation = logFont.Escapement

        logFont.FaceName = fontname
        logFont.CharSet = LogFontCharSet.[Default]
        logFont.OutPrecision = LogFontPrecision.[Default]
        logFont.ClipPrecision = LogFontClipPrecision.[Default]

        logFont.Quality = LogFontQuality.ClearType
        logFont.PitchAndFamily = LogFontPitchAndFamily.[Default]

        Return Font.FromLogFont(logFont)
    End Function

    ''' <summary>
    ''' Turns arc markers in the area outlines of Flächen_aus_DB into polylines, in place, by
    ''' inserting computed points on each arc. The shared Rechenparameter.QStr is held at 1 during
    ''' the computations and restored to its saved value afterwards.
    ''' </summary>
    Public Shared Sub Grafik_Flächen_initialisieren()

        Dim QStr_sichern As Double = Rechenparameter.QStr
        Rechenparameter.QStr = 1
        For n As Integer = 0 To Flächen_aus_DB.Count - 1
Fläche_neu_beginnen:
            With Flächen_aus_DB(n)
                Try
                    For c As Integer = 0 To .X.Count - 1

                        ' First and last vertices are never treated as markers, since an arc needs
                        ' a neighbour on both sides.
                        If c > 0 AndAlso c < .X.Count - 1 Then
                            'zur Hilfe wird als Kreisradius der Wert X verwendet
                            'ungerade Kommazahl = Zwischen-Punkt, in diesem Fall den X-Wert nehmen!!!
                            If .Y(c).ToString.Contains("E") Then

                                '...ist eine Kommazahl
                                Dim Radius As Double = .X(c)
                                ' A marker vertex is one whose Y value formats with an E; its X
                                ' holds the arc radius and its Y text decides the side: containing
                                ' 101 selects left, anything else right.
                                Dim Punktnummer As String = .Y(c).ToString

                                ' Removing the marker makes the former next vertex index c, so c-1
                                ' and c become the arc's start and end.
                                .X.RemoveAt(c)
                                .Y.RemoveAt(c)

                                Dim Bogenschnitt As New Formeln.KreisBogenschnitt

                                ' Intersecting two circles of equal radius around start and end
                                ' yields a point at distance Radius from both, which is then used
                                ' as the arc centre BM.
                                Bogenschnitt.MP1 = New Ortho(.Y(c - 1), .X(c - 1), 0)
                                Bogenschnitt.MP2 = New Ortho(.Y(c), .X(c), 0)
                                Bogenschnitt.R1 = Radius
                                Bogenschnitt.R2 = Radius
                                If Punktnummer.Contains("101") Then
                                    Bogenschnitt.WO = Formeln.WinkelOptionen.links
                                Else
                                    Bogenschnitt.WO = Formeln.WinkelOptionen.rechts
                                End If
                                Bogenschnitt.Init()
                                Bogenschnitt.Rechnen()


                                ' If the intersection fails, the marker is already gone and the
                                ' two endpoints stay joined by a straight edge.
                                If Bogenschnitt.Status <> Formeln.KreisBogenschnitt.InitCodes.Fehler Then
                                    'Bogen kopieren

                                    Dim Bogen As New Formeln.ZwischenPunktberechnung

                                    Bogen.BA = New Ortho(Bogenschnitt.MP1.Y, Bogenschnitt.MP1.X, 0)
                                    Bogen.BE = New Ortho(Bogenschnitt.MP2.Y, Bogenschnitt.MP2.X, 0)
                                    Bogen.BM = New Ortho(Bogenschnitt.Werte.Y, Bogenschnitt.Werte.X, 0)
                                    Bogen.Art = Formeln.ZwischenPunktberechnung.Arten.Bogen
                                    Bogen.Typ = Formeln.ZwischenPunktberechnung.Typen.auf_Kreisbogen
                                    Bogen.Linksdrehung_zulassen = True
                                    Bogen.Radius = Radius
                                    Bogen.Zwischenpunktanzahl = 0
                                    ' This first Init with zero intermediate points only serves to
                                    ' obtain Bogenlänge for the count below.
                                    Bogen.Init()

                                    ' Four points per rounded unit of arc length, clamped to
                                    ' 2..100. Example: length 7.4 gives 7 and then 28 points; 0.3
                                    ' gives 0 and is raised to 2; 30 gives 120 and is capped at
                                    ' 100.
                                    Bogen.Zwischenpunktanzahl = CInt(Runden(Bogen.Bogenlänge, 0))
                                    Bogen.Zwischenpunktanzahl *= 4

                                    If Bogen.Zwischenpunktanzahl < 2 Then
                                        Bogen.Zwischenpunktanzahl = 2
                                    ElseIf Bogen.Zwischenpunktanzahl > 100 Then
                                        Bogen.Zwischenpunktanzahl = 100
                                    End If

                                    Bogen.Init()
                                    Bogen.Berechnen()


                                    Dim NEU_X As New List(Of Double)
                                    Dim NEU_Y As New List(Of Double)
                                    For c2 As Integer = 0 To Bogen.Zwischenpunkte.Length - 1
                                        ' Empty slots in Zwischenpunkte are skipped, so only
                                        ' computed points are inserted.
                                        If Bogen.Zwischenpunkte(c2) IsNot Nothing Then
                                            NEU_X.Add(Bogen.Zwischenpunkte(c2).X)
                                            NEU_Y.Add(Bogen.Zwischenpunkte(c2).Y)
                                        End If
                                    Next


                                    ' The new points go between the arc's start and end. Because
                                    ' the list lengths changed, the GoTo restarts the scan of this
                                    ' area from its first vertex; replaced markers no longer
                                    ' exist, so each pass handles the next remaining one.
                                    .X.InsertRange(c, NEU_X)
                                    .Y.InsertRange(c, NEU_Y)

                                    'Fläche erneut durchlaufen
                                    GoTo Fläche_neu_beginnen

                                End If


                            End If
                        End If

                    Next

                Catch ex As Exception
                    ' An error in one area is logged and the loop moves on to the next area.
                    Fehler_Log_Datei_schreiben(ex, "Fehler beim Initialisieren einer Fläche!", False)
                End Try
            End With
        Next

        Rechenparameter.QStr = QStr_sichern

    End Sub


#Region "fortlaufend entwickelt / SetProj"


    ''' <summary>
    ''' Adds or removes the optional codes Kontrolle, Abmarkungskontrolle and GNSS-Kontrolle in a
    ''' point-code combobox according to Parameter.Punktcode_Kontrollpunkt_anbieten, the Land
    ''' setting and the computation type, and reloads the box only if the list changed.
    ''' </summary>
    Public Shared Sub Combobox_optionale_Punktcodes_ergänzen(ByVal cmb As ItemCombobox_MideVo, _
                                                             ByVal Berechnungsart As Berechnungsschritt.Typdefinitionen_BS, _
                                                                   Optional ByVal Position_Kontrollpunkt As Integer = 1)
        Dim Kontrolle_enthalten As Boolean = False

        Dim Abmarkungskontrolle As String = "Abmarkungskontrolle"
        Dim Abmarkungskontrolle_enthalten As Boolean = False

        Dim GNSS_Kontrolle As String = "GNSS-Kontrolle"
        Dim GNSS_Kontrolle_enthalten As Boolean = False

        Dim Veränderungen As Boolean = False


        ' Copies the current entries while noting which optional codes are already present, so
        ' none is added twice.
        Dim Punktcodes As New List(Of String)
        For n As Integer = 0 To cmb.StringData.Length - 1
            Select Case cmb.StringData(n)
                Case "Kontrolle"
                    Kontrolle_enthalten = True
                Case Abmarkungskontrolle
                    Abmarkungskontrolle_enthalten = True
                Case GNSS_Kontrolle
                    GNSS_Kontrolle_enthalten = True
            End Select

            Punktcodes.Add(cmb.StringData(n))
        Next


        ' Inserts go at fixed offsets from Position_Kontrollpunkt, which must not exceed the list
        ' length, since List.Insert rejects larger indexes. Example: A, B, C with position 1 and
        ' GPS_erfassen becomes A, Kontrolle, Abmarkungskontrolle, GNSS-Kontrolle, B, C.
        If Parameter.Punktcode_Kontrollpunkt_anbieten Then


            If Kontrolle_enthalten = False Then

                Punktcodes.Insert(Position_Kontrollpunkt, "Kontrolle")
                Veränderungen = True
            End If

            If Punktcodes_Kontrolle_Abmarkung_und_GNSS_auflisten() Then

                '--- Abmarkungskontrolle ---
                If Abmarkungskontrolle_enthalten = False Then

                    ' Abmarkungskontrolle is offered for GPS_erfassen and Ziele_erfassen;
                    ' GNSS-Kontrolle below only for GPS_erfassen.
                    If Berechnungsart = Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen OrElse _
                    Berechnungsart = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen Then
                        Punktcodes.Insert(Position_Kontrollpunkt + 1, Abmarkungskontrolle)
                        Veränderungen = True
                    End If
                End If


                '--- GNSS Kontrolle ---
                If GNSS_Kontrolle_enthalten = False Then

                    If Berechnungsart = Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen Then
                        Punktcodes.Insert(Position_Kontrollpunkt + 2, GNSS_Kontrolle)
                        Veränderungen = True
                    End If

                End If

            End If

        Else
            '--- optionale Punktcodes ausklammern ---

            If Kontrolle_enthalten Then
                ' Remove deletes only the first occurrence of each code.
                Punktcodes.Remove("Kontrolle")
                Veränderungen = True
            End If

            If Abmarkungskontrolle_enthalten Then
                Punktcodes.Remove(Abmarkungskontrolle)
                Veränderungen = True
            End If

            If GNSS_Kontrolle_enthalten Then
                Punktcodes.Remove(GNSS_Kontrolle)
                Veränderungen = True
            End If

        End If

        'Veränderungen wurden vorgenommen, deswegen Eintrag neu laden
        If Veränderungen Then

            ' The selection is restored by text, so an insert or removal before it keeps the
            ' same code selected.
            Dim Index As Integer = cmb.SelectedIndex
            ' With nothing selected (Index -1) no text is remembered and -1 is set again; if the
            ' selected code was itself removed, IndexOf yields -1 and the box ends up without a
            ' selection.
            Dim Auswahl As String = Nothing
            If Index >= 0 AndAlso Index < cmb.StringData.Length Then Auswahl = cmb.StringData(Index)

            cmb.Clear()
            For n As Integer = 0 To Punktcodes.Count - 1
                cmb.Add(Punktcodes(n))
            Next

            cmb.SelectedIndex = If(Auswahl IsNot Nothing, Punktcodes.IndexOf(Auswahl), Index)
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when the INI value for Land is exactly NW; the comparison is
    ''' case-sensitive.
    ''' </summary>
    Public Shared Function Punktcodes_Kontrolle_Abmarkung_und_GNSS_auflisten() As Boolean
        Select Case GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Land)
            Case "NW"
                Return True

            Case Else
                Return False
        End Select
    End Function

    'Neu 01.10.2014
    Public Shared Sub Kontrollpunkt_Differenzen_prüfen(ByVal PNR As String, ByVal LST As String, ByVal HST As String, ByVal Y As Double, ByVal X As Double, ByVal Z As Double, ByRef Bearbeiten_Automatik_mit_Info As Boolean)
        'Differenzwerte in Metern

        If PNR Is Nothing OrElse PNR = String.Empty Then
            ' Without a point number, or with both Y and X zero, there is nothing to compare and
            ' no message is shown.
            Exit Sub
        End If

        If Y = 0 AndAlso X = 0 Then
            Exit Sub
        End If


        ' i starts at -1 and is passed by reference to the lookup.
        Dim i As Integer = -1 'benötigt für den Fehler, das der Index nicht in vorhandene INT32 umgewandelt wird
        Dim Punkt_Objekt As Punkt = Ermittle_Punkt_zu_PNR(PNR, i)

        If (Punkt_Objekt IsNot Nothing) Then
            Dim Lage_Alt As Lage = Nothing
            Dim Hoehe_Alt As Höhe = Nothing
            ' Old and new standard position and height are fetched separately for the given LST
            ' and HST; each may be Nothing, and only when all four are Nothing is the check
            ' skipped.
            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt_Objekt, Lage_Alt, Hoehe_Alt, LST, HST, False, True, True)

            Dim Lage_NEU As Lage = Nothing
            Dim Hoehe_NEU As Höhe = Nothing
            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Punkt_Objekt, Lage_NEU, Hoehe_NEU, LST, HST, False, True, True)


            If (Lage_Alt Is Nothing AndAlso Hoehe_Alt Is Nothing AndAlso _
                Lage_NEU Is Nothing AndAlso Hoehe_NEU Is Nothing) Then
                Exit Sub
            End If


            Dim Nachricht As String = "Kontrolle zu PNR " & PNR & Environment.NewLine & Environment.NewLine

            '--- ALT ---
            If (Lage_Alt IsNot Nothing OrElse Hoehe_Alt IsNot Nothing) Then

                Dim Diff_Y_ALT As Double = Y
                If (Lage_Alt IsNot Nothing) Then
                    Diff_Y_ALT -= Lage_Alt.Y
                End If
                Dim Diff_X_ALT As Double = X
                If (Lage_Alt IsNot Nothing) Then
                    Diff_X_ALT -= Lage_Alt.X
                End If

                ' Negating turns measured minus stored into stored minus measured. Example:
                ' measured Y 100.010 against old Y 100.000 gives ΔY -0.010.
                Diff_Y_ALT *= -1
                Diff_X_ALT *= -1

                Dim Diff_Z_ALT As Double = Z
                If (Hoehe_Alt IsNot Nothing) Then
                    Diff_Z_ALT -= Hoehe_Alt.ci
                End If

                Diff_Z_ALT *= -1

                ' Horizontal distance from ΔY and ΔX, divided by Rechenparameter.QStr; with QStr
                ' 1, ΔY 0.03 and ΔX 0.04 give S 0.050.
                Dim Strecke_ALT As Double = Math.Sqrt((Diff_Y_ALT * Diff_Y_ALT) + (Diff_X_ALT * Diff_X_ALT)) / Rechenparameter.QStr

                ' Each line appears only when its reference exists: ΔY, ΔX and S need a position,
                ' ΔZ needs a height, so differences computed against a missing reference are not
                ' shown.
                Nachricht &= "Altpunkt:" & Environment.NewLine & _
                            If(Lage_Alt IsNot Nothing, "ΔY: " & fns(Diff_Y_ALT).ToString("0.000") & Environment.NewLine & _
                            "ΔX: " & fns(Diff_X_ALT).ToString("0.000") & Environment.NewLine, "") & _
                            If(Hoehe_Alt IsNot Nothing, "ΔZ: " & fns(Diff_Z_ALT).ToString("0.000") & Environment.NewLine, "") & _
                            If(Lage_Alt IsNot Nothing, " S: " & fns(Strecke_ALT).ToString("0.000") & Environment.NewLine, "") & _
                            Environment.NewLine
            End If

            '--- NEU ---
            If (Lage_NEU IsNot Nothing OrElse Hoehe_NEU IsNot Nothing) Then

                Dim Diff_Y_NEU As Double = Y
                If (Lage_NEU IsNot Nothing) Then
                    Diff_Y_NEU -= Lage_NEU.Y
                End If
                Dim Diff_X_NEU As Double = X
                If (Lage_NEU IsNot Nothing) Then
                    Diff_X_NEU -= Lage_NEU.X
                End If

                Diff_Y_NEU *= -1
                Diff_X_NEU *= -1

                Dim Diff_Z_NEU As Double = Z
                If (Hoehe_NEU IsNot Nothing) Then
                    Diff_Z_NEU -= Hoehe_NEU.ci
                End If

                Diff_Z_NEU *= -1

                Dim Strecke_NEU As Double = Math.Sqrt((Diff_Y_NEU * Diff_Y_NEU) + (Diff_X_NEU * Diff_X_NEU)) / Rechenparameter.QStr

                Nachricht &= "Neupunkt:" & Environment.NewLine & _
                            If(Lage_NEU IsNot Nothing, "ΔY: " & fns(Diff_Y_NEU).ToString("0.000") & Environment.NewLine & _
                            "ΔX: " & fns(Diff_X_NEU).ToString("0.000") & Environment.NewLine, "") & _
                            If(Hoehe_NEU IsNot Nothing, "ΔZ: " & fns(Diff_Z_NEU).ToString("0.000") & Environment.NewLine, "") & _
                            If(Lage_NEU IsNot Nothing, " S: " & fns(Strecke_NEU).ToString("0.000"), "")
            End If

            ' Without the automatic mode a plain OK box is shown; with it, a two-button list
            ' offers OK and OK without further queries.
            If Bearbeiten_Automatik_mit_Info = False Then

                Messagebox_mit_Standardbuttons_anzeigen(Nachricht, _
                                                    MessageBoxButtons.OK, _
                                                    MessageBoxDefaultButton.Button1, _
                                                    MessageBoxIcon.None, _
                                                    CType(-1, MessageBoxDefaultButton))
            Else
                Dim Button_gedrückt As Integer
                Button_gedrückt = Messagebox_mit_Auswahlliste_anzeigen(Nachricht, _
                                                                       0, _
                                                                       New String() {frmMesswerte_Editieren.msgtxt_Button_OK, _
                                                                                     frmMesswerte_Editieren.msgtxt_Button_OK_ohne_weitere_Abfragen}, _
                                                                       -1)

                ' Any choice other than the first button clears the ByRef flag, so the caller sees
                ' Bearbeiten_Automatik_mit_Info False afterwards and a later call with it shows
                ' the plain box.
                If Button_gedrückt <> 0 Then

                    Bearbeiten_Automatik_mit_Info = False

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Fills a combobox with a first entry for no transformation set, followed by the names of all
    ''' .trs files in TransformationsSätzePfad without extension, sorted with Array.Sort's default
    ''' string comparison.
    ''' </summary>
    Public Shared Sub Transformationssätze_auflisten(ByRef cmb As ItemCombobox_MideVo)
        ' In portrait orientation the shared Text_kein_Transformationssatz is replaced by ohne;
        ' the change persists for every later use of that text.
        If Funktionen.ist_Hochformat_Bildschirm() = True Then
            Funktionen.Text_kein_Transformationssatz = "ohne"
        End If

        Try

            ' On an error after Clear the box keeps whatever was added so far, and the error is
            ' shown in a dialog.
            cmb.Clear()

            cmb.Add(Text_kein_Transformationssatz)

            Dim Dateien As String() = Directory.GetFiles(TransformationsSätzePfad, "*.trs")
            Array.Sort(Dateien)
            For n As Integer = 0 To Dateien.Length - 1
                cmb.Add(Path.GetFileNameWithoutExtension(Dateien(n)))
            Next

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Auflisten der vorhandenen Transformationssätze!")
        End Try
    End Sub

#End Region

#End Region

End Class
