' Helper routines for GPS measurement. The ctrlGPS_Bogenschnitt control is run on a borderless
' overlay form, the sun's azimuth is estimated from the clock and position, a configurable delay
' is applied to a measurement button, point shifts between old and new positions are averaged and
' shown as a direction icon, a Bluetooth dialog is opened on the UI thread, and a connection-test
' log is shown. The overlay routines do not use ShowDialog; they poll with Sleep and
' Application.DoEvents until an abort flag or a result is set. They share static fields, such as
' forms, controls and abort flags, with the key handlers, so those fields must be created before
' the handlers fire.
#Region "Option, Imports"

Imports NorbeTia.Basis
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Formeln
Imports NorbeTia.GPS
Imports NorbeTia.GPS.GPS_Antenne_Basis

Imports MideVo_Controls

Imports System.Math
Imports System.IO
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Threading
Imports InTheHand.Net
Imports InTheHand.Net.Sockets
Imports InTheHand.Net.Bluetooth
Imports Microsoft.WindowsCE.Forms
Imports System.Drawing

#End Region

Partial Public NotInheritable Class Funktionen

#Region "GPS"
    Partial Public NotInheritable Class GPS

#Region "Bogenschnitt"
        ''' <summary>
        ''' Behaves like a modal dialog. It builds the control and the overlay, pumps messages until
        ''' the overlay is aborted or the control's DialogResult leaves None, and hands back
        ''' GPS_Punkt_nach_Schnitt only on OK.
        ''' </summary>
        Public Shared Sub GPS_Bogenschnitt_Dialog(ByVal GPS_Form As frmGPS_Messung, ByVal GPS_Punkt1 As GPS_Punkt, ByRef Ergebnis As GPS_Punkt)

            Cursor_Waitcursor()
            Application.DoEvents()
            ' Kept in a shared field so the overlay's KeyDown and KeyPress handlers below can
            ' forward keystrokes to it.
            Funktionen.GPS._ctrl_BS = New ctrlGPS_Bogenschnitt(GPS_Form, GPS_Punkt1)
            _GPSBogenschnitt_OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm

            'PRinzip: Zum Overlay-Formular, dort dann ein neues Control einbetten
            _GPSBogenschnitt_OverlayForm.KeyPreview = True

            ' Resets the abort flag from any earlier run; otherwise the wait loop would end at
            ' once.
            _GPSBogenschnitt_OverlayForm_abgebrochen = False

            Funktionen.GPS._ctrl_BS.Location = zentrierte_Location_für_Control(Funktionen.GPS._ctrl_BS, Nothing)

            _GPSBogenschnitt_OverlayForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            _GPSBogenschnitt_OverlayForm.Controls.Add(Funktionen.GPS._ctrl_BS)
            _GPSBogenschnitt_OverlayForm.Show()
            Cursor_Default()
            Application.DoEvents()

            ' Stays Nothing on cancel, on abort and on any exception, so callers must test for
            ' Nothing.
            Ergebnis = Nothing

            Try
                Dim gestartet As Boolean = False
                Do
                    ' Start is called inside the Try on the first pass, so an exception thrown
                    ' while starting reaches the error dialog and cleanup still runs.
                    If gestartet = False Then
                        Funktionen.GPS._ctrl_BS.Start()
                        gestartet = True
                    End If
                    ' The sleep plus DoEvents keeps the control repainting and handling input
                    ' while this method waits.
                    Threading.Thread.Sleep(UserControls_Update_Intervall_ms) 'Gab bereits einmal Probleme mit fehlender Aktualisierung
                    Application.DoEvents()
                Loop While _GPSBogenschnitt_OverlayForm_abgebrochen = False AndAlso Funktionen.GPS._ctrl_BS.DialogResult = DialogResult.None
                If Funktionen.GPS._ctrl_BS.DialogResult = DialogResult.OK Then
                    Ergebnis = Funktionen.GPS._ctrl_BS.GPS_Punkt_nach_Schnitt
                End If

            Catch ex As Exception
                Funktionen.Fehlerdialog(ex, "Fehler bei GPS / indirekte Messung aufgetreten!")
            End Try


            ' Cleanup comes after the Try/Catch, so it runs whether the loop ended normally or by
            ' an exception.
            Funktionen.GPS._ctrl_BS.Schließen_und_Aufräumen()
            _GPSBogenschnitt_OverlayForm.Close()
            _GPSBogenschnitt_OverlayForm.Dispose()
            Application.DoEvents()

        End Sub
        ''' <summary>
        ''' Needs KeyPreview on the overlay and an existing _ctrl_BS; both are set up in
        ''' GPS_Bogenschnitt_Dialog before Show.
        ''' </summary>
        Private Shared Sub _GPSBogenschnitt_OverlayForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _GPSBogenschnitt_OverlayForm.KeyDown
            Funktionen.GPS._ctrl_BS.KeyDown(sender, e)
        End Sub
        Private Shared Sub _GPSBogenschnitt_OverlayForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _GPSBogenschnitt_OverlayForm.KeyPress
            Funktionen.GPS._ctrl_BS.KeyPress(sender, e)
        End Sub
#End Region

#Region "Absteck_Werte_Sonne()"
        ''' <summary>
        ''' Computes the sun's declination, the equation of time, the hour angle and the elevation,
        ''' then derives the azimuth in degrees. Returns 0.0 if any step throws.
        ''' </summary>
        Public Shared Function Absteckung_Sonnenwinkel(ByVal Position_aktuell As frmGPS_Messung.PNR_gemittelte_Koordinaten) As Double
            'Liefert die Sonnenposition in °

            Absteckung_Sonnenwinkel = 0.0#

            Try
                Dim dec As Double       'Deklination der Sonne in Grad
                Dim hsa As Double       'Stundenwinkel der Sonne zu einer vorgegebener Zeit in Grad
                Dim gzw As Double       'Sonnenhöhe in Grad
                Dim xsi As Double       'Zeitgleichung in Minuten
                Const Grad_to_BM As Double = (2.0# * Math.PI / 360.0#)
                Dim tda As DateTime = Now

                'Daylight saving Time ?
                If tda.IsDaylightSavingTime Then tda = tda.AddHours(-1)

                ' Only hour, minute and second are used for the time of day. After the
                ' daylight-saving correction, the clock is taken as standard time.
                Dim LT As Integer = tda.Hour
                If LT < 0 Then LT = 24 - LT
                Dim SEC As Integer = tda.Second
                Dim MIN As Integer = tda.Minute
                Dim Monat As Integer = tda.Month
                Dim Tag As Integer = tda.Day

                Dim laeng As Double     'geographische Länge des Standortes in Grad
                Dim brei As Double      'geographsiche Breite des Standortes in Grad

                ' Both values must be positive; zero, western or southern coordinates fall back to
                ' the fixed default position.
                If Position_aktuell.GGA_Breite > 0 AndAlso Position_aktuell.GGA_Länge > 0 Then
                    laeng = Position_aktuell.GGA_Länge
                    brei = Position_aktuell.GGA_Breite
                Else
                    laeng = 6.19    '51.31 N; 6.19 E
                    brei = 51.31
                End If

                ' Approximates the day of the year with 30.3 days per month, e.g. 15 March gives 2
                ' * 30.3 + 15 = 75.6.
                Dim datum As Double = (Monat - 1) * 30.3 + Tag
                ' Fractional year, with the time measured from noon; the trigonometric series
                ' below use it scaled by 2π.
                Dim zaw As Double = (datum - 1 + (LT + MIN / 60.0# + SEC / 3600.0# - 12) / 24) / 365
                ' The series yields the declination in radians; dividing by Grad_to_BM turns it
                ' into degrees.
                dec = (0.006918 - 0.399912 * Cos(2 * Math.PI * zaw) + 0.070257 * Sin(2 * Math.PI * zaw) - 0.006758 * Cos(4 * Math.PI * zaw)) / Grad_to_BM
                ' The equation of time in minutes, i.e. 229.18 times the series value in radians.
                xsi = 229.18 * (0.000075 + 0.001868 * Cos(2 * Math.PI * zaw) - 0.032077 * Sin(2 * Math.PI * zaw) - 0.014615 * Cos(4 * Math.PI * zaw) - 0.040849 * Sin(4 * Math.PI * zaw))
                ' Converts minutes of the day into degrees (4 min per degree) and shifts by 180 so
                ' that solar noon is 0°. The -60 treats the clock as one hour ahead of UTC.
                ' Example: 12:00:00, laeng 6.19, xsi 0 gives (720 + 24.76 - 60) / 4 - 180 =
                ' -8.81°.
                hsa = (LT * 60 + MIN + SEC / 60 + xsi + 4 * laeng - 60) / 4 - 180
                ' Sine of the sun's elevation from the latitude, declination and hour angle; the
                ' next line turns it into degrees.
                Dim sgzw As Double = Sin(Grad_to_BM * brei) * Sin(Grad_to_BM * dec) + Cos(Grad_to_BM * brei) * Cos(Grad_to_BM * dec) * Cos(Grad_to_BM * hsa)
                gzw = Math.Asin(sgzw) / Grad_to_BM

                ' Despite its name, the variable holds the cosine of the azimuth. Sin(Acos(sin
                ' gzw)) equals cos gzw, so the denominator is cos(latitude) * cos(elevation).
                Dim cot_sonnen_Winkel As Double = -(Sin(Grad_to_BM * brei) * Sin(Grad_to_BM * gzw) - Sin(Grad_to_BM * dec)) / (Cos(Grad_to_BM * brei) * Sin(Math.Acos(Sin(Grad_to_BM * gzw))))
                ' Compares the clock with an estimate of solar noon. Example: laeng 6.19 and xsi 0
                ' give 12 + 8.81/15 ≈ 12.59 h, about 12:35. Earlier times keep Acos (0–180°);
                ' later times mirror it to 180–360°.
                If LT + MIN / 60.0# + SEC / 3600.0# <= 12 + (15 - laeng) / 15 - xsi / 60 Then
                    Absteckung_Sonnenwinkel = Math.Acos(cot_sonnen_Winkel) / Grad_to_BM
                Else
                    Absteckung_Sonnenwinkel = 360 - Math.Acos(cot_sonnen_Winkel) / Grad_to_BM
                End If
            Catch ex As Exception
                ' Outside the debugger the error is shown only once, because the shared flag is
                ' never reset here.
                If Debugger.IsAttached Then
                    Debugger.Break()
                Else
                    If _Absteckwerte_Sonne_Fehler_geloggt = False Then
                        Funktionen.Fehlerdialog(ex, "Fehler bei der Bestimmung der Sonnenhöhe!")
                        _Absteckwerte_Sonne_Fehler_geloggt = True
                    End If
                End If
            End Try
        End Function


#End Region

#Region "Messungsverzögerung"
        ''' <summary>
        ''' Waits for the number of seconds configured in the INI file, showing progress dots on the
        ''' button. A value of "0", a blank value or an unparsable value returns at once, leaving
        ''' the button untouched.
        ''' </summary>
        Public Shared Sub Messungsverzögerung(ByRef cmdMessung As Object)
            Dim Verzögerung As Double
            Dim INI_Wert As String = INI_Wert_lesen(INIWert.GPS_Messungsverzögerung)

            If INI_Wert <> "0" Then
                If INI_Wert.Trim = String.Empty Then
                    Exit Sub
                Else
                    Try
                        ' Dots are turned into commas before conversion, so "1.5" and "1,5" both
                        ' give 1.5 seconds when the current culture uses a decimal comma.
                        Verzögerung = Convert.ToDouble(INI_Wert.Replace(".", ","))

                    Catch ex As Exception
                        Exit Sub
                    End Try
                End If
            Else
                Exit Sub
            End If

            ' Only these two control types are disabled and animated; any other object just waits
            ' without visible feedback.
            If TypeOf cmdMessung Is MideVo_Controls.ImageButton_MideVo Then
                With DirectCast(cmdMessung, MideVo_Controls.ImageButton_MideVo)
                    .Enabled = False 'dient nur dem Disablen des OnClick-Handlers!
                    .Text = String.Empty
                End With
            ElseIf TypeOf cmdMessung Is ItemLink_MideVo Then
                With DirectCast(cmdMessung, ItemLink_MideVo)
                    .Enabled = False 'dient nur dem Disablen des OnClick-Handlers!
                    .Text = String.Empty
                End With
            End If

            Try
                Dim sw As Stopwatch = New Stopwatch()

                sw.Start()
                ' One ". " is appended per pass and each pass sleeps 500 ms, so a 2-second delay
                ' shows about four or five dots.
                Do Until (sw.ElapsedMilliseconds >= Verzögerung * 1000.0#)
                    If TypeOf cmdMessung Is MideVo_Controls.ImageButton_MideVo Then
                        With DirectCast(cmdMessung, MideVo_Controls.ImageButton_MideVo)
                            .Text = .Text & ". "
                        End With
                    ElseIf TypeOf cmdMessung Is ItemLink_MideVo Then
                        With DirectCast(cmdMessung, ItemLink_MideVo)
                            .Text = .Text & ". "
                        End With
                    End If

                    Application.DoEvents()
                    Thread.Sleep(500)
                Loop
                sw.Stop()
            Catch ex As Exception
            End Try

            ' Any exception during the wait was swallowed above, so the button is always enabled
            ' again here.
            If TypeOf cmdMessung Is MideVo_Controls.ImageButton_MideVo Then
                With DirectCast(cmdMessung, MideVo_Controls.ImageButton_MideVo)
                    .Enabled = True
                End With
            ElseIf TypeOf cmdMessung Is ItemLink_MideVo Then
                With DirectCast(cmdMessung, ItemLink_MideVo)
                    .Enabled = True
                End With
            End If
        End Sub
#End Region

#Region "Punktverschub"
        ''' <summary>
        ''' Shift of one point, from its new layer to its old layer; Strecke is divided by
        ''' Rechenparameter.QStr and Richtung is in degrees.
        ''' </summary>
        Public Class Punktverschub_Einzelergebnis
            Public PNR As String
            Public dX As Double
            Public dY As Double
            Public Strecke As Double
            Public Richtung As Double
        End Class
        ''' <summary>
        ''' Comma-separated point numbers, stored as database parameter "GPS_Punktverschub_PNR"; the
        ''' default is an empty string.
        ''' </summary>
        Public Shared Property Punktverschub_Punktnummernliste As String
            Get
                Return Globale_Objekte.SQL_Datenbankzugriff.getParameter("GPS_Punktverschub_PNR", "")
            End Get
            Set(value As String)
                Globale_Objekte.SQL_Datenbankzugriff.setParameter("GPS_Punktverschub_PNR", value)
            End Set
        End Property
        ''' <summary>
        ''' For each listed point, takes the layers of the GPS standard LST and records the
        ''' difference old minus new. It then returns the mean dX, dY and Strecke and the circular
        ''' mean of the directions.
        ''' </summary>
        Public Shared Sub Punktverschub(ByVal Punktnummernliste As String, ByRef dX As Double, ByRef dY As Double, ByRef Strecke As Double, ByRef Richtung As Double, Optional ByRef Einzelergebnisse As List(Of Punktverschub_Einzelergebnis) = Nothing)
            ' Any list passed in is replaced. The outputs start at zero, so they stay zero if no
            ' point qualifies.
            Einzelergebnisse = New List(Of Punktverschub_Einzelergebnis)
            dX = 0
            dY = 0
            Strecke = 0
            Richtung = 0

            Try
                Dim Liste_PNR As List(Of String) = Global.NorbeTia.Basis.Funktionen.String_zu_Generic_List(Punktnummernliste, ",")

                If Liste_PNR.Count > 0 Then
                    For i As Integer = 0 To Liste_PNR.Count - 1
                        Dim PNR As String = Liste_PNR(i)
                        Dim iPunkt As Integer = -1
                        Dim Punktliste As Punkt = Ermittle_Punkt_zu_PNR(PNR, iPunkt)
                        If Punktliste IsNot Nothing Then
                            '1. Lagen der zugehörigen StandardLST lesen: NUR wenn GENAU 2 Lagen vorhanden sind, kann ein Punktverschub ermittelt werden!
                            Dim Lagen As List(Of Lage) = Punktliste.Lagen_zu_LST(GPS_StandardLST())
                            ' A point counts only with exactly two layers of which exactly one is
                            ' marked old; other points and unknown point numbers are skipped.
                            If Lagen.Count = 2 Then
                                If Not Lagen(0).ist_Alt_Lage = Lagen(1).ist_Alt_Lage Then
                                    '2020/01/25: Es gibt mehrere Lagen! Neu-Lage suchen
                                    Dim Einzelerg As Punktverschub_Einzelergebnis = New Punktverschub_Einzelergebnis
                                    Dim Lage_Neu As Lage = If(Lagen(0).ist_Alt_Lage = True, Lagen(1), Lagen(0))
                                    Dim Lage_Alt As Lage = If(Lagen(0).ist_Alt_Lage = True, Lagen(0), Lagen(1))
                                    Dim dY_Lage As Double = Lage_Alt.Y - Lage_Neu.Y
                                    Dim dX_Lage As Double = Lage_Alt.X - Lage_Neu.X
                                    ' Avoids division by zero in Atan; a purely Y-directed shift
                                    ' then gives about ±π/2.
                                    If dX_Lage = 0.0# Then dX_Lage = 1.0E-17
                                    Dim bStr As Double = Sqrt(dY_Lage * dY_Lage + dX_Lage * dX_Lage) / Rechenparameter.QStr
                                    Dim Winkel As Double = Math.Atan(dY_Lage / dX_Lage)
                                    ' Atan alone covers only half the circle, so π is added when
                                    ' dX is negative. The loop then folds the angle into 0…2π.
                                    ' Examples: dY=1, dX=-1 gives -π/4 + π = 135°; dY=-1, dX=1
                                    ' gives -π/4 + 2π = 315°.
                                    If dX_Lage < 0.0# Then Winkel += PI
                                    Do While Winkel < 0.0# OrElse Winkel > 2.0# * Math.PI
                                        Winkel -= 2 * PI * Sign(Winkel)
                                    Loop
                                    ' Truncates the angle to 1e-8 radians.
                                    Winkel = Int(Winkel * 100000000) / 100000000
                                    Einzelerg.PNR = Punktliste.Punktnummer
                                    Einzelerg.dX = dX_Lage
                                    Einzelerg.dY = dY_Lage
                                    Einzelerg.Strecke = bStr
                                    Einzelerg.Richtung = Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(Winkel)
                                    Einzelergebnisse.Add(Einzelerg)
                                End If
                            End If
                        End If
                    Next
                End If

                ' dX, dY and Strecke are arithmetic means, so Strecke is the mean of the
                ' individual lengths. Richtung is averaged through summed sines and cosines, so
                ' 350° and 10° average to 0° rather than 180°.
                If Einzelergebnisse.Count > 0 Then
                    'Mittelwert bilden:
                    Dim Vollkreis As Double = Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(2.0# * Math.PI)
                    Dim Summe_Sin As Double = 0.0#
                    Dim Summe_Cos As Double = 0.0#
                    For Each Ergebnis_Einzel As Punktverschub_Einzelergebnis In Einzelergebnisse
                        dX += Ergebnis_Einzel.dX
                        dY += Ergebnis_Einzel.dY
                        Strecke += Ergebnis_Einzel.Strecke
                        Summe_Sin += Math.Sin(Ergebnis_Einzel.Richtung / Vollkreis * 2.0# * Math.PI)
                        Summe_Cos += Math.Cos(Ergebnis_Einzel.Richtung / Vollkreis * 2.0# * Math.PI)
                    Next
                    dX /= Einzelergebnisse.Count
                    dY /= Einzelergebnisse.Count
                    Strecke /= Einzelergebnisse.Count
                    Richtung = Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(Math.Atan2(Summe_Sin, Summe_Cos))
                    ' Atan2 returns values in (-π, π], so negative means are shifted by one full
                    ' circle.
                    If Richtung < 0.0# Then Richtung += Vollkreis
                End If
            Catch ex As Exception
                ' Errors are only logged; the outputs keep whatever they held when the exception
                ' occurred.
                Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler bei der Berechnung des Punktverschubs!", False)
            End Try
        End Sub
        ''' <summary>
        ''' Chooses one of eight icons from the rounded direction in degrees. Heights below 64 use a
        ''' copy scaled by ImageHeight / 64, built on the first such call and reused for every later
        ''' call below 64.
        ''' </summary>
        Public Shared Function Punktverschub_Image_zu_Richtung(ByVal Richtung As Double, Optional ImageHeight As Integer = 64) As Image
            If ImageHeight < 64 AndAlso _Punktverschub_Images_klein Is Nothing Then _Punktverschub_Images_klein = Funktionen.Skaliere_ImageList(myfrmGPSMessung.ImageList_Punktverschub, ImageHeight / 64, ImageHeight / 64)
            Dim iList As ImageList = If(ImageHeight < 64, _Punktverschub_Images_klein, myfrmGPSMessung.ImageList_Punktverschub)

            ' Each case spans 50 whole degrees: 26–75 gives index 1, up to 326–375 giving index 7.
            ' Values 0–25, negative values and values from 376 on give index 0. Example: 100.4
            ' rounds to 100 and gives index 2.
            Select Case Math.Round(Richtung)
                Case 26 To 75
                    Return iList.Images(1)
                Case 76 To 125
                    Return iList.Images(2)
                Case 126 To 175
                    Return iList.Images(3)
                Case 176 To 225
                    Return iList.Images(4)
                Case 226 To 275
                    Return iList.Images(5)
                Case 276 To 325
                    Return iList.Images(6)
                Case 326 To 375
                    Return iList.Images(7)
                Case Else
                    Return iList.Images(0)
            End Select
        End Function
#End Region

#Region "Bluetooth"
        ''' <summary>
        ''' Matches the signature of Bluetooth_Geräte_Auswahldialog_GPS so that the method can
        ''' invoke itself on the UI thread.
        ''' </summary>
        Private Delegate Sub Bluetooth_Geräte_Auswahldialog_Invoker(ByRef dlgResult As DialogResult)
        Public Shared Sub Bluetooth_Geräte_Auswahldialog_GPS(ByRef dlgResult As DialogResult)
            Try
                ' From a worker thread, the method calls itself through myfrmMain.Invoke and reads
                ' the ByRef result back from the argument array afterwards.
                If myfrmMain.InvokeRequired Then
                    Dim Argumente As Object() = New Object() {dlgResult}
                    myfrmMain.Invoke(New Bluetooth_Geräte_Auswahldialog_Invoker(AddressOf Bluetooth_Geräte_Auswahldialog_GPS), Argumente)
                    dlgResult = DirectCast(Argumente(0), DialogResult)
                Else
                    ' The form is created only when the field is empty, then set up for a GPS
                    ' antenna before it is shown.
                    If myfrmParameter_Bluetooth Is Nothing Then myfrmParameter_Bluetooth = New frmParameter_Bluetooth
                    myfrmParameter_Bluetooth.init_Gerätetyp(frmParameter_Bluetooth.Gerätetyp.GPS_Antenne)
                    myfrmParameter_Bluetooth.ShowDialog()
                    Funktionen.Form_Dispose_x86(myfrmParameter_Bluetooth)
                    dlgResult = myfrmParameter_Bluetooth.DialogResult
                End If

            Catch ex As Exception
                Funktionen.Fehlerdialog(ex, "Fehler bei der Anzeige des Bluetooth-Dialogs!")
            End Try
        End Sub
#End Region

#Region "Verbindungstest-Log"
        ''' <summary>
        ''' Escape sets the abort flag only once cmdOK is enabled, i.e. after
        ''' Log_Verbindungstest_anzeigen_GPS has finished writing the log.
        ''' </summary>
        Private Shared Sub Verbindungstest_RTF_OverlayForm_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles _Verbindungstest_RTF_OverlayForm_GPS.KeyPress
            If e.KeyChar = ChrW(27) Then
                e.Handled = True
                If _Verbindungstest_RTF_Anzeige_GPS IsNot Nothing Then
                    If _Verbindungstest_RTF_Anzeige_GPS.cmdOK.Enabled = True Then _Verbindungstest_RTF_OverlayForm_GPS_abgebrochen = True
                End If
            End If

        End Sub
        ''' <summary>
        ''' Must run before Log_Verbindungstest_GPS; without it, log lines are silently dropped.
        ''' cmdOK stays disabled until the log is complete.
        ''' </summary>
        Public Shared Sub Init_Verbindungstest_GPS()
            _Verbindungstest_RTF_Anzeige_GPS = New ctrlRTF_Anzeige
            _Verbindungstest_RTF_OverlayForm_GPS = New MideVo_Controls.NorbeTia_OverlayForm
            _Verbindungstest_RTF_OverlayForm_GPS.KeyPreview = True
            _Verbindungstest_RTF_OverlayForm_GPS_abgebrochen = False

            _Verbindungstest_RTF_Anzeige_GPS.Location = zentrierte_Location_für_Control(_Verbindungstest_RTF_Anzeige_GPS, Nothing)
            _Verbindungstest_RTF_Anzeige_GPS.cmdOK.Enabled = False
            _Verbindungstest_RTF_OverlayForm_GPS.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            _Verbindungstest_RTF_OverlayForm_GPS.Controls.Add(_Verbindungstest_RTF_Anzeige_GPS)
            _Verbindungstest_RTF_OverlayForm_GPS.Show()

            Application.DoEvents()
        End Sub

        ''' <summary>
        ''' Removes CR and LF so each entry stays on a single timestamped line. Entries marked as
        ''' errors pause for 2.5 s so they can be read.
        ''' </summary>
        Public Shared Sub Log_Verbindungstest_GPS(ByVal Text As String, Optional ByVal als_Fehler_markieren As Boolean = False)
            If _Verbindungstest_RTF_Anzeige_GPS IsNot Nothing Then
                Text = Text.Replace(vbCr, "").Replace(vbLf, "")
                _Verbindungstest_RTF_Anzeige_GPS.Zeige_freien_Text_APPEND(Now.ToString("HH:mm:ss") & ": " & Text & Environment.NewLine, als_Fehler_markieren)
                If als_Fehler_markieren = True Then
                    Application.DoEvents()
                    Thread.Sleep(2500)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Appends the antenna's connection log between START and ENDE markers to
        ''' GPS_Verbindungstest.txt in the program folder. It then enables OK and waits until the
        ''' display reports itself closed or Escape sets the abort flag.
        ''' </summary>
        Public Shared Sub Log_Verbindungstest_anzeigen_GPS()
            Dim Logdateiname As String = System.IO.Path.Combine(ProgrammPfad, "GPS_Verbindungstest.txt")
            Logdatei_Ausgabe(Logdateiname, "")
            Logdatei_Ausgabe(Logdateiname, "---START (" & Global.NorbeTia.GPS.GPS_Antenne_Basis.Bezeichnung_zu_Antennentyp(GPS_Antenne.Antennentyp) & ")")
            Logdatei_Ausgabe(Logdateiname, GPS_Antenne.Log_Verbindung.Logeinträge)
            Logdatei_Ausgabe(Logdateiname, "---ENDE")
            Cursor_Default()
            If _Verbindungstest_RTF_Anzeige_GPS IsNot Nothing Then
                _Verbindungstest_RTF_Anzeige_GPS.cmdOK.Enabled = True
                Do While _Verbindungstest_RTF_Anzeige_GPS.ist_Abgebrochen = False AndAlso _Verbindungstest_RTF_OverlayForm_GPS_abgebrochen = False
                    Threading.Thread.Sleep(50)
                    Application.DoEvents()
                Loop
                _Verbindungstest_RTF_Anzeige_GPS.Hide()
                _Verbindungstest_RTF_Anzeige_GPS.Dispose()
                _Verbindungstest_RTF_OverlayForm_GPS.Close()
                _Verbindungstest_RTF_OverlayForm_GPS.Dispose()
            End If
            ' Clearing the field makes later Log_Verbindungstest_GPS calls do nothing until
            ' Init_Verbindungstest_GPS runs again.
            _Verbindungstest_RTF_Anzeige_GPS = Nothing
        End Sub
#End Region

    End Class
#End Region

#Region "Tachymeter"
    Partial Public NotInheritable Class Tachymeter

    End Class
#End Region


End Class
