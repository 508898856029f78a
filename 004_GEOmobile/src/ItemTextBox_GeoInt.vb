' Text box DetailView item that draws ampersand-marked shortcut characters in its label, keeps a
' keyboard caption that gains a trailing colon, and selects all its text on focus.
' DrawItemLabelArea sends labels containing an ampersand to the shortcut drawing while
' LabelDrawShortcuts is on. In that drawing a disabled or read-only item, or a disabled parent, is
' drawn in the parent's disabled color, without label fill and without shortcut underline.
Imports Resco.Controls.DetailView

Public NotInheritable Class ItemTextBox_MideVo
    Inherits ItemTextBox
#Region " Variablen "
    Private _Beschreibung_OnScreen_Tastatur As String = ""
    Private _Disto_unterstützt As Boolean = False
    Private _ist_PNR_Feld As Boolean = False
    Private _PNR_AltNeu_Einfärbung As Boolean = False
    ''' <summary>
    ''' By default a shortcut letter is red with no fill behind it.
    ''' </summary>
    Private _LabelShortcutBackColor As Color = Color.Transparent
    Private _LabelShortcutForeColor As Color = Color.Red
    Private _LabelDrawShortcuts As Boolean = True

#End Region

#Region " Eigenschaften "
    ''' <summary>
    ''' Beschreibung wie im Formular angezeigt, wenn die entsprechende Taste des Tippentäschels aktiviert wurde.
    ''' </summary>
    ''' <remarks>Falls Eingabe nicht mit ":" abgeschlossen benötigt EZV eine Beschreibung mit diesem Zeichen
    ''' Das ":" wird dann automatisch angefügt!</remarks>
    Public Property Beschreibung_OnScreen_Tastatur() As String
        Get
            Return _Beschreibung_OnScreen_Tastatur
        End Get
        Set(ByVal Value As String)

            ' The colon goes onto the untrimmed value: "Breite" becomes "Breite:", "Breite "
            ' becomes "Breite :", values already ending in a colon and blank strings are kept, and
            ' Nothing throws at Trim.
            If Not Value.Trim = "" Then
                If Not Value.Trim.EndsWith(":") Then
                    Value += ":"
                End If
            End If


            _Beschreibung_OnScreen_Tastatur = Value
        End Set
    End Property

    Public Property Disto_unterstützt() As Boolean
        Get
            Return _Disto_unterstützt
        End Get
        Set(ByVal Value As Boolean)
            _Disto_unterstützt = Value
        End Set
    End Property

    ''' <summary>
    ''' Gibt an ob das Textfeld nur
    ''' für die Eingabe eine Punktnummer geeignet ist.
    ''' d.h. es erscheint nur der numerische Teil des OnScreen_Tippentäschels.
    ''' </summary>
    Public Property ist_PNR_Feld() As Boolean
        Get
            Return _ist_PNR_Feld
        End Get
        Set(ByVal Value As Boolean)
            _ist_PNR_Feld = Value
        End Set
    End Property

    ''' <summary>
    ''' gibt an ob Punktnummern in der Projektdatenbank schon als alte oder als neue gekennzeichnet sind
    ''' </summary>
    Public Property PNR_AltNeu_Einfärbung() As Boolean
        Get
            Return _PNR_AltNeu_Einfärbung
        End Get
        Set(ByVal Value As Boolean)
            _PNR_AltNeu_Einfärbung = Value
        End Set
    End Property

    Public Property LabelShortcutBackColor() As System.Drawing.Color
        Get
            Return _LabelShortcutBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _LabelShortcutBackColor = Value
        End Set
    End Property

    Public Property LabelShortcutForeColor() As System.Drawing.Color
        Get
            Return _LabelShortcutForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _LabelShortcutForeColor = Value
        End Set
    End Property

    Public Property LabelDrawShortcuts() As Boolean
        Get
            Return _LabelDrawShortcuts
        End Get
        Set(ByVal Value As Boolean)
            _LabelDrawShortcuts = Value
        End Set
    End Property


#End Region

