Imports System.Windows.Forms
Imports GEO_mobile
Imports Resco.Controls.DetailView
Imports Xunit

''' <summary>The Disto in the project settings (frmParameter.6.vb, frmParameter.10.vb).</summary>
Public Class DistoTests

    ' The settings offer only "kein Disto" (the factory's only driver, Bluetooth LE, is not listed),
    ' so the Bluetooth choice stays off; "als Standard" keeps the type as this device's default.
    <Fact>
    Public Sub Disto_in_den_Einstellungen()
        If Globale_Objekte.Lizenz Is Nothing Then Globale_Objekte.Lizenz = New Softlock.Lizenz
        Funktionen.Initialisiere_Resco_Messagebox()
        Funktionen_Auswahlhilfe.Lade_XMLs()
        ' The process id keeps parallel test runs on separate database files, and deleting any
        ' leftover file means the test starts from an empty project.
        Dim db = IO.Path.Combine(IO.Path.GetTempPath, "disto15_" & Process.GetCurrentProcess.Id & ".db")
        ' Connections are closed first so that no open handle keeps the old file from being
        ' deleted or reinitialised.
        Globale_Objekte.SQL_Datenbank.Schließe_Verbindungen(True)
        If IO.File.Exists(db) Then IO.File.Delete(db)
        Globale_Objekte.SQL_Datenbank.Init_Datenbank(db)
        Globale_Objekte.Parameter.Reset()
        Globale_Objekte.MeßstapelIndex = 1
        ' The stored default is cleared, so the later read of "kein Disto" can only come from the
        ' click.
        Funktionen.RegWrite_MIDEVO("Disto_Einstellungen_Default", "Distotyp", "")
        Dialoge.Starten()
        Dim p As New frmParameter(True)
        Try
            p.Show()
            ' DoEvents lets the form's load handlers fill the combo before it is read.
            Application.DoEvents()
            Dim typ = Programmstart.Element(Of ItemComboBox)(p, "cmbDistotyp")
            Assert.Equal({"kein Disto"}, typ.Items.Cast(Of Object).Select(Function(i) CStr(i)))
            Assert.False(Programmstart.Element(Of Item)(p, "cmdDisto_Bluetooth").Enabled)
            ' The "OK" answer is queued before the handler runs, so its confirmation dialog does
            ' not block the test.
            Dialoge.Antworten("OK")
            ' The handler is private, so it is invoked through reflection with Nothing for both
            ' sender and arguments.
            p.GetType.GetMethod("cmdDisto_als_Standard_Clicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(p, {Nothing, Nothing})
            Assert.Equal("kein Disto", Funktionen.RegRead_MIDEVO("Disto_Einstellungen_Default", "Distotyp"))
            Assert.Contains("Standardwerte für die Disto-Einstellungen gespeichert!", Dialoge.Texte)
            Assert.Empty(Dialoge.Ausnahmen)
        Finally
            ' Cleanup runs even after a failed assertion, so later tests find no open dialogs,
            ' form or database.
            Dialoge.Beenden()
            p.Dispose()
            Globale_Objekte.SQL_Datenbank.Schließe_Verbindungen(True)
            Globale_Objekte.Parameter.Reset()
        End Try
    End Sub

End Class
