' Shared helpers for the mobile forms: font scaling checks, forced garbage collection, overlay
' dialogs, a driver status line, focus capture, screen size, image scaling, combobox lookup, and
' registering a position status with its mean easting. The overlay dialogs (timed hint, point
' details, RTF text) work the same way: they reset an abort flag, show a borderless overlay form
' holding a user control, and spin Application.DoEvents until a key handler or the hosted control
' sets the flag. After that they close and dispose the overlay. Each overlay field and abort flag
' is shared static state between its show method and its Handles-bound key handlers, so only one
' overlay of each kind can be open at a time.
Option Explicit On
Imports Microsoft.VisualBasic
Imports OpenNETCF.Windows.Forms
Imports System
Imports System.Threading
Imports OpenNETCF.Threading
Imports System.Collections.Generic
Imports System.Drawing
Imports NorbeTia.Formeln
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Tachymeter
Imports NorbeTia.GPS
Imports Resco.Controls.DetailView
Imports System.Data.SqlClient
Imports System.IO
Imports Resco.Controls
Imports Resco.Controls.SmartGrid
Imports InTheHand.Net.Bluetooth
Imports InTheHand.Net.Sockets
Imports NorbeTia.Platforminfo
Imports NorbeTia.Basis
Partial Public NotInheritable Class Funktionen

#Region "Update Intervall von UserControls bei sich regelmäßig aktualisierenden Controls (z.B. Wid_Anzeige_Lagestatus"
#End Region


#Region "Bildschirmauflösung"
#End Region


#Region "Skalierung auf Pocket-PC-Geräten"

    ''' <summary>
    ''' Turns off font scaling for OS versions whose string starts with 5.2. and whose build is
    ''' 23000 or more, or exactly 21054; any other version leaves Font_Scaling as it is.
    ''' </summary>
    Public Shared Sub Skalierung_prüfe_auf_Windows_Mobile_65()
        ' The check is on the version string, so 5.2.23001.0 matches but 5.20.x does not, because
        ' of the trailing dot.
        If Environment.OSVersion.Version.ToString.StartsWith("5.2.") Then
            'Es wird "nur" 5.* zurückgegeben.
            'Windows Mobile 6.5 hat z.B. 5.2.*.*
            If Environment.OSVersion.Version.Build >= 23000 OrElse Environment.OSVersion.Version.Build = 21054 Then
                Font_Scaling = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a constant factor of 1, so callers that multiply by it never change a size.
    ''' </summary>
    Public Shared Function Skalierung_DPI_Faktor() As Single
        Return 1.0!
    End Function
#End Region

#Region "Hardwarekeys von Forms zentral initialisieren"
    ''' <summary>
    ''' Only one handler is held, so each new initialisation replaces the handler of the previously
    ''' initialised form.
    ''' </summary>
    Private Shared _Form_HardwareKeys_Handler As Funktionen.Form_Hardwarekeys_Handler

    ''' <summary>
    ''' Call once per form; the form is also kept in _Form_HardwareKeys_frm, so both fields always
    ''' refer to the last form passed in.
    ''' </summary>
    Public Shared Sub Form_initialisiere_HardwareKeys_und_OnScreenTastatur(ByVal frm As System.Windows.Forms.Form)
        _Form_HardwareKeys_Handler = New Funktionen.Form_Hardwarekeys_Handler(frm)
        _Form_HardwareKeys_frm = frm
    End Sub
#End Region


#Region "Garbage Collection nach Vorgaben von Resco"
    ''' <summary>
    ''' Runs a full collection on a worker thread and waits for it, polling every queryDelayInMS up
    ''' to waitingCycles times. With the defaults, 25 × 100 ms, the caller waits at most about 2.5 s
    ''' before the thread is aborted.
    ''' </summary>
    Public Shared Sub GC_Release(Optional ByVal queryDelayInMS As Integer = 100, Optional ByVal waitingCycles As Integer = 25)
        Dim gcWaitThread As OpenNETCF.Threading.Thread2 = New OpenNETCF.Threading.Thread2(New ThreadStart(AddressOf WaitForGC))
        gcWaitThread.Start()

        ' Leaves the loop as soon as the collection has finished, so a fast collection costs only
        ' one delay period.
        While gcWaitThread.IsAlive AndAlso waitingCycles > 0
            Thread.Sleep(queryDelayInMS)
            waitingCycles -= 1
        End While

        ' A collection still running after the last cycle is aborted, so the caller never blocks
        ' beyond the cycle budget.
        If gcWaitThread.IsAlive Then
            gcWaitThread.Abort()
        End If
    End Sub
    Private Shared Sub WaitForGC()
        Try
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception
            ' The abort from GC_Release raises ThreadAbortException here; it is expected and not
            ' logged, while any other failure is written to the log file.
            If Not TypeOf (ex) Is System.Threading.ThreadAbortException Then
                Fehler_Log_Datei_schreiben(ex, "Hinweis: GarbageCollection konnte nicht manuell durchgeführt werden.", False)
            End If
        End Try
    End Sub
