' Partial user control that declares child controls, a component container released in Dispose,
' and private fields holding measurement, joystick and toggle state between calls.
Imports OpenNETCF.IO
Imports Resco.Controls.OutlookControls
Imports NorbeTia.Tachymeter.Parameter
Imports NorbeTia.Tachymeter.Kommando

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Public Class ctrlTelemetrieTachymeterMenü_SOKKIA
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components stays Nothing when no designer components were added, so it is checked first;
        ' the check on disposing keeps managed objects from being touched during finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs whether disposing is True or False, so the base control always releases its own
        ' resources.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdMessung_R As MideVo_Controls.ImageButton_MideVo

    Friend WithEvents cmbMessmodus As GEO_mobile.ItemCombobox_MideVo
    Friend WithEvents Item18 As Resco.Controls.DetailView.Item
    Friend WithEvents Item19 As Resco.Controls.DetailView.Item
    Friend WithEvents HScrollBar_Joystick_Geschwindigkeit As Resco.Controls.ScrollBar.HScrollBar
    Friend WithEvents Item20 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbCheckIDModus As ItemCombobox_MideVo

    ''' <summary>
    ''' The three joystick flags are independent Booleans and all start False.
    ''' </summary>
    Private _Joystick_Aktiv As Boolean
    Private _Joystick_genutzt As Boolean
    Private _Joystick_verbunden As Boolean

    Private _Batteriestatus As Double

    ''' <summary>
    ''' The list stays Nothing until it is assigned, so readers must check for Nothing.
    ''' </summary>
    Private _Prismen As List(Of Global.NorbeTia.Tachymeter.Parameter.Prisma_aus_XML)

    Private _ist_abgebrochen As Boolean

    Private _Lockstatus_ein As Boolean
    Private _Tracklight_ein As Boolean
    Private _ATR_ein As Boolean
    Private _Laserpointer_ein As Boolean

    Private _zuletzt_selektierter_Button As ImageButton
    Private _zuletzt_selektiertes_Item As Resco.Controls.DetailView.Item
End Class
