' Designer-side part of the form class: it declares the component container, some controls and
' private state fields, and overrides Dispose to release the container before the base form cleans
' up.
Option Explicit On

Imports Resco.Controls
Imports NorbeTia.Formeln
Imports System.Collections.Generic
Imports NorbeTia.Formeln.Formeln
Imports Softlock

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmBogenschnitt
    Inherits MideVo_Controls.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit dispose, not during finalization, and only
        ' if a container exists.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Base cleanup runs in every case, after the container.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmbNeupunktArt_Dummy As ItemCombobox_MideVo
    Friend WithEvents Item1_XY As Resco.Controls.DetailView.Item
    Friend WithEvents Item2_XY As Resco.Controls.DetailView.Item

    Private _Berechnung As KreisBogenschnitt

    Private _Verarbeite_Tastendruck As Boolean

    Private _Zuletzt_Selektiertes_Control As Object

    Private _Position_aktuell As Integer

    Private _Bearbeiten_Modus As Boolean

    Private _Berechnung_zum_Bearbeiten As Berechnung

    Private _Berechnung_Ausgangswerte As Berechnungsschritt

End Class
