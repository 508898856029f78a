' Lists the current project's photo file names in a one-column grid, shows the selected photo in a
' picture box and lets the user delete photos. Init fills the grid, keeping only names whose file
' exists under the project photo folder, and selects the last row. Foto_Dateinamen_nach_Dialog
' reads the grid back afterwards. Deleting removes the grid row first and then the file on disk.
' The selection handler enables the delete button and clears the picture when no valid photo row
' is selected.
Imports System.IO
Imports Resco.Controls.SmartGrid

Public Class ctrlFotos

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Skalieren(Me, 0, 0)
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Grid_Fotos.Rows.Clear()

    End Sub

    Private _ist_abgebrochen As Boolean

    Public Property ist_Abgebrochen As Boolean
        Get
            Return _ist_abgebrochen
        End Get
        Set(ByVal value As Boolean)
            _ist_abgebrochen = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new list on each read from column 0 of every grid row, in grid order, so it
    ''' reflects any deletions made in the dialog.
    ''' </summary>
    Public ReadOnly Property Foto_Dateinamen_nach_Dialog As List(Of String)
        Get
            Dim Dateinamen As New List(Of String)
            For i = 0 To Grid_Fotos.Rows.Count - 1
                Dateinamen.Add(CStr(Grid_Fotos.Rows.Item(i).Item(0)))
            Next
            Return Dateinamen
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        _ist_abgebrochen = True
    End Sub

    Private _PNR As String = String.Empty
    Private _Fotopfad As String = String.Empty

    ''' <summary>
    ''' Only a real data row counts: no cell, no row, a header row or a negative row index all give
    ''' False.
    ''' </summary>
    Private Function Foto_selektiert() As Boolean ' Gibt zurück, ob der Benutzer aktuell ein Foto ausgewählt hat
        If Grid_Fotos.SelectedCell Is Nothing OrElse _
        Grid_Fotos.SelectedCell.Row Is Nothing OrElse _
        Grid_Fotos.SelectedCell.Row.IsHeader OrElse _
        Grid_Fotos.SelectedCell.RowIndex < 0 Then
            Return False
        End If
        Return True
    End Function

    Private Sub Grid_Fotos_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid_Fotos.SelectionChanged
        cmdFotoLöschen.Enabled = Foto_selektiert()
        If Foto_selektiert() Then
            ' Column 0 holds the bare file name, resolved against the photo folder stored by Init.
            Dim Dateiname As String = Path.Combine(_Fotopfad, CType(Grid_Fotos.SelectedCell.Row(0), String))
            If Not File.Exists(Dateiname) Then
                picFoto.Image = Nothing
            End If
        Else
            picFoto.Image = Nothing
        End If
        picFoto.Invalidate()
    End Sub

    ''' <summary>
    ''' A non-empty PNR with nur_Anzeige hides the add and delete buttons; without a PNR the label
    ''' shows the project name instead.
    ''' </summary>
    Public Sub Init(ByVal Foto_Dateinamen As List(Of String), ByVal PNR As String, Optional ByVal nur_Anzeige As Boolean = False, Optional ByVal Kamera_App_direkt_starten As Boolean = False)
        If PNR IsNot Nothing AndAlso PNR <> String.Empty Then
            If nur_Anzeige Then
                Label1.Text = "Fotos zu PNR " & PNR
                cmdFotoHinzu.Visible = False
                cmdFotoLöschen.Visible = False
            Else
                Label1.Text = "Fotos zur Messung"
                Label1.Text &= " (PNR " & PNR & ")"
            End If
        Else
            Label1.Text = "Fotos zu Projekt '" & Projektname & "'"
        End If

        _PNR = PNR
        ' The selection handler resolves names against this folder, so it works correctly only
        ' after Init has run.
        _Fotopfad = Fotopfad_zum_aktuellen_Projekt()

        For Each Dateiname As String In Foto_Dateinamen
            Dim Vollqualifizierter_Pfad = Path.Combine(_Fotopfad, Dateiname)
            ' Names whose file is missing are dropped, e.g. three names with one missing file give
            ' two rows.
            If Not File.Exists(Vollqualifizierter_Pfad) Then Continue For
            Dim row As New Row(1)
            row(0) = Dateiname
            row.Height = Grid_Fotos.RowHeight
            Grid_Fotos.Rows.Add(row)
        Next
        If Grid_Fotos.Rows.Count > 0 Then
            Grid_Fotos.ActivateCell(Grid_Fotos.Rows.Count - 1, 0)
        Else
            Kamera_App_direkt_starten = True
        End If
    End Sub

    Private Sub cmdFotoLöschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFotoLöschen.Click
        If Grid_Fotos.SelectedCell Is Nothing Then Exit Sub
        Dim Dateiname As String = CStr(Grid_Fotos.SelectedCell.Row(0))
        ' Stops when the cell holds no name or the user does not confirm with OK.
        If Dateiname Is Nothing OrElse Not Messagebox_mit_Standardbuttons_anzeigen("Foto '" & Dateiname & "' löschen?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = MsgBoxResult.Ok Then Exit Sub
        Grid_Fotos.Rows.Remove(Grid_Fotos.SelectedCell.Row)
        If Grid_Fotos.Rows.Count > 0 Then
            Grid_Fotos.Focus()
            Grid_Fotos.ActivateCell(Grid_Fotos.Rows.Count - 1, 0)
        Else
            ' With the grid empty, the handler is called directly so the delete button is disabled
            ' and the picture cleared.
            Grid_Fotos_SelectionChanged(Nothing, Nothing)
            cmdFotoHinzu.Focus()
        End If
        ' The folder path is computed again here rather than taken from _Fotopfad.
        File.Delete(Path.Combine(Fotopfad_zum_aktuellen_Projekt(), Dateiname))
    End Sub
End Class