#End Region

#Region "Hinweis_mit_Timeout - als Overlayform"

    ''' <summary>
    ''' Safe to call when no hint is open; it still marks the hint as closed, which
    ''' Hinweis_mit_Timeout_anzeigen relies on before opening a new one.
    ''' </summary>
    Public Shared Sub Hinweis_mit_Timeout_schließen()
        If _Hinweis_mit_Timeout_OverlayForm IsNot Nothing Then
            Try
                _Hinweis_mit_Timeout_OverlayForm.Close()
                _Hinweis_mit_Timeout.Dispose()
                _Hinweis_mit_Timeout_OverlayForm.Dispose()
                Application.DoEvents()

            Catch ex As Exception
                ' Errors while closing are swallowed in normal runs and only stop in the debugger
                ' when one is attached.
                If Diagnostics.Debugger.IsAttached Then
                    Diagnostics.Debugger.Break()
                End If
            End Try
        End If


        _Hinweis_mit_Timeout_geschlossen = True
    End Sub
    ''' <summary>
    ''' Shows a text hint in a borderless overlay. In blocking mode it waits until Timeout_in_ms has
    ''' elapsed or, when Abbruch_möglich is set, until a key or the control cancels it, then closes
    ''' it. With NonBlocking the overlay stays open and the caller must close it with
    ''' Hinweis_mit_Timeout_schließen.
    ''' </summary>
    Public Shared Sub Hinweis_mit_Timeout_anzeigen(ByVal Hinweis As String, ByVal Timeout_in_ms As Integer, Optional ByVal Icon As ctrlHinweis_mit_Timeout.Icon = ctrlHinweis_mit_Timeout.Icon.keins, Optional ByVal Abbruch_möglich As Boolean = True, Optional ByVal NonBlocking As Boolean = False)
        ' A hint that is still open, for example a non-blocking one, is closed first, because the
        ' fields below are overwritten for the new hint.
        If _Hinweis_mit_Timeout_geschlossen = False Then
            Hinweis_mit_Timeout_schließen()
        End If
        ' The wait cursor state is remembered here because it is reset below and put back at the
        ' end.
        Dim Waitcursor_benötigt As Boolean = Cursor.Current Is Cursors.WaitCursor
        Cursor_Default() ' sonst war die OK-Fläche nicht reactive - es koennte jedoch auch durch Hintergrundprozesse das Cursor-Handling gestört worden sein
        _Hinweis_mit_Timeout = New ctrlHinweis_mit_Timeout
        _Hinweis_mit_Timeout_OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm
        _Hinweis_mit_Timeout_geschlossen = False
        _Hinweis_mit_Timeout_OverlayForm.KeyPreview = True
        _Hinweis_mit_Timeout_abgebrochen = False
        ' The control is centred on the screen; no parent form is passed.
        _Hinweis_mit_Timeout.Location = zentrierte_Location_für_Control(_Hinweis_mit_Timeout, Nothing)
        _Hinweis_mit_Timeout.Hinweistext = Hinweis
        _Hinweis_mit_Timeout.IconIndex = Icon

        _Hinweis_mit_Timeout_OverlayForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        _Hinweis_mit_Timeout_OverlayForm.Controls.Add(_Hinweis_mit_Timeout)
        _Hinweis_mit_Timeout_OverlayForm.Show()
        Beep()
        Application.DoEvents()
        'aktive Herbeirufung und Ausführung des Paint-Events:
        If Not NonBlocking Then
            Dim Verbleibende_Wartezeit As Integer
            Dim StoppUhr As New Stopwatch
            Verbleibende_Wartezeit = 0
            StoppUhr.Start()
            ' The variable holds the elapsed milliseconds. With a timeout of 3000 and an update
            ' interval of 100 the loop runs about 30 rounds; a timeout of 0 or less skips the loop
            ' and closes at once.
            Do While Verbleibende_Wartezeit < Timeout_in_ms
                Verbleibende_Wartezeit = StoppUhr.ElapsedMilliseconds
                Thread.Sleep(UserControls_Update_Intervall_ms)
                Application.DoEvents()
                ' Without Abbruch_möglich, neither a key nor the control's own cancel ends the
                ' wait early.
                If Abbruch_möglich Then
                    If _Hinweis_mit_Timeout_abgebrochen Then
                        Exit Do
                    End If
                    If _Hinweis_mit_Timeout.Abgebrochen Then
                        Exit Do
                    End If
                End If
            Loop
            Hinweis_mit_Timeout_schließen()
        End If
        If Waitcursor_benötigt Then Cursor_Waitcursor()
    End Sub
    ''' <summary>
    ''' KeyPreview is set on the overlay, so any key pressed while the hint is shown cancels it and
    ''' is not passed on.
    ''' </summary>
    Private Shared Sub Hinweis_mit_Timeout_OverlayForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _Hinweis_mit_Timeout_OverlayForm.KeyDown
        e.Handled = True
        _Hinweis_mit_Timeout_abgebrochen = True
    End Sub
    Private Shared Sub Hinweis_mit_Timeout_OverlayForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _Hinweis_mit_Timeout_OverlayForm.KeyPress
        e.Handled = True
        _Hinweis_mit_Timeout_abgebrochen = True
    End Sub

    ''' <summary>
    ''' Created on first use and shared across all forms; it is moved to whichever form is in front
    ''' when a new text arrives.
    ''' </summary>
    Private Shared _Statuszeile As Label

    ''' <summary>
    ''' Status text of a device driver (005 EventStatusMeldung: "Prisma suchen...", "Bitte ALL-Taste
    ''' drücken" …): a line along the top of the program's screen in front (the last one shown, not a
    ''' dialog or overlay over it), which makes room for it, so the screen stays in sight and takes
    ''' its taps; the text stands until the next one, and an empty text empties the line (the screen
    ''' does not jump). Drivers report from their measuring thread, so it is shown on the windows'
    ''' thread.
    ''' </summary>
    Public Shared Sub StatusMeldung(ByVal txt As String)
        ' Calls from another thread are re-posted asynchronously to the thread of the first open
        ' form, so the label is only touched on the UI thread.
        If Application.OpenForms.Count > 0 AndAlso Application.OpenForms(0).InvokeRequired Then
            Application.OpenForms(0).BeginInvoke(New Action(Of String)(AddressOf StatusMeldung), txt)
        ElseIf txt = String.Empty Then
            ' An empty text only clears an existing label; it never creates one or changes its
            ' parent.
            If _Statuszeile IsNot Nothing Then _Statuszeile.Text = txt
        Else
            ' A label disposed together with its former form is created again.
            If _Statuszeile Is Nothing OrElse _Statuszeile.IsDisposed Then
                _Statuszeile = New Label With {.Dock = DockStyle.Top, .Height = 18, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Tahoma", 9.0!, FontStyle.Bold), .BackColor = SystemColors.Info, .ForeColor = SystemColors.InfoText}
                Skalieren(_Statuszeile)
            End If
            _Statuszeile.Text = txt
            ' If no MideVo form is visible, LastOrDefault gives Nothing and the label is detached
            ' from any form.
            _Statuszeile.Parent = Application.OpenForms.OfType(Of MideVo_Controls.Form).LastOrDefault(Function(o) o.Visible)
        End If
    End Sub
#End Region

#Region "GGf Anzeige von Punktdetails"

    ''' <summary>
    ''' Shows the details of a point in an overlay and blocks until Escape or the control cancels.
    ''' PunktInfos_aktualisieren is only ever set to True here, so the caller must start with False.
    ''' </summary>
    Public Shared Sub Punktdetails_anzeigen(ByVal P As Punkt, ByVal L As Lage, ByVal H As Höhe, ByRef PunktInfos_aktualisieren As Boolean)
        Using muster As New ctrlPunktDetails
            _Punktdetails_OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm
            _Punktdetails_OverlayForm.KeyPreview = True
            _Punktdetails_OverlayForm_abgebrochen = False

            ' The info type is read from the INI file only while the cached value is empty, then
            ' reused for later calls.
            If _PNR_Eingabefeld_PunktInfo_Typ = "" Then
                _PNR_Eingabefeld_PunktInfo_Typ = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.PNR_Eingabefeld_Infotyp)
            End If
            muster.initialisiere_Punkt(P, L, H, _PNR_Eingabefeld_PunktInfo_Typ)

            muster.Location = zentrierte_Location_für_Control(muster, Nothing)

            _Punktdetails_OverlayForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            _Punktdetails_OverlayForm.Controls.Add(muster)
            _Punktdetails_OverlayForm.Show()
            Beep()
            Application.DoEvents()
            'aktive Herbeirufung und Ausführung des Paint-Events:
            Aktiviere_MDI_Hauptfenster_x86()

            ' This loop has no sleep, so it polls the abort flags as fast as DoEvents returns.
            Do
                Application.DoEvents()
                If _Punktdetails_OverlayForm_abgebrochen Then
                    Exit Do
                End If
                If muster.ist_Abgebrochen Then
                    Exit Do
                End If
            Loop

            ' When the user picked another info type in the dialog, it is saved to the INI file
            ' and cached, and the caller is told to refresh point infos.
            If _PNR_Eingabefeld_PunktInfo_Typ <> CStr(muster.Punktinfotyp()) Then
                GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.PNR_Eingabefeld_Infotyp, muster.Punktinfotyp())
                _PNR_Eingabefeld_PunktInfo_Typ = muster.Punktinfotyp()
                PunktInfos_aktualisieren = True
            End If

            ' The overlay is closed and disposed before the Using block disposes the control it
            ' holds.
            _Punktdetails_OverlayForm.Close()
            _Punktdetails_OverlayForm.Dispose()
        End Using
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Only Escape cancels the point overlays; other keys pass through to the control.
    ''' </summary>
    Private Shared Sub Punktdetails_OverlayForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _Punktdetails_OverlayForm.KeyPress
        If e.KeyChar = Chr(27) Then
            e.Handled = True
            _Punktdetails_OverlayForm_abgebrochen = True
        End If
    End Sub
    ''' <summary>
    ''' Shows two points of a transformation side by side in the same point-details overlay. Unlike
    ''' Punktdetails_anzeigen, nothing chosen in the dialog is written back.
    ''' </summary>
    Public Shared Sub Punktdetails_Trafo_anzeigen(ByVal PNR1 As String, ByVal OA1 As String, ByVal GST1 As String, ByVal DES1 As String, ByVal Y1 As Double, ByVal X1 As Double, _
                                                  ByVal PNR2 As String, ByVal OA2 As String, ByVal GST2 As String, ByVal DES2 As String, ByVal Y2 As Double, ByVal X2 As Double, _
                                                  ByVal PNR1_ist_alt As Boolean, ByVal PNR2_ist_alt As Boolean)
        ' The info type is loaded into the cache here but is not passed to the control.
        Using muster As New ctrlPunktDetails_Transformation
            _Punktdetails_OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm
            _Punktdetails_OverlayForm.KeyPreview = True
            _Punktdetails_OverlayForm_abgebrochen = False

            If _PNR_Eingabefeld_PunktInfo_Typ = "" Then
                _PNR_Eingabefeld_PunktInfo_Typ = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.PNR_Eingabefeld_Infotyp)
            End If
            muster.initialisiere_Punkte(PNR1, OA1, GST1, DES1, Y1, X1, PNR2, OA2, GST2, DES2, Y2, X2, PNR1_ist_alt, PNR2_ist_alt)

            muster.Location = zentrierte_Location_für_Control(muster, Nothing)

            _Punktdetails_OverlayForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            _Punktdetails_OverlayForm.Controls.Add(muster)
            _Punktdetails_OverlayForm.Show()
            Beep()
            Application.DoEvents()

            Do
                Application.DoEvents()
                If _Punktdetails_OverlayForm_abgebrochen Then
                    Exit Do
                End If
                If muster.ist_Abgebrochen Then
                    Exit Do
                End If
            Loop

            _Punktdetails_OverlayForm.Close()
            _Punktdetails_OverlayForm.Dispose()
        End Using
        Application.DoEvents()
    End Sub
#End Region


#Region "aktiven Control und evtl DV-Item bestimmen"
    ''' <summary>
    ''' Finds the focused control under Parent and, when it lies inside a DetailView, the selected
    ''' item of that DetailView. The item stays Nothing if no DetailView is found.
    ''' </summary>
    Public Shared Sub ActiveControl_mit_DetailviewItem_Prüfung(ByVal Parent As Control, ByRef Focused_Ctrl As Control, ByRef Focused_DV_Item As Resco.Controls.DetailView.Item)
        Focused_Ctrl = ActiveControl(Parent)
        Focused_DV_Item = Nothing

        'wenn Focus auf subordinierten Controls -> rekursiv nach vorn:
        If Focused_Ctrl IsNot Nothing Then
            ' Control und Parent des aktiveren Controls abfragen (ggf. mehrfach)
            If TypeOf Focused_Ctrl Is DetailView_MideVo OrElse TypeOf Focused_Ctrl Is Resco.Controls.DetailView.DetailView Then
                ' The focused control is itself a DetailView, so its selected item is taken
                ' directly.
                Focused_DV_Item = CType(Focused_Ctrl, Resco.Controls.DetailView.DetailView).SelectedItem
            Else
                Dim Parent_Detailview_gefunden As Boolean = False
                Dim Ctrl_Annäherung As Control = Focused_Ctrl
                ' Walks up the parent chain from the focused control, stopping at the first
                ' DetailView ancestor or at the top-level control.
                Do While Not Parent_Detailview_gefunden
                    If Ctrl_Annäherung.Parent Is Nothing Then Exit Do
                    If TypeOf Ctrl_Annäherung.Parent Is DetailView_MideVo OrElse TypeOf Ctrl_Annäherung.Parent Is Resco.Controls.DetailView.DetailView Then
                        Focused_DV_Item = CType(Ctrl_Annäherung.Parent, Resco.Controls.DetailView.DetailView).SelectedItem
                        Exit Do
                    Else
                        Ctrl_Annäherung = Ctrl_Annäherung.Parent
                    End If
                Loop
            End If

        End If
    End Sub
#End Region


#Region "Anzeige von RTF-Dateien"

    ''' <summary>
    ''' Shows an RTF help file from HilfetextePfad, or RTF_Text when it is given, in an overlay.
    ''' Focus is saved beforehand and put back afterwards.
    ''' </summary>
    Public Shared Sub RTF_anzeigen(ByVal RTF_Dateiname_ohne_Pfad As String, ByVal FormCaller As Form, Optional ByVal RTF_Text As String = Nothing)
        'Aufruf: RTF_anzeigen("Hilfe_Hauptmenü.rtf", CType(Me.MdiParent, frmMain))
        Dim Hilfedateiname As String = IO.Path.Combine(HilfetextePfad, RTF_Dateiname_ohne_Pfad)
        ' Returns without showing anything when the file is missing and no text was passed; a
        ' given text is shown even if the file does not exist.
        If Not IO.File.Exists(Hilfedateiname) AndAlso RTF_Text Is Nothing Then Exit Sub

        Cursor_Waitcursor()
        Application.DoEvents()

        'aktiven Focus speichern:
        Dim Focused_Ctrl As Control = Nothing
        Dim Focused_DV_Item As Resco.Controls.DetailView.Item = Nothing
        ' Focus is captured before the overlay is shown, because showing it moves the focus away
        ' from the caller's form.
        ActiveControl_mit_DetailviewItem_Prüfung(FormCaller, Focused_Ctrl, Focused_DV_Item)

        Using muster As New ctrlRTF_Anzeige
            ' A passed text takes priority over the file.
            If RTF_Text IsNot Nothing Then
                muster.Zeige_freien_Text(RTF_Text)
            Else
                muster.Lade_Datei(Hilfedateiname)
            End If

            _RTF_OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm
            _RTF_OverlayForm.KeyPreview = True
            _RTF_OverlayForm_abgebrochen = False
            muster.Location = zentrierte_Location_für_Control(muster, Nothing)
            _RTF_OverlayForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            _RTF_OverlayForm.Controls.Add(muster)
            _RTF_OverlayForm.Show()
            Beep()
            Cursor_Default()
            Application.DoEvents()
            'aktive Herbeirufung und Ausführung des Paint-Events:
            Aktiviere_MDI_Hauptfenster_x86()

            ' Unlike the point details loop, this one sleeps for the update interval between
            ' rounds.
            Do
                Thread.Sleep(UserControls_Update_Intervall_ms)
                Application.DoEvents()
                If _RTF_OverlayForm_abgebrochen Then
                    Exit Do
                End If
                If muster.ist_Abgebrochen Then
                    Exit Do
                End If
            Loop

            _RTF_OverlayForm.Close()
            _RTF_OverlayForm.Dispose()
            ' Cleared so that a later call starts from a fresh overlay.
            _RTF_OverlayForm = Nothing
        End Using

        If Focused_Ctrl IsNot Nothing Then
            'mache erst mal das Detailview-Item aktiv, falls ein Detailview-Control aktiv gewesen ist
            'WICHTIG! Die Reihenfolge ist von Bedeutung, und zwar aufgrund von Effekten bei der Triggerung
            'einer Validierung:
            If Focused_DV_Item IsNot Nothing Then
                Focused_DV_Item.SetFocus()
            Else
                Focused_Ctrl.Focus()
            End If
        End If
        Application.DoEvents()

    End Sub
    Private Shared Sub RTF_OverlayForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _RTF_OverlayForm.KeyPress
        If e.KeyChar = Chr(27) Then
            e.Handled = True
            _RTF_OverlayForm_abgebrochen = True
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Width and height both go through the cached size below.
    ''' </summary>
    Public Shared Function Bildschirm_width() As Integer
        Return Bildschirm_Size.Width
    End Function
    Public Shared Function Bildschirm_height() As Integer
        Return Bildschirm_Size.Height
    End Function
    Public Shared Function Bildschirm_Size() As System.Drawing.Size
        ' An empty size means it has not been read yet; the primary screen is queried once, and
        ' the value is reused even if the screen later rotates.
        If _Bildschirm_Size.IsEmpty Then
            _Bildschirm_Size = Windows.Forms.Screen.PrimaryScreen.Bounds.Size
        End If
        Return _Bildschirm_Size
    End Function

    ''' <summary>
    ''' A factor of 0 means the global Skalierungsfaktor_X or _Y is used. With both factors at 1,
    ''' the same list instance is returned unscaled.
    ''' </summary>
    Public Shared Function Skaliere_ImageList(myImageList As ImageList, Optional ByVal Faktor_X As Double = 0.0, Optional ByVal Faktor_Y As Double = 0.0) As ImageList
        If Faktor_X = 0 Then
            Faktor_X = Skalierungsfaktor_X
        End If
        If Faktor_Y = 0 Then
            Faktor_Y = Skalierungsfaktor_Y
        End If
        If Faktor_X = 1.0 AndAlso Faktor_Y = 1.0 Then
            Return myImageList
        End If

        ' A new list is built; for example, 16×16 images with a factor of 2 become 32×32.
        Dim skalierte_ImageList As New ImageList

        ' Scale the imagelist to the current resolution.
        skalierte_ImageList.ImageSize = New Size(CInt(myImageList.ImageSize.Width * Faktor_X), CInt(myImageList.ImageSize.Height * Faktor_Y))

        ' Each image is scaled with the same factors, so the images match the new ImageSize.
        For i As Integer = 0 To myImageList.Images.Count - 1
            skalierte_ImageList.Images.Add(Skaliere_Image(myImageList.Images(i), Faktor_X, Faktor_Y))
        Next

        Return skalierte_ImageList
    End Function
    ''' <summary>
    ''' The same factor rules apply as for Skaliere_ImageList. For example, a 20×10 image with
    ''' factors 1.5 and 1 gives a 30×10 bitmap; with both factors at 1, the original instance is
    ''' returned.
    ''' </summary>
    Public Shared Function Skaliere_Image(myImage As Image, Optional ByVal Faktor_X As Double = 0.0, Optional ByVal Faktor_Y As Double = 0.0) As Image
        If Faktor_X = 0 Then
            Faktor_X = Skalierungsfaktor_X
        End If
        If Faktor_Y = 0 Then
            Faktor_Y = Skalierungsfaktor_Y
        End If
        If Faktor_X = 1.0 AndAlso Faktor_Y = 1.0 Then
            Return myImage
        End If
        ' Nothing is only reached after the factor check, but with factors of 1 Nothing is
        ' returned unchanged anyway.
        If myImage Is Nothing Then Return Nothing
        ' Scale the image to the current resolution.
        Dim myScaleImage As New Bitmap(CInt(myImage.Width * Faktor_X), CInt(myImage.Height * Faktor_Y))
        ' The target is cleared to transparent, then the whole source rectangle is stretched over
        ' the whole target.
        Using g As System.Drawing.Graphics = Graphics.FromImage(myScaleImage)
            g.Clear(Color.Transparent)
            g.DrawImage(myImage, New Rectangle(0, 0, myScaleImage.Width, myScaleImage.Height), New Rectangle(0, 0, myImage.Width, myImage.Height), GraphicsUnit.Pixel)
        End Using
        Return myScaleImage
    End Function

    ''' <summary>
    ''' Selects the first item whose trimmed, lower-case text equals the trimmed, lower-case search
    ''' value, and returns True. It returns False when nothing matches or an error was shown.
    ''' </summary>
    Public Shared Function Combobox_FindeWert(ByRef cmb As ItemCombobox_MideVo _
                                       , ByVal Suchwert As String) As Boolean
        ' Nothing is searched as an empty string, so it can match an empty item.
        If Suchwert Is Nothing Then
            Suchwert = ""
        Else
            Suchwert = Suchwert.Trim.ToLower
        End If
        Try
            For i As Integer = 0 To cmb.Items.Length - 1
                Dim S As String = cmb.Items(i).ToString.Trim.ToLower
                If S = Suchwert Then
                    cmb.SelectedIndex = i
                    Return True
                End If
            Next

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Ermitteln eines Wertes in der Combobox '" & cmb.Name & "' (Suchwert: '" & Suchwert & "')!")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Adds the position status LST to the project parameters if it is missing, then saves and
    ''' reloads the list. It returns True also when LST was already present, and False only after an
    ''' error dialog.
    ''' </summary>
    Public Shared Function LST_zum_Projekt_hinzu(ByVal LST As String, Optional ByVal mittleren_RW_und_GH_berechnen As Boolean = True, Optional ByVal MRW As Double = 0, Optional ByVal MGH As Double = 0) As Boolean
        '    Aktion: fügt eine LST zum Projekt hinzu, sofern sie noch nicht vorhanden ist
        '    In: LST als String, ggf. Leerstring für den lokalen LST
        Try
            ' An empty LST falls back to the local LST from the INI file, and then to -00.
            If LST = "" Then LST = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Lokaler_LST)
            If LST = "" Then LST = "-00"
            ' The duplicate check compares trimmed values, while the XML lookup below compares
            ' them untrimmed.
            Dim LST_bereits_vorhanden As Boolean = False
            If Globale_Objekte.Parameter.Lagestati.Count > 0 Then
                For i As Integer = 0 To Globale_Objekte.Parameter.Lagestati.Count - 1 'Ist die Lagestatusbezeichnung bereits vorhanden?
                    If Globale_Objekte.Parameter.Lagestati(i).LST.Trim = LST.Trim Then
                        LST_bereits_vorhanden = True
                        Exit For
                    End If
                Next
            End If

            If Not LST_bereits_vorhanden Then
                Dim neuer_Lagestatus As New Lagestatus
                With neuer_Lagestatus
                    Dim Lagestatus_befüllt As Boolean = False
                    ' Settings are copied from the first status with the same name among those
                    ' loaded from XML.
                    If myfrmParameter.Lagestaten_aus_XML.Count > 0 Then
                        For i As Integer = 0 To myfrmParameter.Lagestaten_aus_XML.Count - 1
                            If myfrmParameter.Lagestaten_aus_XML(i).LST = LST Then
                                .LST = myfrmParameter.Lagestaten_aus_XML(i).LST
                                .Abbildungsvorschrift = myfrmParameter.Lagestaten_aus_XML(i).Abbildungsvorschrift
                                .Fehlergrenze = myfrmParameter.Lagestaten_aus_XML(i).Fehlergrenze
                                .Wert = myfrmParameter.Lagestaten_aus_XML(i).Wert
                                Lagestatus_befüllt = True
                                Exit For
                            End If
                        Next
                    End If
                    ' An unknown LST gets a local mapping with the NRW_96 error limit, and its
                    ' value is the LST name itself.
                    If Not Lagestatus_befüllt Then
                        .LST = LST
                        .Abbildungsvorschrift = Lagestatus.Abbildungsvorschriften.lokal
                        .Fehlergrenze = Fehlergrenzen.Bezeichnung_zu_Fehlergrenze(Fehlergrenzen.mögliche_Fehlergrenzen.NRW_96)
                        .Wert = LST
                    End If

                    ' The mean easting and terrain height are computed only for GK and UTM; every
                    ' other mapping jumps past the computation to the label.
                    If mittleren_RW_und_GH_berechnen Then
                        Select Case .Abbildungsvorschrift
                            Case Lagestatus.Abbildungsvorschriften.GK
                            Case Lagestatus.Abbildungsvorschriften.UTM
                            Case Else
                                GoTo Lagestatus_an_Hand_falsch_übergebener_Abbildungsvorschrift_bereits_vorhanden
                        End Select
                        .mittlerer_Rechtswert = Mittlerer_Rechtswert_zu_LST(LST, "", 0, Nothing, 0)
                        .mittlere_Gelände_Höhe = Mittlere_Geländehöhe_zu_HST(Globale_Objekte.Parameter.HST, 0, Nothing)
                    End If
