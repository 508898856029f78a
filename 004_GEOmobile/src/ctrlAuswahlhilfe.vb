' Shows a pick list in a Resco SmartGrid, centred on a parent form, filled either with entries
' loaded for a Funktionen_Auswahlhilfe.Typ or with caller-supplied string lists. Init fills it
' from XML objects and can put recently chosen Kennungen first; for symbol codes, two checkboxes
' switch the responsible office by re-running Init. The init_eigene_Werteliste variants fill it
' from plain lists, one with a checkbox column for multiple choice. Every closing path sets
' DialogResult, hides the control and raises Fenster_geschlossen. The caller then reads the result
' through the Gewählte_* functions, which read the grid according to the mode set by the last init
' call.
Imports MideVo_Controls.ImageButton_MideVo
Imports GEO_mobile.Funktionen
Imports GEO_mobile.Funktionen_Auswahlhilfe
Imports GEO_mobile.Globale_Objekte
Imports GEO_mobile.Globale_Objekte.Auswahlhilfe
Imports GEO_mobile.Globale_Objekte.Tastaturbelegung
Imports Resco.Controls.DetailView
Imports Resco.Controls.OutlookControls.ImageButton
Imports Resco.Controls.ScrollBar
Imports Resco.Controls.SmartGrid

''' <summary>
''' The grid always uses column 0 as a checkbox cell holding "0" or "1" and column 1 as the display
''' text; columns 2 to 4 carry optional extra text for own value lists.
''' </summary>
Public Class ctrlAuswahlhilfe

#Region "-- Property Bag --"
    ''' <summary>
    ''' Remembers the type of the last Init call; the lookup and selection functions use it to pick
    ''' the XML list and to decide the symbol-code special cases.
    ''' </summary>
    Private _Auswahltyp As Funktionen_Auswahlhilfe.Typ = Funktionen_Auswahlhilfe.Typ.Abmarkungsarten

    ''' <summary>
    ''' Mode flag: True after either init_eigene_Werteliste variant, False after Init; every
    ''' Gewählte_* function branches on it.
    ''' </summary>
    Private _eigene_Werte As Boolean = False

    ''' <summary>
    ''' Raised with Nothing arguments on every path that hides the control, so listeners must read
    ''' DialogResult and the Gewählte_* functions rather than the event arguments.
    ''' </summary>
    Public Event Fenster_geschlossen(sender As Object, e As System.EventArgs)

    ''' <summary>
    ''' Selects Init's row order: True lists the recently chosen Kennungen first, then the rest;
    ''' False keeps the loaded order.
    ''' </summary>
    Private _zuletzt_gewählte_Werte_oben As Boolean = True


    Public Property DialogResult() As System.Windows.Forms.DialogResult
        Get
            Return _DialogResult
        End Get
        Set(Value As System.Windows.Forms.DialogResult)
            _DialogResult = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as None and is set to OK or Cancel immediately before each Hide call.
    ''' </summary>
    Private _DialogResult As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.None
    Private _ParentForm As Windows.Forms.Form = Nothing
    Private _InfoText As String = Nothing
    ''' <summary>
    ''' Responsible office (1 or 2) of the last Init; used to read and record recent symbol-code
    ''' choices per office.
    ''' </summary>
    Private _zuständigeStelle As Integer
    ''' <summary>
    ''' Holds Init's preselection only while a checkbox change re-enters Init, because the checkbox
    ''' handlers pass this field instead of the caller's argument.
    ''' </summary>
    Private _Vorwahl As String = ""

    ''' <summary>
    ''' Backing field also read directly by the key and click handlers to decide between toggling a
    ''' checkbox and confirming a single choice.
    ''' </summary>
    Private _SmartGrid_Checkboxes As Boolean = False
    ''' <summary>
    ''' Measures the time between two grid clicks; SmartGrid1_CellClick treats a second click on the
    ''' same row within 250 ms as a double-click.
    ''' </summary>
    Private _Doppelklick_PerformanceTimer As New System.Diagnostics.Stopwatch
    Private _Doppelklick_Dauer As Long = 0

    ''' <summary>
    ''' Row of the previous click; -1 means no earlier click since the last initialisation.
    ''' </summary>
    Private _letzter_Row_Index As Integer = -1
#End Region

