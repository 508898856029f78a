' Declares the designer half of a form built on a single detail view. The view holds three
' parallel input groups, each made of a point-number link, a text box, Y and X header rows and a
' combined XY row. It also holds result items for a length and two radius labels, and a page of
' inputs for new points: a count, a length, a starting number, a kind and further attributes. Page
' breaks split these pages, and two image buttons hold OK and cancel. Dispose releases the
' designer container before the base form. The class-level fields at the end keep form state
' between events.
Imports NorbeTia.Basis
Imports NorbeTia.Platforminfo
Imports NorbeTia.Formeln
Imports MideVo_Controls
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmBogenberechnung
    Inherits MideVo_Controls.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container may be Nothing when no container-owned parts were added. Checking
        ' disposing keeps managed cleanup out of the finalizer path, where it is False.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Base disposal runs whether or not disposing is True, so the inherited form always
        ' releases its own resources after the container.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Every item declared below is placed inside this view. WithEvents allows Handles clauses to
    ''' attach directly to each item.
    ''' </summary>
    Friend WithEvents DetailView1 As DetailView_MideVo
    Friend WithEvents HeaderTitel As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderTitel2 As Resco.Controls.DetailView.Item
    Friend WithEvents Item4 As Resco.Controls.DetailView.Item
    ''' <summary>
    ''' The first of three matching groups: this link, Header1Pkt_Y, Header1Pkt_X, txtPNR_1 and
    ''' Item1_XY. The second and third groups repeat the pattern with suffixes 2 and 3.
    ''' </summary>
    Friend WithEvents cmdPNR_1 As ItemLink_MideVo
    Friend WithEvents Header1Pkt_Y As Resco.Controls.DetailView.Item
    Friend WithEvents Header1Pkt_X As Resco.Controls.DetailView.Item
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_2 As ItemLink_MideVo
    Friend WithEvents Header2Pkt_Y As Resco.Controls.DetailView.Item
    Friend WithEvents Header2Pkt_X As Resco.Controls.DetailView.Item
    Friend WithEvents Item2 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdPNR_3 As ItemLink_MideVo
    Friend WithEvents Header3Pkt_Y As Resco.Controls.DetailView.Item
    Friend WithEvents Header3Pkt_X As Resco.Controls.DetailView.Item
    Friend WithEvents Item5 As Resco.Controls.DetailView.Item
    Friend WithEvents lbBogenlänge As Resco.Controls.DetailView.Item
    Friend WithEvents lbR1 As Resco.Controls.DetailView.Item
    Friend WithEvents lbR2 As Resco.Controls.DetailView.Item
    Friend WithEvents Item10 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdSeiteWechseln As ItemLink_MideVo
    ''' <summary>
    ''' Together with ItemPageBreak2, this splits the view into separate pages for inputs, new
    ''' points and attributes.
    ''' </summary>
    Friend WithEvents ItemPageBreak1 As ItemPageBreak_MideVo
    Friend WithEvents HeaderNeupunkte As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderNeupunktposition As Resco.Controls.DetailView.Item
    Friend WithEvents Item6 As Resco.Controls.DetailView.Item
    Friend WithEvents txtAnzahlBogenpunkte As ItemNumeric_MideVo
    Friend WithEvents txtBogenlänge As ItemNumeric_MideVo
    Friend WithEvents Item7 As Resco.Controls.DetailView.Item
    Friend WithEvents lbYXZ As Resco.Controls.DetailView.Item
    Friend WithEvents Item12 As Resco.Controls.DetailView.Item
    Friend WithEvents txtPNR_N As ItemNumeric_MideVo
    Friend WithEvents Item42 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbOA As ItemCombobox_MideVo
    Friend WithEvents txtSY As ItemTextBox_MideVo
    Friend WithEvents txtABM As ItemNumeric_MideVo
    Friend WithEvents txtGST As ItemNumeric_MideVo
    Friend WithEvents txtDES As ItemNumeric_MideVo
    Friend WithEvents txtKST As ItemNumeric_MideVo
    Friend WithEvents Item11 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPageBreak2 As ItemPageBreak_MideVo
    Friend WithEvents cmdAbbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdOK As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmbNeupunktArt As ItemCombobox_MideVo
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPicture_Speichern1 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern2 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern11 As ItemPicture_MideVo
    Friend WithEvents ItemPicture_Speichern12 As ItemPicture_MideVo
    Friend WithEvents txtPNR_1 As ItemTextBox_MideVo
    Friend WithEvents txtPNR_2 As ItemTextBox_MideVo
    Friend WithEvents txtPNR_3 As ItemTextBox_MideVo
    Friend WithEvents Item1_XY As Resco.Controls.DetailView.Item
    Friend WithEvents Item2_XY As Resco.Controls.DetailView.Item
    Friend WithEvents Item3_XY As Resco.Controls.DetailView.Item


    ''' <summary>
    ''' Dim at class level makes these fields Private. Reference fields start as Nothing and Boolean
    ''' fields start as False until code assigns them.
    ''' </summary>
    Dim _Berechnung As Formeln.ZwischenPunktberechnung
    Dim _Verarbeite_Tastendruck As Boolean
    Dim _Zuletzt_Selektiertes_Control As Object
    Dim _Default_LST As String
    Dim _Default_HST As String

    ''' <summary>
    ''' Starts as False. It pairs with _Berechnung_zum_Bearbeiten, which is Nothing until set.
    ''' </summary>
    Dim _Bearbeiten_Modus As Boolean
    Dim _Berechnung_zum_Bearbeiten As Berechnung

    'Wurden die Speicherbuttons bereits initialisiert
    'Wird der Punkt gerade angepasst


    Dim _Auswahlhilfe_Item As Object

    ''' <summary>
    ''' Holds a Berechnungsschritt, which stays Nothing until assigned.
    ''' </summary>
    Dim _Berechnungschritt_Neupunkte As Berechnungsschritt

End Class
