' Windows Forms control that draws a satellite sky plot into one cached bitmap and shows it in
' PictureBox1. PlottGSV keeps only the valid NMEA records and stores the label texts and fix
' image, then calls doWork. doWork derives the visible satellites per talker and the used
' satellites per system. It then paints a gradient background, the sky circle with satellite
' markers and a count legend, plus a KQ/DOP box in landscape layout only. The toggle button and
' the reset method change state and redraw through the same doWork path. The Disposed handler
' frees the cached bitmap.
Imports NorbeTia.GPS
Imports System.Drawing.Bitmap
Imports NorbeTia.Globale_Objekte

Public Class ctrlGpsSkyPlot
    ''' <summary>
    ''' Created with New, so it is never Nothing. It holds only records whose Datensatz_ok was true
    ''' when PlottGSV received them. doWork rebuilds both satellite dictionaries from it on every
    ''' redraw.
    ''' </summary>
    Private _NMEA As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)
    ''' <summary>
    ''' Visible satellites grouped by talker ID. Zeichne_Legende reads the GP, GL, GA and BD keys
    ''' through Item, which throws KeyNotFoundException if any of these keys is missing.
    ''' </summary>
    Private _vorhandene_Satelliten As Dictionary(Of GPS_Datensatz.eTalkerID, List(Of GPS_Datensatz.GSV.clsSAT_Daten))
    ''' <summary>
    ''' Satellites used in the solution, grouped by system. Zeichne_Skyplot matches visible
    ''' satellites against these lists by satellite number to decide between a filled and an
    ''' outlined marker.
    ''' </summary>
    Private _verwendete_Satelliten As Dictionary(Of GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten, List(Of GPS_Datensatz.GSA.verwendeter_Satellit))
    Private _KQ_Label As String
    Private _KQ As String
    Private _DOP_Label As String
    Private _DOP As String
    ''' <summary>
    ''' Set on each PlottGSV call and only drawn by this control; the shown code never disposes it.
    ''' GSV_zurücksetzen leaves it and the label texts at their previous values.
    ''' </summary>
    Private _Fix_Image As System.Drawing.Bitmap
    ''' <summary>
    ''' Created once, at the control's Width and Height, on the first doWork call and then reused. A
    ''' later size change does not resize it. The Disposed handler frees it.
    ''' </summary>
    Private _imgSkyView As Bitmap = Nothing
    ''' <summary>
    ''' Each system colour is used both for its legend text and for its satellite markers, so
    ''' changing one keeps the two in step.
    ''' </summary>
    Private _Satelliten_GPS_Farbe As Color = Color.Green
    Private _Satelliten_GLONASS_Farbe As Color = Color.Red
    Private _Satelliten_GALILEO_Farbe As Color = Color.Blue
    Private _Satelliten_BEIDOU_Farbe As Color = Color.Orange

    ''' <summary>
    ''' When True, the sky plot draws only satellites found in the used lists. The legend counts are
    ''' drawn regardless of this flag.
    ''' </summary>
    Private _nur_verwendete_Satelliten_anzeigen As Boolean = False

    ''' <summary>
    ''' Filters and stores the input, then redraws at once. Any exception from doWork reaches the
    ''' caller, because this path, unlike GSV_zurücksetzen, has no Try.
    ''' </summary>
    Public Sub PlottGSV(ByVal GSV_und_GSA As List(Of Global.NorbeTia.GPS.GPS_Datensatz), _
     ByVal KQ_Label As String, ByVal KQ As String, ByVal DOP_Label As String, ByVal DOP As String, ByVal Fix_Image As Drawing.Bitmap)
        _NMEA.Clear()
        ' TrimExcess releases the list capacity left over from the previous batch, so memory does
        ' not keep the size of the largest batch ever received.
        _NMEA.TrimExcess()
        For Each dat As Global.NorbeTia.GPS.GPS_Datensatz In GSV_und_GSA
            ' Records that fail Datensatz_ok are dropped here, so the satellite functions in
            ' doWork only ever see valid records.
            If dat.Datensatz_ok Then
                _NMEA.Add(dat)
            End If
        Next
        _KQ_Label = KQ_Label
        _KQ = KQ
        _DOP_Label = DOP_Label
        _DOP = DOP
        _Fix_Image = Fix_Image
        doWork()
    End Sub

    ''' <summary>
    ''' Clears the stored records and redraws, giving empty satellite lists. Any exception from the
    ''' redraw is caught and discarded, so this call never throws.
    ''' </summary>
    Public Sub GSV_zurücksetzen()
        _NMEA.Clear()
        _NMEA.TrimExcess()
        Try
            doWork()
        Catch ex As Exception


        End Try
    End Sub
    ''' <summary>
    ''' The two dictionaries must be rebuilt before any drawing, because the legend counts and the
    ''' sky plot markers both read them.
    ''' </summary>
    Private Sub doWork()
        _vorhandene_Satelliten = Global.NorbeTia.GPS.Funktionen.getVorhandeneSatelliten(_NMEA)
        _verwendete_Satelliten = Global.NorbeTia.GPS.Funktionen.getVerwendeteSatelliten(_NMEA)
        If _imgSkyView Is Nothing Then
            _imgSkyView = New Bitmap(Width, Height)
            ' CenterImage keeps the bitmap at its pixel size, centred in the picture box, instead
            ' of stretching it.
            PictureBox1.SizeMode = PictureBoxSizeMode.CenterImage
        End If
        Using g As Graphics = Graphics.FromImage(_imgSkyView)
            Resco.Drawing.GraphicsEx.DrawGradient(g, New Resco.Drawing.GradientColor(Color.WhiteSmoke, Color.Silver, Resco.Drawing.FillDirection.TopToBottom), New Drawing.Rectangle(0, 0, _imgSkyView.Width, _imgSkyView.Height))
            Dim Hochformat As Boolean = False
            If ist_Hochformat_Bildschirm() Then
                Hochformat = True
            End If
            If Hochformat = False Then
                ' The Single products are passed to Integer parameters and therefore rounded. In
                ' landscape the plot lies to the right of the legend and KQ column. With both
                ' factors at 1: legend y 5..65, KQ box from y 85, plot at x 115 with diameter 190.
                Zeichne_Skyplot(g, 115 * Skalierungsfaktor_X, 3 * Skalierungsfaktor_Y, 190 * Skalierungsfaktor_Y)
                Zeichne_Legende(g, 5 * Skalierungsfaktor_X, 5 * Skalierungsfaktor_Y)
                Zeichne_KQ_und_DOP(g, 5 * Skalierungsfaktor_X, 85 * Skalierungsfaktor_Y)
            Else
                ' In portrait the plot goes below the legend: with a factor of 1 the legend spans
                ' y 3..63 and the plot starts at 66. No KQ/DOP box is drawn in this layout, so KQ,
                ' DOP and the fix image are not shown.
                Zeichne_Skyplot(g, 25 * Skalierungsfaktor_X, 66 * Skalierungsfaktor_Y, 190 * Skalierungsfaktor_X)
                Zeichne_Legende(g, 5 * Skalierungsfaktor_X, 3 * Skalierungsfaktor_Y)
            End If
        End Using
        ' The same bitmap object is assigned on every redraw, since it is only painted over in
        ' place.
        PictureBox1.Image = _imgSkyView
    End Sub

    ''' <summary>
    ''' Draws a white box, 105 units wide, with the fix image as a square at its left. Next to the
    ''' image sit two rows of right-aligned bold labels, each followed by its regular-weight value.
    ''' </summary>
    Private Sub Zeichne_KQ_und_DOP(ByVal g As Graphics, ByVal x As Single, ByVal y As Single)
        Using fontKQ As New Font("Tahoma", 7.0F * CSng(If(Font_Scaling, Skalierungsfaktor_Y, 1)) * Skalierung_DPI_Faktor, FontStyle.Regular)
            Using fontKQ_Bold As New Font("Tahoma", 7.0F * CSng(If(Font_Scaling, Skalierungsfaktor_Y, 1)) * Skalierung_DPI_Faktor, FontStyle.Bold)
                Using MyFontBrushBlack As New SolidBrush(Color.Black)
                    Dim Größe_KQ_Label As SizeF = g.MeasureString(_KQ_Label, fontKQ_Bold)
                    Dim Größe_DOP_Label As SizeF = g.MeasureString(_DOP_Label, fontKQ_Bold)
                    ' The y terms cancel, so the height is 15*Skalierungsfaktor_Y plus the
                    ' measured height of the DOP label. For example, with a factor of 1 and a
                    ' label height of 11 the height is 26, which covers both rows starting at y+1
                    ' and y+16.
                    Dim Rect_Höhe As Single = CSng(y + 16 * Skalierungsfaktor_Y + Größe_DOP_Label.Height - (y + 1 * Skalierungsfaktor_Y))
                    ' X2 is the common right edge of both labels: the wider label's width, added
                    ' after the square image of side Rect_Höhe and a 1-unit gap. Subtracting each
                    ' label's own width from X2 right-aligns it.
                    Dim X2 As Single = CSng(If(Größe_KQ_Label.Width > Größe_DOP_Label.Width, Größe_KQ_Label.Width, Größe_DOP_Label.Width) + x + 1 * Skalierungsfaktor_X + Rect_Höhe)
                    Using fw As New SolidBrush(Color.White)
                        Using RechteckStift As New Pen(Color.Black)
                            ' The box is 2 units taller than Rect_Höhe, so the image, drawn from
                            ' y+1, fits inside the border.
                            g.FillRectangle(fw, CInt(x), CInt(y), CInt(105 * Skalierungsfaktor_X), CInt(Rect_Höhe + 2 * Skalierungsfaktor_Y))
                            g.DrawRectangle(RechteckStift, CInt(x), CInt(y), CInt(105 * Skalierungsfaktor_X), CInt(Rect_Höhe + 2 * Skalierungsfaktor_Y))
                        End Using
                    End Using
                    ' With no fix image the square area stays blank, but the labels are still
                    ' shifted by Rect_Höhe.
                    If _Fix_Image IsNot Nothing Then
                        g.DrawImage(_Fix_Image, New Drawing.Rectangle(CInt(x + 1 * Skalierungsfaktor_X), CInt(y + 1 * Skalierungsfaktor_Y), CInt(Rect_Höhe), CInt(Rect_Höhe)), _
                            New Drawing.Rectangle(0, 0, Me._Fix_Image.Width, Me._Fix_Image.Height), GraphicsUnit.Pixel)
                    End If
                    g.DrawString(_KQ_Label, fontKQ_Bold, MyFontBrushBlack, X2 - Größe_KQ_Label.Width, CSng(y + 1 * Skalierungsfaktor_Y))
                    g.DrawString(_KQ, fontKQ, MyFontBrushBlack, CSng(X2 + 2 * Skalierungsfaktor_X), CSng(y + 1 * Skalierungsfaktor_Y))
                    g.DrawString(_DOP_Label, fontKQ_Bold, MyFontBrushBlack, X2 - Größe_DOP_Label.Width, CSng(y + 16 * Skalierungsfaktor_Y))
                    g.DrawString(_DOP, fontKQ, MyFontBrushBlack, CSng(X2 + 2 * Skalierungsfaktor_X), CSng(y + 16 * Skalierungsfaktor_Y))
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The legend is a 105 by 60 table of five 12-unit rows, a header plus GPS, GLONASS, GALILEO
    ''' and BEIDOU. Column lines at 55 and 80 divide it into system name, visible count and used
    ''' count.
    ''' </summary>
    Private Sub Zeichne_Legende(ByVal g As Graphics, ByVal x As Single, ByVal y As Single)
        Dim Width As Single = 105 * Skalierungsfaktor_X
        Using fw As New SolidBrush(Color.White)
            Using RechteckStift As New Pen(Color.Black)
                g.FillRectangle(fw, CInt(x), CInt(y), CInt(Width), CInt(60 * Skalierungsfaktor_Y))
                g.DrawRectangle(RechteckStift, CInt(x), CInt(y), CInt(Width), CInt(60 * Skalierungsfaktor_Y))
                ' These four lines separate the five rows at 12, 24, 36 and 48 units below the
                ' top.
                g.DrawLine(RechteckStift, CInt(x), CInt(y + 12 * Skalierungsfaktor_Y), CInt(x + Width), CInt(y + 12 * Skalierungsfaktor_Y))
                g.DrawLine(RechteckStift, CInt(x), CInt(y + 24 * Skalierungsfaktor_Y), CInt(x + Width), CInt(y + 24 * Skalierungsfaktor_Y))
                g.DrawLine(RechteckStift, CInt(x), CInt(y + 36 * Skalierungsfaktor_Y), CInt(x + Width), CInt(y + 36 * Skalierungsfaktor_Y))
                g.DrawLine(RechteckStift, CInt(x), CInt(y + 48 * Skalierungsfaktor_Y), CInt(x + Width), CInt(y + 48 * Skalierungsfaktor_Y))
                g.DrawLine(RechteckStift, CInt(x + 55 * Skalierungsfaktor_X), CInt(y), CInt(x + 55 * Skalierungsfaktor_X), CInt(y + 60 * Skalierungsfaktor_Y))
                g.DrawLine(RechteckStift, CInt(x + 80 * Skalierungsfaktor_X), CInt(y), CInt(x + 80 * Skalierungsfaktor_X), CInt(y + 60 * Skalierungsfaktor_Y))
            End Using
        End Using
        Using fontLegende As New Font("Tahoma", 7.0F * CSng(If(Font_Scaling, Skalierungsfaktor_Y, 1)) * Skalierung_DPI_Faktor, FontStyle.Bold)
            Using MyFontBrushBlack As New SolidBrush(Color.Black)
                Using MyFontBrushFarbe As New SolidBrush(Color.Black)
                    MyFontBrushBlack.Color = _Satelliten_GPS_Farbe
                    MyFontBrushFarbe.Color = _Satelliten_GPS_Farbe
                    ' The system names use their marker colours, so the legend doubles as the
                    ' colour key for the sky plot.
                    g.DrawString("GPS", fontLegende, MyFontBrushFarbe, CSng(x + 1 * Skalierungsfaktor_X), CSng(y + 12 * Skalierungsfaktor_Y))
                    MyFontBrushBlack.Color = _Satelliten_GLONASS_Farbe
                    MyFontBrushFarbe.Color = _Satelliten_GLONASS_Farbe
                    g.DrawString("GLONASS", fontLegende, MyFontBrushFarbe, CSng(x + 1 * Skalierungsfaktor_X), CSng(y + 24 * Skalierungsfaktor_Y))
                    MyFontBrushBlack.Color = _Satelliten_GALILEO_Farbe
                    MyFontBrushFarbe.Color = _Satelliten_GALILEO_Farbe
                    g.DrawString("GALILEO", fontLegende, MyFontBrushFarbe, CSng(x + 1 * Skalierungsfaktor_X), CSng(y + 36 * Skalierungsfaktor_Y))
                    MyFontBrushBlack.Color = _Satelliten_BEIDOU_Farbe
                    MyFontBrushFarbe.Color = _Satelliten_BEIDOU_Farbe
                    g.DrawString("BEIDOU", fontLegende, MyFontBrushFarbe, CSng(x + 1 * Skalierungsfaktor_X), CSng(y + 48 * Skalierungsfaktor_Y))
                End Using
            End Using
        End Using
        Using fontLegende_klein_fett As New Font("Tahoma", 7.0F * CSng(If(Font_Scaling, Skalierungsfaktor_Y, 1)) * Skalierung_DPI_Faktor, FontStyle.Bold)
            Using fontLegende As New Font("Tahoma", 7.0F * CSng(If(Font_Scaling, Skalierungsfaktor_Y, 1)) * Skalierung_DPI_Faktor, FontStyle.Regular)
                Using MyFontBrushBlack As New SolidBrush(Color.Black)
                    g.DrawString("System", fontLegende, MyFontBrushBlack, CSng(x + 1 * Skalierungsfaktor_X), CSng(y + 0 * Skalierungsfaktor_Y))
                    g.DrawString("vorh.", fontLegende, MyFontBrushBlack, CSng(x + 56 * Skalierungsfaktor_X), CSng(y + 0 * Skalierungsfaktor_Y))
                    g.DrawString("verw.", fontLegende, MyFontBrushBlack, CSng(x + 81 * Skalierungsfaktor_X), CSng(y + 0 * Skalierungsfaktor_Y))
                    Dim GrößeAnzahl As SizeF
                    ' Each count is measured first and drawn at a fixed column centre minus half
                    ' its width, so one-digit and two-digit counts stay centred in their cells.
                    GrößeAnzahl = g.MeasureString(CStr(_vorhandene_Satelliten.Item(GPS_Datensatz.eTalkerID.GP_GPS).Count), fontLegende)
                    g.DrawString(CStr(_vorhandene_Satelliten.Item(GPS_Datensatz.eTalkerID.GP_GPS).Count), fontLegende, MyFontBrushBlack, CSng(x + 68.5 * Skalierungsfaktor_X - GrößeAnzahl.Width / 2), CSng(y + 12 * Skalierungsfaktor_Y))
                    GrößeAnzahl = g.MeasureString(CStr(_vorhandene_Satelliten.Item(GPS_Datensatz.eTalkerID.GL_GLONASS).Count), fontLegende)
                    g.DrawString(CStr(_vorhandene_Satelliten.Item(GPS_Datensatz.eTalkerID.GL_GLONASS).Count), fontLegende, MyFontBrushBlack, CSng(x + 68.5 * Skalierungsfaktor_X - GrößeAnzahl.Width / 2), CSng(y + 24 * Skalierungsfaktor_Y))
                    GrößeAnzahl = g.MeasureString(CStr(_vorhandene_Satelliten.Item(GPS_Datensatz.eTalkerID.GA_GALILEO).Count), fontLegende)
                    g.DrawString(CStr(_vorhandene_Satelliten.Item(GPS_Datensatz.eTalkerID.GA_GALILEO).Count), fontLegende, MyFontBrushBlack, CSng(x + 68.5 * Skalierungsfaktor_X - GrößeAnzahl.Width / 2), CSng(y + 36 * Skalierungsfaktor_Y))
                    GrößeAnzahl = g.MeasureString(CStr(_vorhandene_Satelliten.Item(GPS_Datensatz.eTalkerID.BD_BEIDOU).Count), fontLegende)
                    g.DrawString(CStr(_vorhandene_Satelliten.Item(GPS_Datensatz.eTalkerID.BD_BEIDOU).Count), fontLegende, MyFontBrushBlack, CSng(x + 68.5 * Skalierungsfaktor_X - GrößeAnzahl.Width / 2), CSng(y + 48 * Skalierungsfaktor_Y))
                    ' Used counts are drawn in bold to set them apart from the visible counts.
                    GrößeAnzahl = g.MeasureString(CStr(_verwendete_Satelliten.Item(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GPS).Count), fontLegende_klein_fett)
                    g.DrawString(CStr(_verwendete_Satelliten.Item(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GPS).Count), fontLegende_klein_fett, MyFontBrushBlack, CSng(x + 92.5 * Skalierungsfaktor_X - GrößeAnzahl.Width / 2), CSng(y + 12 * Skalierungsfaktor_Y))
                    GrößeAnzahl = g.MeasureString(CStr(_verwendete_Satelliten.Item(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GLONASS).Count), fontLegende_klein_fett)
                    g.DrawString(CStr(_verwendete_Satelliten.Item(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GLONASS).Count), fontLegende_klein_fett, MyFontBrushBlack, CSng(x + 92.5 * Skalierungsfaktor_X - GrößeAnzahl.Width / 2), CSng(y + 24 * Skalierungsfaktor_Y))
                    GrößeAnzahl = g.MeasureString(CStr(_verwendete_Satelliten.Item(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GALILEO).Count), fontLegende_klein_fett)
                    g.DrawString(CStr(_verwendete_Satelliten.Item(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GALILEO).Count), fontLegende_klein_fett, MyFontBrushBlack, CSng(x + 92.5 * Skalierungsfaktor_X - GrößeAnzahl.Width / 2), CSng(y + 36 * Skalierungsfaktor_Y))
                    GrößeAnzahl = g.MeasureString(CStr(_verwendete_Satelliten.Item(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.BEIDOU).Count), fontLegende_klein_fett)
                    g.DrawString(CStr(_verwendete_Satelliten.Item(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.BEIDOU).Count), fontLegende_klein_fett, MyFontBrushBlack, CSng(x + 92.5 * Skalierungsfaktor_X - GrößeAnzahl.Width / 2), CSng(y + 48 * Skalierungsfaktor_Y))
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Only the cached sky bitmap is disposed here. The fix image belongs to whoever passed it in.
    ''' </summary>
    Private Sub ctrlGpsSkyPlot_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If _imgSkyView IsNot Nothing Then
            _imgSkyView.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Draws the horizon circle, the elevation mask ring, a north–south and east–west cross and the
    ''' cardinal letters. Then one marker per visible satellite, placed by azimuth and elevation.
    ''' </summary>
    Private Sub Zeichne_Skyplot(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal Breite_und_Höhe As Integer)
        Dim radius As Single = Breite_und_Höhe / 2
        Dim SatellitenBreiteHöhe As Single = 14 * Skalierungsfaktor_Y
        Using fw As New SolidBrush(Color.White)
            Using FarbigerKreisStift As New Pen(Color.Black)
                ' Width and height are reduced by 1 so that the circle outline stays inside the
                ' square of side Breite_und_Höhe.
                g.FillEllipse(fw, x, y, Breite_und_Höhe - 1, Breite_und_Höhe - 1)
                g.DrawEllipse(FarbigerKreisStift, x, y, Breite_und_Höhe - 1, Breite_und_Höhe - 1)
                FarbigerKreisStift.Color = Color.Gray
                ' Sin(90°) is 1, so the ring radius is radius*(90-mask angle)/90. With radius 95
                ' and a mask angle of 10 this gives 95*80/90 = 84.4, rounded to 84, so satellites
                ' below the mask fall outside the ring.
                Dim längte_Grenz_Radius As Integer = CInt(radius * (Math.Sin(90 / 180 * Math.PI) * (90 - CDbl(Parameter.GPS_Elevationswinkel)) / 90))
                g.DrawEllipse(FarbigerKreisStift, CInt(x + radius - längte_Grenz_Radius), CInt(y + radius - längte_Grenz_Radius), längte_Grenz_Radius * 2, längte_Grenz_Radius * 2)
                g.DrawLine(FarbigerKreisStift, CInt(x + radius), y, CInt(x + radius), y + Breite_und_Höhe)
                g.DrawLine(FarbigerKreisStift, x, CInt(y + radius), x + Breite_und_Höhe, CInt(y + radius))
            End Using
        End Using
        Using font As New Font("Tahoma", 7.0F * CSng(If(Font_Scaling, Skalierungsfaktor_Y, 1)) * Skalierung_DPI_Faktor, FontStyle.Bold)
            Using MyFontBrushBlack As New SolidBrush(Color.DarkRed)
                ' The letters sit at the top, right, bottom and left edges, matching the screen
                ' mapping used for the satellites below.
                g.DrawString("N", font, MyFontBrushBlack, x + radius + 2, CSng(y + 1))
                g.DrawString("O", font, MyFontBrushBlack, CSng(x + Breite_und_Höhe - 10 * Skalierungsfaktor_X), y + radius + 1)
                g.DrawString("S", font, MyFontBrushBlack, x + radius + 2, CSng(y + Breite_und_Höhe - 12 * Skalierungsfaktor_Y))
                g.DrawString("W", font, MyFontBrushBlack, CSng(x + 3), y + radius + 1)
            End Using
        End Using

        Using FontSatLabel As New Font("Tahoma", 4.0F * CSng(If(Font_Scaling, Skalierungsfaktor_Y, 1)) * Skalierung_DPI_Faktor, FontStyle.Regular)
            Using FontSatLabelBold As New Font("Tahoma", 4.0F * CSng(If(Font_Scaling, Skalierungsfaktor_Y, 1)) * Skalierung_DPI_Faktor, FontStyle.Bold)
                Using fw As New SolidBrush(_Satelliten_GPS_Farbe)
                    Using FarbigerKreisStift As New Pen(_Satelliten_GPS_Farbe, CSng(1 * Skalierungsfaktor_Y))
                        Using schwarzeFaser As New SolidBrush(Color.White)
                            For Each kvp As KeyValuePair(Of GPS_Datensatz.eTalkerID, List(Of GPS_Datensatz.GSV.clsSAT_Daten)) In _vorhandene_Satelliten
                                For Each sat As GPS_Datensatz.GSV.clsSAT_Daten In kvp.Value
                                    With sat
                                        ' Any satellite whose azimuth is exactly 0.0 is skipped
                                        ' and gets no marker.
                                        If .Azimut_in_Grad <> 0.0 Then
                                            ' 90 minus the azimuth turns a compass bearing,
                                            ' clockwise from north, into a maths angle,
                                            ' counter-clockwise from east. That way cos gives the
                                            ' x offset and sin the y offset.
                                            Dim AzimutRad As Double = (90 - .Azimut_in_Grad) / 180 * Math.PI
                                            ' faktor is 0 at the zenith (centre) and 1 at the
                                            ' horizon (circle edge), so the distance from the
                                            ' centre falls linearly with elevation.
                                            Dim faktor As Double = (90 - .Elevation_in_Grad) / 90
                                            Dim x2 As Integer = CInt(x + radius + CInt(Global.NorbeTia.Basis.Funktionen.Runden(Math.Cos(AzimutRad) * (faktor * (radius - 4)), 0)))
                                            ' The y offset is subtracted because screen y grows
                                            ' downwards. For example, azimuth 90 and elevation 0
                                            ' with radius 95 give angle 0 and faktor 1, so x2 =
                                            ' x+95+91 and y2 = y+95: the east edge, 4 units inside
                                            ' the circle.
                                            Dim y2 As Integer = CInt(y + radius - CInt(Global.NorbeTia.Basis.Funktionen.Runden(Math.Sin(AzimutRad) * (faktor * (radius - 4)), 0)))
                                            Dim wirdverwendet As Boolean = False
                                            Dim ld_sats As List(Of GPS_Datensatz.GSA.verwendeter_Satellit) = Nothing
                                            Select Case sat.System
                                                Case GPS_Datensatz.eTalkerID.GP_GPS
                                                    ld_sats = _verwendete_Satelliten.Item(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GPS)
                                                Case GPS_Datensatz.eTalkerID.GL_GLONASS
                                                    ld_sats = _verwendete_Satelliten.Item(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GLONASS)
                                                Case GPS_Datensatz.eTalkerID.GA_GALILEO
                                                    ld_sats = _verwendete_Satelliten.Item(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GALILEO)
                                                Case GPS_Datensatz.eTalkerID.BD_BEIDOU
                                                    ld_sats = _verwendete_Satelliten.Item(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.BEIDOU)
                                                Case Else
                                                    ' Continue For skips to the next satellite in the
                                                    ' inner loop, so talker IDs outside the four systems
                                                    ' are never drawn.
                                                    Continue For
                                            End Select
                                            ' A satellite counts as used only if its number
                                            ' appears in the used list of its own system, so equal
                                            ' numbers in different systems do not get mixed up.
                                            For Each ld_sat As GPS_Datensatz.GSA.verwendeter_Satellit In ld_sats
                                                If ld_sat.Satelliten_Nummer = sat.Satelliten_Nummer Then
                                                    wirdverwendet = True
                                                    Exit For
                                                End If
                                            Next
                                            ' Unused satellites are hidden only when the used-only
                                            ' mode is on; used satellites are always drawn.
                                            If wirdverwendet OrElse Not _nur_verwendete_Satelliten_anzeigen Then
                                                Dim linkesEck As Integer = CInt(x2 - SatellitenBreiteHöhe / 2)
                                                Dim oberesEck As Integer = CInt(y2 - SatellitenBreiteHöhe / 2)
                                                Select Case sat.System
                                                    Case GPS_Datensatz.eTalkerID.GL_GLONASS
                                                        fw.Color = _Satelliten_GLONASS_Farbe
                                                    Case GPS_Datensatz.eTalkerID.GA_GALILEO
                                                        fw.Color = _Satelliten_GALILEO_Farbe
                                                    Case GPS_Datensatz.eTalkerID.BD_BEIDOU
                                                        fw.Color = _Satelliten_BEIDOU_Farbe
                                                    ' Only the four matched systems reach this point, so
                                                    ' the default branch is reached only for GPS.
                                                    Case Else 'GPS
                                                        fw.Color = _Satelliten_GPS_Farbe
                                                End Select
                                                FarbigerKreisStift.Color = fw.Color
                                                ' A used satellite gets a filled disc with a white
                                                ' bold number. An unused one gets an outlined circle
                                                ' with its number in the system colour.
                                                If wirdverwendet Then
                                                    g.FillEllipse(fw, linkesEck, oberesEck, CInt(SatellitenBreiteHöhe), CInt(SatellitenBreiteHöhe))
                                                Else
                                                    g.DrawEllipse(FarbigerKreisStift, linkesEck, oberesEck, CInt(SatellitenBreiteHöhe), CInt(SatellitenBreiteHöhe))
                                                End If
                                                Dim GrößeSatNumemr As SizeF = g.MeasureString(CStr(.Satelliten_Nummer), If(wirdverwendet, FontSatLabelBold, FontSatLabel))
                                                If wirdverwendet Then
                                                    schwarzeFaser.Color = Color.White
                                                Else
                                                    schwarzeFaser.Color = fw.Color
                                                End If
                                                g.DrawString(CStr(.Satelliten_Nummer), If(wirdverwendet, FontSatLabelBold, FontSatLabel), schwarzeFaser, CSng(linkesEck + SatellitenBreiteHöhe / 2 - GrößeSatNumemr.Width / 2), CSng(oberesEck + SatellitenBreiteHöhe / 2 - GrößeSatNumemr.Height / 2))
                                            End If
                                        End If
                                    End With
                                Next
                            Next
                        End Using
                    End Using
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The button text names the mode that the next click switches to, and the plot is redrawn at
    ''' once.
    ''' </summary>
    Private Sub cmdSatellitenanzeige_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSatellitenanzeige.Click
        _nur_verwendete_Satelliten_anzeigen = Not _nur_verwendete_Satelliten_anzeigen
        If _nur_verwendete_Satelliten_anzeigen Then
            cmdSatellitenanzeige.Text = "alle anzeigen"
        Else
            cmdSatellitenanzeige.Text = "benutzte anzeigen"
        End If
        doWork()
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        If ist_Hochformat_Bildschirm() Then
            ' Set after InitializeComponent so it overrides the designer size. doWork later
            ' creates the bitmap from this Width and Height, so the portrait layout offsets assume
            ' this 240 by 256 size.
            Me.Size = New Size(240, 256)
            cmdSatellitenanzeige.Location = New Point(120, 3)
        End If

    End Sub
End Class
