' Holds the working state of a point-transformation form and shows how that state reaches the
' screen and is cleared when the form closes. The state includes separate source-side and
' target-side lists of points, position parts, height parts and old-point flags, a list of new
' points, and many flags for checks in progress or changes made by code. Two private properties
' update the title button text and the save-indicator images each time they are set. The public
' read-only properties derive transformation values from controls or from the stored TrafoVar. The
' constructor fits both grids to the screen width and, on portrait screens, shrinks fonts and
' rearranges items. The Closing handler saves edited inputs, decides whether the calculation being
' edited is deleted, and resets per-session state.
Imports NorbeTia

Partial Public Class frmTransformation
    Inherits MideVo_Controls.Form

#Region "   Deklarationen"
    '---------------------------------------------------------------------------
    'Deklaration von Globalen Variablen mit Getter / Setter
    '---------------------------------------------------------------------------
#Region "   Private"
    ''' <summary>
    ''' Source and target collections are declared in pairs with matching element types, and each is
    ''' created empty when the form instance is built.
    ''' </summary>
    Private _Punkte_Ursprung As New List(Of Punkt)
    Private _Punkte_Ziel As New List(Of Punkt)
    Private _Lagen_Ursprung As New List(Of Lage)
    Private _Lagen_Ziel As New List(Of Lage)
    Private _Höhen_Ursprung As New List(Of Höhe)
    Private _Höhen_Ziel As New List(Of Höhe)
    Private _ist_Altpunkt_Ursprung As New List(Of Boolean)
    Private _ist_Altpunkt_Ziel As New List(Of Boolean)

    ''' <summary>
    ''' Indexed by Position_aktuell; the Closing handler reads _Neupunkte(Position_aktuell) when
    ''' exactly one new point exists, so the position must be 0 in that case.
    ''' </summary>
    Private _Neupunkte As New List(Of Neupunkt)

    Private _Neuauswertung_wurde_abgebrochen As Boolean = False
    Private _Position_aktuell As Integer = 0
    ''' <summary>
    ''' The setter writes a 1-based label. Value 0 with five new points shows "Pos. 1 / 5", and
    ''' portrait screens overwrite it with "Position 1 von 5". The count is read only at set time,
    ''' so the label goes stale if _Neupunkte changes without the property being set again.
    ''' </summary>
    Private Property Position_aktuell() As Integer
        Get
            Return _Position_aktuell
        End Get
        Set(ByVal value As Integer)
            _Position_aktuell = value
            cmdTitel3B.Text = "Pos. " & (value + 1) & " / " & _Neupunkte.Count
            If Funktionen.ist_Hochformat_Bildschirm Then
                cmdTitel3B.Text = "Position " & (value + 1) & " von " & _Neupunkte.Count
            End If
        End Set
    End Property

    ''' <summary>
    ''' The field starts as True, but that initializer bypasses the setter, so the indicator images
    ''' stay unset until the property is first assigned.
    ''' </summary>
    Private _Speichern_aktiv As Boolean = True
    Private Property Speichern_aktiv() As Boolean
        Get
            Return _Speichern_aktiv
        End Get
        Set(ByVal value As Boolean)
            _Speichern_aktiv = value

            ' The disk image is the same in both states; only the second image of each pair
            ' switches between the yes and no pictures.
            ItemPicture_Speichern1.Image = Globale_Objekte.Image_Speichern_Titelleiste_Disk
            ItemPicture_Speichern11.Image = Globale_Objekte.Image_Speichern_Titelleiste_Disk
            ItemPicture_Speichern21.Image = Globale_Objekte.Image_Speichern_Titelleiste_Disk
            If _Speichern_aktiv Then
                ItemPicture_Speichern2.Image = Globale_Objekte.Image_Speichern_Titelleiste_Ja
                ItemPicture_Speichern12.Image = Globale_Objekte.Image_Speichern_Titelleiste_Ja
                ItemPicture_Speichern22.Image = Globale_Objekte.Image_Speichern_Titelleiste_Ja
            Else
                ItemPicture_Speichern2.Image = Globale_Objekte.Image_Speichern_Titelleiste_Nein
                ItemPicture_Speichern12.Image = Globale_Objekte.Image_Speichern_Titelleiste_Nein
                ItemPicture_Speichern22.Image = Globale_Objekte.Image_Speichern_Titelleiste_Nein
            End If

            ' The first assignment only marks the status as initialized and makes no sound; each
            ' later assignment while the form is visible beeps. Closing never clears
            ' _Speichern_Status_initialisiert, so once the form has been shown and set, later sets
            ' on a reopened form beep as well.
            If Me.Visible AndAlso _Speichern_Status_initialisiert Then
                Beep()
            End If
            _Speichern_Status_initialisiert = True

            ' The image swaps happen inside DetailView1, so the view is refreshed to redraw them.
            DetailView1.Refresh()
        End Set
    End Property
    Private _Speichern_Status_initialisiert As Boolean = False
    Private _LST_Combobox_wird_per_Code_geändert As Boolean = False
    Private _Polarpunkt_Transformation_WaitCursor As Boolean = False
    Private _itmFüller_Seite_2_Ausgangshöhe As Integer = -1

    Private _PNR_N_zuletzt_in_Vervollständigung As String = ""
    Private _Zelle_beibehalten As Boolean = False
    Private _Zelle_beibehalten_X As Integer = 0
    Private _Zelle_beibehalten_Y As Integer = 0
    Private _Validierung_läuft As Boolean = False
    Private _Transformationssatz_gespeichert As Boolean = False

    'Auswahlhilfe für Strecken
    Private WithEvents _ctrlStrecken As New ctrlAuswahlhilfe

    Private _Seite1_dirty As Boolean = False

    'Berechnung von Strecken
    Private _Berechnung_läuft As Boolean = False
    Private _Berechnung As New Polarpunktberechnung_MideVo
    Private _Berechnung_Strecken As New List(Of String)
    Private _Berechnung_dStrDiff As New List(Of Double)
    Private _mehr_als_zwei_Passpunkte As Boolean = False

    'Für Aktualisierung der Anzahl der bereits existierender Punkte im Grid sowie in den Überschriften
    Private _Neupunktseite_Anzahl_gefundene_Punkte_aktualisieren_CACHE_PNR_ALT As String = String.Empty
    Private _Neupunktseite_Anzahl_gefundene_Punkte_aktualisieren_CACHE_PNR_NEU As String = String.Empty
    Private _Neupunktseite_Anzahl_gefundene_Punkte_aktualisieren_CACHE_Anzahl As Integer = 0


    Private _Verarbeite_Tastendruck As Boolean = False

    Private WithEvents Auswahlhilfe As New ctrlAuswahlhilfe
    Private _Auswahlhilfe_angezeigt As Boolean = False
    Private _Auswahlhilfe_Item As ItemTextBox_MideVo = Nothing
    Private _txt_PNR_alt_geändert As Boolean = False
    Private _txtPNR_alt_Prüfung_läuft As Boolean = False

    Private _PNR_Liste_Ursprung As New List(Of String)
    Private _PNR_Liste_Ziel As New List(Of String)
    Private _PNR_Liste_Aktiv As New List(Of String)
    Private _zuletzt_gewählter_LST As String = ""

    Private _Polarpunkt_Transformation As Boolean = False
    Private _Polarpunkt_Transformation_Standpunktnummer As String = ""
    Private _Polarpunkte_Punktcodes As New List(Of Berechnungsschritt.mögliche_Punktcodes)
    Private _ist_Bearbeitenmodus_Automatik As Boolean = False

    ''' <summary>
    ''' Double.MinValue marks that no station height is set; Closing restores this value and also
    ''' hides itmStandpunkthöhe.
    ''' </summary>
    Private _Standpunkthöhe As Double = Double.MinValue
    Private _Polar_mit_Höhenberechnung As Boolean = False
    Private _Polarpunkte_Höhenanschluss As New List(Of Polarpunkt)
    Private _Polarpunkte As New List(Of Polarpunkt)
#End Region

#Region "   Public"
    Public Property Neuauswertung_wurde_abgebrochen() As Boolean
        Get
            Return _Neuauswertung_wurde_abgebrochen
        End Get
        Set(ByVal value As Boolean)
            _Neuauswertung_wurde_abgebrochen = value
        End Set
    End Property
    ''' <summary>
    ''' Returns 0.0 when the field is empty or not numeric. When the field is numeric and _Paßpunkte
    ''' exists, the stored Verdr is returned and the typed value is ignored. Only without _Paßpunkte
    ''' is the typed value converted through Gradmaß_zu_Bogenmaß.
    ''' </summary>
    Public ReadOnly Property Verdrehung() As Double
        Get

            If itmVerdrehung.Value IsNot Nothing AndAlso IsNumeric(itmVerdrehung.Value) Then
                If _Paßpunkte IsNot Nothing Then
                    Return _Paßpunkte.Verdr
                Else
                    Return Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(CDbl(itmVerdrehung.Value))
                End If
            Else
                Return 0.0
            End If

        End Get
    End Property
    Public ReadOnly Property Restklaffen_verteilen() As Boolean
        Get
            ' Only index 0 yields True; every other index, including -1 when nothing is selected,
            ' yields False.
            Return cmbRestklaffenVerteilen.SelectedIndex = 0
        End Get
    End Property
    Public ReadOnly Property Maßstab() As Double
        Get
            ' CDbl parses the combo text with the current culture and throws for empty or
            ' non-numeric text.
            Return CDbl(cmbMaßstab.Text)
        End Get
    End Property
    Public ReadOnly Property PNR_Liste_Ursprung() As List(Of String)
        Get
            ' Each of the three list getters reruns
            ' Berechnung_Ausgangswerte_Punktlisten_initialisieren on every read, so each access
            ' pays that cost and returns the field as it stands afterwards.
            Berechnung_Ausgangswerte_Punktlisten_initialisieren()
            Return _PNR_Liste_Ursprung
        End Get
    End Property
    Public ReadOnly Property PNR_Liste_Ziel() As List(Of String)
        Get
            Berechnung_Ausgangswerte_Punktlisten_initialisieren()
            Return _PNR_Liste_Ziel
        End Get
    End Property
    Public ReadOnly Property PNR_Liste_Aktiv() As List(Of String)
        Get
            Berechnung_Ausgangswerte_Punktlisten_initialisieren()
            Return _PNR_Liste_Aktiv
        End Get
    End Property

    Public ReadOnly Property TrafoVar() As Polarpunktberechnung_MideVo.TrafoVar
        Get
            ' Returns _Paßpunkte as is, which can be Nothing; Verdrehung checks for that case
            ' before it reads Verdr.
            Return _Paßpunkte
        End Get
    End Property
