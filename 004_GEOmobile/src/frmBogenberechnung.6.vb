' Code-behind for a calculation form with three input points, each having a point number, a
' position and a height. The constructor fills the cmbOA list and, on portrait screens, rearranges
' the layout and allows longer coordinate text. Berechnungszoom_initialisieren passes the three
' entered point numbers to the myfrmPunktmatrix form. Clicking one of four header labels toggles
' saving. Punktcode_in_Combobox converts between the cmbNeupunktArt index and a point code, and
' the index mapping changes with a global parameter.
Option Explicit On
Imports NorbeTia.Basis
Imports System
Imports System.Collections.Generic
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Basis.Klassen

Partial Public Class frmBogenberechnung
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Maximum number of characters for coordinate text: 7 by default, raised to 12 in the portrait
    ''' branch of the constructor.
    ''' </summary>
    Private _XY_Maximale_Anzahl_Zeichen As Integer = 7
    ''' <summary>
    ''' The VB array bound (2) is the upper index, so these three arrays each hold three entries,
    ''' indices 0 to 2, one per input point.
    ''' </summary>
    Private _Punkt(2) As Punkt
    Private _Punkt_Lagen(2) As Lage
    Private _Punkt_Höhen(2) As Höhe
    Private _Speichern_aktiv As Boolean = True
    Private _Speichern_Status_initialisiert As Boolean = False
    Private _PNR_wird_vervollständigt As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so that this form can handle the control's events with Handles clauses.
    ''' </summary>
    Private WithEvents Auswahlhilfe As New ctrlAuswahlhilfe
    Private _Auswahlhilfe_angezeigt As Boolean = False
    Private _txtPNR_LostFocus_läuft As Boolean = False
    Private _Letzte_Anzahl As Double = 0
    Private _Letzte_Bogenlänge As Double = 0
    Private _Berechnung_läuft As Boolean = False
    Private _Gespeicherte_Berechnungen_IDs As New List(Of Integer)
    Private _myctrlBitteWarten As New ctrlBitteWarten
    Private _Wechsle_zu_Neupunkt_Button_geklickt As Boolean = False

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-  Aufruf hinzu.

        Funktionen.Combobox_Liste_OA_Füllen(cmbOA)

        ' Portrait layout: the point-number button is narrowed to 70 and the Y/X headers move to
        ' their own centred row. The same block is repeated for points 1, 2 and 3.
        If Funktionen.ist_Hochformat_Bildschirm() Then
            _XY_Maximale_Anzahl_Zeichen = 12
            HeaderTitel.LabelAlignment = HorizontalAlignment.Center
            HeaderTitel2.NewLine = True
            HeaderTitel2.ItemWidth = -1
            HeaderTitel2.LabelAlignment = HorizontalAlignment.Center

            cmdPNR_1.ItemWidth = 70
            txtPNR_1.ItemWidth = -1
            'Punkt in einer eigenem Zeile
            Item1_XY.NewLine = True
            Item1_XY.ItemWidth = 60
            Item1_XY.Visible = True
            Header1Pkt_Y.LabelAlignment = HorizontalAlignment.Center
            Header1Pkt_Y.LabelWidth = 85
            Header1Pkt_Y.ItemWidth = 90
            Header1Pkt_X.LabelAlignment = HorizontalAlignment.Center
            Header1Pkt_X.LabelWidth = 85
            Header1Pkt_X.ItemWidth = 90

            cmdPNR_2.ItemWidth = 70
            txtPNR_2.ItemWidth = -1
            Item2_XY.NewLine = True
            Item2_XY.ItemWidth = 60
            Item2_XY.Visible = True
            Header2Pkt_Y.LabelAlignment = HorizontalAlignment.Center
            Header2Pkt_Y.LabelWidth = 85
            Header2Pkt_Y.ItemWidth = 90
            Header2Pkt_X.LabelAlignment = HorizontalAlignment.Center
            Header2Pkt_X.LabelWidth = 85
            Header2Pkt_X.ItemWidth = 90

            cmdPNR_3.ItemWidth = 70
            txtPNR_3.ItemWidth = -1
            Item3_XY.NewLine = True
            Item3_XY.ItemWidth = 60
            Item3_XY.Visible = True
            Header3Pkt_Y.LabelAlignment = HorizontalAlignment.Center
            Header3Pkt_Y.LabelWidth = 85
            Header3Pkt_Y.ItemWidth = 90
            Header3Pkt_X.LabelAlignment = HorizontalAlignment.Center
            Header3Pkt_X.LabelWidth = 85
            Header3Pkt_X.ItemWidth = 90

            lbR2.NewLine = True
            ' lbR2 moves to a new line and takes lbR1's label width and alignment, so the two
            ' labels line up under each other.
            lbR2.LabelWidth = lbR1.LabelWidth
            lbR2.LabelAlignment = lbR1.LabelAlignment
            lbR1.ItemWidth = -1
            lbR2.ItemWidth = -1

            HeaderNeupunkte.LabelAlignment = HorizontalAlignment.Center
            HeaderNeupunktposition.NewLine = True
            HeaderNeupunktposition.ItemWidth = -1
            HeaderNeupunktposition.LabelAlignment = HorizontalAlignment.Center

            ' The OK and cancel buttons share the row at y = 255, each 110 wide. Cancel starts at
            ' 125, which is 5 + 110 plus a 10-pixel gap.
            cmdOK.Size = New System.Drawing.Size(110, 29)
            cmdOK.Location = New System.Drawing.Point(5, 255)
            cmdAbbrechen.Size = New System.Drawing.Size(110, 29)
            cmdAbbrechen.Location = New System.Drawing.Point(125, 255)

            txtBogenlänge.NewLine = True
            txtBogenlänge.LabelWidth = 120
            txtBogenlänge.ItemWidth = -1
            ' Copies the label width of 120 so the arc-length and point-count labels line up.
            txtAnzahlBogenpunkte.LabelWidth = txtBogenlänge.LabelWidth
            txtAnzahlBogenpunkte.ItemWidth = -1
            cmbNeupunktArt.ItemWidth = -1
            txtPNR_N.ItemWidth = -1

            txtSY.LabelWidth = 35
            txtSY.ItemWidth = 110
            txtGST.LabelWidth = 35
            txtGST.ItemWidth = 110
            txtKST.LabelWidth = 35
            txtKST.ItemWidth = 110
            txtABM.LabelWidth = 40
            txtDES.LabelWidth = 40
            cmbOA.LabelWidth = 35
            cmbOA.ItemWidth = 140

            'Abstand: Leerzeilen sind zu klein für die große Schrift
            Item3.Height += 4
            Item12.Height += 4
            Item42.Height += 4
        End If
    End Sub

    Public Sub Berechnungszoom_initialisieren()
        ' The list order is point 1, 2, 3 and follows the text boxes. Empty text is passed on
        ' unchanged.
        Dim erg As New List(Of String)
        erg.Add(txtPNR_1.Text)
        erg.Add(txtPNR_2.Text)
        erg.Add(txtPNR_3.Text)
        ' Creates the point matrix form on first use, so the call below always has an instance to
        ' work on.
        If myfrmPunktmatrix Is Nothing Then
            myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        End If
        myfrmPunktmatrix.Berechnungszoom_initialisiere_Punkte(erg)
    End Sub

    ''' <summary>
    ''' Any of the four header labels toggles saving, so a second click restores the previous state.
    ''' </summary>
    Private Sub HeaderTitel_LabelClicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles HeaderTitel.LabelClicked, HeaderTitel2.LabelClicked, HeaderNeupunkte.LabelClicked, HeaderNeupunktposition.LabelClicked
        Me.Speichern_aktiv = Not Me.Speichern_aktiv
    End Sub

    Private Sub txtPNR_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_1.GotFocus, txtPNR_2.GotFocus, txtPNR_3.GotFocus
        Dim txt As Resco.Controls.DetailView.ItemTextBox = sender
        ' The whole text is selected only when there is some, so that typing on focus replaces the
        ' old point number.
        If Not txt.Text Is Nothing AndAlso txt.Text <> "" Then
            txt.SelectionStart = 0
            txt.SelectionLength = txt.Text.Length()
        End If
    End Sub


    ''' <summary>
    ''' Index mapping when the control-point option is on: 0 = Neubestimmung, 1 = Kontrollpunkt, 2 =
    ''' Ignorieren. When it is off: 0 = Neubestimmung, 1 = Ignorieren. Any other index, including -1
    ''' for no selection, gives Neubestimmung.
    ''' </summary>
    Private Property Punktcode_in_Combobox() As Berechnungsschritt.mögliche_Punktcodes
        Get
            If Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten Then
                Select Case cmbNeupunktArt.SelectedIndex
                    Case 1
                        Return Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                    Case 2
                        Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Case Else
                        Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                End Select
            Else
                Select Case cmbNeupunktArt.SelectedIndex
                    Case 1
                        Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Case Else
                        Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                End Select
            End If

        End Get
        Set(ByVal value As Berechnungsschritt.mögliche_Punktcodes)
            ' This is the inverse of the getter. With the option off, Kontrollpunkt has no entry
            ' of its own and falls through to index 0, so reading the property afterwards returns
            ' Neubestimmung.
            If Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten Then
                Select Case value
                    Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren : cmbNeupunktArt.SelectedIndex = 2
                    Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt : cmbNeupunktArt.SelectedIndex = 1
                    Case Else : cmbNeupunktArt.SelectedIndex = 0
                End Select
            Else
                Select Case value
                    Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren : cmbNeupunktArt.SelectedIndex = 1
                    Case Else : cmbNeupunktArt.SelectedIndex = 0
                End Select
            End If
        End Set
    End Property

End Class
