' Shows and edits a list of survey points in a three-page detail view (point, positions, heights)
' with a toolbar, and switches the layout for portrait screens in the constructor. Load fills the
' status comboboxes, sorts the points, picks the start position and, in single-point mode, opens
' the page and field where input begins. KeyUp turns hardware keys into toolbar actions when no
' field is being edited, using the stopwatch to tell short presses from long ones. In edit mode F4
' opens the picker for the selected field, and its close handler writes the chosen code back. The
' toolbar KeyDown handler moves the selection past disabled, hidden and unsupported items.
Option Strict Off
Option Explicit On
Imports Resco.Controls.DetailView
Imports GEO_mobile.Globale_Objekte
Partial Public Class frmPunktbearbeitung
    Inherits MideVo_Controls.Form

#Region "Konstruktor"

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Füllen der ComboBoxen für die Objektarten
        Dim ComboBox As ItemCombobox_MideVo = Me.cmbALKIS_OA
        ' The combobox is passed in through a local variable and assigned back afterwards, so the
        ' filled list ends up in the field.
        Funktionen.Combobox_Liste_OA_Füllen(ComboBox)
        Me.cmbALKIS_OA = ComboBox

        ' Everything below only adjusts sizes and positions for portrait screens; the landscape
        ' layout comes from the designer.
        If Funktionen.ist_Hochformat_Bildschirm = True Then
            'Werte anpassen, wenn Hochformat-Auflösung  
            ToolbarControl1.Size = New Size(242, 36)
            ToolbarControl1.Location = New Point(-1, 285)
            ' The toolbar is docked along the bottom edge, so its items run horizontally instead
            ' of vertically.
            ToolbarControl1.DockType = Resco.Controls.CommonControls.ToolbarDockType.Bottom

            Dim i As Integer
            For i = 0 To ToolbarControl1.Items.Count - 1
                Dim ITEm As Resco.Controls.CommonControls.ToolbarItem
                ITEm = ToolbarControl1.Items(i)
                ' Swaps width and height of each item, so an item sized 40×30 for the vertical
                ' toolbar becomes 30×40 on the horizontal one.
                ITEm.CustomSize = New Size(ITEm.CustomSize.Height, ITEm.CustomSize.Width)
                ITEm = Nothing
            Next

            DetailView1.Size = New Size(240, 284)
            DetailView1.PagesLocation = 1 '1= oberen Bildrand
            ' Scales the pager height by the Y factor only when font scaling is off, so the height
            ' is not scaled twice.
            If Font_Scaling = False Then DetailView1.PagerHeight = DetailView1.PagerHeight * Skalierungsfaktor_Y
            Dim a As Integer
            For a = 0 To DetailView1.Pages.Count - 1
                ' Trims first and then adds two leading spaces to every page title except the
                ' first, so repeated calls do not pile up spaces; for example " Lagen" becomes "
                ' Lagen".
                DetailView1.Pages(a).Text = If(a = 0, "", "  ") & DetailView1.Pages(a).Text.Trim
            Next

            'Objekt bei Punktverwaltung, Reiter "Punkt"
            Me.Item1.Height = Me.Item1.Height + 10

            'Objekt bei Punktverwaltung, Reiter "Punkt"
            Me.Item2.Height = Me.Item2.Height + 10

            'Punktverwaltung, Reiter "Punkt", Zeile "Symbolcode" in 2 Zeilen fassen
            Me.txtSY.NewLine = True
            ' Together with NewLine this places the symbol code on a line below its label.
            Me.txtSY.LabelWidth = 45
            Me.txtSY.ItemWidth = 130

            'Objekt bei Punktverwaltung, Reiter "Punkt"
            Me.Item7.Height = Me.Item7.Height + 6

            'Objekt bei Punktverwaltung, Reiter "Lagen"
            Me.Item4.Height = Me.Item4.Height + 46
            Me.Item6.Height = Me.Item6.Height + 46
        End If

    End Sub

#End Region

