' Shared helpers and process-wide state for the mobile UI: overlay and dialog instances with their
' flags, DetailView navigation, error display and error logging. The DetailView routines move
' selection and focus between items and pages, and all of them use the same eligibility test. Tab
' switching by function key or by letter hands over to the first-item routine, which uses a shared
' flag to block re-entry from focus events. Fehlerdialog builds the message text with the
' error-classification helper, logs it through Fehler_Log_Datei_schreiben, and then shows a
' message box. If the styled message box fails, it falls back to the standard one.
Imports System.Runtime.InteropServices
Imports System.Xml

Partial Public NotInheritable Class Funktionen

#Region "GPS-Parameter"


    Private Shared _Hilfspunkte_berücksichtigen As Boolean
    Private Shared _Punkt_Global_aktualisieren_Demo_Warnung_angezeigt As Boolean
    Private Shared _Messagebox_wird_angezeigt As Boolean

#End Region

#Region "Form-Hardwarekeys"

    ''' <summary>
    ''' WithEvents means that assigning a new form to this shared field detaches its event handlers
    ''' from the previous instance and attaches them to the new one.
    ''' </summary>
    Friend Shared WithEvents _Form_HardwareKeys_frm As Form

#End Region

#Region "Overlayforms"


    Friend Shared WithEvents _Hinweis_mit_Timeout As ctrlHinweis_mit_Timeout
    Friend Shared WithEvents _Hinweis_mit_Timeout_OverlayForm As MideVo_Controls.NorbeTia_OverlayForm


    Friend Shared WithEvents _Punktdetails_OverlayForm As MideVo_Controls.NorbeTia_OverlayForm


    Friend Shared WithEvents _RTF_OverlayForm As MideVo_Controls.NorbeTia_OverlayForm
    Private Shared _Bildschirm_Size As Size





    Friend Shared WithEvents _TelemetrieTachymeter_Menü_OverlayForm As MideVo_Controls.NorbeTia_OverlayForm


    Friend Shared WithEvents _Tachymeter_Spezialmenü_OverlayForm As MideVo_Controls.NorbeTia_OverlayForm


    Friend Shared WithEvents _OpenSave_FileDialog_OverlayForm As MideVo_Controls.NorbeTia_OverlayForm


    Friend Shared WithEvents _FolderBrowseDialog_OverlayForm As MideVo_Controls.NorbeTia_OverlayForm

#End Region

#Region "Inputbox"


    Private Shared _Symbolcodes As List(Of Globale_Objekte.Auswahlhilfe.XML_Objekt)


    Private Shared _Inputbox_wird_angezeigt As Boolean


#End Region

#Region "Punktnavigation"

    Friend Shared WithEvents _OverlayForm_Punktnavigation As MideVo_Controls.NorbeTia_OverlayForm
    Private Shared _myPunktnavigation As ctrlPunktnavigation

#End Region

