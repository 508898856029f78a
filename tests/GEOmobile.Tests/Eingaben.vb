' Test-only: answers the program's input box (ctrlInputbox in the non-modal overlay form that
' Funktionen.Inputbox polls), which Dialoge (modal windows only) does not reach.
Imports System.Windows.Forms
Imports System.Reflection
Imports GEO_mobile

Public Module Eingaben
    Private ReadOnly _texte As New Queue(Of String)
    Private WithEvents _uhr As Timer

    ''' <summary>Queues texts: each next input box gets one typed in and confirmed with OK (Nothing: cancel).</summary>
    Public Sub Eingeben(ParamArray texte() As String)
        For Each t In texte : _texte.Enqueue(t) : Next
        If _uhr Is Nothing Then
            _uhr = New Timer With {.Interval = 100}
            _uhr.Start()
        End If
    End Sub

    Private Sub _uhr_Tick(sender As Object, e As EventArgs) Handles _uhr.Tick
        If _texte.Count = 0 Then Return
        For Each f As Form In Application.OpenForms
            Dim c As ctrlInputbox = f.Controls.OfType(Of ctrlInputbox).FirstOrDefault()
            If c Is Nothing OrElse c.DialogResult <> DialogResult.None Then Continue For
            Dim t As String = _texte.Dequeue()
            If t Is Nothing Then
                c.DialogResult = DialogResult.Cancel
            Else
                Programmstart.Element(Of Control)(c, "TextBox1").Text = t
                c.GetType().GetMethod("cmdOK_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {Nothing, EventArgs.Empty})
            End If
            Return
        Next
    End Sub
End Module