#Region "Initialisierung"

    ''' <summary>
    ''' The points are ordered by Punkte_Sortieren, and Position_Punkt is an index into this list.
    ''' </summary>
    Public Punkte As New List(Of Punkt) 'Liste der Punkte, die auf dem Bildschirm "Punktverwaltung" bearbeitet/hinzugefügt werden
    Private _Bearbeiten_Modus As Boolean = False 'True, wenn gerade eine Feldeingabe möglich ist
    Private _Filter_Modus As Boolean = False 'True, wenn der Formularaufruf aus der Statistik mit PNR-Filter erfolgt ist
    ''' <summary>
    ''' Threshold in milliseconds for Left/Right in KeyUp. A release within 750 ms moves to the
    ''' previous or next point through the toolbar, while a longer press jumps to the first or last
    ''' record of the current page.
    ''' </summary>
    Private _TastenDruckdauer_Spezialfunktion As Integer = 750
    Private _Einzelmodus_LST As String = ""
    Private _Einzelmodus_HST As String = ""
    ''' <summary>
    ''' Position_Lagen is an index into this list, so End and long Right use its Count, not the
    ''' count of all positions of the point.
    ''' </summary>
    Private _Lagen_aktueller_Punkt As New List(Of Lage) 'Ist eine Reduktion der Lagen des anzuzeigenden Punktes auf den gewählten Lage-Lagestatus, um die Performance der Navigation durch die Punkte zu erhöhen
    ''' <summary>
    ''' Position_Höhen is an index into this list, in the same way as the positions list above.
    ''' </summary>
    Private _Höhen_aktueller_Punkt As New List(Of Höhe) 'Ist eine Reduktion der Höhen des anzuzeigenden Punktes auf den gewählten Höhe-Höhenstatus, um die Performance der Navigation durch die Punkte zu erhöhen

    Private _Springe_zu_PNR As String = ""
    Private _zuletzt_angezeigte_PNR As String = ""
    ''' <summary>
    ''' Read and then stopped and reset at the end of KeyUp, so each measurement starts from zero.
    ''' </summary>
    Private _StopWatch_KeyDown As New Stopwatch

    Private WithEvents Auswahlhilfe As ctrlAuswahlhilfe
    ''' <summary>
    ''' While True, KeyUp returns at once, so keys do not move between points while the picker is
    ''' open.
    ''' </summary>
    Private _Auswahlhilfe_angezeigt As Boolean = False

    Private _Waitcursor_beim_Aufruf As Boolean = False 'True, wenn der Formularaufruf im Einzelpunktmodus mit Waitcursor erfolgt ist

    ''' <summary>
    ''' Holds -1 until a tab has been stored.
    ''' </summary>
    Private _Reiter_vor_Grafik As Integer = -1 '-1 - noch nicht aufgerufen, ansonsten der Reiter bevor die Punktverwaltung aufgerufen wurde

#End Region

#Region "Programm"

    ''' <summary>
    ''' Only handles keys when no field is being edited. In view mode keys trigger toolbar items
    ''' through ItemEnter, so the same code runs as for a tap. In edit mode only F4 is handled.
    ''' </summary>
    Private Sub frmPunktbearbeitung_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' The early exit also skips the F1 help and the stopwatch reset at the end.
        If _Auswahlhilfe_angezeigt Then Exit Sub
        If _Bearbeiten_Modus = False Then
            If e.KeyData = Keys.Left Then
                ' A short press runs toolbar item 1. A long press sets the page's position to 0
                ' and redraws it without moving to another point.
                If _StopWatch_KeyDown.ElapsedMilliseconds <= _TastenDruckdauer_Spezialfunktion Then 'vorherigen Punkt aufrufen
                    ToolbarControl1.ItemEnter(1) 'Vorheriger Punkt
                Else 'Vorherigen Datensatz des aktuellen Punktes aufrufen
                    If DetailView1.Pages(0).IsCurrent Then
                        ' Each page keeps its own position counter, so only the counter of the
                        ' visible page changes.
                        Position_Punkt = 0
                        Punkt_anzeigen(False)
                    ElseIf DetailView1.Pages(1).IsCurrent Then
                        Position_Lagen = 0
                        Lage_anzeigen(False)
                    ElseIf DetailView1.Pages(2).IsCurrent Then
                        Position_Höhen = 0
                        Höhe_anzeigen(False)
                    End If
                End If
                e.Handled = True
            ElseIf e.KeyData = Keys.Right Then
                ' Mirror of Left: a long press sets the position to Count - 1 of the list shown on
                ' the current page.
                If _StopWatch_KeyDown.ElapsedMilliseconds <= _TastenDruckdauer_Spezialfunktion Then 'nächsten Punkt aufrufen
                    ToolbarControl1.ItemEnter(3) 'nächster Punkt
                Else 'Aktuellen Datensatz des aktuellen Punktes aufrufen
                    If DetailView1.Pages(0).IsCurrent Then
                        Position_Punkt = Punkte.Count - 1
                        Punkt_anzeigen(False)
                    ElseIf DetailView1.Pages(1).IsCurrent Then
                        Position_Lagen = _Lagen_aktueller_Punkt.Count - 1
                        Lage_anzeigen(False)
                    ElseIf DetailView1.Pages(2).IsCurrent Then
                        Position_Höhen = _Höhen_aktueller_Punkt.Count - 1
                        Höhe_anzeigen(False)
                    End If
                End If
                e.Handled = True
            ElseIf e.KeyData = Keys.Home Then
                ' Home and End do the same as a long Left or Right press, but without the time
                ' check.
                If DetailView1.Pages(0).IsCurrent Then
                    Position_Punkt = 0
                    Punkt_anzeigen(False)
                ElseIf DetailView1.Pages(1).IsCurrent Then
                    Position_Lagen = 0
                    Lage_anzeigen(False)
                ElseIf DetailView1.Pages(2).IsCurrent Then
                    Position_Höhen = 0
                    Höhe_anzeigen(False)
                End If
                e.Handled = True
            ElseIf e.KeyData = Keys.End Then
                If DetailView1.Pages(0).IsCurrent Then
                    Position_Punkt = Punkte.Count - 1
                    Punkt_anzeigen(False)
                ElseIf DetailView1.Pages(1).IsCurrent Then
                    Position_Lagen = _Lagen_aktueller_Punkt.Count - 1
                    Lage_anzeigen(False)
                ElseIf DetailView1.Pages(2).IsCurrent Then
                    Position_Höhen = _Höhen_aktueller_Punkt.Count - 1
                    Höhe_anzeigen(False)
                End If
                e.Handled = True
            ElseIf e.KeyData = Keys.Insert Then
                ToolbarControl1.ItemEnter(5) 'neuen Punkt einfügen
                e.Handled = True
            ElseIf e.KeyData = Keys.Delete Then
                ToolbarControl1.ItemEnter(7) 'Punkt löschen
                e.Handled = True
            ElseIf e.KeyData = Keys.B Then 'F3 geht nicht
                ToolbarControl1.ItemEnter(9) 'Punkt bearbeiten
                e.Handled = True
            ElseIf e.KeyData = Keys.S Then
                ' S is only marked handled while toolbar item 11 is visible; otherwise the key
                ' goes on to the control.
                If ToolbarControl1.Items(11).Visible = True Then
                    ToolbarControl1.ItemEnter(11) 'Springe zu Punktnr
                    e.Handled = True
                End If
            End If
        Else
            ' Bereinige_Keycode normalises the key code before the comparison, and the picker only
            ' opens when the detail view has the focus.
            If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F4 Then
                e.Handled = True
                If Me.DetailView1.Focused Then Auswahlhilfe_anzeigen()
            End If
        End If

        ' F1 is handled in view and edit mode. The help file follows DetailView1.CurrentPageIndex, and
        ' values other than 0 to 2 show no help.
        If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
            e.Handled = True
            If Me.DetailView1.CurrentPageIndex = 0 Then
                Funktionen.RTF_anzeigen("Punktverwaltung_Punkt.rtf", Me, Nothing)
            ElseIf Me.DetailView1.CurrentPageIndex = 1 Then
                Funktionen.RTF_anzeigen("Punktverwaltung_Lage.rtf", Me, Nothing)
            ElseIf Me.DetailView1.CurrentPageIndex = 2 Then
                Funktionen.RTF_anzeigen("Punktverwaltung_Höhe.rtf", Me, Nothing)
            End If
        End If

        ' Reset on every KeyUp that gets this far, so the next key starts timing at zero.
        _StopWatch_KeyDown.Stop()
        _StopWatch_KeyDown.Reset()

    End Sub

    ''' <summary>
    ''' Stores the selected item and opens the picker for the kinds of field it knows. Each branch
    ''' passes the field, the form, the field's current value and a title to Init. If the item is
    ''' not one of them, the flag goes back to False and nothing is shown.
    ''' </summary>
    Private Sub Auswahlhilfe_anzeigen()
        ' Auswahlhilfe_geschlossen reads this field to know which control gets the result, so it
        ' must be set before the picker is shown.
        _Auswahlhilfe_Item = Me.DetailView1.SelectedItem
        _Auswahlhilfe_angezeigt = True
        ' Created on first use and reused afterwards; Init prepares it for the current field each
        ' time.
        If Auswahlhilfe Is Nothing Then Auswahlhilfe = New ctrlAuswahlhilfe

        If _Auswahlhilfe_Item Is txtALKIS_ABM Then
            'Abmarkungsarten
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Abmarkungsarten, txtALKIS_ABM, Me, -1, txtALKIS_ABM.Value, "Abmarkungsart")

        ElseIf _Auswahlhilfe_Item Is cmbALKIS_OA Then
            'Objektart
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.UnterstuetzeAlkisPunktObjekte, cmbALKIS_OA, Me, -1, Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(cmbALKIS_OA.SelectedIndex), "Objektart")

        ElseIf _Auswahlhilfe_Item Is txtLagenALKIS_Genauigkeit Then
            'Genauigkeitsstufen
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe, txtLagenALKIS_Genauigkeit, Me, -1, txtLagenALKIS_Genauigkeit.Value, "Genauigkeitsstufe")

        ElseIf _Auswahlhilfe_Item Is txtALKIS_Genauigkeit Then
            'Genauigkeitsstufen
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe, txtALKIS_Genauigkeit, Me, -1, txtALKIS_Genauigkeit.Value, "Genauigkeitsstufe")

        ElseIf _Auswahlhilfe_Item Is txtLagenALKIS_Koordstatus Then
            'Koordinatenstatus
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Koordinatenstatus, txtLagenALKIS_Koordstatus, Me, -1, txtLagenALKIS_Koordstatus.Value, "Koordinatenstatus")

        ElseIf _Auswahlhilfe_Item Is txtALKIS_Koordstatus Then
            'Koordinatenstatus
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Koordinatenstatus, txtALKIS_Koordstatus, Me, -1, txtALKIS_Koordstatus.Value, "Koordinatenstatus")

        ElseIf _Auswahlhilfe_Item Is txtLagenALKIS_Description Then
            'Herkunftsangaben
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Herkunft, txtLagenALKIS_Description, Me, -1, txtLagenALKIS_Description.Value, "Herkunft")

        ElseIf _Auswahlhilfe_Item Is txtALKIS_Description Then
            'Herkunftsangaben
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Herkunft, txtALKIS_Description, Me, -1, txtALKIS_Description.Value, "Herkunft")

        ElseIf _Auswahlhilfe_Item Is txtSY Then
            'Symbolcode
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, txtSY, Me, -1, txtSY.Value, "Symbolcode")

        Else
            ' No picker for this item, so KeyUp handling stays active.
            _Auswahlhilfe_angezeigt = False
        End If
        If _Auswahlhilfe_angezeigt Then
            Auswahlhilfe.Show()
            Auswahlhilfe.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Writes the selection back only when the picker closed with OK. Codes go into the field's
    ''' Value, while the object type is turned back from the chosen description into a combobox
    ''' index.
    ''' </summary>
    Private Sub Auswahlhilfe_geschlossen() Handles Auswahlhilfe.Fenster_geschlossen
        ' On Cancel nothing is written, but selection and focus are still restored below.
        If Auswahlhilfe.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If _Auswahlhilfe_Item Is txtALKIS_ABM Then
                'Abmarkungsarten
                txtALKIS_ABM.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is cmbALKIS_OA Then
                'Objektart
                cmbALKIS_OA.SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(Auswahlhilfe.Gewählte_Bezeichnung)
            ElseIf _Auswahlhilfe_Item Is txtLagenALKIS_Genauigkeit Then
                'Genauigkeitsstufen
                txtLagenALKIS_Genauigkeit.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtALKIS_Genauigkeit Then
                'Genauigkeitsstufen
                txtALKIS_Genauigkeit.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtLagenALKIS_Koordstatus Then
                'Koordinatenstatus
                txtLagenALKIS_Koordstatus.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtALKIS_Koordstatus Then
                'Koordinatenstatus
                txtALKIS_Koordstatus.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtLagenALKIS_Description Then
                'Herkunftsangaben
                txtLagenALKIS_Description.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtALKIS_Description Then
                'Herkunftsangaben
                txtALKIS_Description.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is cmbHST Then
                'Höhenstati
                cmbHST.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is cmbHöhen_HST Then
                'Höhenstati
                cmbHöhen_HST.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtSY Then
                'Symbolcode
                txtSY.Value = Auswahlhilfe.Gewählte_Kennung
            End If
        End If
        ' Restores selection and focus for every result, so input goes on in the field that opened
        ' the picker.
        Me.DetailView1.SelectedItem = _Auswahlhilfe_Item
        Me.DetailView1.Focus()
        If Me.DetailView1.SelectedItem IsNot Nothing Then Me.DetailView1.SelectedItem.SetFocus()
        ' Cleared last, so KeyUp ignores keys until the focus has been restored.
        _Auswahlhilfe_angezeigt = False
    End Sub

    ''' <summary>
    ''' Refills both position status comboboxes from the project statuses and keeps the previous
    ''' selections where allowed. cmbLST always gets every status. In edit mode cmbLagen_LST is
    ''' limited: a stored position (ID &gt; 0) gets only its own status, and a new one gets only
    ''' statuses that have no measurement on the current point yet.
    ''' </summary>
    Private Sub Lagestati_Comboboxen_füllen(ByVal mit_Leereintrag As Boolean)
        'mit_Leereintrag - True, wenn die Lagestati-Combobox mit einer leeren Zeile beginnen soll

        Dim ausgewählter_Lagestatus_Lage_vor_Neubefüllung As Object = cmbLST.SelectedItem
        ' Both selections are saved before Clear, because clearing drops them.
        Dim ausgewählter_Lagestatus_Punkt_vor_Neubefüllung As Object = cmbLagen_LST.SelectedItem

        ' The cache is filled and sorted once, on the first call; later calls reuse it, so
        ' statuses added to Parameter afterwards do not appear here.
        If _Projekt_Lagestati_Cache Is Nothing Then
            _Projekt_Lagestati_Cache = Parameter.Lagestati
            ' Sorts by the LST text with String.Compare, so the comboboxes list statuses in text
            ' order, not in parameter order.
            _Projekt_Lagestati_Cache.Sort(Function(a As Lagestatus, b As Lagestatus) String.Compare(a.LST, b.LST))

        End If

        cmbLST.Clear()
        cmbLagen_LST.Clear()
        If mit_Leereintrag = True Then
            cmbLST.Add("")
            cmbLagen_LST.Add("")
        End If
        If _Projekt_Lagestati_Cache.Count > 0 Then
            Dim i As Integer
            For i = 0 To _Projekt_Lagestati_Cache.Count - 1
                cmbLST.Add(_Projekt_Lagestati_Cache.Item(i).LST)
                ' Outside edit mode, or when no position is current, every status may be chosen.
                If _Bearbeiten_Modus = False OrElse Lage_aktuell Is Nothing Then 'nicht im Bearbeitungsmodus, alle Lagestati zulassen
                    cmbLagen_LST.Add(_Projekt_Lagestati_Cache.Item(i).LST)
                Else
                    'Bei der Bearbeitung soll es einen neuen Eintrag (neue Lagemessung) nur noch geben, wenn noch nicht alle vorhandenen Lagetatis erfasst wurden
                    If Lage_aktuell.ID > 0 Then 'bei Bestandseinträgen wird nur der erfasste Lagestatus geschrieben
                        ' Only added while the list is still empty, so a stored position shows its
                        ' status once, not once for each loop pass.
                        If cmbLagen_LST.Items.Length <= 0 Then cmbLagen_LST.Add(Lage_aktuell.Lagestatus)
                    ElseIf _Punkt_aktuell.Lage_zu_LST_nur_aktuell(_Projekt_Lagestati_Cache.Item(i).LST) Is Nothing Then
                        'es ist noch keine Messung zu diesem Lagestatus vorhanden
                        cmbLagen_LST.Add(_Projekt_Lagestati_Cache.Item(i).LST)
                    End If
                    ' In edit mode the old selection is dropped and the first entry is selected.
                    ' For example, with statuses A, B, C, a measurement for B and an empty entry,
                    ' a new position offers "", A, C with "" selected.
                    ausgewählter_Lagestatus_Punkt_vor_Neubefüllung = Nothing
                    cmbLagen_LST.SelectedIndex = 0
                End If
            Next
        End If
        If ausgewählter_Lagestatus_Lage_vor_Neubefüllung IsNot Nothing Then
            cmbLST.SelectedItem = ausgewählter_Lagestatus_Lage_vor_Neubefüllung
        End If
        If ausgewählter_Lagestatus_Punkt_vor_Neubefüllung IsNot Nothing Then
            cmbLagen_LST.SelectedItem = ausgewählter_Lagestatus_Punkt_vor_Neubefüllung
        Else
            ' Outside edit mode, with no earlier selection and a stored position, its own status
            ' is selected again.
            If _Bearbeiten_Modus = False AndAlso Lage_aktuell IsNot Nothing AndAlso Lage_aktuell.ID > 0 Then
                'alten Lagestatus wiederherstellen
                cmbLagen_LST.SelectedItem = Lage_aktuell.Lagestatus
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prepares the form and shows the start point. In single-point mode it then switches to the
    ''' position, height or point page selected by _Einzelmodus_P_L_H.
    ''' </summary>
    Private Sub frmPunktbearbeitung_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Lets the form's KeyUp see keys before the focused control does.
        Me.KeyPreview = True
        Funktionen.Skalieren(Me, 0, 0)

        'Hardwaretasten und Tastenfeld der Bildschirmtastatur initialisieren
        Funktionen.Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

        ' The form starts in view mode with locked fields, which matches _Bearbeiten_Modus being
        ' False for the KeyUp handling.
        Eingabefelder_Sperren(True)

        ' The gradient bitmap is only drawn when none exists yet, and is then reused as the
        ' toolbar background.
        If _Toolbar_Background_Image Is Nothing Then
            'Verlauf vom Hintergrund der normalen Steuerelemente
            _Toolbar_Background_Image = New Bitmap(Me.ToolbarControl1.Width, Me.ToolbarControl1.Height)

            Using g As Graphics = Graphics.FromImage(_Toolbar_Background_Image)

                ' The gradient runs across the toolbar's short side: top to bottom for the
                ' horizontal toolbar in portrait, left to right otherwise.
                If Funktionen.ist_Hochformat_Bildschirm() = True Then
                    Resco.Drawing.GraphicsEx.DrawGradient(g, New Resco.Drawing.GradientColor(Color.Gainsboro, Color.DarkGray, Resco.Drawing.FillDirection.TopToBottom), New Rectangle(0, 0, _Toolbar_Background_Image.Width, _Toolbar_Background_Image.Height))
                Else
                    Resco.Drawing.GraphicsEx.DrawGradient(g, New Resco.Drawing.GradientColor(Color.Gainsboro, Color.DarkGray, Resco.Drawing.FillDirection.LeftToRight), New Rectangle(0, 0, _Toolbar_Background_Image.Width, _Toolbar_Background_Image.Height))
                End If

            End Using
            Me.ToolbarControl1.BackgroundImage = _Toolbar_Background_Image
        End If

        ' Cleared on each load, so changes are only counted from this opening of the form.
        _Punkte_wurden_bearbeitet = False

        '******************************************************
        'Allgemeiner Teil
        '******************************************************
        'Die Combobox mit den Lagestati und Höhenstati füllen
        Lagestati_Comboboxen_füllen(True)
        ' Both height status comboboxes always start with an empty entry, followed by the statuses
        ' in parameter order.
        Dim i As Integer
        Me.cmbHST.Clear()
        Me.cmbHöhen_HST.Clear()
        Me.cmbHST.Add("")
        Me.cmbHöhen_HST.Add("")
        If Parameter.Höhenstati.Count > 0 Then
            For i = 0 To Parameter.Höhenstati.Count - 1
                Me.cmbHST.Add(Parameter.Höhenstati.Item(i).HST)
                Me.cmbHöhen_HST.Add(Parameter.Höhenstati.Item(i).HST)
            Next
        End If

        ' Only the multi-point list is sorted; in single-point mode the list order is left as it
        ' is.
        If _Einzelpunktmodus = False Then
            'Punkteliste nach Punkten vorsortieren
            Punkte_Sortieren()
        End If

        '******************************************************
        'Punkteteil
        '******************************************************
        Dim aktive_Position As Integer = 0
        If _Einzelpunktmodus = False Then
            'Berechne die Position des zuletzt angezeigten Datensatzes, wenn vorhanden und die Punktverwaltung nicht im Einzelpunktmodus aufgerufen wurde
            If Springe_zu_PNR <> "" Then
                ' Compares the point number and the alt flag of the first position, so every
                ' listed point needs at least one position. Without a match the position stays 0.
                For i = 0 To Punkte.Count - 1
                    'wenn pnr übereinstimmt und der Altpunktstatus übereinstimmt
                    If Punkte(i).Punktnummer = Springe_zu_PNR AndAlso Punkte(i).Lagen(0).ist_Alt_Lage = Springe_zu_PNR_ist_Altpunkt Then
                        aktive_Position = i
                        Exit For
                    End If
                Next
            End If
        End If
        ' Cleared after use, so the next opening does not jump to the same point again.
        Springe_zu_PNR = "" 'dient zur Vorbereitung der Positionierung auf Punkte aus der Statistik
        Position_Punkt = aktive_Position
        Punkt_anzeigen(False)

        ' In single-point mode a wait cursor set by the loading code is turned off here, and
        ' _Waitcursor_beim_Aufruf records that it was shown.
        If Me._Einzelpunktmodus Then
            'Das Laden der Punktdaten hat ggf. sehr lang gedauert, deswegen soll die Formulardarstellung über den Einzelpunktmodus verzögert werden, die Laderoutine hat inzwischen den Waitcursor angezeigt bekommen
            If Cursor.Current Is Cursors.WaitCursor Then
                _Waitcursor_beim_Aufruf = True
                Funktionen.Cursor_Default()
            Else
                _Waitcursor_beim_Aufruf = False
            End If

            ' Value 1 opens the positions page, 2 the heights page, and any other value the point
            ' page for new input.
            If _Einzelmodus_P_L_H = 1 Then
                'Lagemodus, habe den Punkt nur im Hintergrund geladen

                'nun Lage aufrufen
                Lage_anzeigen(False)
                ' A preselected status is locked, and setting ItemBorder to 0 makes the combobox
                ' look read-only.
                If Not cmbLagen_LST.SelectedItem = "" Then
                    cmbLagen_LST.Enabled = False
                    cmbLagen_LST.ItemBorder = 0
                End If
                'Der Fokus landet auf dem ersten änderbaren Element
                Me.DetailView1.CurrentPageIndex = 1
                Me.DetailView1.SelectedItem = Me.txtLagenALKIS_Genauigkeit
                Me.txtLagenALKIS_Genauigkeit.SetFocus()
            ElseIf _Einzelmodus_P_L_H = 2 Then
                'Höhenmodus, habe den Punkt nur im Hintergrund geladen

                'direkt zur Höhe
                Höhe_anzeigen(False)
                ' Same locking as for positions, applied to the height status.
                If Not cmbHöhen_HST.SelectedItem = "" Then
                    Me.cmbHöhen_HST.Enabled = False
                    Me.cmbHöhen_HST.ItemBorder = 0
                End If
                'Der Fokus landet auf dem ersten änderbaren Element
                Me.DetailView1.CurrentPageIndex = 2
                Me.DetailView1.SelectedItem = Me.txtHöhen_Z
                Me.txtHöhen_Z.SetFocus()
            Else
                'Punktmodus im Neueingabemodus, der Fokus landet auf dem ersten änderbaren Element

                'Über die vorher festgelegte Variable festlegen, ob diese Felder änderbar sein sollen
                If Not _Punkt_Einzelpunktmodus_LST_HST_änderbar Then

                    ' Only non-empty statuses are locked, so an empty status can still be chosen.
                    If Not Me.cmbLST.SelectedItem = "" Then
                        Me.cmbLST.Enabled = False
                        Me.cmbLST.ItemBorder = 0
                    End If
                    If Not Me.cmbHST.SelectedItem = "" Then
                        Me.cmbHST.Enabled = False
                        Me.cmbHST.ItemBorder = 0
                    End If
                End If

                ' New input has no list position and no position or height counts, so the headers
                ' are overwritten.
                Me.HeaderPunktePosition.Label = "Neueingabe"
                Me.HeaderLagenAnzahl.Label = ""
                Me.HeaderHöhenAnzahl.Label = ""
                Me.DetailView1.CurrentPageIndex = 0
                If _Punkt_Einzelpunktmodus_Fokus_auf_PNR Then
                    Me.DetailView1.SelectedItem = txtPNR
                    Me.txtPNR.SetFocus()
                Else
                    Me.DetailView1.SelectedItem = txtSY
                    Me.cmbALKIS_OA.SetFocus()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Sorts Punkte and returns the new index of the point with the given number and alt flag. It
    ''' returns 0 when the list is empty, no number is given or nothing matches, so 0 cannot tell a
    ''' match at the top from no match. For example, after a point is renamed to 105 and sorted into
    ''' third place, the result is 2.
    ''' </summary>
    Private Function Punkte_Sortieren(Optional ByVal ermittle_neue_Position_von_PNR As String = "", Optional ByVal ermittle_neue_Position_von_PNR_prüfe_ALTPunkt As Boolean = False) As Integer
        'Sortiert die Punkteliste und ermittelt bei Änderungen in der Punktebearbeitung, deren Punktnummer verändert wurde, die neue Position
        'ermittle_neue_Position_von_PNR - Punktnummer, deren neue Position in der Punkteliste ermittelt werden soll
        'ermittle_neue_Position_von_PNR_prüfe_ALTPunkt - True, wenn beim Ermitteln der neuen Position von ermittle_neue_Position_von_PNR geprüft werden soll, ob ALT/NEU übereinstimmt
        Dim i As Integer
        If Punkte.Count > 0 Then
            ' Sorting first means a single pass over the sorted list is enough to find the point.
            Funktionen.Punktliste_sortieren(Punkte, True) 'Punkteliste vorsortieren, damit die weiteren Schritte entfallen können
            If ermittle_neue_Position_von_PNR <> "" Then
                ' Only the search number is trimmed; stored point numbers are compared as they
                ' are.
                ermittle_neue_Position_von_PNR = ermittle_neue_Position_von_PNR.Trim
                For i = 0 To Punkte.Count - 1
                    ' Reads Lagen(0), so every point needs at least one position here as well.
                    If Punkte.Item(i).Punktnummer = ermittle_neue_Position_von_PNR AndAlso Punkte.Item(i).Lagen.Item(0).ist_Alt_Lage = ermittle_neue_Position_von_PNR_prüfe_ALTPunkt Then
                        Return i
                    End If
                Next
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Despite its name this handles KeyDown. Alt plus a letter changes the detail view tab; Up and
    ''' Down move the toolbar selection to the nearest usable item.
    ''' </summary>
    Private Sub ToolbarControl1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolbarControl1.KeyDown
        'Bei Dame1 werden die Reiter des Detailview bei Alt+<Buchstabe> umgeschaltet
        If e.Alt Then
            ' Key values 65 to 90 are the letters A to Z. They are turned into a lowercase letter,
            ' the tab is changed, and the handler returns without looking at arrow keys.
            If e.KeyValue >= 65 AndAlso e.KeyValue <= 90 Then
                'Den Wert des Keycodes mappen (immer Kleinbuchstaben)
                Dim kleinbuchstabe As String = ChrW(e.KeyValue).ToString.ToLower
                Funktionen.Detailview_Reiter_per_Tastendruck_wechseln(Me.DetailView1, kleinbuchstabe)
                Exit Sub
            End If
        End If
        Dim i As Integer
        If e.KeyCode = Keys.Up Then
            ' Only acts when a valid item is selected; otherwise the key is not marked handled.
            If Me.ToolbarControl1.SelectedIndex > -1 AndAlso Me.ToolbarControl1.SelectedIndex <= Me.ToolbarControl1.Items.Count - 1 Then
                ' Walks backwards to the first item that is enabled, visible and supported. For
                ' example, from index 5 with 4 disabled and 3 usable, index 3 is selected. If none
                ' is found, the selection stays where it was.
                For i = Me.ToolbarControl1.SelectedIndex - 1 To 0 Step -1
                    If i >= 0 AndAlso i <= Me.ToolbarControl1.Items.Count - 1 AndAlso _
                            Me.ToolbarControl1.Items(i).Enabled AndAlso _
                            Me.ToolbarControl1.Items(i).Visible AndAlso _
                            Me.ToolbarControl1.Items(i).ToolbarItemBehavior <> Resco.Controls.CommonControls.ToolbarItemBehaviorType.NotSupported Then
                        Me.ToolbarControl1.SelectedIndex = i
                        Exit For
                    End If
                Next
                ' If the selection that stayed is itself unusable, it moves one step forward, as
                ' long as it is not already on the last item.
                If Me.ToolbarControl1.Items(Me.ToolbarControl1.SelectedIndex).Enabled = False OrElse _
                         Me.ToolbarControl1.Items(Me.ToolbarControl1.SelectedIndex).Visible = False OrElse _
                         Me.ToolbarControl1.Items(Me.ToolbarControl1.SelectedIndex).ToolbarItemBehavior = Resco.Controls.CommonControls.ToolbarItemBehaviorType.NotSupported Then
                    If Me.ToolbarControl1.SelectedIndex < Me.ToolbarControl1.Items.Count - 1 Then Me.ToolbarControl1.SelectedIndex += 1
                End If
                e.Handled = True
            End If
        ElseIf e.KeyCode = Keys.Down Then
            If Me.ToolbarControl1.SelectedIndex > -1 AndAlso Me.ToolbarControl1.SelectedIndex <= Me.ToolbarControl1.Items.Count - 1 Then
                ' Mirror of Up: walks forwards to the next usable item.
                For i = Me.ToolbarControl1.SelectedIndex + 1 To Me.ToolbarControl1.Items.Count - 1
                    If i >= 0 AndAlso i <= Me.ToolbarControl1.Items.Count - 1 AndAlso _
                            Me.ToolbarControl1.Items(i).Enabled AndAlso _
                            Me.ToolbarControl1.Items(i).Visible AndAlso _
                            Me.ToolbarControl1.Items(i).ToolbarItemBehavior <> Resco.Controls.CommonControls.ToolbarItemBehaviorType.NotSupported Then
                        Me.ToolbarControl1.SelectedIndex = i
                        Exit For
                    End If
                Next
                ' If the selection that stayed is unusable, it moves one step back, as long as it
                ' is not already on the first item.
                If Me.ToolbarControl1.Items(Me.ToolbarControl1.SelectedIndex).Enabled = False OrElse _
                       Me.ToolbarControl1.Items(Me.ToolbarControl1.SelectedIndex).Visible = False OrElse _
                       Me.ToolbarControl1.Items(Me.ToolbarControl1.SelectedIndex).ToolbarItemBehavior = Resco.Controls.CommonControls.ToolbarItemBehaviorType.NotSupported Then
                    If Me.ToolbarControl1.SelectedIndex > 0 Then Me.ToolbarControl1.SelectedIndex -= 1
                End If
                e.Handled = True
            End If
        End If
    End Sub

#End Region

End Class
