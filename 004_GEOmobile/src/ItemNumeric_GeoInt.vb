' Numeric DetailView item that draws ampersand-marked shortcut characters in its label, stores a
' keyboard caption that ends with a colon whenever it isn't blank, and selects its text when it
' gets focus. DrawItemLabelArea sends labels containing an ampersand to the shortcut drawing while
' LabelDrawShortcuts is on. In that drawing a disabled or read-only item, or a disabled parent,
' gets the parent's disabled color, no label fill and no shortcut underline.
Imports Resco.Controls.DetailView

''' <summary>
''' Numeric item with the same label shortcut drawing and select-on-focus behaviour as
''' ItemTextBox_MideVo.
''' </summary>
Public NotInheritable Class ItemNumeric_MideVo
    Inherits ItemNumeric

#Region " Variablen "
    Private _Beschreibung_OnScreen_Tastatur As String = ""
    Private _Disto_unterstützt As Boolean = False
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

            ' Trimming is used only for the test; the colon goes onto the untrimmed value.
            ' Example: "Höhe" becomes "Höhe:", "Höhe " becomes "Höhe :", while "Höhe:" and blank
            ' strings stay as given; Nothing throws at Trim.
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
    ''' Only labels with an ampersand, and only while LabelDrawShortcuts is on, take the shortcut
    ''' drawing; all others use the base drawing.
    ''' </summary>
    Protected Overrides Sub DrawItemLabelArea(ByVal gr As System.Drawing.Graphics, ByVal labelBounds As System.Drawing.Rectangle)
        If Me.Label.IndexOf("&") >= 0 AndAlso LabelDrawShortcuts Then
            DrawItemLabelArea_mit_Shortcuts(gr, labelBounds)
        Else
            MyBase.DrawItemLabelArea(gr, labelBounds)
        End If
    End Sub

    ''' <summary>
    ''' Same character loop as the link item's label drawing, but the enabled test also requires the
    ''' item not to be read-only, and the label back color is filled only in that enabled state.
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
                            ' offs is a Double here, so the rectangle arguments below are
                            ' converted to Single.
                            Dim offs As Double = 0

                            If Me.Label.Length > 0 Then

                                Dim underline As Boolean = False

                                For i As Integer = 0 To Me.Label.Length - 1
                                    If Me.Label.Chars(i) <> "&" Then
                                        Dim c As Char = If(Me.Label.Chars(i) = " ", "_"c, Me.Label.Chars(i))
                                        Dim wu As Single = gr.MeasureString(c & c, Me.LabelFont).Width
                                        Dim w As Single = gr.MeasureString(c, Me.LabelFont).Width

                                        Dim wue As Single = wu - w

                                        ' A disabled or read-only state drops the underline for
                                        ' every character, so a marked character prints plain in
                                        ' the disabled color and gets no fill; the ampersand still
                                        ' prints nothing.
                                        If (Not (Enabled AndAlso Not [ReadOnly]) OrElse Not Parent.Enabled) Then
                                            underline = False
                                        End If
                                        If underline AndAlso bkBrush.Color <> Color.Transparent Then
                                            ' The fill starts one pixel left of the character and
                                            ' spans LabelHeight, or the item's Height when
                                            ' LabelHeight is 0 or less.
                                            gr.FillRectangle(bkBrush, CSng(labelBounds.X + offs - 1), CSng(labelBounds.Y), CSng(wue + 1), CSng(If(Me.LabelHeight <= 0, Me.Height, Me.LabelHeight)))
                                        End If

                                        ' Plain characters always print; a shortcut character is
                                        ' skipped when the shortcut fore color is transparent,
                                        ' while its advance still applies.
                                        If Not underline OrElse sforeBrush.Color <> Color.Transparent Then
                                            If underline Then
                                                gr.DrawString(Me.Label.Chars(i), underlineFont, If(underline, sforeBrush, foreBrush), labelBounds.X + offs, labelBounds.Y)
                                            Else
                                                gr.DrawString(Me.Label.Chars(i), LabelFont, If(underline, sforeBrush, foreBrush), labelBounds.X + offs, labelBounds.Y)
                                            End If
                                        End If

                                        ' Ampersands never reach this line, so they take no
                                        ' horizontal space.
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
    ''' Selecting from the start on focus lets the next typed digits replace the selected value;
    ''' Nothing or empty text gets no selection.
    ''' </summary>
    Private Sub ItemNumeric_GeoInt_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles Me.GotFocus
        If Me.Text IsNot Nothing AndAlso Me.Text.Length > 0 Then
            Me.SelectionStart = 0
            Me.SelectionLength = 255
        End If

    End Sub
#End Region
End Class
