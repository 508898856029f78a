Partial Public Class frmPunktmatrix

    ''' <summary>
    ''' Prepares the (reused) map window for its next showing: the points to draw, the number of
    ''' points to pick (0: view only), whether the saved zoom and scroll position come back on
    ''' activation, whether picked points are joined by lines, the button texts per picked point,
    ''' the 0-based position the pick starts at and the computation type. Earlier picks are
    ''' cleared. beliebige_Anzahl_bis_zum_Maximum: fewer points than Punktwahl_Anzahl may be
    ''' taken (the window closes on its close button with what was picked).
    ''' </summary>
    Public Sub ReInit(ByVal Punkte As List(Of Punkt), Optional ByVal Punktwahl_Anzahl As Integer = 0, Optional ByVal Letzte_Zoomstufe_wiederherstellen As Boolean = True,
                      Optional ByVal Linien_ziehen As Boolean = False, Optional ByVal beliebige_Anzahl_bis_zum_Maximum As Boolean = False,
                      Optional ByVal Hinzu_Button_Text() As String = Nothing, Optional ByVal StartPosition As Integer = 0,
                      Optional ByVal Berechnungsart As Berechnung.Typdefinitionen = Berechnung.Typdefinitionen.Dateibeginn)
        _Punktwahl_Anzahl = Punktwahl_Anzahl
        _Punktwahl_Modus = (Punktwahl_Anzahl > 0)
        _Punktwahl_StartPosition = StartPosition
        _Punktwahl_Aktuelle_Position = StartPosition + 1
        _Punktwahl_Berechnungsart = Berechnungsart
        _Punktwahl_Gewählte_Punkte.Clear()
        _Punktwahl_Punkte_im_Umkreis = Nothing
        _Hinzu_Button_Beschriftungen = Hinzu_Button_Text

        ' The project database is read only once all forms are loaded (the constructor runs before).
        If Letzte_Zoomstufe_wiederherstellen AndAlso Forms_laden_abgeschlossen Then
            ' The zoom saved when the window last closed is restored on the next activation.
            _Letzte_Zoomstufe = CDbl(Globale_Objekte.SQL_Datenbankzugriff.getParameter("Grafik_Zoom", "1"))
            _Letzte_Scrollposition = New Point(CInt(Globale_Objekte.SQL_Datenbankzugriff.getParameter("Grafik_Position_X", "0")),
                                               CInt(Globale_Objekte.SQL_Datenbankzugriff.getParameter("Grafik_Position_Y", "0")))
            _Letzte_Zoomstufe_wiederhergestellt = False
        End If

        ' A new project is centred on the next activation.
        If _letztes_Projekt <> Globale_Objekte.Projektname Then
            _Projekt_wurde_gewechselt = True
            _letztes_Projekt = Globale_Objekte.Projektname
        End If

        With picGrafik.CtrlPunktmatrix1
            .Punktwahl_Anzahl = Punktwahl_Anzahl
            .Punktwahl_Linien_ziehen = Linien_ziehen
            .Punktwahl_bisher_selektiert_IDs.Clear()
            .ReInit(Punkte, Letzte_Zoomstufe_wiederherstellen, Berechnungsart)
        End With

        If _Punktwahl_Modus Then cmdHinzu.Text = Punktwahl_Beschriftung_zu_Punktindex(StartPosition)
        If Forms_laden_abgeschlossen Then
            Einstellungen_laden()
            Einstellungen_auf_Grafik_anwenden(False)
        End If
    End Sub

End Class
