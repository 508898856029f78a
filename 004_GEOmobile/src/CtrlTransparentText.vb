' A user control that draws its own text and background. Setting Text or Text_Alignment stores the
' value and invalidates the control, so the next OnPaint uses it. OnPaint measures the string,
' then either centres it vertically with left, centre or right placement, or, when
' AutoSize_anhand_Text is set, resizes the control to the text and draws it at the origin.
' OnPaintBackground either clears with BackColor or fills a vertical gradient derived from
' BackColor.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Drawing.Drawing2D


Public Partial Class ctrlTransparentText
    Inherits System.Windows.Forms.UserControl

#Region "Knopfeigenschaften"

    Private _Text As String = ""

    ''' <summary>
    ''' Text is kept in its own backing field, and setting it forces a repaint.
    ''' </summary>
    Public Overrides Property Text As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' When True (the default), OnPaint fits the control to the text and ignores Text_Alignment.
    ''' </summary>
    Public Property AutoSize_anhand_Text As Boolean = True

    Public Enum AlignmentModus
        MiddleLeft = 0
        MiddleCenter = 1
        MiddleRight = 2
    End Enum


    Private _Text_Alignment As AlignmentModus = AlignmentModus.MiddleLeft

    Public Property Text_Alignment As AlignmentModus
        Get
            Return _Text_Alignment
        End Get
        Set(ByVal value As AlignmentModus)
            _Text_Alignment = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' This is read only in OnPaintBackground, and setting it does not invalidate, so a change
    ''' shows at the next repaint.
    ''' </summary>
    Public Property DrawGradient_Background As Boolean = False


#End Region


    Protected Overloads Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        Using br As New SolidBrush(Me.ForeColor)

            Graphics_HighQuality_Einstellungen_setzen(e.Graphics, False)

            'Höhendifferenz bestimmen
            Dim sz As SizeF = e.Graphics.MeasureString(Text, Me.Font)
            Dim x As Double = 0.0
            Dim y As Double = 0.0

            'Text automatisch ausrichten
            If Not _AutoSize_anhand_Text Then

                ' Vertical centring: with Height 40 and a measured text height of 14, y = 20 - 7 =
                ' 13.
                y = (Me.Height / 2) - (sz.Height / 2)

                Select Case Text_Alignment

                    Case AlignmentModus.MiddleLeft
                        x = 0.0

                    Case AlignmentModus.MiddleCenter
                        ' With Width 100 and a text width of 30, x = 50 - 15 = 35.
                        x = (Me.Width / 2) - (sz.Width / 2)

                    Case AlignmentModus.MiddleRight
                        ' If the text is wider than the control, x becomes negative and the start
                        ' of the text is clipped on the left.
                        x = Me.Width - sz.Width

                End Select

            Else

                ' The control is resized inside the paint handler and the text stays at (0,0). The
                ' extra 2 pixels of height give the text some room. CInt rounds the measured
                ' float.
                Me.Width = CInt(sz.Width)
                Me.Height = CInt(sz.Height + 2)

            End If

            'Schrift neu Zeichnen
            e.Graphics.DrawString(Text, Me.Font, br, CSng(x), CSng(y))

        End Using

    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' A Transparent BackColor always takes the plain Clear path, even when the gradient flag
        ' is set.
        If _DrawGradient_Background AndAlso Not Me.BackColor = Color.Transparent Then

            'Hintergrund ausgefüllt mit Farbverlauf
            Dim uColorUp As Color
            Dim uColorDown As Color

            ' Int16 lets the ±60 offset go outside 0..255 without overflow before the clamping
            ' below.
            Dim uFarbWert_R As Int16
            Dim uFarbWert_G As Int16
            Dim uFarbWert_B As Int16

            ' Pass 0 brightens each channel by 60 for the top colour, and pass 1 darkens it by 60
            ' for the bottom. Example: (100,200,240) gives top (160,255,255) after clamping and
            ' bottom (40,140,180).
            For i As Integer = 0 To 1

                uFarbWert_R = Me.BackColor.R
                uFarbWert_G = Me.BackColor.G
                uFarbWert_B = Me.BackColor.B

                uFarbWert_R += 60S * If(i = 0, 1S, -1S)
                uFarbWert_G += 60S * If(i = 0, 1S, -1S)
                uFarbWert_B += 60S * If(i = 0, 1S, -1S)

                If uFarbWert_R < 0S Then uFarbWert_R = 0S Else If uFarbWert_R > 255S Then uFarbWert_R = 255S
                If uFarbWert_G < 0S Then uFarbWert_G = 0S Else If uFarbWert_G > 255S Then uFarbWert_G = 255S
                If uFarbWert_B < 0S Then uFarbWert_B = 0S Else If uFarbWert_B > 255S Then uFarbWert_B = 255S

                If i = 0 Then
                    uColorUp = Color.FromArgb(CInt(uFarbWert_R), CInt(uFarbWert_G), CInt(uFarbWert_B))
                Else
                    uColorDown = Color.FromArgb(CInt(uFarbWert_R), CInt(uFarbWert_G), CInt(uFarbWert_B))
                End If

            Next

            ' The gradient runs vertically from the lighter top colour to the darker bottom colour
            ' over the whole control.
            Dim gc As New Resco.Drawing.GradientColor(uColorUp, uColorDown, Resco.Drawing.FillDirection.Vertical)
            Resco.Drawing.GraphicsEx.DrawGradient(e.Graphics, gc, New Rectangle(0, 0, Me.Width, Me.Height))

        Else

            'Normaler Hintergrund
            e.Graphics.Clear(Me.BackColor)

        End If

    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

End Class