#End Region

#End Region

#Region "   Konstruktor Trafo"
    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()


        'Schriften bei Hochformat anpassen
        '---------------------------------------------------------------------------
        StylePNR_Neupunkt.ForeColor = Globale_Objekte.Farbe_Koordinaten_NEU

        ' Both grids are pinned to the left edge and stretched to the full screen width in every
        ' orientation, before any portrait-only adjustments.
        Grid_Paßpunkte.Location = New Point(0, Grid_Paßpunkte.Location.Y)
        Grid_Paßpunkte.Width = Funktionen.Bildschirm_width

        Grid_Ergebnisse.Location = New Point(0, Grid_Ergebnisse.Location.Y)
        Grid_Ergebnisse.Width = Funktionen.Bildschirm_width


        ' Everything below applies only on portrait screens and changes the designer layout by
        ' fixed amounts, so any later change to designer positions shifts these results as well.
        If Funktionen.ist_Hochformat_Bildschirm Then
            'Seitenüberschriften anpassen
            For I As Integer = 0 To DetailView1.Pages.Count - 1
                ' Trimming removes leading and trailing spaces from each page tab caption so the
                ' narrower screen can fit them.
                DetailView1.Pages(I).PagingItem.Text = DetailView1.Pages(I).PagingItem.Text.Trim
            Next

            'Schriften anpassen
            StyleNormalE.Font = New Font("Tahoma", 8, FontStyle.Regular)
            StyleNr.Font = New Font("Tahoma", 8, FontStyle.Regular)
            StylePNR.Font = New Font("Tahoma", 8, FontStyle.Regular)
            StylePNR_Neupunkt.Font = New Font("Tahoma", 8, FontStyle.Regular)

            StyleTitel.Font = New Font("Tahoma", 8, FontStyle.Bold)
            StyleTitelE.Font = New Font("Tahoma", 8, FontStyle.Bold)


            'Seite 1: Paßpunkte------------------------------------------
            'Überschrift breit
            HeaderTitel.LabelAlignment = HorizontalAlignment.Center

            'Headerbutton aufteilen
            HeaderTitelB.NewLine = True
            HeaderTitelB.LabelAlignment = HorizontalAlignment.Center
            HeaderTitelB.ItemWidth = -1

            'Spaltenbreite verkleinern
            colPNR_alt.MinimumWidth = 85
            colPNR_neu.MinimumWidth = 70
            colAktiv.MinimumWidth = 35

            colNr.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.ToHeader
            colPNR_alt.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.ToHeader
            colPNR_neu.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.ToHeader
            colAktiv.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.ToCells


            Grid_Paßpunkte.ScrollBars = ScrollBars.Both

            ' Offsets are added to the designer values, not assigned, so the grid ends 25 pixels
            ' lower and 10 pixels taller than designed.
            Grid_Paßpunkte.Top += 25
            Grid_Paßpunkte.Height += 10
            Item3.Height += 30

            'Länge der Labels einstellen
            itmLST_neu.NewLine = True
            ' Copying the label width from cmbLST_alt makes the two station fields line up now
            ' that itmLST_neu starts its own line.
            itmLST_neu.LabelWidth = cmbLST_alt.LabelWidth


            'Seite 2: Ergebnisse------------------------------------------
            'Überschrift breit
            HeaderTitel2.LabelAlignment = HorizontalAlignment.Center

            'Headerbutton aufteilen
            HeaderTitel2B.NewLine = True
            HeaderTitel2B.LabelAlignment = HorizontalAlignment.Center
            HeaderTitel2B.ItemWidth = -1


            ' Like the first page's grid, the results grid keeps its designer height and is moved
            ' down by 55 pixels.
            Grid_Ergebnisse.Top += 55
            Grid_Ergebnisse.ScrollBars = ScrollBars.Both

            colPNR.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.ToCells

            ColDS.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.ToHeader
            ColDS1.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.ToHeader
            ColR.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.ToHeader

            ColDS.MinimumWidth = 40
            ColDS1.MinimumWidth = 40
            ColR.MinimumWidth = 40


            'Maximale Lage- und Höhendifferenz eine Zeile tiefer
            itmMaxDH.NewLine = True
            itmMaxDH.LabelWidth = 80


            itmVerdrehung.NewLine = True
            itmVerdrehung.LabelWidth = 80


            cmdGrafik.NewLine = True
            cmdGrafik.LabelHeight = 4

            cmdTransformation.LabelHeight = 4


            itmDS_erlaubt.NewLine = True
            itmDS_erlaubt.LabelWidth = 80

            'Seite 3: Neupunkte
            'Überschrift breit
            HeaderTitel3.LabelAlignment = HorizontalAlignment.Center

            'Headerbutton aufteilen
            cmdTitel3B.NewLine = True
            cmdTitel3B.ItemWidth = -1


            txtPNR_alt.ItemWidth = -1
            txtPNR_neu.ItemWidth = -1

            ' The four navigation buttons share one size and sit on one row at y 250, spaced 60
            ' pixels apart starting at x 12.
            cmdLinksNeu.Size = New Size(36, 29)
            cmdLinksNeu.Location = New Point(12, 250)
            cmdRechtsNeu.Size = New Size(36, 29)
            cmdRechtsNeu.Location = New Point(72, 250)
            cmdHinzu.Size = New Size(36, 29)
            cmdHinzu.Location = New Point(132, 250)
            cmdLöschen.Size = New Size(36, 29)
            cmdLöschen.Location = New Point(192, 250)

            txtNeupunkt_SY.LabelWidth = 35
            txtNeupunkt_SY.ItemWidth = 110
            txtNeupunkt_GST.LabelWidth = 35
            txtNeupunkt_GST.ItemWidth = 110
            txtNeupunkt_KST.LabelWidth = 35
            txtNeupunkt_KST.ItemWidth = 110

            txtNeupunkt_ABM.LabelWidth = 40
            txtNeupunkt_DES.LabelWidth = 40
            cmbNeupunkt_OA.LabelWidth = 40

            cmbNeupunkt_Art.ItemWidth = -1

            Item12.Height += 10
        End If

    End Sub
