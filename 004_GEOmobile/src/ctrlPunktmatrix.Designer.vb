<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlPunktmatrix
    Inherits System.Windows.Forms.Control

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If disposing Then
                If g_attribute IsNot Nothing Then g_attribute.Dispose()
                If pen_1_A IsNot Nothing Then pen_1_A.Dispose()
                If brush_A IsNot Nothing Then brush_A.Dispose()
                If bmp IsNot Nothing Then bmp.Dispose()
                If tmr_Position IsNot Nothing Then tmr_Position.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tmr_Position = New System.Windows.Forms.Timer()
        Me.SuspendLayout()
        '
        'tmr_Position
        '
        Me.tmr_Position.Enabled = True
        Me.tmr_Position.Interval = 1000
        '
        'ctrlPunktmatrix
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Name = "ctrlPunktmatrix"
        Me.Size = New System.Drawing.Size(320, 240)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tmr_Position As System.Windows.Forms.Timer
End Class