#Region "GEO8_Import/Export"

    ''' <summary>
    ''' No type is given, so the constant is inferred as Integer from its literal.
    ''' </summary>
    Public Const Geo8_Export_Schnittstellenversion = 1
    Private Shared _Geo8_Export_TreeDataset As DataSet

#End Region

    Private Shared _mögliche_Farben_GST As List(Of Color)
    Private Shared _mögliche_GSTs_je_Farbe As List(Of List(Of String))
    Private Shared _mögliche_GSTs As List(Of String)

#Region "DES-Farben"


    Private Shared _mögliche_Farben_DES As List(Of Color)
    Private Shared _mögliche_DESs_je_Farbe As List(Of List(Of String))
    Private Shared _mögliche_DESs As List(Of String)

#End Region


    Private Shared _Linienstartcode_Linienart_Zuordnung As List(Of GEOINT_INI.cLinienstartcode_Linienart_Zuordnung)


#Region "Bildschirmtastatur"

    Private Shared _Bildschirmtastatur_wird_angezeigt As Boolean
    Private Shared _frm_Bildschirmtastatur As frmTastatur


#End Region

#Region "Auswahlhilfe/Controlauswahl"

    Friend Shared WithEvents _myAuswahlhilfe As ctrlAuswahlhilfe

    Friend Shared WithEvents _myAuswahlhilfe_OverlayForm As MideVo_Controls.NorbeTia_OverlayForm
    Private Shared _myAuswahlhilfe_wird_angezeigt As Boolean

#End Region

#Region "Fotodialog"

    Friend Shared WithEvents _myFotodialog As ctrlFotos
    Friend Shared WithEvents _myFotodialog_OverlayForm As MideVo_Controls.NorbeTia_OverlayForm
    Private Shared _myFotodialog_wird_angezeigt As Boolean

#End Region

#Region "Kamera_Live"


    Private Shared _Bitmap_erzeuge_Transparenz_Effekt_RGB() As Byte


#End Region

#Region "Funktionen_Forms"
#End Region


#Region "Achsabsteckung aus Maßen"
    Friend Shared WithEvents _Achsabsteckung_Maße_Control As ctrlAchsabsteckung_Maße
    Friend Shared WithEvents _Achsabsteckung_Maße_Overlayform As MideVo_Controls.NorbeTia_OverlayForm
#End Region

#Region "Registry"

    ''' <summary>
    ''' This is a registry subkey path without a hive; the hive it is opened under is chosen where
    ''' the path is used.
    ''' </summary>
    Private Const _RegistryPfad_GEOINT = "Software\IXRITRA\GEOINT_Mobile"

#End Region

#Region "MouseMovePoints"

    ''' <summary>
    ''' A P/Invoke into coredll.dll, the Windows CE core library. CLSCompliant(False) is needed
    ''' because the signature uses UInteger. The caller supplies a Point array and its length in
    ''' nBufPoints, and the function reports the number of points actually written through the ByRef
    ''' pnPointsRetrieved.
    ''' </summary>
    <DllImport("coredll.dll", EntryPoint:="GetMouseMovePoints")>
    <CLSCompliant(False)>
    Private Shared Function GetMouseMovePoints(ByVal pptBuf() As Point, ByVal nBufPoints As UInteger, ByRef pnPointsRetrieved As UInteger) As Boolean
    End Function

#End Region

#Region "Latin_1_default_Encoding"
#End Region


    ''' <summary>
    ''' A depth-first search that returns Parent itself if it has focus, otherwise the first focused
    ''' descendant in Controls order. It returns Nothing when nothing in the tree has focus. A
    ''' Nothing Parent throws at the Focused check.
    ''' </summary>
    Public Shared Function ActiveControl(ByVal Parent As Control) As Control
        If Parent.Focused Then Return Parent
        For i As Integer = 0 To Parent.Controls.Count - 1
            Dim aktives_Control As Control = ActiveControl(Parent.Controls.Item(i))
            If aktives_Control IsNot Nothing Then Return aktives_Control
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Only items whose label and text backgrounds are both transparent are recoloured black
    ''' (enabled) or gray (disabled). Items with a custom background keep their colours.
    ''' DisabledForeColor is set before Enabled so the disabled state is drawn gray.
    ''' </summary>
    Public Shared Sub Detailview_Enabled(ByRef Detailview As DetailView_MideVo, ByVal Enabled As Boolean)
        For i As Integer = 0 To Detailview.Items.Count - 1
            With Detailview.Items.Item(i)
                If .LabelBackColor = Color.Transparent AndAlso .TextBackColor = Color.Transparent Then
                    .LabelForeColor = If(Enabled, Color.Black, Color.Gray)
                    .TextForeColor = If(Enabled, Color.Black, Color.Gray)
                End If
            End With
        Next i
        Detailview.DisabledForeColor = If(Enabled, Color.Black, Color.Gray)
        Detailview.Enabled = Enabled
    End Sub


    ''' <summary>
    ''' Sets ReadOnly on every text, numeric and link item. The type tests run in order, and the
    ''' first match decides which cast is used.
    ''' </summary>
    Public Shared Sub Detailview_ReadOnly(ByRef Detailview As DetailView_MideVo, ByVal Read_Only As Boolean)
        For i As Integer = 0 To Detailview.Items.Count - 1
            If TypeOf (Detailview.Items.Item(i)) Is ItemTextBox_MideVo Then
                DirectCast(Detailview.Items.Item(i), ItemTextBox_MideVo).ReadOnly = Read_Only
            ElseIf TypeOf (Detailview.Items.Item(i)) Is ItemNumeric_MideVo Then
                DirectCast(Detailview.Items.Item(i), ItemNumeric_MideVo).ReadOnly = Read_Only
            ElseIf TypeOf (Detailview.Items.Item(i)) Is ItemLink_MideVo Then
                ' ItemLink_MideVo is cast to the Resco ItemTextBox so its ReadOnly can be set. All
                ' other item types are left unchanged.
                DirectCast(DirectCast(Detailview.Items.Item(i), ItemLink_MideVo), Resco.Controls.DetailView.ItemTextBox).ReadOnly = Read_Only
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Selects the next eligible item after the current one, or the previous one when Rückwärts is
    ''' set, and returns True if it did. Eligible means visible, enabled, a non-empty label, and a
    ''' name not starting with "header" (any case). Optionally, read-only numeric and text items are
    ''' skipped. If nothing matches, or an exception is logged without a message box, it returns
    ''' False.
    ''' </summary>
    Public Shared Function Detailview_Focus_NächstesControl(ByRef Detailview1 As DetailView_MideVo, Optional ByVal Rückwärts As Boolean = False, Optional ByVal nur_auf_aktuellem_Reiter As Boolean = False, Optional ByVal Readonly_überspringen As Boolean = False) As Boolean
        Try
            Dim Index_akt As Integer
            ' With no selection, Index_akt stays 0.
            If Detailview1.SelectedItem IsNot Nothing Then Index_akt = Detailview1.SelectedItem.Index
            Dim shift_Faktor As Integer = 1
            Dim Index_ziel As Integer
            Dim Loopzähler_max As Integer
            If Not Rückwärts Then
                ' Forward: the scan starts one past the selection, or at 0 when nothing is
                ' selected. Example: with item 3 selected on a 10-item view, the scan runs from 4
                ' to 9. If item 4 is read-only and skipping is on, item 5 is chosen if it is
                ' eligible.
                If Detailview1.SelectedItem IsNot Nothing Then Loopzähler_max = Index_akt + 1
                If nur_auf_aktuellem_Reiter Then
                    Index_ziel = Detailview1.CurrentPage.Item(Detailview1.CurrentPage.Count - 1).Index
                Else
                    Index_ziel = Detailview1.Items.Count - 1
                End If
            Else
                ' Backward: the scan starts one before the selection. With item 0 selected, or
                ' nothing selected, the start stays 0, so only item 0 itself is examined. Without
                ' the page limit, Index_ziel keeps its default 0, so the scan runs down to the
                ' first item.
                If Index_akt > 0 Then Loopzähler_max = Index_akt - 1
                If nur_auf_aktuellem_Reiter Then
                    Index_ziel = Detailview1.CurrentPage.Item(0).Index
                End If
                shift_Faktor = -1
            End If
            ' shift_Faktor makes one For loop serve both directions. When the start is already
            ' past Index_ziel in the step direction, the loop body never runs.
            For Loopzähler As Integer = Loopzähler_max To Index_ziel Step shift_Faktor
                With Detailview1.Items.Item(Loopzähler)
                    If .Visible AndAlso .Enabled AndAlso .Label <> String.Empty AndAlso Not .Name.ToLower.StartsWith("header") Then
                        If Readonly_überspringen Then
                            If TypeOf (Detailview1.Items.Item(Loopzähler)) Is ItemNumeric_MideVo Then
                                If DirectCast(Detailview1.Items.Item(Loopzähler), ItemNumeric_MideVo).ReadOnly = True Then Continue For
                            ElseIf TypeOf (Detailview1.Items.Item(Loopzähler)) Is ItemTextBox_MideVo Then
                                If DirectCast(Detailview1.Items.Item(Loopzähler), ItemTextBox_MideVo).ReadOnly = True Then Continue For
                            End If
                        End If
                        Detailview1.SelectedItem = Detailview1.Items.Item(Loopzähler)
                        Return True
                    End If
                End With
            Next
        Catch ex As Exception
            ' The final False tells the caller to log only; no message box is shown here.
            Fehler_Log_Datei_schreiben(ex, "Hinweis: nächstes DV-Item konnte nicht ermittelt bzw. angewählt werden!", False)
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Moves one tab forward or back and skips tabs whose paging item is disabled or hidden. It
    ''' does not wrap: at either end it exits without changing anything. Example: from page 1
    ''' forward, with page 2 hidden and page 3 usable, page 3 is shown. It then selects the first
    ''' eligible item on the new page.
    ''' </summary>
    Public Shared Sub Detailview_Reiter_per_F_Taste_wechseln(ByRef DV As DetailView_MideVo, ByVal zur_nächsten_Reiterkarte As Boolean)
        Dim N_akt As Integer = DV.CurrentPageIndex + If(zur_nächsten_Reiterkarte, 1, -1)
        While True
            If N_akt < 0 Then Exit Sub
            If N_akt > DV.PageCount - 1 Then Exit Sub
            If DV.Pages.Item(N_akt).PagingItem.Enabled AndAlso DV.Pages.Item(N_akt).PagingItem.Visible Then Exit While
            N_akt += If(zur_nächsten_Reiterkarte, 1, -1)
        End While
        DV.CurrentPageIndex = N_akt
        Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(DV)
        DV.Update()
    End Sub

    ''' <summary>
    ''' A re-entry guard shared across all DetailViews. Every exit path of the routine below must
    ''' reset it, or later calls would silently do nothing.
    ''' </summary>
    Private Shared Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter_Suche_läuft As Boolean = False
    ''' <summary>
    ''' Picks the page given by PageIndex, or the current page when PageIndex is negative or the
    ''' indexer throws. It clears the selection and focuses the first eligible item scanning
    ''' forward, or the last one scanning backward when letztes_Item is set. The optional flag
    ''' leaves the view unchanged if the selection already lies on that page.
    ''' </summary>
    Public Shared Sub Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter(ByRef Detailview1 As DetailView_MideVo, Optional ByVal Nur_falls_noch_kein_Item_auf_aktuellem_Reiter_gewählt As Boolean = False, Optional ByVal letztes_Item As Boolean = False, Optional ByVal PageIndex As Integer = -1)
        If Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter_Suche_läuft Then Exit Sub  'Hier verhindern, dass dies durch Focus-Events in der loop erneut abgerufen wird!
        Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter_Suche_läuft = True
        Try
            Dim Reiterkarte As Resco.Controls.DetailView.Page
            Dim Index_Start As Integer
            Dim Index_Stop As Integer
            Dim Index_erste_sichtbare_ActivePageItem As Integer
            Dim Loopzähler_Shift_Faktor As Integer
            Dim Loopzähler_Max As Integer
            Dim DV_Item As Resco.Controls.DetailView.Item
            If PageIndex >= 0 Then
                Try
                    Reiterkarte = Detailview1.Pages(PageIndex)
                Catch ex As Exception
                    Reiterkarte = Detailview1.CurrentPage
                End Try
            Else
                Reiterkarte = Detailview1.CurrentPage
            End If
            ' The flag is reset before this early exit because the Exit Sub bypasses the reset at
            ' the end.
            If Reiterkarte Is Nothing Then
                Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter_Suche_läuft = False
                Exit Sub
            End If
            If Nur_falls_noch_kein_Item_auf_aktuellem_Reiter_gewählt AndAlso Detailview1.SelectedItem IsNot Nothing Then
                For Loopzähler As Integer = 0 To Reiterkarte.Count - 1
                    If Detailview1.SelectedItem Is Reiterkarte.Item(Loopzähler) Then
                        'bereits ein Item auf der aktuellen Reiterkarte ausgewählt, also keine Änderung vornehmen
                        Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter_Suche_läuft = False
                        Exit Sub
                    End If
                Next
            End If
            'Item_Grenzen ermitteln:
            Index_erste_sichtbare_ActivePageItem = Reiterkarte.FirstIndex
            ' Page item positions map to global item indexes from FirstIndex onward. Example:
            ' FirstIndex 12 with 5 items scans 12 to 16 forward, or 16 down to 12 backward.
            Loopzähler_Max = Reiterkarte.Count - 1
            ' Clearing first means the view is left with no selection when no item on the page is
            ' eligible.
            Detailview1.SelectedItem = Nothing
            If letztes_Item = False Then
                Index_Start = Index_erste_sichtbare_ActivePageItem
                Index_Stop = Index_erste_sichtbare_ActivePageItem + Loopzähler_Max
                Loopzähler_Shift_Faktor = 1
            Else
                Index_Start = Index_erste_sichtbare_ActivePageItem + Loopzähler_Max
                Index_Stop = Index_erste_sichtbare_ActivePageItem
                Loopzähler_Shift_Faktor = -1
            End If
            For Loopzähler As Integer = Index_Start To Index_Stop Step Loopzähler_Shift_Faktor
                DV_Item = Detailview1.Items.Item(Loopzähler)
                If Not DV_Item Is Nothing Then
                    With DV_Item
                        ' Unlike Detailview_Focus_NächstesControl, this also guards against a
                        ' Nothing label before comparing it.
                        If .Visible AndAlso .Enabled AndAlso .Label IsNot Nothing AndAlso .Label <> String.Empty AndAlso Not .Name.ToLower.StartsWith("header") Then
                            ' The view is focused before the item is selected and focused. The
                            ' focus events this raises can call back into this routine, and the
                            ' guard flag makes those calls return at once.
                            Detailview1.Focus()
                            Detailview1.SelectedItem = DV_Item
                            DV_Item.SetFocus()
                            Exit For
                        End If
                    End With
                End If
            Next
        Catch ex As Exception
            ' Exceptions are swallowed; the break happens only under a debugger, and execution
            ' always falls through to the flag reset.
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
        End Try
        Detailview_Selektiere_erstes_oder_letztes_Item_auf_aktuellem_Reiter_Suche_läuft = False
    End Sub


    ''' <summary>
    ''' Shows the first other visible, enabled page whose letter matches Key and returns True; it
    ''' returns False with one page or no match. The current page is skipped, and pages are searched
    ''' in index order.
    ''' </summary>
    Public Shared Function Detailview_Reiter_per_Tastendruck_wechseln(ByVal Detailview As DetailView_MideVo, ByVal Key As String) As Boolean
        Dim Reiter_Buchstabe_eindeutig As Boolean
        If Detailview.Pages.Count > 1 Then
            Dim tmp_List_Reiter_Anfangsbuchstaben As New List(Of String)
            ' When prefixes are allowed, each page's letter is the character after "&", or the
            ' first character of its trimmed text. Example: "&Allgemein" and "Fo&to" give "a" and
            ' "t", so Key "t" shows the second page.
            If Detailview.PagesNoPrefix = False Then
                For i As Integer = 0 To Detailview.Pages.Count - 1
                    If Detailview.Pages.Item(i).Text.Contains("&") Then
                        ' A single "&" on any page switches matching to the letter list for every
                        ' page. Pages without "&" still contribute their first character.
                        Reiter_Buchstabe_eindeutig = True
                        tmp_List_Reiter_Anfangsbuchstaben.Add(Detailview.Pages.Item(i).Text.Substring(Detailview.Pages.Item(i).Text.IndexOf("&") + 1, 1).ToLower)
                    Else
                        tmp_List_Reiter_Anfangsbuchstaben.Add(Detailview.Pages.Item(i).Text.Trim.Substring(0, 1).ToLower)
                    End If
                Next
            End If
            For i As Integer = 0 To Detailview.Pages.Count - 1
                If i <> Detailview.CurrentPageIndex Then
                    With Detailview.Pages.Item(i)
                        If .PagingItem.Visible AndAlso .PagingItem.Enabled Then
                            If Reiter_Buchstabe_eindeutig = False Then
                                ' Without any "&" (or with PagesNoPrefix set), the lowercased page
                                ' text is compared by StartsWith, so Key must already be lowercase
                                ' to match.
                                If .Text.Trim.ToLower.StartsWith(Key) Then
                                    .Show()
                                    Return True
                                End If
                            ElseIf tmp_List_Reiter_Anfangsbuchstaben.Item(i) = Key Then
                                .Show()
                                Return True
                            End If
                        End If
                    End With
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Classifies an error by case-insensitive substrings of its message: disk I/O, out of memory
    ''' (including "waveheader"), or "surveytools_" together with "nopower". It returns extra advice
    ''' text, or an empty string when nothing matches. The "Schwerwiegender Fehler: " prefix is
    ''' added only when the caller has no info text of its own; the battery message never gets it.
    ''' </summary>
    Private Shared Function Fehlerbeschreibung_Informationen_je_nach_Fehlerart_ergänzen(ByVal ex As Exception, ByVal Meldung_hat_noch_keinen_Infotext As Boolean) As String
        If ex.Message.ToLower.Contains("disk i/o error") Then
            Fehlerbeschreibung_Informationen_je_nach_Fehlerart_ergänzen = If(Meldung_hat_noch_keinen_Infotext, "Schwerwiegender Fehler: ", "")
            Fehlerbeschreibung_Informationen_je_nach_Fehlerart_ergänzen &= "Datenbankzugriff fehlgeschlagen - bitte NorbeTia beenden und das Projekt erneut öffnen!"
            Exit Function
        ElseIf ex.Message.ToLower.Contains("out of memory") OrElse ex.Message.ToLower.Contains("outofmemory") OrElse ex.Message.ToLower.Contains("waveheader") Then
            Fehlerbeschreibung_Informationen_je_nach_Fehlerart_ergänzen = If(Meldung_hat_noch_keinen_Infotext, "Schwerwiegender Fehler: ", "")
            Fehlerbeschreibung_Informationen_je_nach_Fehlerart_ergänzen &= "Nicht genügend Hauptspeicher verfügbar - bitte beenden Sie umgehend NorbeTia und starten das Gerät neu."
            Exit Function
        ElseIf ex.Message.ToLower.Contains("surveytools_") AndAlso ex.Message.ToLower.Contains("nopower") Then
            Return "Die Batterie des Zielgerätes ist zu schwach um eine Verbindung aufzubauen."
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Builds the message from the info text (or the classified advice alone), the exception
    ''' message and a shortened stack trace. It logs it, shows it, and restores the cursor state it
    ''' found.
    ''' </summary>
    Public Shared Sub Fehlerdialog(ByVal ex As Exception, Optional ByVal InfoText As String = "")
        ' The wait cursor is dropped while the dialog is open and restored afterwards, so a long
        ' operation in progress keeps its cursor.
        Dim Cursor_war_WaitCursor As Boolean = (System.Windows.Forms.Cursor.Current Is System.Windows.Forms.Cursors.WaitCursor)
        If Cursor_war_WaitCursor Then Cursor_Default()
        Dim Meldungstext As String = ""
        ' The stack trace is cut to 80 characters times the vertical scale factor and then "..."
        ' is appended. Example: a factor of 2 keeps 160 characters.
        Dim Meldungslänge_max As Integer = CInt(80 * Skalierungsfaktor_Y)
        If InfoText <> "" Then
            Meldungstext = InfoText & Fehlerbeschreibung_Informationen_je_nach_Fehlerart_ergänzen(ex, False) & Environment.NewLine & Environment.NewLine
        Else
            Dim Fehlerbeschreibung As String = Fehlerbeschreibung_Informationen_je_nach_Fehlerart_ergänzen(ex, True)
            If Fehlerbeschreibung <> "" Then Meldungstext = Fehlerbeschreibung & Environment.NewLine & Environment.NewLine
        End If
        Meldungstext &= "Fehler: " & ex.Message & Environment.NewLine & Environment.NewLine
        If ex.StackTrace IsNot Nothing Then
            If ex.StackTrace.Length > Meldungslänge_max Then
                Meldungstext &= ex.StackTrace.Substring(0, Meldungslänge_max) & "..."
            Else
                Meldungstext &= ex.StackTrace
            End If
        End If
        ' Logging comes before the dialog, so the entry exists even if the message box fails. True
        ' marks the entry as shown to the user.
        Fehler_Log_Datei_schreiben(ex, InfoText, True)
        ' Pending window messages are processed so the screen is up to date before the modal box
        ' appears.
        Application.DoEvents()
        ' The library-wide title font is swapped only for this dialog and restored afterwards,
        ' because the setting is shared by every later message box.
        Dim Fontstandard As Font = Resco.Controls.MessageBox.MessageBoxEx.Settings.TitleFont
        Try
            Resco.Controls.MessageBox.MessageBoxEx.Settings.TitleFont = New Font("Tahoma", 8, FontStyle.Regular)
            Resco.Controls.MessageBox.MessageBoxEx.Settings.TopMost = True
            Messagebox_mit_Standardbuttons_anzeigen(Meldungstext, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Exclamation, CType(-1, MessageBoxDefaultButton))
        Catch ex_Anzeige As Exception
            ' This fallback shows the same text with the standard Windows Forms message box when
            ' the styled one throws.
            MessageBox.Show(Meldungstext, "NorbeTia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End Try
        Resco.Controls.MessageBox.MessageBoxEx.Settings.TitleFont = Fontstandard
        If Cursor_war_WaitCursor Then Cursor_Waitcursor()
    End Sub

    ''' <summary>
    ''' Appends one entry to the error log under ParameterPfad. The entry holds a timestamp with the
    ''' project name, the assembly version, the optional info text, the message (tagged as shown or
    ''' LOG only), platform data, memory figures and the stack trace, followed by a blank separator
    ''' line. Exceptions raised while writing are swallowed.
    ''' </summary>
    Public Shared Sub Fehler_Log_Datei_schreiben(ex_Log As Exception, Optional InfoText As String = "", Optional Fehler_Messagebox_wurde_angezeigt As Boolean = False)
        Dim Fehler_Log_Datei_Vollpfad As String = System.IO.Path.Combine(ParameterPfad, "GeoInt_Fehlerlog.txt")
        Dim Fehler_Log_Datei_Stream As System.IO.FileStream = Nothing
        Dim Fehler_Log_Datei_Writer As System.IO.StreamWriter = Nothing
        Try
            ' Append mode positions at the end, so Length is the current file size. ReadWrite
            ' sharing lets other handles keep the file open while the log is written.
            Fehler_Log_Datei_Stream = New System.IO.FileStream(Fehler_Log_Datei_Vollpfad, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite)
            ' Above 2097152 bytes (2 MiB), the stream is reopened with Truncate, so the file
            ' restarts empty before this entry is written.
            If Fehler_Log_Datei_Stream.Length > 2097152 Then
                'Log-Datei mehr als 2 MB groß - löschen
                Try : Fehler_Log_Datei_Stream.Close() : Catch : End Try
                Try : Fehler_Log_Datei_Stream.Dispose() : Catch : End Try
                Fehler_Log_Datei_Stream = Nothing
                Fehler_Log_Datei_Stream = New System.IO.FileStream(Fehler_Log_Datei_Vollpfad, IO.FileMode.Truncate, IO.FileAccess.Write, IO.FileShare.ReadWrite)
            End If
            Fehler_Log_Datei_Writer = New System.IO.StreamWriter(Fehler_Log_Datei_Stream, System.Text.Encoding.Default)
            ' AutoFlush pushes each line to disk at once, so lines already written survive if a
            ' later write throws into the swallowed catch.
            Fehler_Log_Datei_Writer.AutoFlush = True
            Fehler_Log_Datei_Writer.WriteLine(Now.ToString("dd.MM.yyyy HH:mm") & " Uhr" & If(Projektname = "", "", ", Projekt: '" & Meßstapelindex_aktuellen_Dateinamen_ermitteln(-1, True) & "'"))
            Fehler_Log_Datei_Writer.WriteLine("Version: " & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString)
            If InfoText <> "" Then Fehler_Log_Datei_Writer.WriteLine("Info: " & InfoText)
            Fehler_Log_Datei_Writer.WriteLine(If(Fehler_Messagebox_wurde_angezeigt, "Fehlerbeschreibung: ", "Fehlerbeschreibung (LOG): ") & ex_Log.Message)
            Fehler_Log_Datei_Writer.WriteLine("OEM: '" & Global.NorbeTia.Platforminfo.Platforminfo.OEM & "', PlatformName: '" & Global.NorbeTia.Platforminfo.Platforminfo.PlatformName & "', Manufacturer: '" & Global.NorbeTia.Platforminfo.Platforminfo.Manufacturer & "'")
            Try
                Dim Info_Hauptspeicher As MemoryInfo.MEMORYSTATUS
                ' The memory line is optional. Its own Try keeps a failing memory query from
                ' losing the stack trace that follows.
                If MemoryInfo.GetMemoryStatus(Info_Hauptspeicher) Then
                    Fehler_Log_Datei_Writer.WriteLine("RAM: " & Global.NorbeTia.Basis.Funktionen.Dateigröße_String_anhand_Bytes(CLng(Info_Hauptspeicher.dwAvailVirtual)) & " von " & Global.NorbeTia.Basis.Funktionen.Dateigröße_String_anhand_Bytes(CLng(Info_Hauptspeicher.dwTotalVirtual)) & " frei (virtuell) / " & Global.NorbeTia.Basis.Funktionen.Dateigröße_String_anhand_Bytes(CLng(Info_Hauptspeicher.dwAvailPhys)) & " von " & Global.NorbeTia.Basis.Funktionen.Dateigröße_String_anhand_Bytes(CLng(Info_Hauptspeicher.dwTotalPhys)) & " frei (physikalisch)")
                End If
            Catch ex As Exception
            End Try
            If ex_Log.StackTrace IsNot Nothing AndAlso ex_Log.StackTrace.Trim <> "" Then
                Fehler_Log_Datei_Writer.WriteLine("StackTrace:")
                Fehler_Log_Datei_Writer.WriteLine(ex_Log.StackTrace)
            Else
                ' Two blank lines stand in for a missing stack trace, so entries stay visually
                ' separated.
                Fehler_Log_Datei_Writer.WriteLine("")
                Fehler_Log_Datei_Writer.WriteLine("")
            End If
            Fehler_Log_Datei_Writer.WriteLine("")
        Catch ex As Exception
        End Try
        ' The writer is closed before the stream. Each close is wrapped separately, so a failure
        ' in one still lets the others run.
        If Not Fehler_Log_Datei_Writer Is Nothing Then
            Try : Fehler_Log_Datei_Writer.Close() : Catch : End Try
            Try : Fehler_Log_Datei_Writer.Dispose() : Catch : End Try
        End If
        If Not Fehler_Log_Datei_Stream Is Nothing Then
            Try : Fehler_Log_Datei_Stream.Close() : Catch : End Try
            Try : Fehler_Log_Datei_Stream.Dispose() : Catch : End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears the combobox and refills it with the object types in the order the helper returns
    ''' them.
    ''' </summary>
    Public Shared Sub Combobox_Liste_OA_Füllen(ByRef Combobox As ItemCombobox_MideVo)
        Dim Objektarten As List(Of String) = Global.NorbeTia.Basis.Funktionen.Combobox_Liste_OA_Objektarten()
        Combobox.Clear()
        For i As Integer = 0 To Objektarten.Count - 1
            Combobox.Add(Objektarten.Item(i))
        Next
    End Sub

    Private Shared _Hilfspunkte_GST As String = Nothing
    Private Shared _Titel_Backcolor_alt As Color = Color.FromArgb(234, 186, 139)
    Private Shared _Titel_Backcolor_neu As Color = Color.FromArgb(255, 200, 140)

