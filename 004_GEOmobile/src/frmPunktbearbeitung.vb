' Declares the state of a point-editing form that inherits MideVo_Controls.Form. The fields are
' the detail-view items, the toolbar and its buttons, a timer, the current point with its Lage and
' Höhe, record positions and several mode and cache fields. Every control field is declared
' WithEvents, so a method with a Handles clause is bound to whichever object the field holds at
' the moment. Dispose frees the component container and the toolbar background bitmap before
' handing off to the base form. Option Strict Off applies to the whole file, so implicit narrowing
' conversions and late binding compile here.
Option Explicit On
Option Strict Off

Imports MideVo_Controls
Imports Resco.Location.CF3
Imports OpenNETCF
Imports OpenNETCF.Windows.Forms
Imports NorbeTia.Formeln
Imports NorbeTia.Sprache
Imports NorbeTia.Tachymeter
Imports System.Math

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPunktbearbeitung
    Inherits MideVo_Controls.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' With WithEvents, assigning a new object to one of these fields detaches handlers from the
    ''' old object and attaches them to the new one. Assigning Nothing leaves the field's handlers
    ''' unbound.
    ''' </summary>
    Friend WithEvents DetailView1 As GEO_mobile.DetailView_MideVo
    Friend WithEvents HeaderLagen As Resco.Controls.DetailView.Item
    ''' <summary>
    ''' The point number is a text item, while the coordinates below are numeric items. Values typed
    ''' into txtPNR are not restricted to numbers by the item type.
    ''' </summary>
    Friend WithEvents txtPNR As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtY As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents txtX As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents ItemPageBreak1 As GEO_mobile.ItemPageBreak_MideVo
    Friend WithEvents txtALKIS_ABM As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtZ As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents HeaderHöhen As Resco.Controls.DetailView.Item
    Friend WithEvents txtLagenALKIS_Genauigkeit As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtLagenALKIS_Koordstatus As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtLagenALKIS_Description As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents ItemPageBreak2 As GEO_mobile.ItemPageBreak_MideVo
    ''' <summary>
    ''' The Lagen and Höhen coordinates use the same numeric item type as txtY, txtX and txtZ, so
    ''' they accept the same kinds of input.
    ''' </summary>
    Friend WithEvents txtLagen_Y As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents txtLagen_X As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents txtHöhen_Z As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents ItemPageBreak3 As GEO_mobile.ItemPageBreak_MideVo
    ''' <summary>
    ''' The toolbar's background bitmap is kept separately in _Toolbar_Background_Image, which is
    ''' why Dispose releases it explicitly.
    ''' </summary>
    Friend WithEvents ToolbarControl1 As Resco.Controls.CommonControls.ToolbarControl
    Friend WithEvents cmdLöschen As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents cmdNeu As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents cmdLinks As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents cmdRechts As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents cmdBearbeiten As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents cmdSuche As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents ToolbarItem1 As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents ToolbarItem2 As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents ToolbarItem3 As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents ToolbarItem4 As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents ToolbarItem5 As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents Item2 As Resco.Controls.DetailView.Item
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderLagenPosition As Resco.Controls.DetailView.Item
    Friend WithEvents Item5 As Resco.Controls.DetailView.Item
    Friend WithEvents Item4 As Resco.Controls.DetailView.Item
    Friend WithEvents Item6 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderHöhenPosition As Resco.Controls.DetailView.Item
    Friend WithEvents Item7 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderLagenAnzahl As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderHöhenAnzahl As Resco.Controls.DetailView.Item
    Friend WithEvents Item8 As Resco.Controls.DetailView.Item
    Friend WithEvents Item9 As Resco.Controls.DetailView.Item
    Friend WithEvents Item10 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderLagenPNR As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderHöhenPNR As Resco.Controls.DetailView.Item
    Friend WithEvents cmdOK As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents cmdAbbrechen As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents ToolbarItem6 As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents ToolbarItem7 As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents txtALKIS_Genauigkeit As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtALKIS_Koordstatus As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtALKIS_Description As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents HeaderPunkteVerwalten1 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderPunkteverwalten2 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderPunkteverwalten3 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPageBreak4 As GEO_mobile.ItemPageBreak_MideVo
    Friend WithEvents Item11 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbALKIS_OA As GEO_mobile.ItemCombobox_MideVo
    Friend WithEvents cmbLST As GEO_mobile.ItemCombobox_MideVo
    Friend WithEvents cmbLagen_LST As GEO_mobile.ItemCombobox_MideVo
    Friend WithEvents cmbHöhen_HST As GEO_mobile.ItemCombobox_MideVo
    Friend WithEvents cmbHST As GEO_mobile.ItemCombobox_MideVo
    Friend WithEvents txtSY As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents Item12 As Resco.Controls.DetailView.Item
    ''' <summary>
    ''' A System.Windows.Forms.Timer raises Tick on the thread that runs the form's message loop, so
    ''' its handler can touch these controls directly without marshalling.
    ''' </summary>
    Friend WithEvents tmr_Eingabe_ABC As System.Windows.Forms.Timer
    Friend WithEvents HeaderPunktePosition As Resco.Controls.DetailView.Item
    Friend WithEvents cmdSpringe_zu_NeuAlt_Punkt As GEO_mobile.ItemLink_MideVo
    Friend WithEvents ToolbarItem8 As Resco.Controls.CommonControls.ToolbarItem
    Friend WithEvents Item13 As Resco.Controls.DetailView.Item
    Friend WithEvents Item14 As Resco.Controls.DetailView.Item
    Friend WithEvents Item15 As Resco.Controls.DetailView.Item

    ''' <summary>
    ''' Integer fields here start at 0 and Boolean fields start at False until code assigns them.
    ''' </summary>
    Private _Position_vor_Neuanlage As Integer


    'Neuanlage/Editieren von Einzelpunkten
    Private _Einzelpunktmodus As Boolean
    Private _Einzelmodus_P_L_H As Integer

    'Aktueller Punkt
    Private _Punkt_aktuell As Punkt
    Private Lage_aktuell As Lage
    Private Höhe_aktuell As Höhe

    'Position der Datensätze
    Private _Position_Punkt As Integer
    ''' <summary>
    ''' Lagen and Höhen each keep their own position, separate from _Position_Punkt. Moving through
    ''' one list therefore does not by itself change the others.
    ''' </summary>
    Private _Position_Lagen As Integer
    Private _Position_Höhen As Integer

    'Punktsuche
    Private _Springe_zu_PNR_ist_Altpunkt As Boolean
    ''' <summary>
    ''' Two flags are kept, one for the target of a jump and one for the point last shown. This lets
    ''' the target's Altpunkt state differ from that of the point on screen.
    ''' </summary>
    Private _zuletzt_angezeigte_PNR_ist_Altpunkt As Boolean

    'Sonstige private Variablen
    Private _Punkte_wurden_bearbeitet As Boolean
    Private _Toolbar_Abgebrochen As Boolean

    'Auswahlhilfe
    ''' <summary>
    ''' Because this is typed as Object and Option Strict is Off, member access on it is late-bound.
    ''' A wrong member name or type shows up only at run time, not at compile time.
    ''' </summary>
    Private _Auswahlhilfe_Item As Object

    'Lagestati-Cache (um das Laden der Lagen und deren Lagestati zu beschleunigen)
    Private _Projekt_Lagestati_Cache As List(Of Lagestatus)

    'Hintergrundbild der Toolbar
    Private _Toolbar_Background_Image As System.Drawing.Bitmap

    'Punkte-Einzelmodus: Fokus bei neuem Punkt immer auf PNR setzen?
    Private _Punkt_Einzelpunktmodus_Fokus_auf_PNR As Boolean

    'Punkte-Einzelmodus: LST & HST im Einzelmodus änderbar?
    Private _Punkt_Einzelpunktmodus_LST_HST_änderbar As Boolean

    'Punktbearbeitung: hier vor dem Wechsel zur Grafik zurückkehren?

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed members are released only when disposing is True, following the standard Dispose
        ' pattern. When the call comes from a finalizer, these objects may already be finalized.
        ' components is tested for Nothing first, because calling Dispose on Nothing would throw.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' A Bitmap holds an unmanaged GDI handle, so it is disposed here deterministically rather
        ' than waiting for garbage collection. The field is not reset to Nothing, so a repeated
        ' Dispose calls Bitmap.Dispose again.
        If disposing AndAlso _Toolbar_Background_Image IsNot Nothing Then
            _Toolbar_Background_Image.Dispose()
        End If
        ' The base call comes last and runs regardless of the disposing value. This lets the
        ' inherited form release its own resources after this class's extra objects are gone.
        MyBase.Dispose(disposing)
    End Sub

End Class
