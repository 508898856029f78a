' Part of a form that disposes of the designer's component container along with the form, and
' declares its text box, link, combo box and detail-view item controls. It also declares private
' fields for a calculation object, the last selected control, a current position and an edit mode,
' which the rest of the class uses.
Imports NorbeTia.Basis.Berechnungen

Imports NorbeTia.Formeln.Formeln
Imports Resco.Controls.AdvancedList
Imports NorbeTia.Formeln
Imports System.Globalization.CultureInfo

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmKreis_Geraden_Schnitt
    Inherits MideVo_Controls.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only disposes components when called with disposing True, and skips it when the designer
        ' created no container, which leaves the field Nothing.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Base disposal runs in every case, so the form's own resources are released even without
        ' a component container.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtPNR_2 As ItemTextBox_MideVo
    Friend WithEvents txtPNR_3 As ItemTextBox_MideVo
    Friend WithEvents txtPNR_N As ItemTextBox_MideVo
    Friend WithEvents cmdNeupunktposition As ItemLink_MideVo
    Friend WithEvents cmbNeupunktArt_Dummy As ItemCombobox_MideVo
    Friend WithEvents Item1_XY As Resco.Controls.DetailView.Item
    Friend WithEvents Item2_XY As Resco.Controls.DetailView.Item
    Friend WithEvents Item3_XY As Resco.Controls.DetailView.Item

    Dim _Berechnung As KreisGeradenschnitt



    Private _PP1 As Ortho


    Private _Verarbeite_Tastendruck As Boolean
    Private _Zuletzt_Selektiertes_Control As Object

    Private _Position_aktuell As Integer

    Private _Bearbeiten_Modus As Boolean
    Private _Berechnung_zum_Bearbeiten As Berechnung
    Private _Berechnung_Ausgangswerte As Berechnungsschritt


End Class
