Imports System.IO
Imports System.Windows.Forms
Imports CS20Disto
Imports Xunit

Public Class CS20DistoTests

    Private Shared Sub Taste_loslassen(f As frmMain, Taste As Keys)
        Dim m As Message = Message.Create(IntPtr.Zero, &H101, New IntPtr(CInt(Taste)), IntPtr.Zero)
        f.KeyHook.PreFilterMessage(m)
    End Sub

    ' Job 32: F7 switches the laser on, F7 again measures; the stand-in's 12.3456 m plus the front
    ' offset 0.1 m, rounded to 2 places, is typed into the focused window as "12,45".
    <Fact>
    Public Sub F7_zweimal_tippt_die_Messung_ein()
        Environment.SetEnvironmentVariable("CS20DISTO_DISTANZ", "12.3456")
        Environment.SetEnvironmentVariable("CS20DISTO_OFFSETS", "0.1;0.2;0.3")
        Environment.SetEnvironmentVariable("CS20DISTO_FEHLER", Nothing)
        Using f As New frmMain, ziel As New Form, tb As New TextBox
            Einstellungen.Referenz = Einstellungen.eReferenz.Vorne
            Einstellungen.Nachkommastellen = 2
            ziel.Controls.Add(tb) : ziel.Show() : tb.Focus()
            Taste_loslassen(f, Keys.F7)
            Taste_loslassen(f, Keys.F7)
            Application.DoEvents()
            Assert.Equal("12,45", tb.Text)
        End Using
    End Sub

    ' Job 33: F8 shows the settings; OK stores reference and decimals, Laden reads them back.
    <Fact>
    Public Sub F8_Einstellungen_speichern_und_laden()
        Using f As New frmMain
            Taste_loslassen(f, Keys.F8)
            Assert.True(f.Visible)
            DirectCast(f.Controls.Find("rbMitte", True)(0), RadioButton).Checked = True
            DirectCast(f.Controls.Find("rbNK1", True)(0), RadioButton).Checked = True
            DirectCast(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
            Assert.False(f.Visible)
            Einstellungen.Referenz = Einstellungen.eReferenz.Hinten
            Einstellungen.Nachkommastellen = 3
            Einstellungen.Laden()
            Assert.Equal(Einstellungen.eReferenz.Mitte, Einstellungen.Referenz)
            Assert.Equal(1, Einstellungen.Nachkommastellen)
        End Using
    End Sub

    ' The laser reports error 255: nothing is typed and the error log names the code.
    <Fact>
    Public Sub Laserfehler_schreibt_das_Fehlerlog()
        Dim log As String = Path.Combine(frmMain.ParameterPfad, "MideVo_Fehlerlog.txt")
        If File.Exists(log) Then File.Delete(log)
        Environment.SetEnvironmentVariable("CS20DISTO_FEHLER", "255")
        Try
            Using f As New frmMain
                Taste_loslassen(f, Keys.F7)
                Taste_loslassen(f, Keys.F7)
            End Using
            Assert.Contains("Fehlercode 255: Signal too low or distance not in range", File.ReadAllText(log))
        Finally
            Environment.SetEnvironmentVariable("CS20DISTO_FEHLER", Nothing)
        End Try
    End Sub

End Class
