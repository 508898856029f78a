' Declares part of the partial frmParameter form class, which derives from MideVo_Controls.Form.
' It holds the container-aware Dispose override and the designer-declared detail-view items:
' links, combo boxes, text boxes, separators, a check box and a page break. The form's other part
' binds handlers to these items through WithEvents. It also holds private state: display-text
' constants for connection types, references to three GNSS settings user controls, an untyped
' helper reference, numeric limits and counters, and three Boolean flags.
Option Explicit On
Option Strict On
Imports Nini.Config
Imports NorbeTia
Imports NorbeTia.Formeln
Imports NorbeTia.Basis
Imports NorbeTia.Platforminfo
Imports NorbeTia.GPS
Imports NorbeTia.Tachymeter
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Formeln.Point
Imports System.Collections.Generic

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmParameter
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Container for designer-registered components; it can stay Nothing, which is why Dispose
    ''' tests it before calling into it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#Region "Windows Form-Designer"

    ''' <summary>
    ''' Releases the component container only when disposing is True, because during finalization
    ''' other managed objects must not be touched. The base call runs unconditionally and last, so
    ''' the form frees its own resources after its contained components.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Because these fields are declared WithEvents, handlers declared with Handles attach to
    ''' whatever instance a field holds, and assigning a new instance moves those handlers to it.
    ''' </summary>
    Friend WithEvents ItemGNSS_Trenner_2 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdGNSS_INET_neu As ItemLink_MideVo
    Friend WithEvents cmdGNSS_INET_bearbeiten As ItemLink_MideVo
    Friend WithEvents cmdGNSS_INET_löschen As ItemLink_MideVo
    Friend WithEvents ItemGNSS_Trenner_3 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemGNSS_Trenner_4 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbGNSS_RTK_Profil As ItemCombobox_MideVo
    Friend WithEvents ItemGNSS_Trenner_5 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemGNSS_Trenner_6 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdGNSS_RTK_neu As ItemLink_MideVo
    Friend WithEvents cmdGNSS_RTK_bearbeiten As ItemLink_MideVo
    Friend WithEvents cmdGNSS_RTK_löschen As ItemLink_MideVo
    Friend WithEvents ItemGNSS_Trenner_7 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdGNSS_Einstellungen As ItemLink_MideVo
    Friend WithEvents cmdGNSS_Verbindung As ItemLink_MideVo
    Friend WithEvents Item20 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdGNSS_als_Standard As ItemLink_MideVo
    Friend WithEvents txtGNSS_Seriennummer As ItemTextBox_MideVo
    Friend WithEvents Item24 As Resco.Controls.DetailView.Item
    Friend WithEvents Item25 As Resco.Controls.DetailView.Item
    Friend WithEvents Item26 As Resco.Controls.DetailView.Item
    Friend WithEvents Item27 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdGrund_als_Standard As ItemLink_MideVo
    Friend WithEvents txtPNR_als_nächstes As ItemTextBox_MideVo
    Friend WithEvents Item29 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemGNSS_SchnittstelleTrenner As Resco.Controls.DetailView.Item
    Friend WithEvents ItemTrenner_Erdradius As Resco.Controls.DetailView.Item
    Friend WithEvents ItemTrenner_Faktor As Resco.Controls.DetailView.Item
    Friend WithEvents Item30 As Resco.Controls.DetailView.Item
    Friend WithEvents chkErsterStandpunktÖrtlich_Codierung_auswerten As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents Item31 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbPNR_als_nächstes As ItemCombobox_MideVo
    Friend WithEvents Item32 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbBundesland As ItemCombobox_MideVo
    Friend WithEvents cmbFunkKanal As ItemCombobox_MideVo
    Friend WithEvents cmbFunkNetzwerkID As ItemCombobox_MideVo
    Friend WithEvents ItemGNSS_Platzhalter As Resco.Controls.DetailView.Item
    Friend WithEvents Item33 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbUndulationstabelle As ItemCombobox_MideVo
    Friend WithEvents Item34 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdHSTalsStandard As ItemLink_MideVo
    Friend WithEvents cmdLSTalsStandard As ItemLink_MideVo
    Friend WithEvents Item35 As Resco.Controls.DetailView.Item
    Friend WithEvents itmHSTBeschreibung As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPageBreak_Disto As ItemPageBreak_MideVo
    Friend WithEvents Item36 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbDistotyp As ItemCombobox_MideVo
    Friend WithEvents Item37 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdDisto_Bluetooth As ItemLink_MideVo
    Friend WithEvents cmdDisto_als_Standard As ItemLink_MideVo
    Friend WithEvents Item38 As Resco.Controls.DetailView.Item

#End Region

    ''' <summary>
    ''' Literal display texts for the connection types, kept as constants so every use inside the
    ''' class shares one spelling; editing a value changes that text everywhere it is used.
    ''' </summary>
    Private Const Text_Bluetooth As String = "Bluetooth"
    Private Const Text_TCP_IP As String = "TCP/IP"
    Private Const Text_Funk As String = "Funk"
    Private Const Text_USB As String = "USB"
    Private Const Text_ALRINOR_LongRange_Bluetooth As String = "Long Range Bluetooth"
    Private Const Text_ALRINOR_CTR16_Bluetooth_ALT As String = "Bluetooth (Alrinor CTR16)"

    ''' <summary>
    ''' Each field holds one instance of its user control type and is Nothing until assigned.
    ''' </summary>
    Private _ctrlGNSS_allgemeine_Einstellungen As ctrlGNSS_allgemeine_Einstellungen
    Private _ctrlGNSS_Internetzugang As ctrlGNSS_Internetzugang
    Private _ctrlGNSS_RTK_Profil As ctrlGNSS_RTK_Profil

    ''' <summary>
    ''' Typed as Object so it can refer to any kind of item; under Option Strict On, every use as a
    ''' specific type needs an explicit cast.
    ''' </summary>
    Private _Auswahlhilfe_Item As Object

    ''' <summary>
    ''' The first two fields are Integers and the next three are Doubles, so only the Doubles can
    ''' hold fractional values; the last field takes whole numbers only.
    ''' </summary>
    Private _KQ_Prüfen As Integer
    Private _DOP_Prüfen As Integer
    Private _KQ_Grenzwert As Double
    Private _DOP_Grenzwert As Double
    Private _Epochen_Grenzwert As Double
    Private _Elevationswinkel As Integer

    ''' <summary>
    ''' A Double, so fractional values are kept; it defaults to 0 until assigned.
    ''' </summary>
    Private _Höhenoffset As Double

    ''' <summary>
    ''' A Boolean paired with an Integer count; they default to False and 0 until set.
    ''' </summary>
    Private _Messung_automatisch_beenden As Boolean
    Private _Messung_automatisch_beenden_Epochen As Integer

    ''' <summary>
    ''' These three flags default to False, so each view counts as not shown until code sets its
    ''' flag.
    ''' </summary>
    Private _GNSS_allgemeine_Einstellungen_werden_angezeigt As Boolean

    Private _GNSS_Internetprofil_wird_angezeigt As Boolean

    Private _GNSS_RTK_Profil_wird_angezeigt As Boolean

End Class
