Imports System.IO
Imports System.Windows.Forms
Imports CS20Disto
Imports Xunit

Public Class CS20DistoTests

    Private Const Einstellungsfenster As String = "--name ""CS20 Disto - Einstellungen"""

    Private Shared Function Starten(programm As String, argumente As String, ParamArray umgebung() As String) As Process
        Dim info As New ProcessStartInfo(programm, argumente) With {.UseShellExecute = False, .RedirectStandardOutput = True,
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        For i = 0 To umgebung.Length - 1 Step 2 : info.EnvironmentVariables(umgebung(i)) = umgebung(i + 1) : Next
        Return Process.Start(info)
    End Function

    Private Shared Function Xdotool(argumente As String) As String
        Using p = Starten("xdotool", argumente)
            Dim ausgabe = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return ausgabe.Trim()
        End Using
    End Function

    Private Shared Function Warten(bedingung As Func(Of Boolean), Optional sekunden As Integer = 20) As Boolean
        Dim ende = Now.AddSeconds(sekunden)
        Do Until bedingung() OrElse Now > ende
            Application.DoEvents() : Threading.Thread.Sleep(100)
        Loop
        Return bedingung()
    End Function

    ' Started as the README says, CS20Disto hides its window (first activation by the window manager)
    ' and waits in the background: its window exists and stays unmapped for a second (a window just
    ' made is unmapped for a moment too).
    Private Shared Function CS20Disto_starten(Fehler As String) As Process
        Dim p = Starten("mono", "CS20Disto.exe", "CS20DISTO_DISTANZ", "7.8912", "CS20DISTO_OFFSETS", "0;0.21;0.1",
                        "CS20DISTO_FEHLER", Fehler, "LANG", "de_DE.UTF-8", "MONO_IOMAP", "all")
        Dim versteckt = Function() Xdotool("search " & Einstellungsfenster) <> "" AndAlso Xdotool("search --onlyvisible " & Einstellungsfenster) = ""
        Assert.True(Warten(Function() versteckt() AndAlso Not Warten(Function() Not versteckt(), 1)))
        Return p
    End Function

    ' Keys pressed on the display with this process's text field focused: the user clicks into it and
    ' presses F7 twice (laser on, measure); CS20Disto, another process, types the distance there.
    Private Shared Sub Messen(tb As TextBox)
        Dim punkt = tb.PointToScreen(New Drawing.Point(5, 5))
        Xdotool("mousemove " & punkt.X & " " & punkt.Y & " click 1")
        Assert.True(Warten(Function() tb.Focused))
        tb.Text = ""
        Xdotool("key --delay 300 F7 F7")
    End Sub

    ' The stand-in laser's 7.8912 m plus the back offset 0.21 m with 3 places is typed
    ' as "8,101" into the focused field of another program; F8's settings (front, 2 places) are used by
    ' the next measurement ("7,89"); a laser error (255) types nothing and is logged.
    <Fact>
    Public Sub F7_misst_in_das_Feld_eines_anderen_Programms()
        Einstellungen.Referenz = Einstellungen.eReferenz.Hinten
        Einstellungen.Nachkommastellen = 3
        Einstellungen.Speichern()
        ' Mono writes the registry a few seconds after a change; CS20Disto reads it at its start.
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\IXRITRA\GEOINT_Mobile\Software\IXRITRA\GEOINT_Mobile").Flush()
        Dim log As String = Path.Combine(frmMain.ParameterPfad, "MideVo_Fehlerlog.txt")
        If File.Exists(log) Then File.Delete(log)
        Dim fensterverwaltung = Starten("jwm", "")
        Dim cs20 As Process = Nothing
        Using ziel As New Form With {.Text = "Ziel"}, tb As New TextBox
            Try
                ziel.Controls.Add(tb)
                ziel.Show()
                cs20 = CS20Disto_starten("0")
                Messen(tb)
                Assert.True(Warten(Function() tb.Text = "8,101"), tb.Text)

                Xdotool("key F8")
                Xdotool("search --sync --onlyvisible " & Einstellungsfenster & " mousemove --window %1 30 62 click 1 mousemove --window %1 230 106 click 1 mousemove --window %1 187 206 click 1")
                Messen(tb)
                Assert.True(Warten(Function() tb.Text = "7,89"), tb.Text)

                cs20.Kill() : cs20.WaitForExit()
                cs20 = CS20Disto_starten("255")
                Messen(tb)
                Assert.True(Warten(Function() File.Exists(log) AndAlso File.ReadAllText(log).Contains("Fehlercode 255: Signal too low or distance not in range")))
                Warten(Function() False, 1)
                Assert.Equal("", tb.Text)
            Finally
                If cs20 IsNot Nothing AndAlso Not cs20.HasExited Then cs20.Kill()
                If Not fensterverwaltung.HasExited Then fensterverwaltung.Kill()
            End Try
        End Using
    End Sub

End Class
