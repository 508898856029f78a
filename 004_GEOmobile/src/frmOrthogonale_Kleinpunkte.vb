' Declares part of a form: its Dispose override, the control fields and the state fields shared by
' the rest of the class. Dispose frees the designer component container and then hands off to the
' base form. The controls are declared WithEvents, so handlers elsewhere in the class can attach
' to them through Handles clauses. The state fields hold two input points A and E, each with
' separate position and height parts, a list of new points with a current position, a calculation
' object, and Boolean flags for editing, saving, completion and running states.
Option Strict Off

Imports System.Math
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmOrthogonale_Kleinpunkte
    Inherits MideVo_Controls.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is only touched when disposing is True, meaning the call came from Dispose
        ' and not from finalization. The Nothing check covers a form that never created a
        ' component container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call always runs, even when the container is absent, so the form's own
        ' resources are still released.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets event handlers bind to these controls by name; reassigning a field moves
    ''' those bindings to the new object.
    ''' </summary>
    Friend WithEvents cmdLöschen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents txtZ As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPicture_Speichern1 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern2 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern11 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern12 As ItemPicture_MideVo
    Friend WithEvents txtPNR_A As ItemTextBox_MideVo
    Friend WithEvents txtPNR_E As ItemTextBox_MideVo
    Friend WithEvents txtPNR_N As ItemTextBox_MideVo
    Friend WithEvents cmdNeupunktposition As ItemLink_MideVo
    Friend WithEvents ItemPageBreak_MideVo1 As ItemPageBreak_MideVo
    Friend WithEvents HeaderAbsteckung As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderAbsteckung2 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPicture_Speichern21 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern22 As ItemPicture_MideVo
    Friend WithEvents Item11 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_Absteckung As ItemLink_MideVo
    Friend WithEvents txtPNR_Absteckung As ItemTextBox_MideVo
    Friend WithEvents Item12 As Resco.Controls.DetailView.Item
    Friend WithEvents txtLinie_Absteckung As Resco.Controls.DetailView.Item
    Friend WithEvents txtLinie_seitl_Absteckung As Resco.Controls.DetailView.Item
    Friend WithEvents Item13 As Resco.Controls.DetailView.Item
    Friend WithEvents Item14 As Resco.Controls.DetailView.Item
    Friend WithEvents txtY_Absteckung As Resco.Controls.DetailView.Item
    Friend WithEvents txtX_Absteckung As Resco.Controls.DetailView.Item
    Friend WithEvents Item16 As Resco.Controls.DetailView.Item
    Friend WithEvents txtSY_Absteckung As Resco.Controls.DetailView.Item
    Friend WithEvents txtABM_Absteckung As Resco.Controls.DetailView.Item
    Friend WithEvents Item17 As Resco.Controls.DetailView.Item
    Friend WithEvents txtGST_Absteckung As Resco.Controls.DetailView.Item
    Friend WithEvents txtDES_Absteckung As Resco.Controls.DetailView.Item
    Friend WithEvents Item19 As Resco.Controls.DetailView.Item
    Friend WithEvents txtKST_Absteckung As Resco.Controls.DetailView.Item
    Friend WithEvents txtOA_Absteckung As Resco.Controls.DetailView.Item
    Friend WithEvents cmdAbsteckung_Abbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAbsteckung_Übernehmen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents ItmAbsteckung_nicht_vorhanden As Resco.Controls.DetailView.Item
    Friend WithEvents cmbNeupunktArt_Dummy As ItemCombobox_MideVo
    Friend WithEvents ItemA_XY As Resco.Controls.DetailView.Item
    Friend WithEvents ItemE_XY As Resco.Controls.DetailView.Item

    Const _nicht_definiert = "n. def"             'Wird als Maske dargestellt, wenn kein Wert abgespeichert ist

    ''' <summary>
    ''' Calculation object for the small-point computation, declared without an instance; it must be
    ''' assigned before use.
    ''' </summary>
    Dim _KP_Berechnung As Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung
    Dim _Punkt_A As Punkt
    Dim _Punkt_E As Punkt
    ''' <summary>
    ''' Each endpoint keeps its position (Lage) and height (Höhe) in separate fields next to the
    ''' Punkt itself, so the three can be read independently.
    ''' </summary>
    Dim _Punkt_A_Lage As Lage
    Dim _Punkt_A_Höhe As Höhe
    Dim _Punkt_E_Lage As Lage
    Dim _Punkt_E_Höhe As Höhe
    ''' <summary>
    ''' The new points of the calculation; Leeren keeps one entry at index 0.
    ''' </summary>
    Dim _Neupunkte As New List(Of Neupunkt)
    Dim _Verarbeite_Tastendruck As Boolean
    Dim _Zuletzt_Selektiertes_Control As Object
    Dim _Position_aktuell As Integer        'Es muss festgehalten werden, welcher Neupunkt gerade bearbeitet wird

    Dim _Bearbeiten_Modus As Boolean        'Es muss unterschieden werden, ob die Berechnung neu ist, oder ob sie bearbeitet wird.
    ''' <summary>
    ''' Used together with _Bearbeiten_Modus: it holds the existing calculation being edited.
    ''' </summary>
    Dim _Berechnung_zum_Bearbeiten As Berechnung
    ''' <summary>
    ''' Stores the starting values of the calculation as a single calculation step.
    ''' </summary>
    Dim _Berechnung_Ausgangswerte As Berechnungsschritt

    Dim _Speichern_aktiv As Boolean
    ''' <summary>
    ''' Kept apart from _Speichern_aktiv so that a save state that was never set up can be told from
    ''' one that is switched off.
    ''' </summary>
    Dim _Speichern_Status_initialisiert As Boolean
    ''' <summary>
    ''' Remembers the last new-point number text involved in completion, paired with the flag on the
    ''' next line.
    ''' </summary>
    Dim _PNR_N_zuletzt_in_Vervollständigung As String
    Dim _PNR_wird_vervollständigt As Boolean
    Dim _Auswahlhilfe_angezeigt As Boolean
    Dim _Auswahlhilfe_Item As Object
    Dim _txtPNR_LostFocus_läuft As Boolean
    Dim _Neupunkt_Anzeige_wird_aufgebaut As Boolean
    Dim _Berechnung_Läuft As Boolean            'True, während eine Berechnung abläuft
    Dim _Seite1_dirty As Boolean
End Class
