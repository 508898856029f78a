''' <summary>
''' Wraps the CtrlPunktmatrix1 child control, keeps it sized to this control, and re-raises its four
''' events (point chosen with nearby points, point deselected, line chosen, line deselected) to this
''' control's subscribers. Panel1 holds scroll offsets, and each time an offset is set it raises
''' Neu_zeichnen, which this control answers by invalidating the child so it repaints.
''' </summary>
Public Class ctrlPunktmatrix_mit_Scrolling
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Declared WithEvents and created with the control, so Panel1_Neu_zeichnen handles its
    ''' Neu_zeichnen event from construction on.
    ''' </summary>
    Public WithEvents Panel1 As New GEO_mobile.Scrolling_Panel_Wrapper

    Private Sub ctrlPunktmatrix_mit_Scrolling_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The child takes the full width and height; its location is left unchanged.
        Me.CtrlPunktmatrix1.Size = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)
    End Sub

    Public Event Punkt_gewählt(ByVal P As Punktmatrix.Punkt, ByVal Punkte_im_Umkreis As List(Of Punktmatrix.Punkt))
    Public Event Punkt_abgewählt(ByVal P As Punktmatrix.Punkt)
    Public Event Linie_gewählt(ByVal L As Punktmatrix.Linie)
    Public Event Linie_abgewählt(ByVal L As Punktmatrix.Linie)

    Private Sub CtrlPunktmatrix1_Punkt_gewählt(ByVal P As Punktmatrix.Punkt, ByVal Punkte_im_Umkreis As System.Collections.Generic.List(Of Punktmatrix.Punkt)) Handles CtrlPunktmatrix1.Punkt_gewählt
        RaiseEvent Punkt_gewählt(P, Punkte_im_Umkreis)
    End Sub

    Private Sub CtrlPunktmatrix1_Punkt_abgewählt(ByVal P As Punktmatrix.Punkt) Handles CtrlPunktmatrix1.Punkt_abgewählt
        RaiseEvent Punkt_abgewählt(P)
    End Sub

    Private Sub CtrlPunktmatrix1_Linie_gewählt(ByVal L As Punktmatrix.Linie) Handles CtrlPunktmatrix1.Linie_gewählt
        RaiseEvent Linie_gewählt(L)
    End Sub

    Private Sub CtrlPunktmatrix1_Linie_abgewählt(ByVal L As Punktmatrix.Linie) Handles CtrlPunktmatrix1.Linie_abgewählt
        RaiseEvent Linie_abgewählt(L)
    End Sub

    ''' <summary>
    ''' The handler declares no parameters, which VB's relaxed delegate conversion allows for an
    ''' event that passes sender and e. Invalidate only schedules a repaint.
    ''' </summary>
    Private Sub Panel1_Neu_zeichnen() Handles Panel1.Neu_zeichnen
        Me.CtrlPunktmatrix1.Invalidate()
    End Sub

End Class

''' <summary>
''' Stores a scroll position and its maxima but draws nothing; whoever handles Neu_zeichnen does the
''' redrawing.
''' </summary>
Public Class Scrolling_Panel_Wrapper

    Public Event Neu_zeichnen(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' The getter converts the Long offsets with CInt, which throws an OverflowException outside
    ''' the Integer range. The setter writes both backing fields directly, so Neu_zeichnen is raised
    ''' once rather than twice.
    ''' </summary>
    Public Property AutoScrollPosition() As Point
        Get
            Return New Point(CInt(Scrolling_X), CInt(Scrolling_Y))
        End Get
        Set(ByVal value As Point)
            _Scrolling_X = value.X
            _Scrolling_Y = value.Y
            ' Neu_zeichnen is raised with Nothing for both sender and e, so handlers cannot rely
            ' on either.
            RaiseEvent Neu_zeichnen(Nothing, Nothing)
        End Set
    End Property

    Private _Scrolling_X As Long
    Public Property Scrolling_X() As Long
        Get
            Return _Scrolling_X
        End Get
        Set(ByVal Value As Long)
            _Scrolling_X = Value
            RaiseEvent Neu_zeichnen(Nothing, Nothing)
        End Set
    End Property

    Private _Scrolling_Y As Long
    Public Property Scrolling_Y() As Long
        Get
            Return _Scrolling_Y
        End Get
        Set(ByVal Value As Long)
            _Scrolling_Y = Value
            RaiseEvent Neu_zeichnen(Nothing, Nothing)
        End Set
    End Property

    ''' <summary>
    ''' The maxima are only stored: setting them raises no event, and none of the offset setters
    ''' clamps against them.
    ''' </summary>
    Private _Scrolling_X_Maximum As Long
    Public Property Scrolling_X_Maximum() As Long
        Get
            Return _Scrolling_X_Maximum
        End Get
        Set(ByVal Value As Long)
            _Scrolling_X_Maximum = Value
        End Set
    End Property

    Private _Scrolling_Y_Maximum As Long
    Public Property Scrolling_Y_Maximum() As Long
        Get
            Return _Scrolling_Y_Maximum
        End Get
        Set(ByVal Value As Long)
            _Scrolling_Y_Maximum = Value
        End Set
    End Property

End Class
