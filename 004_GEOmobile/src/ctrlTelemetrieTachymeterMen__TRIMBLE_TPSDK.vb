' Designer-side half of a Windows Forms user control that declares its component container,
' designer-placed combo boxes and detail view items, and private state fields, and releases the
' container in Dispose.
Option Strict On
Option Explicit On
Option Infer Off

Imports NorbeTia.Tachymeter
Imports NorbeTia.Formeln
Imports NorbeTia.Basis
Imports NorbeTia.Tachymeter.Telegramme.Tachymeter_Telegramm
Imports NorbeTia.Platforminfo.GEO_Input
Imports is_Array = NorbeTia.Formeln.Tabellen_Funktionen
Imports std = NorbeTia.Formeln.standardfunktionen
Imports Parameter = NorbeTia.Basis.Parameter
Imports System.ComponentModel
Imports OpenNETCF.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ctrlTelemetrieTachymeterMenü_TRIMBLE_TPSDK
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' May remain Nothing when the designer adds no components, which Dispose checks for.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents cmbMessmodus As GEO_mobile.ItemCombobox_MideVo
    Friend WithEvents Item18 As Resco.Controls.DetailView.Item
    Friend WithEvents Item19 As Resco.Controls.DetailView.Item
    Friend WithEvents Item20 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbCheckIDModus As GEO_mobile.ItemCombobox_MideVo

    ''' <summary>
    ''' Set to the same value as _max_Hz_V_Speed below.
    ''' </summary>
    Private Const _Hz_V_Speed As Double = 1
    Private Const _max_Hz_V_Speed As Double = 1


    Private _Joystick_Aktiv As Boolean
    Private _Joystick_genutzt As Boolean
    Private _Joystick_verbunden As Boolean

    Private _Batteriestatus As Double


    Private _ist_abgebrochen As Boolean

    Private _Lockstatus_ein As Boolean
    Private _Tracklight_ein As Boolean
    Private _ATR_ein As Boolean

    ''' <summary>
    ''' Reference fields default to Nothing, so code reading them must handle an unset selection.
    ''' </summary>
    Private _zuletzt_selektierter_Button As Resco.Controls.OutlookControls.ImageButton
    Private _zuletzt_selektiertes_Item As Resco.Controls.DetailView.Item

    '' Regelt ob während der Winkelmessung weitere Abfragen hereinkommen dürfen die den Tachymeter blockieren würden...

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only on explicit disposal (disposing True), not on the
        ' finalizer path.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs in every case, after the owned components, so the base control always frees its own
        ' resources.
        MyBase.Dispose(disposing)
    End Sub
End Class