#Region "Formate"

#End Region

#Region "Skalierung"

    Shared _skalierte_Forms As New List(Of Form)
    Private Shared _Skalierung_einmalige_Parameter_durchgeführt As Boolean = False
    Private Shared _Skalierung_DPI_Faktor As Single = 0

#End Region

#Region "Hinweis_mit_Timeout"

    Private Shared _Hinweis_mit_Timeout_geschlossen As Boolean = False
    Private Shared _Hinweis_mit_Timeout_abgebrochen As Boolean = False

#End Region

    Private Shared _Punktdetails_OverlayForm_abgebrochen As Boolean = False
    Private Shared _RTF_OverlayForm_abgebrochen As Boolean = False
    Private Shared _TelemetrieTachymeter_Menü_OverlayForm_abgebrochen As Boolean = False
    Private Shared _TelemetrieTachymeter_Menü_zuletzt_angezeigte_Seite As Integer = 0
    Private Shared _TelemetrieTachymeter_Menü_läuft As Boolean = False
    Private Shared _Tachymeter_Spezialmenü_OverlayForm_abgebrochen As Boolean = False
    Private Shared _OpenSave_FileDialog_OverlayForm_abgebrochen As Boolean = False
    Private Shared _FolderBrowseDialog_OverlayForm_abgebrochen As Boolean = False