#End Region

#Region "Funktionen des Designers"
    '---------------------------------------------------------------------------
    'Funktionen des Designers
    '---------------------------------------------------------------------------

    Public Sub Reset_BearbeitenModus()
        ' Clears only the two mode flags. Unlike Closing, it leaves the edited calculation, its
        ' input values and all other session state as they are.
        _Bearbeiten_Modus = False
        _Polarpunkt_Transformation = False
    End Sub

    ''' <summary>
    ''' The steps follow the form order. Saving comes first, then recalculation, then the update of
    ''' the displayed new point, then the deletion decision, and only after that are the references
    ''' cleared. Reordering them would lose data or act on references that are already cleared.
    ''' </summary>
    Private Sub frmTransformation_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'ACHTUNG: Dieser Code folgt der Formularreihenfolge

        'Speichern
        '-----------------------------------------------
        If _Seite1_dirty OrElse _Bearbeiten_Modus Then
            ' Saving runs when page 1 has changed or edit mode is on; recalculation follows only
            ' outside edit mode.
            Berechnung_Ausgangswerte_Speichern()

            If Not _Bearbeiten_Modus Then
                'Nach Speichern neu berechnen und Grafik aktualisieren
                Punkte_neu_berechnen()
            End If

        End If

        ' Runs on every close, whether or not anything was saved above.
        Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)


        'Berechnung zum Bearbeiten löschen, wenn nicht gespeichert werden soll
        '--------------------------------------------------------------------------------
        If Not _Bearbeiten_Modus Then
            If _Berechnung_zum_Bearbeiten IsNot Nothing Then
                If Not _Transformationssatz_gespeichert Then

                    ' A calculation that was not saved as a transformation set is always deleted
                    ' when saving is off. When saving is on, it is deleted only if there are no
                    ' new points, or exactly one whose Berechnungsschritt_ID is -1. For example,
                    ' two new points with saving on keep the calculation.
                    Dim Berechnung_löschen As Boolean = False
                    If Speichern_aktiv Then
                        If _Neupunkte.Count = 1 Then
                            If _Neupunkte(Position_aktuell).Berechnungsschritt_ID = -1 Then
                                Berechnung_löschen = True
                            End If
                        ElseIf _Neupunkte.Count = 0 Then
                            Berechnung_löschen = True
                        End If
                    Else
                        Berechnung_löschen = True
                    End If
                    If Berechnung_löschen Then
                        _Berechnung_zum_Bearbeiten.Löschen()
                    End If

                End If
            End If
        End If

        ' Shows the wait cursor when the flag is set; the flag is not cleared in this handler.
        If _Polarpunkt_Transformation_WaitCursor Then
            Funktionen.Cursor_Waitcursor()
        End If


        'Bearbeiten-Modus / TransformationsVariablen zurücksetzen
        _Berechnung_zum_Bearbeiten = Nothing
        ' The references are dropped only after the deletion decision above, which needs
        ' _Berechnung_zum_Bearbeiten.
        _Berechnung_Ausgangswerte = Nothing
        _Bearbeiten_Modus = False

        'Übersichtsplan löschen
        DetailView1.BackgroundImage = Nothing

        'Standpunkthöhe löschen
        itmStandpunkthöhe.Visible = False
        ' The marker value and the hidden item are reset together so the next session starts
        ' without a station height.
        _Standpunkthöhe = Double.MinValue

        'letzte Cursorposition löschen
        _Zelle_beibehalten = False

        ' Per-session flags are cleared for the next opening; Position_aktuell, _Seite1_dirty and
        ' _Speichern_Status_initialisiert keep their values.
        _Polarpunkt_Transformation = False
        _ist_Bearbeitenmodus_Automatik = False
        _Transformationssatz_gespeichert = False


        'Grid so einstellen, dass nur eine Zeile bearbeitet werden kann
        Grid_Paßpunkte.FullRowSelect = False
        Grid_Paßpunkte.Columns(1).EditMode = Resco.Controls.SmartGrid.EditMode.ReadOnly
        Grid_Paßpunkte.Columns(2).EditMode = Resco.Controls.SmartGrid.EditMode.ReadOnly
        ItemPageBreak3.Visible = True

    End Sub
#End Region

End Class
