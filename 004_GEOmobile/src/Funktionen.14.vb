' Holds shared helpers for several UI and device tasks: darkening a bitmap's bytes, sending keys,
' opening or closing the total station connection, modal input dialogs, COM port lists, axis lists
' and dimensions for axis stake-out, point number cleanup, drawing a level bubble, and project
' backup. The input dialogs share one pattern: an overlay form holds a user control, and a loop
' sleeps and pumps messages until the control's DialogResult leaves None. Backups read their
' switch, interval and folder from the INI file and cache the switch in _Sicherung_Aktiv. The last
' backup time is kept in _Sicherung_ZeitStempel and shared by all calls.
Imports NorbeTia.Basis
Imports sd = System.Drawing
Imports GEO_mobile.Formeln.Formeln_Allgemein
Imports GEO_mobile.Formeln.Geometrie
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Tachymeter
Imports GEO_mobile.MideVo_Controls
Imports System.Threading
Imports Resco.Controls.DetailView
Imports NorbeTia.PlatformInfo
Imports Resco.Controls.MessageBox

Partial Public NotInheritable Class Funktionen


#Region "Bildverarbeitung"


    ''' <summary>
    ''' Locks the bitmap as 24-bit RGB and copies all rows into a shared byte buffer. It halves
    ''' every byte from index 2 to the end, which darkens those channels, writes the buffer back,
    ''' then unlocks. The buffer is shrunk to one element afterwards so the full-size array is not
    ''' kept alive. Alpha is not read by this code.
    ''' </summary>
    Public Shared Sub Bitmap_erzeuge_Transparenz_Effekt(ByRef bmp As Bitmap, Optional ByVal Alpha As Integer = 128)
        ' Quelle: http://www.vbforums.com/showthread.php?t=354100
        Dim bmpSource As sd.Imaging.BitmapData
        Dim bmpLength As Integer
        Dim bmpBuffer As IntPtr
        Dim i As Integer

        ' Copy bitmap to byte... 
        bmpSource = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), Drawing.Imaging.ImageLockMode.ReadWrite, Drawing.Imaging.PixelFormat.Format24bppRgb)
        bmpBuffer = bmpSource.Scan0
        ' Buffer size is the row stride times the height. For example, 10 pixels wide at 3 bytes
        ' each padded to 32 bytes, times 5 rows, gives 160 bytes.
        bmpLength = Math.Abs(bmpSource.Stride) * bmp.Height
        ReDim _Bitmap_erzeuge_Transparenz_Effekt_RGB(0 To (bmpLength - 1))
        System.Runtime.InteropServices.Marshal.Copy(bmpBuffer, _Bitmap_erzeuge_Transparenz_Effekt_RGB, 0, bmpLength)

        ' Manipulate the byte array... 
        For i = 2 To _Bitmap_erzeuge_Transparenz_Effekt_RGB.Length - 1
            _Bitmap_erzeuge_Transparenz_Effekt_RGB(i) = CByte(_Bitmap_erzeuge_Transparenz_Effekt_RGB(i) / 2)
        Next i

        ' Copy byte back into the bmp image data... 
        System.Runtime.InteropServices.Marshal.Copy(_Bitmap_erzeuge_Transparenz_Effekt_RGB, 0, bmpBuffer, bmpLength)
        bmp.UnlockBits(bmpSource)
        ReDim _Bitmap_erzeuge_Transparenz_Effekt_RGB(0)
    End Sub

#End Region 'Bildverarbeitung

