' Test-only helpers for 004 (never part of the program): Programmstart does what NorbeTia.Main does
' around the licence check and opens frmMain; Dialoge answers the dialogs the program shows.
Imports System.Reflection
Imports System.Windows.Forms
Imports GEO_mobile
Imports Xunit

' Windows Forms on Mono: one window thread at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Programmstart

    Private _verbunden As Boolean
    ' Module NorbeTia (Main) is Friend in the program
    Private ReadOnly _NorbeTia As Type = GetType(frmMain).Assembly.GetType("GEO_mobile.NorbeTia")

    ''' <summary>Runs the program's Sub Main with these arguments.</summary>
    Public Sub Main(ParamArray args() As String)
        _NorbeTia.GetMethod("Main").Invoke(Nothing, {args})
    End Sub

    ''' <summary>Main's steps before the licence check, then its steps after it ("start" argument, event
    ''' joins, SQLite in ProgrammPfad); opens frmMain as Main does, but non-modally, and returns it.</summary>
    Public Function frmMain_öffnen() As frmMain
        Verbinden()
        ' As in a new process: no project open, forms not loaded, no exit requested
        Globale_Objekte.Forms_laden_abgeschlossen = False : Globale_Objekte.Projektname = "" : Globale_Objekte.MeßstapelIndex = 0
        Globale_Objekte.Beenden_ohne_Nachfrage = False : Globale_Objekte.Beenden_Änderungen_Verwerfen = False
        ' What a passed check leaves behind: a licence object (here one with no module licensed)
        If Globale_Objekte.Lizenz Is Nothing Then Globale_Objekte.Lizenz = New Softlock.Lizenz
        ' Argument "start"
        Globale_Objekte.Vollbildmodus_initialisieren = False
        Funktionen.Vollbildmodus_initialisiere_Status(True)
        ' SQLite once in the program folder, as Main does
        Dim sqlitedummyName As String = IO.Path.Combine(Globale_Objekte.ProgrammPfad, "sql.tmp")
        If Not IO.File.Exists(sqlitedummyName) Then System.Data.SQLite.SQLiteConnection.CreateFile(sqlitedummyName)
        Using verbindung As New System.Data.SQLite.SQLiteConnection("Data Source=" & sqlitedummyName & ";Version=3;")
            verbindung.Open()
        End Using
        IO.File.Delete(sqlitedummyName)

        Globale_Objekte.myfrmMain = New frmMain
        Globale_Objekte.myfrmMain.Show()
        Application.DoEvents()
        Return Globale_Objekte.myfrmMain
    End Function

    ''' <summary>Main's steps before the licence check and its event joins, once per process (joined
    ''' twice, every message box of 005 would be shown twice).</summary>
    Public Sub Verbinden()
        If _verbunden Then Return
        For Each schritt As String In {"Test_neue_Funktionen", "Gerätespezifische_Tastatur_und_Einstellungen_initialisieren", "Skalierung_initialisieren"}
            _NorbeTia.GetMethod(schritt, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        Next
        Funktionen.Initialisiere_Resco_Messagebox()
        Ereignisse_verbinden()
        _verbunden = True
    End Sub

    ''' <summary>What Main does when frmMain has closed.</summary>
    Public Sub frmMain_schließen()
        If Globale_Objekte.myfrmMain Is Nothing Then Return
        Funktionen.Vollbildmodus_deaktivieren()
        ' Its timers have no container (as the device's designer makes them), so Dispose leaves
        ' them ticking; they stop here as they do when the process ends.
        For Each feld As FieldInfo In GetType(frmMain).GetFields(BindingFlags.NonPublic Or BindingFlags.Instance)
            If feld.FieldType Is GetType(Timer) Then DirectCast(feld.GetValue(Globale_Objekte.myfrmMain), Timer).Stop()
        Next
        Globale_Objekte.myfrmMain.Dispose()
        Globale_Objekte.myfrmMain = Nothing
    End Sub

    ''' <summary>Reads a Friend or Private member (a WithEvents control, a field) of a program object.</summary>
    Public Function Element(Of T)(objekt As Object, name As String) As T
        Const alle As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
        Dim typ As Type = objekt.GetType()
        Do
            Dim p As PropertyInfo = typ.GetProperty(name, alle Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return CType(p.GetValue(objekt), T)
            Dim f As FieldInfo = typ.GetField(name, alle Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return CType(f.GetValue(objekt), T)
            typ = typ.BaseType
        Loop While typ IsNot Nothing
        Throw New MissingMemberException(objekt.GetType().Name, name)
    End Function

    ''' <summary>The map of a map window (the menu's or a calculation screen's).</summary>
    Public Function Karte(fenster As Form) As ctrlPunktmatrix
        Return Element(Of ctrlPunktmatrix)(Element(Of ctrlPunktmatrix_mit_Scrolling)(fenster, "picGrafik"), "CtrlPunktmatrix1")
    End Function
    ''' <summary>No window manager here: Activated, which lays out the map's points, raised as the window system would.</summary>
    Public Sub Aktivieren(fenster As Form)
        GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(fenster, {EventArgs.Empty})
    End Sub

    Private Sub Ereignisse_verbinden()
        AddHandler Global.NorbeTia.Basis.Funktionen.EventFehlerdialog, AddressOf Funktionen.Fehlerdialog
        AddHandler Global.NorbeTia.Basis.Funktionen.EventFehlerlogDateiSchreiben, AddressOf Funktionen.Fehler_Log_Datei_schreiben
        AddHandler Global.NorbeTia.Basis.Funktionen.EventHinweis_mit_Timeout_schließen, AddressOf Funktionen.Hinweis_mit_Timeout_schließen
        AddHandler Global.NorbeTia.Basis.Funktionen.EventHinweisMitTimeoutAnzeigen, AddressOf Funktionen.Hinweis_mit_Timeout_anzeigen
        AddHandler Global.NorbeTia.Basis.Funktionen.EventStatusMeldung, AddressOf Funktionen.StatusMeldung
        AddHandler Global.NorbeTia.Basis.Funktionen.EventMessagebox, AddressOf Funktionen.Messagebox_mit_Standardbuttons_anzeigen_mit_ByRef_Rückgabe
        AddHandler Global.NorbeTia.Basis.Funktionen.EventMessagebox_mit_Auswahlliste_anzeigen, AddressOf Funktionen.Messagebox_mit_Auswahlliste_anzeigen_mit_ByRef_Rückgabe
        AddHandler Global.NorbeTia.Basis.Funktionen.EventWarteDialogAnzeigen, AddressOf Funktionen.WarteDialogAnzeigen
        AddHandler Global.NorbeTia.Basis.Funktionen.EventWarteDialogPerformStep, AddressOf Funktionen.WarteDialogPerformStep
        AddHandler Global.NorbeTia.Basis.Funktionen.EventWarteDialogPerformStepMitInfoText, AddressOf Funktionen.WarteDialogPerformStepMitInfoText
        AddHandler Global.NorbeTia.Basis.Funktionen.EventWarteDialogAbgebrochenPrüfen, AddressOf Funktionen.WarteDialogAbgebrochenPrüfen
        AddHandler Global.NorbeTia.Basis.Funktionen.EventWarteDialogSchließen, AddressOf Funktionen.WarteDialogSchließen
        AddHandler Global.NorbeTia.Basis.Funktionen.EventBluetooth_Geräte_Auswahldialog, AddressOf Funktionen.GPS.Bluetooth_Geräte_Auswahldialog_GPS
        AddHandler Global.NorbeTia.Basis.Funktionen.EventInit_Verbindungstest_GPS, AddressOf Funktionen.GPS.Init_Verbindungstest_GPS
        AddHandler Global.NorbeTia.Basis.Funktionen.EventLog_Verbindungstest_GPS, AddressOf Funktionen.GPS.Log_Verbindungstest_GPS
        AddHandler Global.NorbeTia.Basis.Funktionen.EventLog_Verbindungstest_anzeigen_GPS, AddressOf Funktionen.GPS.Log_Verbindungstest_anzeigen_GPS
        AddHandler Global.NorbeTia.Basis.Funktionen.EventCursor_Default, AddressOf Funktionen.Cursor_Default
        AddHandler Global.NorbeTia.Basis.Funktionen.EventCursor_Waitcursor, AddressOf Funktionen.Cursor_Waitcursor
        AddHandler Global.NorbeTia.Basis.Funktionen.EventGetVersionsnummer, AddressOf Funktionen.GetVersionsnummer
        AddHandler Global.NorbeTia.Basis.Funktionen.EventistIXRITRALizenz, AddressOf Funktionen.ist_IXRITRA_Lizenz_mit_ByRef_Rückgabe
    End Sub

End Module

''' <summary>Answers the dialogs (message boxes, ShowDialog forms, overlay dialogs such as the Inputbox)
''' while a test runs: a timer on the test's thread records each open dialog and answers it with the next
''' queued answer (a button caption to press, or an Action(Of Form)); with none queued it cancels it.</summary>
Public Module Dialoge

    ''' <summary>Message text (Resco message box) or window title of each modal window seen.</summary>
    Public ReadOnly Texte As New List(Of String)
    ''' <summary>Type name of each modal window seen.</summary>
    Public ReadOnly Fenster As New List(Of String)
    ''' <summary>Exceptions that reached Windows Forms (an event handler that threw, e.g. in Load);
    ''' recorded here instead of Mono's default, which ends the message loops.</summary>
    Public ReadOnly Ausnahmen As New List(Of Exception)
    Private _ausnahmen_verbunden As Boolean
    Private ReadOnly _antworten As New Queue(Of Object)
    Private ReadOnly _beantwortet As New Dictionary(Of Form, Integer)
    ''' <summary>Windows a test drives step by step: not answered again while they stay open.</summary>
    Public ReadOnly Gesteuert As New HashSet(Of Form)
    Private WithEvents _uhr As Timer

    ''' <summary>Starts answering on the calling thread; clears what was seen and queued.</summary>
    Public Sub Starten(ParamArray antworten() As Object)
        Beenden()
        Texte.Clear() : Fenster.Clear() : Ausnahmen.Clear() : _antworten.Clear() : _beantwortet.Clear()
        If Not _ausnahmen_verbunden Then
            AddHandler Application.ThreadException, Sub(o, e) Ausnahmen.Add(e.Exception)
            _ausnahmen_verbunden = True
        End If
        For Each a As Object In antworten : _antworten.Enqueue(a) : Next
        _uhr = New Timer With {.Interval = 150}
        _uhr.Start()
    End Sub

    ''' <summary>Queues further answers.</summary>
    Public Sub Antworten(ParamArray antworten() As Object)
        For Each a As Object In antworten : _antworten.Enqueue(a) : Next
    End Sub

    Public Sub Beenden()
        If _uhr Is Nothing Then Return
        _uhr.Stop() : _uhr.Dispose() : _uhr = Nothing
    End Sub

    Private Sub _uhr_Tick(sender As Object, e As EventArgs) Handles _uhr.Tick
        ' The topmost dialog: the last modal window, or overlay form holding a control with a
        ' DialogResult (Inputbox, pick lists: the program waits for it in a DoEvents loop).
        Dim f As Form = Nothing
        For Each offen As Form In Application.OpenForms
            If offen.Visible AndAlso (offen.Modal OrElse Dialoginhalt(offen) IsNot Nothing) Then f = offen
        Next
        If f Is Nothing OrElse Gesteuert.Contains(f) Then Return
        Dim zähler As Integer
        If _beantwortet.TryGetValue(f, zähler) Then
            ' Answered but still open (e.g. its Closing refused): after about 1.5 s it gets the
            ' next answer, or is cancelled again.
            _beantwortet(f) = zähler + 1
            If (zähler + 1) Mod 10 <> 0 Then Return
        Else
            _beantwortet.Add(f, 0)
            Dim inhalt As Control = If(f.Modal, f.Controls("Text"), Dialoginhalt(f))
            Texte.Add(If(inhalt IsNot Nothing, Erster_Text(inhalt), f.Text))
            Fenster.Add(If(f.Modal, f, inhalt).GetType().Name)
        End If
        Dim antwort As Object = If(_antworten.Count > 0, _antworten.Dequeue(), Nothing)
        If TypeOf antwort Is Action(Of Form) Then
            DirectCast(antwort, Action(Of Form))(f)
        ElseIf TypeOf antwort Is String Then
            Drücken(f, DirectCast(antwort, String))
        ElseIf f.Modal Then
            f.Close()
        Else
            Ergebnis_setzen(Dialoginhalt(f), DialogResult.Cancel)
        End If
    End Sub

    ''' <summary>The control on a Resco overlay form that reports a DialogResult, or Nothing.</summary>
    Public Function Dialoginhalt(f As Form) As Control
        If f.Modal OrElse Not TypeOf f Is Resco.Controls.MessageBox.OverlayForm Then Return Nothing
        For Each inhalt As Control In f.Controls
            If inhalt.GetType().GetField("DialogResult") IsNot Nothing OrElse inhalt.GetType().GetProperty("DialogResult") IsNot Nothing Then Return inhalt
        Next
        Return Nothing
    End Function

    ''' <summary>Sets the DialogResult of an overlay dialog's control (field or writable property).</summary>
    Public Sub Ergebnis_setzen(inhalt As Control, ergebnis As DialogResult)
        Dim feld As FieldInfo = inhalt.GetType().GetField("DialogResult")
        If feld IsNot Nothing Then
            feld.SetValue(inhalt, ergebnis)
        Else
            inhalt.GetType().GetProperty("DialogResult").SetValue(inhalt, ergebnis)
        End If
    End Sub

    Private Function Erster_Text(c As Control) As String
        If c.Text <> "" Then Return c.Text
        For Each k As Control In c.Controls
            Dim t As String = Erster_Text(k)
            If t <> "" Then Return t
        Next
        Return ""
    End Function

    ''' <summary>Clicks the control of the window whose text is the given caption.</summary>
    Public Sub Drücken(f As Control, beschriftung As String)
        Dim c As Control = Finden(f, beschriftung)
        If c Is Nothing Then Throw New InvalidOperationException("Kein Knopf '" & beschriftung & "' in " & f.GetType().Name)
        If TypeOf c Is IButtonControl Then
            DirectCast(c, IButtonControl).PerformClick()
        Else
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
        End If
    End Sub

    Private Function Finden(c As Control, beschriftung As String) As Control
        For Each k As Control In c.Controls
            If k.Text = beschriftung Then Return k
            Dim tiefer As Control = Finden(k, beschriftung)
            If tiefer IsNot Nothing Then Return tiefer
        Next
        Return Nothing
    End Function

End Module
