Imports System.Windows.Forms
Imports NorbeTia.Tachymeter

''' <summary>
''' Settings as the program sets them before it measures: German culture, the chosen link, one prism
''' in the prism list, the program folder as current folder. Messages the drivers raise are collected.
''' </summary>
Public Module Prüfstand
    Public ReadOnly Meldungen As New List(Of String)
    Public Event Meldung_erschienen(ByVal Text As String)
    Private _verbunden As Boolean

    Public Sub Einrichten(ByVal Verbindungsart As Parameter.Verbindung.eVerbindungsart, Optional ByVal Port As String = "COM1")
        If Not _verbunden Then
            AddHandler NorbeTia.Basis.Funktionen.EventMessagebox, AddressOf Meldung
            AddHandler NorbeTia.Basis.Funktionen.EventHinweisMitTimeoutAnzeigen, Sub(Text, t, i, a, n) Meldung(Text, 0, 0, 0, 0, 0)
            _verbunden = True
        End If
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("de-DE")
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.DefaultThreadCurrentCulture
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        SyncLock Meldungen
            Meldungen.Clear()
        End SyncLock
        Parameter.Verbindung.Verbindungsart = Verbindungsart
        Parameter.Verbindung.COM_Port = Port
        Parameter.Prismenliste_aus_XML = New List(Of Parameter.Prisma_aus_XML) From {
            New Parameter.Prisma_aus_XML With {.Bezeichnung = "Rundprisma", .Additionskonstante = "-0.0344", .ID = ""}}
    End Sub

    Private Sub Meldung(ByVal Text As String, ByVal b As MessageBoxButtons, ByVal d As MessageBoxDefaultButton, ByVal i As MessageBoxIcon, ByVal c As MessageBoxDefaultButton, ByRef ret As MsgBoxResult)
        SyncLock Meldungen
            Meldungen.Add(Text)
        End SyncLock
        RaiseEvent Meldung_erschienen(Text)
    End Sub

    ''' <summary>Pseudo-terminal for the program's side of the serial line.</summary>
    Public Function Pty(ByVal Name As String) As String
        Return IO.Path.Combine(IO.Path.GetTempPath, Name & "_" & Process.GetCurrentProcess.Id)
    End Function
End Module