#Region "Sonstige"

    ''' <summary>
    ''' Passes the key string straight to OpenNETCF's SendKeys, so it uses that library's key
    ''' syntax.
    ''' </summary>
    Public Shared Sub SendKeys(ByVal Key As String)
        OpenNETCF.Windows.Forms.SendKeys.Send(Key)
    End Sub

    ''' <summary>
    ''' Only compiled when the x86 symbol is defined; in other builds the call does nothing.
    ''' </summary>
    Public Shared Sub Aktiviere_MDI_Hauptfenster_x86()
#If x86 Then
        ' Delegate nur unter x86 OK -> keine Referenz für CE im Projekt, daher SendKeys auskommentiert
        Call OpenNETCF.Windows.Forms.SendKeys.Send("%{ESC}")
#End If
    End Sub

    Public Shared Sub Graphics_HighQuality_Einstellungen_setzen(ByRef g As Graphics, Optional ByVal mit_Transparenzen As Boolean = False)
    End Sub

#End Region ' Sonstige

#Region "Tachymeter"
    ''' <summary>
    ''' Returns True when the connection should stay open between uses. That is the case when the
    ''' current driver is the Trimble TPSDK driver, or when the configured connection type is
    ''' Trimble_TPSDK_USB. With no driver it returns False.
    ''' </summary>
    Public Shared Function Tachymeterverbindung_offen_halten() As Boolean
        If Tachymetertreiber Is Nothing Then Return False
        If Tachymetertreiber.ist_Trimble_TPSDK_Treiber Then Return True
        Dim Verbindung_Modus As Parameter.Verbindung.eVerbindungsart = Tachymeter_Basis.Verbindungsart
        Select Case Verbindung_Modus
            Case Parameter.Verbindung.eVerbindungsart.Trimble_TPSDK_USB
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Closes right away when ggf_mit_Abfrage is False, or when Tachymeterverbindung_offen_halten
    ''' says not to keep the connection. For a connection that is kept open, it asks the user, but
    ''' only if the interface manager was initialized. Without a driver nothing happens.
    ''' </summary>
    Public Shared Sub Tachymeterverbindung_ggf_schließen(Optional ByVal ggf_mit_Abfrage As Boolean = True)
        Dim Verbindung_schließen As Boolean = False
        If Not Tachymetertreiber Is Nothing Then
            If Not ggf_mit_Abfrage Then
                Verbindung_schließen = True
            Else
                If Not Tachymeterverbindung_offen_halten() Then
                    Verbindung_schließen = True
                Else
                    If Tachymetertreiber.SchnittstellenManager_Verbindung_wurde_initialisiert() AndAlso Messagebox_mit_Standardbuttons_anzeigen("Tachymeterverbindung trennen?", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = MsgBoxResult.Yes Then
                        Verbindung_schließen = True
                    End If
                End If
            End If
        End If
        If Verbindung_schließen Then
            Cursor_Waitcursor()
            ' Pumps messages once so the wait cursor appears before the close call, which may
            ' block.
            Application.DoEvents()
            Try
                Tachymetertreiber.SchnittstellenManager_schließen()
            Catch ex As Exception
            End Try
            ' The driver reference is cleared even when closing threw, so the next use starts from
            ' a new driver.
            Tachymetertreiber = Nothing
            Cursor_Default()
        End If
    End Sub

#End Region ' Tachymeter

#Region "GUI - Steuerelemente"

    Public Shared Sub TABLET_numerische_Tastatur_anzeigen()
    End Sub

    Public Shared Sub Eigenschaftsfeld_Variablen_abfragen(ByRef Text As String)

        ' Select Case True with one case acts as a null check; a Nothing text is left as it is.
        Select Case True
            Case Not Text Is Nothing
                Dim _Reihenfolge_Variablen As Generic.List(Of String) = Global.NorbeTia.Basis.Funktionen.ermittle_Variablen_im_Text(Text)
                If _Reihenfolge_Variablen.Count > 0 Then
                    Dim _Variablen As New Generic.List(Of String)
                    For i As Integer = 0 To _Reihenfolge_Variablen.Count - 1
                        _Variablen.Add(_Reihenfolge_Variablen(i).Replace("@", String.Empty) & ":")
                    Next i
                    Dim Vars As Generic.List(Of String) = Inputbox_Liste("Variablen ersetzen", _Variablen)
                    If Vars.Count > 0 Then
                        For i As Integer = 0 To _Reihenfolge_Variablen.Count - 1
                            Text = Text.Replace(_Reihenfolge_Variablen(i), Vars(i))
                        Next
                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Shows a modal list input inside an overlay form and returns the entered texts, or an empty
    ''' list on cancel or on error. _Inputbox_wird_angezeigt is True while the dialog is open. A
    ''' wait cursor active at the start is switched off during input and set again afterwards.
    ''' </summary>
    Public Shared Function Inputbox_Liste(ByVal Titel As String, ByVal Feld_Beschriftungen As Generic.List(Of String), Optional ByVal Text_Vorbelegungen As Generic.List(Of String) = Nothing) As Generic.List(Of String)
        Dim InputListe As New Generic.List(Of String)
        _Inputbox_wird_angezeigt = True
        Dim CursorWaitCursor As Boolean = Cursor.Current Is Cursors.WaitCursor
        Using _Control As New ctrlInputbox_Liste(Titel, Feld_Beschriftungen, Text_Vorbelegungen)
            Using _OverlayForm As New MideVo_Controls.NorbeTia_OverlayForm
                If CursorWaitCursor Then Cursor_Default()
                _Control.Location = zentrierte_Location_für_Control(_Control, Nothing)
                _OverlayForm.FormBorderStyle = FormBorderStyle.None
                _OverlayForm.Controls.Add(_Control)
                _OverlayForm.Show()
                _Control.Start()
                Try
                    ' Polling loop: sleeps for UserControls_Update_Intervall_ms and pumps messages
                    ' until the control sets a DialogResult. This keeps the caller blocked while
                    ' the UI stays responsive.
                    Do : Threading.Thread.Sleep(UserControls_Update_Intervall_ms) : Application.DoEvents()
                    Loop While _Control.DialogResult = Windows.Forms.DialogResult.None
                    If _Control.DialogResult = Windows.Forms.DialogResult.OK Then
                        InputListe = _Control.Text_eingegeben
                    End If
                Catch ex As Exception
                    Fehlerdialog(ex, "Fehler in Listen-Inputbox!")
                End Try
                _OverlayForm.Close()
            End Using
        End Using
        Application.DoEvents()
        If CursorWaitCursor Then Cursor_Waitcursor()
        _Inputbox_wird_angezeigt = False
        Return InputListe
    End Function

    ''' <summary>
    ''' True when the point lookup returns a point for this number.
    ''' </summary>
    Public Shared Function ist_PNR_vorhanden(ByVal PNR As String) As Boolean
        Return Not Ermittle_Punkt_zu_PNR(PNR, -1) Is Nothing
    End Function

    ''' <summary>
    ''' Builds the list of COM port names for selection. If the INI switch is "1", it lists COM1 to
    ''' COM32 in full. Otherwise it takes the system's port names sorted. Only names starting with
    ''' "com" in any case are kept. Any name longer than five characters is cut to five, so "COM12:"
    ''' becomes "COM12".
    ''' </summary>
    Public Shared Function COM_Ports() As String()
        Dim ListeCOMs() As String = Nothing
        Dim Anzahl As Integer = 0
        Try
            Dim ReturnItems() As String = Nothing

            If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.COM_alle_Ports_auflisten) <> "1" Then
                ListeCOMs = IO.Ports.SerialPort.GetPortNames
                If Not ListeCOMs Is Nothing AndAlso ListeCOMs.Length > 0 Then
                    Array.Sort(Of String)(ListeCOMs)
                End If
            Else
                ReDim ListeCOMs(0 To 31)
                For i As Integer = 0 To 31
                    ListeCOMs(i) = "COM" & CStr(i + 1)
                Next
            End If
            If Not ListeCOMs Is Nothing AndAlso ListeCOMs.Length > 0 Then
                For i As Integer = 0 To ListeCOMs.Length - 1
                    If ListeCOMs(i).ToLower.StartsWith("com") Then
                        If ListeCOMs(i).Length > 5 Then
                            ListeCOMs(i) = ListeCOMs(i).Substring(0, 5)
                        End If
                        ' The result array grows by one element for each accepted name. If no name
                        ' matches, the function returns Nothing, not an empty array.
                        ReDim Preserve ReturnItems(Anzahl)
                        ReturnItems(Anzahl) = ListeCOMs(i)
                        Anzahl += 1
                    End If
                Next
            End If
            Return ReturnItems

        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
            ' On an exception it returns the unfiltered, untrimmed list built so far, which may be
            ' Nothing.
            Return ListeCOMs
        End Try
    End Function

    ''' <summary>
    ''' Refills the combobox with one entry per axis, loading the axes from the database for the
    ''' current measurement stack when none are passed. The previous selected index is restored,
    ''' falling back to 0. Tag is False while the items are rebuilt and True after.
    ''' </summary>
    Public Shared Sub Achsabsteckung_Achsen_auflisten(ByRef cmb As ItemCombobox_MideVo, Optional ByRef Achsen As Generic.List(Of Achse) = Nothing)
        cmb.Tag = False
        If Achsen Is Nothing Then Achsen = Globale_Objekte.SQL_Datenbankzugriff.getAchsen_für_Achsabsteckung(CStr(MeßstapelIndex))
        Dim SelectedIndex As Integer = cmb.SelectedIndex
        cmb.Clear()
        For i As Integer = 0 To Achsen.Count - 1
            Dim Achse As Achse = Achsen.Item(i)
            ' A point number that is blank or "0" counts as missing. Both points are needed for
            ' the detailed label.
            Dim Anlegepunkt_vorhanden As Boolean = Not (Achse.PNR_A.Trim = String.Empty OrElse Achse.PNR_A.Trim = "0")
            Dim Endpunkt_vorhanden As Boolean = Not (Achse.PNR_E.Trim = String.Empty OrElse Achse.PNR_E.Trim = "0")
            Dim asAnlegemaß_vorhanden As Boolean = Achse.Maß_A <> 0R
            Dim asEndmaß_vorhanden As Boolean = Achse.Maß_E <> 0R
            Dim PNR_A As String = Achse.PNR_A
            Dim PNR_E As String = Achse.PNR_E
            ' Each point number gets at most 6 characters, minus 2 for each start or end
            ' dimension, so the label stays short. Example: with both dimensions the limit is 2,
            ' so "100245" is shown as "...45". The label becomes "Achse 3 (...45 - ...78) [AM]
            ' [EM]".
            Dim max_Ziffern As Integer = 6
            If asAnlegemaß_vorhanden Then max_Ziffern -= 2
            If asEndmaß_vorhanden Then max_Ziffern -= 2
            If PNR_A.Length > max_Ziffern Then PNR_A = "..." & PNR_A.Substring(PNR_A.Length - max_Ziffern)
            If PNR_E.Length > max_Ziffern Then PNR_E = "..." & PNR_E.Substring(PNR_E.Length - max_Ziffern)
            If Anlegepunkt_vorhanden AndAlso Endpunkt_vorhanden Then
                cmb.Add("Achse " & CStr(i + 1) & " (" & PNR_A & " - " & PNR_E & ")" & If(asAnlegemaß_vorhanden, " [AM]", "") & If(asEndmaß_vorhanden, " [EM]", ""))
            Else
                cmb.Add("Achse " & CStr(i + 1))
            End If
        Next i
        ' An empty axis list still yields one entry, "Achse 1", selected, so the combobox is never
        ' empty.
        If cmb.Items.Length = 0 Then
            cmb.Add("Achse 1")
            SelectedIndex = 0
        End If
        cmb.SelectedIndex = SelectedIndex
        cmb.Tag = True
        ' If the restored index was out of range and left no selection, the first entry is chosen.
        If cmb.SelectedIndex = -1 Then cmb.SelectedIndex = 0
    End Sub


    ''' <returns>true wenn ok, false wenn abgebrochen</returns>
    Public Shared Function Achsabsteckung_Maße_abfragen(ByRef Achsabsteckung_Achse_Maß_A As Double, ByRef Achsabsteckung_Achse_Maß_E As Double, ByVal Strecke_gerechnet As Double) As Boolean
        ' Control and overlay are kept in shared fields so the key handlers below can forward key
        ' events to the control. The return value stays False unless OK was pressed, including
        ' when an exception is caught. The two ByRef dimensions change only on OK.
        _Achsabsteckung_Maße_Control = New ctrlAchsabsteckung_Maße(Achsabsteckung_Achse_Maß_A, Achsabsteckung_Achse_Maß_E, Strecke_gerechnet)
        _Achsabsteckung_Maße_Overlayform = New MideVo_Controls.NorbeTia_OverlayForm()
        _Achsabsteckung_Maße_Control.Location = zentrierte_Location_für_Control(_Achsabsteckung_Maße_Control, Nothing)
        _Achsabsteckung_Maße_Overlayform.FormBorderStyle = FormBorderStyle.None
        _Achsabsteckung_Maße_Overlayform.Controls.Add(_Achsabsteckung_Maße_Control)
        _Achsabsteckung_Maße_Overlayform.Show()
        _Achsabsteckung_Maße_Control.Start()
        Try
            Do : Threading.Thread.Sleep(UserControls_Update_Intervall_ms) : Application.DoEvents()
            Loop While _Achsabsteckung_Maße_Control.DialogResult = Windows.Forms.DialogResult.None
            If _Achsabsteckung_Maße_Control.DialogResult = Windows.Forms.DialogResult.OK Then
                Achsabsteckung_Maße_abfragen = True
                Achsabsteckung_Achse_Maß_A = _Achsabsteckung_Maße_Control.Anlegemaß
                Achsabsteckung_Achse_Maß_E = _Achsabsteckung_Maße_Control.Endmaß
            Else
                Achsabsteckung_Maße_abfragen = False
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Abfrage der Zusatzinformationen zur Achse!")
        End Try
        _Achsabsteckung_Maße_Overlayform.Close()
        _Achsabsteckung_Maße_Overlayform.Dispose()
        Application.DoEvents()
    End Function

    ''' <summary>
    ''' Forwards key presses on the overlay form or the control to the control's own handler, so
    ''' keyboard input reaches the dimension fields whichever of the two has focus.
    ''' </summary>
    Private Shared Sub _Achsabsteckung_Maße_Overlayform_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _Achsabsteckung_Maße_Overlayform.KeyDown, _Achsabsteckung_Maße_Control.KeyDown
        _Achsabsteckung_Maße_Control.ctrl_KeyDown(sender, e)
    End Sub

    Private Shared Sub _Achsabsteckung_Maße_Overlayform_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _Achsabsteckung_Maße_Overlayform.KeyPress, _Achsabsteckung_Maße_Control.KeyPress
        _Achsabsteckung_Maße_Control.ctrl_KeyPress(sender, e)
    End Sub

    ''' <summary>
    ''' Cleans a point number entry only when it contains a dot. It trims the text and removes one
    ''' trailing dot, so "12." becomes "12". Text that is only a single character after trimming,
    ''' which then can only be ".", is cleared.
    ''' </summary>
    Public Shared Sub Punktnummerneingabe_prüfen_und_korrigieren(ByRef txtPNR_N As ItemTextBox_MideVo)
        Try
            If Not txtPNR_N.Text Is Nothing AndAlso txtPNR_N.Text.Contains(".") Then
                txtPNR_N.Text = txtPNR_N.Text.Trim
                If txtPNR_N.Text.Length > 1 Then
                    If txtPNR_N.Text.EndsWith(".") Then
                        txtPNR_N.Text = txtPNR_N.Text.Substring(0, txtPNR_N.Text.Length - 1)
                    End If
                Else
                    txtPNR_N.Text = String.Empty
                End If
            End If
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub

    ''' <summary>
    ''' Draws the level with a black outer circle and no background fill.
    ''' </summary>
    Public Shared Sub Libelle_zeichnen(ByRef img As sd.Image, Optional ByVal CrossIncline As Double = Double.NaN, Optional ByVal LengthIncline As Double = Double.NaN, Optional ByVal Blase As Bitmap = Nothing, Optional ByVal mit_Transparenzen As Boolean = True, Optional ByVal Breite_innererKreis As Integer = 2, Optional ByVal Breite_äußererKreis As Integer = 2)
        Libelle_zeichnen(img, Color.Black, Color.Empty, CrossIncline, LengthIncline, Blase, mit_Transparenzen, Breite_innererKreis, Breite_äußererKreis)
    End Sub

    ''' <summary>
    ''' Draws a circular level on white into img: an optional filled background, an outer circle, a
    ''' circle of half that diameter, a crosshair and, when both inclinations are given, the bubble.
    ''' The bubble is shifted from the center in proportion to the inclinations. It is kept inside
    ''' the outer circle's square and inside the image edges.
    ''' </summary>
    Public Shared Sub Libelle_zeichnen(ByRef img As sd.Image, ByVal Farbe_äußererKreis As Color, ByVal Farbe_Hintergrund As Color, Optional ByVal CrossIncline As Double = Double.NaN, Optional ByVal LengthIncline As Double = Double.NaN, Optional ByVal Blase As Bitmap = Nothing, Optional ByVal mit_Transparenzen As Boolean = True, Optional ByVal Breite_innererKreis As Integer = 2, Optional ByVal Breite_äußererKreis As Integer = 2)
        Using _g As Graphics = Graphics.FromImage(img)
            ' Clears the current graphics buffer.
            _g.Clear(Color.White)
            ' D is the shorter image side minus 4, so the circle has a 2-pixel margin.
            Dim D As Integer = (If(img.Width > img.Height, img.Height, img.Width)) - 4
            Dim Wirkdurchmesser_m As Double

            Dim cX As Integer = CInt(img.Width / 2)
            Dim cY As Integer = CInt(img.Height / 2)

            ' Scale in inclination units per pixel: the full diameter D stands for 0.2. Example: D
            ' = 80 gives 0.0025 per pixel, so a cross inclination of 0.05 moves the bubble 20
            ' pixels left of center.
            Wirkdurchmesser_m = 0.2 / D

            If Not Farbe_Hintergrund.Equals(Color.Empty) Then Resco.Drawing.CircleDraw.FillAliasedCircle(_g, New Point(cX, cY), CInt(D / 2), Farbe_Hintergrund, Color.White, Rectangle.Empty)

            ' 2. äußerer Kreis
            Resco.Drawing.CircleDraw.DrawAliasedCircle(_g, New Point(cX, cY), CInt(D / 2), Breite_äußererKreis, Farbe_äußererKreis, Color.White, Rectangle.Empty)

            ' 3. innerer Kreis
            Resco.Drawing.CircleDraw.DrawAliasedCircle(_g, New Point(cX, cY), CInt(D / 4), Breite_innererKreis, Color.Black, Color.White, Rectangle.Empty)

            ' 4. Fadenkreuz
            Using p As New Pen(Color.Black, 1.0F)
                _g.DrawLine(p, CInt(cX - D / 2), cY, CInt(cX + D / 2), cY)
                _g.DrawLine(p, cX, CInt(cY - D / 2), cX, CInt(cY + D / 2))
            End Using

            ' 5. Kreis und Neigung
            If Not Double.IsNaN(CrossIncline) AndAlso Not Double.IsNaN(LengthIncline) Then
                Dim _r As Integer = CInt(D / 8)
                ' The cross inclination is negated, so positive values move the bubble left;
                ' positive length inclination moves it down.
                Dim cX_Offset As Integer = CInt(CrossIncline / Wirkdurchmesser_m * -1 + cX)
                Dim cy_Offset As Integer = CInt(LengthIncline / Wirkdurchmesser_m + cY)
                Dim stdColor As Color = Color.Red
                If cX_Offset > cX + D / 2 Then
                    cX_Offset = CInt(cX + D / 2)
                ElseIf cX_Offset < cX - D / 2 Then
                    cX_Offset = CInt(cX - D / 2)
                End If
                If cy_Offset > cY + D / 2 Then
                    cy_Offset = CInt(cY + D / 2)
                ElseIf cy_Offset < cY - D / 2 Then
                    cy_Offset = CInt(cY - D / 2)
                End If

                ' A second clamp keeps the bubble's radius _r = D/8 inside the image.
                If cX_Offset < _r Then
                    cX_Offset = _r
                ElseIf cX_Offset > img.Width - _r Then
                    cX_Offset = img.Width - _r
                End If
                If cy_Offset < _r Then
                    cy_Offset = _r
                ElseIf cy_Offset > img.Height - _r Then
                    cy_Offset = img.Height - _r
                End If

                If Blase Is Nothing Then ' Keine Blase; Verschiebung des äußeren Kreises
                    ' Without a bubble image a filled disc is drawn. It is green when both offsets
                    ' are less than D/5 from center, otherwise red. Example: D = 80 gives a limit
                    ' of 16, so a 20-pixel offset draws red.
                    Dim check As Integer = CInt(D / 5)
                    If Math.Abs(cX_Offset - cX) < check AndAlso Math.Abs(cy_Offset - cY) < check Then stdColor = Color.Green
                    Resco.Drawing.CircleDraw.FillAliasedCircle(_g, New Point(cX_Offset, cy_Offset), _r, stdColor, Color.White, Rectangle.Empty)
                Else ' Blase -> Kreis bleibt in der Mitte
                    Using _ia As New Imaging.ImageAttributes
                        ' White in the bubble image is made transparent, so only its non-white
                        ' pixels cover the level.
                        _ia.SetColorKey(Color.White, Color.White)

                        _g.DrawImage(Blase, _
                                     New sd.Rectangle(CInt(cX_Offset - Blase.Width / 2), CInt(cy_Offset - Blase.Height / 2), Blase.Width, Blase.Height), _
                                     0, 0, Blase.Width, Blase.Height, GraphicsUnit.Pixel, _ia)
                    End Using
                End If
            End If
        End Using
    End Sub

#End Region


#Region "BACKUP"


    ''' <summary>
    ''' Returns whether the backup folder from the INI file exists; any exception counts as missing.
    ''' If it is missing, the user is told to insert the storage medium.
    ''' </summary>
    Private Shared Function BACKUP_Zugriff_auf_Sicherungsordner_prüfen() As Boolean
        Dim Sicherungslaufwerk As String = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Sicherung_Verzeichnis)
        Dim Zugriff As Boolean = False
        Try
            Zugriff = System.IO.Directory.Exists(Sicherungslaufwerk)
        Catch ex As Exception
        End Try
        If Not Zugriff Then Messagebox_mit_Standardbuttons_anzeigen("Fehler beim Sichern des Projektes:" & Environment.NewLine & Environment.NewLine & _
                                                          "Das eingestellte Sicherungslaufwerk '" & Sicherungslaufwerk & "' wurde nicht gefunden." & Environment.NewLine & Environment.NewLine & _
                                                          "Bitte legen Sie das entsprechende Speichermedium wieder ein.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxIcon.None, CType(-1, System.Windows.Forms.MessageBoxDefaultButton))
        Return Zugriff
    End Function

    ''' <summary>
    ''' Copies the project's working database into the backup folder when backup is switched on.
    ''' Without erzwingen, it copies only when the configured interval in minutes has passed since
    ''' the last backup. It skips while a database transaction is active, because copying then could
    ''' catch an unfinished state. Either DB or Projektname must be given; with DB, the name comes
    ''' from its file name.
    ''' </summary>
    Public Shared Sub BACKUP_Projekt_sichern(Optional ByVal Projektname As String = "", Optional ByVal erzwingen As Boolean = False, Optional ByVal DB As SQL_Datenbank = Nothing)
        ' The on/off switch is read from the INI file once and then cached for all later calls.
        If _Sicherung_Aktiv Is Nothing Then _Sicherung_Aktiv = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Sicherung_Aktiv)
        If _Sicherung_Aktiv <> "1" Then
            ' Die automatische Sicherungsfunktionalität ist ausgestellt.
            Exit Sub
        ElseIf DB Is Nothing AndAlso Projektname = String.Empty Then
            ' Schlechte Übergabe beim Aufruf.
            Exit Sub
        End If
        If Not erzwingen Then
            'wenn seit letztem Sichern noch nicht als Sicherungsintervall eingestellte nZeit vergangen ist, dann raus.
            If _Sicherung_ZeitStempel = 0 Then _Sicherung_ZeitStempel = Now.Ticks : Exit Sub
            Dim _TimeSpan As New TimeSpan(Now.Ticks - _Sicherung_ZeitStempel)
            If Not (_TimeSpan.TotalMinutes >= Convert.ToDouble(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Sicherung_Intervall))) Then Exit Sub
        End If

        If Not DB Is Nothing Then
            If Not DB.SQL_DB_Zugriff Is Nothing AndAlso DB.SQL_DB_Zugriff.Transaction_Aktiv Then
                Exit Sub
            End If
            Projektname = System.IO.Path.GetFileNameWithoutExtension(DB.SQL_Dateiname)
        End If

        ' Fehler beim Zugriff....
        If Not BACKUP_Zugriff_auf_Sicherungsordner_prüfen() Then
            Exit Sub
        End If

        ' alle Fehler haben wir geprüft.... los geht's
        Dim Fehler_aufgetreten As Boolean = False
        Try
            ' The stamp is reset before copying, so a failed copy also waits a full interval
            ' before the next attempt.
            _Sicherung_ZeitStempel = Now.Ticks
            Dim SichePfad_gesamt As String = BACKUP_Verzeichnis_NorbeTia()
            If System.IO.File.Exists(Datenbank_Temporär_Pfad) Then
                System.IO.File.Copy(Datenbank_Temporär_Pfad, System.IO.Path.Combine(SichePfad_gesamt, Projektname & ".db"), True)
                ' The flag is set only after a successful copy and triggers removal of the
                ' temporary working copy from the backup folder. Example: "Bau1" becomes
                ' "Bau1.db", and "Bau1" plus TempDateiendung is deleted there.
                Fehler_aufgetreten = True
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Sichern des Projektes:")
        End Try
        If Fehler_aufgetreten Then
            Try
                If Not Projektname.EndsWith(".db") Then Projektname &= ".db"
                If Not Projektname.EndsWith(Globale_Objekte.TempDateiendung) Then
                    Dim DBAbmeldeName As String = System.IO.Path.GetFileNameWithoutExtension(Projektname) & Globale_Objekte.TempDateiendung
                    Dim AbmeldeDBPfad As String = System.IO.Path.Combine(BACKUP_Verzeichnis_NorbeTia(), DBAbmeldeName)
                    If System.IO.File.Exists(AbmeldeDBPfad) Then
                        System.IO.File.Delete(AbmeldeDBPfad)
                    End If
                End If
            Catch ex As Exception
                Fehler_Log_Datei_schreiben(ex, "Fehler beim Löschen der gesicherten Arbeitsdatei!", False)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Deletes the project's .db file and its temp-extension file from the backup folder, ignoring
    ''' errors on either delete. It then copies the project database from DatenPfad into the recycle
    ''' folder, overwriting any earlier copy. Nothing happens when backup is switched off or the
    ''' backup folder is missing.
    ''' </summary>
    Public Shared Sub BACKUP_Projekt_löschen(ByVal Projektname As String)
        If _Sicherung_Aktiv Is Nothing Then _Sicherung_Aktiv = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Sicherung_Aktiv)
        If _Sicherung_Aktiv <> "1" Then
            ' Die automatische Sicherungsfunktionalität ist ausgestellt.
            Exit Sub
        End If
        If Not BACKUP_Zugriff_auf_Sicherungsordner_prüfen() Then
            Exit Sub
        End If
        Dim SichePfad_gesamt As String = BACKUP_Verzeichnis_NorbeTia()
        Dim SichePfad_Papierkorb As String = BACKUP_Verzeichnis_Papierkorb()
        Dim SicherPfadDB_Projekt As String = System.IO.Path.Combine(SichePfad_gesamt, Projektname & ".db")
        Dim SicherPfadDB_Projekt_Tmp As String = System.IO.Path.Combine(SichePfad_gesamt, Projektname & Globale_Objekte.TempDateiendung)

        Try     ' Lösche die Projektdatenbank im Sicherungsverzeichnis
            If System.IO.File.Exists(SicherPfadDB_Projekt) Then
                System.IO.File.Delete(SicherPfadDB_Projekt)
            End If
        Catch
        End Try
        Try     ' Lösche die Projektarbeitsdatenbank im Sicherungsverzeichnis
            If System.IO.File.Exists(SicherPfadDB_Projekt_Tmp) Then
                System.IO.File.Delete(SicherPfadDB_Projekt_Tmp)
            End If
        Catch
        End Try

        ' Sichere das Projekt in den Papierkorb.
        Dim Papierkorb_DB As String = System.IO.Path.Combine(SichePfad_Papierkorb, Projektname & ".db")
        Try
            System.IO.File.Copy(System.IO.Path.Combine(DatenPfad, Projektname & ".db"), Papierkorb_DB, True)
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Sichern des zu löschenden Projektes:")
        End Try
    End Sub

#End Region ' BACKUP

End Class
