' Builds the parameter dialog's starting state: the constructor adjusts the layout of the page
' items, fills the selection lists and stores whether cancelling is allowed. The lists are filled
' with fixed values, with enum-derived error limits, and with antenna types filtered by hardware
' and licence. Portrait screens get a separate layout pass per tab. ReInit lets an existing
' instance change the cancel permission later. The Disposed handler releases the selection-help
' control and the three GNSS sub-controls, which are separate objects held in fields.
Imports Resco.Controls.DetailView
Imports NorbeTia.GPS
Imports NorbeTia.GPS.GPS_Antenne_Basis

Partial Public Class frmParameter
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Starts True and is overwritten by the constructor argument. Only ReInit also pushes it onto
    ''' cmdAbbrechen.Enabled; the constructor just stores it.
    ''' </summary>
    Private _Abbrechen_Erlaubt As Boolean = True
    Private _Lagestaten_aus_XML As New List(Of Lagestatus)
    Private _Lagestaten_Projekt As New List(Of Lagestatus)
    Private _Höhenstaten_aus_XML As New List(Of Höhenstatus)
    Private _Höhenstaten_Projekt As New List(Of Höhenstatus)
    ''' <summary>
    ''' VB array bound 8 gives nine slots, indices 0 to 8.
    ''' </summary>
    Private _nächste_PNR_zu_Objektart(8) As String
    Private _Berechnung_läuft As Boolean = False
    ''' <summary>
    ''' WithEvents lets handlers bind to this control through Handles clauses. It is created
    ''' together with the form and disposed in frmParameter_Disposed.
    ''' </summary>
    Private WithEvents Auswahlhilfe As New ctrlAuswahlhilfe
    Private _Auswahlhilfe_angezeigt As Boolean = False
    Private _anzeige_wird_aufgebaut As Boolean = False
    Private _cmbGNSS_Antenne_Changed As Boolean = False
    Private _Transformationssatz As String = String.Empty
    Private _Internetprofile As New List(Of Internetprofil)
    Private _RTK_Profile As New List(Of RTK_Profil)
    Private _cmbPNR_als_nächstes_läuft As Boolean = False

    ''' <summary>
    ''' Abbrechen_Erlaubt defaults to True, so callers that omit it get a cancellable dialog.
    ''' </summary>
    Public Sub New(Optional Abbrechen_Erlaubt As Boolean = True)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        If INI_Wert_lesen(INIWert.PNR_OA_Automatik_verschiedene_Nummernbereiche) = "1" Then
            ' With separate number ranges enabled, the text field drops its label and stays on the
            ' same line, so the now visible combo can sit beside it.
            txtPNR_als_nächstes.Label = " "
            txtPNR_als_nächstes.LabelWidth = 0
            txtPNR_als_nächstes.NewLine = False
            cmbPNR_als_nächstes.Visible = True
        End If

        ' The page break is hidden regardless of screen orientation.
        ItemPageBreak_Disto.Visible = False

        ' Everything up to the matching End If runs only on portrait screens. Landscape keeps the
        ' designer layout apart from the steps after it.
        If ist_Hochformat_Bildschirm() Then
            cmdOK.Size = New Size(110, 29)
            ' The two buttons are each 110 wide at x 5 and x 125, leaving a 10 pixel gap on the
            ' same row at y 288.
            cmdOK.Location = New Point(5, 288)
            cmdAbbrechen.Size = New Size(110, 29)
            cmdAbbrechen.Location = New Point(125, 288)

            ItemPageBreak1.Text = "&Grundeinstellung"

            ItemPageBreak2.Text = ItemPageBreak2.Text.Trim
            ItemPageBreak3.Text = ItemPageBreak3.Text.Trim
            ItemPageBreak4.Text = ItemPageBreak4.Text.Trim
            ItemPageBreak_MideVo1.Text = ItemPageBreak_MideVo1.Text.Trim


            '--------------
            'Reiter 1
            '--------------

            Dim _PNR_als_nächsten_Platz_belegen As Integer = 0
            ' Same INI check as above. The combo height is recorded so the spacer below can give
            ' that space back.
            If INI_Wert_lesen(INIWert.PNR_OA_Automatik_verschiedene_Nummernbereiche) = "1" Then
                cmbPNR_als_nächstes.Style = RescoItemStyle.LabeledTextBox
                cmbPNR_als_nächstes.Label = "nächste Neu-PNR:"
                cmbPNR_als_nächstes.ItemWidth = 135
                txtPNR_als_nächstes.Style = RescoItemStyle.LabeledTextBox
                ' Example: a combo height of 20 makes Item27 52 instead of 72, so tab 1 keeps its
                ' overall height.
                _PNR_als_nächsten_Platz_belegen = cmbPNR_als_nächstes.Height
            End If
            cmbSpeichernVorwahl.Style = RescoItemStyle.LabeledTextBox
            cmbBundesland.ItemWidth = -1 ' nicht erkennbar, wieso das so extrem viel Platz in der Breite braucht

            chkErsterStandpunktÖrtlich_Codierung_auswerten.Text = "1. ört. Standpunkt: Punktcodes ausw."
            Item27.Height = 72 - _PNR_als_nächsten_Platz_belegen

            cmdGrund_als_Standard.LabelWidth = 0
            cmdGrund_als_Standard.Height = 20
            cmdGrund_als_Standard.ItemWidth = -1

            '----
            ' Reiter 2 - GNSS
            '----
            cmbGNSS_Antenne.LabelWidth = 90
            ' Tab 2 labels share width 90 and items width 240, so labels and fields line up in
            ' columns.
            cmbGNSS_Antenne.Label = "Antenne:"

            'Keine andere Mojligkeit gefunden die Seriennummer einen neuen Haken zusetzen
            txtGNSS_Seriennummer.NewLine = True
            txtGNSS_Seriennummer.LabelWidth = 90

            cmbGNSS_Schnittstelle.LabelWidth = 90
            cmbGNSS_Schnittstelle.ItemWidth = 240
            ItemGNSS_SchnittstelleTrenner.Visible = True
            ItemGNSS_SchnittstelleTrenner.NewLine = True
            cmdGNSS_Schnittstelle_Konfigurieren.NewLine = True
            cmdGNSS_Schnittstelle_Konfigurieren.Style = RescoItemStyle.DefaultOneTouch
            cmdGNSS_Schnittstelle_Konfigurieren.LabelWidth = 90
            cmdGNSS_Schnittstelle_Konfigurieren.ItemWidth = 240

            ItemGNSS_Trenner_1.Height = 8

            cmbGNSS_Internetzugang.LabelWidth = 90
            cmbGNSS_Internetzugang.ItemWidth = 240

            ItemGNSS_Trenner_3.ItemWidth = 90
            ' Each new Font keeps the family of the current font and only forces size 7 regular,
            ' so the three small buttons fit on one 150 wide row.
            cmdGNSS_INET_neu.TextFont = New Font(cmdGNSS_INET_neu.TextFont.Name, 7, FontStyle.Regular)
            cmdGNSS_INET_neu.ItemWidth = 50
            cmdGNSS_INET_bearbeiten.TextFont = New Font(cmdGNSS_INET_bearbeiten.TextFont.Name, 7, FontStyle.Regular)
            cmdGNSS_INET_bearbeiten.Text = "bearb."
            cmdGNSS_INET_bearbeiten.ItemWidth = 50
            cmdGNSS_INET_löschen.TextFont = New Font(cmdGNSS_INET_löschen.TextFont.Name, 7, FontStyle.Regular)
            cmdGNSS_INET_löschen.Text = "lösch."
            cmdGNSS_INET_löschen.ItemWidth = 50

            cmbGNSS_RTK_Profil.LabelWidth = 90
            cmbGNSS_RTK_Profil.ItemWidth = 240

            ItemGNSS_Trenner_6.ItemWidth = 90
            cmdGNSS_RTK_neu.TextFont = New Font(cmdGNSS_RTK_neu.TextFont.Name, 7, FontStyle.Regular)
            cmdGNSS_RTK_neu.ItemWidth = 50
            cmdGNSS_RTK_bearbeiten.TextFont = New Font(cmdGNSS_RTK_bearbeiten.TextFont.Name, 7, FontStyle.Regular)
            cmdGNSS_RTK_bearbeiten.Text = "bearb."
            cmdGNSS_RTK_bearbeiten.ItemWidth = 50
            cmdGNSS_RTK_löschen.TextFont = New Font(cmdGNSS_RTK_löschen.TextFont.Name, 7, FontStyle.Regular)
            cmdGNSS_RTK_löschen.Text = "lösch."
            cmdGNSS_RTK_löschen.ItemWidth = 50

            ItemGNSS_Trenner_4.Height = 8
            Item24.Height += 2
            Item26.Height += 2
            ItemGNSS_Trenner_7.Height += 2
            Item20.Height += 2

            cmdGNSS_Einstellungen.LabelWidth = 90
            cmdGNSS_Einstellungen.Text = "allg. Einstellungen"

            cmdGNSS_als_Standard.LabelWidth = 0
            cmdGNSS_als_Standard.Height = 20
            cmdGNSS_als_Standard.ItemWidth = -1


            '-------
            'Reiter 2 Rest
            '------
            cmbTachymetertyp.Label = "Tachymeter:"
            cmbTachymetertyp.LabelWidth = 85
            cmbTachymeterSchnittstelle.LabelWidth = 85
            ItemcmdBluetooth_Platzhalter.ItemWidth = 85
            cmbFunkLinknummer.Label = "Alrinor-Linknr.:"
            cmbFunkLinknummer.LabelWidth = 85
            ' Relative change: the link number combo becomes 55 narrower than its designer width,
            ' not a fixed size.
            cmbFunkLinknummer.ItemWidth -= 55
            cmbLinExzArt.LabelWidth = 85
            cmbSollwertabsteckung.Label = "Sollwertabs.:"
            cmbSollwertabsteckung.LabelWidth = 85
            ' Extra height on the spacer keeps the "als Standard" button lower on the tab.
            Item17.Height += 54

            cmdPolar_als_Standard.LabelWidth = 0
            cmdPolar_als_Standard.Height = 20
            cmdPolar_als_Standard.ItemWidth = -1

            'Reiter 3
            cmbLST.Label = "akt. LST:"
            cmbLST.LabelWidth = 60
            cmbLST.ItemWidth = 120
            txtoptionale_LST.Label = "opt. LST:"
            txtoptionale_LST.LabelWidth = 60
            txtoptionale_LST.ItemWidth = 180
            cmdAuswahl.ItemWidth = 60
            cmbVorschrift.LabelWidth = 115
            cmbFehlergrenze.LabelWidth = 115
            cmdmittlRechtswert.ItemWidth = 115
            cmdmittlGelHöhe.ItemWidth = 115

            ItemTrenner_Erdradius.Visible = True
            ItemTrenner_Erdradius.NewLine = True
            ItemTrenner_Erdradius.Height = 4
            txtErdradius.NewLine = True
            txtErdradius.LabelWidth = 120
            txtErdradius.ItemWidth = 190
            ItemTrenner_Faktor.Visible = True
            ItemTrenner_Faktor.NewLine = True
            ItemTrenner_Faktor.Height = 8
            headerFakt.NewLine = True
            headerFakt.LabelWidth = 0
            ' All four corners are OR-combined so the factor header is rounded on every side.
            headerFakt.RoundedCorner = RoundedCornerStyles.TopLeft Or RoundedCornerStyles.TopRight Or RoundedCornerStyles.BottomLeft Or RoundedCornerStyles.BottomRight
            headerFakt.TextAlign = HorizontalAlignment.Center
            headerFakt.Text = "Faktor: 1.0000000"
            Item13.Height += 2


            'Reiter 4
            cmdLSTalsStandard.LabelWidth = 0
            cmdLSTalsStandard.Height = 20
            cmdLSTalsStandard.ItemWidth = -1
            cmbHST.Label = "akt. HST:"
            cmbHST.LabelWidth = 60
            cmbHST.ItemWidth = 120

            itmHSTBeschreibung.Style = RescoItemStyle.LabeledTextBox

            cmbUndulationstabelle.Style = RescoItemStyle.LabeledTextBox

            Item34.Height += 22

            cmdHSTalsStandard.LabelWidth = 0
            cmdHSTalsStandard.Height = 20
            cmdHSTalsStandard.ItemWidth = -1

        End If

        ' The undulation table is hidden only when the geoid module is outside the licence and no
        ' licence-free database exists. Even when it stays visible, the last step of the
        ' constructor disables it.
        If Lizenz.Modul_Geoid = Lizenz.Modulstatus.nicht_im_Lizenzumfang Then
            If Not Geoid_Höhen_SQLite.Lizenzfreie_Datenbank_vorhanden Then
                cmbUndulationstabelle.Visible = False
            End If
        End If

        _Abbrechen_Erlaubt = Abbrechen_Erlaubt
        'GNSS_Antennentypen
        Dim L_Antennentypen As List(Of String) = Global.NorbeTia.GPS.GPS_Antenne_Basis.GNSS_Antennentypen()
        ' The descriptions of two antenna types are resolved first, so the loop can filter by
        ' comparing display strings.
        Dim Antenne_NRC700 As String = Global.NorbeTia.GPS.GPS_Antenne_Basis.Bezeichnung_zu_Antennentyp(Global.NorbeTia.GPS.GPS_Antenne_Basis.mögliche_Antennentypen.Novatel_GPS_700)
        Dim Antenne_Trimble As String = Global.NorbeTia.GPS.GPS_Antenne_Basis.Bezeichnung_zu_Antennentyp(Global.NorbeTia.GPS.GPS_Antenne_Basis.mögliche_Antennentypen.Trimble_GPS_5700_5800_R8)
        For Each Antenne As String In L_Antennentypen
            If Antenne = Antenne_NRC700 Then
                ' One antenna is offered only on devices reporting a supported GPS module. The
                ' next is offered only when the licensed office name contains a given substring,
                ' compared in lower case. All other types are always added.
                If Softlock.Geräteinformationen.hat_unterstütztes_GPS_Modul Then
                    cmbGNSS_Antenne.Add(Antenne)
                End If
            ElseIf Antenne = Antenne_Trimble Then
                If Lizenz.Büroname.ToLower.Contains("ixritra") Then
                    cmbGNSS_Antenne.Add(Antenne)
                End If
            Else
                cmbGNSS_Antenne.Add(Antenne)
            End If
        Next
        cmbFehlergrenze.Clear()
        ' The count of enum values drives the loop, and each index 0 to count-1 is passed to
        ' Bezeichnung_zu_Fehlergrenze. Indices with an empty or Nothing description are skipped,
        ' so a combo position need not equal the loop index.
        Dim anz_Fehlergrenzen As Integer = OpenNETCF.Enum2.GetValues(GetType(Fehlergrenzen.mögliche_Fehlergrenzen)).Length
        For i As Integer = 0 To anz_Fehlergrenzen - 1
            Dim _Bez_Fehlergrenzen As String = Fehlergrenzen.Bezeichnung_zu_Fehlergrenze(i)
            If Not String.IsNullOrEmpty(_Bez_Fehlergrenzen) Then _
                cmbFehlergrenze.Add(Fehlergrenzen.Bezeichnung_zu_Fehlergrenze(i))
        Next

        cmbFunkKanal.Clear()
        ' Channels 1 to 30 are added as text, so combo index 0 is channel 1.
        For k As Integer = 1 To 30
            cmbFunkKanal.Add(k.ToString)
        Next
        cmbFunkNetzwerkID.Clear()
        ' Network IDs 1 to 255, again shifted by one against the combo index.
        For k As Integer = 1 To 255
            cmbFunkNetzwerkID.Add(k.ToString)
        Next
        ' Choices the designer leaves empty, in the order the callers read the index or text
        For Each s As String In {"Gauß-Krüger", "UTM", "lokal"} : cmbVorschrift.Add(s) : Next
        For Each s As String In {"LExz. schräg", "LExz. schräg (x)", "LExz. rechtwinklig"} : cmbLinExzArt.Add(s) : Next
        For Each s As String In {"Hz anfahren", "Hz und V anfahren"} : cmbSollwertabsteckung.Add(s) : Next
        For Each s As String In {"speichern", "nicht speichern"} : cmbSpeichernVorwahl.Add(s) : Next
        ' Link numbers start at 0, so here combo index and displayed value coincide, 0 to 15.
        For k As Integer = 0 To 15 : cmbFunkLinknummer.Add(k.ToString) : Next
        ' Sixteen state abbreviations. Their order fixes the index each one gets in the combo.
        For Each s As String In {"BW", "BY", "BE", "BB", "HB", "HH", "HE", "MV", "NI", "NW", "RP", "SL", "SN", "ST", "SH", "TH"} : cmbBundesland.Add(s) : Next
        ' Set last, after the licence check above, so the table combo always starts disabled.
        cmbUndulationstabelle.Enabled = False
    End Sub

    ''' <summary>
    ''' Stores the new permission and applies it to the cancel button straight away, for reuse of an
    ''' existing form.
    ''' </summary>
    Public Sub ReInit(Optional Abbrechen_Erlaubt As Boolean = True)
        _Abbrechen_Erlaubt = Abbrechen_Erlaubt
        cmdAbbrechen.Enabled = _Abbrechen_Erlaubt
    End Sub

    ''' <summary>
    ''' Runs once the form is disposed. Each GNSS sub-control field stays Nothing until its control
    ''' is created, hence the checks before Dispose.
    ''' </summary>
    Private Sub frmParameter_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If Auswahlhilfe IsNot Nothing Then Auswahlhilfe.Dispose()
        If _ctrlGNSS_allgemeine_Einstellungen IsNot Nothing Then _ctrlGNSS_allgemeine_Einstellungen.Dispose()
        If _ctrlGNSS_Internetzugang IsNot Nothing Then _ctrlGNSS_Internetzugang.Dispose()
        If _ctrlGNSS_RTK_Profil IsNot Nothing Then _ctrlGNSS_RTK_Profil.Dispose()
    End Sub

End Class
