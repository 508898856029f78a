' Combobox item whose label can show a keyboard shortcut: an ampersand in the label marks the next
' character, which is drawn underlined in its own colours, while the ampersand itself is not
' drawn. DrawItemLabelArea decides between this drawing and the base drawing.
' DrawItemLabelArea_mit_Shortcuts draws the label one character at a time, advancing by a width
' measured for each character. The three properties set the shortcut colours and switch shortcut
' drawing on or off.
Option Explicit On
Option Strict On

Imports Resco.Controls.DetailView.Extensions
Imports System.Runtime.InteropServices

Public NotInheritable Class ItemCombobox_MideVo
    Inherits Resco.Controls.DetailView.ItemComboBox


    Public Sub New()
        '--------------------------------------
        MyBase.New()
        '--------------------------------------

    End Sub


    ''' <summary>
    ''' Transparent by default, so no highlight rectangle is painted behind the shortcut character.
    ''' </summary>
    Private _LabelShortcutBackColor As Color = Color.Transparent
    Public Property LabelShortcutBackColor() As Color
        Get
            Return _LabelShortcutBackColor
        End Get
        Set(value As Color)
            _LabelShortcutBackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Used only while the item and its parent are enabled; otherwise the parent's
    ''' DisabledForeColor applies.
    ''' </summary>
    Private _LabelShortcutForeColor As Color = Color.Red
    Public Property LabelShortcutForeColor() As Color
        Get
            Return _LabelShortcutForeColor
        End Get
        Set(value As Color)
            _LabelShortcutForeColor = value
        End Set
    End Property


    ''' <summary>
    ''' When false, labels containing an ampersand fall back to the base drawing.
    ''' </summary>
    Private _LabelDrawShortcuts As Boolean = True
    Public Property LabelDrawShortcuts() As Boolean
        Get
            Return _LabelDrawShortcuts
        End Get
        Set(value As Boolean)
            _LabelDrawShortcuts = value
        End Set
    End Property


    'Ausgangspunkt dieses Codes, da Label nicht als Textblock gedruckt wird, sondern jeder Buchstabe einzeln
    Protected Overrides Sub DrawItemLabelArea(ByVal gr As System.Drawing.Graphics, ByVal labelBounds As System.Drawing.Rectangle)
        '------------------------------------
        'Diese Funktion muss raufkopiert werden, bis die Resco-Routine entsperrt ist; wohnt hier, um Überschreiben des Codes zu verhindern
        '------------------------------------
        If Me.Label.IndexOf("&") >= 0 AndAlso LabelDrawShortcuts Then
            DrawItemLabelArea_mit_Shortcuts(gr, labelBounds)
        Else
            MyBase.DrawItemLabelArea(gr, labelBounds)
        End If
    End Sub

    ''' <summary>
    ''' Every brush and the underlined font are created on each call and disposed by the nested
    ''' Using blocks. Parent must be set, because its Enabled state and DisabledForeColor are read.
    ''' </summary>
    Public Sub DrawItemLabelArea_mit_Shortcuts(ByVal gr As System.Drawing.Graphics, ByVal labelBounds As System.Drawing.Rectangle)
        '------------------------------------
        'Diese Funktion muss raufkopiert werden, bis die Resco-Routine entsperrt ist; wohnt hier, um Überschreiben des Codes zu verhindern
        '------------------------------------
        Using labelBackgroundBrush As New SolidBrush(Me.LabelBackColor)
            Using labelShortcutBackgroundBrush As New SolidBrush(Me.LabelShortcutBackColor)
                Using labelForegroundBrush As New SolidBrush(If(Me.Enabled AndAlso (Me.Parent.Enabled), Me.LabelForeColor, Me.Parent.DisabledForeColor))
                    Using labelShortcutForegroundBrush As New SolidBrush(If(Me.Enabled AndAlso (Me.Parent.Enabled), Me.LabelShortcutForeColor, Me.Parent.DisabledForeColor))

                        Using sonderfont As New Font(Me.LabelFont.Name, Me.LabelFont.Size, CType(Me.LabelFont.Style + FontStyle.Underline, FontStyle))
                            ' The background is filled only for a non-transparent LabelBackColor,
                            ' and only while the item and its parent are enabled.
                            If Not (labelBackgroundBrush.Color = Color.Transparent) AndAlso Me.Enabled AndAlso Me.Parent.Enabled Then
                                gr.FillRectangle(labelBackgroundBrush, labelBounds)
                            End If

                            Dim dZeichenpos As Double = 0
                            If Me.Label.Length > 0 Then
                                Dim select_label_font As Boolean = False

                                '-----------------------------------
                                'Dieser Loop kopiert aus ItemButton_MideVo, weil der ursprüngliche Code den Buchstabenabstand
                                'approximativ ermittelt, was nicht gut genug funktioniert
                                '-----------------------------------
                                For i As Integer = 0 To Me.Label.Length - 1
                                    If Me.Label(i) <> "&" Then
                                        ' A space is measured as an underscore so that it gets a
                                        ' nonzero width; the space itself is still drawn.
                                        Dim einzelLabelZeichen As Char = CChar(If(Me.Label(i) = " ", "_", CStr(Me.Label(i))))
                                        ' The advance is the width of the character doubled minus
                                        ' the width of the character alone, which cancels the
                                        ' fixed padding MeasureString adds to every string. For
                                        ' example, "aa" at 14 and "a" at 9 give an advance of 5.
                                        Dim lbl_B As Single = gr.MeasureString(einzelLabelZeichen & einzelLabelZeichen, Me.LabelFont).Width ' Width + blank (im Sinne von Leerstelle)
                                        Dim lbl_einzeln As Single = gr.MeasureString(einzelLabelZeichen, Me.LabelFont).Width ' Width
                                        Dim lbl_B_b As Single = lbl_B - lbl_einzeln
                                        ' A disabled item draws the shortcut character like any
                                        ' other, in the disabled colour and without underline.
                                        If Me.Enabled = False OrElse (Me.Parent.Enabled) = False Then
                                            'In Label-Shortcut-SPEZIAL-Fonts brauchen wir kein Disable malen, weil sonst viel zu unleserlich
                                            select_label_font = False
                                        End If
                                        'Hintergrund des Shortcuts erstmal mit etwas Extra
                                        If select_label_font AndAlso Not (labelShortcutBackgroundBrush.Color = Color.Transparent) Then
                                            ' The highlight starts one pixel left of the character
                                            ' and is one pixel wider than the advance. Its height
                                            ' is LabelHeight, or the item height when LabelHeight
                                            ' is zero or less.
                                            gr.FillRectangle(labelShortcutBackgroundBrush, CInt(CSng((labelBounds.X + dZeichenpos) - 1)), labelBounds.Y, CInt(lbl_B_b + 1), If(Me.LabelHeight <= 0, Me.Height, Me.LabelHeight))
                                        End If
                                        'Bloss Zeichendruck
                                        If Not (If(select_label_font, labelShortcutForegroundBrush, labelForegroundBrush).Color = Color.Transparent) Then
                                            If select_label_font Then
                                                'Label-Font mit Underline
                                                gr.DrawString(Me.Label(i), sonderfont, If(select_label_font, labelShortcutForegroundBrush, labelForegroundBrush), CSng(labelBounds.X + dZeichenpos), CSng(labelBounds.Y))
                                            Else
                                                'Label-Font ohne Underline
                                                gr.DrawString(Me.Label(i), Me.LabelFont, If(select_label_font, labelShortcutForegroundBrush, labelForegroundBrush), CSng(labelBounds.X + dZeichenpos), CSng(labelBounds.Y))
                                            End If
                                        End If
                                        'Zeichenposition vorrücken
                                        dZeichenpos = dZeichenpos + lbl_B_b
                                        ' Only the character right after an ampersand is a
                                        ' shortcut, so the flag is cleared after each drawn
                                        ' character.
                                        select_label_font = False
                                    Else
                                        ' An ampersand adds no width and is never drawn. Two
                                        ' ampersands in a row both just set the flag, so neither
                                        ' appears and the next character becomes the shortcut.
                                        select_label_font = True
                                    End If
                                Next i
                            End If
                        End Using
                    End Using
                End Using
            End Using
        End Using

    End Sub

End Class
