''' <summary>
''' A composite control that shows a ctrlLibelle beside two labels with its length and cross values
''' to four decimals. It also has an optional button that calls Tachymetertreiber.Laserlot_An_Aus.
''' Aktiv forwards to the shared ctrlLibelle.Aktiv, so it switches polling for every such control at
''' once. The labels change only when the inner control raises NeueWerte. The button's starting
''' state is read from the driver on the first Resize.
''' </summary>
Public Class ctrlLibelle_mit_Werten

    Public Shared Property Aktiv() As Boolean
        Get
            Return ctrlLibelle.Aktiv
        End Get
        Set(ByVal Wert As Boolean)
            ctrlLibelle.Aktiv = Wert
        End Set
    End Property
    Public Property Laserlot_aktivierbar() As Boolean
        Get
            Return cmdLaserlot.Visible
        End Get
        Set(ByVal value As Boolean)
            cmdLaserlot.Visible = value
        End Set
    End Property
    Private Sub Aktualisieren() Handles CtrlLibelle1.NeueWerte
        Try
            ' Dashes appear only when the last reading failed and both stored values are exactly
            ' 0. If a failure follows good readings, those earlier values stay displayed.
            If CtrlLibelle1.ermittle_Neigungswinkel_ERFOLG = False AndAlso CtrlLibelle1.CrossIncline = 0 AndAlso CtrlLibelle1.LengthIncline = 0 Then
                lbLängs.Text = "-"
                lbQuer.Text = "-"
            Else
                lbLängs.Text = CtrlLibelle1.LengthIncline.ToString("0.0000")
                lbQuer.Text = CtrlLibelle1.CrossIncline.ToString("0.0000")
            End If
        Catch exA As Exception
        End Try
    End Sub
    Private Sub ctrlLibelle_mit_Werten_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' By default the inner control fills the area to the right of its Left edge at full
        ' height, and the button sits 10 px above the bottom.
        CtrlLibelle1.Size = New Size(Me.Width - CtrlLibelle1.Left, Me.Height)
        cmdLaserlot.Top = Me.Height - cmdLaserlot.Height - 10
        If ist_Hochformat_Bildschirm() Then
            ' In portrait the inner control becomes a square of side Width − 125×factor, centred
            ' vertically. For example, Width 480 with factor 2 gives a side of 230 at x = 250.
            CtrlLibelle1.Size = New Size(CInt(Me.Width - (125 * Skalierungsfaktor_X)), CInt(Me.Width - (125 * Skalierungsfaktor_X)))
            CtrlLibelle1.Location = New Point(CInt(125 * Skalierungsfaktor_X), CInt((Me.Height / 2) - (CtrlLibelle1.Height / 2)))
        End If
        ' The driver is queried only once, and an exception counts as switched off.
        If _Laserlot_initialisiert = False Then
            Try
                _Laserlot_eingeschaltet = Tachymetertreiber.Laserlot_Status()
            Catch ex As Exception
                _Laserlot_eingeschaltet = False
            End Try
            If _Laserlot_eingeschaltet Then
                cmdLaserlot.Text = "Laserlot aus"
            Else
                cmdLaserlot.Text = "Laserlot an"
            End If
            _Laserlot_initialisiert = True
        End If
    End Sub
    Private _Laserlot_initialisiert As Boolean = False
    Private _Laserlot_eingeschaltet As Boolean = False

    Private Sub cmdLaserlot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLaserlot.Click
        ' The local state flips before the driver call, and the button text always names the
        ' action the next click will perform.
        _Laserlot_eingeschaltet = Not _Laserlot_eingeschaltet
        If _Laserlot_eingeschaltet Then
            cmdLaserlot.Text = "Laserlot aus"
            Tachymetertreiber.Laserlot_An_Aus(True)
        Else
            cmdLaserlot.Text = "Laserlot an"
            Tachymetertreiber.Laserlot_An_Aus(False)
        End If
    End Sub

#Region "Konstruktor"
    Public Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        If ist_Hochformat_Bildschirm() = False Then
            ' Skalieren runs only in landscape and only when the horizontal factor is above 1.
            If Skalierungsfaktor_X > 1 Then
                Skalieren(Me, 0, 0)
            End If
        End If
    End Sub
#End Region
End Class
