' Holds the shared state of the main form that manages lookup tables for a device reached through
' the OpenNETCF RAPI desktop library: in-memory record lists, one BindingSource per table, and
' paired device and local path strings for each XML or INI file. The constructor runs a fixed
' sequence: TLS setup, a decimal-separator check, creation of the RAPI_Wrapper, grid and binding
' setup, then styling. A failure in the separator check or the device wrapper ends the process.
' Boolean fields record whether files were loaded, installations initialized and edits are
' pending.
Option Explicit On
Option Strict On
Imports System.Threading
Imports System
Imports System.Collections.Generic
Imports OpenNETCF.Desktop.Communication
Imports System.Xml
Imports System.Globalization
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Math
Imports System.Drawing
Imports Janus.Windows.GridEX.EditControls
Imports Janus.Windows.GridEX
Imports System.Windows.Forms
Imports Janus.Windows.UI.StatusBar
Imports Janus.Windows.UI.Tab
Imports Janus.Windows.UI.CommandBars
Imports Janus.Windows.EditControls
Imports GSMessagebox

Imports Nini
Imports Nini.Config

Partial Public Class frmMain

    Inherits System.Windows.Forms.Form

    Public Programmname As String = "NorbeTia Verwaltung"

    ''' <summary>
    ''' Backing field for Dirty; it starts False, so a freshly built form reports no pending
    ''' changes.
    ''' </summary>
    Dim _dirty As Boolean = False

    Dim _Symbolcodes As List(Of Symbolcode) = New List(Of Symbolcode)
    Private _Reflektorhöhen As New List(Of Reflektorhoehe)
    Private _Exzentren As New List(Of Exzentrum)
    Private _Prismen As New List(Of Prisma)
    Dim _Abmarkungsarten As List(Of Abmarkungsart) = New List(Of Abmarkungsart)
    Dim _Herkuenfte As List(Of Herkunft) = New List(Of Herkunft)
    Dim _Genauigkeitsstufen As List(Of Genauigkeitsstufe) = New List(Of Genauigkeitsstufe)
    Dim _Koordinatenstatus As List(Of EinKoordinatenstatus) = New List(Of EinKoordinatenstatus)
    Dim _Bemerkungen As List(Of Bemerkung) = New List(Of Bemerkung)
    Dim _Meßstapel As List(Of Meßstapel) = New List(Of Meßstapel)
    Dim _Lagestati As List(Of StandardWert) = New List(Of StandardWert)
    Dim _Höhenstati As List(Of Höhenstatus) = New List(Of Höhenstatus)
    Dim _Linienarten_G8L As List(Of Linienart_G8L) = New List(Of Linienart_G8L)

    ''' <summary>
    ''' Filled with Funktionen.GEOINT_Installation entries; it is separate from the BindingSources
    ''' below.
    ''' </summary>
    Dim _GEOINT_Installationen As List(Of Funktionen.GEOINT_Installation) = New List(Of Funktionen.GEOINT_Installation)

    ''' <summary>
    ''' Declared WithEvents so the form can handle the wrapper's events; it is assigned once in the
    ''' constructor.
    ''' </summary>
    Private WithEvents Device As RAPI_Wrapper

    Dim _Compact_Framework_35_installiert As Boolean = False

    Dim _GetDeviceName_Zähler As Integer = 0

    Dim _DeviceName As String = "..."

    ''' <summary>
    ''' Each step below depends on the one before, so their order must be kept.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Funktionen.SetTlsVersions()

        Try

            ' If the current culture's decimal separator is not a comma, the user is told and the
            ' process is killed at once, so no later constructor step runs.
            If CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator <> "," Then
                GsMessageBox.Show("Bitte die Regionaleinstellungen in der Systemsteuerung überprüfen!" & vbCrLf & vbCrLf & "Idealerweise sollte 'Deutsch (Deutschland)' eingestellt sein." & vbCrLf & "In jedem Fall ist das Komma als Dezimaltrennzeichen einzutragen." & vbCrLf & vbCrLf & "Das Verwaltungsprogramm wird jetzt beendet.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Process.GetCurrentProcess.Kill()
            End If
        Catch ex As Exception
            ' An exception from the check is swallowed; Stop breaks only under a debugger,
            ' otherwise construction simply continues.
            If System.Diagnostics.Debugger.IsAttached Then Stop
        End Try

        ' If creating the RAPI_Wrapper throws, the modal frmRAPIMeldung dialog is shown and the
        ' process is killed, so code after this block can rely on Device being set.
        Try
            Device = New RAPI_Wrapper
        Catch ex As Exception
            Using frmRAPIMeldung As frmRAPIMeldung = New frmRAPIMeldung
                frmRAPIMeldung.ShowDialog()
            End Using
            Process.GetCurrentProcess.Kill()
        End Try

        ' A failure while building the LST grid or the bindings is reported through Fehlermeldung,
        ' but construction continues and styling still runs.
        Try
            DataGridView_LST_aufbauen()
            Update_DataBindings()
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Initialisieren der XML-Tabellen!")
        End Try

        ' Styling runs last, after the grid and bindings exist.
        initialisiere_Style(Me)

    End Sub

    ''' <summary>
    ''' One BindingSource per table, declared WithEvents so handlers can react to binding changes.
    ''' </summary>
    Dim WithEvents BS_LST As New BindingSource
    Dim WithEvents BS_HST As New BindingSource

    Dim WithEvents BS_SY As New BindingSource
    Dim WithEvents BS_RH As New BindingSource
    Dim WithEvents BS_Exzentren As New BindingSource
    Dim WithEvents BS_Prismen As New BindingSource

    Dim WithEvents BS_ABM As New BindingSource
    Dim WithEvents BS_DES As New BindingSource

    Dim WithEvents BS_GST As New BindingSource
    Dim WithEvents BS_KST As New BindingSource

    Dim WithEvents BS_Bemerkungen As New BindingSource

    Dim WithEvents BS_Meßstapel As New BindingSource

#Region "Device-Dateien-Variable"

    ''' <summary>
    ''' Device-side file paths, empty until assigned.
    ''' </summary>
    Dim _Device_LST_xml As String = String.Empty
    Dim _Device_HST_xml As String = String.Empty

    Dim _Device_SY_xml As String = String.Empty
    Dim _Device_RH_xml As String = String.Empty

    Dim _Device_Exzentren_xml As String = String.Empty
    Dim _Device_Prismen_xml As String = String.Empty

    Dim _Device_ABM_xml As String = String.Empty
    Dim _Device_DES_xml As String = String.Empty

    Dim _Device_GST_xml As String = String.Empty
    Dim _Device_KST_xml As String = String.Empty

    Dim _Device_Bemerkungen_xml As String = String.Empty

    Dim _Device_Meßstapel_xml As String = String.Empty

    Dim _Device_GEOINT_ini As String = String.Empty

    Dim _Device_Linienarten_G8L As String = String.Empty

    ''' <summary>
    ''' Local counterparts of the device paths above, also empty until assigned.
    ''' </summary>
    Dim _lokal_LST_xml As String = String.Empty
    Dim _lokal_HST_xml As String = String.Empty

    Dim _lokal_SY_xml As String = String.Empty
    Dim _lokal_RH_xml As String = String.Empty
    Dim _lokal_Exzentren_xml As String = String.Empty
    Dim _lokal_Prismen_xml As String = String.Empty

    Dim _lokal_ABM_xml As String = String.Empty
    Dim _lokal_DES_xml As String = String.Empty

    Dim _lokal_GST_xml As String = String.Empty
    Dim _lokal_KST_xml As String = String.Empty

    Dim _lokal_Bemerkungen_xml As String = String.Empty

    Dim _lokal_Meßstapel_xml As String = String.Empty

    Dim _lokal_GEOINT_ini As String = String.Empty

    Dim _lokal_Linienarten_G8L As String = String.Empty

    Dim _keine_Dateien_Meldung_angezeigt As Boolean = False

#End Region

    Dim _Sicherung_in_INI_eingestellt As Boolean = False

    Dim _Dateien_geladen As Boolean = False

#Region "Tabcontrol Installationen"

    Dim _Installationen_initialisiert As Boolean = False

#End Region

    Dim _Anzahl_Dateien_zum_Kopieren As Integer = 0

    Dim _lvInstallationen_Buttons As List(Of Update_Button) = New List(Of Update_Button)

    Dim _letzter_Devicename As String = String.Empty
    Dim _letzter_Pfad As String = String.Empty

#Region "AUTOgraf-Variable"

    Dim _AUTOgraf_Linienarten_wurden_bearbeitet As Boolean = False

#End Region

    Public Property Dirty() As Boolean
        Get
            Return _dirty
        End Get
        Set(ByVal Value As Boolean)
            ' Writes only when the value actually changes; no change event is raised here.
            If _dirty <> Value Then
                _dirty = Value
            End If
        End Set

    End Property

    Public ReadOnly Property Tablet_Version() As Boolean
        Get
            ' Passes through Funktionen.Tablet_Version without caching it.
            Return Funktionen.Tablet_Version
        End Get
    End Property

    Public ReadOnly Property Device_IP_Adresse() As String
        Get
            ' Always returns an empty string.
            Return String.Empty
        End Get
    End Property

End Class
