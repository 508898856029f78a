' Subclasses of Resco, OpenNETCF and Windows Forms controls are grouped here and add touch-device
' behaviour. An image button turns a long press into a "Rechtsklick" event and swaps its gradient
' colours on focus. A hand-drawn gauge shows one or two battery levels. A text box opens an
' on-screen keyboard and filters numeric typing, and a form turns a Left+Right chord into Escape
' on one device type. On the button, OnMouseDown polls in a loop that only OnMouseUp or the
' elapsed hold time can end, through a flag both methods share; the other controls keep only
' per-instance state.
Imports Resco.Controls.MessageBox
Imports Resco.Tools
Imports NorbeTia.Formeln
Imports NorbeTia.Basis
Imports NorbeTia.GPS
Imports NorbeTia.Platforminfo
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Tachymeter
Imports Resco.Input
Imports System.ComponentModel
Imports Resco.Controls.CommonControls

Public NotInheritable Class MideVo_Controls

    Public Class ImageButton_MideVo
        Inherits Resco.Controls.OutlookControls.ImageButton

        ''' <summary>
        ''' Hold time in milliseconds that OnMouseDown compares against its Stopwatch; a press held
        ''' at least this long counts as a right click.
        ''' </summary>
        Public Const Rechtsklick_Klickdauer As Integer = 750
        ''' <summary>
        ''' Raised at most once per press, after the focus colours have been reset through the
        ''' LostFocus handler.
        ''' </summary>
        Public Event Rechtsklick(ByVal sender As ImageButton_MideVo)

        ''' <summary>
        ''' Values are only stored through Image_aus_Enum; nothing in this class maps them to actual
        ''' images, and nicht_festgelegt (0) is the default.
        ''' </summary>
        Public Enum Image_Enum As Byte
            nicht_festgelegt = 0
            Hinzufügen = 1
            Löschen = 2
            Haken = 3
            Schließen = 4
            Erster = 5
            Weiter = 6
            Zurück = 7
            Letzter = 8
            Ordner = 9
            Info = 10
            Bearbeiten = 11
        End Enum

        ''' <summary>
        ''' Captured lazily on the first GotFocus and Nothing until then, so LostFocus only restores
        ''' colours once a focus has happened.
        ''' </summary>
        Private _GradientColorsNormal As Resco.Controls.OutlookControls.GradientColor
        ''' <summary>
        ''' Starts as a fresh GradientColor so GotFocus always has a non-Nothing value to assign,
        ''' even if the property was never set.
        ''' </summary>
        Private _GradientColorsFocused As New Resco.Controls.OutlookControls.GradientColor
        Private _Rechtsklick_möglich As Boolean
        Private _Image_aus_Enum As Image_Enum = Image_Enum.nicht_festgelegt
        ''' <summary>
        ''' Shared between the polling loop in OnMouseDown and OnMouseUp; True ends the loop, either
        ''' because the finger was lifted or because the event has already fired.
        ''' </summary>
        Private _Cancel_MouseDown As Boolean = False


        Public Property GradientColorsFocused() As Resco.Controls.OutlookControls.GradientColor

            Get
                Return _GradientColorsFocused
            End Get

            Set(ByVal value As Resco.Controls.OutlookControls.GradientColor)
                _GradientColorsFocused = value
            End Set

        End Property

        ''' <summary>
        ''' The normal colours are saved only on the first focus, so GradientColors assigned later
        ''' while unfocused are overwritten by that first snapshot on the next LostFocus.
        ''' </summary>
        Private Sub ImageButton_GeoInt_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.GotFocus
            If _GradientColorsNormal Is Nothing Then
                _GradientColorsNormal = Me.GradientColors
            End If
            Me.GradientColors = GradientColorsFocused
        End Sub

        ''' <summary>
        ''' Also called directly by the long-press path in OnMouseDown with a Nothing EventArgs, to
        ''' put the button back into its unfocused look before Rechtsklick is raised.
        ''' </summary>
        Private Sub ImageButton_GeoInt_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LostFocus
            If Not _GradientColorsNormal Is Nothing Then
                Me.GradientColors = _GradientColorsNormal
            End If

            Dim alter_Buttontyp As Resco.Controls.OutlookControls.ImageButton.ButtonType
            alter_Buttontyp = Me.ButtonStyle
            ' The original style is restored right after, so the only lasting change of this
            ' sequence is Checked = False.
            Me.ButtonStyle = Resco.Controls.OutlookControls.ImageButton.ButtonType.Flat
            'So wird verhindert, dass der Button checked bleibt.
            Me.Checked = False
            Me.ButtonStyle = alter_Buttontyp
        End Sub

        Public Property Rechtsklick_möglich() As Boolean

            Get
                Return _Rechtsklick_möglich
            End Get

            Set(ByVal value As Boolean)
                _Rechtsklick_möglich = value
            End Set

        End Property

        ''' <summary>
        ''' The base handler runs first, so a normal press is processed regardless of the long-press
        ''' setting. With long press enabled, the UI thread then polls every 20 ms; DoEvents lets
        ''' the MouseUp message arrive and set the cancel flag. Example: released after 300 ms, the
        ''' loop ends without an event; held 800 ms, the colours are reset, Rechtsklick fires and
        ''' the loop ends.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)

            MyBase.OnMouseDown(e)
            If Not _Rechtsklick_möglich Then
                Exit Sub
            End If

            ' A previous press leaves the flag True, so it must be cleared or the loop would end
            ' after its first pass.
            _Cancel_MouseDown = False

            Dim Klickdauer As New Stopwatch

            Klickdauer.Start()

            Do
                Application.DoEvents()
                System.Threading.Thread.Sleep(20)
                If Klickdauer.ElapsedMilliseconds >= Rechtsklick_Klickdauer Then
                    ' A release handled during the last DoEvents still wins over the long press,
                    ' so lifting the finger right at the threshold does not fire the event.
                    If _Cancel_MouseDown Then
                        Exit Sub
                    End If
                    ImageButton_GeoInt_LostFocus(Me, Nothing)

                    If _Cancel_MouseDown Then
                        Exit Sub
                    End If
                    RaiseEvent Rechtsklick(Me)
                    ' Ending the loop here ensures Rechtsklick fires only once even if the finger
                    ' stays down.
                    _Cancel_MouseDown = True
                End If
            Loop Until _Cancel_MouseDown

            Klickdauer.Stop()

        End Sub

        ''' <summary>
        ''' The flag is set before the base handler runs, so the loop waiting in OnMouseDown sees
        ''' the release first; when long press is off the flag is left untouched.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            If _Rechtsklick_möglich Then
                _Cancel_MouseDown = True
                'Damit er den _Cancel_MouseDown Wert sofort bekommt.
                Application.DoEvents()
            End If
            MyBase.OnMouseUp(e)
        End Sub

        Public Property Image_aus_Enum() As Image_Enum
            Get
                Return _Image_aus_Enum
            End Get
            Set(ByVal value As Image_Enum)
                _Image_aus_Enum = value
            End Set
        End Property


    End Class

    Public NotInheritable Class ProgressBar_MideVo
        Inherits Resco.Controls.ProgressBar.ProgressBar

    End Class

    Public NotInheritable Class AdvancedList_MideVo
        Inherits Resco.Controls.AdvancedList.AdvancedList

        ''' <summary>
        ''' Keys are forwarded only while the list still has a parent; a NullReferenceException is
        ''' swallowed only if the parent is gone by the time it is caught, and any other exception
        ''' is rethrown unchanged by the bare Throw.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                If Not Me.Parent Is Nothing Then
                    MyBase.OnKeyDown(e)
                End If
            Catch ex As Exception
                If TypeOf (ex) Is NullReferenceException AndAlso Me.Parent Is Nothing Then
                    'Ignore: Tritt wahrscheinlich beim Schließen des Formulars auf. Parent von AdvancedList wird gelöscht, wenn gerade das Modul verlassen wird, und die Tastatur noch gedrückt wird.
                    Exit Sub
                Else
                    Throw
                End If
            End Try
        End Sub

        Public Sub New()

        End Sub

    End Class

    Public NotInheritable Class BatteryLife_Prozent_MideVo
        Inherits OpenNETCF.Windows.Forms.BatteryLife

        Private _BackColor As Color = Color.WhiteSmoke
        Private _Füllstand_in_Prozent As Byte = 0
        Private _Symbol_falls_geladen_wird_anzeigen As Boolean = True
        Private _Füllstand_konnte_nicht_ermittelt_werden As Boolean = False

        Public ReadOnly Property Füllstand_konnte_nicht_ermittelt_werden() As Boolean
            Get
                Return _Füllstand_konnte_nicht_ermittelt_werden
            End Get
        End Property

        ''' <summary>
        ''' Stores the values as given, without the 100 % cap that the dual gauge applies.
        ''' </summary>
        Public Sub Initialisieren(ByVal BackColor As Color, ByVal Füllstand_in_Prozent As Byte, Optional ByVal Symbol_falls_geladen_wird_anzeigen As Boolean = True)
            _BackColor = BackColor
            _Füllstand_in_Prozent = Füllstand_in_Prozent
            _Symbol_falls_geladen_wird_anzeigen = Symbol_falls_geladen_wird_anzeigen
        End Sub

    End Class

    ''' <summary>
    ''' Gauge painted entirely in OnPaint from values set by Initialisieren; Initialisieren only
    ''' stores them, so the control shows new values on its next repaint.
    ''' </summary>
    Public NotInheritable Class BatteryLife_Dual_MideVo
        Inherits Control


        Private _BackColor As Color = Color.Silver
        Private _Füllstand1_in_Prozent As Byte
        Private _Füllstand2_in_Prozent As Byte
        Private _beide_Füllstände_anzeigen As Boolean
        ''' <summary>
        ''' Nothing and empty strings are both treated as absent when OnPaint builds the info line.
        ''' </summary>
        Private _Restdauer As String = Nothing
        Private _Uhrzeit As String = Nothing
        Private _Batterie1_aktiv As Boolean
        Private _Batterie2_aktiv As Boolean

        ''' <summary>
        ''' Each level is capped at 100, so 130 becomes 100; being Byte, levels cannot be negative.
        ''' </summary>
        Public Sub Initialisieren(ByVal BackColor As Color, ByVal Füllstand1_in_Prozent As Byte, ByVal Füllstand2_in_Prozent As Byte, Optional ByVal beide_Füllstände_anzeigen As Boolean = True, Optional ByVal Restdauer As String = "", Optional ByVal Uhrzeit As String = "", Optional ByVal Batterie1_aktiv As Boolean = False, Optional ByVal Batterie2_aktiv As Boolean = False)
            _BackColor = BackColor
            '1. Batterie
            _Füllstand1_in_Prozent = If(Füllstand1_in_Prozent <= 100, Füllstand1_in_Prozent, 100)
            '2. Batterie
            _Füllstand2_in_Prozent = If(Füllstand2_in_Prozent <= 100, Füllstand2_in_Prozent, 100)
            _beide_Füllstände_anzeigen = beide_Füllstände_anzeigen
            _Restdauer = Restdauer
            _Uhrzeit = Uhrzeit
            _Batterie1_aktiv = Batterie1_aktiv
            _Batterie2_aktiv = Batterie2_aktiv
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

            ' In the designer only the base painting runs, so none of the drawing code depends on
            ' runtime objects there.
            If Not Site Is Nothing AndAlso Site.DesignMode Then
                MyBase.OnPaint(e)
                Exit Sub
            End If

            Dim g As Graphics = e.Graphics
                Graphics_HighQuality_Einstellungen_setzen(g, False)

                g.Clear(_BackColor)
                ' Width in pixels of the battery head on the right; it is subtracted from the
                ' frame and bar widths.
                Dim Kopfdicke As Integer = 6
                Using p As New Pen(Color.Black, 2)
                    Using b As New SolidBrush(Color.Black)

                        'Berechnung der Rechtecksgröße
                        Dim r As Rectangle = Me.ClientRectangle
                        'Beschriftung
                        Dim Beschriftung1 As String = "L"
                        Dim Beschriftung2 As String = "R"
                        ' The default labels "L" and "R" are replaced only when the GPS_Antenne
                        ' object exists.
                        If Not GPS_Antenne Is Nothing Then
                            'Überschreiben, falls benutzerdefiniert...
                            Beschriftung1 = GPS_Antenne.AkkuBeschriftung1
                            Beschriftung2 = GPS_Antenne.AkkuBeschriftung2
                        End If
                        ' Base size 7 pt, multiplied by Skalierungsfaktor_Y and
                        ' Skalierung_DPI_Faktor only when Font_Scaling is on.
                        Using font As New Font("Tahoma", CSng(If(Font_Scaling, 7 * Skalierungsfaktor_Y * Skalierung_DPI_Faktor, 7)), FontStyle.Regular)

                            Dim gr_Beschriftung1 As SizeF
                            Dim gr_Beschriftung2 As SizeF
                            Dim gr_User_Info As SizeF
                            If _beide_Füllstände_anzeigen Then
                                'Breite der Größeren Beschriftung bestimmen, um Rechteckgröße festzulegen.
                                gr_Beschriftung1 = g.MeasureString(Beschriftung1, font)
                                gr_Beschriftung2 = g.MeasureString(Beschriftung2, font)
                                ' Shifts the gauge right by the wider label plus 1 px; because
                                ' ClientRectangle starts at X = 0, subtracting r.X from Width
                                ' keeps the right edge. Example: width 100, labels 8.4 and 9.1
                                ' wide, so r.X becomes 10 (10.1 rounded to Integer) and Width 90.
                                r.X += (1 + If(gr_Beschriftung1.Width > gr_Beschriftung2.Width, gr_Beschriftung1.Width, gr_Beschriftung2.Width))
                                r.Width -= r.X
                            End If

                            ' Restdauer and Uhrzeit are joined with no separator; if both are
                            ' empty no info line is reserved.
                            Dim User_Info As String = ""
                            If Not _Restdauer Is Nothing Then
                                User_Info = _Restdauer
                            End If
                            If Not _Uhrzeit Is Nothing Then
                                User_Info += _Uhrzeit
                            End If
                            If User_Info <> "" Then
                                gr_User_Info = g.MeasureString(User_Info, font)
                                ' Pushes the gauge down by the text height, for example 12.6
                                ' rounds to r.Y = 13, and shrinks Height by the same amount since
                                ' r.Y started at 0.
                                r.Y += gr_User_Info.Height
                                r.Height -= r.Y
                            End If

                            'Zeichnen
                            'Beschriftung
                            If _beide_Füllstände_anzeigen Then
                                ' Labels are centred on the upper and lower halves of the gauge,
                                ' at one quarter and three quarters of its height.
                                g.DrawString(Beschriftung1, font, b, 0, r.Y + r.Height / 4 - gr_Beschriftung1.Height / 2)
                                g.DrawString(Beschriftung2, font, b, 0, r.Y + r.Height / 4 * 3 - gr_Beschriftung2.Height / 2)
                            End If
                            If User_Info <> "" Then
                                ' (r.X + r.Width) / 2 is the middle of the whole control, since
                                ' r.X began at 0; for a width of 100 the text is centred on 50,
                                ' shifted 2 px left.
                                g.DrawString(User_Info, font, b, r.X / 2 + r.Width / 2 - gr_User_Info.Width / 2 - 2, 0)
                            End If
                            'Rahmen der Batterie
                            p.Color = Color.Black
                            ' The frame stops before the head, and Height - 2 keeps the 2 px pen
                            ' inside the client area.
                            g.DrawRectangle(p, r.X, r.Y, r.Width - Kopfdicke, r.Height - 2)
                            'Kopf der Batterie
                            b.Color = Color.Black
                            ' The head is half the gauge height, centred vertically.
                            g.FillRectangle(b, CSng(r.X + r.Width - Kopfdicke), CSng(r.Y + r.Height / 2 - r.Height / 4), CSng(Kopfdicke), CSng(r.Height / 2))
                            'Füllung
                            '1. Batterie
                            b.Color = Color.White
                            ' White background for the bars; it covers the interior inside the
                            ' frame.
                            g.FillRectangle(b, r.X + 2, r.Y + 2, r.Width - Kopfdicke - 2, r.Height - 5)
                            '1. Trennung
                            If _beide_Füllstände_anzeigen Then
                                Using p2 As New Pen(Color.Black, 1)
                                    ' The divider runs across the full width, including the head
                                    ' area.
                                    g.DrawLine(p2, CSng(r.X), CSng(r.Y + r.Height / 2), CSng(r.Width + r.X), CSng(r.Y + r.Height / 2))
                                End Using
                            End If
                            Dim Anzahl_der_Füllstände As Integer = If(_beide_Füllstände_anzeigen, 2, 1)
                            ' One gradient object is reused for both bars; its colours are
                            ' reassigned on every pass, so no colour carries over.
                            Dim farbverlauf As New Resco.Drawing.GradientColor(Resco.Drawing.FillDirection.Vertical)
                            For i = 0 To Anzahl_der_Füllstände - 1

                                Dim Füllstand As Byte = If(i = 0, _Füllstand1_in_Prozent, _Füllstand2_in_Prozent)

                                'Breite des Füll.-Balkens mit 1px Abstand;
                                Dim b_Balken As Integer = (r.Width - Kopfdicke) * (Füllstand / 100) - 2 / Skalierungsfaktor_X
                                ' 50 % and above is green, 30 to 49 % yellow, and below 30 % red.
                                If Füllstand >= 50 Then
                                    farbverlauf.StartColor = Color.LightGreen
                                    farbverlauf.EndColor = Color.LimeGreen
                                ElseIf Füllstand >= 30 Then
                                    farbverlauf.StartColor = Color.Yellow
                                    farbverlauf.EndColor = Color.Goldenrod
                                Else
                                    farbverlauf.StartColor = Color.LightPink
                                    farbverlauf.EndColor = Color.Red
                                End If
                                If b_Balken > 0 Then
                                    If Not _beide_Füllstände_anzeigen Then
                                        Resco.Drawing.GraphicsEx.DrawGradient(e.Graphics, farbverlauf, New Rectangle(r.X + 1, r.Y + 1, b_Balken, r.Height - 3))
                                    ElseIf i = 0 Then
                                        ' Upper bar fills the top half; the lower bar below starts
                                        ' just past the divider and is 3 px shorter, staying off
                                        ' the bottom frame line.
                                        Resco.Drawing.GraphicsEx.DrawGradient(e.Graphics, farbverlauf, New Rectangle(r.X + 1, r.Y + 1, b_Balken, r.Height / 2 - 1))
                                    Else
                                        Resco.Drawing.GraphicsEx.DrawGradient(e.Graphics, farbverlauf, New Rectangle(r.X + 1, r.Y + r.Height / 2 + 1, b_Balken, r.Height / 2 - 1 - 3))
                                    End If
                                End If
                                b.Color = Color.Black
                                Dim s As String
                                ' A zero level shows "?" when the other level is also zero,
                                ' otherwise "0%". Example: dual levels 0 and 80 give "0%" above
                                ' and "80%" below. In single mode a zero level with the default
                                ' zero second level also shows "?".
                                If (_beide_Füllstände_anzeigen AndAlso _Füllstand1_in_Prozent = 0 AndAlso _Füllstand2_in_Prozent = 0) Then
                                    '2 Akkus & keiner verbunden
                                    s = "?"
                                ElseIf i = 0 AndAlso _Füllstand1_in_Prozent = 0 Then
                                    '2 Akkus & Akku 1 nicht verbunden
                                    If _Füllstand2_in_Prozent = 0 Then
                                        s = "?"
                                    Else
                                        s = "0%"
                                    End If
                                ElseIf i = 1 AndAlso _Füllstand2_in_Prozent = 0 Then
                                    '2 Akkus & Akku 2 nicht verbunden
                                    If _Füllstand1_in_Prozent = 0 Then
                                        s = "?"
                                    Else
                                        s = "0%"
                                    End If
                                Else
                                    '2 Akkus & 1 verbunden
                                    s = Füllstand & "%"
                                End If
                                ' " [A]" marks the battery flagged active by Initialisieren.
                                If i = 0 Then
                                    If _Batterie1_aktiv Then
                                        s &= " [A]"
                                    End If
                                Else
                                    If _Batterie2_aktiv Then
                                        s &= " [A]"
                                    End If
                                End If

                                ' Text is centred horizontally in the gauge area and vertically at
                                ' the same height as its bar or label.
                                Dim Größe As SizeF = g.MeasureString(s, font)
                                If Not _beide_Füllstände_anzeigen Then
                                    g.DrawString(s, font, b, CType(r.X + r.Width / 2 - Größe.Width / 2 - 2, Single), CType(r.Y + r.Height / 2 - Größe.Height / 2, Single))
                                ElseIf i = 0 Then
                                    g.DrawString(s, font, b, CType(r.X + r.Width / 2 - Größe.Width / 2 - 2, Single), CType(r.Y + r.Height / 4 - Größe.Height / 2, Single))
                                Else
                                    g.DrawString(s, font, b, CType(r.X + r.Width / 2 - Größe.Width / 2 - 2, Single), CType(r.Y + r.Height / 4 * 3 - Größe.Height / 2, Single))
                                End If

                            Next

                        End Using
                    End Using
                End Using
        End Sub
    End Class

    'Jede Textbox, die ich genauer definiert habe, um die Felder von den Feldbeschreibungen unterscheiden zu können.
    <CLSCompliant(False)> Public NotInheritable Class Textbox_MideVo
        Inherits TouchTextBox

        Private _Beschreibung_OnScreen_Tastatur As String = ""
        Private _ist_numerisch As Boolean = False
        Private _Disto_unterstützt As Boolean = False
        ''' <summary>
        ''' Passed to the on-screen keyboard only when the box is numeric; text mode always passes
        ''' 0.
        ''' </summary>
        Private _DecimalPlaces As Integer = 0
        ''' <summary>
        ''' A non-blank description gets a colon appended unless its trimmed form already ends with
        ''' one. Example: "Höhe" becomes "Höhe:", "Höhe: " stays as is, and a blank value is stored
        ''' unchanged.
        ''' </summary>
        Public Property Beschreibung_OnScreen_Tastatur() As String
            Get
                Return _Beschreibung_OnScreen_Tastatur
            End Get
            Set(ByVal value As String)
                If value.Trim <> "" AndAlso Not value.Trim.EndsWith(":") Then
                    value &= ":"
                End If
                _Beschreibung_OnScreen_Tastatur = value
            End Set
        End Property

        Public Property ist_numerisch() As Boolean
            Get
                Return _ist_numerisch
            End Get
            Set(ByVal value As Boolean)
                _ist_numerisch = value
            End Set
        End Property

        Public Property Disto_unterstützt() As Boolean
            Get
                Return _Disto_unterstützt
            End Get
            Set(ByVal value As Boolean)
                _Disto_unterstützt = value
            End Set
        End Property

        Public Property DecimalPlaces() As Integer
            Get
                Return _DecimalPlaces
            End Get
            Set(ByVal value As Integer)
                _DecimalPlaces = value
            End Set
        End Property

        ''' <summary>
        ''' Scroll Lock opens the keyboard regardless of the INI setting, unlike Click. The parent
        ''' overlay is hidden while it is open, and an exception from the keyboard is swallowed, so
        ''' Text keeps its old value and the overlay is still shown again.
        ''' </summary>
        Private Sub Textbox_GeoInt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_SCROLLLOCK Then
                e.Handled = True
                Dim Eltern_Overlayform As NorbeTia_OverlayForm = Parent_Overlayform(Parent)
                If Not Eltern_Overlayform Is Nothing Then
                    Eltern_Overlayform.Visible = False
                End If
                Try
                    If Not _ist_numerisch Then
                        Text = Bildschirmtastatur_anzeigen(_Beschreibung_OnScreen_Tastatur, Text, False, 0, "{0}", False, False, False, False)
                    Else
                        Text = Bildschirmtastatur_anzeigen(_Beschreibung_OnScreen_Tastatur, Text, True, _DecimalPlaces, "{0}", True, False, False, False)
                    End If
                Catch ex As Exception
                End Try
                If Not Eltern_Overlayform Is Nothing Then
                    Eltern_Overlayform.Visible = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Follows the INI setting: keine does nothing, nur_Textfelder skips numeric boxes, and any
        ''' other value opens the keyboard for both kinds.
        ''' </summary>
        Private Sub Klick() Handles Me.Click
            If INI_Werte.Bildschirmtastatur_anzeigen = INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine Then
                Exit Sub
            End If

            Dim Eltern_Overlayform As NorbeTia_OverlayForm = Parent_Overlayform(Parent)
            If Not Eltern_Overlayform Is Nothing Then
                Eltern_Overlayform.Visible = False
            End If
            Try
                If Not _ist_numerisch Then
                    Text = Bildschirmtastatur_anzeigen(_Beschreibung_OnScreen_Tastatur, Text, False, 0, "{0}", False, False, False, False)
                Else
                    If INI_Werte.Bildschirmtastatur_anzeigen <> INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.nur_Textfelder Then
                        Text = Bildschirmtastatur_anzeigen(_Beschreibung_OnScreen_Tastatur, Text, True, _DecimalPlaces, "{0}", True, False, False, False)
                    End If
                End If
            Catch ex As Exception
            End Try
            If Not Eltern_Overlayform Is Nothing Then
                Eltern_Overlayform.Visible = True
            End If

        End Sub

        ''' <summary>
        ''' Only numeric boxes are filtered: digits pass, a second "." beeps, and a comma is turned
        ''' into a fresh "." keystroke that runs through this filter again. "+" is allowed only into
        ''' empty text, Backspace passes, and every other key is swallowed.
        ''' </summary>
        Private Sub Textbox_GeoInt_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
            If _ist_numerisch Then
                Select Case Char.ToLower(e.KeyChar)
                    Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                        'Sind erlaubt.
                    Case "."
                        If Not Text.Contains(".") Then
                            'OK
                        Else
                            Beep()
                            e.Handled = True
                        End If
                    Case ","
                        e.Handled = True
                        Funktionen.SendKeys(".")
                    Case "-"
                        ' A minus is rejected when the text is non-empty, not entirely selected,
                        ' and either already has a minus or the caret is not at the start.
                        ' Example: "12" with the caret at 0 accepts it, while "12" with the caret
                        ' at 2 beeps.
                        If Not Text = SelectedText AndAlso Text.Length > 0 AndAlso (Text.Contains("-") OrElse SelectionStart <> 0) Then
                            Beep()
                            e.Handled = True
                        End If
                    Case "+"
                        If Not Text.Length > 0 Then
                            'OK
                        Else
                            Beep()
                            e.Handled = True
                        End If
                    Case ChrW(Keys.Back) 'Daher, dass Importieren funktioniert.
                    Case Else
                        e.Handled = True
                End Select
            End If
        End Sub

    End Class

    Public NotInheritable Class CheckBox_MideVo
        Inherits CheckBox

        Private _Paint_NorbeTia As Boolean = True
        Public Property Paint_NorbeTia() As Boolean
            Get
                Return _Paint_NorbeTia
            End Get
            Set(ByVal value As Boolean)
                _Paint_NorbeTia = value
            End Set
        End Property

    End Class

    <CLSCompliant(False)> Public NotInheritable Class CustomKeyboard
        Inherits Resco.Controls.Keyboard.CustomKeyboard

    End Class


    Public Class Form
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Tracks whether Left and Right are currently held, for the Escape chord on the clip-on
        ''' scanner.
        ''' </summary>
        Private _Taste1_gedrückt As Boolean = False
        Private _Taste2_gedrückt As Boolean = False
        ''' <summary>Liste aller geöffneten Formen; Die zuletzt geöffnete steht an letzter Stelle</summary>
        Private Shared Form_Stack As New List(Of Form)

        ''' <summary>
        ''' Forwards straight to the base method; Overloads hides the base signature, so calls made
        ''' through this Form type reach this method.
        ''' </summary>
        Public Overloads Function ShowDialog() As System.Windows.Forms.DialogResult
            Return MyBase.ShowDialog()
        End Function

        ''' <summary>
        ''' DebuggerStepThrough makes the debugger step over this forwarding call to the base Show.
        ''' </summary>
        <DebuggerStepThrough()> Public Overloads Sub Show()
            MyBase.Show()
        End Sub

        <DebuggerStepThrough()> Public Overloads Sub Close()
            MyBase.Close()
        End Sub


        ''' <summary>
        ''' On the clip-on scanner, Left and Right held together send Escape once; both flags are
        ''' cleared right away, so auto-repeat of one held key does not send it again.
        ''' </summary>
        Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            Select Case Platforminfo.Gerätetyp
                Case Platforminfo.mögliche_Gerätetypen.Aufsteckbarer_Scanner
                    If e.KeyCode = Keys.Left Then
                        _Taste1_gedrückt = True
                    ElseIf e.KeyCode = Keys.Right Then
                        _Taste2_gedrückt = True
                    End If
                    If _Taste1_gedrückt AndAlso _Taste2_gedrückt Then
                        _Taste1_gedrückt = False
                        _Taste2_gedrückt = False
                        Funktionen.SendKeys("{ESC}")
                    End If
                Case Else
            End Select
        End Sub

        ''' <summary>
        ''' A release clears its flag, so pressing Left, letting go, and then pressing Right does
        ''' not complete the chord.
        ''' </summary>
        Private Sub Form_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
            Select Case Platforminfo.Gerätetyp
                Case Platforminfo.mögliche_Gerätetypen.Aufsteckbarer_Scanner
                    If e.KeyCode = Keys.Left Then
                        _Taste1_gedrückt = False
                    ElseIf e.KeyCode = Keys.Right Then
                        _Taste2_gedrückt = False
                    End If
                Case Else
            End Select
        End Sub

    End Class

    Public NotInheritable Class NorbeTia_OverlayForm
        Inherits Resco.Controls.MessageBox.OverlayForm

    End Class

    Public NotInheritable Class RichTextBox
        Inherits Resco.Controls.RichTextBox.RichTextBox

    End Class

End Class
