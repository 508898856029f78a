' Declares the designer half of a form, derived from MideVo_Controls.Form, that holds a
' DetailView_MideVo of items split by three page breaks, two SmartGrids with their columns and
' styles, combo boxes, text and numeric inputs, links and image buttons. Every control is declared
' Friend WithEvents, so event handlers written with a Handles clause can attach to them and other
' code in the same assembly can reach them. Dispose releases the components container, and a group
' of private fields keeps the form's state between event handlers.
Imports Resco.Controls.DetailView
Imports Resco.Controls.SmartGrid
Imports Resco.Controls.AdvancedComboBox
Imports Resco.Controls.AdvancedTree
Imports Resco.Classes.StringUtils
Imports Resco.Controls.CustomKeyboard.Dataentry
Imports MideVo_Controls
Imports NorbeTia_Formeln

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTransformation
    Inherits MideVo_Controls.Form

#Region " Windows Form Designer generated code "

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call, so the container is released only
        ' then and not on the finalizer path.
        If disposing Then
            ' components stays Nothing when no container was created for the form, and this guard
            ' keeps Dispose from failing in that case.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base class Dispose runs on both paths, whether disposing is True or False, so the
        ' base form always does its own cleanup after the container is released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The DetailView that hosts every Resco.Controls.DetailView.Item declared below, including the
    ''' three page-break items that divide it into separate sections.
    ''' </summary>
    Friend WithEvents DetailView1 As DetailView_MideVo
    Friend WithEvents HeaderTitel As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderEingabePaßpunkte As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPageBreak1 As ItemPageBreak_MideVo
    Friend WithEvents HeaderTitel2 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPageBreak2 As ItemPageBreak_MideVo
    Friend WithEvents HeaderTitel3 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPageBreak3 As ItemPageBreak_MideVo
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbLST_alt As ItemCombobox_MideVo
    Friend WithEvents Item2 As Resco.Controls.DetailView.Item
    Friend WithEvents itmLST_neu As Resco.Controls.DetailView.Item
    ''' <summary>
    ''' Grid_Paßpunkte has the four columns colNr, colPNR_alt, colPNR_neu and colAktiv declared just
    ''' below, and StylePNR, StyleTitel and StyleNr are the styles available to it.
    ''' </summary>
    Friend WithEvents Grid_Paßpunkte As Resco.Controls.SmartGrid.SmartGrid
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdSeiteWechseln As ItemLink_MideVo
    Friend WithEvents colNr As Resco.Controls.SmartGrid.Column
    Friend WithEvents colPNR_alt As Resco.Controls.SmartGrid.Column
    Friend WithEvents colPNR_neu As Resco.Controls.SmartGrid.Column
    Friend WithEvents colAktiv As Resco.Controls.SmartGrid.Column
    Friend WithEvents StylePNR As Resco.Controls.SmartGrid.Style
    Friend WithEvents StyleTitel As Resco.Controls.SmartGrid.Style
    Friend WithEvents StyleNr As Resco.Controls.SmartGrid.Style
    Friend WithEvents Item4 As Resco.Controls.DetailView.Item
    Friend WithEvents itmAnzahlPP As Resco.Controls.DetailView.Item
    Friend WithEvents cmbMaßstab As ItemCombobox_MideVo
    Friend WithEvents itmMaxDH As Resco.Controls.DetailView.Item
    Friend WithEvents itmVerdrehung As Resco.Controls.DetailView.Item
    Friend WithEvents cmbRestklaffenVerteilen As ItemCombobox_MideVo
    Friend WithEvents Item5 As Resco.Controls.DetailView.Item
    Friend WithEvents Item6 As Resco.Controls.DetailView.Item
    Friend WithEvents itmFüller_Seite2 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdTrafoSpeichern As ItemLink_MideVo
    Friend WithEvents cmdTransformation As ItemLink_MideVo
    Friend WithEvents cmdStreckendifferenz As ItemLink_MideVo
    ''' <summary>
    ''' Grid_Ergebnisse has the columns colPNR, ColDS, ColDS1 and ColR, with ColDZ declared further
    ''' down, and uses StyleTitelE and StyleNormalE as its styles.
    ''' </summary>
    Friend WithEvents Grid_Ergebnisse As Resco.Controls.SmartGrid.SmartGrid
    Friend WithEvents colPNR As Resco.Controls.SmartGrid.Column
    Friend WithEvents ColDS As Resco.Controls.SmartGrid.Column
    Friend WithEvents ColDS1 As Resco.Controls.SmartGrid.Column
    Friend WithEvents ColR As Resco.Controls.SmartGrid.Column
    Friend WithEvents StyleTitelE As Resco.Controls.SmartGrid.Style
    Friend WithEvents StyleNormalE As Resco.Controls.SmartGrid.Style
    Friend WithEvents itm_DS_Trenner As Resco.Controls.DetailView.Item
    Friend WithEvents itmDS As Resco.Controls.DetailView.Item
    Friend WithEvents itmDS_erlaubt As Resco.Controls.DetailView.Item
    Friend WithEvents itmStrecke As Resco.Controls.DetailView.Item
    Friend WithEvents itm_DS_Trenner_2 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderTitelB As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderTitel2B As Resco.Controls.DetailView.Item
    Friend WithEvents cmbEinzel_oder_Gruppe As ItemCombobox_MideVo
    Friend WithEvents Item8 As Resco.Controls.DetailView.Item
    ''' <summary>
    ''' These four image buttons are ordinary controls rather than DetailView items, so they are
    ''' placed on the form on their own and not as part of the item list.
    ''' </summary>
    Friend WithEvents cmdRechtsNeu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdLinksNeu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdLöschen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdHinzu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Item9 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_alt As ItemLink_MideVo
    Friend WithEvents Item10 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_neu As ItemLink_MideVo
    Friend WithEvents Item11 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbNeupunkt_Art As ItemCombobox_MideVo
    Friend WithEvents Item12 As Resco.Controls.DetailView.Item
    Friend WithEvents txtNeupunkt_SY As ItemTextBox_MideVo
    Friend WithEvents txtNeupunkt_ABM As ItemNumeric_MideVo
    Friend WithEvents Item13 As Resco.Controls.DetailView.Item
    Friend WithEvents txtNeupunkt_GST As ItemNumeric_MideVo
    Friend WithEvents txtNeupunkt_DES As ItemNumeric_MideVo
    Friend WithEvents Item14 As Resco.Controls.DetailView.Item
    Friend WithEvents txtNeupunkt_KST As ItemNumeric_MideVo
    Friend WithEvents cmbNeupunkt_OA As ItemCombobox_MideVo
    Friend WithEvents itmTrennerPaßpunktTrafo As Resco.Controls.DetailView.Item
    ''' <summary>
    ''' Six ItemPicture_MideVo items of the same type, each of which can be referenced separately
    ''' from code.
    ''' </summary>
    Friend WithEvents ItemPicture_Speichern1 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern2 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern11 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern12 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern21 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern22 As ItemPicture_MideVo
    Friend WithEvents txtPNR_alt As ItemTextBox_MideVo
    Friend WithEvents txtPNR_neu As ItemTextBox_MideVo
    Friend WithEvents cmdTitel3B As ItemLink_MideVo
    Friend WithEvents StylePNR_Neupunkt As Resco.Controls.SmartGrid.Style
    Friend WithEvents itmStandpunkthöhe As Resco.Controls.DetailView.Item
    Friend WithEvents ColDZ As Resco.Controls.SmartGrid.Column
    Friend WithEvents cmdGrafik As ItemLink_MideVo
    Friend WithEvents itmAnzahlPunkte1 As Resco.Controls.DetailView.Item
    Friend WithEvents itmAnzahlPunkte2 As Resco.Controls.DetailView.Item