#Region "RichTextbox"

#End Region

#Region "Fullscreen"

    Private Shared _Fullscreen_Engine As New FSEngine
    Private Shared _Fullscreen_initialisiert As Boolean = False

#End Region

#Region "Parameter_Controls"

    ''' <summary>
    ''' These shared initializers run once when the class is first initialized. Later changes to
    ''' ProgrammPfad do not update these paths.
    ''' </summary>
    Shared _Dateiname_Request As String = IO.Path.Combine(ProgrammPfad, "request.gi")
    Shared _Dateiname_Request_2 As String = IO.Path.Combine(ProgrammPfad, "request_2.gi")
    Shared _Dateiname_Response As String = IO.Path.Combine(ProgrammPfad, "response.gi")

#End Region

#Region "Sortierten_Dictionary_für_Codesuche_erstellen"

    Private Shared _Farbe_zu_GST As New Dictionary(Of String, Color)
    Private Shared _Farbe_zu_DES As New Dictionary(Of String, Color)

#End Region

    Private Shared _Linienarten_G8L_CaseSensitive As New List(Of Linienart_G8L)
    Private Shared _Linienarten_G8L_ToLower As New List(Of Linienart_G8L)
    Private Shared _Linienart_Pen As New Dictionary(Of String, Pen)

    Private Shared _Linienart_Standard_laut_INI As String = ""
    Private Shared _PNR_Eingabefeld_PunktInfo_Typ As String = ""
    Private Shared _ist_Hochformat_Bildschirm As Integer = -1

    Public Shared Text_kein_Transformationssatz As String = "ohne Trafo"

