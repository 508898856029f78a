<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGeraden_Parallelen_Schnitt
    Inherits MideVo_Controls.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container can be Nothing, so it is checked before being disposed. When
        ' disposing is False, as on the finalizer path, other managed objects may already be
        ' finalized, so they are not touched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base Dispose runs on both paths, including when components is Nothing, so the
        ' inherited form always releases its own resources.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdPNR_N As GEO_mobile.ItemLink_MideVo
    Friend WithEvents txtPNR_1 As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtPNR_2 As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtPNR_3 As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtPNR_4 As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents txtPNR_N As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents cmdNeupunktposition As GEO_mobile.ItemLink_MideVo
    Friend WithEvents cmbNeupunktArt_Dummy As GEO_mobile.ItemCombobox_MideVo
    Friend WithEvents Item1_XY As Resco.Controls.DetailView.Item
    Friend WithEvents Item2_XY As Resco.Controls.DetailView.Item
    Friend WithEvents Item3_XY As Resco.Controls.DetailView.Item
    Friend WithEvents Item4_XY As Resco.Controls.DetailView.Item
    Friend WithEvents lbSchnittgüte As Resco.Controls.DetailView.Item
    Friend WithEvents lbSchnittwinkel As Resco.Controls.DetailView.Item
    ''' <summary>
    ''' This is a Windows Forms timer, so Tick is raised on the UI thread, and handlers may access
    ''' the DetailView items directly without marshalling.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cmdPNR_3_Rechtsklick As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents ItemPlatzhalter_Lot As Resco.Controls.DetailView.Item

#Region "Klassenvariablen"
    Private _XY_Maximale_Anzahl_Zeichen As Integer = 7

    ''' <summary>
    ''' One slot per point 1 to 4, indexes 0 to 3.
    ''' </summary>
    Private _Punkt(3) As Punkt
    Private _Punkt_Lagen(3) As Lage
    Private _Punkt_Höhen(3) As Höhe

    ''' <summary>
    ''' The new points of the calculation; Leeren keeps one entry at index 0.
    ''' </summary>
    Private _Neupunkte As New List(Of Neupunkt)
    Private _Berechnung As Global.NorbeTia.Formeln.Formeln.Geradenschnitt
    Private _PP1 As Global.NorbeTia.Formeln.Ortho
    Private _PP2 As Global.NorbeTia.Formeln.Ortho
    ''' <summary>
    ''' Like the other Boolean fields of this form, this flag starts as False when the form is
    ''' constructed.
    ''' </summary>
    Private _Verarbeite_Tastendruck As Boolean

    Private _Zuletzt_Selektiertes_Control As Object
    Private _Position_aktuell As Integer

    'Bearbeiten
    Private _Bearbeiten_Modus As Boolean
    ''' <summary>
    ''' This reference stays Nothing unless it is assigned, so code that reads it cannot rely on it
    ''' being set.
    ''' </summary>
    Private _Berechnung_zum_Bearbeiten As Berechnung
    Private _Berechnung_Ausgangswerte As Berechnungsschritt

    Private _Speichern_aktiv As Boolean
    Private _Speichern_Status_initialisiert As Boolean

    'Lotfußpunkt
    Private _Lotfußpunkt_Modus As Boolean


    'Punktnummer Neupunkt füllen
    Private _PNR_N_zuletzt_in_Vervollständigung As String
    Private _PNR_wird_vervollständigt As Boolean

    Private _Auswahlhilfe_angezeigt As Boolean
    Private _Auswahlhilfe_Item As Object

    'Beim Eingabe der Raute, Schnittgüte und Schnittwinkel springt die Ansicht nicht auf die Eingabefelder, was 
    'ein bedienen der Software extrem behindert. Lösung: Anzeige der Eingabehilfe auch beim Lostfocus Ereignis der PNR des 
    'ersten und 3. Punktes.
    Private _txtPNR_LostFocus_läuft As Boolean

    Private _Neupunkt_Anzeige_wird_aufgebaut As Boolean

    ''' <summary>
    ''' This flag starts as False and keeps its value until it is assigned, so it stays set if a
    ''' step fails before it is reset.
    ''' </summary>
    Private _Berechnung_Läuft As Boolean

    Private _Wechsle_zu_Neupunkt_Button_geklickt As Boolean

    Private _Seite1_dirty As Boolean

#End Region
End Class
