' Designer-generated part of a keyboard entry form, holding its disposal override, the designer's
' component container, WithEvents fields for Resco keyboard key descriptors and a clear button,
' plus two private flags.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmTastatur
    Inherits MideVo_Controls.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is released only on explicit disposal; finalizer calls skip it, and a form
        ' without container components leaves it Nothing.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Base disposal runs on every call, after the container is released.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers bind to these keys through Handles clauses.
    ''' </summary>
    Friend WithEvents KeyDescriptor76 As Resco.Controls.Keyboard.KeyDescriptor
    Friend WithEvents KeyDescriptor77 As Resco.Controls.Keyboard.KeyDescriptor
    Friend WithEvents KeyDescriptor78 As Resco.Controls.Keyboard.KeyDescriptor
    Friend WithEvents KeyDescriptor79 As Resco.Controls.Keyboard.KeyDescriptor
    Friend WithEvents KeyDescriptor80 As Resco.Controls.Keyboard.KeyDescriptor
    Friend WithEvents KeyDescriptor81 As Resco.Controls.Keyboard.KeyDescriptor
    Friend WithEvents cmdLeeren As MideVo_Controls.ImageButton_MideVo

    Private _ist_PNR_Feld As Boolean
    Private _nur_numerisch As Boolean

End Class
