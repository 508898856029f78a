' Builds a read-only license overview whose whole content is filled once in the constructor:
' device serial and name, office name, and one status text per licensed module, each produced by
' the shared helper Modul_Status_Text. For the geoid module, the installed undulation tables are
' also checked against the license's regional flags, and markers are appended to the text. The OK
' button only hides the control, so the values stay as they were at construction.
Imports Softlock
Public Class ctrlLizenzübersicht

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        If ist_Hochformat_Bildschirm() Then
            ' When ist_Hochformat_Bildschirm is true, the width shrinks by 30 and the button moves
            ' left by 15, which is half that reduction.
            Width = Width - 30
            cmdOK.Left = cmdOK.Left - 15
        End If

        Dim Geräteseriennummer As String = Softlock.Geräteinformationen.GetDevice_Serial
        ' An empty serial leaves the serial item hidden and Item3 at its designed height.
        If Geräteseriennummer <> String.Empty Then
            ItemSeriennummer.Text = Geräteseriennummer
            ItemSeriennummer.Visible = True
            Item3.Height = Item3.Height - 4
        End If

        Call Skalieren(Me, 0, 0)

        'bei Mobile-Tachy kommt sonst die Frage nach dem Namen ob Telemetrie oder TPS1200
        ItemGEOINT.Label = "NorbeTia (Basis):"
        ItemBüroname.Text = Büroname
        ItemGerätename.Text = Geräteinformationen.GetDevice_Name
        ItemGEOINT.Text = Modul_Status_Text(Globale_Objekte.Lizenz.Modul_GEOINT, Globale_Objekte.Lizenz.Modul_GEOINT_Demo_bis)

        ItemKANAL.Text = Modul_Status_Text(Globale_Objekte.Lizenz.Modul_Kanalprisma, Globale_Objekte.Lizenz.Modul_Kanalprisma_Demo_bis)
        ItemGPS_AUSTAUSCH.Text = Modul_Status_Text(Globale_Objekte.Lizenz.Modul_GPS_Punktaustausch, Globale_Objekte.Lizenz.Modul_GPS_Punktaustausch_Demo_bis)
        ItemGPS_ERFASSUNG.Text = Modul_Status_Text(Globale_Objekte.Lizenz.Modul_GPS_Erfassung, Globale_Objekte.Lizenz.Modul_GPS_Erfassung_Demo_bis)
        ItemTELEMETRIE.Text = Modul_Status_Text(Globale_Objekte.Lizenz.Modul_Telemetrietreiber, Globale_Objekte.Lizenz.Modul_Telemetrietreiber_Demo_bis)
        ItemGeoid.Text = Modul_Status_Text(Globale_Objekte.Lizenz.Modul_Geoid, Globale_Objekte.Lizenz.Modul_Geoid_Demo_bis)
        ' This relies on the exact fallback text of Modul_Status_Text, so changing one string
        ' requires changing the other.
        If ItemGeoid.Text = "keine Lizenz" Then
            If Geoid_Höhen_SQLite.Lizenzfreie_Datenbank_vorhanden Then
                ItemGeoid.Text = "freie Datenbank vorh."
            End If

        Else
            ItemGeoid.Text &= " [" & Globale_Objekte.Lizenz.Modul_Geoid_Umfang & "]"

            'Hinweis (Rest) auf Geoidumfang
            Dim Geoidumfangsschlüssel_In_Lizenz As Boolean = True

            ' A license-free table clears the flag only when it is the sole table. For every other
            ' table, each of the lowercase substrings found in its file name requires the matching
            ' Modul_Geoid flag, and one name can match several substrings.
            Dim Undulationstabellen As List(Of String) = Geoid_Höhen_SQLite.vorhandene_Undulationstabellen
            If Undulationstabellen.Count > 0 Then
                For e As Integer = 0 To Undulationstabellen.Count - 1
                    If Geoid_Höhen_SQLite.ist_Undulationstabelle_lizenzfrei(Undulationstabellen(e)) Then
                        If Undulationstabellen.Count = 1 Then
                            Geoidumfangsschlüssel_In_Lizenz = False
                        End If
                    Else
                        Dim Geoidkürzel As String = System.IO.Path.GetFileNameWithoutExtension(Undulationstabellen(e))
                        If Geoidkürzel.ToLower.Contains("no") Then
                            If Globale_Objekte.Lizenz.Modul_Geoid_NO = False Then Geoidumfangsschlüssel_In_Lizenz = False
                        End If
                        If Geoidkürzel.ToLower.Contains("nw") Then
                            If Globale_Objekte.Lizenz.Modul_Geoid_NW = False Then Geoidumfangsschlüssel_In_Lizenz = False
                        End If
                        If Geoidkürzel.ToLower.Contains("su") Then
                            If Globale_Objekte.Lizenz.Modul_Geoid_SU = False Then Geoidumfangsschlüssel_In_Lizenz = False
                        End If
                        If Geoidkürzel.ToLower.Contains("we") Then
                            If Globale_Objekte.Lizenz.Modul_Geoid_WE = False Then Geoidumfangsschlüssel_In_Lizenz = False
                        End If
                        If Geoidkürzel.ToLower.Contains("ku") Then
                            If Globale_Objekte.Lizenz.Modul_Geoid_KU = False Then Geoidumfangsschlüssel_In_Lizenz = False
                        End If
                    End If
                Next
            Else
                ' With no tables installed, the scope marker is never shown.
                Geoidumfangsschlüssel_In_Lizenz = False
            End If
            ' For example, a full license with every table covered and a free database present
            ' ends as "Vollversion [scope][Ok][F]".
            ItemGeoid.Text &= If(Geoidumfangsschlüssel_In_Lizenz, "[Ok]", String.Empty) & If(Geoid_Höhen_SQLite.Lizenzfreie_Datenbank_vorhanden, "[F]", String.Empty)
        End If

    End Sub

    Private Shared Function Modul_Status_Text(ByVal Status As Softlock.Lizenz.Modulstatus, ByVal Demoablaufdatum As Date) As String
        Select Case Status
            Case Lizenz.Modulstatus.Demo
                ' A Date left at Nothing (its default) or at MaxValue counts as having no expiry,
                ' so only plain "DEMO" is shown.
                If Demoablaufdatum <> Nothing AndAlso Demoablaufdatum <> Date.MaxValue Then
                    If ist_Hochformat_Bildschirm() Then
                        ' On the narrow layout, only day and month are shown to save width.
                        Return "DEMO (" & Demoablaufdatum.ToString("dd.MM.") & ")"
                    Else
                        Return "DEMO (" & Demoablaufdatum.ToString("dd.MM.yyyy") & ")"
                    End If
                Else
                    Return "DEMO"
                End If
            Case Lizenz.Modulstatus.Vollversion
                Return "Vollversion"
            ' Every status other than Demo and Vollversion falls here.
            Case Else 'keine Lizenz
                Return "keine Lizenz"
        End Select
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Hiding keeps the instance and its texts, so reopening it shows the values from
        ' construction and does not refresh them.
        Me.Hide()
    End Sub

End Class
