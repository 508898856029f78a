' Holds the designer-generated half of a form together with its private working state. The form
' shows a combo box, an advanced list, a detail view with two item check boxes, text-box items and
' a link item, plus image buttons and an active check box. The list has four row templates that
' share one cell layout: a button cell, two text cells, an image cell and four more text cells.
' The Variablen region adds the state of a re-evaluation run, such as abort and skip flags, an
' index, counters and an update counter, along with the calculation objects that run uses.
Imports MideVo_Controls
Imports GeoPLease_Base
Imports NorbeTia.Formeln
Imports NorbeTia.ML_Basisklassen
Imports NorbeTia.Messungsworkflow
Imports NorbeTia.Platforminfo

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMesswerte_Editieren
    Inherits MideVo_Controls.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container exists only when the designer created components. The check keeps a form
        ' without any from throwing, and skips releasing managed objects during finalization, when
        ' disposing is False.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs on every path, even when there is no container, so the base form still releases its
        ' own controls and handles.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are declared WithEvents, Handles clauses can bind to them. Assigning a
    ''' new control to one of them moves those bindings from the old instance to the new one.
    ''' </summary>
    Friend WithEvents cmdOK As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents advancedList1 As MideVo_Controls.AdvancedList_MideVo
    Friend WithEvents cmbMessstapel As System.Windows.Forms.ComboBox
    Friend WithEvents cmdBearbeiten As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents chkAktiv As MideVo_Controls.CheckBox_MideVo
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Items of the detail view. The header items, the check-box items and the text-box items are
    ''' all hosted by DetailView1 rather than placed on the form directly.
    ''' </summary>
    Friend WithEvents HeaderMeßstapel As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderTitel As Resco.Controls.DetailView.Item
    Friend WithEvents DetailView1 As GEO_mobile.DetailView_MideVo
    Friend WithEvents cmdNeuAuswerten_DV As GEO_mobile.ItemLink_MideVo
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents lbErgebnisseAusgeben As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents lbMittelungPunktcodes As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents chkAusgabe As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents chkMittelung_Punktcodes As Resco.Controls.DetailView.ItemCheckBox
    ''' <summary>
    ''' The first of the four templates. The cell fields that follow each template belong to it, in
    ''' the order button cell, two text cells, image cell and four text cells.
    ''' </summary>
    Friend WithEvents RowTemplate As Resco.Controls.AdvancedList.RowTemplate
    Friend WithEvents Nummer_mit_Checkbox As Resco.Controls.AdvancedList.ButtonCell
    Friend WithEvents TextCell1 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell2 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents imgInfo As Resco.Controls.AdvancedList.ImageCell
    Friend WithEvents TextCell3 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell4 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell5 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell6 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents RowTemplateSelektiert As Resco.Controls.AdvancedList.RowTemplate
    Friend WithEvents Nummer_mit_Checkbox2 As Resco.Controls.AdvancedList.ButtonCell
    Friend WithEvents TextCell7 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell8 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents ImageCell1 As Resco.Controls.AdvancedList.ImageCell
    Friend WithEvents TextCell9 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell10 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell11 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell12 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents RowTemplate_Inaktiv As Resco.Controls.AdvancedList.RowTemplate
    Friend WithEvents Nummer_mit_Checkbox3 As Resco.Controls.AdvancedList.ButtonCell
    Friend WithEvents TextCell13 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell14 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents ImageCell2 As Resco.Controls.AdvancedList.ImageCell
    Friend WithEvents TextCell15 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell16 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell17 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell18 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents RowTemplateSelektiert_Inaktiv As Resco.Controls.AdvancedList.RowTemplate
    Friend WithEvents Nummer_mit_Checkbox4 As Resco.Controls.AdvancedList.ButtonCell
    Friend WithEvents TextCell19 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell20 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents ImageCell3 As Resco.Controls.AdvancedList.ImageCell
    Friend WithEvents TextCell21 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell22 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell23 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents TextCell24 As Resco.Controls.AdvancedList.TextCell
    Friend WithEvents cmdGrafik As MideVo_Controls.ImageButton_MideVo

    ''' <summary>
    ''' An Integer field, so it starts at 0 until code assigns it.
    ''' </summary>
    Private _PageUpDown_Scroll As Integer

#Region "Variablen"


    Private _Default_LST As String
    Private _Default_HST As String
    ''' <summary>
    ''' Declared without New, so the list is Nothing until it is assigned. Code that adds defaults
    ''' has to create it first.
    ''' </summary>
    Private _Default_optionale_LSTs As List(Of String)

    ''' <summary>
    ''' Both flags start False when the form is constructed.
    ''' </summary>
    Private _Neuauswertung_Abbruch As Boolean
    Private _Berechnung_überspringen As Boolean

    ''' <summary>
    ''' Both counters start at 0 for each new form instance.
    ''' </summary>
    Private _Aktuelle_Berechnung_Index As Integer
    Private _Anzahl_Punkte_berechnet As Integer

    Private Anzahl_zu_berechnende_Neupunkte_Kreisbogenberechnung_als_1_zählen As Boolean
    ''' <summary>
    ''' Starts False. Like the other fields here, it keeps its value only for the lifetime of this
    ''' form instance.
    ''' </summary>
    Private _Neuauswertung_läuft As Boolean
    Private _Update_Zähler As Integer

    ''' <summary>
    ''' Each of these calculation objects is Nothing until it is assigned, so it has to be created
    ''' before its first use.
    ''' </summary>
    Private _KP_Berechnung As Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung
    Private _Bogenberechnung As Global.NorbeTia.Formeln.Formeln.ZwischenPunktberechnung
    Private _Bogenschnitt As Global.NorbeTia.Formeln.Formeln.KreisBogenschnitt
    Private _Geraden_Parallelenschnitt As Global.NorbeTia.Formeln.Formeln.Geradenschnitt
    Private _Kreis_Geradenschnitt As Global.NorbeTia.Formeln.Formeln.KreisGeradenschnitt
    ''' <summary>
    ''' TrafoVar is a type nested inside Polarpunktberechnung_MideVo, the same class that types the
    ''' field on the next line.
    ''' </summary>
    Private _Transformation_Paßpunkte As Polarpunktberechnung_MideVo.TrafoVar
    Private _Transformation As Polarpunktberechnung_MideVo

#End Region

End Class
