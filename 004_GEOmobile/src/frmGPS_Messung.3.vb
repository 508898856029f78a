' Holds the GPS measurement state of the form and applies it to the screen. A list of GPS points
' and a current index feed the new-point button text. A flag marks a cancelled re-evaluation.
' Setting Messung_läuft on start or stop records per tab page whether a slope measurement was
' used, switches the antenna's static mode, and locks or unlocks input controls and tab pages.
Imports MideVo_Controls

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

#Region "Definitionen"


    'Speicherung der GPS-Werte
    Private Property Position_aktuell As Integer
        Get
            Return _Position_aktuell
        End Get
        Set(value As Integer)
            _Position_aktuell = value
            ' The index is shown one-based against the list count: after a reset, position 0 with
            ' one point passes (1, 1). The list must therefore already hold its final count before
            ' this setter runs.
            cmdNeupunktposition.Text = Funktionen.Neupunktposition_Buttontext(value + 1, _GPS_Punkte.Count)
        End Set
    End Property
    Public Sub GPS_Punkte_zurücksetzen()
        ' After a reset the list holds exactly one fresh point with number 0, so index 0 stays
        ' valid. Trimming also releases the capacity left over from earlier measurements.
        _GPS_Punkte.Clear()
        _GPS_Punkte.TrimExcess()
        _GPS_Punkte.Add(New GPS_Punkt(0))
        ' Set after the list is rebuilt so the button text reads the new count of 1.
        Position_aktuell = 0
    End Sub

    'Status, ob gerade die Neuauswertung ausgeführt wird
    Public Property Neuauswertung_wurde_abgebrochen As Boolean
        Get
            Return _Neuauswertung_wurde_abgebrochen
        End Get
        Set(value As Boolean)
            _Neuauswertung_wurde_abgebrochen = value
        End Set
    End Property
    Private Function Antennenhöhe_für_Schrägmessung() As Double
        ' The start value 2 is always overwritten. Page 2 reads the stake-out height, page 3 the
        ' axis stake-out height, and any other page the general height field.
        Dim Antennenhöhe As Double = 2
        If DetailView1.CurrentPageIndex = 2 Then
            Antennenhöhe = CDbl(txtAbsteckung_Antennenhöhe.Value)
        ElseIf DetailView1.CurrentPageIndex = 3 Then
            Antennenhöhe = CDbl(txtAchsabsteckung_Antennenhöhe.Value)
        Else
            Antennenhöhe = CDbl(txtAntennenhöhe.Value)
        End If
        ' The configured offset is added to whichever field was read, e.g. field 1.80 with offset
        ' 0.05 gives 1.85.
        If CDbl(Parameter.GPS_Höhenoffset) <> 0 Then Antennenhöhe += CDbl(Parameter.GPS_Höhenoffset)
        Return Antennenhöhe
    End Function
    Private Property Messung_läuft As Boolean
        Get
            Return _Messung_läuft
        End Get
        Set(value As Boolean)
            'Für Schrägmessung: Antennenhöhe so abspeichern, wie sie tatsächlich verwendet wird
            If GPS_Antenne IsNot Nothing _
                        AndAlso GPS_Antenne.Verwendet_Schrägmessung Then
                ' The flag is set for the current page on both start and stop. An antenna without
                ' slope measurement clears all three flags.
                If DetailView1.CurrentPageIndex = 2 Then
                    _Schrägmessung_Absteckung_durchgeführt = True
                ElseIf DetailView1.CurrentPageIndex = 3 Then
                    _Schrägmessung_Achsabsteckung_durchgeführt = True
                Else
                    _Schrägmessung_durchgeführt = True
                End If
            Else
                _Schrägmessung_durchgeführt = False
                _Schrägmessung_Absteckung_durchgeführt = False
                _Schrägmessung_Achsabsteckung_durchgeführt = False
            End If

            'Statischer Modus (dies auch im Fehlerfall so lassen)
            If GPS_Antenne IsNot Nothing _
                        AndAlso GPS_Antenne.Unterstützt_StatischenModus Then
                If value Then
                    If GPS_Antenne.Verwendet_Schrägmessung Then
                        ' On start the antenna gets the height actually used. Without slope
                        ' measurement, and when stopping, Double.MinValue is passed instead of a
                        ' height.
                        GPS_Antenne.StatischerModus(True, Antennenhöhe_für_Schrägmessung)
                    Else
                        GPS_Antenne.StatischerModus(True, Double.MinValue)
                    End If
                Else
                    GPS_Antenne.StatischerModus(False, Double.MinValue)
                    'Schrägmessung: Antennenhöhe sofort korrigieren
                    If DetailView1.CurrentPageIndex = 2 Then
                        Schrägmessung_Antennenhöhe_initialisieren(txtAbsteckung_Antennenhöhe.Value)
                    ElseIf DetailView1.CurrentPageIndex = 3 Then
                        Schrägmessung_Antennenhöhe_initialisieren(txtAchsabsteckung_Antennenhöhe.Value)
                    End If
                End If
            End If

            _Messung_läuft = value
            ' The mode flags are taken from the page at the time of the set. Tabs are locked while
            ' measuring, so a stop happens on the same page and unlocks the same controls.
            _Messung_im_Absteckungmodus = (DetailView1.CurrentPageIndex = 2)
            _Messung_im_Achsabsteckungmodus = (DetailView1.CurrentPageIndex = 3)

            ' All these inputs are disabled while measuring and enabled again once it stops.
            txtPNR_N.Enabled = Not value
            cmdPNR_N.Enabled = Not value
            cmdNeupunktposition.Enabled = Not value

            If _Messung_im_Absteckungmodus Then
                txtPNR_Absteckung.Enabled = Not value
                cmdPNR_Absteckung.Enabled = Not value
                txtAbsteckung_Antennenhöhe.Enabled = Not value
                txtAbsteckung_Bemerkung.Enabled = Not value
                txtAbsteckung_SY.Enabled = Not value
                cmdAbsteckung_Übernehmen.Enabled = Not value
                cmdAbsteckung_Abbrechen.Enabled = Not value
            ElseIf _Messung_im_Achsabsteckungmodus Then
                txtSG_Punkt_A.Enabled = Not value
                cmdSG_Punkt_A.Enabled = Not value
                txtSG_Punkt_E.Enabled = Not value
                cmdSG_Punkt_E.Enabled = Not value
                txtSG_Punkt_N.Enabled = Not value
                cmdSG_Punkt_N.Enabled = Not value
                txtAchsabsteckung_Antennenhöhe.Enabled = Not value
                txtAchsabsteckung_Bemerkung.Enabled = Not value
                txtAchsabsteckung_SY.Enabled = Not value
                cmdSG_Übernehmen.Enabled = Not value
                cmdSG_Abbrechen.Enabled = Not value
            End If

            'alle Register sperren, die nicht als Übersicht dienen
            If _Messung_läuft Then
                DetailView1.Pages(0).PagingItem.Enabled = DetailView1.CurrentPageIndex = 0
                DetailView1.Pages(1).PagingItem.Enabled = DetailView1.CurrentPageIndex = 1
                DetailView1.Pages(2).PagingItem.Enabled = DetailView1.CurrentPageIndex = 2
                DetailView1.Pages(3).PagingItem.Enabled = DetailView1.CurrentPageIndex = 3
                DetailView1.Pages(4).PagingItem.Enabled = DetailView1.CurrentPageIndex = 4
                DetailView1.Pages(5).PagingItem.Enabled = DetailView1.CurrentPageIndex = 5
            Else
                DetailView1.Pages(0).PagingItem.Enabled = Not _Bearbeiten_Modus
                DetailView1.Pages(1).PagingItem.Enabled = True
                DetailView1.Pages(2).PagingItem.Enabled = Not _Bearbeiten_Modus
                DetailView1.Pages(3).PagingItem.Enabled = Not _Bearbeiten_Modus
                DetailView1.Pages(4).PagingItem.Enabled = Not _Bearbeiten_Modus
                DetailView1.Pages(5).PagingItem.Enabled = Not _Bearbeiten_Modus
            End If

            ' Runs after the new state is stored so the XYZ button reflects it, and the refresh
            ' repaints the tab states.
            XYZ_Koordinatenbutton_aktualisieren()
            cmdXYZ.Enabled = Not value
            DetailView1.Refresh()
        End Set
    End Property

#End Region

End Class
