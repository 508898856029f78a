' Draws a DetailView link item whose label and text can mark a keyboard shortcut: an ampersand
' makes the next character print underlined in its own fore and back colors, and the ampersand
' itself is not printed. DrawItemLabelArea decides on each paint between this shortcut drawing and
' the base drawing. DrawItemTextArea_mit_Shortcuts also paints the button background as a gradient
' chosen from the clicked, selected or normal state. The Clicked handler sets a flag and asks the
' parent to repaint, and the text routine clears that flag after painting, so the pressed look
' lasts one run.
Imports Resco.Controls.DetailView
Imports Resco.Drawing


''' <summary>
''' Sealed subclass of the link item; all drawing below works from the item's own Label, Text, fonts
''' and colors plus the parent's enabled state and disabled color.
''' </summary>
Public NotInheritable Class ItemLink_MideVo
    Inherits ItemLink

#Region " Variablen "

    'Einfärben der Shortcuts: Label
    Private _LabelShortcutBackColor As Color = Color.Transparent
    ''' <summary>
    ''' Together with the transparent back color above, a label shortcut by default only changes the
    ''' letter to red, with no fill behind it.
    ''' </summary>
    Private _LabelShortcutForeColor As Color = Color.Red
    Private _LabelDrawShortcuts As Boolean = True

    'Einfärben der Shortcuts: Text
    Private _TextShortcutBackColor As Color = Color.Black
    ''' <summary>
    ''' Text shortcuts default to white on black, and because black isn't transparent the fill is
    ''' painted behind the shortcut letter.
    ''' </summary>
    Private _TextShortcutForeColor As Color = Color.White
    Private _TextDrawShortcuts As Boolean = True


    Private _Rechtsklick_möglich As Boolean

    Private _ItemTextAreaBounds As Rectangle = Nothing

    ''' <summary>
    ''' These start as default-constructed gradients; when CanDraw is False for one, the text
    ''' routine paints the matching Globale_Objekte standard gradient instead.
    ''' </summary>
    Private _GradientColor_Normal As Resco.Drawing.GradientColor = New Resco.Drawing.GradientColor()
    Private _GradientColor_Focused As Resco.Drawing.GradientColor = New Resco.Drawing.GradientColor()
    ''' <summary>
    ''' Set by the Clicked handler and cleared at the end of DrawItemTextArea_mit_Shortcuts, so it
    ''' selects the pressed gradient for a single run of that method.
    ''' </summary>
    Private _Clicked As Boolean

#End Region


