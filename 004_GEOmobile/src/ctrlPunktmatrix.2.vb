Imports System.Drawing.Drawing2D

Partial Public Class ctrlPunktmatrix

#Region "Zeichnen"

    ''' <summary>
    ''' Draws the map: areas, grid, lines, points and labels into the view bitmap at the current
    ''' scroll position of the scrolling parent, then the bitmap onto the control. A pending restore
    ''' or centring is applied first. While a paint runs or Neuzeichnen_unterbinden holds, nothing
    ''' is drawn.
    ''' </summary>
    Private Sub picGrafik_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        If _paint_läuft OrElse bmp Is Nothing Then Exit Sub
        _paint_läuft = True
        Try
            Dim Panel As Scrolling_Panel_Wrapper = Parent_Touchpanel()
            If Panel IsNot Nothing Then
                If Projektwechsel_zentriere_Grafik Then
                    Projektwechsel_zentriere_Grafik = False
                    Zentriere_Mittelpunkt_der_Grafik()
                End If
                If Not _Scrolling_Wiederherstellen_Position.IsEmpty Then
                    Dim Ziel As Point = _Scrolling_Wiederherstellen_Position
                    _Scrolling_Wiederherstellen_Position = Point.Empty
                    Panel.AutoScrollPosition = Ziel
                End If
                Scroll_X = CInt(Panel.Scrolling_X)
                Scroll_Y = CInt(Panel.Scrolling_Y)
            End If
            ' The visible part of the canvas: only points inside it are drawn and can be picked.
            DrawingRectangle = New Rectangle(Scroll_X, Scroll_Y, bmp.Width, bmp.Height)

            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                ' Every object is drawn anew, because the view bitmap holds only the visible part.
                _Update_alles = True
                Flächen_zeichnen(g)
                KMQ_Gitter_zeichnen(g)
                Linien_Zeichnen(g)
                Punkte_zeichnen(g)
                Beschriftungen_zeichnen(g)
                If Zoom_Bereich_Modus AndAlso Not Zoom_Bereich_Punkte(0).IsEmpty Then
                    Using Rahmen As New Pen(Color.Blue, 1)
                        Rahmen.DashStyle = DashStyle.Dash
                        g.DrawRectangle(Rahmen, Rechteck_aus_Punkten(Zoom_Bereich_Punkte(0), Mausposition()))
                    End Using
                End If
            End Using
            _Update_alles = False
            bmp_enthält_Daten = True
            e.Graphics.DrawImage(bmp, 0, 0)
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Fehler beim Zeichnen der Grafik!", False)
        Finally
            _paint_läuft = False
        End Try
    End Sub

    ''' <summary>Rectangle in view coordinates between two canvas points.</summary>
    Private Function Rechteck_aus_Punkten(ByVal P1 As Point, ByVal P2 As Point) As Rectangle
        Return New Rectangle(Math.Min(P1.X, P2.X) - Scroll_X, Math.Min(P1.Y, P2.Y) - Scroll_Y, Math.Abs(P2.X - P1.X), Math.Abs(P2.Y - P1.Y))
    End Function

    ''' <summary>
    ''' Arrow from (X1, Y1) to (X2, Y2) in view coordinates: the shaft when Linie_zeichnen is set,
    ''' the head at the end point when Spitze_zeichnen is set (filled or open), in the pen given or
    ''' else in Farbe (black when empty) with the width given; gestrichelt draws the shaft dashed.
    ''' </summary>
    Private Sub Pfeil_zeichnen(ByVal g As Graphics, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single,
                               ByVal Farbe As Color, ByVal Spitzenlänge As Integer, ByVal Linie_zeichnen As Boolean, ByVal Spitze_zeichnen As Boolean,
                               ByVal Breite As Single, ByVal Spitze_gefüllt As Boolean, ByVal Stift As Pen, ByVal gestrichelt As Boolean)
        If Farbe.IsEmpty Then Farbe = Color.Black
        Dim p As Pen = If(Stift, New Pen(Farbe, Breite))
        Try
            If Linie_zeichnen OrElse gestrichelt Then
                Dim Muster As DashStyle = p.DashStyle
                If gestrichelt Then p.DashStyle = DashStyle.Dot
                g.DrawLine(p, X1, Y1, X2, Y2)
                p.DashStyle = Muster
            End If
            Dim Länge As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
            If Not Spitze_zeichnen OrElse Länge = 0 Then Exit Sub
            ' The two back corners of the head lie Spitzenlänge behind the tip, half as far to
            ' each side.
            Dim ux As Double = (X2 - X1) / Länge, uy As Double = (Y2 - Y1) / Länge
            Dim Spitze() As PointF = {New PointF(X2, Y2),
                                      New PointF(CSng(X2 - ux * Spitzenlänge - uy * Spitzenlänge / 2), CSng(Y2 - uy * Spitzenlänge + ux * Spitzenlänge / 2)),
                                      New PointF(CSng(X2 - ux * Spitzenlänge + uy * Spitzenlänge / 2), CSng(Y2 - uy * Spitzenlänge - ux * Spitzenlänge / 2))}
            If Spitze_gefüllt Then
                Using b As New SolidBrush(p.Color)
                    g.FillPolygon(b, Spitze)
                End Using
            Else
                g.DrawPolygon(p, Spitze)
            End If
        Finally
            If Stift Is Nothing Then p.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Arc from point 1 to point 2. With Mittelpunkt_gegeben point 3 is the centre and the arc
    ''' takes the shorter way round it (a negative radius the other way); otherwise point 3 lies on
    ''' the arc between them. With Koordinaten the points are survey coordinates (X north, Y east)
    ''' and are turned into view positions first, else they are view positions already.
    ''' </summary>
    Private Sub Linie_zeichnen_Bogen_anhand_3_Punkten(ByVal g As Graphics, ByVal p As Pen,
                                                      ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double,
                                                      ByVal X3 As Double, ByVal Y3 As Double, ByVal Mittelpunkt_gegeben As Boolean, ByVal Radius As Double,
                                                      ByVal Koordinaten As Boolean, ByVal PNR1 As Decimal, ByVal PNR2 As Decimal, ByVal aus_AUTOGRAF As Boolean)
        If Koordinaten Then
            Dim gx, gy As Double
            Koordinaten_zu_Grafikposition(X1, Y1, gx, gy) : X1 = gx - Scroll_X : Y1 = gy - Scroll_Y
            Koordinaten_zu_Grafikposition(X2, Y2, gx, gy) : X2 = gx - Scroll_X : Y2 = gy - Scroll_Y
            Koordinaten_zu_Grafikposition(X3, Y3, gx, gy) : X3 = gx - Scroll_X : Y3 = gy - Scroll_Y
        End If

        Dim Mx, My As Double
        If Mittelpunkt_gegeben Then
            Mx = X3 : My = Y3
        Else
            ' Centre of the circle through the three points; collinear points give a straight line.
            Dim d As Double = 2 * (X1 * (Y3 - Y2) + X3 * (Y2 - Y1) + X2 * (Y1 - Y3))
            If Math.Abs(d) < 0.000001 Then
                g.DrawLine(p, CSng(X1), CSng(Y1), CSng(X2), CSng(Y2))
                Exit Sub
            End If
            Dim q1 As Double = X1 * X1 + Y1 * Y1, q2 As Double = X2 * X2 + Y2 * Y2, q3 As Double = X3 * X3 + Y3 * Y3
            Mx = (q1 * (Y3 - Y2) + q3 * (Y2 - Y1) + q2 * (Y1 - Y3)) / d
            My = (q1 * (X2 - X3) + q3 * (X1 - X2) + q2 * (X3 - X1)) / d
        End If

        Dim r As Double = Math.Sqrt((X1 - Mx) ^ 2 + (Y1 - My) ^ 2)
        If r < 0.5 Then Exit Sub
        Dim w1 As Double = Math.Atan2(Y1 - My, X1 - Mx) * 180 / Math.PI
        Dim w2 As Double = Math.Atan2(Y2 - My, X2 - Mx) * 180 / Math.PI
        Dim Sweep As Double = w2 - w1
        While Sweep <= -180 : Sweep += 360 : End While
        While Sweep > 180 : Sweep -= 360 : End While
        If Mittelpunkt_gegeben Then
            If Radius < 0 Then Sweep = If(Sweep > 0, Sweep - 360, Sweep + 360)
        Else
            ' The arc must pass point 3: if the short way misses it, the long way is taken.
            Dim w3 As Double = Math.Atan2(Y3 - My, X3 - Mx) * 180 / Math.PI
            Dim s3 As Double = w3 - w1
            If Sweep > 0 Then
                While s3 < 0 : s3 += 360 : End While
                If s3 > Sweep Then Sweep -= 360
            Else
                While s3 > 0 : s3 -= 360 : End While
                If s3 < Sweep Then Sweep += 360
            End If
        End If
        ' Very large circles overflow the drawing routines and are shown as chords.
        If r > 100000 Then
            g.DrawLine(p, CSng(X1), CSng(Y1), CSng(X2), CSng(Y2))
        Else
            g.DrawArc(p, CSng(Mx - r), CSng(My - r), CSng(2 * r), CSng(2 * r), CSng(w1), CSng(Sweep))
        End If
    End Sub

    ''' <summary>
    ''' The outline of a stored area (survey coordinates) as view positions in its colour.
    ''' </summary>
    Private Function Fläche_berechnen(ByVal g As Graphics, ByVal Farbe As Color, ByVal Y As List(Of Double), ByVal X As List(Of Double)) As Fläche
        Dim Ergebnis As New Fläche
        Ergebnis.Farbe = Farbe
        Dim Punkte As New List(Of Point)
        For i As Integer = 0 To Math.Min(X.Count, Y.Count) - 1
            Dim gx, gy As Double
            Koordinaten_zu_Grafikposition(X(i), Y(i), gx, gy)
            Punkte.Add(New Point(CInt(gx - Scroll_X), CInt(gy - Scroll_Y)))
        Next
        If Punkte.Count < 3 Then Return Nothing
        Ergebnis.Points = Punkte.ToArray
        Return Ergebnis
    End Function

#End Region

#Region "Maus"

    ''' <summary>Mouse position in this control's view coordinates.</summary>
    Private Function Mausposition_aktuell() As Point
        Return Me.PointToClient(Control.MousePosition)
    End Function

    ''' <summary>Remembers where and when the press began; a range zoom starts its frame there.</summary>
    Private Sub picGrafik_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        _Mausklick_StartZeit = Environment.TickCount
        Dim P As Point = Mausposition()
        _Start_X = P.X
        _Start_Y = P.Y
        _Scrolling_letzte_X_Pos = P.X
        _Scrolling_letzte_Y_Pos = P.Y
        _Scrolling_Modus = False
        If Zoom_Bereich_Modus Then Zoom_Bereich_Punkte(0) = P
    End Sub

    ''' <summary>
    ''' Ends a press: a range zoom zooms to the frame, a long press with movement scrolls by the
    ''' distance moved, a tap selects the nearest point (with the points around it) or else the
    ''' nearest line, or clears the selection.
    ''' </summary>
    Private Sub ctrlPunktmatrix_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim P As Point = Mausposition()
        Try
            If Zoom_Bereich_Modus Then
                If Not Zoom_Bereich_Punkte(0).IsEmpty AndAlso Math.Abs(P.X - _Start_X) > 5 AndAlso Math.Abs(P.Y - _Start_Y) > 5 Then
                    Dim Z1 As Point = Zoom_Bereich_Punkte(0)
                    Zoom_Bereich_Modus = False
                    Springe_zu_Position(CInt((Z1.X + P.X) / 2), CInt((Z1.Y + P.Y) / 2))
                    Dim Faktor As Double = Math.Min(Width / Math.Max(1, Math.Abs(P.X - Z1.X)), Height / Math.Max(1, Math.Abs(P.Y - Z1.Y)))
                    Zoom_Faktor = Zoom_Faktor * Faktor
                    Anzeige_neu_aufbauen()
                End If
            ElseIf _Scrolling_Modus Then
                Dim Panel As Scrolling_Panel_Wrapper = Parent_Touchpanel()
                If Panel IsNot Nothing Then
                    Dim nx As Long = Math.Max(0, Math.Min(Panel.Scrolling_X_Maximum, Panel.Scrolling_X - (P.X - _Start_X)))
                    Dim ny As Long = Math.Max(0, Math.Min(Panel.Scrolling_Y_Maximum, Panel.Scrolling_Y - (P.Y - _Start_Y)))
                    Panel.AutoScrollPosition = New Point(CInt(nx), CInt(ny))
                End If
            Else
                Dim i As Integer = Punkt_vorhanden(P.X, P.Y)
                If i >= 0 Then
                    Punkt_wählen_mit_Umkreissuche(_Punkte(i).Punktnummer)
                Else
                    Dim l As Integer = Linie_vorhanden(P.X, P.Y)
                    If l >= 0 Then
                        _Linien(l).Markiert = Not _Linien(l).Markiert
                        If _Linien(l).Markiert Then RaiseEvent Linie_gewählt(_Linien(l)) Else RaiseEvent Linie_abgewählt(_Linien(l))
                    Else
                        Selektion_Aufheben()
                    End If
                End If
            End If
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung des Mausklicks!", False)
        End Try
        _Scrolling_Modus = False
        Invalidate()
    End Sub

#End Region

End Class