#Region " Public "
    ''' <summary>
    ''' Labels without an ampersand, or with LabelDrawShortcuts off, are drawn by the base item.
    ''' </summary>
    Protected Overrides Sub DrawItemLabelArea(ByVal gr As System.Drawing.Graphics, ByVal labelBounds As System.Drawing.Rectangle)
        If Me.Label.IndexOf("&") >= 0 AndAlso LabelDrawShortcuts Then
            DrawItemLabelArea_mit_Shortcuts(gr, labelBounds)
        Else
            MyBase.DrawItemLabelArea(gr, labelBounds)
        End If
    End Sub

    ''' <summary>
    ''' Draws the label from its top-left corner one character at a time, with the enabled test
    ''' requiring an enabled, writable item in an enabled parent; the label back color is filled
    ''' only in that state.
    ''' </summary>
    Public Sub DrawItemLabelArea_mit_Shortcuts(ByVal gr As System.Drawing.Graphics, ByVal labelBounds As System.Drawing.Rectangle)

        Using backBrush As New SolidBrush(LabelBackColor)
            Using bkBrush As New SolidBrush(LabelShortcutBackColor)
                Using foreBrush As New SolidBrush(If((Enabled AndAlso Not [ReadOnly]) AndAlso Parent.Enabled, LabelForeColor, Me.Parent.DisabledForeColor))
                    Using sforeBrush As New SolidBrush(If((Enabled AndAlso Not [ReadOnly]) AndAlso Parent.Enabled, LabelShortcutForeColor, Me.Parent.DisabledForeColor))
                        Using underlineFont As New Font(Me.LabelFont.Name, Me.LabelFont.Size, CType(Me.LabelFont.Style + FontStyle.Underline, FontStyle))

                            If backBrush.Color <> Color.Transparent AndAlso (Enabled AndAlso Not [ReadOnly]) AndAlso Parent.Enabled Then
                                gr.FillRectangle(backBrush, labelBounds)
                            End If

                            If Me.Label.Length > 0 Then
                                Dim offs As Double = 0
                                Dim underline As Boolean = False

                                For i As Integer = 0 To Me.Label.Length - 1
                                    If Me.Label.Chars(i) <> "&" Then
                                        Dim c As Char = If(Me.Label.Chars(i) = " ", "_"c, Me.Label.Chars(i))
                                        ' Measuring the character twice minus once cancels the
                                        ' margin MeasureString adds per call; a space is measured
                                        ' as an underscore so it gets a visible advance.
                                        Dim wu As Single = gr.MeasureString(c & c, Me.LabelFont).Width
                                        Dim w As Single = gr.MeasureString(c, Me.LabelFont).Width

                                        Dim wue As Single = wu - w

                                        ' Disabled or read-only state clears the underline for
                                        ' each character, so the marked character prints plain
                                        ' with no fill while the ampersand still disappears.
                                        If (Not (Enabled AndAlso Not [ReadOnly]) OrElse Not Parent.Enabled) Then
                                            underline = False
                                        End If
                                        If underline AndAlso bkBrush.Color <> Color.Transparent Then
                                            ' The fill reaches one pixel left of the character and
                                            ' spans LabelHeight, or the item's Height when
                                            ' LabelHeight is 0 or less.
                                            gr.FillRectangle(bkBrush, CSng(labelBounds.X + offs - 1), CSng(labelBounds.Y), CSng(wue + 1), CSng(If(Me.LabelHeight <= 0, Me.Height, Me.LabelHeight)))
                                        End If

                                        ' Plain characters always print; a shortcut character is
                                        ' skipped when the shortcut fore color is transparent,
                                        ' though it still advances the pen.
                                        If Not underline OrElse sforeBrush.Color <> Color.Transparent Then
                                            If underline Then
                                                gr.DrawString(Me.Label.Chars(i), underlineFont, If(underline, sforeBrush, foreBrush), labelBounds.X + offs, labelBounds.Y)
                                            Else
                                                gr.DrawString(Me.Label.Chars(i), LabelFont, If(underline, sforeBrush, foreBrush), labelBounds.X + offs, labelBounds.Y)
                                            End If
                                        End If

                                        offs += wue
                                        underline = False
                                    Else
                                        ' An ampersand only marks the next character and takes no
                                        ' width; two in a row still mark just the following
                                        ' character.
                                        underline = True
                                    End If
                                Next


                            End If
                        End Using
                    End Using
                End Using
            End Using
        End Using
    End Sub
#End Region

#Region " Private "

    ''' <summary>
    ''' Selects the whole current text when focus arrives, using its actual length, so typing
    ''' replaces it; Nothing or empty text is left alone.
    ''' </summary>
    Private Sub ItemTextBox_GeoInt_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles Me.GotFocus
        If Me.Text IsNot Nothing AndAlso Me.Text.Length > 0 Then
            Me.SelectionStart = 0
            Me.SelectionLength = Me.Text.Length
        End If
    End Sub
#End Region
End Class
