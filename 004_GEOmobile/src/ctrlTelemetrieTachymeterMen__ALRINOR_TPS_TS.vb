' Declares part of a user control: it releases the designer's component container on disposal and
' declares the page break, link, camera picture and battery bar fields, plus private state for
' joystick, instrument switches, last selection, prisms and a camera photo. Only Dispose has a
' body here; no shown code reads or writes the private fields.
#Region "Imports"
Imports Resco.Controls
Imports Resco.Controls.DetailView
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Net.Sockets


Imports NorbeTia.Tachymeter
Imports NorbeTia.Tachymeter.ALRINOR_TPS.Globale_Variablen_TPS
Imports NorbeTia.Tachymeter.ALRINOR_TPS.LibGeoCom
Imports NorbeTia.Tachymeter.ALRINOR_TPS
#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ctrlTelemetrieTachymeterMenü_ALRINOR_TPS_TS
    Inherits System.Windows.Forms.UserControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer components are released only on an explicit dispose with a created container;
        ' with disposing False, managed objects are left alone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Base disposal runs in every case, after the components.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ItemPageBreak_MideVo5 As ItemPageBreak_MideVo
    Friend WithEvents Item17 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdFoto As ItemLink_MideVo
    Friend WithEvents picKamera As System.Windows.Forms.PictureBox
    Friend WithEvents pbBatterie As Resco.Controls.ProgressBar.ProgressBar

#Region "Konstanten"
  Private Const Text_ATR_fest As String = "laut INI"
#End Region

#Region "Variable"
  ''' <summary>
  ''' Step size in degrees; 0.5 / 0.025 gives 20 steps up to the maximum below.
  ''' </summary>
  Private Const _Hz_V_Speed As Double = 0.025 '°
  Private Const _max_Hz_V_Speed As Double = 0.5 'Grad
  Private _Joystick_Aktiv As Boolean
  Private _Joystick_genutzt As Boolean
  Private _Joystick_verbunden As Boolean
  Private _Batteriestatus As Double
  Private _ist_abgebrochen As Boolean

  ''' <summary>
  ''' Each instrument switch has its own Boolean flag.
  ''' </summary>
  Private _Lockstatus_ein As Boolean
  Private _Tracklight_ein As Boolean
  Private _ATR_ein As Boolean
  Private _Laserpointer_ein As Boolean

  ''' <summary>
  ''' Keeps the last selected button and detail item.
  ''' </summary>
  Private _zuletzt_selektierter_Button As Resco.Controls.OutlookControls.ImageButton
  Private _zuletzt_selektiertes_Item As Resco.Controls.DetailView.Item

  Private _Prismen As List(Of Parameter.Prisma_aus_XML)

  Private _Kamerafoto As Bitmap
#End Region

End Class
