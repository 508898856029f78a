''' <summary>
''' Pick list as a dialog: the rows of an own value list with up to four columns. With a filter
''' list the dialog first shows only the rows whose filter value is True; a button switches to all
''' rows and back. Gewählter_Index counts the rows as listed at the time of the choice.
''' </summary>
Public Class frmAuswahlhilfe
    Inherits MideVo_Controls.Form

    Private WithEvents lvWerte As New ListView
    Private WithEvents cmdFilter As New Button
    Private WithEvents cmdOK As New Button
    Private WithEvents cmdAbbrechen As New Button

    Private _Werte As New List(Of String)
    Private _Spalten As New List(Of List(Of String))
    Private _Filter As List(Of Boolean)
    Private _Text_alle As String = ""
    Private _Text_gefiltert As String = ""
    Private _Zeilen As New List(Of Integer)

    ''' <summary>True when every row is listed, False when only the filtered rows are.</summary>
    Public Property Punktwahl_alle_Punkte_werden_gelistet As Boolean = True

    Public Sub New()
        Me.Text = "Auswahl"
        Me.KeyPreview = True
        lvWerte.View = View.Details
        lvWerte.FullRowSelect = True
        lvWerte.MultiSelect = False
        lvWerte.HideSelection = False
        lvWerte.Dock = DockStyle.Fill
        Dim Leiste As New FlowLayoutPanel
        Leiste.Dock = DockStyle.Bottom
        Leiste.AutoSize = True
        cmdOK.Text = "OK"
        cmdAbbrechen.Text = "Abbrechen"
        Leiste.Controls.AddRange(New Control() {cmdOK, cmdAbbrechen, cmdFilter})
        Me.Controls.Add(lvWerte)
        Me.Controls.Add(Leiste)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdAbbrechen
    End Sub

    ''' <summary>
    ''' Fills the list. Werte gives the first column and the value returned; Werte2 to Werte4 are
    ''' further columns (Nothing: column left out). Filter (one flag per row) with Filter_aktiv
    ''' starts with the filtered rows; the point, position and height lists stay with the caller.
    ''' </summary>
    Public Sub init_eigene_Werteliste(ByVal Werte As List(Of String), ByVal Vorwahl As String, ByVal Überschrift As String,
                                      ByVal Werte2 As List(Of String), ByVal Werte3 As List(Of String), ByVal Werte4 As List(Of String),
                                      ByVal Spaltenüberschrift_1 As String, ByVal Spaltenüberschrift_2 As String,
                                      ByVal Spaltenüberschrift_3 As String, ByVal Spaltenüberschrift_4 As String,
                                      ByVal Punkte As List(Of Punkt), ByVal Lagen As List(Of Lage), ByVal Höhen As List(Of Höhe),
                                      ByVal Filter As List(Of Boolean), ByVal Filter_aktiv As Boolean,
                                      ByVal Text_alle As String, ByVal Text_gefiltert As String)
        Me.Text = Überschrift
        _Werte = If(Werte, New List(Of String))
        _Spalten = New List(Of List(Of String))
        lvWerte.Columns.Clear()
        lvWerte.Columns.Add(Spaltenüberschrift_1, -2)
        Dim Listen() As List(Of String) = {Werte2, Werte3, Werte4}
        Dim Köpfe() As String = {Spaltenüberschrift_2, Spaltenüberschrift_3, Spaltenüberschrift_4}
        For i As Integer = 0 To 2
            If Listen(i) IsNot Nothing Then
                _Spalten.Add(Listen(i))
                lvWerte.Columns.Add(Köpfe(i), -2)
            End If
        Next
        _Filter = Filter
        _Text_alle = Text_alle
        _Text_gefiltert = Text_gefiltert
        cmdFilter.Visible = (_Filter IsNot Nothing)
        Punktwahl_alle_Punkte_werden_gelistet = Not (Filter_aktiv AndAlso _Filter IsNot Nothing)
        Liste_füllen(Vorwahl)
    End Sub

    Private Sub Liste_füllen(ByVal Vorwahl As String)
        lvWerte.BeginUpdate()
        lvWerte.Items.Clear()
        _Zeilen.Clear()
        For i As Integer = 0 To _Werte.Count - 1
            If Not Punktwahl_alle_Punkte_werden_gelistet AndAlso Not (i < _Filter.Count AndAlso _Filter(i)) Then Continue For
            Dim Zeile As New ListViewItem(_Werte(i))
            For Each Spalte As List(Of String) In _Spalten
                Zeile.SubItems.Add(If(i < Spalte.Count, Spalte(i), ""))
            Next
            lvWerte.Items.Add(Zeile)
            _Zeilen.Add(i)
            If Vorwahl <> "" AndAlso _Werte(i) = Vorwahl Then Zeile.Selected = True
        Next
        If lvWerte.SelectedItems.Count = 0 AndAlso lvWerte.Items.Count > 0 Then lvWerte.Items(0).Selected = True
        lvWerte.EndUpdate()
        ' The button offers the other view.
        cmdFilter.Text = If(Punktwahl_alle_Punkte_werden_gelistet, _Text_gefiltert, _Text_alle)
    End Sub

    ''' <summary>Row of the choice, counted in the list as shown; -1 without a choice.</summary>
    Public Function Gewählter_Index() As Integer
        If lvWerte.SelectedIndices.Count = 0 Then Return -1
        Return lvWerte.SelectedIndices(0)
    End Function

    ''' <summary>First-column value of the chosen row; empty without a choice.</summary>
    Public Function Gewählte_Bezeichnung() As String
        Dim Index As Integer = Gewählter_Index()
        If Index < 0 Then Return String.Empty
        Return _Werte(_Zeilen(Index))
    End Function

    Private Sub cmdFilter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFilter.Click
        Punktwahl_alle_Punkte_werden_gelistet = Not Punktwahl_alle_Punkte_werden_gelistet
        Liste_füllen(Gewählte_Bezeichnung())
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click, lvWerte.ItemActivate
        If Gewählter_Index() < 0 Then Exit Sub
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAbbrechen.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