#Region "Auswahlhilfe/Controlauswahl"
    Private Shared _myAuswahlhilfe_OverlayForm_abgebrochen As Boolean = False
    Private Shared _myAuswahlhilfe_getroffene_Auswahl As String = String.Empty
#End Region

#Region "Fotodialog"
    Private Shared _myFotodialog_OverlayForm_abgebrochen As Boolean = False
#End Region

#Region "Undo_Redo"
    Private Shared _PerformClick_wird_durchgeführt As Boolean = False



#End Region


#Region "XML-Objekte"

#End Region


    Private Shared _Bemerkungen_aus_XML As List(Of String) = Nothing
    Private Shared _Bemerkung_AUTOGRAF_Vorlagen As List(Of String) = Nothing

#Region "Sicherung Z5 / Tachy-Angaben_bei_Projektdatei_speichern"
    ''' <summary>
    ''' CLSCompliant(False) is needed because public identifiers starting with an underscore are not
    ''' CLS-compliant.
    ''' </summary>
    <CLSCompliant(False)> Public Shared _Sicherung_ZeitStempel As Long = 0
    <CLSCompliant(False)> Public Shared _Sicherung_Aktiv As String = Nothing
#End Region

#Region "Wartebildschirm"

    Private Shared _myWarten As ctrlBitteWarten = Nothing

#End Region

#Region "Disto"

    Private Shared _Disto_initialisieren_läuft As Boolean = False

#End Region

#Region "Robo"


#End Region

#Region "Pflichtfeldcontrol"


#End Region

#Region "TCP_Server_Verbindung"


#End Region

    Private Shared _Default_Antennenhöhe_ermittelt As Boolean = False
    ''' <summary>
    ''' Each default height starts as NaN with its own Boolean flag. A NaN never compares equal to
    ''' anything, even itself, so the flag, rather than the value, records whether the height has
    ''' been determined.
    ''' </summary>
    Private Shared _Default_Antennenhöhe As Double = Double.NaN
    Private Shared _Default_Reflektorhöhe_ermittelt As Boolean = False
    Private Shared _Default_Reflektorhöhe As Double = Double.NaN

End Class
