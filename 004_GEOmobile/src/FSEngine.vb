''' <summary>
''' Full-screen switch for the program's window: InitFullScreen takes the active window,
''' DoFullScreen(True) shows it without frame over the whole screen, DoFullScreen(False) gives it
''' back its frame and window state.
''' </summary>
Public Class FSEngine

    Private _Fenster As System.Windows.Forms.Form
    Private _Rahmen As FormBorderStyle = FormBorderStyle.Sizable
    Private _Zustand As FormWindowState = FormWindowState.Normal
    Private _Vollbild As Boolean = False

    Public Sub InitFullScreen()
        Dim Fenster As System.Windows.Forms.Form = System.Windows.Forms.Form.ActiveForm
        If Fenster Is Nothing AndAlso Application.OpenForms.Count > 0 Then Fenster = Application.OpenForms(Application.OpenForms.Count - 1)
        If Fenster IsNot _Fenster Then
            _Fenster = Fenster
            _Vollbild = False
        End If
    End Sub

    Public Sub DoFullScreen(ByVal Vollbild As Boolean)
        If _Fenster Is Nothing OrElse _Fenster.IsDisposed OrElse Vollbild = _Vollbild Then Exit Sub
        If Vollbild Then
            _Rahmen = _Fenster.FormBorderStyle
            _Zustand = _Fenster.WindowState
            _Fenster.FormBorderStyle = FormBorderStyle.None
            _Fenster.WindowState = FormWindowState.Maximized
        Else
            _Fenster.FormBorderStyle = _Rahmen
            _Fenster.WindowState = _Zustand
        End If
        _Vollbild = Vollbild
    End Sub

End Class