Lagestatus_an_Hand_falsch_übergebener_Abbildungsvorschrift_bereits_vorhanden:
                    ' For GK and UTM, a non-zero, non-infinite MRW or MGH passed in overrides the
                    ' value computed or taken from XML; 0 keeps that value.
                    Select Case .Abbildungsvorschrift
                        Case Lagestatus.Abbildungsvorschriften.GK, Lagestatus.Abbildungsvorschriften.UTM
                            If MRW <> 0.0 AndAlso (Not Double.IsInfinity(MRW) OrElse Double.IsNaN(MRW)) Then
                                .mittlerer_Rechtswert = MRW
                            End If
                            If MGH <> 0.0 AndAlso (Not Double.IsInfinity(MGH) OrElse Double.IsNaN(MGH)) Then
                                .mittlere_Gelände_Höhe = MGH
                            End If
                    End Select
                End With
                ' Saving and then reloading makes the in-memory list match what was stored.
                Globale_Objekte.Parameter.Lagestati.Add(neuer_Lagestatus)
                Globale_Objekte.Parameter.Lagestati_Speichern()
                Globale_Objekte.Parameter.Lagestati_Laden()
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "LST '" & LST & "' konnte nicht hinzugefügt werden!")
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Applies the line and side eccentricities of the measurement to the distance, direction and
    ''' zenith passed by reference. The line eccentricity is handled first, and zero eccentricities
    ''' are skipped.
    ''' </summary>
    Public Shared Sub Polarpunkt_Exzentren_anbringen(ByVal PP As Polarpunkt, ByRef dStrecke As Double, ByRef dRichtung As Double, ByRef dZenit As Double)
        Dim dExz_Lin, dExz_Seit As Double
        '               Linienexzentrizität
        dExz_Lin = PP.Messdaten.Exz_Lin
        '               Seitenexzentrizität
        dExz_Seit = PP.Messdaten.Exz_Seit
        '               Exzentrizität bei EDM schräg anbringen?
        If dExz_Lin <> 0 Then Global.NorbeTia.Basis.Funktionen.ExzAusLin(dExz_Lin, dStrecke, dZenit, Globale_Objekte.Parameter.LinExzArt_ist_schräg)
        '   Beachte:Für die ZGP wird die Schrägstrecke korrigiert
        If dExz_Seit <> 0 Then Global.NorbeTia.Basis.Funktionen.ExzAusSeit(dExz_Seit, dStrecke, dRichtung, dZenit)
    End Sub

    ''' <summary>
    ''' Averages the easting Y over every current position of each point in LST and the project's
    ''' optional LSTs, and returns the kilometre value of that mean. It also returns the number of
    ''' positions used and the spread between their largest and smallest kilometre values.
    ''' </summary>
    Public Shared Function Mittlerer_Rechtswert_zu_LST(ByVal LST As String, Optional ByVal optionale_LSTs As String = "", Optional ByRef Anzahl_passender_Lagen_gefunden As Integer = 0, Optional ByVal Punkteliste As List(Of Punkt) = Nothing, Optional ByRef größte_Abweichung_KM_Wert As Integer = 0) As String
        'Gibt den mittleren Rechtswert als String ausschließlich des Kilometerwertes zurück
        Dim Anz_Punkte As Integer = 0
        Dim MRW As Decimal
        Dim MRW_km, MRW_km_min, MRW_km_max As Integer
        Dim m As Integer
        Dim aktuelle_LST As Lage
        Dim LST_Liste As List(Of String)
        ' Without a point list, the global Punkte list is used.
        Dim PL As List(Of Punkt) = Punkteliste
        If PL Is Nothing Then
            PL = Punkte
        End If
        LST_Liste = New List(Of String)
        LST_Liste.Add(LST)
        Try
            ' The optional LSTs are read from the project parameters, not from the optionale_LSTs
            ' argument; a failure to parse them leaves only LST in the list.
            LST_Liste.AddRange(Global.NorbeTia.Basis.Funktionen.String_zu_Generic_List(Globale_Objekte.Parameter.optionale_LSTs, ","))
        Catch ex As Exception
            'ignorieren
        End Try
        ' The start values let the first position found set both the minimum and the maximum.
        MRW_km_max = Integer.MinValue
        MRW_km_min = Integer.MaxValue
        If PL.Count > 0 Then
            For i As Integer = 0 To PL.Count - 1
                For n As Integer = 0 To LST_Liste.Count - 1
                    ' A point with positions in several listed LSTs counts once for each of them.
                    aktuelle_LST = PL(i).Lage_zu_LST_nur_aktuell(LST_Liste(n)) 'ohne fiktive_Rücktransformation
                    If aktuelle_LST IsNot Nothing Then
                        MRW_km = Global.NorbeTia.Basis.Funktionen.KM_Wert_aus_Koordinate(aktuelle_LST.Y)
                        If MRW_km > MRW_km_max Then
                            MRW_km_max = MRW_km
                        End If
                        If MRW_km < MRW_km_min Then
                            MRW_km_min = MRW_km
                        End If
                        MRW += aktuelle_LST.Y
                        Anz_Punkte += 1
                    End If
                Next
            Next
        End If
        ' For example, Y values of 100 and 300 give a count of 2 and a mean of 200, whose
        ' kilometre value is returned.
        Anzahl_passender_Lagen_gefunden = Anz_Punkte
        If Anz_Punkte > 0 Then
            MRW = MRW / Anz_Punkte
            m = Global.NorbeTia.Basis.Funktionen.KM_Wert_aus_Koordinate(MRW)
            ' The spread is 0 when all positions share one kilometre value; the integer result is
            ' returned as a string.
            größte_Abweichung_KM_Wert = MRW_km_max - MRW_km_min
            Return m
        Else
            ' With no matching positions, the count is 0, the spread argument is left unchanged
            ' and "0" is returned.
            Return "0"
        End If
    End Function

End Class