#Region " Eigenschaften "

    'Einfärben der Shortcuts: Label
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

    ''' <summary>
    ''' When False, labels containing an ampersand go to the base drawing and the ampersand is not
    ''' treated as a shortcut marker here.
    ''' </summary>
    Public Property LabelDrawShortcuts() As Boolean
        Get
            Return _LabelDrawShortcuts
        End Get
        Set(ByVal Value As Boolean)
            _LabelDrawShortcuts = Value
        End Set
    End Property

    'Einfärben des Shortcuts: Text
    Public Property TextShortcutBackColor() As System.Drawing.Color
        Get
            Return _TextShortcutBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _TextShortcutBackColor = Value
        End Set
    End Property

    Public Property TextShortcutForeColor() As System.Drawing.Color
        Get
            Return _TextShortcutForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _TextShortcutForeColor = Value
        End Set
    End Property

    Public Property TextDrawShortcuts() As Boolean
        Get
            Return _TextDrawShortcuts
        End Get
        Set(ByVal Value As Boolean)
            _TextDrawShortcuts = Value
        End Set
    End Property

    ''' <summary>
    ''' gibt an ob die Rechtsklicktaste für das anzeigen einer Liste oder eine andere Aktion verwendet werden kann
    ''' </summary>
    Public Property Rechtsklick_möglich() As Boolean
        Get
            Return _Rechtsklick_möglich
        End Get
        Set(ByVal Value As Boolean)
            _Rechtsklick_möglich = Value
        End Set
    End Property


#End Region

#Region " Public "
    ''' <summary>
    ''' Shortcut drawing runs only when the label contains an ampersand and LabelDrawShortcuts is
    ''' on; every other label is drawn by the base item unchanged.
    ''' </summary>
    Protected Overrides Sub DrawItemLabelArea(ByVal gr As System.Drawing.Graphics, ByVal labelBounds As System.Drawing.Rectangle)
        If Me.Label.IndexOf("&") >= 0 AndAlso LabelDrawShortcuts Then
            DrawItemLabelArea_mit_Shortcuts(gr, labelBounds)
        Else
            MyBase.DrawItemLabelArea(gr, labelBounds)
        End If
    End Sub

    Public ReadOnly Property ItemTextAreaBounds() As Rectangle
        Get
            Return _ItemTextAreaBounds
        End Get
    End Property

    ''' <summary>
    ''' True only while the parent view has focus and this item is its selected item; this decides
    ''' between the focused and normal gradient.
    ''' </summary>
    Private ReadOnly Property Selected() As Boolean
        Get
            If Me.Parent.Focused AndAlso Me.Parent.SelectedItem Is Me Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gradienten Farbe, welche gezeichnet wird wenn der Button spitzt (Mouse_key = UP) und nicht Ausgewählt wurde.
    ''' </summary>
    ''' <value>GradientColor</value>
    ''' <remarks>Kann bei Bedarf definiert werden.</remarks>
    Public Property GradientColor_Normal() As Resco.Drawing.GradientColor
        Get
            Return _GradientColor_Normal
        End Get
        Set(ByVal Value As Resco.Drawing.GradientColor)
            _GradientColor_Normal = Value
        End Set
    End Property

    ''' <summary>
    ''' Gradienten Farbe, welche gezeichnet wird wenn der Button spitzt (Mouse_key = UP) und ausgewählt wurde.
    ''' </summary>
    ''' <value>GradientColor</value>
    ''' <remarks>Kann bei Bedarf definiert werden.</remarks>
    Public Property GradientColor_Focused() As Resco.Drawing.GradientColor
        Get
            Return _GradientColor_Focused
        End Get
        Set(ByVal Value As Resco.Drawing.GradientColor)
            _GradientColor_Focused = Value
        End Set
    End Property


    ''' <summary>
    ''' Paints the text area like a button: a state gradient first, then the text placed by
    ''' TextAlign and LineAlign, with each character after an ampersand underlined in the shortcut
    ''' colors. Both text brushes switch to the parent's disabled color when the item or the parent
    ''' is disabled.
    ''' </summary>
    Public Sub DrawItemTextArea_mit_Shortcuts(ByVal gr As System.Drawing.Graphics, ByVal textBounds As System.Drawing.Rectangle)
        Using backBrush As New SolidBrush(TextShortcutBackColor)
            Using foreBrush As New SolidBrush(If(Me.Enabled AndAlso Me.Parent.Enabled, Me.TextForeColor, Me.Parent.DisabledForeColor))
                Using sforeBrush As New SolidBrush(If(Me.Enabled AndAlso Me.Parent.Enabled, TextShortcutForeColor, Me.Parent.DisabledForeColor))

                    ' A pending click takes priority over selection, so a clicked item shows the
                    ' pressed gradient even when it is also the selected item.
                    If Not _Clicked Then
                        If Me.Selected Then
                            If Not _GradientColor_Focused.CanDraw Then
                                GraphicsEx.DrawGradient(gr, Globale_Objekte.Button_GradientStandard_Focused, textBounds)
                            Else
                                GraphicsEx.DrawGradient(gr, Me._GradientColor_Focused, textBounds)
                            End If
                        Else
                            If Not _GradientColor_Normal.CanDraw Then
                                GraphicsEx.DrawGradient(gr, Globale_Objekte.Button_GradientStandard_Normal, textBounds)
                            Else
                                GraphicsEx.DrawGradient(gr, Me._GradientColor_Normal, textBounds)
                            End If

                        End If
                    Else
                        GraphicsEx.DrawGradient(gr, Globale_Objekte.Button_GradientStandard_Pressed, textBounds)
                    End If

                    Dim offs As Integer
                    Dim w As Integer
                    Dim h As Integer
                    Dim wideList As List(Of Single) = Nothing
                    If Me.Text.Length > 0 Then
                        If Me.Text.IndexOf("&") >= 0 Then
                            ' wideList holds one advance per character position, with 0 for each
                            ' ampersand, so the drawing loop below can index it by the same
                            ' position as Text.
                            wideList = New List(Of Single)()
                            For i As Integer = 0 To Me.Text.Length - 1
                                If Me.Text.Chars(i) <> "&" Then
                                    Dim c As String = Me.Text.Chars(i)
                                    ' A space is measured as an underscore so it still advances
                                    ' the pen by a visible character width.
                                    If c = " " Then
                                        c = "_"
                                    End If
                                    Dim sz As SizeF = gr.MeasureString(c, Me.TextFont)
                                    ' Measuring the character twice and subtracting the single
                                    ' measurement cancels the constant margin MeasureString adds
                                    ' around each string, leaving the advance of one character; w
                                    ' is the sum of these advances.
                                    Dim wu As Single = gr.MeasureString(c & c, Me.TextFont).Width
                                    Dim w1 As Single = sz.Width
                                    ' With shortcuts, h is the height of the tallest single
                                    ' character.
                                    If sz.Height > h Then
                                        h = CInt(sz.Height)
                                    End If
                                    Dim wue As Single = wu - w1

                                    wideList.Add(wue)
                                    w = CInt(w + wue)
                                Else
                                    wideList.Add(0)
                                End If
                            Next
                        Else
                            ' Without ampersands the whole string is measured at once for
                            ' alignment.
                            Dim sz As SizeF = gr.MeasureString(Me.Text, Me.TextFont)
                            w = CInt(sz.Width)
                            h = CInt(sz.Height)
                        End If
                    End If

                    ' Left leaves offs at 0. Example: bounds 100 wide and text 40 wide give 60 for
                    ' Right and 30 for Center; text wider than the bounds gives a negative offset
                    ' and starts left of the area.
                    Select Case Me.TextAlign
                        Case HorizontalAlignment.Left
                        Case HorizontalAlignment.Right
                            offs = textBounds.Width - w
                        Case HorizontalAlignment.Center
                            offs = CInt((textBounds.Width / 2) - (w / 2))
                    End Select

                    Dim briOffs As Integer = 0

                    ' Top leaves briOffs at 0; bounds 20 high with h 14 give 3 for Center and 6
                    ' for Bottom.
                    Select Case Me.LineAlign
                        Case VerticalAlignment.Top
                        Case VerticalAlignment.Center
                            briOffs = CInt((textBounds.Height / 2) - (h / 2))
                        Case VerticalAlignment.Bottom
                            briOffs = textBounds.Height - h
                    End Select
                    If Me.Text.Length > 0 Then
                        If Not wideList Is Nothing Then
                            ' An ampersand sets underline and the next printed character clears
                            ' it. For "&OK" the O is drawn with the underlined font and shortcut
                            ' brush and the K plainly; two ampersands in a row print nothing and
                            ' underline the following character, and a trailing ampersand prints
                            ' nothing.
                            Dim underline As Boolean = False
                            Using underlineFont As New Font(Me.TextFont.Name, Me.TextFont.Size, CType(Me.TextFont.Style + FontStyle.Underline, FontStyle))

                                Dim uoffs As Double = 0
                                Dim ofii As Integer = 0
                                While ofii < Me.Text.Length
                                    If Me.Text.Chars(ofii) <> "&" Then
                                        ' The shortcut fill starts one pixel left of the
                                        ' character, is one pixel wider than its advance and spans
                                        ' the item's Height, or LabelHeight when Height is 0 or
                                        ' less.
                                        If underline AndAlso backBrush.Color <> Color.Transparent Then
                                            gr.FillRectangle(backBrush, CSng(textBounds.X + offs + uoffs - 1), CSng(textBounds.Y), CSng(wideList(ofii) + 1), CSng(If(Me.Height <= 0, Me.LabelHeight, Me.Height)))
                                        End If
                                        ' In this loop every character, plain or shortcut, is
                                        ' drawn only when the shortcut fore color isn't
                                        ' transparent; the advance below applies either way.
                                        If Not sforeBrush.Color = Color.Transparent Then
                                            If underline Then
                                                gr.DrawString(Me.Text.Chars(ofii), underlineFont, If(underline, sforeBrush, foreBrush),
                                                    textBounds.X + offs + uoffs, textBounds.Y + briOffs)
                                            Else
                                                gr.DrawString(Me.Text.Chars(ofii), Me.TextFont, If(underline, sforeBrush, foreBrush),
                                                    textBounds.X + offs + uoffs, textBounds.Y + briOffs)
                                            End If
                                        End If
                                        ' Only printed characters move the pen, which keeps the
                                        ' drawn text as wide as the w used for alignment.
                                        uoffs += wideList(ofii)
                                        underline = False
                                    Else
                                        underline = True
                                    End If
                                    ofii += 1
                                End While
                            End Using
                        Else
                            ' Without ampersands the string is drawn in one call at the aligned
                            ' position.
                            gr.DrawString(Me.Text, Me.TextFont, foreBrush, textBounds.X + offs, textBounds.Y + briOffs)
                        End If
                    End If

                    ' Clearing the flag here limits the pressed gradient to this single paint.
                    _Clicked = False
                End Using
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Draws the label character by character at the label's top-left corner, with no alignment:
    ''' fills the label back color unless it is transparent, then prints each character at an
    ''' advance measured as in the text routine, underlining the one after an ampersand in the
    ''' shortcut colors.
    ''' </summary>
    Public Sub DrawItemLabelArea_mit_Shortcuts(ByVal gr As System.Drawing.Graphics, ByVal labelBounds As System.Drawing.Rectangle)

        Using backBrush As New SolidBrush(Me.LabelBackColor)
            Using bkBrush As New SolidBrush(LabelShortcutBackColor)
                Using foreBrush As New SolidBrush(If(Me.Enabled AndAlso Parent.Enabled, LabelForeColor, Me.Parent.DisabledForeColor))
                    Using sforeBrush As New SolidBrush(If(Me.Enabled AndAlso Parent.Enabled, LabelShortcutForeColor, Me.Parent.DisabledForeColor))
                        Using underlineFont As New Font(Me.LabelFont.Name, Me.LabelFont.Size, CType(Me.LabelFont.Style + FontStyle.Underline, FontStyle))

                            If backBrush.Color <> Color.Transparent Then
                                gr.FillRectangle(backBrush, labelBounds)
                            End If
                            Dim offs As Single = 0

                            If Me.Label.Length > 0 Then

                                Dim underline As Boolean = False

                                For i As Integer = 0 To Me.Label.Length - 1
                                    If Me.Label.Chars(i) <> "&" Then
                                        ' A space is measured as an underscore so it advances by a
                                        ' visible width.
                                        Dim c As Char = If(Me.Label.Chars(i) = " ", "_"c, Me.Label.Chars(i))
                                        ' The doubled minus single measurement gives one
                                        ' character's advance without the margin MeasureString
                                        ' adds to each call.
                                        Dim wu As Single = gr.MeasureString(c & c, Me.LabelFont).Width
                                        Dim w As Single = gr.MeasureString(c, Me.LabelFont).Width

                                        Dim wue As Single = wu - w

                                        If underline AndAlso bkBrush.Color <> Color.Transparent Then
                                            ' The shortcut fill spans LabelHeight, or the item's
                                            ' Height when LabelHeight is 0 or less, and reaches
                                            ' one pixel past the character on the left.
                                            gr.FillRectangle(bkBrush, labelBounds.X + offs - 1, labelBounds.Y, wue + 1, If(Me.LabelHeight <= 0, Me.Height, Me.LabelHeight))
                                        End If

                                        ' Plain characters are always drawn; a shortcut character
                                        ' is skipped when the shortcut fore color is transparent,
                                        ' but its advance still applies.
                                        If Not underline OrElse Not sforeBrush.Color = Color.Transparent Then
                                            If underline Then
                                                gr.DrawString(Me.Label.Chars(i), underlineFont, If(underline, sforeBrush, foreBrush), labelBounds.X + offs, labelBounds.Y)
                                            Else
                                                gr.DrawString(Me.Label.Chars(i), Me.LabelFont, If(underline, sforeBrush, foreBrush), labelBounds.X + offs, labelBounds.Y)
                                            End If
                                        End If

                                        offs += wue
                                        underline = False
                                    Else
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
    ''' Handles the item's Clicked event: the flag makes the next DrawItemTextArea_mit_Shortcuts run
    ''' paint the pressed gradient, and refreshing the parent asks for that repaint.
    ''' </summary>
    Private Sub ItemLink_GeoInt_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles Me.Clicked
        _Clicked = True
        Me.Parent.Refresh()
    End Sub
#End Region
End Class
