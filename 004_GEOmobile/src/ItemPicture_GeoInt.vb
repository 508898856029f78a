' Non-interactive DetailView item that paints a bitmap over the base text area at native size,
' stretched into the text bounds, or into a freely set rectangle. The color of the bitmap's
' top-left pixel can be keyed out as transparent. Setting Image or AutoTransparent marks that key
' as stale, and the next draw rebuilds or clears it once.
Imports Resco.Controls.DetailView
Imports System.Drawing.Imaging

Public NotInheritable Class ItemPicture_MideVo
    Inherits Item

#Region " Variablen "
    ''' <summary>
    ''' Kept across draws; it carries the transparency color key into every DrawImage call.
    ''' </summary>
    Private _Image_Attributes As New ImageAttributes
    ''' <summary>
    ''' Full source rectangle of the current image, read only by free positioning.
    ''' </summary>
    Private _Image_Rectangle As Rectangle
    Private _Image As Bitmap
    Private _Stretch_Image As Boolean = True
    ''' <summary>
    ''' Stale flag for the color key; starting True makes the first draw set the key up.
    ''' </summary>
    Private _AutoTransparent_prüfen As Boolean = True
    Private _AutoTransparent As Boolean = True
    Private _XY_Position_auf_Detailview As Rectangle
    Private _freie_Positionierung As Boolean = False

#End Region

#Region " Eigenschaften "

    Public Property Image() As Bitmap
        Get
            Return _Image
        End Get
        Set(ByVal Value As Bitmap)
            _Image = Value
            If Value IsNot Nothing Then _Image_Rectangle = New Rectangle(0, 0, Value.Width, Value.Height)
            ' A new image gets its own color key at the next draw.
            _AutoTransparent_prüfen = True
        End Set
    End Property
    ''' <summary>
    ''' Das Bild automatische der Item-Größe anpassen 
    ''' </summary>
    Public Property Stretch_Image() As Boolean
        Get
            Return _Stretch_Image
        End Get
        Set(ByVal Value As Boolean)
            _Stretch_Image = Value
        End Set
    End Property


    ''' <summary>
    ''' soll der Pixel(0;0) als transparente Farbe verwendet werden?
    ''' </summary>
    Public Property AutoTransparent() As Boolean
        Get
            Return _AutoTransparent
        End Get
        Set(ByVal Value As Boolean)
            _AutoTransparent = Value
            _AutoTransparent_prüfen = True
        End Set
    End Property
#End Region

#Region " Public "

    Protected Overrides Sub DrawItemTextArea(ByVal gr As System.Drawing.Graphics, ByRef textBounds As System.Drawing.Rectangle)
        MyBase.DrawItemTextArea(gr, textBounds)

        ' The key is only rebuilt when flagged. Pixel (0,0) as both low and high bound makes
        ' exactly that color transparent. Without an image the flag is still cleared, and setting
        ' Image raises it again.
        If _AutoTransparent_prüfen Then
            If Not _AutoTransparent Then
                _Image_Attributes.ClearColorKey()
            Else
                If _Image IsNot Nothing Then
                    _Image_Attributes.SetColorKey(_Image.GetPixel(0, 0), _Image.GetPixel(0, 0))
                End If
            End If
            _AutoTransparent_prüfen = False
        End If

        If _Image IsNot Nothing Then

            ' Without free positioning, textBounds decides placement: native size anchored at its
            ' top-left corner, or the whole image scaled into it when Stretch_Image is on.
            If freie_Positionierung = False Then
                If Not Stretch_Image Then
                    Dim dest As Rectangle = New Rectangle(textBounds.X, textBounds.Y, _Image.Width, _Image.Height)
                    gr.DrawImage(_Image, dest, 0, 0, _Image.Width, _Image.Height, GraphicsUnit.Pixel, _Image_Attributes)
                Else
                    gr.DrawImage(_Image, textBounds, 0, 0, _Image.Width, _Image.Height, GraphicsUnit.Pixel, _Image_Attributes)
                End If
            Else
                ' Free positioning ignores textBounds and scales the whole image into
                ' XY_Position_auf_Detailview.
                gr.DrawImage(_Image, XY_Position_auf_Detailview, _Image_Rectangle.X, _Image_Rectangle.Y, _Image_Rectangle.Width, _Image_Rectangle.Height, GraphicsUnit.Pixel, _Image_Attributes)
            End If

        End If
    End Sub


    Public Property XY_Position_auf_Detailview() As Rectangle
        Get
            Return _XY_Position_auf_Detailview
        End Get
        Set(ByVal Value As Rectangle)
            _XY_Position_auf_Detailview = Value
        End Set
    End Property

    ''' <summary>
    ''' Always reports False and ignores assignments, so the item stays disabled.
    ''' </summary>
    Public Overrides Property Enabled() As Boolean
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Public Property freie_Positionierung() As Boolean
        Get
            Return _freie_Positionierung
        End Get
        Set(ByVal Value As Boolean)
            _freie_Positionierung = Value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Pictures are drawn without an item border.
    ''' </summary>
    Public Sub New()
        ItemBorder = Resco.Controls.DetailView.ItemBorder.None
    End Sub
End Class