#Region "-- Anzeige /Init --"
    Public Sub New()
        MyBase.New()


        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Loads the XML data before the first Init call can look up entries.
        Lade_XMLs()

        ' Fixed layout tweaks in unscaled units: the control becomes 230 wide and 66 taller,
        ' buttons and checkboxes move 15 left, and the grid grows by the same amounts. Skalieren
        ' runs last so it works on the adjusted sizes.
        Label1.Width = 230
        cmdOK.Left = cmdOK.Left - 15
        cmdAbbrechen.Left = cmdAbbrechen.Left - 15
        chkSY_Kataster.Left = chkSY_Kataster.Left - 15
        chkSY_Topografie.Left = chkSY_Topografie.Left - 15
        SmartGrid1.Width = SmartGrid1.Width - 15
        Me.Width = 230
        Me.Height = Me.Height + 66

        SmartGrid1.Height = SmartGrid1.Height + 66
        Skalieren(Me, 0, 0)
    End Sub

    ''' <summary>
    ''' Initialisiert die Anzeige und gleicht Infotext, Größe und Position des Steuerelementes an
    ''' </summary>
    ''' <param name="ParentForm"></param>
    ''' <param name="InfoText"></param>
    ''' <remarks></remarks>
    Private Sub Anzeige_initialisieren(ByVal ParentForm As Windows.Forms.Form, ByVal InfoText As String)
        ' The centre position is computed with floating-point division and converted to whole
        ' pixels. Example: a 240 by 320 parent and a 230 by 300 control give the point (5, 10).
        Me.Parent = ParentForm
        Me.Location = New System.Drawing.Point((ParentForm.Width / 2 - Me.Width / 2), (ParentForm.Height / 2 - Me.Height / 2))
        Label1.Text = InfoText
        cmdOK.Visible = True

        ' Resetting the last row and stopping the stopwatch keeps a click from before this
        ' initialisation from being paired with the first new click as a double-click.
        _letzter_Row_Index = -1
        _Doppelklick_Dauer = 0
        _Doppelklick_PerformanceTimer.Stop()
    End Sub

    ''' <summary>
    ''' Ermittelt die aktuellen XML-Informationen zu gegebenem Typ und lädt diese in die Anzeige
    ''' </summary>
    ''' <param name="Auswahltyp">Enum-Wert, der den XML-Typ festlegt</param>
    ''' <param name="Owner">Steuerelement, welches diesen Dialog angefordert hat</param>
    ''' <param name="ParentForm">Formular, auf dem der Dialog angezeigt werden soll</param>
    ''' <param name="InfoText">Info-Text, der in der obersten Zeile angezeigt werden soll</param>
    ''' <remarks>SmartGrid_Checkboxes muss false sein! Nutzen Sie hierzu init_eigene_Werte(...)</remarks>
    Public Sub Init(ByVal Auswahltyp As Funktionen_Auswahlhilfe.Typ, ByVal Owner As Item, ByVal ParentForm As Windows.Forms.Form, Optional ByVal Zuständige_Stelle As Integer = -1, Optional ByVal Vorwahl As String = "", Optional ByVal InfoText As String = "")

        Anzeige_initialisieren(ParentForm, InfoText)
        Dim aktuelle_XML_Objekte As New List(Of XML_Objekt)
        _eigene_Werte = False

        _Auswahltyp = Auswahltyp

        _ParentForm = ParentForm
        _InfoText = InfoText
        _zuständigeStelle = Zuständige_Stelle

        ' For symbol codes, exactly one of the two office checkboxes must be checked. When neither
        ' is, this call only checks one; its CheckStateChanged handler then re-runs Init with
        ' office 1 or 2, and this outer call exits.
        If Auswahltyp = Typ.Symbolcode Then
            chkSY_Kataster.Visible = True
            chkSY_Topografie.Visible = True
            If chkSY_Kataster.Checked = False AndAlso chkSY_Topografie.Checked = False Then
                If Zuständige_Stelle = -1 Then
                    ' With no office given, the stored value is used, defaulting to 1. Any value
                    ' other than 2 selects the first checkbox.
                    Zuständige_Stelle = RegRead_MIDEVO("Auswahlhilfe", "SY_ZuständigeStelle", "1")
                End If

                ' The preselection is parked in the field so the nested Init started by the
                ' checkbox handler can use it. It is cleared afterwards so a later manual office
                ' switch does not reuse it.
                _Vorwahl = Vorwahl
                If Zuständige_Stelle = 2 Then
                    chkSY_Topografie.Checked = True
                Else
                    chkSY_Kataster.Checked = True
                End If
                _Vorwahl = ""
                Exit Sub
            Else
                ' Reached from the nested call or when a checkbox is already set. An office of -1
                ' is derived from the checkbox state; the chosen office is then written back so
                ' the next Init without an office starts with it.
                If Zuständige_Stelle = -1 Then
                    Zuständige_Stelle = If(chkSY_Topografie.Checked, 2, 1)
                    _zuständigeStelle = Zuständige_Stelle
                End If
                RegWrite_MIDEVO("Auswahlhilfe", "SY_ZuständigeStelle", Zuständige_Stelle)
            End If
        Else

            chkSY_Kataster.Visible = False
            chkSY_Topografie.Visible = False
        End If

        'Abfrage, ob die letzte zuständige Stelle der aktuellen entspricht
        If XML_Objekt_Listen(Auswahltyp) IsNot Nothing AndAlso XML_letzte_zuständige_Stelle(Auswahltyp) = Zuständige_Stelle Then
            aktuelle_XML_Objekte = XML_Objekt_Listen(Auswahltyp)
        Else
            aktuelle_XML_Objekte = Funktionen_Auswahlhilfe.Lade_Auswahltyp(Auswahltyp)
        End If

        'Zuständige Stelle auswerten zur Beschränkung der einzuschränkenden Anzeige
        Funktionen_Auswahlhilfe.Zuständige_Stelle_auswerten(aktuelle_XML_Objekte, Auswahltyp, Zuständige_Stelle)

        ' Init only offers single choice, so the checkbox column is hidden and the OK button
        ' follows the active row.
        SmartGrid_Checkboxes = False
        'SmartGrid selbst wurde messbar langsam, wenn vertikales Scrollen aktiv ist.
        SmartGrid1.ScrollBars = ScrollBars.None
        ' Batching the grid updates between BeginInit/SuspendLayout and EndInit/ResumeLayout
        ' avoids a relayout for every added row.
        SmartGrid1.BeginInit()
        SmartGrid1.SuspendLayout()
        SmartGrid1.Rows.Clear()
        If _zuletzt_gewählte_Werte_oben = False Then
            For Each xml_objekt In aktuelle_XML_Objekte
                Dim valueArray() As String
                ReDim valueArray(1)
                valueArray(0) = 0
                ' Display text rule: "12" and "Grenzstein" give "12 - Grenzstein"; an empty
                ' Kennung gives just "Grenzstein"; an empty Bezeichnung gives just "12".
                ' XML_Objekt_zu_SmartGrid_Row later splits this text at the first space.
                valueArray(1) = xml_objekt.Kennung & If(xml_objekt.Bezeichnung = "", "", If(xml_objekt.Kennung = "", xml_objekt.Bezeichnung, " - " & xml_objekt.Bezeichnung))
                Dim r As New Resco.Controls.SmartGrid.Row(valueArray)
                SmartGrid1.Rows.Add(r)
            Next
        Else
            Dim zuletzt_gewählte_Kennungen As List(Of String)
            Select Case _Auswahltyp
                Case Typ.Symbolcode
                    ' The recent list is kept per office only for symbol codes; other types pass
                    ' Nothing as the office.
                    zuletzt_gewählte_Kennungen = Funktionen.Auswahlhilfe_zuletzt_gewählte_Werte(Auswahltyp, _zuständigeStelle)
                Case Else
                    zuletzt_gewählte_Kennungen = Funktionen.Auswahlhilfe_zuletzt_gewählte_Werte(Auswahltyp, Nothing)
            End Select

            ' First pass: one row per recent Kennung, in the recent list's order. Each uses the
            ' first loaded entry with that Kennung; recent Kennungen that are no longer loaded add
            ' nothing.
            For i As Integer = 0 To zuletzt_gewählte_Kennungen.Count - 1

                For Each xml_objekt As XML_Objekt In aktuelle_XML_Objekte

                    If xml_objekt.Kennung = zuletzt_gewählte_Kennungen(i) Then
                        Dim valueArray() As String
                        ReDim valueArray(1)
                        valueArray(0) = 0
                        valueArray(1) = xml_objekt.Kennung & If(xml_objekt.Bezeichnung = "", "", If(xml_objekt.Kennung = "", xml_objekt.Bezeichnung, " - " & xml_objekt.Bezeichnung))

                        Dim r As New Resco.Controls.SmartGrid.Row(valueArray)
                        SmartGrid1.Rows.Add(r)

                        Exit For
                    End If
                Next
            Next
            ' Second pass: the remaining entries in loaded order. Every entry whose Kennung is in
            ' the recent list is skipped, so recent entries are not listed twice.
            For Each xml_objekt In aktuelle_XML_Objekte
                If zuletzt_gewählte_Kennungen.Contains(xml_objekt.Kennung) = False Then
                    Dim valueArray() As String
                    ReDim valueArray(1)
                    valueArray(0) = 0
                    valueArray(1) = xml_objekt.Kennung & If(xml_objekt.Bezeichnung = "", "", If(xml_objekt.Kennung = "", xml_objekt.Bezeichnung, " - " & xml_objekt.Bezeichnung))
                    Dim r As New Resco.Controls.SmartGrid.Row(valueArray)
                    SmartGrid1.Rows.Add(r)
                End If
            Next
        End If
        SmartGrid1.EndInit()
        SmartGrid1.ResumeLayout()
        SmartGrid1.AutoResizeColumns()
        SmartGrid1.Focus()
        ' Any exception from activating or scrolling to the first row is ignored, so
        ' initialisation still reaches the preselection and the scrollbar reset.
        Try
            SmartGrid1.ActivateCell(0, 1)
        Catch
        End Try
        Try
            SmartGrid1.EnsureVisible(0, 1)
        Catch
        End Try

        ' The preselection is a prefix match on the display text, and the first matching row wins.
        ' Example: "12" matches "12 - Grenzstein" but also "120 - ...", whichever comes first.
        If Vorwahl <> "" Then
            For i As Integer = 0 To SmartGrid1.Rows.Count - 1
                If SmartGrid1.Rows(i)(1).ToString.StartsWith(Vorwahl) Then
                    SmartGrid1.ActivateCell(i, 1)
                    ' The first rows are already in view after EnsureVisible(0, 1) above, so
                    ' scrolling is only needed from the fifth row on.
                    If i > 3 Then SmartGrid1.EnsureVisible(i, 1)
                    Exit For
                End If
            Next
        End If

        ' Scrolling was switched off during the fill and must be turned back on here, or the list
        ' cannot be scrolled.
        SmartGrid1.ScrollBars = ScrollBars.Vertical
    End Sub

    Private Sub chkSY_Kataster_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSY_Kataster.CheckStateChanged

        ' Checking one office unchecks the other and re-runs Init for office 1. Unchecking
        ' re-checks the other box, so the pair never ends with both unchecked.
        If chkSY_Kataster.Checked = True Then
            chkSY_Topografie.Checked = False
            Init(Typ.Symbolcode, Nothing, _ParentForm, "1", _Vorwahl, _InfoText)
        Else
            If chkSY_Topografie.Checked = False Then chkSY_Topografie.Checked = True
        End If

    End Sub

    Private Sub chkSY_Topografie_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSY_Topografie.CheckStateChanged
        ' Mirror of the handler above for office 2. Setting Checked here fires the other box's
        ' handler, which is why each handler only acts on the checked state.
        If chkSY_Topografie.Checked = True Then
            chkSY_Kataster.Checked = False
            Init(Typ.Symbolcode, Nothing, _ParentForm, "2", _Vorwahl, _InfoText)
        Else
            If chkSY_Kataster.Checked = False Then chkSY_Kataster.Checked = True
        End If
    End Sub

    Private Property SmartGrid_Checkboxes As Boolean
        Get
            Return _SmartGrid_Checkboxes
        End Get
        Set(Value As Boolean)
            _SmartGrid_Checkboxes = Value
            ' A width of 20 shows the checkbox column and 0 hides it. OK is enabled for multiple
            ' choice because it does not depend on an active row.
            If Value Then
                cmdOK.Enabled = True
                SmartGrid1.Columns(0).MinimumWidth = 20
                SmartGrid1.Columns(0).Width = 20
            Else
                SmartGrid1.Columns(0).MinimumWidth = 0
                SmartGrid1.Columns(0).Width = 0
            End If
        End Set
    End Property


    ''' <summary>
    ''' Init-Routine für die Aufbereitung von eigenen Wertelisten
    ''' </summary>
    ''' <param name="ParentForm">Formular auf dem der Dialog angezeigt werden soll</param>
    ''' <param name="Werte">Liste der Einträge zum Anzeigen</param>
    ''' <param name="Vorwahl">Vorauswahl aus der Liste</param>
    ''' <param name="Feldname_Hinweis"></param>
    ''' <param name="reine_Anzeigeliste_ohne_Auswahl">Für eine reine Anzeigeliste muss der nachfolgende Parameter auf true eingestellt werden. Das verhindert die Sichtbarkeit von Checkboxen</param>
    ''' <param name="Werte2">Infotext in Spalte 2</param>
    ''' <param name="Werte3">Infotext in Spalte 3</param>
    ''' <remarks>SmartGrid_Checkboxes kann hier gesetzt sein.</remarks>
    Public Sub init_eigene_Werteliste(ByVal ParentForm As Windows.Forms.Form, ByVal Werte As List(Of String), Optional ByVal Vorwahl As String = "", Optional ByVal Feldname_Hinweis As String = "", Optional ByVal reine_Anzeigeliste_ohne_Auswahl As Boolean = False, Optional ByVal Werte2 As List(Of String) = Nothing, Optional ByVal Werte3 As List(Of String) = Nothing, Optional ByVal Werte4 As List(Of String) = Nothing, Optional ByVal Spaltenüberschrift_1 As String = "", Optional ByVal Spaltenüberschrift_2 As String = "", Optional ByVal Spaltenüberschrift_3 As String = "", Optional ByVal Spaltenüberschrift_4 As String = "")

        ' Precondition: Werte must not be Nothing, and any given Werte2 to Werte4 need at least
        ' Werte.Count items, since they are indexed by the same i.
        Anzeige_initialisieren(ParentForm, Feldname_Hinweis)
        _eigene_Werte = True

        Me.SmartGrid_Checkboxes = False
        'SmartGrid selbst wurde messbar langsam, wenn vertikales Scrollen aktiv ist.
        Me.SmartGrid1.ScrollBars = ScrollBars.None
        Me.SmartGrid1.BeginInit()
        Me.SmartGrid1.SuspendLayout()
        Me.SmartGrid1.Rows.Clear()
        If Werte.Count > 0 Then

            For i As Integer = 0 To Werte.Count - 1
                Dim valueArray() As String
                ReDim valueArray(1)
                ' The row length follows the highest extra list given, not the number of lists.
                ' Example: only Werte3 gives 4 cells, with cell 2 left Nothing;
                ' Spaltenbreiten_anpassen reads this length from the first row.
                If Werte4 IsNot Nothing Then
                    ReDim valueArray(4)
                ElseIf Werte3 IsNot Nothing Then
                    ReDim valueArray(3)
                ElseIf Werte2 IsNot Nothing Then
                    ReDim valueArray(2)
                End If

                valueArray(0) = "0"
                valueArray(1) = Werte(i)
                If Werte2 IsNot Nothing Then valueArray(2) = Werte2(i)
                If Werte3 IsNot Nothing Then valueArray(3) = Werte3(i)
                If Werte4 IsNot Nothing Then valueArray(4) = Werte4(i)
                Dim r As New Resco.Controls.SmartGrid.Row(valueArray)
                Me.SmartGrid1.Rows.Add(r)
            Next
        End If        'Bezug 0 oder 1 bei Styles ist unerheblich, da nicht sichtbar

        Me.SmartGrid1.EndInit()
        Me.SmartGrid1.ResumeLayout()

        ' The headers are set for columns 1 to 4 even when the extra lists are absent;
        ' Spaltenbreiten_anpassen decides whether headers are visible at all.
        Me.SmartGrid1.Columns(1).HeaderText = Spaltenüberschrift_1
        Me.SmartGrid1.Columns(2).HeaderText = Spaltenüberschrift_2
        Me.SmartGrid1.Columns(3).HeaderText = Spaltenüberschrift_3
        Me.SmartGrid1.Columns(4).HeaderText = Spaltenüberschrift_4

        Spaltenbreiten_anpassen()
        Me.SmartGrid1.Focus()
        Try
            SmartGrid1.ActivateCell(0, 1)
        Catch
        End Try
        Try
            SmartGrid1.EnsureVisible(0, 1)
        Catch
        End Try

        ' Two-step preselection on the trimmed value: an exact match on the text comes first, then
        ' a prefix match. Example: "12" against rows "120" and "12" picks "12", although "120"
        ' comes first.
        If Not Vorwahl Is Nothing AndAlso Vorwahl <> String.Empty Then
            Vorwahl = Vorwahl.Trim
            Dim gefunden As Boolean = False
            For i As Integer = 0 To SmartGrid1.Rows.Count - 1
                If SmartGrid1.Rows(i)(1).ToString = Vorwahl Then
                    Me.SmartGrid1.ActivateCell(i, 1)
                    Me.SmartGrid1.EnsureVisible(i, 1)
                    gefunden = True
                    Exit For
                End If
            Next
            If gefunden = False Then


                For i As Integer = 0 To SmartGrid1.Rows.Count - 1
                    If SmartGrid1.Rows(i)(1).ToString.StartsWith(Vorwahl) Then
                        Me.SmartGrid1.ActivateCell(i, 1)
                        Me.SmartGrid1.EnsureVisible(i, 1)
                        Exit For
                    End If
                Next
            End If
        End If
        Me.SmartGrid1.ScrollBars = ScrollBars.Vertical

        ' A display-only list hides OK, so it can only be closed by cancel, Escape or losing
        ' focus.
        cmdOK.Visible = Not reine_Anzeigeliste_ohne_Auswahl
        chkSY_Kataster.Visible = False
        chkSY_Topografie.Visible = False
    End Sub

    ''' <summary>
    ''' Init-Routine für die Aufbereitung von eigenen Wertelisten. Checkboxen werden gesetzt.
    ''' </summary>
    ''' <param name="ParentForm">Formular auf dem der Dialog angezeigt werden soll</param>
    ''' <param name="Werte">Liste der Einträge zum Anzeigen</param>
    ''' <param name="Vorwahl">Liste der Vorauswahl aus der Liste der Werte es sind mehrere Once wenn hier was steht</param>
    ''' <param name="Feldname_Hinweis"></param>
    ''' <remarks></remarks>
    Public Sub init_eigene_Werteliste_Multiselect(ByVal ParentForm As Windows.Forms.Form,
                                                        ByVal Werte As List(Of String),
                                                        Optional ByVal Vorwahl As List(Of String) = Nothing,
                                                        Optional ByVal Feldname_Hinweis As String = "")
        ' Multiple-choice variant: the checkbox column is shown, and the result is read through
        ' the plural Gewählte_* functions.
        Anzeige_initialisieren(ParentForm, Feldname_Hinweis)
        _eigene_Werte = True

        Me.SmartGrid_Checkboxes = True
        'SmartGrid selbst wurde messbar langsam, wenn vertikales Scrollen aktiv ist.
        Me.SmartGrid1.ScrollBars = ScrollBars.None
        Me.SmartGrid1.Rows.Clear()

        For Each Wert In Werte
            Dim valueArray(1) As String

            valueArray(0) = 0
            valueArray(1) = Wert


            Dim r As New Resco.Controls.SmartGrid.Row(valueArray)
            Me.SmartGrid1.Rows.Add(r)
        Next
        'Bezug 0 oder 1 bei Styles ist unerheblich, da nicht sichtbar

        Spaltenbreiten_anpassen()
        Me.SmartGrid1.Focus()
        Try
            SmartGrid1.ActivateCell(0, 1)
        Catch
        End Try
        Try
            SmartGrid1.EnsureVisible(0, 1)
        Catch
        End Try

        ' Each preselection value ticks the first row whose text starts with it, and that row
        ' becomes active, so the last found value ends up as the active row. An empty string
        ' matches and ticks the first row.
        If Not Vorwahl Is Nothing AndAlso SmartGrid1.Rows.Count > 0 Then
            For Each Vorw In Vorwahl
                For i As Integer = 0 To SmartGrid1.Rows.Count - 1
                    If SmartGrid1.Rows(i)(1).ToString.StartsWith(Vorw) Then
                        Me.SmartGrid1.ActivateCell(i, 1)
                        Me.SmartGrid1.EnsureVisible(i, 1)
                        SmartGrid1.Rows(i)(0) = "1"
                        Exit For
                    End If
                Next
            Next
        End If


        Me.SmartGrid1.ScrollBars = ScrollBars.Vertical
        chkSY_Kataster.Visible = False
        chkSY_Topografie.Visible = False

    End Sub
#End Region

    Private Sub ctrlAuswahlhilfe_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, SmartGrid1.KeyDown
        ' F10 is compared after Bereinige_Keycode normalises the key code, and confirms like
        ' Return does.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            OK()
        End If

        ' For symbol codes, Left and Right switch to office 1 or 2 by checking the box, which
        ' re-runs Init through its handler.
        If _Auswahltyp = Typ.Symbolcode Then
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Keys.Left Then
                chkSY_Kataster.Checked = True
            ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Keys.Right Then
                chkSY_Topografie.Checked = True
            End If
        End If
    End Sub

    Private Sub frmAuswahlhilfe_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress, SmartGrid1.KeyPress
        ' Escape cancels like the cancel button.
        If e.KeyChar = Chr(Keys.Escape) Then
            'Taste ist am Hyperion nicht mit der Unicode-Nummer 65281 belegt, sondern mit Unicode 27, was ESC entspricht
            e.Handled = True
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Hide()
            RaiseEvent Fenster_geschlossen(Nothing, Nothing)
        End If
        ' Space toggles the active row's checkbox between "0" and "1", but only in multiple-choice
        ' mode while the grid has focus.
        If e.KeyChar = Chr(32) Then
            'Leertaste
            If SmartGrid1.Focused AndAlso _SmartGrid_Checkboxes AndAlso SmartGrid1.Rows.Count > 0 AndAlso SmartGrid1.ActiveRowIndex >= 0 Then
                ' The refresh makes the toggled checkbox show at once.
                SmartGrid1.Rows(SmartGrid1.ActiveRowIndex)(0) = If(SmartGrid1.Rows(SmartGrid1.ActiveRowIndex)(0) = "1", "0", "1")
                SmartGrid1.Refresh()
                e.Handled = True
            End If
        End If

        If e.KeyChar = Chr(Keys.Return) Then
            e.Handled = True
            OK()
        End If
    End Sub

    Private Sub OK()
        ' Confirms only while the grid has focus, so Return or F10 pressed while a checkbox has
        ' focus does nothing. Without an active row it beeps and stays open.
        If SmartGrid1.Focused Then
            If SmartGrid1.ActiveRowIndex >= 0 Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Hide()
                RaiseEvent Fenster_geschlossen(Nothing, Nothing)
            Else
                Beep()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gibt das zugehörige XML_Objekt zum Inhalt einer Datenzeile des Grids zurück
    ''' </summary>
    ''' <param name="RowIndex">Index der anzufragenden Datenzeile</param>
    ''' <returns>XML_Objekt</returns>
    ''' <remarks>
    ''' Sollte nur einmal verwendet werden, wenn mehrere Werte zurückzugeben sind! 
    ''' Bei jedem Aufruf sucht sie in der globalen XML-Objekt-Liste die Position des zuvor gewählten 
    ''' Listeneinträgs.
    ''' </remarks>
    Private Function XML_Objekt_zu_SmartGrid_Row(ByVal RowIndex As Integer) As XML_Objekt
        ' The Kennung is taken from the display text before the first space. Example: "12 -
        ' Grenzstein" gives "12". The first loaded entry with that Kennung is returned; Nothing if
        ' the row does not exist or no entry matches.
        If SmartGrid1.Rows.Count > 0 AndAlso SmartGrid1.Rows.Count > RowIndex Then
            Dim GridKennung As String = SmartGrid1.Rows(RowIndex).StringData(1)
            Dim Kennung As String = GridKennung
            If GridKennung.Contains(" ") Then
                Kennung = GridKennung.Substring(0, GridKennung.IndexOf(" ")).Trim
            End If


            For i As Integer = 0 To XML_Objekt_Listen(_Auswahltyp).Count - 1
                If XML_Objekt_Listen(_Auswahltyp)(i).Kennung = Kennung Then

                    Return XML_Objekt_Listen(_Auswahltyp)(i)
                End If
            Next
        End If
        Return Nothing
    End Function


    Public Function Gewählte_Kennung() As String
        Gewählte_Kennung = ""
        ' In XML mode the Kennung comes from the matching XML object. Every call also passes it to
        ' Auswahlhilfe_Merke_gewählten_Wert, using the office only for symbol codes as Init does
        ' when it reads the recent list. The call is made even when no object matched and the
        ' Kennung is empty.
        If Me._eigene_Werte = False Then
            If XML_Objekt_Listen(_Auswahltyp) IsNot Nothing Then
                If (SmartGrid1.Rows.Count > 0) AndAlso (SmartGrid1.ActiveRowIndex >= 0) Then   '-1 = kein Rowindex
                    Try
                        Dim xmlobjekt As XML_Objekt = XML_Objekt_zu_SmartGrid_Row(SmartGrid1.ActiveRowIndex)
                        If xmlobjekt IsNot Nothing Then
                            Gewählte_Kennung = xmlobjekt.Kennung
                        End If
                        Select Case _Auswahltyp
                            Case Typ.Symbolcode
                                Funktionen.Auswahlhilfe_Merke_gewählten_Wert(_Auswahltyp, Gewählte_Kennung, _zuständigeStelle)
                            Case Else
                                Funktionen.Auswahlhilfe_Merke_gewählten_Wert(_Auswahltyp, Gewählte_Kennung, Nothing)
                        End Select
                    Catch ex As Exception
                        ' Errors are reported in a dialog, and the function then returns the empty
                        ' string.
                        Fehlerdialog(ex, "Die gewählte Kennung konnte nicht ermittelt werden!")
                    End Try

                End If
            End If
        Else
            ' Own value lists return the complete text of column 1.
            If SmartGrid1.ActiveRowIndex >= 0 Then
                Gewählte_Kennung = SmartGrid1.Rows(SmartGrid1.ActiveRowIndex).StringData(1)
            End If
        End If
    End Function

    Public Function Gewählter_Index() As Integer
        ' Returns the active row's position in the grid, or -1 when there is no list, no row or no
        ' active row. In XML mode with recent entries first, this position can differ from the
        ' entry's position in the loaded list.
        If (XML_Objekt_Listen(_Auswahltyp) IsNot Nothing) OrElse (_eigene_Werte = True) Then    '-1 = kein Index 
            If SmartGrid1.Rows.Count > 0 AndAlso SmartGrid1.ActiveRowIndex >= 0 Then
                Gewählter_Index = SmartGrid1.ActiveRowIndex
                Exit Function
            End If
        End If
        Gewählter_Index = -1
    End Function

    ''' <summary>
    ''' Ermittelt die zum gewählten Index zugehörige Textzeile aus der Anzeige, ohne das zu suchende XML-Objekt zu suchen und zurückzugeben.
    ''' </summary>
    ''' <param name="Text_vor_erstem_Bindestrich_entfernen">optionaler Parameter; bei true wird, sofern vorhanden, die Kennung und der erste Bindestrich inkl. umliegender Leerzeichen entfernt; bei false werden Kennung und Bezeichnung wie angezeigt zurückgegeben; die Vorgabe ist true</param>
    ''' <returns>Zur gewählten Zeile zugehörige Textzeile aus der Anzeige</returns>
    ''' <remarks></remarks>
    Public Function Gewählte_Bezeichnung_aus_Anzeige(Optional ByVal Text_vor_erstem_Bindestrich_entfernen As Boolean = True) As String
        ' Example with the default True: "12 - Grenzstein" gives "Grenzstein". Text without " - "
        ' is returned unchanged, and any failure gives the empty string.
        If Me.Gewählter_Index >= 0 Then
            Try

                Gewählte_Bezeichnung_aus_Anzeige = SmartGrid1.Rows(Me.Gewählter_Index).StringData(1)
                If Text_vor_erstem_Bindestrich_entfernen Then
                    If Gewählte_Bezeichnung_aus_Anzeige.Contains(" - ") Then Gewählte_Bezeichnung_aus_Anzeige = Gewählte_Bezeichnung_aus_Anzeige.Substring(Gewählte_Bezeichnung_aus_Anzeige.IndexOf(" - ") + 3).Trim
                End If
                Exit Function
            Catch ex As Exception
            End Try
        End If
        Gewählte_Bezeichnung_aus_Anzeige = String.Empty
    End Function

    Public Function Gewählte_Bezeichnung() As String
        ' Uses the same lookup as Gewählte_Kennung but records nothing. Own lists return the full
        ' text of column 1.
        If Me._eigene_Werte = False Then
            If XML_Objekt_Listen(_Auswahltyp) IsNot Nothing Then
                If (SmartGrid1.Rows.Count > 0) AndAlso (SmartGrid1.ActiveRowIndex >= 0) Then   '-1 = kein Rowindex
                    Dim xmlobjekt As XML_Objekt = XML_Objekt_zu_SmartGrid_Row(SmartGrid1.ActiveRowIndex)
                    If xmlobjekt IsNot Nothing Then Return xmlobjekt.Bezeichnung
                End If
            End If
        Else
            If SmartGrid1.ActiveRowIndex >= 0 Then
                Return SmartGrid1.Rows(SmartGrid1.ActiveRowIndex).StringData(1)
            End If
        End If
        Return String.Empty
    End Function

    Public Function Gewählte_Kennungen() As List(Of String)
        Gewählte_Kennungen = New List(Of String)
        ' A row counts as ticked when its checkbox cell is "1" or, case-insensitively, "true". In
        ' XML mode the Kennung is read from the loaded list at the grid row's position.
        If (XML_Objekt_Listen(_Auswahltyp) IsNot Nothing) OrElse (_eigene_Werte = True) Then   '-1 = kein Rowindex
            For i As Integer = 0 To SmartGrid1.Rows.Count - 1
                If SmartGrid1.Rows(i)(0) = "1" OrElse (SmartGrid1.Rows(i)(0)).ToString.ToLower = "true" Then
                    If Me._eigene_Werte = False Then
                        Gewählte_Kennungen.Add(XML_Objekt_Listen(_Auswahltyp)(i).Kennung)
                    Else
                        Gewählte_Kennungen.Add(SmartGrid1.Rows(i).StringData(1))
                    End If
                End If
            Next
        End If
    End Function

    Public Function Gewählte_Bezeichnungen() As List(Of String)
        Gewählte_Bezeichnungen = New List(Of String)
        ' Same ticked-row test as Gewählte_Kennungen. In XML mode the Bezeichnung is read from the
        ' loaded list at the grid row's position.
        If (XML_Objekt_Listen(_Auswahltyp) IsNot Nothing) OrElse (_eigene_Werte = True) Then    '-1 = kein Index 
            For i As Integer = 0 To SmartGrid1.Rows.Count - 1
                If SmartGrid1.Rows(i)(0) = "1" OrElse (SmartGrid1.Rows(i)(0)).ToString.ToLower = "true" Then
                    If _eigene_Werte = False Then
                        Gewählte_Bezeichnungen.Add(XML_Objekt_Listen(_Auswahltyp)(i).Bezeichnung)
                    Else

                        Gewählte_Bezeichnungen.Add(SmartGrid1.Rows(i).StringData(1))
                    End If
                End If
            Next
        End If
    End Function

    Public Function Gewählte_Indizes() As List(Of Integer)
        Gewählte_Indizes = New List(Of Integer)
        ' Returns the grid positions of all ticked rows in ascending order, using the same "1" or
        ' "true" test.
        If (XML_Objekt_Listen(_Auswahltyp) IsNot Nothing) OrElse (_eigene_Werte = True) Then    '-1 = kein Index 
            For i As Integer = 0 To SmartGrid1.Rows.Count - 1
                If SmartGrid1.Rows(i)(0) = "1" OrElse (SmartGrid1.Rows(i)(0)).ToString.ToLower = "true" Then
                    Gewählte_Indizes.Add(i)
                End If
            Next
        End If
    End Function


    Private Sub ctrlAuswahlhilfe_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus, SmartGrid1.LostFocus
        ' If the flag is set, losing focus cancels and closes, unless focus moved to one of the
        ' office checkboxes. If it is not set, focus goes back to the grid and the flag is set, so
        ' the next focus loss closes.
        If ctrlAuswahlhilfe_LostFocus_prüfen Then
            If chkSY_Kataster.Focused Then Exit Sub
            If chkSY_Topografie.Focused Then Exit Sub
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Hide()
            RaiseEvent Fenster_geschlossen(Nothing, Nothing)
        Else
            SmartGrid1.Focus()
            ctrlAuswahlhilfe_LostFocus_prüfen = True
        End If
    End Sub

    ''' <summary>
    ''' Unlike OK(), the button confirms without checking grid focus or an active row; in
    ''' single-choice mode SelectionChanged keeps it disabled while no row is active.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()

        RaiseEvent Fenster_geschlossen(Nothing, Nothing)
    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()

        RaiseEvent Fenster_geschlossen(Nothing, Nothing)
    End Sub

    Private Sub Spaltenbreiten_anpassen()
        ' Default layout: only column 1 is visible, nearly as wide as the control, with columns 2
        ' to 4 and the headers hidden.
        SmartGrid1.Columns(1).Width = Me.Width - 20 * Skalierungsfaktor_X
        SmartGrid1.Columns(2).MinimumWidth = 0
        SmartGrid1.Columns(2).Width = 0
        SmartGrid1.Columns(3).MinimumWidth = 0
        SmartGrid1.Columns(3).Width = 0
        SmartGrid1.Columns(4).MinimumWidth = 0
        SmartGrid1.Columns(4).Width = 0
        SmartGrid1.ColumnHeadersVisible = False

        Dim Spalte2_belegt As Boolean
        Dim Spalte3_belegt As Boolean
        Dim Spalte4_belegt As Boolean
        If SmartGrid1.Rows.Count > 0 Then
            ' Which extra columns are used is read from the first row's cell count: 3 shows column
            ' 2, 4 adds column 3, 5 adds column 4. Since every row of one fill has the same
            ' length, the first row stands for all.
            If SmartGrid1.Rows(0).StringData.Length = 3 Then
                Spalte2_belegt = True
            ElseIf SmartGrid1.Rows(0).StringData.Length = 4 Then
                Spalte2_belegt = True
                Spalte3_belegt = True
            ElseIf SmartGrid1.Rows(0).StringData.Length = 5 Then
                Spalte2_belegt = True
                Spalte3_belegt = True
                Spalte4_belegt = True
            End If

        End If
        ' Each layout's widths add up to 225 units before scaling: 115+110, 105+60+60 and
        ' 100+50+50+25.
        If Spalte2_belegt = True AndAlso Spalte3_belegt = False Then
            SmartGrid1.Columns(1).Width = 115 * Skalierungsfaktor_X
            SmartGrid1.Columns(2).Width = 110 * Skalierungsfaktor_X
        ElseIf Spalte2_belegt = True AndAlso Spalte3_belegt = True AndAlso Spalte4_belegt = False Then
            SmartGrid1.Columns(1).Width = 105 * Skalierungsfaktor_X 'Bei 'Fixierungsartennummer ist dies zu gering.'
            SmartGrid1.Columns(2).Width = 60 * Skalierungsfaktor_X
            SmartGrid1.Columns(3).Width = 60 * Skalierungsfaktor_X
        ElseIf Spalte2_belegt = True AndAlso Spalte3_belegt = True AndAlso Spalte4_belegt = True Then
            SmartGrid1.Columns(1).Width = 100 * Skalierungsfaktor_X
            SmartGrid1.Columns(2).Width = 50 * Skalierungsfaktor_X
            SmartGrid1.Columns(3).Width = 50 * Skalierungsfaktor_X
            SmartGrid1.Columns(4).Width = 25 * Skalierungsfaktor_X
        End If
        ' Headers are shown only when at least one extra column is used.
        If Spalte2_belegt = True Then SmartGrid1.ColumnHeadersVisible = True

    End Sub

    Private Sub ctrlAuswahlhilfe_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' On every resize the grid and label follow the width. Cancel sits at the top-right edge,
        ' and OK sits directly to its left with a 1-pixel gap.
        SmartGrid1.Width = Me.Width - 1
        Label1.Width = Me.Width
        Me.cmdAbbrechen.Location = New System.Drawing.Point(Me.Width - 1 - Me.cmdAbbrechen.Width, 0)
        Me.cmdOK.Location = New System.Drawing.Point(Me.cmdAbbrechen.Location.X - 1 - Me.cmdOK.Width, 0)
    End Sub

    Private Sub SmartGrid1_CellClick(ByVal sender As Object, ByVal e As Resco.Controls.SmartGrid.CellEventArgs) Handles SmartGrid1.CellClick
        ' A click counts as a double-click when it is on the same row as the previous click and
        ' less than 250 ms after it.
        _Doppelklick_PerformanceTimer.Stop()
        _Doppelklick_Dauer = _Doppelklick_PerformanceTimer.ElapsedMilliseconds
        If SmartGrid1.ActiveRowIndex = _letzter_Row_Index AndAlso _Doppelklick_Dauer < 250 Then
            ' In single-choice mode a double-click confirms through the OK button handler.
            If _SmartGrid_Checkboxes = False Then
                'Doppelklick erkannt, aber check nur wenn OK-Button aktiv ,und keine gesetzt
                If SmartGrid1.ActiveRowIndex >= 0 Then cmdOK_Click(Nothing, Nothing)


            Else
                ' In multiple-choice mode a double-click toggles the row's checkbox instead of
                ' confirming.
                If SmartGrid1.Rows.Count > 0 AndAlso SmartGrid1.ActiveRowIndex >= 0 Then
                    SmartGrid1.Rows(SmartGrid1.ActiveRowIndex)(0) = If(SmartGrid1.Rows(SmartGrid1.ActiveRowIndex)(0) = "1", "0", "1")
                    SmartGrid1.Refresh()
                End If
            End If
        End If
        ' Every click, whether or not it was a double-click, becomes the reference for the next
        ' one, and the stopwatch restarts from zero.
        _letzter_Row_Index = SmartGrid1.ActiveRowIndex
        _Doppelklick_PerformanceTimer.Reset()
        _Doppelklick_PerformanceTimer.Start()
    End Sub


    Private Sub SmartGrid1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SmartGrid1.SelectionChanged
        ' Only in single-choice mode does OK follow the selection; the multiple-choice mode keeps
        ' OK enabled through SmartGrid_Checkboxes.
        If _SmartGrid_Checkboxes = False Then
            cmdOK.Enabled = SmartGrid1.ActiveRowIndex >= 0
        End If
    End Sub
End Class