#End Region

    ''' <summary>
    ''' These Boolean flags start as False and these Integer fields start at 0 until code assigns
    ''' them.
    ''' </summary>
    Private _ctrlStrecken_angezeigt As Boolean
    Private _Bearbeiten_Modus As Boolean
    ''' <summary>
    ''' Both calculation fields stay Nothing until they are assigned, so any code that reads them
    ''' must first check that a value has been set.
    ''' </summary>
    Private _Berechnung_zum_Bearbeiten As Berechnung
    Private _Berechnung_Ausgangswerte As Berechnungsschritt
    Private _GridPaßpunkte_Start_Location_Y As Integer

    Private _PNR_Validierung_ohne_ggf_Hinweis As Boolean
    ''' <summary>
    ''' Created with New when the form instance is constructed, so this field refers to a TrafoVar
    ''' object from the start instead of being Nothing.
    ''' </summary>
    Private _Paßpunkte As New Polarpunktberechnung_MideVo.TrafoVar

    Private _Trafo_nur_Ergebnisse_anzeigen As Boolean 'Alle Bedienelemente verstecken und die Ergebnisse anzeigen

#Region "Steuerung Polarpunktberechnung"

    ''' <summary>
    ''' A Const string, fixed at compile time and the same for every instance of the form.
    ''' </summary>
    Private Const LST_Polarpunkt_Transformation As String = "Polar"

#End Region

    ''' <summary>
    ''' An Integer field that starts at 0, kept at class level so its value persists from one event
    ''' to the next.
    ''' </summary>
    Private _Grid_Ergebnisse_MouseDown_Start As Integer

End Class
